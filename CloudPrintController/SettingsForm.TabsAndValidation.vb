' Copies settings between the shared settings values and the controls on several tabs, checks
' fields as focus leaves them, and remembers the window's position and size in the registry. Each
' Initialize method fills a tab from the settings, and its Save counterpart writes the controls
' back. Accept runs ValidateChildren first, so the Validating handlers can cancel before any Save
' runs; it then saves all tabs and closes with DialogResult.OK. A failing Validating handler
' switches to the owning tab, flags the control through SetError and sets e.Cancel; the matching
' Validated handler clears the flag once the field passes. Option Compare Text makes the string
' comparisons here case-insensitive, including the screen name and root folder checks.
Option Compare Text

Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports Microsoft.Win32

Partial Public Class SettingsForm
    Inherits Form

    ''' <summary>
    ''' Called from AcceptButton_Click after ValidateChildren succeeds. By then the threshold's
    ''' Validating handler has limited its text to a whole number from 0 to 10, so Integer.Parse
    ''' does not throw here, and both folder boxes have been checked to name existing non-root
    ''' directories.
    ''' </summary>
    Private Sub SaveMoreTab()
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        AdminEmail = AdminEmailBox.Text
        FaxServer = FaxServerBox.Text
        FaxCoverPage = FaxCoverPageBox.Text
        FileDirectory = WorkingFolderBox.Text
        SubmissionDirectoryPath = SubmissionFolderBox.Text
        MonochromeThreshold = Integer.Parse(MonoChromeThresholdBox.Text)
    End Sub

    ''' <summary>
    ''' Mirrors SaveProxyTab field for field. A setting added to one must also be added to the
    ''' other, or it will either not be shown or not be saved.
    ''' </summary>
    Private Sub InitializeProxyTab()
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        EnableProxyBox.Checked = UseProxySettings
        HttpServerBox.Text = HttpProxy
        HttpsServerBox.Text = HttpsProxy
        ProxyUserNameBox.Text = HttpProxyUser
        ProxyPasswordBox.Text = HttpProxyPassword
    End Sub

    Private Sub SaveProxyTab()
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        UseProxySettings = EnableProxyBox.Checked
        HttpProxy = HttpServerBox.Text
        HttpsProxy = HttpsServerBox.Text
        HttpProxyUser = ProxyUserNameBox.Text
        HttpProxyPassword = ProxyPasswordBox.Text
    End Sub

    Private Sub InitializeProTab()
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        LogToDiskBox.Checked = LogToDisk
        LogHeaderBox.Checked = LogHeader
        LogFileDelimiterBox.Text = LogDelimiter
        ArchiveDaysBox.Value = ArchiveDays
        ArchiveDownloadedBox.Checked = ArchiveDownloaded
        ArchiveSubmissionsBox.Checked = ArchiveSubmitted
        ' Quiet periods and blacklisted users are held in the Local fields rather than in
        ' controls. The shared settings are reassigned from those fields only in SaveProTab, so
        ' changes kept there reach the settings only when Accept succeeds.
        LocalQuietPeriods = QuietPeriods
        LocalQuietPeriodAction = QuietPeriodAction
        LocalBlackListedUsers = BlackListedUsers
        LocalBlackListedUsersAction = BlackListedUsersAction
        AudioNotificationBox.Checked = AlarmsEnabled
        SoundFileBox.Text = AlarmSoundFile
        NotificationRepeatBox.Value = AlarmRepeatMax
        NotificationIntervalBox.Value = AlarmInterval
    End Sub

    Private Sub SaveProTab()
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        LogToDisk = LogToDiskBox.Checked
        LogHeader = LogHeaderBox.Checked
        LogDelimiter = LogFileDelimiterBox.Text
        ' CInt on the control's Decimal Value rounds to the nearest integer, with halves going to
        ' the even number (2.5 becomes 2). This only matters if the box allows fractional steps.
        ArchiveDays = CInt(ArchiveDaysBox.Value)
        ArchiveDownloaded = ArchiveDownloadedBox.Checked
        ArchiveSubmitted = ArchiveSubmissionsBox.Checked
        QuietPeriods = LocalQuietPeriods
        QuietPeriodAction = LocalQuietPeriodAction
        BlackListedUsersAction = LocalBlackListedUsersAction
        BlackListedUsers = LocalBlackListedUsers
        AlarmsEnabled = AudioNotificationBox.Checked
        AlarmSoundFile = SoundFileBox.Text
        AlarmRepeatMax = CInt(NotificationRepeatBox.Value)
        AlarmInterval = CInt(NotificationIntervalBox.Value)
    End Sub

    Private Sub InitializeDiagnosticsTab()
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        ' Any trace level other than Off shows as checked, so the box cannot show which level is
        ' stored.
        If TraceFlag.Level = TraceLevel.Off Then TraceBox.Checked = False Else TraceBox.Checked = True
        V2TraceBox.Checked = V2Trace
        DumpJsonBox.Checked = DumpJson
        ErrorReportingBox.Checked = ErrorReporting
        LogErrorsBox.Checked = LogErrorsToDisk
    End Sub

    Private Sub SaveDiagnosticsTab()
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        ' Checked always writes Verbose. For example, a stored level of Warning becomes Verbose
        ' once Accept runs with the box still checked.
        If TraceBox.Checked Then TraceFlag.Level = TraceLevel.Verbose Else TraceFlag.Level = TraceLevel.Off
        V2Trace = V2TraceBox.Checked
        DumpJson = DumpJsonBox.Checked
        ErrorReporting = ErrorReportingBox.Checked
        LogErrorsToDisk = LogErrorsBox.Checked
    End Sub

    Private Sub InitializeSmtpTab()
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        SmtpEnableBox.Checked = SmtpEnabled
        SmtpServerBox.Text = SmtpServer
        ' The port is shown as text, and SaveSmtpTab parses it back with Integer.Parse.
        SmtpPortBox.Text = SmtpPort.ToString
        SmtpLoginBox.Text = SmtpLogin
        SmtpPasswordBox.Text = SmtpPassword
        SmtpSSLBox.Checked = SmtpSSL
        SmtpFromBox.Text = SmtpFrom
        SmtpSenderBox.Text = SmtpSender
        SmtpSubjectBox.Text = SmtpSubject
    End Sub

    Private Sub SaveSmtpTab()
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        SmtpEnabled = SmtpEnableBox.Checked
        SmtpServer = SmtpServerBox.Text
        ' Integer.Parse throws FormatException or OverflowException if the text is not a whole
        ' number in Int32 range. That stops AcceptButton_Click, leaving the remaining SMTP
        ' settings unwritten and the form open.
        SmtpPort = Integer.Parse(SmtpPortBox.Text)
        SmtpLogin = SmtpLoginBox.Text
        SmtpPassword = SmtpPasswordBox.Text
        SmtpFrom = SmtpFromBox.Text
        SmtpSender = SmtpSenderBox.Text
        SmtpSubject = SmtpSubjectBox.Text
        SmtpSSL = SmtpSSLBox.Checked
    End Sub

    ''' <summary>
    ''' Saves the position only in the normal window state, so a minimized or maximized position
    ''' never replaces the restored bounds. Nothing is written while FormLoad is True, so
    ''' positioning done during load is not written back. Values are stored as registry DWORDs.
    ''' </summary>
    Private Sub SettingsForm_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        If (Me.WindowState = FormWindowState.Normal) And Not FormLoad Then
            SystemRegistryKey.SetValue("SettingsWindowTop", Location.Y, RegistryValueKind.DWord)
            SystemRegistryKey.SetValue("SettingsWindowLeft", Location.X, RegistryValueKind.DWord)
            ' Stores the index into Screen.AllScreens of the screen that Screen.FromControl picks,
            ' which is the one holding the largest part of the form. The match is on DeviceName,
            ' and under Option Compare Text it is case-insensitive. If nothing matches, the
            ' previously stored index stays.
            For i As Integer = 0 To Screen.AllScreens.Length - 1
                If Screen.AllScreens(i).DeviceName = Screen.FromControl(Me).DeviceName Then
                    SystemRegistryKey.SetValue("SettingsWindowScreen", i, RegistryValueKind.DWord)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Uses the same guards and screen lookup as SettingsForm_Move, so a resize also refreshes the
    ''' stored screen index.
    ''' </summary>
    Private Sub SettingsForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If (Me.WindowState = FormWindowState.Normal) And Not FormLoad Then
            SystemRegistryKey.SetValue("SettingsWindowHeight", Me.Height, RegistryValueKind.DWord)
            SystemRegistryKey.SetValue("SettingsWindowWidth", Me.Width, RegistryValueKind.DWord)
            For i As Integer = 0 To Screen.AllScreens.Length - 1
                If Screen.AllScreens(i).DeviceName = Screen.FromControl(Me).DeviceName Then
                    SystemRegistryKey.SetValue("SettingsWindowScreen", i, RegistryValueKind.DWord)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' The values are not in display order. Clear is 0, and any value not listed in
    ''' SetStatusMessage keeps the current image but still replaces the text. Ok and Processing
    ''' are the names SettingsForm.LoadAndBasicTab.vb uses for Success and Busy.
    ''' </summary>
    Private Enum StatusMessageType As Integer
        Clear = 0
        Info = 2
        Warning = 3
        [Error] = 4
        Success = 1
        Busy = 5
        Ok = 1
        Processing = 5
    End Enum

    ''' <summary>
    ''' Ok and Processing share values with Success and Busy, so they land in those cases. The image
    ''' is set before the text, and Clear removes the icon.
    ''' </summary>
    Private Sub SetStatusMessage(ByVal MessageType As StatusMessageType, ByVal Message As String)
        If Tracing Then MyTrace(TraceLevel.Info, Message, 0)
        Select Case MessageType
            Case StatusMessageType.Info
                StatusMessage.Image = SmallImageList.Images("info")
            Case StatusMessageType.Warning
                StatusMessage.Image = SmallImageList.Images("warning")
            Case StatusMessageType.Error
                StatusMessage.Image = SmallImageList.Images("error")
            Case StatusMessageType.Success
                StatusMessage.Image = SmallImageList.Images("ok")
            Case StatusMessageType.Busy
                StatusMessage.Image = SmallImageList.Images("gear3")
            Case StatusMessageType.Clear
                StatusMessage.Image = Nothing
        End Select
        StatusMessage.Text = Message
    End Sub

    Private Sub AcceptButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyAcceptButton.Click

        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        ' ValidateChildren raises Validating on the child controls and returns False when a
        ' handler sets e.Cancel. The failing handler has already switched tabs and flagged the
        ' control, so returning here leaves the form open for correction.
        If Not ValidateChildren() Then
            Exit Sub
        End If
        ' Tabs are written only after validation passes, so the range-checked fields are saved
        ' only in their valid form. If one Save method throws, the tabs after it stay unsaved and
        ' the form does not close.
        SaveBasicTab()
        SaveMoreTab()
        SaveDiagnosticsTab()
        SaveProxyTab()
        SaveProTab()
        SaveSmtpTab()

        ' A caller that shows the form modally can read DialogResult.OK to learn that every tab
        ' was written.
        DialogResult = Windows.Forms.DialogResult.OK
        Close()

    End Sub

    ''' <summary>
    ''' Only traces. No Save method runs here, so edits made on any tab are not written to the
    ''' settings.
    ''' </summary>
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyCancelButton.Click
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
    End Sub

    ''' <summary>
    ''' Closes without running any Save method or setting DialogResult, so edits are not written.
    ''' </summary>
    Private Sub UploadTraceFilesButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UploadTraceFilesButton.Click
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        Close()
    End Sub

    ''' <summary>
    ''' Control is typed Object, so Text and Select(start, length) are resolved at run time, and it
    ''' must be a text control. The status bar reads the message back from the ErrorProvider.
    ''' Selecting the whole text lets the user type over the bad value straight away.
    ''' </summary>
    Private Sub SetError(ByVal Control As Object, ByVal Message As String)
        ErrorProvider.SetError(Control, Message)
        SetStatusMessage(StatusMessageType.Error, ErrorProvider.GetError(Control))
        Control.Select(0, Control.Text.Length)
    End Sub

    ''' <summary>
    ''' Checks for an existing error first, so a field that was already valid does not blank a
    ''' status message set elsewhere.
    ''' </summary>
    Private Sub ClearError(ByVal Control As Windows.Forms.Control)
        If ErrorProvider.GetError(Control).Length <> 0 Then
            ErrorProvider.SetError(Control, "")
            SetStatusMessage(StatusMessageType.Clear, "")
        End If
    End Sub

    ''' <summary>
    ''' One Validated handler is shared by the three numeric boxes. Validated fires only when
    ''' Validating was not cancelled.
    ''' </summary>
    Private Sub IPCPortBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles IPCPortBox.Validated, SmtpPortBox.Validated, MonoChromeThresholdBox.Validated
        ClearError(sender)
    End Sub

    Private Sub IPCPortBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles IPCPortBox.Validating
        Dim IPCPort As Integer
        ' The empty Then branch means success, and everything else falls to Else. For example,
        ' '80' parses but is below 1000, '70000' is above 65535, and 'abc' fails TryParse, so all
        ' three are rejected, while '8080' passes.
        If Integer.TryParse(sender.Text, IPCPort) AndAlso IPCPort >= 1000 And IPCPort <= 65535 _
         Then
        Else
            ' The tab is switched first so the flagged control is visible when SetError selects
            ' its text.
            TabControl.SelectedTab = BasicTab
            SetError(sender, "Invalid Port, must be 1000-65535.")
            e.Cancel = True
        End If
    End Sub

    Private Sub MonochromeThresholdBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MonoChromeThresholdBox.Validating
        ' Accepts only whole numbers from 0 through 10. For example, '11', '-1' and '5.5' are all
        ' rejected, since TryParse into Integer refuses decimals.
        Dim Value As Integer
        If Integer.TryParse(sender.Text, Value) AndAlso Value >= 0 And Value <= 10 _
         Then
        Else
            TabControl.SelectedTab = MoreTab
            SetError(sender, "Invalid Threshold, must be 0-10.")
            e.Cancel = True
        End If
    End Sub

    Private Sub AdminEmailBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles AdminEmailBox.Validated
        ClearError(sender)
    End Sub

    Private Sub AdminEmailBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AdminEmailBox.Validating
        If Tracing Then MyTrace(TraceLevel.Info, sender.text, 0)
        ' An empty admin address is allowed and skips the pattern check.
        If sender.text.length = 0 Then
            Exit Sub
        End If
        If Not (New Regex("^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$")).IsMatch(sender.Text) Then
            TabControl.SelectedTab = MoreTab
            SetError(sender, "Invalid Email Address.")
            e.Cancel = True
        End If
    End Sub

    Private Sub LogFileDelimiterBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles LogFileDelimiterBox.Validated
        ClearError(sender)
    End Sub

    Private Sub LogFileDelimiterBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles LogFileDelimiterBox.Validating
        If Tracing Then MyTrace(TraceLevel.Info, sender.text, 0)
        ' The delimiter may not be empty; any non-empty text, even several characters, passes.
        If sender.text.length = 0 Then
            TabControl.SelectedTab = ProTab
            SetError(sender, "Delimiter required.")
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    Private Sub WorkingFolderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WorkingFolderButton.Click
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        FolderBrowserDialog.Description = "Select Working Folder"
        ' RootFolder limits the browse tree to the common application data folder and the folders
        ' below it. A folder elsewhere has to be typed into the box instead.
        FolderBrowserDialog.RootFolder = Environment.SpecialFolder.CommonApplicationData
        FolderBrowserDialog.ShowNewFolderButton = True
        ' The chosen path goes into the box only on OK, and it is checked like typed text when the
        ' box validates.
        If FolderBrowserDialog.ShowDialog = Windows.Forms.DialogResult.OK Then WorkingFolderBox.Text = FolderBrowserDialog.SelectedPath
    End Sub

    Private Sub WorkingFolderBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles WorkingFolderBox.Validated
        ClearError(sender)
    End Sub

    Private Sub WorkingFolderBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles WorkingFolderBox.Validating
        If Tracing Then MyTrace(TraceLevel.Info, sender.text, 0)
        ' DirectoryExists is False for empty text, so the working folder cannot be left blank and
        ' must already exist.
        If Not My.Computer.FileSystem.DirectoryExists(sender.text) Then
            TabControl.SelectedTab = MoreTab
            SetError(sender, "Folder Not Found.")
            e.Cancel = True
            Exit Sub
        End If
        ' A path that equals its own root, such as 'C:\', is rejected, and under Option Compare
        ' Text 'c:\' is caught too. A subfolder like 'C:\Work' passes.
        If My.Computer.FileSystem.GetDirectoryInfo(sender.text).Root.Name = sender.text Then
            TabControl.SelectedTab = MoreTab
            SetError(sender, "Folder cannot be a root folder.")
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Uses the same dialog setup as WorkingFolderButton_Click, but the result goes to
    ''' SubmissionFolderBox.
    ''' </summary>
    Private Sub MonitoringFolderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MonitoringFolderButton.Click
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        FolderBrowserDialog.Description = "Select Monitoring Folder"
        FolderBrowserDialog.RootFolder = Environment.SpecialFolder.CommonApplicationData
        FolderBrowserDialog.ShowNewFolderButton = True
        If FolderBrowserDialog.ShowDialog = Windows.Forms.DialogResult.OK Then SubmissionFolderBox.Text = FolderBrowserDialog.SelectedPath
    End Sub

    Private Sub MonitoringFolderBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SubmissionFolderBox.Validated
        ClearError(sender)
    End Sub

    ''' <summary>
    ''' Applies the same existence and non-root rules as WorkingFolderBox_Validating and also
    ''' reports on the More tab.
    ''' </summary>
    Private Sub MonitoringFolderBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SubmissionFolderBox.Validating
        If Tracing Then MyTrace(TraceLevel.Info, sender.text, 0)
        If Not My.Computer.FileSystem.DirectoryExists(sender.text) Then
            TabControl.SelectedTab = MoreTab
            SetError(sender, "Folder Not Found.")
            e.Cancel = True
            Exit Sub
        End If
        If My.Computer.FileSystem.GetDirectoryInfo(sender.text).Root.Name = sender.text Then
            TabControl.SelectedTab = MoreTab
            SetError(sender, "Folder cannot be a root folder.")
            e.Cancel = True
        End If
    End Sub

    Private Sub MaxResolutionBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MaxResolutionBox.Validated
        ClearError(sender)
    End Sub

    Private Sub MaxResolutionBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MaxResolutionBox.Validating
        Dim MaxResolution As Integer
        ' Accepts whole numbers from 96 through 600. For example, '72' and '1200' fail and switch
        ' to the Basic tab.
        If Integer.TryParse(sender.Text, MaxResolution) AndAlso MaxResolution >= 96 And MaxResolution <= 600 Then
        Else
            TabControl.SelectedTab = BasicTab
            SetError(sender, "Invalid Resolution, must be 96-600.")
            e.Cancel = True
        End If
    End Sub

    Private Sub SmtpServerBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SmtpServerBox.Validated
        ClearError(sender)
    End Sub

    Private Sub SmtpServerBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SmtpServerBox.Validating
        If Tracing Then MyTrace(TraceLevel.Info, sender.text, 0)
        ' Each SMTP check returns early when SMTP is off, so blank SMTP fields are allowed while
        ' it is disabled.
        If Not SmtpEnableBox.Checked Then Exit Sub
        If sender.text.length = 0 Then
            ' SelectTab(SMTPTab) has the same effect as assigning SelectedTab in the other
            ' handlers.
            TabControl.SelectTab(SMTPTab)
            SetError(sender, "Server required.")
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    Private Sub SmtpLoginBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SmtpLoginBox.Validated
        ClearError(sender)
    End Sub

    ''' <summary>
    ''' Login and password are both required whenever SMTP is enabled, and their handlers differ
    ''' only in the message.
    ''' </summary>
    Private Sub SmtpLoginBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SmtpLoginBox.Validating
        If Tracing Then MyTrace(TraceLevel.Info, sender.text, 0)
        If Not SmtpEnableBox.Checked Then Exit Sub
        If sender.text.length = 0 Then
            TabControl.SelectTab(SMTPTab)
            SetError(sender, "Login required.")
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    Private Sub SmtpPasswordBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SmtpPasswordBox.Validated
        ClearError(sender)
    End Sub

    Private Sub SmtpPasswordBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SmtpPasswordBox.Validating
        If Tracing Then MyTrace(TraceLevel.Info, sender.text, 0)
        If Not SmtpEnableBox.Checked Then Exit Sub
        If sender.text.length = 0 Then
            TabControl.SelectTab(SMTPTab)
            SetError(sender, "Password required.")
            e.Cancel = True
            Exit Sub
        End If
    End Sub

    Private Sub SmtpSenderBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SmtpSenderBox.Validated
        ClearError(sender)
    End Sub

    Private Sub SmtpSenderBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SmtpSenderBox.Validating
        If Tracing Then MyTrace(TraceLevel.Info, sender.text, 0)
        If Not SmtpEnableBox.Checked Then Exit Sub
        ' Uses the same pattern as the admin address, but with SMTP enabled there is no exit for
        ' empty text. A blank sender therefore fails, because the pattern needs at least one
        ' character before the at sign.
        If Not (New Regex("^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$")).IsMatch(sender.Text) Then
            TabControl.SelectTab(SMTPTab)
            SetError(sender, "Invalid Email Address.")
            e.Cancel = True
        End If
    End Sub

    Private Sub SmtpSubjectBox_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles SmtpSubjectBox.Validated
        ClearError(sender)
    End Sub

    Private Sub SmtpSubjectBox_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles SmtpSubjectBox.Validating
        If Tracing Then MyTrace(TraceLevel.Info, sender.text, 0)
        ' With SMTP enabled the subject must be non-empty; any text at all passes.
        If Not SmtpEnableBox.Checked Then Exit Sub
        If sender.text.length = 0 Then
            TabControl.SelectTab(SMTPTab)
            SetError(sender, "Subject required.")
            e.Cancel = True
            Exit Sub
        End If
    End Sub

End Class
