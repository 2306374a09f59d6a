Partial Class SettingsForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SettingsForm))
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.StatusMessage = New System.Windows.Forms.ToolStripStatusLabel
        Me.MyAcceptButton = New System.Windows.Forms.Button
        Me.MyCancelButton = New System.Windows.Forms.Button
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TraceBox = New System.Windows.Forms.CheckBox
        Me.V2TraceBox = New System.Windows.Forms.CheckBox
        Me.StartOnWindowsLoginBox = New System.Windows.Forms.CheckBox
        Me.MinimizeToTrayBox = New System.Windows.Forms.CheckBox
        Me.OAuth2Box = New System.Windows.Forms.CheckBox
        Me.FormRetrievalBox = New System.Windows.Forms.CheckBox
        Me.SPL2XPSBox = New System.Windows.Forms.CheckBox
        Me.StartMinimizedBox = New System.Windows.Forms.CheckBox
        Me.DumpJsonBox = New System.Windows.Forms.CheckBox
        Me.ErrorReportingBox = New System.Windows.Forms.CheckBox
        Me.UpdatesBox = New System.Windows.Forms.CheckBox
        Me.PageBoundaryBox = New System.Windows.Forms.CheckBox
        Me.AutoLandscapeBox = New System.Windows.Forms.CheckBox
        Me.CenterScaledBox = New System.Windows.Forms.CheckBox
        Me.IgnoreRemoteBox = New System.Windows.Forms.CheckBox
        Me.DeleteGCPHistoryBox = New System.Windows.Forms.CheckBox
        Me.FaxCoverPageBox = New System.Windows.Forms.TextBox
        Me.FaxServerBox = New System.Windows.Forms.TextBox
        Me.AdminEmailBox = New System.Windows.Forms.TextBox
        Me.PageFormatModeBox = New System.Windows.Forms.NumericUpDown
        Me.LogToWindowsBox = New System.Windows.Forms.CheckBox
        Me.EnableProxyBox = New System.Windows.Forms.CheckBox
        Me.UploadTraceFilesButton = New System.Windows.Forms.Button
        Me.IPCPortBox = New System.Windows.Forms.TextBox
        Me.LogToDiskBox = New System.Windows.Forms.CheckBox
        Me.LogFileDelimiterBox = New System.Windows.Forms.TextBox
        Me.WorkingFolderBox = New System.Windows.Forms.TextBox
        Me.SubmissionFolderBox = New System.Windows.Forms.TextBox
        Me.LogHeaderBox = New System.Windows.Forms.CheckBox
        Me.LogErrorsBox = New System.Windows.Forms.CheckBox
        Me.ArchiveDownloadedBox = New System.Windows.Forms.CheckBox
        Me.ArchiveSubmissionsBox = New System.Windows.Forms.CheckBox
        Me.ArchiveDaysBox = New System.Windows.Forms.NumericUpDown
        Me.MaxResolutionBox = New System.Windows.Forms.TextBox
        Me.SmtpServerBox = New System.Windows.Forms.TextBox
        Me.SmtpPortBox = New System.Windows.Forms.TextBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.SmtpLoginBox = New System.Windows.Forms.TextBox
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.TextBox5 = New System.Windows.Forms.TextBox
        Me.TextBox6 = New System.Windows.Forms.TextBox
        Me.SmtpPasswordBox = New System.Windows.Forms.TextBox
        Me.SmtpSSLBox = New System.Windows.Forms.CheckBox
        Me.SmtpSenderBox = New System.Windows.Forms.TextBox
        Me.SmtpFromBox = New System.Windows.Forms.TextBox
        Me.SmtpSubjectBox = New System.Windows.Forms.TextBox
        Me.SmtpEnableBox = New System.Windows.Forms.CheckBox
        Me.PrintLowPriorityBox = New System.Windows.Forms.CheckBox
        Me.SubmitLowPriorityBox = New System.Windows.Forms.CheckBox
        Me.AcceptXPSBox = New System.Windows.Forms.CheckBox
        Me.MonitoringFolderButton = New System.Windows.Forms.Button
        Me.WorkingFolderButton = New System.Windows.Forms.Button
        Me.QuietTimesButton = New System.Windows.Forms.Button
        Me.AudioNotificationBox = New System.Windows.Forms.CheckBox
        Me.SoundFileBox = New System.Windows.Forms.TextBox
        Me.SoundfileBrowseButton = New System.Windows.Forms.Button
        Me.NotificationRepeatBox = New System.Windows.Forms.NumericUpDown
        Me.NotificationIntervalBox = New System.Windows.Forms.NumericUpDown
        Me.ConfirmAdminRestartBox = New System.Windows.Forms.CheckBox
        Me.MonoChromeThresholdBox = New System.Windows.Forms.TextBox
        Me.TabControl = New System.Windows.Forms.TabControl
        Me.BasicTab = New System.Windows.Forms.TabPage
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label9 = New System.Windows.Forms.Label
        Me.RawToTxtBox = New System.Windows.Forms.CheckBox
        Me.InvertJobTitleBox = New System.Windows.Forms.CheckBox
        Me.MoreTab = New System.Windows.Forms.TabPage
        Me.Label30 = New System.Windows.Forms.Label
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.ProxyTab = New System.Windows.Forms.TabPage
        Me.Label4 = New System.Windows.Forms.Label
        Me.HttpsServerBox = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.HttpServerBox = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.ProxyUserNameBox = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ProxyPasswordBox = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.ProTab = New System.Windows.Forms.TabPage
        Me.Label29 = New System.Windows.Forms.Label
        Me.Label28 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.DiagnosticsTab = New System.Windows.Forms.TabPage
        Me.SMTPTab = New System.Windows.Forms.TabPage
        Me.Label27 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.Label24 = New System.Windows.Forms.Label
        Me.Label20 = New System.Windows.Forms.Label
        Me.Label17 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog
        Me.Label18 = New System.Windows.Forms.Label
        Me.Label19 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label23 = New System.Windows.Forms.Label
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog
        Me.JobTrackingNotifyBox = New System.Windows.Forms.CheckBox
        Me.StatusStrip.SuspendLayout()
        CType(Me.PageFormatModeBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ArchiveDaysBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NotificationRepeatBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NotificationIntervalBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl.SuspendLayout()
        Me.BasicTab.SuspendLayout()
        Me.MoreTab.SuspendLayout()
        Me.ProxyTab.SuspendLayout()
        Me.ProTab.SuspendLayout()
        Me.DiagnosticsTab.SuspendLayout()
        Me.SMTPTab.SuspendLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusMessage})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 341)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(452, 22)
        Me.StatusStrip.TabIndex = 21
        Me.StatusStrip.Text = "StatusStrip"
        '
        'StatusMessage
        '
        Me.StatusMessage.Name = "StatusMessage"
        Me.StatusMessage.Size = New System.Drawing.Size(83, 17)
        Me.StatusMessage.Text = "Status Message"
        '
        'MyAcceptButton
        '
        Me.MyAcceptButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.MyAcceptButton.Location = New System.Drawing.Point(141, 313)
        Me.MyAcceptButton.Name = "MyAcceptButton"
        Me.MyAcceptButton.Size = New System.Drawing.Size(56, 23)
        Me.MyAcceptButton.TabIndex = 900
        Me.MyAcceptButton.Text = "Accept"
        Me.ToolTip.SetToolTip(Me.MyAcceptButton, "Accept Changes and Restart Service.")
        Me.MyAcceptButton.UseVisualStyleBackColor = True
        '
        'MyCancelButton
        '
        Me.MyCancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MyCancelButton.CausesValidation = False
        Me.MyCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.MyCancelButton.Location = New System.Drawing.Point(252, 313)
        Me.MyCancelButton.Name = "MyCancelButton"
        Me.MyCancelButton.Size = New System.Drawing.Size(58, 23)
        Me.MyCancelButton.TabIndex = 901
        Me.MyCancelButton.Text = "Cancel"
        Me.ToolTip.SetToolTip(Me.MyCancelButton, "Cancel Changes.")
        Me.MyCancelButton.UseVisualStyleBackColor = True
        '
        'SmallImageList
        '
        Me.SmallImageList.ImageStream = CType(resources.GetObject("SmallImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallImageList.TransparentColor = System.Drawing.Color.Magenta
        Me.SmallImageList.Images.SetKeyName(0, "printer")
        Me.SmallImageList.Images.SetKeyName(1, "listformat")
        Me.SmallImageList.Images.SetKeyName(2, "refresh")
        Me.SmallImageList.Images.SetKeyName(3, "user")
        Me.SmallImageList.Images.SetKeyName(4, "notused")
        Me.SmallImageList.Images.SetKeyName(5, "gear3")
        Me.SmallImageList.Images.SetKeyName(6, "error1")
        Me.SmallImageList.Images.SetKeyName(7, "info")
        Me.SmallImageList.Images.SetKeyName(8, "warning")
        Me.SmallImageList.Images.SetKeyName(9, "ok")
        Me.SmallImageList.Images.SetKeyName(10, "group")
        Me.SmallImageList.Images.SetKeyName(11, "public")
        Me.SmallImageList.Images.SetKeyName(12, "error2")
        Me.SmallImageList.Images.SetKeyName(13, "error")
        '
        'TraceBox
        '
        Me.TraceBox.AutoSize = True
        Me.TraceBox.Location = New System.Drawing.Point(15, 15)
        Me.TraceBox.Name = "TraceBox"
        Me.TraceBox.Size = New System.Drawing.Size(90, 17)
        Me.TraceBox.TabIndex = 300
        Me.TraceBox.Text = "Enable Trace"
        Me.ToolTip.SetToolTip(Me.TraceBox, "Enable Execution Tracing.")
        Me.TraceBox.UseVisualStyleBackColor = True
        '
        'V2TraceBox
        '
        Me.V2TraceBox.AutoSize = True
        Me.V2TraceBox.Location = New System.Drawing.Point(15, 38)
        Me.V2TraceBox.Name = "V2TraceBox"
        Me.V2TraceBox.Size = New System.Drawing.Size(96, 17)
        Me.V2TraceBox.TabIndex = 301
        Me.V2TraceBox.Text = "Detailed Trace"
        Me.ToolTip.SetToolTip(Me.V2TraceBox, "Increase Detail Level of Tracing.")
        Me.V2TraceBox.UseVisualStyleBackColor = True
        '
        'StartOnWindowsLoginBox
        '
        Me.StartOnWindowsLoginBox.AutoSize = True
        Me.StartOnWindowsLoginBox.Location = New System.Drawing.Point(15, 5)
        Me.StartOnWindowsLoginBox.Name = "StartOnWindowsLoginBox"
        Me.StartOnWindowsLoginBox.Size = New System.Drawing.Size(186, 17)
        Me.StartOnWindowsLoginBox.TabIndex = 1
        Me.StartOnWindowsLoginBox.Text = "Start Controller on Windows Login"
        Me.ToolTip.SetToolTip(Me.StartOnWindowsLoginBox, "Start This Program at Windows Login.")
        Me.StartOnWindowsLoginBox.UseVisualStyleBackColor = True
        '
        'MinimizeToTrayBox
        '
        Me.MinimizeToTrayBox.AutoSize = True
        Me.MinimizeToTrayBox.Location = New System.Drawing.Point(15, 48)
        Me.MinimizeToTrayBox.Name = "MinimizeToTrayBox"
        Me.MinimizeToTrayBox.Size = New System.Drawing.Size(129, 17)
        Me.MinimizeToTrayBox.TabIndex = 5
        Me.MinimizeToTrayBox.Text = "Minimize to Task Tray"
        Me.ToolTip.SetToolTip(Me.MinimizeToTrayBox, "Minimize This Program to the Task Tray.")
        Me.MinimizeToTrayBox.UseVisualStyleBackColor = True
        '
        'OAuth2Box
        '
        Me.OAuth2Box.AutoSize = True
        Me.OAuth2Box.Location = New System.Drawing.Point(15, 71)
        Me.OAuth2Box.Name = "OAuth2Box"
        Me.OAuth2Box.Size = New System.Drawing.Size(169, 17)
        Me.OAuth2Box.TabIndex = 7
        Me.OAuth2Box.Text = "Enable OAuth2 Authentication"
        Me.ToolTip.SetToolTip(Me.OAuth2Box, "Enable OAuth2 Authentication with Google Cloud Print.")
        Me.OAuth2Box.UseVisualStyleBackColor = True
        '
        'FormRetrievalBox
        '
        Me.FormRetrievalBox.AutoSize = True
        Me.FormRetrievalBox.Location = New System.Drawing.Point(15, 94)
        Me.FormRetrievalBox.Name = "FormRetrievalBox"
        Me.FormRetrievalBox.Size = New System.Drawing.Size(189, 17)
        Me.FormRetrievalBox.TabIndex = 9
        Me.FormRetrievalBox.Text = "Get Paper Sizes on Submit Screen"
        Me.ToolTip.SetToolTip(Me.FormRetrievalBox, "Get All Paper Sizes for each Printer on Submit Screen.")
        Me.FormRetrievalBox.UseVisualStyleBackColor = True
        '
        'SPL2XPSBox
        '
        Me.SPL2XPSBox.AutoSize = True
        Me.SPL2XPSBox.Location = New System.Drawing.Point(15, 142)
        Me.SPL2XPSBox.Name = "SPL2XPSBox"
        Me.SPL2XPSBox.Size = New System.Drawing.Size(142, 17)
        Me.SPL2XPSBox.TabIndex = 13
        Me.SPL2XPSBox.Text = "Submit Print Jobs in XPS"
        Me.ToolTip.SetToolTip(Me.SPL2XPSBox, "Convert Windows Print from Virtual Printer to XPS format instead of PDF  for subm" & _
                "it to Google.")
        Me.SPL2XPSBox.UseVisualStyleBackColor = True
        '
        'StartMinimizedBox
        '
        Me.StartMinimizedBox.AutoSize = True
        Me.StartMinimizedBox.Location = New System.Drawing.Point(15, 25)
        Me.StartMinimizedBox.Name = "StartMinimizedBox"
        Me.StartMinimizedBox.Size = New System.Drawing.Size(97, 17)
        Me.StartMinimizedBox.TabIndex = 3
        Me.StartMinimizedBox.Text = "Start Minimized"
        Me.ToolTip.SetToolTip(Me.StartMinimizedBox, "Start This Program Minimized.")
        Me.StartMinimizedBox.UseVisualStyleBackColor = True
        '
        'DumpJsonBox
        '
        Me.DumpJsonBox.AutoSize = True
        Me.DumpJsonBox.Location = New System.Drawing.Point(15, 61)
        Me.DumpJsonBox.Name = "DumpJsonBox"
        Me.DumpJsonBox.Size = New System.Drawing.Size(127, 17)
        Me.DumpJsonBox.TabIndex = 302
        Me.DumpJsonBox.Text = "Trace JSON Protocol"
        Me.ToolTip.SetToolTip(Me.DumpJsonBox, "Include JSON packets in Trace.")
        Me.DumpJsonBox.UseVisualStyleBackColor = True
        '
        'ErrorReportingBox
        '
        Me.ErrorReportingBox.AutoSize = True
        Me.ErrorReportingBox.Location = New System.Drawing.Point(15, 84)
        Me.ErrorReportingBox.Name = "ErrorReportingBox"
        Me.ErrorReportingBox.Size = New System.Drawing.Size(116, 17)
        Me.ErrorReportingBox.TabIndex = 303
        Me.ErrorReportingBox.Text = "Send Error Reports"
        Me.ToolTip.SetToolTip(Me.ErrorReportingBox, "Send Error Reports to Acme Labs.")
        Me.ErrorReportingBox.UseVisualStyleBackColor = True
        '
        'UpdatesBox
        '
        Me.UpdatesBox.AutoSize = True
        Me.UpdatesBox.Location = New System.Drawing.Point(15, 193)
        Me.UpdatesBox.Name = "UpdatesBox"
        Me.UpdatesBox.Size = New System.Drawing.Size(115, 17)
        Me.UpdatesBox.TabIndex = 17
        Me.UpdatesBox.Text = "Check for Updates"
        Me.ToolTip.SetToolTip(Me.UpdatesBox, "Check for New Version at Start Up.")
        Me.UpdatesBox.UseVisualStyleBackColor = True
        '
        'PageBoundaryBox
        '
        Me.PageBoundaryBox.AutoSize = True
        Me.PageBoundaryBox.Location = New System.Drawing.Point(217, 5)
        Me.PageBoundaryBox.Name = "PageBoundaryBox"
        Me.PageBoundaryBox.Size = New System.Drawing.Size(127, 17)
        Me.PageBoundaryBox.TabIndex = 2
        Me.PageBoundaryBox.Text = "Draw Page Boundary"
        Me.ToolTip.SetToolTip(Me.PageBoundaryBox, "Draw an Outline of the Printable Area of each Page.")
        Me.PageBoundaryBox.UseVisualStyleBackColor = True
        '
        'AutoLandscapeBox
        '
        Me.AutoLandscapeBox.AutoSize = True
        Me.AutoLandscapeBox.Location = New System.Drawing.Point(217, 48)
        Me.AutoLandscapeBox.Name = "AutoLandscapeBox"
        Me.AutoLandscapeBox.Size = New System.Drawing.Size(153, 17)
        Me.AutoLandscapeBox.TabIndex = 6
        Me.AutoLandscapeBox.Text = "Auto Landscape Detection"
        Me.ToolTip.SetToolTip(Me.AutoLandscapeBox, "Enable Automatic Detection of Landscape Jobs.")
        Me.AutoLandscapeBox.UseVisualStyleBackColor = True
        '
        'CenterScaledBox
        '
        Me.CenterScaledBox.AutoSize = True
        Me.CenterScaledBox.Location = New System.Drawing.Point(217, 71)
        Me.CenterScaledBox.Name = "CenterScaledBox"
        Me.CenterScaledBox.Size = New System.Drawing.Size(126, 17)
        Me.CenterScaledBox.TabIndex = 8
        Me.CenterScaledBox.Text = "Center Scaled Pages"
        Me.ToolTip.SetToolTip(Me.CenterScaledBox, "Place Scaled Pages at Center of Page Instead of Top Left.")
        Me.CenterScaledBox.UseVisualStyleBackColor = True
        '
        'IgnoreRemoteBox
        '
        Me.IgnoreRemoteBox.AutoSize = True
        Me.IgnoreRemoteBox.Location = New System.Drawing.Point(15, 117)
        Me.IgnoreRemoteBox.Name = "IgnoreRemoteBox"
        Me.IgnoreRemoteBox.Size = New System.Drawing.Size(181, 17)
        Me.IgnoreRemoteBox.TabIndex = 11
        Me.IgnoreRemoteBox.Text = "Ignore Remote Windows Printers"
        Me.ToolTip.SetToolTip(Me.IgnoreRemoteBox, "Ignore UNC mapped Remote Printers on Local Printer List.")
        Me.IgnoreRemoteBox.UseVisualStyleBackColor = True
        '
        'DeleteGCPHistoryBox
        '
        Me.DeleteGCPHistoryBox.AutoSize = True
        Me.DeleteGCPHistoryBox.Location = New System.Drawing.Point(217, 117)
        Me.DeleteGCPHistoryBox.Name = "DeleteGCPHistoryBox"
        Me.DeleteGCPHistoryBox.Size = New System.Drawing.Size(149, 17)
        Me.DeleteGCPHistoryBox.TabIndex = 12
        Me.DeleteGCPHistoryBox.Text = "Delete Google Job History"
        Me.ToolTip.SetToolTip(Me.DeleteGCPHistoryBox, "Delete Print Job History from Google Cloud Print.")
        Me.DeleteGCPHistoryBox.UseVisualStyleBackColor = True
        '
        'FaxCoverPageBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.FaxCoverPageBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.FaxCoverPageBox.Location = New System.Drawing.Point(214, 69)
        Me.FaxCoverPageBox.Name = "FaxCoverPageBox"
        Me.FaxCoverPageBox.Size = New System.Drawing.Size(186, 20)
        Me.FaxCoverPageBox.TabIndex = 102
        Me.ToolTip.SetToolTip(Me.FaxCoverPageBox, "Fax Cover Page.")
        '
        'FaxServerBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.FaxServerBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.FaxServerBox.Location = New System.Drawing.Point(14, 69)
        Me.FaxServerBox.Name = "FaxServerBox"
        Me.FaxServerBox.Size = New System.Drawing.Size(186, 20)
        Me.FaxServerBox.TabIndex = 101
        Me.ToolTip.SetToolTip(Me.FaxServerBox, "DNS Name or IP address of Fax Server.")
        '
        'AdminEmailBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.AdminEmailBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.AdminEmailBox.Location = New System.Drawing.Point(15, 24)
        Me.AdminEmailBox.Name = "AdminEmailBox"
        Me.AdminEmailBox.Size = New System.Drawing.Size(186, 20)
        Me.AdminEmailBox.TabIndex = 100
        Me.ToolTip.SetToolTip(Me.AdminEmailBox, "Email Address to receive notifications from Acme Labs.")
        '
        'PageFormatModeBox
        '
        Me.PageFormatModeBox.Location = New System.Drawing.Point(15, 167)
        Me.PageFormatModeBox.Maximum = New Decimal(New Integer() {3, 0, 0, 0})
        Me.PageFormatModeBox.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.PageFormatModeBox.Name = "PageFormatModeBox"
        Me.PageFormatModeBox.Size = New System.Drawing.Size(30, 20)
        Me.PageFormatModeBox.TabIndex = 15
        Me.ToolTip.SetToolTip(Me.PageFormatModeBox, "Sets Page Formatting Mode when Printing to Windows Printers.")
        Me.PageFormatModeBox.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LogToWindowsBox
        '
        Me.LogToWindowsBox.AutoSize = True
        Me.LogToWindowsBox.Location = New System.Drawing.Point(217, 143)
        Me.LogToWindowsBox.Name = "LogToWindowsBox"
        Me.LogToWindowsBox.Size = New System.Drawing.Size(173, 17)
        Me.LogToWindowsBox.TabIndex = 14
        Me.LogToWindowsBox.Text = "Log Jobs to Windows Eventlog"
        Me.ToolTip.SetToolTip(Me.LogToWindowsBox, "Log Start/Stop/Successful Jobs to Windows Event Log.")
        Me.LogToWindowsBox.UseVisualStyleBackColor = True
        '
        'EnableProxyBox
        '
        Me.EnableProxyBox.AutoSize = True
        Me.EnableProxyBox.Location = New System.Drawing.Point(15, 29)
        Me.EnableProxyBox.Name = "EnableProxyBox"
        Me.EnableProxyBox.Size = New System.Drawing.Size(263, 17)
        Me.EnableProxyBox.TabIndex = 200
        Me.EnableProxyBox.Text = "Enable use of Internet Options Proxy Configuration"
        Me.ToolTip.SetToolTip(Me.EnableProxyBox, "Enable Network Proxy as configured in Internet Options.")
        Me.EnableProxyBox.UseVisualStyleBackColor = True
        '
        'UploadTraceFilesButton
        '
        Me.UploadTraceFilesButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.UploadTraceFilesButton.DialogResult = System.Windows.Forms.DialogResult.Retry
        Me.UploadTraceFilesButton.Location = New System.Drawing.Point(15, 107)
        Me.UploadTraceFilesButton.Name = "UploadTraceFilesButton"
        Me.UploadTraceFilesButton.Size = New System.Drawing.Size(116, 20)
        Me.UploadTraceFilesButton.TabIndex = 304
        Me.UploadTraceFilesButton.Text = "Upload Trace Files"
        Me.ToolTip.SetToolTip(Me.UploadTraceFilesButton, "Upload Trace Files to Acme Labs.")
        Me.UploadTraceFilesButton.UseVisualStyleBackColor = True
        '
        'IPCPortBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.IPCPortBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.IPCPortBox.Location = New System.Drawing.Point(15, 216)
        Me.IPCPortBox.MaxLength = 5
        Me.IPCPortBox.Name = "IPCPortBox"
        Me.IPCPortBox.Size = New System.Drawing.Size(41, 20)
        Me.IPCPortBox.TabIndex = 19
        Me.ToolTip.SetToolTip(Me.IPCPortBox, "UDP Port used to Communicate with Service.")
        '
        'LogToDiskBox
        '
        Me.LogToDiskBox.AutoSize = True
        Me.LogToDiskBox.Location = New System.Drawing.Point(15, 15)
        Me.LogToDiskBox.Name = "LogToDiskBox"
        Me.LogToDiskBox.Size = New System.Drawing.Size(148, 17)
        Me.LogToDiskBox.TabIndex = 400
        Me.LogToDiskBox.Text = "Log Print Jobs to Disk File"
        Me.ToolTip.SetToolTip(Me.LogToDiskBox, "Enable Print Job Logging to Disk File.")
        Me.LogToDiskBox.UseVisualStyleBackColor = True
        '
        'LogFileDelimiterBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.LogFileDelimiterBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.LogFileDelimiterBox.Location = New System.Drawing.Point(15, 61)
        Me.LogFileDelimiterBox.MaxLength = 1
        Me.LogFileDelimiterBox.Name = "LogFileDelimiterBox"
        Me.LogFileDelimiterBox.Size = New System.Drawing.Size(15, 20)
        Me.LogFileDelimiterBox.TabIndex = 402
        Me.ToolTip.SetToolTip(Me.LogFileDelimiterBox, "Field Delimiter character for Log File.")
        '
        'WorkingFolderBox
        '
        Me.WorkingFolderBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ErrorProvider.SetIconAlignment(Me.WorkingFolderBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.WorkingFolderBox.Location = New System.Drawing.Point(14, 115)
        Me.WorkingFolderBox.Name = "WorkingFolderBox"
        Me.WorkingFolderBox.Size = New System.Drawing.Size(356, 20)
        Me.WorkingFolderBox.TabIndex = 103
        Me.ToolTip.SetToolTip(Me.WorkingFolderBox, "Folder where all working data is stored. Read Help beforing changing.")
        '
        'SubmissionFolderBox
        '
        Me.SubmissionFolderBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ErrorProvider.SetIconAlignment(Me.SubmissionFolderBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.SubmissionFolderBox.Location = New System.Drawing.Point(14, 158)
        Me.SubmissionFolderBox.Name = "SubmissionFolderBox"
        Me.SubmissionFolderBox.Size = New System.Drawing.Size(356, 20)
        Me.SubmissionFolderBox.TabIndex = 105
        Me.ToolTip.SetToolTip(Me.SubmissionFolderBox, "Folder that contains Printer Submission Folders. Read Help beforing changing.")
        '
        'LogHeaderBox
        '
        Me.LogHeaderBox.AutoSize = True
        Me.LogHeaderBox.Location = New System.Drawing.Point(15, 38)
        Me.LogHeaderBox.Name = "LogHeaderBox"
        Me.LogHeaderBox.Size = New System.Drawing.Size(141, 17)
        Me.LogHeaderBox.TabIndex = 401
        Me.LogHeaderBox.Text = "Write Header to Log File"
        Me.ToolTip.SetToolTip(Me.LogHeaderBox, "Write Open Time and Column Headers to Log File.")
        Me.LogHeaderBox.UseVisualStyleBackColor = True
        '
        'LogErrorsBox
        '
        Me.LogErrorsBox.AutoSize = True
        Me.LogErrorsBox.Location = New System.Drawing.Point(15, 142)
        Me.LogErrorsBox.Name = "LogErrorsBox"
        Me.LogErrorsBox.Size = New System.Drawing.Size(129, 17)
        Me.LogErrorsBox.TabIndex = 305
        Me.LogErrorsBox.Text = "Log Errors to Disk File"
        Me.ToolTip.SetToolTip(Me.LogErrorsBox, "Log Error Reports to Disk File.")
        Me.LogErrorsBox.UseVisualStyleBackColor = True
        '
        'ArchiveDownloadedBox
        '
        Me.ArchiveDownloadedBox.AutoSize = True
        Me.ArchiveDownloadedBox.Location = New System.Drawing.Point(15, 96)
        Me.ArchiveDownloadedBox.Name = "ArchiveDownloadedBox"
        Me.ArchiveDownloadedBox.Size = New System.Drawing.Size(186, 17)
        Me.ArchiveDownloadedBox.TabIndex = 403
        Me.ArchiveDownloadedBox.Text = "Archive Downloaded Jobs to Disk"
        Me.ToolTip.SetToolTip(Me.ArchiveDownloadedBox, "Retain Downloaded Print Jobs on Disk.")
        Me.ArchiveDownloadedBox.UseVisualStyleBackColor = True
        '
        'ArchiveSubmissionsBox
        '
        Me.ArchiveSubmissionsBox.AutoSize = True
        Me.ArchiveSubmissionsBox.Location = New System.Drawing.Point(15, 119)
        Me.ArchiveSubmissionsBox.Name = "ArchiveSubmissionsBox"
        Me.ArchiveSubmissionsBox.Size = New System.Drawing.Size(173, 17)
        Me.ArchiveSubmissionsBox.TabIndex = 404
        Me.ArchiveSubmissionsBox.Text = "Archive Submitted Jobs to Disk"
        Me.ToolTip.SetToolTip(Me.ArchiveSubmissionsBox, "Retain Submitted Print Jobs on Disk.")
        Me.ArchiveSubmissionsBox.UseVisualStyleBackColor = True
        '
        'ArchiveDaysBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.ArchiveDaysBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.ArchiveDaysBox.Location = New System.Drawing.Point(15, 142)
        Me.ArchiveDaysBox.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.ArchiveDaysBox.Name = "ArchiveDaysBox"
        Me.ArchiveDaysBox.Size = New System.Drawing.Size(55, 20)
        Me.ArchiveDaysBox.TabIndex = 405
        Me.ToolTip.SetToolTip(Me.ArchiveDaysBox, "Number of Days to Retain Archived Jobs on Disk.")
        '
        'MaxResolutionBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.MaxResolutionBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.MaxResolutionBox.Location = New System.Drawing.Point(15, 242)
        Me.MaxResolutionBox.MaxLength = 5
        Me.MaxResolutionBox.Name = "MaxResolutionBox"
        Me.MaxResolutionBox.Size = New System.Drawing.Size(41, 20)
        Me.MaxResolutionBox.TabIndex = 21
        Me.ToolTip.SetToolTip(Me.MaxResolutionBox, "Maximum Resolution (96-600).")
        '
        'SmtpServerBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.SmtpServerBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.SmtpServerBox.Location = New System.Drawing.Point(20, 49)
        Me.SmtpServerBox.Name = "SmtpServerBox"
        Me.SmtpServerBox.Size = New System.Drawing.Size(248, 20)
        Me.SmtpServerBox.TabIndex = 601
        Me.ToolTip.SetToolTip(Me.SmtpServerBox, "DNS Name or IP address of SMTP Mail Server.")
        '
        'SmtpPortBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.SmtpPortBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.SmtpPortBox.Location = New System.Drawing.Point(291, 49)
        Me.SmtpPortBox.MaxLength = 5
        Me.SmtpPortBox.Name = "SmtpPortBox"
        Me.SmtpPortBox.Size = New System.Drawing.Size(41, 20)
        Me.SmtpPortBox.TabIndex = 602
        Me.ToolTip.SetToolTip(Me.SmtpPortBox, "TCP Port used to Communicate with SMTP Service.")
        '
        'TextBox1
        '
        Me.ErrorProvider.SetIconAlignment(Me.TextBox1, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.TextBox1.Location = New System.Drawing.Point(286, 28)
        Me.TextBox1.MaxLength = 5
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(41, 20)
        Me.TextBox1.TabIndex = 602
        Me.ToolTip.SetToolTip(Me.TextBox1, "TCP Port used to Communicate with SMTP Service.")
        '
        'TextBox2
        '
        Me.ErrorProvider.SetIconAlignment(Me.TextBox2, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.TextBox2.Location = New System.Drawing.Point(14, 28)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(221, 20)
        Me.TextBox2.TabIndex = 601
        Me.ToolTip.SetToolTip(Me.TextBox2, "DNS Name or IP address of SMTP Mail Server.")
        '
        'SmtpLoginBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.SmtpLoginBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.SmtpLoginBox.Location = New System.Drawing.Point(99, 84)
        Me.SmtpLoginBox.Name = "SmtpLoginBox"
        Me.SmtpLoginBox.Size = New System.Drawing.Size(169, 20)
        Me.SmtpLoginBox.TabIndex = 605
        Me.ToolTip.SetToolTip(Me.SmtpLoginBox, "Mail Account Login.")
        '
        'TextBox4
        '
        Me.ErrorProvider.SetIconAlignment(Me.TextBox4, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.TextBox4.Location = New System.Drawing.Point(94, 63)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(169, 20)
        Me.TextBox4.TabIndex = 605
        Me.ToolTip.SetToolTip(Me.TextBox4, "DNS Name or IP address of SMTP Mail Server.")
        '
        'TextBox5
        '
        Me.ErrorProvider.SetIconAlignment(Me.TextBox5, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.TextBox5.Location = New System.Drawing.Point(286, 28)
        Me.TextBox5.MaxLength = 5
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(41, 20)
        Me.TextBox5.TabIndex = 602
        Me.ToolTip.SetToolTip(Me.TextBox5, "TCP Port used to Communicate with SMTP Service.")
        '
        'TextBox6
        '
        Me.ErrorProvider.SetIconAlignment(Me.TextBox6, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.TextBox6.Location = New System.Drawing.Point(15, 28)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(248, 20)
        Me.TextBox6.TabIndex = 601
        Me.ToolTip.SetToolTip(Me.TextBox6, "DNS Name or IP address of SMTP Mail Server.")
        '
        'SmtpPasswordBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.SmtpPasswordBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.SmtpPasswordBox.Location = New System.Drawing.Point(99, 119)
        Me.SmtpPasswordBox.Name = "SmtpPasswordBox"
        Me.SmtpPasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.SmtpPasswordBox.Size = New System.Drawing.Size(169, 20)
        Me.SmtpPasswordBox.TabIndex = 607
        Me.ToolTip.SetToolTip(Me.SmtpPasswordBox, "Mail Account Password.")
        '
        'SmtpSSLBox
        '
        Me.SmtpSSLBox.AutoSize = True
        Me.SmtpSSLBox.Location = New System.Drawing.Point(291, 87)
        Me.SmtpSSLBox.Name = "SmtpSSLBox"
        Me.SmtpSSLBox.Size = New System.Drawing.Size(68, 17)
        Me.SmtpSSLBox.TabIndex = 606
        Me.SmtpSSLBox.Text = "Use SSL"
        Me.ToolTip.SetToolTip(Me.SmtpSSLBox, "Use SSL to Secure Communication to Server.")
        Me.SmtpSSLBox.UseVisualStyleBackColor = True
        '
        'SmtpSenderBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.SmtpSenderBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.SmtpSenderBox.Location = New System.Drawing.Point(99, 156)
        Me.SmtpSenderBox.Name = "SmtpSenderBox"
        Me.SmtpSenderBox.Size = New System.Drawing.Size(169, 20)
        Me.SmtpSenderBox.TabIndex = 608
        Me.ToolTip.SetToolTip(Me.SmtpSenderBox, "Email Message Sender.")
        '
        'SmtpFromBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.SmtpFromBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.SmtpFromBox.Location = New System.Drawing.Point(99, 191)
        Me.SmtpFromBox.Name = "SmtpFromBox"
        Me.SmtpFromBox.Size = New System.Drawing.Size(169, 20)
        Me.SmtpFromBox.TabIndex = 609
        Me.ToolTip.SetToolTip(Me.SmtpFromBox, "Email Message From.")
        '
        'SmtpSubjectBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.SmtpSubjectBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.SmtpSubjectBox.Location = New System.Drawing.Point(21, 244)
        Me.SmtpSubjectBox.Name = "SmtpSubjectBox"
        Me.SmtpSubjectBox.Size = New System.Drawing.Size(376, 20)
        Me.SmtpSubjectBox.TabIndex = 610
        Me.ToolTip.SetToolTip(Me.SmtpSubjectBox, "Print Job Email Message Subject Line.")
        '
        'SmtpEnableBox
        '
        Me.SmtpEnableBox.AutoSize = True
        Me.SmtpEnableBox.Location = New System.Drawing.Point(21, 9)
        Me.SmtpEnableBox.Name = "SmtpEnableBox"
        Me.SmtpEnableBox.Size = New System.Drawing.Size(92, 17)
        Me.SmtpEnableBox.TabIndex = 600
        Me.SmtpEnableBox.Text = "Enable SMTP"
        Me.ToolTip.SetToolTip(Me.SmtpEnableBox, "Enable Use of SMTP to send Email Messages.")
        Me.SmtpEnableBox.UseVisualStyleBackColor = True
        '
        'PrintLowPriorityBox
        '
        Me.PrintLowPriorityBox.AutoSize = True
        Me.PrintLowPriorityBox.Location = New System.Drawing.Point(217, 166)
        Me.PrintLowPriorityBox.Name = "PrintLowPriorityBox"
        Me.PrintLowPriorityBox.Size = New System.Drawing.Size(118, 17)
        Me.PrintLowPriorityBox.TabIndex = 16
        Me.PrintLowPriorityBox.Text = "Low Priority Printing"
        Me.ToolTip.SetToolTip(Me.PrintLowPriorityBox, "Do Printing Operations at Lower Priority.")
        Me.PrintLowPriorityBox.UseVisualStyleBackColor = True
        '
        'SubmitLowPriorityBox
        '
        Me.SubmitLowPriorityBox.AutoSize = True
        Me.SubmitLowPriorityBox.Location = New System.Drawing.Point(217, 189)
        Me.SubmitLowPriorityBox.Name = "SubmitLowPriorityBox"
        Me.SubmitLowPriorityBox.Size = New System.Drawing.Size(156, 17)
        Me.SubmitLowPriorityBox.TabIndex = 18
        Me.SubmitLowPriorityBox.Text = "Low Priority Job Submission"
        Me.ToolTip.SetToolTip(Me.SubmitLowPriorityBox, "Do Job Submit Operations at Lower Priority.")
        Me.SubmitLowPriorityBox.UseVisualStyleBackColor = True
        '
        'AcceptXPSBox
        '
        Me.AcceptXPSBox.AutoSize = True
        Me.AcceptXPSBox.Location = New System.Drawing.Point(217, 212)
        Me.AcceptXPSBox.Name = "AcceptXPSBox"
        Me.AcceptXPSBox.Size = New System.Drawing.Size(144, 17)
        Me.AcceptXPSBox.TabIndex = 20
        Me.AcceptXPSBox.Text = "Accept Print Jobs in XPS"
        Me.ToolTip.SetToolTip(Me.AcceptXPSBox, "Accept Print Jobs from GCP in XPS Format.")
        Me.AcceptXPSBox.UseVisualStyleBackColor = True
        '
        'MonitoringFolderButton
        '
        Me.MonitoringFolderButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MonitoringFolderButton.Image = CType(resources.GetObject("MonitoringFolderButton.Image"), System.Drawing.Image)
        Me.MonitoringFolderButton.Location = New System.Drawing.Point(376, 159)
        Me.MonitoringFolderButton.Name = "MonitoringFolderButton"
        Me.MonitoringFolderButton.Size = New System.Drawing.Size(23, 18)
        Me.MonitoringFolderButton.TabIndex = 107
        Me.ToolTip.SetToolTip(Me.MonitoringFolderButton, "Browse for Submission Folder.")
        Me.MonitoringFolderButton.UseVisualStyleBackColor = True
        '
        'WorkingFolderButton
        '
        Me.WorkingFolderButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WorkingFolderButton.Image = CType(resources.GetObject("WorkingFolderButton.Image"), System.Drawing.Image)
        Me.WorkingFolderButton.Location = New System.Drawing.Point(376, 116)
        Me.WorkingFolderButton.Name = "WorkingFolderButton"
        Me.WorkingFolderButton.Size = New System.Drawing.Size(23, 18)
        Me.WorkingFolderButton.TabIndex = 104
        Me.ToolTip.SetToolTip(Me.WorkingFolderButton, "Browse for Working Folder.")
        Me.WorkingFolderButton.UseVisualStyleBackColor = True
        '
        'QuietTimesButton
        '
        Me.QuietTimesButton.Location = New System.Drawing.Point(15, 248)
        Me.QuietTimesButton.Name = "QuietTimesButton"
        Me.QuietTimesButton.Size = New System.Drawing.Size(141, 23)
        Me.QuietTimesButton.TabIndex = 411
        Me.QuietTimesButton.Text = "Black List / Quiet Times"
        Me.ToolTip.SetToolTip(Me.QuietTimesButton, "Set Black Listed Users or Quiet Times.")
        Me.QuietTimesButton.UseVisualStyleBackColor = True
        '
        'AudioNotificationBox
        '
        Me.AudioNotificationBox.AutoSize = True
        Me.AudioNotificationBox.Location = New System.Drawing.Point(15, 177)
        Me.AudioNotificationBox.Name = "AudioNotificationBox"
        Me.AudioNotificationBox.Size = New System.Drawing.Size(250, 17)
        Me.AudioNotificationBox.TabIndex = 406
        Me.AudioNotificationBox.Text = "Audio Notifications (By playing sound file below)"
        Me.ToolTip.SetToolTip(Me.AudioNotificationBox, "Play Sound File on new Print Job Arrival.")
        Me.AudioNotificationBox.UseVisualStyleBackColor = True
        '
        'SoundFileBox
        '
        Me.SoundFileBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ErrorProvider.SetIconAlignment(Me.SoundFileBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.SoundFileBox.Location = New System.Drawing.Point(15, 199)
        Me.SoundFileBox.Name = "SoundFileBox"
        Me.SoundFileBox.Size = New System.Drawing.Size(356, 20)
        Me.SoundFileBox.TabIndex = 407
        Me.ToolTip.SetToolTip(Me.SoundFileBox, "Sound File to Play for Audio Notification.")
        '
        'SoundfileBrowseButton
        '
        Me.SoundfileBrowseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SoundfileBrowseButton.Image = CType(resources.GetObject("SoundfileBrowseButton.Image"), System.Drawing.Image)
        Me.SoundfileBrowseButton.Location = New System.Drawing.Point(377, 200)
        Me.SoundfileBrowseButton.Name = "SoundfileBrowseButton"
        Me.SoundfileBrowseButton.Size = New System.Drawing.Size(23, 18)
        Me.SoundfileBrowseButton.TabIndex = 408
        Me.ToolTip.SetToolTip(Me.SoundfileBrowseButton, "Browse for Sound file.")
        Me.SoundfileBrowseButton.UseVisualStyleBackColor = True
        '
        'NotificationRepeatBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.NotificationRepeatBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.NotificationRepeatBox.Location = New System.Drawing.Point(15, 220)
        Me.NotificationRepeatBox.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.NotificationRepeatBox.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NotificationRepeatBox.Name = "NotificationRepeatBox"
        Me.NotificationRepeatBox.Size = New System.Drawing.Size(44, 20)
        Me.NotificationRepeatBox.TabIndex = 409
        Me.ToolTip.SetToolTip(Me.NotificationRepeatBox, "Number of times to Repeat the Notification Sound.")
        Me.NotificationRepeatBox.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'NotificationIntervalBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.NotificationIntervalBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.NotificationIntervalBox.Location = New System.Drawing.Point(174, 220)
        Me.NotificationIntervalBox.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.NotificationIntervalBox.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NotificationIntervalBox.Name = "NotificationIntervalBox"
        Me.NotificationIntervalBox.Size = New System.Drawing.Size(44, 20)
        Me.NotificationIntervalBox.TabIndex = 410
        Me.ToolTip.SetToolTip(Me.NotificationIntervalBox, "Notification Interval in Seconds.")
        Me.NotificationIntervalBox.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'ConfirmAdminRestartBox
        '
        Me.ConfirmAdminRestartBox.AutoSize = True
        Me.ConfirmAdminRestartBox.Location = New System.Drawing.Point(217, 235)
        Me.ConfirmAdminRestartBox.Name = "ConfirmAdminRestartBox"
        Me.ConfirmAdminRestartBox.Size = New System.Drawing.Size(130, 17)
        Me.ConfirmAdminRestartBox.TabIndex = 22
        Me.ConfirmAdminRestartBox.Text = "Confirm Admin Restart"
        Me.ToolTip.SetToolTip(Me.ConfirmAdminRestartBox, "Display confirmation dialog when restarting as administrator.")
        Me.ConfirmAdminRestartBox.UseVisualStyleBackColor = True
        '
        'MonoChromeThresholdBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.MonoChromeThresholdBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.MonoChromeThresholdBox.Location = New System.Drawing.Point(14, 191)
        Me.MonoChromeThresholdBox.MaxLength = 5
        Me.MonoChromeThresholdBox.Name = "MonoChromeThresholdBox"
        Me.MonoChromeThresholdBox.Size = New System.Drawing.Size(41, 20)
        Me.MonoChromeThresholdBox.TabIndex = 108
        Me.ToolTip.SetToolTip(Me.MonoChromeThresholdBox, "Grayscale to Monochrome Threshold (0-10).")
        '
        'TabControl
        '
        Me.TabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl.Controls.Add(Me.BasicTab)
        Me.TabControl.Controls.Add(Me.MoreTab)
        Me.TabControl.Controls.Add(Me.ProxyTab)
        Me.TabControl.Controls.Add(Me.ProTab)
        Me.TabControl.Controls.Add(Me.DiagnosticsTab)
        Me.TabControl.Controls.Add(Me.SMTPTab)
        Me.TabControl.Location = New System.Drawing.Point(12, 4)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(428, 303)
        Me.TabControl.TabIndex = 24
        '
        'BasicTab
        '
        Me.BasicTab.Controls.Add(Me.JobTrackingNotifyBox)
        Me.BasicTab.Controls.Add(Me.ConfirmAdminRestartBox)
        Me.BasicTab.Controls.Add(Me.AcceptXPSBox)
        Me.BasicTab.Controls.Add(Me.SubmitLowPriorityBox)
        Me.BasicTab.Controls.Add(Me.PrintLowPriorityBox)
        Me.BasicTab.Controls.Add(Me.Label15)
        Me.BasicTab.Controls.Add(Me.MaxResolutionBox)
        Me.BasicTab.Controls.Add(Me.Label10)
        Me.BasicTab.Controls.Add(Me.IPCPortBox)
        Me.BasicTab.Controls.Add(Me.LogToWindowsBox)
        Me.BasicTab.Controls.Add(Me.Label9)
        Me.BasicTab.Controls.Add(Me.PageFormatModeBox)
        Me.BasicTab.Controls.Add(Me.DeleteGCPHistoryBox)
        Me.BasicTab.Controls.Add(Me.IgnoreRemoteBox)
        Me.BasicTab.Controls.Add(Me.CenterScaledBox)
        Me.BasicTab.Controls.Add(Me.AutoLandscapeBox)
        Me.BasicTab.Controls.Add(Me.RawToTxtBox)
        Me.BasicTab.Controls.Add(Me.PageBoundaryBox)
        Me.BasicTab.Controls.Add(Me.InvertJobTitleBox)
        Me.BasicTab.Controls.Add(Me.UpdatesBox)
        Me.BasicTab.Controls.Add(Me.StartMinimizedBox)
        Me.BasicTab.Controls.Add(Me.SPL2XPSBox)
        Me.BasicTab.Controls.Add(Me.FormRetrievalBox)
        Me.BasicTab.Controls.Add(Me.OAuth2Box)
        Me.BasicTab.Controls.Add(Me.MinimizeToTrayBox)
        Me.BasicTab.Controls.Add(Me.StartOnWindowsLoginBox)
        Me.BasicTab.Location = New System.Drawing.Point(4, 22)
        Me.BasicTab.Name = "BasicTab"
        Me.BasicTab.Padding = New System.Windows.Forms.Padding(3)
        Me.BasicTab.Size = New System.Drawing.Size(420, 277)
        Me.BasicTab.TabIndex = 0
        Me.BasicTab.Text = "Basic Settings"
        Me.BasicTab.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(62, 245)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(80, 13)
        Me.Label15.TabIndex = 22
        Me.Label15.Text = "Max Resolution"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(62, 219)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(46, 13)
        Me.Label10.TabIndex = 20
        Me.Label10.Text = "IPC Port"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(51, 169)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(114, 13)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Page Formatting Mode"
        '
        'RawToTxtBox
        '
        Me.RawToTxtBox.AutoSize = True
        Me.RawToTxtBox.Location = New System.Drawing.Point(217, 25)
        Me.RawToTxtBox.Name = "RawToTxtBox"
        Me.RawToTxtBox.Size = New System.Drawing.Size(118, 17)
        Me.RawToTxtBox.TabIndex = 4
        Me.RawToTxtBox.Text = "Force RAW to TXT"
        Me.RawToTxtBox.UseVisualStyleBackColor = True
        '
        'InvertJobTitleBox
        '
        Me.InvertJobTitleBox.AutoSize = True
        Me.InvertJobTitleBox.Location = New System.Drawing.Point(217, 94)
        Me.InvertJobTitleBox.Name = "InvertJobTitleBox"
        Me.InvertJobTitleBox.Size = New System.Drawing.Size(120, 17)
        Me.InvertJobTitleBox.TabIndex = 10
        Me.InvertJobTitleBox.Text = "Invert Print Job Title"
        Me.InvertJobTitleBox.UseVisualStyleBackColor = True
        '
        'MoreTab
        '
        Me.MoreTab.Controls.Add(Me.Label30)
        Me.MoreTab.Controls.Add(Me.MonoChromeThresholdBox)
        Me.MoreTab.Controls.Add(Me.MonitoringFolderButton)
        Me.MoreTab.Controls.Add(Me.Label13)
        Me.MoreTab.Controls.Add(Me.SubmissionFolderBox)
        Me.MoreTab.Controls.Add(Me.Label12)
        Me.MoreTab.Controls.Add(Me.WorkingFolderBox)
        Me.MoreTab.Controls.Add(Me.Label8)
        Me.MoreTab.Controls.Add(Me.FaxCoverPageBox)
        Me.MoreTab.Controls.Add(Me.Label7)
        Me.MoreTab.Controls.Add(Me.FaxServerBox)
        Me.MoreTab.Controls.Add(Me.Label1)
        Me.MoreTab.Controls.Add(Me.AdminEmailBox)
        Me.MoreTab.Controls.Add(Me.WorkingFolderButton)
        Me.MoreTab.Location = New System.Drawing.Point(4, 22)
        Me.MoreTab.Name = "MoreTab"
        Me.MoreTab.Size = New System.Drawing.Size(420, 277)
        Me.MoreTab.TabIndex = 3
        Me.MoreTab.Text = "More Settings"
        Me.MoreTab.UseVisualStyleBackColor = True
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(61, 195)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(119, 13)
        Me.Label30.TabIndex = 109
        Me.Label30.Text = "Monochrome Threshold"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(12, 141)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(92, 13)
        Me.Label13.TabIndex = 106
        Me.Label13.Text = "Submission Folder"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(12, 98)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(79, 13)
        Me.Label12.TabIndex = 103
        Me.Label12.Text = "Working Folder"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(212, 52)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(86, 13)
        Me.Label8.TabIndex = 27
        Me.Label8.Text = "Fax Cover Page:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 52)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(148, 13)
        Me.Label7.TabIndex = 25
        Me.Label7.Text = "Fax Server Name/IP Address:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(144, 13)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Administrative Email Address:"
        '
        'ProxyTab
        '
        Me.ProxyTab.Controls.Add(Me.EnableProxyBox)
        Me.ProxyTab.Controls.Add(Me.Label4)
        Me.ProxyTab.Controls.Add(Me.HttpsServerBox)
        Me.ProxyTab.Controls.Add(Me.Label5)
        Me.ProxyTab.Controls.Add(Me.HttpServerBox)
        Me.ProxyTab.Controls.Add(Me.Label3)
        Me.ProxyTab.Controls.Add(Me.ProxyUserNameBox)
        Me.ProxyTab.Controls.Add(Me.Label2)
        Me.ProxyTab.Controls.Add(Me.ProxyPasswordBox)
        Me.ProxyTab.Controls.Add(Me.Label6)
        Me.ProxyTab.Location = New System.Drawing.Point(4, 22)
        Me.ProxyTab.Name = "ProxyTab"
        Me.ProxyTab.Size = New System.Drawing.Size(420, 277)
        Me.ProxyTab.TabIndex = 2
        Me.ProxyTab.Text = "Network Proxy"
        Me.ProxyTab.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(122, 10)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(169, 13)
        Me.Label4.TabIndex = 17
        Me.Label4.Text = "Proxy Server Authentication "
        '
        'HttpsServerBox
        '
        Me.HttpsServerBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HttpsServerBox.AutoSize = True
        Me.HttpsServerBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HttpsServerBox.Location = New System.Drawing.Point(12, 101)
        Me.HttpsServerBox.Name = "HttpsServerBox"
        Me.HttpsServerBox.Size = New System.Drawing.Size(117, 13)
        Me.HttpsServerBox.TabIndex = 16
        Me.HttpsServerBox.Text = "Https Proxy Server:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 88)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(98, 13)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "Https Proxy Server:"
        '
        'HttpServerBox
        '
        Me.HttpServerBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HttpServerBox.AutoSize = True
        Me.HttpServerBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HttpServerBox.Location = New System.Drawing.Point(12, 66)
        Me.HttpServerBox.Name = "HttpServerBox"
        Me.HttpServerBox.Size = New System.Drawing.Size(111, 13)
        Me.HttpServerBox.TabIndex = 14
        Me.HttpServerBox.Text = "Http Proxy Server:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 53)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(93, 13)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Http Proxy Server:"
        '
        'ProxyUserNameBox
        '
        Me.ProxyUserNameBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProxyUserNameBox.Location = New System.Drawing.Point(15, 141)
        Me.ProxyUserNameBox.Name = "ProxyUserNameBox"
        Me.ProxyUserNameBox.Size = New System.Drawing.Size(279, 20)
        Me.ProxyUserNameBox.TabIndex = 201
        Me.ProxyUserNameBox.WordWrap = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 125)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(126, 13)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Proxy Server User Name:"
        '
        'ProxyPasswordBox
        '
        Me.ProxyPasswordBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProxyPasswordBox.Location = New System.Drawing.Point(14, 185)
        Me.ProxyPasswordBox.Name = "ProxyPasswordBox"
        Me.ProxyPasswordBox.Size = New System.Drawing.Size(280, 20)
        Me.ProxyPasswordBox.TabIndex = 202
        Me.ProxyPasswordBox.UseSystemPasswordChar = True
        Me.ProxyPasswordBox.WordWrap = False
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 169)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(119, 13)
        Me.Label6.TabIndex = 10
        Me.Label6.Text = "Proxy Server Password:"
        '
        'ProTab
        '
        Me.ProTab.Controls.Add(Me.Label29)
        Me.ProTab.Controls.Add(Me.NotificationIntervalBox)
        Me.ProTab.Controls.Add(Me.Label28)
        Me.ProTab.Controls.Add(Me.NotificationRepeatBox)
        Me.ProTab.Controls.Add(Me.SoundFileBox)
        Me.ProTab.Controls.Add(Me.SoundfileBrowseButton)
        Me.ProTab.Controls.Add(Me.AudioNotificationBox)
        Me.ProTab.Controls.Add(Me.QuietTimesButton)
        Me.ProTab.Controls.Add(Me.Label14)
        Me.ProTab.Controls.Add(Me.ArchiveDaysBox)
        Me.ProTab.Controls.Add(Me.ArchiveSubmissionsBox)
        Me.ProTab.Controls.Add(Me.ArchiveDownloadedBox)
        Me.ProTab.Controls.Add(Me.LogHeaderBox)
        Me.ProTab.Controls.Add(Me.Label11)
        Me.ProTab.Controls.Add(Me.LogFileDelimiterBox)
        Me.ProTab.Controls.Add(Me.LogToDiskBox)
        Me.ProTab.Location = New System.Drawing.Point(4, 22)
        Me.ProTab.Name = "ProTab"
        Me.ProTab.Padding = New System.Windows.Forms.Padding(3)
        Me.ProTab.Size = New System.Drawing.Size(420, 277)
        Me.ProTab.TabIndex = 4
        Me.ProTab.Text = "Pro Edition"
        Me.ProTab.UseVisualStyleBackColor = True
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(224, 222)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(42, 13)
        Me.Label29.TabIndex = 413
        Me.Label29.Text = "Interval"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(65, 222)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(89, 13)
        Me.Label28.TabIndex = 411
        Me.Label28.Text = "How Many Times"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(76, 144)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(147, 13)
        Me.Label14.TabIndex = 406
        Me.Label14.Text = "Days to Retain Archived Jobs"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(36, 64)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(112, 13)
        Me.Label11.TabIndex = 402
        Me.Label11.Text = "Log File Field Delimiter"
        '
        'DiagnosticsTab
        '
        Me.DiagnosticsTab.Controls.Add(Me.LogErrorsBox)
        Me.DiagnosticsTab.Controls.Add(Me.UploadTraceFilesButton)
        Me.DiagnosticsTab.Controls.Add(Me.ErrorReportingBox)
        Me.DiagnosticsTab.Controls.Add(Me.DumpJsonBox)
        Me.DiagnosticsTab.Controls.Add(Me.V2TraceBox)
        Me.DiagnosticsTab.Controls.Add(Me.TraceBox)
        Me.DiagnosticsTab.Location = New System.Drawing.Point(4, 22)
        Me.DiagnosticsTab.Name = "DiagnosticsTab"
        Me.DiagnosticsTab.Padding = New System.Windows.Forms.Padding(3)
        Me.DiagnosticsTab.Size = New System.Drawing.Size(420, 277)
        Me.DiagnosticsTab.TabIndex = 1
        Me.DiagnosticsTab.Text = "Diagnostics"
        Me.DiagnosticsTab.UseVisualStyleBackColor = True
        '
        'SMTPTab
        '
        Me.SMTPTab.Controls.Add(Me.SmtpEnableBox)
        Me.SMTPTab.Controls.Add(Me.Label27)
        Me.SMTPTab.Controls.Add(Me.SmtpSubjectBox)
        Me.SMTPTab.Controls.Add(Me.Label26)
        Me.SMTPTab.Controls.Add(Me.SmtpFromBox)
        Me.SMTPTab.Controls.Add(Me.Label25)
        Me.SMTPTab.Controls.Add(Me.SmtpSenderBox)
        Me.SMTPTab.Controls.Add(Me.SmtpSSLBox)
        Me.SMTPTab.Controls.Add(Me.Label24)
        Me.SMTPTab.Controls.Add(Me.SmtpPasswordBox)
        Me.SMTPTab.Controls.Add(Me.Label20)
        Me.SMTPTab.Controls.Add(Me.SmtpLoginBox)
        Me.SMTPTab.Controls.Add(Me.Label17)
        Me.SMTPTab.Controls.Add(Me.SmtpPortBox)
        Me.SMTPTab.Controls.Add(Me.Label16)
        Me.SMTPTab.Controls.Add(Me.SmtpServerBox)
        Me.SMTPTab.Location = New System.Drawing.Point(4, 22)
        Me.SMTPTab.Name = "SMTPTab"
        Me.SMTPTab.Size = New System.Drawing.Size(420, 277)
        Me.SMTPTab.TabIndex = 5
        Me.SMTPTab.Text = "SMTP"
        Me.SMTPTab.UseVisualStyleBackColor = True
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(19, 227)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(187, 13)
        Me.Label27.TabIndex = 612
        Me.Label27.Text = "Print Job Email Message Subject Line:"
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(54, 194)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(30, 13)
        Me.Label26.TabIndex = 610
        Me.Label26.Text = "From"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(43, 159)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(41, 13)
        Me.Label25.TabIndex = 608
        Me.Label25.Text = "Sender"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(31, 122)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(53, 13)
        Me.Label24.TabIndex = 606
        Me.Label24.Text = "Password"
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(8, 87)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(76, 13)
        Me.Label20.TabIndex = 604
        Me.Label20.Text = "Account Login"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(338, 52)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(59, 13)
        Me.Label17.TabIndex = 603
        Me.Label17.Text = "SMTP Port"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(18, 32)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(183, 13)
        Me.Label16.TabIndex = 102
        Me.Label16.Text = "SMTP Mail Server Name/IP Address:"
        '
        'ErrorProvider
        '
        Me.ErrorProvider.ContainerControl = Me
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(333, 31)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(59, 13)
        Me.Label18.TabIndex = 603
        Me.Label18.Text = "SMTP Port"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(12, 11)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(183, 13)
        Me.Label19.TabIndex = 102
        Me.Label19.Text = "SMTP Mail Server Name/IP Address:"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(12, 66)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(76, 13)
        Me.Label21.TabIndex = 604
        Me.Label21.Text = "Account Login"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(333, 31)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(59, 13)
        Me.Label22.TabIndex = 603
        Me.Label22.Text = "SMTP Port"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(13, 11)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(183, 13)
        Me.Label23.TabIndex = 102
        Me.Label23.Text = "SMTP Mail Server Name/IP Address:"
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.AddExtension = False
        Me.OpenFileDialog.Filter = "Wav Files (*.wav)|*.wav"
        '
        'JobTrackingNotifyBox
        '
        Me.JobTrackingNotifyBox.AutoSize = True
        Me.JobTrackingNotifyBox.Location = New System.Drawing.Point(217, 258)
        Me.JobTrackingNotifyBox.Name = "JobTrackingNotifyBox"
        Me.JobTrackingNotifyBox.Size = New System.Drawing.Size(129, 17)
        Me.JobTrackingNotifyBox.TabIndex = 23
        Me.JobTrackingNotifyBox.Text = "Track Submitted Jobs"
        Me.ToolTip.SetToolTip(Me.JobTrackingNotifyBox, "Display confirmation dialog when restarting as administrator.")
        Me.JobTrackingNotifyBox.UseVisualStyleBackColor = True
        '
        'SettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(452, 363)
        Me.Controls.Add(Me.TabControl)
        Me.Controls.Add(Me.MyCancelButton)
        Me.Controls.Add(Me.MyAcceptButton)
        Me.Controls.Add(Me.StatusStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(460, 390)
        Me.Name = "SettingsForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings"
        Me.TopMost = True
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        CType(Me.PageFormatModeBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ArchiveDaysBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NotificationRepeatBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NotificationIntervalBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl.ResumeLayout(False)
        Me.BasicTab.ResumeLayout(False)
        Me.BasicTab.PerformLayout()
        Me.MoreTab.ResumeLayout(False)
        Me.MoreTab.PerformLayout()
        Me.ProxyTab.ResumeLayout(False)
        Me.ProxyTab.PerformLayout()
        Me.ProTab.ResumeLayout(False)
        Me.ProTab.PerformLayout()
        Me.DiagnosticsTab.ResumeLayout(False)
        Me.DiagnosticsTab.PerformLayout()
        Me.SMTPTab.ResumeLayout(False)
        Me.SMTPTab.PerformLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
