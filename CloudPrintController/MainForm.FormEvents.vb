' Event handlers for the main window that controls a background print service. On load the form
' restores its layout and adapts the login controls for OAuth2. It then opens a UDP status
' listener, whose bind doubles as a single-instance check, and replays any pending RestartAction.
' Each time the window becomes visible, a deferred routine rereads the configuration and refills
' the controls. UpdateTimer drives UpdateStatus, which polls the service state and sets the
' buttons, tray icon, status light, new-version notice and repeating alarm sounds. Move and Resize
' save the normal window bounds to the registry, and the Start and Stop handlers drive the service
' controller.
Option Compare Text

Imports System.Configuration
Imports System.ComponentModel
Imports System.Net
Imports System.Net.Sockets
Imports System.Timers
Imports System.Web
Imports System.Web.HttpUtility
Imports System.Drawing.Printing
Imports System.ServiceProcess
Imports System.Reflection
Imports Microsoft.Win32

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Main Form events "

    '''<summary> Called by Login menu entry or MainForm Display </summary>
    Private Sub MainForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Mono raises Load again whenever the window has been re-created (a ShowInTaskbar change);
        ' Windows raises it once.
        Static Loaded As Boolean : If Loaded Then Exit Sub Else Loaded = True

        ' Records the startup flags and window state, because the branches below depend on them.
        If Tracing Then MyTrace(TraceLevel.Info, "startmin=" & StartMinimized.ToString & ";restart=" & Restart.ToString & ";visible=" & Visible.ToString & ";state=" & WindowState.ToString())

        ' The "MainWindow" prefix matches the registry value names (MainWindowTop, MainWindowLeft,
        ' MainWindowScreen and so on) that MainForm_Move and MainForm_Resize write.
        LocateScreen("MainWindow", Me)

        FileMenuOAuth2.Checked = OAuth2Authentication
        ' In OAuth2 mode the password fields are hidden and the login box becomes read-only, since
        ' it only displays the account. The box is widened by 96 and AuthenticateButton is placed
        ' 10 pixels to its right. For example, a 200-wide box at Left 100 becomes 296 wide, and
        ' the button lands at 100+296+10 = 406.
        If OAuth2Authentication Then LoginLabel.Left -= 4 : LoginLabel.Top -= 3 : LoginLabel.Text = "Google Account" : PasswordLabel.Enabled = False : PasswordLabel.Visible = False : PasswordBox.Enabled = False : PasswordBox.Visible = False : LoginBox.ReadOnly = True : LoginBox.TabStop = False : LoginBox.Location = New System.Drawing.Point(100, 20) : LoginBox.Width = LoginBox.Width + 96 : ToolTip.SetToolTip(LoginBox, "") : AuthenticateButton.Location = New System.Drawing.Point(LoginBox.Left + LoginBox.Width + 10, 20) : AuthenticateButton.Enabled = True : AuthenticateButton.Visible = True : PollingLabel.Left += 10 : PollingIntervalBox.Left += 16 : PollNowButton.Left += 16

        ' Columns are fixed first and then sized from the settings saved under the "MainForm" key.
        FixColumns(PrinterList)
        SetColumns("MainForm", PrinterList)

        ' A hidden start applies only to a fresh launch; a restart always shows the window
        ' normally. With no taskbar entry, the tray icon click is the only way back to the window.
        If StartMinimized And Not Restart Then

            Me.ShowInTaskbar = False
            Me.Visible = False

        Else

            WindowState = FormWindowState.Normal

        End If

        ' Sets the title and purchase menu now; UpdateStatus and the visible-changed routine call
        ' this again after the configuration is read.
        UpdateLicenseDisplay()

        HelpMenuAbout.Text = "About " & AssemblyProduct()
        HelpMenuPurchase.Text = "Purchase " & AssemblyProduct()

        StatusPicture.Image = StopLightIcon.ToBitmap()

        ' Lets the form paint before the socket setup below.
        System.Windows.Forms.Application.DoEvents()

        ' The timer interval is in milliseconds, so an UpdateTimeout of 5 seconds gives 5000.
        UpdateTimer.Interval = UpdateTimeout * 1000
        IPEndPoint.Port = StatusPort
        ' Binding the status port is what stops a second copy: if another instance already holds
        ' it, the bind fails and a message naming the reason is thrown. BeginReceive then arms the
        ' first asynchronous receive on UDPReceiveCallBack.
        Try
            UDPListener = New UdpClient(IPEndPoint)
            UDPListener.BeginReceive(AddressOf UDPReceiveCallBack, Nothing)

        Catch ex As Exception
            If Not Restart Then
                Throw New Exception("An instance of " & AssemblyTitle() & " is already running (port).")
            Else
                Throw New Exception("An instance of " & AssemblyTitle() & " is already running (restart).")
            End If
        End Try
        ' Replies go to the port above the listening one; for example, listening on 9000 sends to
        ' 9001.
        IPSendPoint.Port = StatusPort + 1

        ProcessMessagesNoWait()

        CheckVersionNoWait()

        ' Replays the action that caused this restart by calling the matching handler with no
        ' sender. Because of Option Compare Text, these string cases match regardless of letter
        ' case.
        Select Case RestartAction
            Case "start"
                StartButton_Click(Nothing, Nothing)
            Case "stop"
                StopButton_Click(Nothing, Nothing)
            Case "pause"
                PauseButton_Click(Nothing, Nothing)
            Case "restart"
                RestartButton_Click(Nothing, Nothing)
            Case "submitform"
                ContextMenuSubmitJob_Click(Nothing, Nothing)
            Case "emailtrace"
                HelpMenuEmailTrace_Click(Nothing, Nothing)
            Case "autostartenabled"
                SetAutoStart(True)
                '"true" to security issue in Windows 8 & Server 2012
                '  so "true" here to start service after every reboot
                'https://www.virtualbox.org/ticket/11729
                '  and https://www.microsoft.com/en-ca/download/confirmation.aspx?id=41377
                RestartButton_Click(Nothing, Nothing)
            ' As in the enabled case, the service is restarted after the auto-start setting
            ' changes.
            Case "autostartdisabled"
                SetAutoStart(False)
                RestartButton_Click(Nothing, Nothing)
            Case "authenticate"
                AuthenticateButton_Click(Nothing, Nothing)
        End Select

        ' Marks the end of load in the trace, so load-time errors can be placed before or after
        ' it.
        If Tracing Then MyTrace(TraceLevel.Info, "load-end")

    End Sub

    ''' <summary>Called when form is moved</summary>
    Private Sub MainForm_Move(sender As Object, e As EventArgs) Handles Me.Move

        'exclude on form load
        'ignore during control creation (FormLoad)
        If WindowState = FormWindowState.Normal And Not FormLoad Then
            ' Geometry is saved only in the Normal state and after load has finished. This keeps
            ' minimized or maximized positions, and the moves made while controls are being
            ' created, from overwriting the remembered bounds.
            SystemRegistryKey.SetValue("MainWindowTop", Me.Location.Y, RegistryValueKind.DWord)
            SystemRegistryKey.SetValue("MainWindowLeft", Me.Location.X, RegistryValueKind.DWord)

            ' Stores the index of the first screen whose device name matches the one holding the
            ' form. If none matches, MainWindowScreen keeps its old value.
            For I As Integer = 0 To System.Windows.Forms.Screen.AllScreens.Length - 1

                If System.Windows.Forms.Screen.AllScreens(I).DeviceName = System.Windows.Forms.Screen.FromControl(Me).DeviceName Then
                    SystemRegistryKey.SetValue("MainWindowScreen", I, RegistryValueKind.DWord)
                    Exit For
                End If

            Next

        End If

    End Sub

    ''' <summary>Called when form is resized</summary>
    Private Sub MainForm_Resize(sender As Object, e As EventArgs) Handles Me.Resize

        If Tracing Then MyTrace(TraceLevel.Info, "visible=" & Visible.ToString & ";state=" & WindowState.ToString())

        'ignore during control creation (FormLoad)
        'exclude on form load
        If WindowState = FormWindowState.Normal And Not FormLoad Then

            ' Saves the size only under the same Normal and not-loading condition as
            ' MainForm_Move, together with the same screen index.
            SystemRegistryKey.SetValue("MainWindowHeight", Height, RegistryValueKind.DWord)
            SystemRegistryKey.SetValue("MainWindowWidth", Width, RegistryValueKind.DWord)

            For I As Integer = 0 To System.Windows.Forms.Screen.AllScreens.Length - 1

                If System.Windows.Forms.Screen.AllScreens(I).DeviceName = System.Windows.Forms.Screen.FromControl(Me).DeviceName Then
                    SystemRegistryKey.SetValue("MainWindowScreen", I, RegistryValueKind.DWord)
                    Exit For
                End If

            Next

        End If

        ' Minimizing with MinimizeToTaskTray set hides both the window and its taskbar entry;
        ' TrayIcon_MouseClick restores them.
        If WindowState = FormWindowState.Minimized AndAlso MinimizeToTaskTray Then
            ShowInTaskbar = False
            Me.Visible = False
        End If

    End Sub

    ''' <summary>Called when Visible property has changed</summary>
    Private Sub MainForm_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged

        If Tracing Then MyTrace(TraceLevel.Info, "visible=" & Visible.ToString & ";state=" & WindowState.ToString())

        If Not Visible Then Exit Sub 'pick up on next change (which will be to true)

        'moved code to async routine

        Dim AsyncDelegate As New _MainFormVisibleChanged(AddressOf MainFormVisibleChanged)
        ' BeginInvoke queues MainFormVisibleChanged on the UI thread to run after this event
        ' returns. The window therefore finishes showing before the slower configuration reload
        ' starts.
        Me.BeginInvoke(AsyncDelegate)

    End Sub

    Private Sub MainFormVisibleChanged()

        If Tracing Then MyTrace(TraceLevel.Info, "visible=" & Visible.ToString & ";state=" & WindowState.ToString())

        ' After a hidden start Mono has lost the window Load re-created and calls the form visible;
        ' hidden again with a handle, it is as Windows leaves it (with no VisibleChanged raised).
        If Not IsHandleCreated Then Me.Visible = False : CreateHandle() : Exit Sub

        ' FormLoad is true only for the first run, so the first show reads "Loading" and later
        ' shows read "Refreshing".
        If FormLoad Then
            SetStatusMessage(StatusMessageType.Processing, "Loading Configuration...")
        Else
            SetStatusMessage(StatusMessageType.Processing, "Refreshing Configuration...")
        End If

        ' Clearing FormLoad here lets later moves and resizes be saved to the registry.
        FormLoad = False

        ErrorProvider.Clear()

        System.Windows.Forms.Application.DoEvents()

        ' Settings are reread on every show, so the controls below always reflect the current
        ' configuration.
        ReadConfiguration()

        UpdateLicenseDisplay()

        ' In OAuth2 mode the box shows RobotUser, or a placeholder in DocumentationMode, and the
        ' current authorization code is kept in SaveAuthorizationCode. Otherwise the box shows
        ' LoginEmail.
        If OAuth2Authentication Then : If DocumentationMode Then : LoginBox.Text = "xxxx@gmail.com" : Else : LoginBox.Text = RobotUser : End If : SaveAuthorizationCode = OAuth2AuthorizationCode : Else : LoginBox.Text = LoginEmail : End If

        PasswordBox.Text = LoginPassword

        PollingIntervalBox.Text = PollingInterval.ToString
        NetworkTimeoutBox.Text = NetworkTimeout.ToString()

        ' The email-trace menu appears only while tracing is switched on.
        If TraceFlag.Level <> TraceLevel.Off Then
            FileMenuTrace.Checked = True
            HelpMenuEmailTrace.Enabled = True
            HelpMenuEmailTrace.Visible = True
        Else
            FileMenuTrace.Checked = False
            HelpMenuEmailTrace.Enabled = False
            HelpMenuEmailTrace.Visible = False
        End If

        ' Printer sharing is offered only for the Pro and Ent licenses.
        If License = LicenseCode.Pro Or License = LicenseCode.Ent Then
            PrinterContextMenuSharing.Enabled = True
        Else
            PrinterContextMenuSharing.Enabled = False
        End If

        ' The printer list must be loaded before UpdatePrinterStatus, which sends a query for each
        ' checked item in it.
        LoadPrinterList()

        UpdateStatus()

        UpdatePrinterStatus()

        'start authorization flow when form is first displayed
        If OAuth2Authentication AndAlso OAuth2AuthorizationCode.Length = 0 Then
            AuthFormTimer.Start()
        End If

        ' Focuses whichever of Start or Stop UpdateStatus left enabled.
        If StartButton.Enabled Then
            StartButton.Focus()
        ElseIf StopButton.Enabled Then
            StopButton.Focus()
        End If

        SetStatusMessage(StatusMessageType.Ok, "Ready.")

    End Sub

    Friend Sub UpdateLicenseDisplay()

        ' The title is rebuilt from scratch on each call so suffixes never pile up across timer
        ' ticks. For example, a title "Controller" at version 3.1 with a Free license gives
        ' "Controller v3.1 - Free Edition".
        Text = AssemblyTitle(False) & " v" & AssemblyInfoVersion()

        If License = LicenseCode.Disabled Then
            Text = Text & " - DISABLED"
        End If

        If License = LicenseCode.Pro Then
            Text = Text & " - Pro Edition"
            HelpMenuPurchase.Visible = False
            HelpMenuPurchase.Enabled = False
        End If

        If License = LicenseCode.Ent Then
            Text = Text & " - Enterprise Edition"
            HelpMenuPurchase.Visible = False
            HelpMenuPurchase.Enabled = False
        End If

        ' Std adds no title suffix but keeps the purchase menu. Disabled, above, adds a suffix but
        ' leaves the purchase menu as it was.
        If License = LicenseCode.Std Then
            HelpMenuPurchase.Visible = True
            HelpMenuPurchase.Enabled = True
        End If

        If License = LicenseCode.Free Then
            Text = Text & " - Free Edition"
            HelpMenuPurchase.Visible = True
            HelpMenuPurchase.Enabled = True
        End If

        Refresh()

    End Sub

    Private Sub UpdateTimer_Tick(sender As Object, e As EventArgs) Handles UpdateTimer.Tick
        UpdateStatus()
    End Sub

    Private Sub UpdatePrinterStatus()
        If Tracing Then MyTrace(TraceLevel.Info)
        ' Queries are sent only while the service is running, one command per checked printer. For
        ' a printer named Office the command is "printer", CmdSep, "Office", CmdSep, "status".
        If ServiceController.Status = ServiceControllerStatus.Running Then
            For Each listitem As ListViewItem In PrinterList.Items
                If listitem.Checked Then
                    SendCommand("printer" & CmdSep & listitem.Text & CmdSep & "status")
                End If
            Next
        End If
    End Sub

    Private Sub UpdateStatus()

        ' Refresh makes ServiceController reread the service's status, which it would otherwise
        ' keep cached.
        ServiceController.Refresh()

        If Tracing Then MyTrace(TraceLevel.Info, ServiceController.Status.ToString())

        UpdateLicenseDisplay()

        ' Each call shows a new bitmap of the light; the one it replaces is disposed below.
        Dim OldLight As Image = StatusPicture.Image
        If ServiceController.Status = ServiceControllerStatus.Running Then
            ' While busy, the timer ticks every second and the tray icon alternates. If BusyIcon
            ' is False, ProductIcon is shown and the flag becomes True; on the next tick
            ' PrinterBusyIcon is shown and the flag returns to False.
            If ServiceIsBusy Then
                'change update interval for ServiceIsBusy
                UpdateTimer.Interval = 1000
                If BusyIcon Then
                    BusyIcon = False
                    TrayIcon.Icon = PrinterBusyIcon
                Else
                    BusyIcon = True
                    TrayIcon.Icon = ProductIcon
                End If
            Else
                ' Once the service is no longer busy, the normal interval and icon come back.
                UpdateTimer.Interval = UpdateTimeout * 1000
                BusyIcon = False
                TrayIcon.Icon = ProductIcon
            End If
            ' Running enables everything except Start, while the Paused and Stopped branches below
            ' do the reverse.
            StartButton.Enabled = False
            ContextMenuStart.Enabled = False
            ContextMenuSubmitFile.Enabled = True
            StopButton.Enabled = True
            ContextMenuStop.Enabled = True
            PauseButton.Enabled = True
            RestartButton.Enabled = True
            ContextMenuPause.Enabled = True
            FileMenuPrint.Enabled = True
            PrintButton.Enabled = True
            PollNowButton.Enabled = True
            StatusPicture.Image = StartLightIcon.ToBitmap()
            ' While printers are loading, the status bar is left to the loader's messages.
            If Not PrinterLoadInProgress Then SetStatusMessage(StatusMessageType.Ok, "Service Running.")
        ElseIf ServiceController.Status = ServiceControllerStatus.Paused Then
            UpdateTimer.Interval = UpdateTimeout * 1000
            ServiceIsBusy = False
            BusyIcon = False
            TrayIcon.Icon = ProductPauseIcon
            StartButton.Enabled = True
            ContextMenuStart.Enabled = True
            ContextMenuSubmitFile.Enabled = False
            StopButton.Enabled = False
            ContextMenuStop.Enabled = False
            PauseButton.Enabled = False
            RestartButton.Enabled = False
            ContextMenuPause.Enabled = False
            FileMenuPrint.Enabled = False
            PrintButton.Enabled = False
            PollNowButton.Enabled = False
            StatusPicture.Image = PauseLightIcon.ToBitmap()
            If Not PrinterLoadInProgress Then SetStatusMessage(StatusMessageType.Warning, "Service Paused.")
        ElseIf ServiceController.Status = ServiceControllerStatus.Stopped Then
            UpdateTimer.Interval = UpdateTimeout * 1000
            ServiceIsBusy = False
            BusyIcon = False
            TrayIcon.Icon = ProductXIcon
            StartButton.Enabled = True
            ContextMenuStart.Enabled = True
            ContextMenuSubmitFile.Enabled = False
            StopButton.Enabled = False
            ContextMenuStop.Enabled = False
            PauseButton.Enabled = False
            RestartButton.Enabled = False
            ContextMenuPause.Enabled = False
            PrintButton.Enabled = False
            PollNowButton.Enabled = False
            FileMenuPrint.Enabled = False
            StatusPicture.Image = StopLightIcon.ToBitmap()
            ' A stopped service clears the displayed printer status through the five-string
            ' overload, with all values empty.
            UpdatePrinterStatus("", "", "", "", "")

            If Not PrinterLoadInProgress Then SetStatusMessage(StatusMessageType.Warning, "Service Stopped.")
        End If

        ' Pending states fall through the If chain above, so the buttons keep their previous
        ' state; only the label and the amber light change.
        Select Case ServiceController.Status
            Case ServiceControllerStatus.ContinuePending
                StatusPicture.Image = PauseLightIcon.ToBitmap()
                ServiceStatusLabel.Text = "Continue Pending"
            Case ServiceControllerStatus.Paused
                ServiceStatusLabel.Text = "Paused"
            Case ServiceControllerStatus.PausePending
                StatusPicture.Image = PauseLightIcon.ToBitmap()
                ServiceStatusLabel.Text = "Pause Pending"
            Case ServiceControllerStatus.Running
                ServiceStatusLabel.Text = "Running"
            Case ServiceControllerStatus.StartPending
                StatusPicture.Image = PauseLightIcon.ToBitmap()
                ServiceStatusLabel.Text = "Start Pending"
            Case ServiceControllerStatus.Stopped
                ServiceStatusLabel.Text = "Stopped"
            Case ServiceControllerStatus.StopPending
                StatusPicture.Image = PauseLightIcon.ToBitmap()
                ServiceStatusLabel.Text = "Stop Pending"
        End Select
        ' Exactly one new bitmap is assigned per call, either in the If chain or in this Select,
        ' so the previous one is released here.
        If OldLight IsNot Nothing AndAlso OldLight IsNot StatusPicture.Image Then OldLight.Dispose()

        If ServiceIsBusy Then
            TrayIcon.Text = "Cloud Print Service (Busy)"
        Else
            TrayIcon.Text = "Cloud Print Service (" & ServiceStatusLabel.Text & ")"
        End If

        ContextMenuStatusBox.Text = "Service " & ServiceStatusLabel.Text

        If ServiceController.Status = ServiceControllerStatus.Stopped Then
            ServiceStatusLabel.Text &= "         " 'kludge to clear box?
        End If

        ServiceStatusLabel.Refresh()

        ' A non-empty DownloadURL means a newer version was found. The tray bubble is shown once,
        ' and only while the window is minimized or hidden.
        If DownloadURL.Length Then
            NewVersionMenu.Text = NewVersionMessage
            NewVersionMenu.Visible = True
            NewVersionMenu.Enabled = True
            If (WindowState = FormWindowState.Minimized Or Not Visible) And Not NewVersionBubbleShown Then
                DisplayTrayMessage(NewVersionMessage, ToolTipIcon.Info)
                NewVersionBubbleShown = True
            End If
        Else
            'look for new version every 24 hours
            If DateDiff(DateInterval.Hour, LastVersionCheck, Now()) > 24 Then
                NewVersionBubbleShown = False
                CheckVersionNoWait()
            End If
        End If

        ' Alarms sound only under a Pro license, with alarms enabled and an alarm raised by
        ' AlarmStart.
        If License = LicenseCode.Pro AndAlso AlarmsEnabled AndAlso AlarmActive Then

            ' AlarmInterval is in seconds; with 60, a sound plays on the first tick at least 60
            ' seconds after LastAlarmTime.
            If DateDiff(DateInterval.Second, LastAlarmTime, Now) >= AlarmInterval Then

                AlarmCount += 1

                ' An AlarmRepeatMax of 0 means no limit. With 3, the first three due ticks play,
                ' and the fourth raises AlarmCount to 4 and cancels the alarm.
                If AlarmRepeatMax <> 0 AndAlso AlarmCount > AlarmRepeatMax Then

                    AlarmCancel()

                Else

                    LastAlarmTime = Now

                    Try
                        ' Background play returns at once. LastAlarmTime is already updated, so a
                        ' failed sound is retried only at the next interval.
                        My.Computer.Audio.Play(AlarmSoundFile, AudioPlayMode.Background)
                    Catch ex As Exception
                        SetStatusMessage(StatusMessageType.Warning, "Alarm Sound failed:" & ex.Message)
                    End Try

                End If

            End If

        End If
    End Sub

    Private Sub AlarmStart()

        ' The enabled check runs before marshalling, so a disabled alarm costs no cross-thread
        ' call.
        If Not AlarmsEnabled Then Exit Sub

        ' Calls from other threads are re-run synchronously on the UI thread through Invoke,
        ' because the menu item below is a UI control.
        If PrinterList.InvokeRequired Then
            Dim asyncdelegate As New _AlarmStart(AddressOf AlarmStart)
            Me.Invoke(asyncdelegate)
            Exit Sub
        End If

        If Tracing Then MyTrace(TraceLevel.Info)

        ContextMenuCancelAlarm.Enabled = True
        ContextMenuCancelAlarm.Visible = True

        ' UpdateStatus picks up AlarmActive on its next tick. Because AlarmCancel resets
        ' LastAlarmTime to StartUpTime, the first sound after a new start usually plays on that
        ' tick.
        AlarmActive = True

    End Sub

    Private Sub AlarmCancel()

        If Not AlarmsEnabled Then Exit Sub

        ' Marshals to the UI thread, as AlarmStart does.
        If PrinterList.InvokeRequired Then
            Dim asyncdelegate As New _AlarmCancel(AddressOf AlarmCancel)
            Me.Invoke(asyncdelegate)
            Exit Sub
        End If

        If Tracing Then MyTrace(TraceLevel.Info)

        ContextMenuCancelAlarm.Enabled = False
        ContextMenuCancelAlarm.Visible = False

        ' Resets the count and time so the next alarm starts a fresh repeat sequence.
        AlarmActive = False
        AlarmCount = 0
        LastAlarmTime = StartUpTime

    End Sub

    Private Function CheckServiceBusy() As Boolean

        If Tracing Then MyTrace(TraceLevel.Info)

        ' Compares the total CPU time of the first process with this name against the value seen
        ' on the previous call. Any change counts as busy; otherwise the function returns its
        ' default of False.
        Dim ServiceProcesses() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName("CloudPrintService")
        Dim CPU As TimeSpan = ServiceProcesses(0).TotalProcessorTime
        If Not LastServiceCPU = CPU.Ticks Then 'changed
            CheckServiceBusy = True
        End If
        LastServiceCPU = CPU.Ticks

    End Function

    Private Sub ContextMenuExit_Click(sender As Object, e As EventArgs) Handles ContextMenuExit.Click
        If Tracing Then MyTrace(TraceLevel.Info)
        ' The flag is set before Close, so it is already true while the form closes.
        ShuttingDown = True
        Me.Close()
    End Sub

    Private Sub TrayIcon_MouseClick(sender As Object, e As MouseEventArgs) Handles TrayIcon.MouseClick
        If Tracing Then MyTrace(TraceLevel.Info, e.Button.ToString & ";visible=" & Visible.ToString & ";state=" & WindowState.ToString())
        ' A left click restores the form from the tray. ShowInTaskbar and Visible are set before
        ' WindowState so the restored window appears normally.
        ' Visible goes first: Mono shows a hidden window that ShowInTaskbar re-creates at once,
        ' raising no VisibleChanged (the list reload).
        If e.Button = Windows.Forms.MouseButtons.Left Then
            Me.Visible = True
            ShowInTaskbar = True
            WindowState = FormWindowState.Normal
            Me.Show()
            Me.Activate()
            Me.BringToFront()
        End If
    End Sub

    Private Sub StartButton_Click(sender As Object, e As EventArgs) Handles StartButton.Click, ContextMenuStart.Click
        If PrinterLoadInProgress Then Exit Sub
        If Tracing Then MyTrace(TraceLevel.Info, ServiceController.Status.ToString)
        Try
            ' Without OAuth2 the start is refused: the exception goes to the handler below, which
            ' traces it, puts it in the status bar and shows a message box.
            If Not OAuth2Authentication Then Throw New Exception("OAuth2 authorization not selected on Settings screen but is required to login to Google Cloud Print." & vbCrLf & vbCrLf & "Read the Help topic on authorization with Google for more information.")
            ' Start is disabled and the form repainted before the blocking call; UpdateStatus
            ' later re-enables the buttons from the real service state.
            StartButton.Enabled = False
            System.Windows.Forms.Application.DoEvents()
            ' A paused service must be continued rather than started.
            If ServiceController.Status = ServiceControllerStatus.Paused Then
                ServiceControllerContinue()
            Else
                ServiceControllerStart()
            End If
        Catch ex As Exception
            Util.MyTrace(TraceLevel.Error, ex.ToString)
            SetStatusMessage(StatusMessageType.Error, ExDesc(ex))
            MsgBox(ExDesc(ex, False, False, True), MsgBoxStyle.Exclamation, AssemblyTitle())
        End Try
    End Sub

    Private Sub ServiceControllerStart()
        Try
            ServiceController.Start()
        Catch ex As Exception
            ' Only a Win32Exception inside the service-controller error is inspected. Code 5 hands
            ' over to CheckAccess("start") and returns quietly, code 1056 is ignored, and anything
            ' else is rethrown to StartButton_Click.
            If ex.InnerException IsNot Nothing AndAlso TypeOf ex.InnerException Is Win32Exception Then
                MyTrace(TraceLevel.Error, "win32 error=" & CType(ex.InnerException, Win32Exception).NativeErrorCode().ToString)
                If CType(ex.InnerException, Win32Exception).NativeErrorCode() = 5 Then
                    CheckAccess("start")
                    Exit Sub
                ElseIf CType(ex.InnerException, Win32Exception).NativeErrorCode() = 1056 Then
                    'ignore exception after service control loss of access
                Else
                    Throw ex
                End If
            Else
                Throw ex
            End If
        End Try
    End Sub

    Private Sub ServiceControllerContinue()
        Try
            ServiceController.Continue()
        Catch ex As Exception
            ' Handled the same way as ServiceControllerStart, and CheckAccess is likewise given
            ' "start".
            If ex.InnerException IsNot Nothing AndAlso TypeOf ex.InnerException Is Win32Exception Then
                MyTrace(TraceLevel.Error, "win32 error=" & CType(ex.InnerException, Win32Exception).NativeErrorCode().ToString)
                If CType(ex.InnerException, Win32Exception).NativeErrorCode() = 5 Then
                    CheckAccess("start")
                    Exit Sub
                ElseIf CType(ex.InnerException, Win32Exception).NativeErrorCode() = 1056 Then
                    'ignore exception after service control loss of access
                Else
                    Throw ex
                End If
            Else
                Throw ex
            End If
        End Try
    End Sub

    Private Sub StopButton_Click(sender As Object, e As EventArgs) Handles StopButton.Click, ContextMenuStop.Click
        If PrinterLoadInProgress Then Exit Sub
        If Tracing Then MyTrace(TraceLevel.Info, ServiceController.Status.ToString)
        Try
            ' Stop, Pause and Restart are disabled for the duration of the stop request;
            ' UpdateStatus sets them again from the resulting state.
            StopButton.Enabled = False
            PauseButton.Enabled = False
            RestartButton.Enabled = False
            System.Windows.Forms.Application.DoEvents()
            ServiceControllerStop("stop")
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString)
            SetStatusMessage(StatusMessageType.Error, ExDesc(ex))
            MsgBox(ExDesc(ex, False, False, True), MsgBoxStyle.Exclamation, AssemblyTitle())
        End Try
    End Sub

#End Region

End Class
