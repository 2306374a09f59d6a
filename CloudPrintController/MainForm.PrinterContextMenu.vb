' Persists the controller's settings to the registry and handles the main form's printer, help and
' test-print commands. SaveSettings writes each setting as a value under SystemRegistryKey,
' flushes the key, then updates auto-start and may restart the controller. The printer handlers
' act on the first selected row of PrinterList: they send a command string, open JobListForm or
' SpecialPrinterPropertiesForm in a chosen mode, or add or delete a subkey of PrintersRegistryKey
' and then call MainFormVisibleChanged. AddTrustedSites and RemoveTrustedSites work as a pair
' through the ESCInstalled, Google, Gstatic and YouTube fields. FileMenuTestPrint runs a print
' dialog, then a page setup dialog, then a print preview, and keeps the chosen printer, paper,
' orientation and margins in fields for the next run.
Option Explicit On

Imports System.Threading.Thread
Imports Microsoft.Win32

Partial Public Class MainForm
  Inherits System.Windows.Forms.Form

  '
  '****************** MAIN FORM TOP-LEVEL MENU AND BUTTON HANDLERS *******************************************
  '

#Region " Menu and Button Handler code "

  ''' <summary>
  ''' Writes every setting field to its own named value under SystemRegistryKey, so the name given
  ''' to SetValue is the name that must be read back on startup. Booleans and integers are stored as
  ''' DWORDs and text as strings.
  ''' </summary>
  Private Sub SaveSettings()
    Dim BlackListedUsers As String
    Dim I As Integer

    If Tracing Then MyTrace(TraceLevel.Info, "", 0)
    ' DoEvents lets the status message paint before the two-second pause, which would otherwise
    ' block the UI thread with the old text still showing.
    SetStatusMessage(StatusMessageType.Processing, "Saving Settings, will Restart...please wait.", Nothing)
    Application.DoEvents()
    Sleep(2000)
    ' Only the Verbose trace level is kept across a restart; any other level is saved as 0.
    If TraceFlag.Level = TraceLevel.Verbose Then
      SystemRegistryKey.SetValue("Trace", CInt(TraceLevel.Verbose), RegistryValueKind.DWord)
    Else
      SystemRegistryKey.SetValue("Trace", 0, RegistryValueKind.DWord)
    End If
    SystemRegistryKey.SetValue("V2Trace", V2Trace, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("DumpJson", DumpJson, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("UseOAuth2", OAuth2Authentication, RegistryValueKind.DWord)

    ' With no RegistryValueKind given, the registry type is inferred from the runtime type of
    ' MaxResolution.
    SystemRegistryKey.SetValue("MaxResolution", MaxResolution)
    SystemRegistryKey.SetValue("StatusPort", StatusPort, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("PageFormattingMode", PageFormattingMode, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("CheckForUpdates", CheckForUpdates, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("FileDirectory", FileDirectory, RegistryValueKind.String)
    SystemRegistryKey.SetValue("SubmissionDirectoryPath", SubmissionDirectoryPath, RegistryValueKind.String)
    SystemRegistryKey.SetValue("StartMinimized", StartMinimized, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("MinimizeToTaskTray", MinimizeToTaskTray, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("IgnoreRemotePrinters", IgnoreRemotePrinters, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("FormNameRetrieval", FormNameRetrieval, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("Spl2Xps", SPL2XPS, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("AcceptXps", AcceptXPS, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("ErrorReporting", ErrorReporting, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("InvertJobTitle", InvertJobTitle, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("DrawPageBoundary", DrawPageBoundary, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("ForceRawToTxt", ForceRawToTxt, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("AutoLandscape", AutoLandscape, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("MonochromeThreshold", MonochromeThreshold, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("ScalePosition", ScalePosition, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("DeleteGCPHistory", DeleteGCPHistory, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("LogToWindowsEL", LogToWindowsEL, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("LogToDisk", LogToDisk, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("LogHeader", LogHeader, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("LogDelimiter", LogDelimiter, RegistryValueKind.String)
    SystemRegistryKey.SetValue("LogErrorsToDisk", LogErrorsToDisk, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("ArchiveDownloaded", ArchiveDownloaded, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("ArchiveSubmitted", ArchiveSubmitted, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("ArchiveDays", ArchiveDays, RegistryValueKind.DWord)

    SystemRegistryKey.SetValue("UseProxySettings", UseProxySettings, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("FaxServer", FaxServer, RegistryValueKind.String)
    SystemRegistryKey.SetValue("FaxCoverPage", FaxCoverPage, RegistryValueKind.String)

    ' AdminEmail, the proxy password and the SMTP login, password, from and sender go through
    ' EncryptString, as ReadConfiguration decrypts them. HttpProxyUser is stored as given.
    SystemRegistryKey.SetValue("AdminEmail", EncryptString(AdminEmail), RegistryValueKind.String)
    SystemRegistryKey.SetValue("HttpProxyUser", HttpProxyUser)
    SystemRegistryKey.SetValue("HttpProxyPassword", EncryptString(HttpProxyPassword))

    SystemRegistryKey.SetValue("SmtpEnabled", SmtpEnabled, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("SmtpServer", SmtpServer, RegistryValueKind.String)
    SystemRegistryKey.SetValue("SmtpLogin", EncryptString(SmtpLogin), RegistryValueKind.String)
    SystemRegistryKey.SetValue("SmtpPassword", EncryptString(SmtpPassword), RegistryValueKind.String)
    SystemRegistryKey.SetValue("SmtpPort", SmtpPort, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("SmtpSSL", SmtpSSL, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("SmtpFrom", EncryptString(SmtpFrom), RegistryValueKind.String)
    SystemRegistryKey.SetValue("SmtpSender", EncryptString(SmtpSender), RegistryValueKind.String)
    SystemRegistryKey.SetValue("SmtpSubject", SmtpSubject, RegistryValueKind.String)

    SystemRegistryKey.SetValue("PrintLowPriority", PrintLowPriority, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("SubmitLowPriority", SubmitLowPriority, RegistryValueKind.DWord)

    SystemRegistryKey.SetValue("AlarmsEnabled", AlarmsEnabled, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("AlarmRepeatMax", AlarmRepeatMax, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("AlarmInterval", AlarmInterval, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("AlarmSoundFile", AlarmSoundFile, RegistryValueKind.String)
    SystemRegistryKey.SetValue("ConfirmAdminRestart", ConfirmAdminRestart, RegistryValueKind.DWord)

    SystemRegistryKey.SetValue("QuietPeriodAction", QuietPeriodAction, RegistryValueKind.DWord)
    SystemRegistryKey.SetValue("QuietPeriods", QuietPeriods, RegistryValueKind.String)

    SystemRegistryKey.SetValue("BlackListedUsersAction", BlackListedUsersAction, RegistryValueKind.DWord)

    SystemRegistryKey.SetValue("JobTrackingNotify", JobTrackingNotify, RegistryValueKind.DWord)

    ' Joins the blacklist array with ";" and no trailing separator, e.g. {"ann", "bob"} gives
    ' "ann;bob". An empty array saves an empty string.
    BlackListedUsers = ""
    For I = 0 To Main.BlackListedUsers.Length - 1
      If I <> 0 Then BlackListedUsers &= ";"
      BlackListedUsers &= Main.BlackListedUsers(I)
    Next
    SystemRegistryKey.SetValue("BlackListedUsers", BlackListedUsers, RegistryValueKind.String)
    ' Written out before this process ends (Mono writes the key seconds later).
    SystemRegistryKey.Flush()

    ' RestartController runs only when SetAutoStart returns False, so the restart announced in the
    ' status message depends on that result.
    If Not SetAutoStart(AutoStart) Then
      RestartController("restart", False)
    End If
  End Sub
#End Region

#Region " Printer Context Menu Handler code "

  ''' <summary>
  ''' Needs a selected printer row, because SelectedItems(0) throws when the selection is empty. The
  ''' same "printer&lt;sep&gt;name&lt;sep&gt;held" command is sent whether the item is checked or
  ''' not; Checked only picks the status text.
  ''' </summary>
  Private Sub PrinterContextMenuHold_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PrinterContextMenuHold.Click
    If Tracing Then MyTrace(TraceLevel.Info, "", 0)
    Dim item As ListViewItem = PrinterList.SelectedItems(0)
    SendCommand("printer" & CmdSep & item.Text & CmdSep & "held")
    If CType(sender, ToolStripMenuItem).Checked Then
      SetStatusMessage(StatusMessageType.Info, "Printer Hold Request sent to Service.", Nothing)
    Else
      SetStatusMessage(StatusMessageType.Info, "Printer Release Request sent to Service.", Nothing)
    End If
  End Sub

  ''' <summary>
  ''' Reuses an existing JobListForm or builds one. It then sets the four mode flags so that only
  ''' HeldJobs is True, which tells the list which jobs of the selected printer to show.
  ''' </summary>
  Private Sub PrinterContextMenuHeldJobs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PrinterContextMenuHeldJobs.Click
    If Tracing Then MyTrace(TraceLevel.Info, "", 0)

    If JobListForm Is Nothing Then JobListForm = New JobListForm

    Dim item As ListViewItem = PrinterList.SelectedItems(0)
    JobListForm.PrinterId = item.Text
    JobListForm.HeldJobs = True
    JobListForm.ArchivedDownloadedJobs = False
    JobListForm.ArchivedSubmittedJobs = False
    JobListForm.SavedJobs = False
    JobListForm.ShowDialog()       'Jobs Setting...modal, so main window waits here 
    ' Cleared after the modal dialog closes, so the next job-list command builds a new form and
    ' does not keep this one's state.
    JobListForm = Nothing
  End Sub

  ''' <summary>
  ''' Same pattern as the held-jobs handler, with only ArchivedDownloadedJobs set True.
  ''' </summary>
  Private Sub PrinterContextMenuArchivedJobs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PrinterContextMenuArchivedJobs.Click
    If Tracing Then MyTrace(TraceLevel.Info, "", 0)

    If JobListForm Is Nothing Then JobListForm = New JobListForm

    Dim item As ListViewItem = PrinterList.SelectedItems(0)
    JobListForm.PrinterId = item.Text
    JobListForm.HeldJobs = False
    JobListForm.ArchivedDownloadedJobs = True
    JobListForm.ArchivedSubmittedJobs = False
    JobListForm.SavedJobs = False
    JobListForm.ShowDialog()       'Jobs Setting...modal, so main window waits here 
  End Sub

  Private Sub CreatePrinterButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreatePrinterButton.Click
    ' Clicks are ignored while a printer load is in progress, so the menu that adds printer keys
    ' cannot open during a reload.
    If PrinterLoadInProgress Then
      Exit Sub
    End If
    If Tracing Then MyTrace(TraceLevel.Info, "", 0)
    ' Opens the create menu at the button's top-left corner, in the button's own client
    ' coordinates.
    CreatePrinterContextMenu.Show(CreatePrinterButton, New System.Drawing.Point(0, 0))
  End Sub

  Private Sub CreatePrinterContextMenuEmailPrinter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreatePrinterContextMenuEmailPrinter.Click
    If Tracing Then MyTrace(TraceLevel.Info, "", 0)

    ' add this special printer type to the registry with our default settings
    Dim Key As Microsoft.Win32.RegistryKey = PrintersRegistryKey.CreateSubKey("New Email Printer")
    ' CreateSubKey opens the key when it already exists, so a second click reuses "New Email
    ' Printer" and only rewrites its Type. The Type text is the enum member name, which the
    ' properties handler later parses back with Enum.Parse.
    Key.SetValue("Type", PrinterTypes.Email.ToString)
    Key.Close()

    NewEmailPrinter = True   ' show properties dialog after new printer is created and showing
    MainFormVisibleChanged()
  End Sub

  ''' <summary>
  ''' Works on the first selected row. The row text is the printer's subkey name under
  ''' PrintersRegistryKey.
  ''' </summary>
  Private Sub PrinterContextMenuDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PrinterContextMenuDelete.Click
    If Tracing Then MyTrace(TraceLevel.Info, "", 0)

    Dim item As ListViewItem = PrinterList.SelectedItems(0)

    ' delete the printer's registry key
    PrintersRegistryKey.DeleteSubKeyTree(item.Text)
    ' After the key tree is removed, control passes to MainFormVisibleChanged, the same call the
    ' create and properties handlers make after a printer change.
    MainFormVisibleChanged()
  End Sub

  ''' <summary>
  ''' Fills the properties form from the selected row before showing it modally. The form is dropped
  ''' afterwards, so each open starts from a new instance.
  ''' </summary>
  Private Sub PrinterContextMenuProperties_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PrinterContextMenuProperties.Click
    If Tracing Then MyTrace(TraceLevel.Info, "", 0)

    If SpecialPrinterPropertiesForm Is Nothing Then SpecialPrinterPropertiesForm = New SpecialPrinterPropertiesForm

    Dim item As ListViewItem = PrinterList.SelectedItems(0)
    SpecialPrinterPropertiesForm.PrinterName = item.Text
    ' The "type" subitem text must exactly match a PrinterTypes member name, such as "Email" as
    ' written by PrinterTypes.Email.ToString; any other text makes Enum.Parse throw.
    SpecialPrinterPropertiesForm.PrinterType = [Enum].Parse(GetType(PrinterTypes), item.SubItems("type").Text)
    Dim DialogResult As DialogResult
    DialogResult = SpecialPrinterPropertiesForm.ShowDialog()       'modal, so main window waits here 
    SpecialPrinterPropertiesForm = Nothing

    ' Only OK leads to MainFormVisibleChanged; Cancel leaves the printer list as it is.
    If DialogResult = System.Windows.Forms.DialogResult.OK Then
      MainFormVisibleChanged()
    End If
  End Sub

  ''' <summary>
  ''' Opens the help video page in the user's default browser.
  ''' </summary>
  Private Sub HelpMenuVideo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HelpMenuVideo.Click
    Dim TransferUrl As String = "http://video.example/user/helpchannel/featured"
    If Tracing Then MyTrace(TraceLevel.Info, "", 0)
    Dim info As New ProcessStartInfo(TransferUrl)
    info.ErrorDialog = True
    ' UseShellExecute lets the shell pick the handler for a URL. ErrorDialog makes the system show
    ' its own error dialog when no handler can be launched.
    info.UseShellExecute = True
    Process.Start(info)
  End Sub

  ''' <summary>
  ''' Same as the email-printer handler, but for the "New Disk Printer" key, the Disk type and the
  ''' NewDiskPrinter flag.
  ''' </summary>
  Private Sub CreatePrinteContextMenuDiskPrinter_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreatePrinterContextMenuDiskPrinter.Click
    If Tracing Then MyTrace(TraceLevel.Info, "", 0)

    ' add this special printer type to the registry with our default settings
    Dim Key As Microsoft.Win32.RegistryKey = PrintersRegistryKey.CreateSubKey("New Disk Printer")
    Key.SetValue("Type", PrinterTypes.Disk.ToString)
    Key.Close()

    NewDiskPrinter = True   ' show properties dialog after new printer is created and showing
    MainFormVisibleChanged()
  End Sub

  ''' <summary>
  ''' Opens the job list with only SavedJobs set True, for the selected printer.
  ''' </summary>
  Private Sub PrinterContextMenuSavedJobs_Click(ByVal sender As Object, ByVal e As EventArgs) Handles PrinterContextMenuSavedJobs.Click
    If Tracing Then MyTrace(TraceLevel.Info, "", 0)

    If JobListForm Is Nothing Then JobListForm = New JobListForm

    Dim item As ListViewItem = PrinterList.SelectedItems(0)
    JobListForm.PrinterId = item.Text
    JobListForm.HeldJobs = False
    JobListForm.ArchivedDownloadedJobs = False
    JobListForm.ArchivedSubmittedJobs = False
    JobListForm.SavedJobs = True
    JobListForm.ShowDialog()       'Jobs Setting...modal, so main window waits here 
  End Sub

  Private Sub ContextMenuCancelAlarm_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ContextMenuCancelAlarm.Click
    AlarmCancel()
  End Sub

  ''' <summary>
  ''' The license dialog gets a reference to this form through its MainForm property before it is
  ''' shown modally.
  ''' </summary>
  Private Sub HelpMenuTransferLicense_Click(ByVal sender As Object, ByVal e As EventArgs) Handles HelpMenuTransferLicense.Click
    Dim form As New TransferLicenseForm

    If Tracing Then MyTrace(TraceLevel.Info, "", 0)

    form.MainForm = Me

    form.ShowDialog()

    ' Uses the same sequence as SaveSettings before restarting: status message, DoEvents, a
    ' two-second pause, then RestartController.
    If form.DialogResult = DialogResult.OK Then
      ' if dialog returns with OK, there has been a license deleted or transfer to this computer, so restart us
      SetStatusMessage(StatusMessageType.Processing, "Restarting to Update License...please wait.", Nothing)
      Application.DoEvents()
      Sleep(2000)
      RestartController("restart", False)
    End If

    form = Nothing
  End Sub

  ''' <summary>
  ''' Adds three web domains to the current user's zone map with https set to 2, which is the
  ''' Trusted Sites zone number. It also adds a per-executable key. The Google, Gstatic and YouTube
  ''' flags record only the keys this call created, so RemoveTrustedSites deletes only those keys.
  ''' </summary>
  Public Sub AddTrustedSites()
    Dim Key As Microsoft.Win32.RegistryKey
    Dim Domain As String
    Dim ZoneMap As Microsoft.Win32.RegistryKey

    If Tracing Then MyTrace(TraceLevel.Info, "", 0)

    ' Reset so that a domain key found already present is never recorded as ours. YouTube is not
    ' reset here and keeps any earlier value.
    Google = False
    Gstatic = False

    ' check whether ESC is installed
    ZoneMap = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Active Setup\Installed Components\{A509B1A8-37EF-4b3f-8CFC-4F3A74704073}")
    ' When the install key is missing, ESCInstalled keeps whatever value it already had.
    If ZoneMap Is Nothing Then
      If Tracing Then MyTrace(TraceLevel.Info, "ESC installed key not found", 0)
    Else
      ' The DWORD comes back as an Integer and converts to Boolean, so any nonzero value means
      ' installed. A missing value gives the False default.
      ESCInstalled = ZoneMap.GetValue("IsInstalled", False)
      ZoneMap.Close()
    End If
    If Tracing Then MyTrace(TraceLevel.Info, "ESC installed=" & ESCInstalled.ToString, 0)

    ' get a handle to the ZoneMap domains subtree of the registry so we can add our trusted sites
    If ESCInstalled Then
      ' ESCInstalled chooses between the EscDomains and Domains subtrees. RemoveTrustedSites reads
      ' the same flag, so it targets the same subtree only while the flag is unchanged.
      ZoneMap = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\EscDomains", True)
    Else
      ZoneMap = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\Domains", True)
    End If

    ' Opened writable, so this can be Nothing when the subtree is absent; no sites are added in
    ' that case.
    If ZoneMap Is Nothing Then
      If Tracing Then MyTrace(TraceLevel.Info, "domain subkey not found", 0)
      Exit Sub
    End If

    ' create google.com site
    Domain = "google.com"
    ' The three domain blocks follow one pattern: open writable, create if missing, and set the
    ' ownership flag only when creation succeeds. A domain key found already present still gets
    ' https=2.
    Key = ZoneMap.OpenSubKey(Domain, True)
    If Key Is Nothing Then
      Key = ZoneMap.CreateSubKey(Domain)
      If Key Is Nothing Then
        If Tracing Then MyTrace(TraceLevel.Info, "failed to create " & Domain, 0)
      Else
        If Tracing Then MyTrace(TraceLevel.Info, "created " & Domain, 0)
        Google = True     ' we created it, so we can delete it later
      End If
    Else
      If Tracing Then MyTrace(TraceLevel.Info, Domain & " found", 0)
    End If
    ' Runs for both found and newly created keys, so an existing entry for this domain is switched
    ' to the trusted zone too.
    If Key IsNot Nothing Then
      ' set to trusted
      Key.SetValue("https", 2)
      Key.Close()
    End If

    ' create gstatic.com site
    Domain = "gstatic.com"
    Key = ZoneMap.OpenSubKey(Domain, True)
    If Key Is Nothing Then
      Key = ZoneMap.CreateSubKey(Domain)
      If Key Is Nothing Then
        If Tracing Then MyTrace(TraceLevel.Info, "failed to create " & Domain, 0)
      Else
        If Tracing Then MyTrace(TraceLevel.Info, "created " & Domain, 0)
        Gstatic = True     ' we created it, so we can delete it later
      End If
    Else
      If Tracing Then MyTrace(TraceLevel.Info, Domain & " found", 0)
    End If
    If Key IsNot Nothing Then
      ' set to trusted
      Key.SetValue("https", 2)
      Key.Close()
    End If

    ' create accounts.youtube.com site
    Domain = "accounts.youtube.com"
    Key = ZoneMap.OpenSubKey(Domain, True)
    If Key Is Nothing Then
      Key = ZoneMap.CreateSubKey(Domain)
      If Key Is Nothing Then
        If Tracing Then MyTrace(TraceLevel.Info, "failed to create " & Domain, 0)
      Else
        If Tracing Then MyTrace(TraceLevel.Info, "created " & Domain, 0)
        ' This flag goes back to RemoveTrustedSites so that it deletes this domain key only if
        ' this method created it.
        YouTube = True     ' we created it, so we can delete it later
      End If
    Else
      If Tracing Then MyTrace(TraceLevel.Info, Domain & " found", 0)
    End If
    If Key IsNot Nothing Then
      ' set to trusted
      Key.SetValue("https", 2)
      Key.Close()
    End If

    ' create the security_CloudPrintController.exe subkey
    Domain = "security_CloudPrintController.exe"
    ' Opened read-only. When the key already exists it is left untouched, and "about" is written
    ' only into a newly created key.
    Key = ZoneMap.OpenSubKey(Domain)
    If Key Is Nothing Then
      Key = ZoneMap.CreateSubKey(Domain)
      If Key Is Nothing Then
        If Tracing Then MyTrace(TraceLevel.Info, "failed to create " & Domain, 0)
      Else
        ' set to trusted
        Key.SetValue("about", 2)
      End If
    Else
      If Tracing Then MyTrace(TraceLevel.Info, Domain & " found", 0)
    End If
    If Key IsNot Nothing Then Key.Close()

    ZoneMap.Close()
  End Sub

  ''' <summary>
  ''' Undoes AddTrustedSites in the subtree chosen by ESCInstalled. It depends on the flags that
  ''' AddTrustedSites set earlier in this process.
  ''' </summary>
  Public Sub RemoveTrustedSites()
    Dim ZoneMap As Microsoft.Win32.RegistryKey

    If Tracing Then MyTrace(TraceLevel.Info, "", 0)

    If ESCInstalled Then
      ZoneMap = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\EscDomains", True)
    Else
      ZoneMap = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings\ZoneMap\Domains", True)
    End If
    If ZoneMap Is Nothing Then
      If Tracing Then MyTrace(TraceLevel.Info, "domain subkey not found", 0)
      Exit Sub
    End If

    ' delete all the sites we (possibly) created, if we created it
    If Google Then ZoneMap.DeleteSubKey("google.com")
    ' A domain whose flag is False was already present before AddTrustedSites ran, so it is kept.
    ' Only the https value that was set on it remains changed.
    If Gstatic Then ZoneMap.DeleteSubKey("gstatic.com")
    If YouTube Then ZoneMap.DeleteSubKey("accounts.youtube.com")

    ' always delete this one
    ZoneMap.DeleteSubKey("security_CloudPrintController.exe")

    ' Closing the writable ZoneMap handle releases it once all deletions are done.
    ZoneMap.Close()
  End Sub

  ''' <summary>
  ''' Builds a one-page test sample for any installed printer. The steps run in order: print dialog,
  ''' page setup, then preview. Cancelling either dialog ends the command without a preview.
  ''' </summary>
  Private Sub FileMenuTestPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles FileMenuTestPrint.Click
    Dim PageSetupDlg As PageSetupDialog
    Dim PrintDialog As PrintDialog
    Dim PrintPreviewDialog As PrintPreviewDialog

    Dim DriverWarning As String = "This is a test print string of text that should be long enough to wrap" & _
            " to a new line thereby showing left and right margins" & _
            " and so allowing you to test the margins (in red)" & _
            " for any Windows printer. When documents are not formatted as expected" & _
            " by our virtual printer, you can use this tool to see the effect" & _
            " of application margin settings."

    If Tracing Then MyTrace(TraceLevel.Info, "", 0)

    ' A new document on each run means the BeginPrint and PrintPage handlers added below are
    ' attached to it only once.
    PrintDocument = New Drawing.Printing.PrintDocument
    PrintDocument.DocumentName = "CPfW Print Sample"

    ' Seeded from the Printer, PaperSize and Landscape fields saved by the previous run. Page
    ' ranges, selection and print-to-file are disabled, so only the whole document can be chosen.
    PrintDialog = New PrintDialog()
    PrintDialog.PrinterSettings.PrinterName = Printer
    PrintDialog.PrinterSettings.DefaultPageSettings.PaperSize = PaperSize
    PrintDialog.PrinterSettings.DefaultPageSettings.Landscape = Landscape
    PrintDialog.AllowCurrentPage = False
    PrintDialog.AllowPrintToFile = False
    PrintDialog.AllowSelection = False
    PrintDialog.AllowSomePages = False

    Dim DialogResult As DialogResult
    DialogResult = PrintDialog.ShowDialog
    ' Only Cancel stops here; any other result goes on to page setup.
    If DialogResult = System.Windows.Forms.DialogResult.Cancel Then
      Exit Sub
    End If

    If Tracing Then
      MyTrace(TraceLevel.Info, "      printer=" & PrintDialog.PrinterSettings.PrinterName & " (all measurements in 100ths inch)", 0)
      MyTrace(TraceLevel.Info, "    landscape=" & PrintDialog.PrinterSettings.DefaultPageSettings.Landscape.ToString, 0)
      MyTrace(TraceLevel.Info, "       bounds=" & PrintDialog.PrinterSettings.DefaultPageSettings.Bounds.ToString, 0)
      MyTrace(TraceLevel.Info, "     hmarginX=" & PrintDialog.PrinterSettings.DefaultPageSettings.HardMarginX.ToString, 0)
      MyTrace(TraceLevel.Info, "     hmarginY=" & PrintDialog.PrinterSettings.DefaultPageSettings.HardMarginY.ToString, 0)
      MyTrace(TraceLevel.Info, "      margins=" & PrintDialog.PrinterSettings.DefaultPageSettings.Margins.ToString, 0)
      MyTrace(TraceLevel.Info, "    papersize=" & PrintDialog.PrinterSettings.DefaultPageSettings.PaperSize.ToString, 0)
      MyTrace(TraceLevel.Info, "printablearea=" & PrintDialog.PrinterSettings.DefaultPageSettings.PrintableArea.ToString, 0)
    End If

    ' Stored before page setup, so the chosen printer is kept even if page setup is then
    ' cancelled.
    Printer = PrintDialog.PrinterSettings.PrinterName

    PageSetupDlg = New PageSetupDialog
    PageSetupDlg.PrinterSettings = PrintDialog.PrinterSettings
    PageSetupDlg.PageSettings = PrintDialog.PrinterSettings.DefaultPageSettings
    ' Margins saved from an earlier run replace the printer's defaults, so the user's last margins
    ' reappear. On the first run the defaults stay.
    If Not Margins Is Nothing Then PageSetupDlg.PageSettings.Margins = Margins

    DialogResult = PageSetupDlg.ShowDialog
    If DialogResult = System.Windows.Forms.DialogResult.Cancel Then
      Exit Sub
    End If

    If Tracing Then
      MyTrace(TraceLevel.Info, "    landscape=" & PageSetupDlg.PageSettings.Landscape.ToString & _
              "  angle=" & PageSetupDlg.PrinterSettings.LandscapeAngle.ToString, 0)
      MyTrace(TraceLevel.Info, "       bounds=" & PageSetupDlg.PageSettings.Bounds.ToString, 0)
      MyTrace(TraceLevel.Info, "     hmarginX=" & PageSetupDlg.PageSettings.HardMarginX.ToString, 0)
      MyTrace(TraceLevel.Info, "     hmarginY=" & PageSetupDlg.PageSettings.HardMarginY.ToString, 0)
      MyTrace(TraceLevel.Info, "      margins=" & PageSetupDlg.PageSettings.Margins.ToString, 0)
      MyTrace(TraceLevel.Info, "    papersize=" & PageSetupDlg.PageSettings.PaperSize.ToString, 0)
      MyTrace(TraceLevel.Info, "printablearea=" & PageSetupDlg.PageSettings.PrintableArea.ToString, 0)
    End If

    ' Kept in fields so the next test print opens with these choices. Values are in hundredths of
    ' an inch, as the trace header notes.
    PaperSize = PageSetupDlg.PageSettings.PaperSize
    Landscape = PageSetupDlg.PageSettings.Landscape
    Margins = PageSetupDlg.PageSettings.Margins

    PrintDocument.PrinterSettings = PrintDialog.PrinterSettings
    PrintDocument.DefaultPageSettings = PageSetupDlg.PageSettings
    ' GetPrinterInfo supplies the PRINTER_INFO_2 record, whose pDriverName is printed as the
    ' printer type.
    Dim PrinterInfo As PRINTER_INFO_2 = GetPrinterInfo(Printer)

    ' The sample text is the wrapping paragraph followed by printer name, driver, paper size, hard
    ' margins, landscape angle, margins and resolution, one per line. It is kept in the shared
    ' field TempPrintSample.
    TempPrintSample = DriverWarning & vbCrLf & vbCrLf & _
                      "PrinterName=" & Printer & vbCrLf & _
                      "PrinterType=" & PrinterInfo.pDriverName & vbCrLf & _
                      PaperSize.ToString & vbCrLf & "[Hard Margins X=" & PageSetupDlg.PageSettings.HardMarginX.ToString & _
                      " Y=" & PageSetupDlg.PageSettings.HardMarginY.ToString & _
                      "  angle=" & PageSetupDlg.PrinterSettings.LandscapeAngle.ToString & "]" & vbCrLf & _
                      Margins.ToString & vbCrLf & PrintDocument.DefaultPageSettings.PrinterResolution.ToString

    ' BeginPrint runs before the first page and sets up the document state that page drawing uses.
    AddHandler PrintDocument.BeginPrint, AddressOf Me.BeginPrint
    AddHandler PrintDocument.PrintPage, AddressOf Me.PrintPage

    ' The preview window takes the main form's size. ShowDialog is modal, so the document stays in
    ' use until the preview closes.
    PrintPreviewDialog = New PrintPreviewDialog
    PrintPreviewDialog.Height = Me.Height
    PrintPreviewDialog.Width = Me.Width
    PrintPreviewDialog.Document = PrintDocument
    PrintPreviewDialog.ShowDialog()

    ' Dropped after the preview closes, so BeginPrint, which reads this field, only runs while a
    ' test print is active.
    PrintDocument = Nothing
  End Sub

  ''' <summary>
  ''' Records whether the run is a preview or a print to a printer, in the shared PrintAction field.
  ''' </summary>
  Private Sub BeginPrint(ByVal sender As Object, ByVal e As Drawing.Printing.PrintEventArgs)
    PrintAction = e.PrintAction
    ' With OriginAtMargins True, the page graphics origin is the top-left of the margin rectangle
    ' rather than of the printable area. A drawing at (0,0) therefore starts inside the chosen
    ' margins.
    PrintDocument.OriginAtMargins = True
  End Sub

#End Region

End Class
