Option Compare Text
Imports Microsoft.Win32
Imports System.IO
Imports System.Web
Imports System.Net
Imports System.ServiceProcess
Imports System.Threading
Imports System.Printing
Imports System.Security.AccessControl
Imports System.Security
Imports System.Security.Principal
Imports System.Drawing.Printing

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Assumes a printer row is selected, since SelectedItems(0) throws on an empty selection. The
    ''' service gets "printer", the row's text and "cancel" joined by CmdSep. The status line only
    ''' says the request went out, not whether a job was cancelled.
    ''' </summary>
    Private Sub PrinterContextMenuCancelJob_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrinterContextMenuCancelJob.Click
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        Dim CurrentLI As ListViewItem = PrinterList.SelectedItems(0)
        SendCommand("printer" & CmdSep & CurrentLI.Text & CmdSep & "cancel")
        SetStatusMessage(StatusMessageType.Info, "Job Cancel Request sent to Service.")
    End Sub

    Private Sub PrintButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrintButton.Click
        ' Ignored while the printer list is still loading. Otherwise it follows the same path as
        ' the File menu's Print item.
        If PrinterLoadInProgress Then Return
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        FileMenuPrint_Click(sender, e)
    End Sub

    Private Sub FileMenuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMenuPrint.Click
        If PrinterLoadInProgress Then Return
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        ' Reuses the cached SubmitForm unless it is missing or already disposed, in which case a
        ' new one is built.
        If SubmitForm Is Nothing Then SubmitForm = New SubmitForm
        If SubmitForm.IsDisposed Then SubmitForm = New SubmitForm
        SubmitForm.StartPosition = FormStartPosition.CenterParent
        SubmitForm.MainForm = Me
        Try
            ' If showing the dialog throws, a fresh form is built and shown once more. The Finally
            ' block disposes whichever form was shown and clears the field, so every later open
            ' starts from a new form.
            SubmitForm.ShowDialog()
        Catch
            SubmitForm = New SubmitForm
            SubmitForm.StartPosition = FormStartPosition.CenterParent
            SubmitForm.MainForm = Me
            SubmitForm.ShowDialog()
        Finally
            SubmitForm.Dispose()
            SubmitForm = Nothing
        End Try

    End Sub

    Private Sub PrinterContextMenuJobs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrinterContextMenuJobs.Click
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        ' Follows the same create, show, dispose cycle as the submit dialog, here for the jobs of
        ' the selected printer.
        If JobListForm Is Nothing Then JobListForm = New JobListForm
        If JobListForm.IsDisposed Then JobListForm = New JobListForm
        JobListForm.StartPosition = FormStartPosition.CenterParent
        Dim CurrentLI As ListViewItem = PrinterList.SelectedItems(0)
        JobListForm.PrinterId = CurrentLI.Text
        ' Clearing all four flags asks the job list for the printer's ordinary jobs rather than
        ' held, archived or saved ones.
        JobListForm.HeldJobs = False
        JobListForm.ArchivedDownloadedJobs = False
        JobListForm.ArchivedSubmittedJobs = False
        JobListForm.SavedJobs = False
        Try
            JobListForm.ShowDialog()
        Catch
            JobListForm = New JobListForm
            JobListForm.StartPosition = FormStartPosition.CenterParent
            JobListForm.PrinterId = CurrentLI.Text
            JobListForm.ArchivedDownloadedJobs = False
            JobListForm.ArchivedSubmittedJobs = False
            JobListForm.ShowDialog()
        Finally
            JobListForm.Dispose()
            JobListForm = Nothing
        End Try


    End Sub
    Public Sub SetStatusMessage(ByVal MessageType As StatusMessageType, ByVal Message As String, Optional ByVal Control As System.Windows.Forms.Control = Nothing)
        ' Can be called from any thread. Off the UI thread the call is made again through Invoke
        ' with the same three arguments, so the controls below are only touched on the thread that
        ' owns them.
        If StatusStrip.InvokeRequired Then
            Dim d As New _SetStatusmessage(AddressOf SetStatusMessage)
            Me.Invoke(d, New Object() {MessageType, Message, Control})
        Else
            If Tracing Then MyTrace(TraceLevel.Info, Message, 0)

            ' Clear removes the icon, and each other type picks its image by key from
            ' SmallImageList.
            Select Case MessageType
                Case StatusMessageType.Info
                    StatusMessage.Image = SmallImageList.Images("info")
                Case StatusMessageType.Warning
                    StatusMessage.Image = SmallImageList.Images("warning")
                Case StatusMessageType.[Error]
                    StatusMessage.Image = SmallImageList.Images("error")
                Case StatusMessageType.Ok
                    StatusMessage.Image = SmallImageList.Images("ok")
                Case StatusMessageType.Processing
                    StatusMessage.Image = SmallImageList.Images("gear3")
                Case StatusMessageType.Clear
                    StatusMessage.Image = Nothing
            End Select

            ' Stopping and starting the timer around the update restarts its interval, so its next
            ' tick counts from this message.
            UpdateTimer.Stop()
            ' Line breaks become spaces so a multi-line message fits the single-line status strip;
            ' "a" & vbCrLf & "b" shows as "a b".
            StatusMessage.Text = Message.Replace(vbCrLf, " ")
            ' Only errors and warnings that name a control mark that control with the
            ' ErrorProvider icon, and the unflattened message becomes its tooltip.
            If MessageType = StatusMessageType.Error Or MessageType = StatusMessageType.Warning Then
                If Control IsNot Nothing Then ErrorProvider.SetError(Control, Message)
            End If
            UpdateTimer.Start()
        End If
    End Sub

    Private Sub ContextMenuSubmitJob_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContextMenuSubmitFile.Click
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        ' Opens the submit dialog only when none is showing, so this menu item can't stack a
        ' second one.
        If SubmitForm Is Nothing OrElse SubmitForm.Visible = False Then FileMenuPrint_Click(sender, e)
    End Sub

    Private Sub PollNowButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PollNowButton.Click
        If PrinterLoadInProgress Then Return
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        ' The service does the polling itself; this handler only sends it the "poll" command.
        SetStatusMessage(StatusMessageType.Processing, "Request to Poll Google for new print jobs sent to service.")
        SendCommand("poll")
    End Sub

    Private Sub FileMenuTrace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMenuTrace.Click
        ' The item's checked state decides the level. Verbose is stored in the registry as a DWord
        ' so it persists, and Off is stored as 0. The trace-email item is offered only while
        ' tracing is on.
        If FileMenuTrace.Checked Then
            TraceFlag.Level = TraceLevel.Verbose
            SystemRegistryKey.SetValue("Trace", CInt(TraceLevel.Verbose), RegistryValueKind.DWord)
            HelpMenuEmailTrace.Enabled = True
            HelpMenuEmailTrace.Visible = True
        Else
            TraceFlag.Level = TraceLevel.Off
            SystemRegistryKey.SetValue("Trace", 0, RegistryValueKind.DWord)
            HelpMenuEmailTrace.Enabled = False
            HelpMenuEmailTrace.Visible = False
        End If
    End Sub

    Private Sub FileMenuMinimize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMenuMinimize.Click
        ' No value kind is given, so the Boolean is written as the string "True" or "False".
        SystemRegistryKey.SetValue("MinimizeToTaskTray", FileMenuMinimize.Checked)
    End Sub

    Private Sub FileMenuRawPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMenuRawPrint.Click
        ' Sends a fixed file from the application folder to one named printer through
        ' RawPrintHelper.
        Dim proc As RawPrintHelper = New RawPrintHelper
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        proc.SendFileToPrinter("LJ5-(WS2008) Valtalia", My.Application.Info.DirectoryPath & "\revisionhistory.txt")
    End Sub

    Private Sub PrinterList_MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PrinterList.MouseDoubleClick
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        ' A double click away from any printer hits no item or subitem.
        If DisplayNameLI Is Nothing OrElse DisplayNameSI Is Nothing Then Exit Sub
        ' MouseDown captured the row, the subitem and the row's checked state. Restoring that
        ' state undoes the check toggle a double click makes on a checkbox list.
        DisplayNameLI.Checked = LIEnabled

        ' Only the display-name column is edited, by laying the text box over that cell.
        If DisplayNameSI.Name = "displayname" Then
            DisplayNameInputBox.BackColor = SystemColors.Window
            DisplayNameInputBox.Text = DisplayNameSI.Text
            ' Subitem bounds are relative to the list, so adding the list's Top places the box in
            ' form coordinates. The box is inset 10 on the left and is 20 narrower than column 0.
            DisplayNameInputBox.Top = DisplayNameSI.Bounds.Top + PrinterList.Top
            DisplayNameInputBox.Left = DisplayNameSI.Bounds.Left + 10
            DisplayNameInputBox.Height = DisplayNameSI.Bounds.Height
            DisplayNameInputBox.Width = PrinterList.Columns(0).Width - 20
            DisplayNameInputBox.BringToFront()
            DisplayNameInputBox.Visible = True
            DisplayNameInputBox.Enabled = True
            DisplayNameInputBox.Focus()
        End If
    End Sub

    Private Sub DisplayNameInputBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DisplayNameInputBox.KeyUp
        If e.KeyData = Keys.Enter Then
            e.Handled = True
            ' EditDisplayName decides whether the text is accepted. On rejection the box turns red
            ' and stays open so the user can correct it.
            If Not EditDisplayName(DisplayNameInputBox.Text) Then
                SetStatusMessage(StatusMessageType.Error, "Display Name contains invalid characters.")
                DisplayNameInputBox.BackColor = Color.Red
                Return
            End If
            ' Here sender is the input box, reached through late binding. Hiding it and copying
            ' its text to the subitem ends the edit.
            sender.enabled = False
            sender.visible = False
            DisplayNameSI.Text = DisplayNameInputBox.Text
        End If
        ' Escape closes the box without copying, so the subitem keeps its old text.
        If e.KeyData = Keys.Escape Then
            e.Handled = True
            sender.enabled = False
            sender.visible = False
        End If
    End Sub

    Private Sub PrinterList_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PrinterList.MouseDown
        ' Recorded on every press, including presses on empty space, where both come back Nothing.
        ' The double-click handler relies on these values.
        DisplayNameLI = PrinterList.HitTest(e.Location).Item
        DisplayNameSI = PrinterList.HitTest(e.Location).SubItem
        ' Saves the row's checked state before any toggle, so a following double click can put it
        ' back.
        If DisplayNameLI IsNot Nothing Then LIEnabled = DisplayNameLI.Checked
    End Sub

    Private Sub HelpMenuEmailTrace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenuEmailTrace.Click
        If PrinterLoadInProgress Then Return

        UploadTraceFiles()
    End Sub

    Private Sub UploadTraceFiles()
        Dim servicewasrunning As Boolean
        Dim uploaderror As Exception = Nothing
        ' A new GUID prefixes both renamed trace files, so each upload's names are distinct. The
        ' variable outfile is that prefix joined to the application folder's path.
        Dim traceid As String = Guid.NewGuid.ToString
        Dim outfile As String = My.Application.Info.DirectoryPath & "\" & traceid

        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        Try
            ' DoEvents lets the status message and wait cursor paint before the blocking service
            ' calls.
            Application.DoEvents()
            SetStatusMessage(StatusMessageType.Processing, "Uploading trace files to server...please wait.")
            Me.Cursor = Cursors.WaitCursor

            Application.DoEvents()
            ServiceController.Refresh()

            ' The service is stopped first, with a wait of up to one minute for Stopped. It is
            ' started again at the end only if it was running here.
            If ServiceController.Status = ServiceControllerStatus.Running Then
                servicewasrunning = True
                ' A True result ends the upload here, before any file is touched. The Finally
                ' block still restores the cursor.
                If ServiceControllerStop("emailtrace") Then
                    Return
                End If
                ServiceController.WaitForStatus(ServiceControllerStatus.Stopped, New TimeSpan(0, 1, 0))
                ServiceController.Refresh()
                UpdateStatus()
            End If

            ' The refresh timer is paused and this program's own trace is closed before its trace
            ' file is renamed.
            UpdateTimer.Stop()
            CloseTrace()

            ' A trace file that is not there (say the service never ran) is skipped; any other
            ' failure is reported below, after the service is started again, and the renamed trace
            ' files are then kept.
            Try
                ' RenameFile takes a bare new name, so the file stays in the application folder as
                ' outfile plus its suffix, which is the path then uploaded.
                My.Computer.FileSystem.RenameFile(My.Application.Info.DirectoryPath & "\cloudprintcontroller.exe.tra", traceid & "-cloudprintcontroller.tra")
                UploadFile(outfile & "-cloudprintcontroller.tra")
            Catch ex As IO.FileNotFoundException
            Catch ex As Exception
                uploaderror = ex
            End Try
            Try
                My.Computer.FileSystem.RenameFile(My.Application.Info.DirectoryPath & "\cloudprintservice.exe.tra", traceid & "-cloudprintservice.tra")
                UploadFile(outfile & "-cloudprintservice.tra")
            Catch ex As IO.FileNotFoundException
            Catch ex As Exception
                ' If both uploads fail, the second exception replaces the first in uploaderror.
                uploaderror = ex
            End Try

            Try
                ' The renamed copies are deleted only when both uploads went through, and a failed
                ' delete is ignored.
                If uploaderror Is Nothing Then My.Computer.FileSystem.DeleteFile(outfile & "-cloudprintcontroller.tra")
            Catch ex As Exception
            End Try
            Try
                If uploaderror Is Nothing Then My.Computer.FileSystem.DeleteFile(outfile & "-cloudprintservice.tra")
            Catch ex As Exception
            End Try
            ' The trace level is set to Verbose once the files are handled, so tracing continues
            ' from here.
            TraceFlag.Level = TraceLevel.Verbose
            UpdateTimer.Start()

            If servicewasrunning Then
                ServiceController.Start()
                ServiceController.WaitForStatus(ServiceControllerStatus.Running, New TimeSpan(0, 1, 0))
                ServiceController.Refresh()
                UpdateStatus()
            End If
            ' The error is rethrown only after the service is running again, so a failed upload
            ' still leaves the service as it was. The outer Catch then logs it, sets the status
            ' and shows a message box.
            If uploaderror IsNot Nothing Then Throw uploaderror
            SetStatusMessage(StatusMessageType.Ok, "Trace file upload complete.", Nothing)

        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString, 0)
            SetStatusMessage(StatusMessageType.Error, ExDesc(ex, False, False, False))
            MsgBox(ExDesc(ex, False, False, True), vbExclamation, AssemblyTitle(True))
        Finally
            ' The cursor is restored on every exit, the early return included.
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    Private Sub FileMenuProxy_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMenuProxy.Click
        Dim proxyform As ProxyPromptForm = New ProxyPromptForm
        If Tracing Then MyTrace(TraceLevel.Verbose, "", 0)
        ' Only the user name and password are read back from the dialog. The password is written
        ' to the registry through EncryptString.
        proxyform.HttpServer = HttpProxy
        proxyform.HttpsServer = HttpsProxy
        proxyform.UserName = HttpProxyUser
        proxyform.Password = HttpProxyPassword
        proxyform.ShowDialog()
        If proxyform.DialogResult = Windows.Forms.DialogResult.OK Then
            HttpProxyUser = proxyform.UserName
            HttpProxyPassword = proxyform.Password
            SystemRegistryKey.SetValue("HttpProxyUser", HttpProxyUser)
            SystemRegistryKey.SetValue("HttpProxyPassword", EncryptString(HttpProxyPassword))
        End If
    End Sub

    Private Sub NewVersionMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewVersionMenu.Click
        ' With shell execute on, the URL opens in its default handler. ErrorDialog shows the
        ' system error dialog if it can't be opened.
        Dim StartInfo As New ProcessStartInfo(DownloadURL)
        If Tracing Then MyTrace(TraceLevel.Info, DownloadURL, 0)
        StartInfo.ErrorDialog = True
        StartInfo.UseShellExecute = True
        Process.Start(StartInfo)
    End Sub

    Private Sub PrinterContextMenuSharing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrinterContextMenuSharing.Click
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        ' Follows the same create, show, dispose cycle as the other dialogs, here for the selected
        ' printer's sharing settings.
        If SharingForm Is Nothing Then SharingForm = New SharingForm
        If SharingForm.IsDisposed Then SharingForm = New SharingForm
        SharingForm.StartPosition = FormStartPosition.CenterParent

        Dim CurrentLI As ListViewItem = PrinterList.SelectedItems(0)
        SharingForm.PrinterName = CurrentLI.Text

        Try
            SharingForm.ShowDialog()
        Catch
            SharingForm = New SharingForm
            SharingForm.StartPosition = FormStartPosition.CenterParent
            SharingForm.PrinterName = CurrentLI.Text
            SharingForm.ShowDialog()
        Finally
            SharingForm.Dispose()
            SharingForm = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Builds the authorization URL, shows it in AuthorizationForm and returns the code the form
    ''' detects. When no code is obtained, it reports why and returns an empty string.
    ''' </summary>
    Public Function OAuth2GetAuthorizationCode() As String

        Const url1 As String = "https://accounts.google.com/o/oauth2/v2/auth"
        Const scope As String = "https://www.googleapis.com/auth/cloudprint https://www.googleapis.com/auth/googletalk"
        Dim clientid As String = DecryptString("ENCRYPTED_CLIENT_ID_PLACEHOLDER")
        Dim url As String
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        url = url1
        ' UrlEncode turns the space between the two scopes into "+" and escapes their colons and
        ' slashes. The client id is appended without encoding.
        url &= "?scope=" & HttpUtility.UrlEncode(scope)
        ' The out-of-band redirect has the code shown to the user instead of being sent to a local
        ' address.
        url &= "&redirect_uri=urn:ietf:wg:oauth:2.0:oob"
        url &= "&response_type=code"
        url &= "&client_id=" & clientid

        Dim authform As AuthorizationForm = New AuthorizationForm
        Dim err As String
        authform.AuthorizationURI = url
        If authform.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            If String.IsNullOrEmpty(authform.AuthorizationCode) Then
                ' Keeps the part of the browser response after the first "?". With no "?", IndexOf
                ' gives -1, the count becomes 0 and the whole response is kept.
                err = "Authorization failed-code not detected: " & authform.BrowserResponse.Remove(0, authform.BrowserResponse.IndexOf("?") + 1)
            Else
                If Tracing Then MyTrace(TraceLevel.Info, "authcode received", 0)
                LastAuthCode = Now
                ' The escaped "/" and ":" together with the English culture fix the stored format,
                ' so it doesn't follow the machine's date and time separators.
                SystemRegistryKey.SetValue("AuthCodeTime", LastAuthCode.ToString("M\/d\/yyyy H\:mm\:ss", English), RegistryValueKind.String)
                Return authform.AuthorizationCode
            End If
        Else
            ' Any dialog result other than OK counts as a cancel.
            err = "Authorization failed-user canceled"
        End If
        If Tracing Then MyTrace(TraceLevel.Info, err, 0)
        ReportErrorNoWait(err)
        Return ""

    End Function

    Private Sub AuthenticateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AuthenticateButton.Click
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        If PrinterLoadInProgress Then Return

        ' Trusted sites are added for the authorization dialog and removed once it closes, whether
        ' or not a code came back.
        AddTrustedSites()

        Dim authcode As String = OAuth2GetAuthorizationCode()
        If Tracing Then MyTrace(TraceLevel.Info, "authcode=" & If(authcode.Length = 0, "(none)", "(received)"), 0)
        ' A received code is stored and then processed by calling the Accept button's handler
        ' directly, with no sender or event arguments.
        If Not authcode.Length = 0 Then
            OAuth2AuthorizationCode = authcode
            AcceptButton_Click(Nothing, Nothing)
        Else
            MsgBox("Authentication with Google failed. Try again.", vbExclamation, AssemblyProduct(True))
        End If

        RemoveTrustedSites()

    End Sub

    Private Sub FileMenuOAuth2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMenuOAuth2.Click
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        If MsgBox("Are you sure you want to change the Authentication mode?   If Yes," & vbCrLf & vbCrLf & _
                  "Cloud Print will restart. Complete the Authentication process and click Accept.", _
                  MsgBoxStyle.YesNo Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, AssemblyProduct(True)) = MsgBoxResult.Yes Then

            ' The menu's checked state becomes the new mode. Stored as a DWord, True is written as
            ' 1. The controller then restarts to apply it.
            OAuth2Authentication = FileMenuOAuth2.Checked
            SystemRegistryKey.SetValue("UseOAuth2", OAuth2Authentication, RegistryValueKind.DWord)
            RestartController("", True)
        End If

    End Sub

    Private Sub HelpMenuAdminEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenuAdminEmail.Click
        Dim adminemailform As AdminEmailPromptForm = New AdminEmailPromptForm
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        ' The address is read back and encrypted into the registry whatever button closes the
        ' dialog.
        adminemailform.AdminEmail = AdminEmail
        adminemailform.ShowDialog()
        AdminEmail = adminemailform.AdminEmail
        SystemRegistryKey.SetValue("AdminEmail", EncryptString(AdminEmail))
        If Tracing Then MyTrace(TraceLevel.Info, AdminEmail, 0)
    End Sub

    Private Sub AuthFormTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AuthFormTimer.Tick

        ' Stopping first makes the timer one-shot, so a later tick can't start a second
        ' authentication while this one's dialog is open.
        AuthFormTimer.Stop()
        AuthenticateButton_Click(Nothing, Nothing)

    End Sub

    Private Sub FileMenuAutoStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMenuAutoStart.Click
        SetAutoStart(FileMenuAutoStart.Checked)
    End Sub

    ''' <summary>
    ''' Writes or clears the Run entry under HKEY_LOCAL_MACHINE that starts this program at logon
    ''' with /autostart. Writing there can fail without administrator rights. A SecurityException is
    ''' passed to CheckAccess with an action name, and only a True from it returns True. Every other
    ''' path returns the default False, and the caller ignores the result.
    ''' </summary>
    Private Function SetAutoStart(ByVal Enabled As Boolean) As Boolean

        If Tracing Then MyTrace(TraceLevel.Info, Enabled.ToString, 0)

        Try
            ' A missing Run key returns False without any change.
            Dim regkey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", True)
            If regkey Is Nothing Then Return False
            If Enabled Then
                regkey.SetValue("Cloud Print Service Controller", """" & MyAssembly.Location & """ /autostart")
            Else
                ' Disabling leaves the entry in place with an empty command instead of deleting
                ' it.
                regkey.SetValue("Cloud Print Service Controller", "")
            End If
            regkey.Close()
        Catch Ex As SecurityException
            If Tracing Then MyTrace(TraceLevel.Info, Ex.ToString, 0)
            If Enabled Then
                If CheckAccess("autostartenabled") Then Return True
            Else
                If CheckAccess("autostartdisabled") Then Return True
            End If
        End Try
    End Function

    Private Sub SettingsMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SettingsMenu.Click
        Dim form As SpecialPrinterPropertiesForm = New SpecialPrinterPropertiesForm
        Dim result As DialogResult

        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        If PrinterLoadInProgress Then Return

        ' Uses the default form instance. Setting My.Forms.SettingsForm to Nothing disposes it, so
        ' the next open builds a new form. An OK result saves the settings, and Retry starts the
        ' trace upload.
        My.Forms.SettingsForm.ShowDialog()
        result = My.Forms.SettingsForm.DialogResult
        My.Forms.SettingsForm = Nothing

        If result = DialogResult.OK Then SaveSettings()
        If result = DialogResult.Retry Then UploadTraceFiles()
    End Sub

End Class
