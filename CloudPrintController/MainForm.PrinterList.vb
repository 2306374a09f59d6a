' Runs the service's pause, stop and restart controls, builds the printer list view, and saves the
' configuration form back to the registry for the service to read. LoadPrinterList makes two
' passes: one over the installed Windows printers and one over registry subkeys for Email and Disk
' printers. Each row gets named subitems (status, jobs, pages, errors, displayname, type,
' googleid) that ClearPrinterStatus and AcceptButton_Click later look up by name.
' PrinterLoadInProgress is set while the list loads, because Application.DoEvents lets clicks run
' mid-load, and each handler checks it first. Option Compare Text makes every = and <> string
' comparison here case-insensitive.
Option Compare Text

Imports CloudPrintController.Main
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports System.Runtime.InteropServices
Imports MapiMail
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Principal
Imports System.Drawing.Printing
Imports System.Web

Partial Public Class MainForm

    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stops the service. The controller wraps Win32 failures as an InnerException, so the native
    ''' code decides the outcome. Code 5 returns CheckAccess(Action)'s result, and code 1062 is
    ''' swallowed. Any other exception is rethrown. When Stop succeeds or 1062 is swallowed, no
    ''' Return runs, so the function yields Boolean's default, False.
    ''' </summary>
    Private Function ServiceControllerStop(ByVal Action As String) As Boolean
        Try
            ' Cleared before stopping, whether or not Stop then succeeds.
            AlarmActive = False
            Me.ServiceController.Stop()
        Catch ex As Exception
            If ex.InnerException IsNot Nothing AndAlso TypeOf ex.InnerException Is System.ComponentModel.Win32Exception Then
                MyTrace(TraceLevel.Error, "win32 error=" + DirectCast(ex.InnerException, System.ComponentModel.Win32Exception).NativeErrorCode.ToString())
                If DirectCast(ex.InnerException, System.ComponentModel.Win32Exception).NativeErrorCode = 5 Then
                    Return CheckAccess(Action)   'LocalSystem service user should already have stop permissions; check for required elevation
                ElseIf DirectCast(ex.InnerException, System.ComponentModel.Win32Exception).NativeErrorCode <> 1062 Then
                    Throw ex
                End If
            Else
                Throw ex
            End If
        End Try
    End Function

    Private Sub PauseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PauseButton.Click, ContextMenuPause.Click

        If PrinterLoadInProgress Then Exit Sub
        ' Logs the service state as it was before the action.
        If Tracing Then MyTrace(TraceLevel.Info, Me.ServiceController.Status.ToString)

        Try
            ' Disables all three control buttons, and DoEvents repaints them disabled before a
            ' slow service call. Nothing in this handler turns them back on, including after an
            ' error.
            PauseButton.Enabled = False
            StopButton.Enabled = False
            RestartButton.Enabled = False
            Application.DoEvents()

            ServiceControllerPause()

        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString)
            ' A failure is shown both in the status bar and in a message box, and the handler then
            ' returns normally.
            SetStatusMessage(StatusMessageType.Error, ExDesc(ex))
            MsgBox(ExDesc(ex, , , True), MsgBoxStyle.Exclamation, AssemblyTitle(True))
            Exit Try
        End Try

    End Sub

    ''' <summary>
    ''' Pauses the service with the same native-code handling as ServiceControllerStop. On code 5
    ''' the result of CheckAccess is discarded and the method simply returns.
    ''' </summary>
    Private Sub ServiceControllerPause()
        Try
            AlarmActive = False
            Me.ServiceController.Pause()
        Catch ex As Exception
            If ex.InnerException IsNot Nothing AndAlso TypeOf ex.InnerException Is System.ComponentModel.Win32Exception Then
                MyTrace(TraceLevel.Error, "win32 error=" + DirectCast(ex.InnerException, System.ComponentModel.Win32Exception).NativeErrorCode.ToString())
                If DirectCast(ex.InnerException, System.ComponentModel.Win32Exception).NativeErrorCode = 5 Then
                    CheckAccess("pause")   'LocalSystem service user should already have pause permissions; check for required elevation
                    Exit Sub
                ElseIf DirectCast(ex.InnerException, System.ComponentModel.Win32Exception).NativeErrorCode <> 1062 Then
                    Throw ex
                End If
            Else
                Throw ex
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the pause handler, this has no Try, so exceptions from RestartService are not caught
    ''' here.
    ''' </summary>
    Private Sub RestartButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RestartButton.Click

        If PrinterLoadInProgress Then Exit Sub

        If Tracing Then MyTrace(TraceLevel.Info, Me.ServiceController.Status.ToString)

        RestartButton.Enabled = False
        StopButton.Enabled = False
        PauseButton.Enabled = False
        Application.DoEvents()

        RestartService()

    End Sub

    Private Sub LoadPrinterList()
        If Tracing Then MyTrace(TraceLevel.Info)
        ' Reentry guard: DoEvents inside the loops below can dispatch another call to this method
        ' before the first one ends.
        If PrinterLoadInProgress Then Return

        PrinterLoadInProgress = True
        Me.Cursor = Cursors.WaitCursor
        ' The list is rebuilt from scratch on every load, so row order follows enumeration order
        ' and not any earlier layout.
        PrinterList.Items.Clear()

        Try

            If Tracing Then MyTrace(TraceLevel.Info, "at printer list for statement")
            For Each PrinterName As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters

                ' Pumps messages once per printer so the window stays responsive while each
                ' printer is contacted.
                Application.DoEvents()

                If Tracing Then MyTrace(TraceLevel.Info, "-----------------------------------------------------------------------")

                ' ignore remote printers
                If IgnoreRemotePrinters AndAlso PrinterName.StartsWith("\\") Then
                    If Tracing Then MyTrace(TraceLevel.Info, "ignore remote " + PrinterName)
                    Continue For
                End If

                ' Invalid printers are skipped with only a trace line. No row or registry key is
                ' made for them.
                If Tracing Then MyTrace(TraceLevel.Info, "create settings for " + PrinterName)

                SetStatusMessage(StatusMessageType.Processing, "Connecting to printer " + PrinterName)

                Dim DefaultSettings As New PrinterSettings
                DefaultSettings.PrinterName = PrinterName
                Dim Valid = Util.ValidatePrinterSettingsNoWait(DefaultSettings)
                If Tracing Then MyTrace(TraceLevel.Info, PrinterName + " (valid=" + Valid.ToString() + ")")
                If Valid Then

                    Dim PrinterInfo As Util.PRINTER_INFO_2
                    ' If fetching info for one printer fails, that printer is reported in a
                    ' message box and skipped, so the rest of the list still loads. Each failing
                    ' printer raises its own box.
                    Try
                        PrinterInfo = Util.GetPrinterInfo(PrinterName)
                    Catch ex As Exception
                        MyTrace(TraceLevel.Error, ex.ToString())
                        SetStatusMessage(StatusMessageType.Error, ExDesc(ex))
                        MsgBox(ExDesc(ex, , , True), MsgBoxStyle.Critical, AssemblyTitle(True))
                        Continue For
                    End Try

                    If Tracing Then MyTrace(TraceLevel.Verbose, "     port=" + PrinterInfo.pPortName)

                    ' Uses Or, not OrElse, so IsExcludedPort always runs even when PrintToFile is
                    ' already True.
                    If DefaultSettings.PrintToFile Or IsExcludedPort(PrinterInfo.pPortName) Then
                        If Tracing Then MyTrace(TraceLevel.Info, PrinterName + " excluded: print to file/port")
                        Continue For
                    End If

                    ' Under Option Compare Text these literal matches ignore case, so a processor
                    ' named "CPWPRINT" is excluded too.
                    If PrinterInfo.pPrintProcessor = "cpwPrint" Then
                        If Tracing Then MyTrace(TraceLevel.Info, PrinterName + " excluded: processor is cpwPrint")
                        Continue For
                    End If

                    If PrinterInfo.pDriverName = "Google Cloud Printer" Then
                        If Tracing Then MyTrace(TraceLevel.Info, PrinterName + " excluded: driver is google")
                        Continue For
                    End If

                    If PrinterInfo.pPortName = "SHRFAX:" AndAlso PrinterName.StartsWith("\\") Then
                        If Tracing Then MyTrace(TraceLevel.Info, PrinterName + " excluded: printer is remote fax")
                        Continue For
                    End If

                    ' GcpName serves as both the row's text and the name of the printer's registry
                    ' subkey. AcceptButton_Click reopens the subkey using that row text.
                    Dim GcpName As String = CreatePrinterGCPName(PrinterName, PrinterInfo)

                    If Tracing Then MyTrace(TraceLevel.Verbose, "  gcpname=" + GcpName)
                    If Tracing Then MyTrace(TraceLevel.Verbose, "  comment=" + PrinterInfo.pComment)
                    If Tracing Then MyTrace(TraceLevel.Verbose, " location=" + PrinterInfo.pLocation)
                    If Tracing Then MyTrace(TraceLevel.Verbose, "   driver=" + PrinterInfo.pDriverName)
                    If Tracing Then MyTrace(TraceLevel.Verbose, "processor=" + PrinterInfo.pPrintProcessor)
                    If Tracing Then MyTrace(TraceLevel.Verbose, "   server=" + PrinterInfo.pServerName)
                    If Tracing Then MyTrace(TraceLevel.Verbose, "sharename=" + PrinterInfo.pShareName)
                    If Tracing Then MyTrace(TraceLevel.Verbose, "  default=" + DefaultSettings.IsDefaultPrinter.ToString)

                    Dim item As ListViewItem = PrinterList.Items.Add(GcpName)
                    ' Set only when the default printer is reached. It is not reset at the start
                    ' of a load, so a load with no default keeps the earlier value.
                    If DefaultSettings.IsDefaultPrinter Then DefaultPrinterDriver = PrinterInfo.pDriverName
                    item.UseItemStyleForSubItems = False
                    ' Opened writable and created if missing, so just listing a printer guarantees
                    ' it has a subkey. A new subkey has no Type value and therefore reads as
                    ' "Windows".
                    Dim PrinterRegistryKey As RegistryKey = PrintersRegistryKey.OpenSubKey(GcpName, True)
                    If PrinterRegistryKey Is Nothing Then
                        PrinterRegistryKey = PrintersRegistryKey.CreateSubKey(GcpName, RegistryKeyPermissionCheck.ReadWriteSubTree)
                    End If
                    ' Accept stores Enabled as 1 or 0. A missing value falls back to False, so new
                    ' printers start unchecked.
                    item.Checked = PrinterRegistryKey.GetValue("Enabled", False)
                    If Tracing Then MyTrace(TraceLevel.Info, "  enabled=" + item.Checked.ToString)
                    ' The Id is surfaced only for enabled printers. A disabled one gets an empty
                    ' Tag, which leaves its googleid column blank.
                    If item.Checked Then
                        item.Tag = PrinterRegistryKey.GetValue("Id", "")
                    Else
                        item.Tag = ""
                    End If
                    If Tracing Then MyTrace(TraceLevel.Info, "       id=" + item.Tag.ToString)

                    ' The subitem order and names must match the column layout. ClearPrinterStatus
                    ' finds "status" by name and Accept finds "displayname" by name.
                    Dim subitem As ListViewItem.ListViewSubItem = item.SubItems.Add("")
                    subitem.Name = "status"

                    subitem = item.SubItems.Add(PrinterRegistryKey.GetValue("JobCount", 0).ToString)
                    subitem.Name = "jobs"
                    If Tracing Then MyTrace(TraceLevel.Info, "     jobs=" + subitem.Text)

                    subitem = item.SubItems.Add(PrinterRegistryKey.GetValue("PageCount", 0).ToString)
                    subitem.Name = "pages"
                    If Tracing Then MyTrace(TraceLevel.Info, "    pages=" + subitem.Text)

                    subitem = item.SubItems.Add(PrinterRegistryKey.GetValue("ErrorCount", 0).ToString)
                    subitem.Name = "errors"
                    ' The stored count is compared as text, so "0" stays default-coloured and
                    ' anything else, such as "3", turns red. This shows because
                    ' UseItemStyleForSubItems was set False above.
                    If subitem.Text <> "0" Then subitem.ForeColor = Color.Red
                    If Tracing Then MyTrace(TraceLevel.Info, "   errors=" + subitem.Text)

                    subitem = item.SubItems.Add(PrinterRegistryKey.GetValue("DisplayName", ""))
                    subitem.Name = "displayname"
                    If Tracing Then MyTrace(TraceLevel.Info, " dispname=" + subitem.Text)

                    subitem = item.SubItems.Add(PrinterRegistryKey.GetValue("Type", "Windows"))
                    subitem.Name = "type"
                    If Tracing Then MyTrace(TraceLevel.Info, "     type=" + subitem.Text)

                    subitem = item.SubItems.Add(item.Tag)
                    subitem.Name = "googleid"
                    PrinterRegistryKey.Close()

                End If

            Next

            If Tracing Then MyTrace("at special printer load")

            ' Second pass over every subkey, including those just created in pass one. Only Email
            ' and Disk types are added, so Windows printers are not listed twice. For example, a
            ' subkey with Type "Disk" becomes a row, while one with no Type reads "Windows" and is
            ' skipped.
            Dim subkeys As String() = PrintersRegistryKey.GetSubKeyNames()
            For Each skey As String In subkeys

                If Tracing Then MyTrace("loading " + skey)

                ' Opened read-only because this pass only reads. A subkey that cannot be opened is
                ' skipped.
                Dim PrinterRegistryKey As RegistryKey = PrintersRegistryKey.OpenSubKey(skey)
                If PrinterRegistryKey Is Nothing Then Continue For

                Dim PrinterTypeName As String = PrinterRegistryKey.GetValue("Type", "Windows")
                ' The enum's ToString yields its member name, which is compared against the stored
                ' text without regard to case.
                If PrinterTypeName = PrinterTypes.Email.ToString() _
                 Or PrinterTypeName = PrinterTypes.Disk.ToString() Then

                    If Tracing Then MyTrace(TraceLevel.Info, "-----------------------------------------------------------------------")
                    If Tracing Then MyTrace(TraceLevel.Info, "create settings for " + skey + ";type=" + PrinterTypeName)

                    ' The row text is the subkey name itself, with no info lookup, because these
                    ' printers exist only in the registry.
                    Dim item As ListViewItem = PrinterList.Items.Add(skey)
                    item.Checked = PrinterRegistryKey.GetValue("Enabled", False)
                    If Tracing Then MyTrace(TraceLevel.Info, "  enabled=" + item.Checked.ToString)
                    If item.Checked Then
                        item.Tag = PrinterRegistryKey.GetValue("Id", "")
                    Else
                        item.Tag = ""
                    End If
                    If Tracing Then MyTrace(TraceLevel.Info, "       id=" + item.Tag.ToString)

                    Dim subitem As ListViewItem.ListViewSubItem = item.SubItems.Add("")
                    subitem.Name = "status"

                    subitem = item.SubItems.Add(PrinterRegistryKey.GetValue("JobCount", 0).ToString)
                    subitem.Name = "jobs"
                    If Tracing Then MyTrace(TraceLevel.Info, "     jobs=" + subitem.Text)

                    subitem = item.SubItems.Add(PrinterRegistryKey.GetValue("PageCount", 0).ToString)
                    subitem.Name = "pages"
                    If Tracing Then MyTrace(TraceLevel.Info, "    pages=" + subitem.Text)

                    subitem = item.SubItems.Add(PrinterRegistryKey.GetValue("ErrorCount", 0).ToString)
                    subitem.Name = "errors"
                    If subitem.Text <> "0" Then subitem.ForeColor = Color.Red
                    If Tracing Then MyTrace(TraceLevel.Info, "   errors=" + subitem.Text)

                    subitem = item.SubItems.Add(PrinterRegistryKey.GetValue("DisplayName", ""))
                    subitem.Name = "displayname"
                    If Tracing Then MyTrace(TraceLevel.Info, " dispname=" + subitem.Text)

                    subitem = item.SubItems.Add(PrinterRegistryKey.GetValue("Type", "Windows"))
                    subitem.Name = "type"
                    If Tracing Then MyTrace(TraceLevel.Info, "     type=" + subitem.Text)

                    subitem = item.SubItems.Add(item.Tag)
                    subitem.Name = "googleid"

                End If
                ' Closed, so the next load reads what the service wrote meanwhile (Mono reads a
                ' key from its file only when it is first opened).
                PrinterRegistryKey.Close()

            Next

            ' The flags scroll to a freshly created printer's row and are then cleared, so only
            ' the first reload after creation scrolls.
            If NewDiskPrinter Then
                PrinterList.FindItemWithText("New Disk Printer").EnsureVisible()
                NewDiskPrinter = False
            End If
            If NewEmailPrinter Then
                PrinterList.FindItemWithText("New Email Printer").EnsureVisible()
                NewEmailPrinter = False
            End If
            If Tracing Then MyTrace(TraceLevel.Info)
            If Tracing Then MyTrace(TraceLevel.Info, "  defaultdriver=" + DefaultPrinterDriver)

        Catch ex As System.ComponentModel.Win32Exception
            SetStatusMessage(StatusMessageType.Error, ExDesc(ex))
            If ex.NativeErrorCode = 1722 Then
                MsgBox(ExDesc(ex, , , True) + vbCrLf + vbCrLf + "Is the Print Spooler Service running?", MsgBoxStyle.Critical, AssemblyTitle(True))
            Else
                MsgBox(ExDesc(ex, , , True), MsgBoxStyle.Critical, AssemblyTitle(True))
            End If
            Exit Try
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString())
            SetStatusMessage(StatusMessageType.Error, ExDesc(ex))
            MsgBox(ExDesc(ex, , , True), MsgBoxStyle.Critical, AssemblyTitle(True))
            Exit Try
        Finally
            ' Runs on every exit path, so a failed load still releases the guard and restores the
            ' cursor.
            PrinterLoadInProgress = False
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Blanks only the status column of every row and leaves the counters alone. It relies on every
    ''' row having a subitem named "status".
    ''' </summary>
    Private Sub ClearPrinterStatus()

        If Tracing Then MyTrace(TraceLevel.Info)
        For Each item As ListViewItem In PrinterList.Items
            Dim subitem As ListViewItem.ListViewSubItem
            subitem = item.SubItems("status")
            subitem.Text = ""
        Next

    End Sub

    Private Sub HideButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HideButton.Click
        If Tracing Then MyTrace(TraceLevel.Info)
        If PrinterLoadInProgress Then Return

        ' Hides the window instead of closing it. Resetting WindowState means the window comes
        ' back at normal size rather than minimized.
        Me.ShowInTaskbar = False
        Me.Visible = False
        Me.WindowState = FormWindowState.Normal
    End Sub

    Private Sub AcceptButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AcceptConfigButton.Click

        Dim GenRefreshToken As Boolean = False

        If Tracing Then MyTrace(TraceLevel.Info)
        If PrinterLoadInProgress Then Exit Sub

        ErrorProvider.Clear()
        PrinterList.Scrollable = False
        PrinterList.Scrollable = True

        If OAuth2Authentication Then
            ' A refresh token is requested only when the authorization code differs from the last
            ' saved one.
            If OAuth2AuthorizationCode <> SaveAuthorizationCode Then GenRefreshToken = True
            ' Uses And, not AndAlso, so OrigAuthorizationCode.Length is evaluated even when
            ' nothing changed. OrigAuthorizationCode must therefore be non-Nothing here.
            If GenRefreshToken And OrigAuthorizationCode.Length <> 0 Then
                MyTrace(TraceLevel.Error, "AuthCode Changed")
            End If
        Else
            ' All validation runs before any registry write. A failed check exits with the
            ' registry unchanged.
            If Not EditLength(LoginBox, LoginEmail, 0) Then Exit Sub
            If Not EditLength(PasswordBox, LoginPassword, 0) Then Exit Sub
        End If

        If Not EditNumeric(PollingIntervalBox, PollingInterval, 30) Then Exit Sub
        If Not EditNumeric(NetworkTimeoutBox, NetworkTimeout, 10) Then Exit Sub
        ' With the Free edition, more than one checked row blocks the save entirely.
        If License = LicenseCode.Free And PrinterList.CheckedItems.Count > 1 Then
            SetStatusMessage(StatusMessageType.Error, "Only one printer may be selected with the Free Edition.")
            Exit Sub
        End If

        ' A Boolean stored as DWord, which gives 1 or 0 in the registry.
        SystemRegistryKey.SetValue("UseOAuth2", OAuth2Authentication, RegistryValueKind.DWord)
        If OAuth2Authentication Then
            If GenRefreshToken Then
                ' When the authorization code changed, the stored refresh token is overwritten
                ' with the literal "update" and the new code is saved encrypted.
                SystemRegistryKey.SetValue("OAuth2RefreshToken", "update")
                SystemRegistryKey.SetValue("OAuth2AuthCode", EncryptString(OAuth2AuthorizationCode))
            End If
            ' Records the code just saved, so saving again without editing it does not regenerate
            ' the token.
            SaveAuthorizationCode = OAuth2AuthorizationCode
        Else
            SystemRegistryKey.SetValue("LoginEmail", LoginEmail)
            SystemRegistryKey.SetValue("LoginPassword", EncryptString(LoginPassword))
        End If
        SystemRegistryKey.SetValue("PollingInterval", PollingInterval)
        SystemRegistryKey.SetValue("NetworkTimeout", NetworkTimeout)
        SystemRegistryKey.SetValue("MaxResolution", MaxResolution)

        ' Writes Enabled and DisplayName for every row, Windows, Email and Disk alike, and creates
        ' the subkey if it has disappeared since the load.
        For Each item As ListViewItem In PrinterList.Items
            Dim PrinterRegistryKey As RegistryKey = PrintersRegistryKey.OpenSubKey(item.Text, True)
            If PrinterRegistryKey Is Nothing Then
                PrinterRegistryKey = PrintersRegistryKey.CreateSubKey(item.Text, RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If
            If item.Checked Then
                PrinterRegistryKey.SetValue("Enabled", 1)
            Else
                PrinterRegistryKey.SetValue("Enabled", 0)
            End If
            PrinterRegistryKey.SetValue("DisplayName", item.SubItems("displayname").Text, RegistryValueKind.String)
            PrinterRegistryKey.Close()
        Next

        ' A fixed format with the English culture keeps the timestamp text independent of the
        ' user's regional settings.
        SystemRegistryKey.SetValue("ConfigChange", Now.ToString("M\/d\/yyyy H\:mm\:ss", English), RegistryValueKind.String)
        ' Written out now: the service reads the key when it starts (Mono writes it seconds later).
        SystemRegistryKey.Flush()
        ' ServiceController caches Status, so it is refreshed before deciding whether to restart
        ' or start.
        Me.ServiceController.Refresh()

        ' A running or paused service is restarted to pick up the new settings. A stopped one is
        ' started through the Start button's handler.
        If Me.ServiceController.Status = ServiceControllerStatus.Running _
          Or Me.ServiceController.Status = ServiceControllerStatus.Paused Then
            SetStatusMessage(StatusMessageType.Ok, "Configuration Saved - Service Restarting...")
            Application.DoEvents()
            RestartService()
        Else
            SetStatusMessage(StatusMessageType.Ok, "Configuration Saved - Service Starting...")
            StartButton_Click(sender, e)
        End If

    End Sub

End Class
