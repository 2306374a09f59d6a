' Fills the settings dialog's controls from shared setting values when it loads, and writes the
' basic tab's controls back into those values. The Load handler positions the window, sets
' FormLoad to False, enables the ProTab controls only under a Pro or Ent license, then runs each
' tab's initializer before showing Ready. Closing the form sets FormLoad back to True.
' InitializeBasicTab and SaveBasicTab mirror each other field by field, so a setting added to one
' needs its counterpart in the other. Option Compare Text makes every string comparison here
' case-insensitive, including the tab-name Select Case.
Option Compare Text

Imports System.Diagnostics
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Security.Cryptography

Partial Public Class SettingsForm
    Inherits System.Windows.Forms.Form

    Private Sub SettingsForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Undoes the False that the Load handler sets, so FormLoad is False only while this form
        ' is open.
        FormLoad = True
    End Sub
    Private Sub SettingsForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        '---get help on F1
        If e.KeyData = Keys.F1 Then
            Dim tag As String
            ' Maps the selected tab's name to a help topic id. Any tab not listed falls back to
            ' 110, the basic tab's topic.
            Select Case TabControl.SelectedTab.Name
                Case "BasicTab"
                    tag = "110"
                Case "MoreTab"
                    tag = "111"
                Case "ProxyTab"
                    tag = "112"
                Case "ProTab"
                    tag = "113"
                Case "DiagnosticsTab"
                    tag = "114"
                Case "SmtpTab"
                    tag = "115"
                Case Else
                    tag = "110"
            End Select
            Help.ShowHelp(Me, My.Application.Info.DirectoryPath & "\Help.chm", HelpNavigator.TopicId, tag)
            ' Marks F1 as handled, so the key is not processed further once the help topic is
            ' shown.
            e.Handled = True
        End If
    End Sub

    Private Sub SettingsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Tracing Then MyTrace(TraceLevel.Info)

        '---locate
        LocateScreen("SettingsWindow", Me)

        FormLoad = False
        '---enable or disable stuff
        If License = LicenseCode.Pro Or License = LicenseCode.Ent Then
            For Each ctrl As Control In ProTab.Controls
                ctrl.Enabled = True
            Next
        Else
            For Each ctrl As Control In ProTab.Controls
                ctrl.Enabled = False
            Next
        End If


        '---initialize Controls on all tabs
        InitializeBasicTab()
        InitializeMoreTab()
        InitializeProxyTab()
        InitializeProTab()
        InitializeDiagnosticsTab()
        InitializeSmtpTab()

        SetStatusMessage(StatusMessageType.Ok, "Ready.")
    End Sub


    '---basic tab
    Private Sub InitializeBasicTab()
        If Tracing Then MyTrace(TraceLevel.Info)

        StartOnWindowsLoginBox.Checked = AutoStart
        StartMinimizedBox.Checked = StartMinimized
        OAuth2Box.Checked = OAuth2Authentication
        ' Once OAuth2 is on, the box is disabled so the form cannot turn it off, and SaveBasicTab
        ' keeps writing True.
        If OAuth2Box.Checked Then OAuth2Box.Enabled = False
        MinimizeToTrayBox.Checked = MinimizeToTaskTray
        FormRetrievalBox.Checked = FormNameRetrieval
        SPL2XPSBox.Checked = SPL2XPS
        AcceptXPSBox.Checked = AcceptXPS
        IgnoreRemoteBox.Checked = IgnoreRemotePrinters
        UpdatesBox.Checked = CheckForUpdates
        InvertJobTitleBox.Checked = InvertJobTitle
        PageBoundaryBox.Checked = DrawPageBoundary
        RawToTxtBox.Checked = ForceRawToTxt
        AutoLandscapeBox.Checked = AutoLandscape
        DeleteGCPHistoryBox.Checked = DeleteGCPHistory
        LogToWindowsBox.Checked = LogToWindowsEL
        PrintLowPriorityBox.Checked = PrintLowPriority
        SubmitLowPriorityBox.Checked = SubmitLowPriority
        ' Only a stored value of 1 checks the box. Any other value leaves it unchecked.
        If ScalePosition = 1 Then
            CenterScaledBox.Checked = True
        Else
            CenterScaledBox.Checked = False
        End If
        PageFormatModeBox.Value = PageFormattingMode
        IPCPortBox.Text = StatusPort.ToString
        MaxResolutionBox.Text = MaxResolution.ToString
        ConfirmAdminRestartBox.Checked = ConfirmAdminRestart
        JobTrackingNotifyBox.Checked = JobTrackingNotify

    End Sub
    Private Sub SaveBasicTab()
        If Tracing Then MyTrace(TraceLevel.Info)
        AutoStart = StartOnWindowsLoginBox.Checked
        StartMinimized = StartMinimizedBox.Checked
        MinimizeToTaskTray = MinimizeToTrayBox.Checked
        OAuth2Authentication = OAuth2Box.Checked
        IgnoreRemotePrinters = IgnoreRemoteBox.Checked
        FormNameRetrieval = FormRetrievalBox.Checked
        SPL2XPS = SPL2XPSBox.Checked
        AcceptXPS = AcceptXPSBox.Checked
        CheckForUpdates = UpdatesBox.Checked
        ForceRawToTxt = RawToTxtBox.Checked
        InvertJobTitle = InvertJobTitleBox.Checked
        DrawPageBoundary = PageBoundaryBox.Checked
        AutoLandscape = AutoLandscapeBox.Checked
        DeleteGCPHistory = DeleteGCPHistoryBox.Checked
        LogToWindowsEL = LogToWindowsBox.Checked
        PrintLowPriority = PrintLowPriorityBox.Checked
        SubmitLowPriority = SubmitLowPriorityBox.Checked
        ' Writes only 0 or 1. For example, a stored 2 shows as unchecked and is saved back as 0.
        If CenterScaledBox.Checked Then
            ScalePosition = 1
        Else
            ScalePosition = 0
        End If
        PageFormattingMode = CInt(PageFormatModeBox.Value)
        ' Integer.Parse throws on empty, non-numeric or out-of-range text. The settings assigned
        ' above are then already changed, while the ones below stay unsaved.
        StatusPort = Integer.Parse(IPCPortBox.Text)
        MaxResolution = Integer.Parse(MaxResolutionBox.Text)
        ConfirmAdminRestart = ConfirmAdminRestartBox.Checked
        JobTrackingNotify = JobTrackingNotifyBox.Checked

    End Sub

    '---initialize Controls on "More" tab
    Private Sub InitializeMoreTab()
        If Tracing Then MyTrace(TraceLevel.Info)

        AdminEmailBox.Text = AdminEmail
        FaxServerBox.Text = FaxServer
        FaxCoverPageBox.Text = FaxCoverPage
        WorkingFolderBox.Text = FileDirectory
        SubmissionFolderBox.Text = SubmissionDirectoryPath
        ' Shown as text. Unlike the other More tab fields, this value is converted from a number.
        MonoChromeThresholdBox.Text = MonochromeThreshold.ToString

    End Sub

End Class
