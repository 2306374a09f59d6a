Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.TrayIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.TrayContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ContextMenuStatusBox = New System.Windows.Forms.ToolStripTextBox
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ContextMenuSubmitFile = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuStart = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuStop = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuPause = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuCancelAlarm = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.ContextMenuOpen = New System.Windows.Forms.ToolStripMenuItem
        Me.ContextMenuExit = New System.Windows.Forms.ToolStripMenuItem
        Me.ServiceController = New System.ServiceProcess.ServiceController
        Me.UpdateTimer = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.AuthenticationLabel = New System.Windows.Forms.Label
        Me.AuthenticateButton = New System.Windows.Forms.Button
        Me.PollNowButton = New System.Windows.Forms.Button
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.NetworkTimeoutBox = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.PollingIntervalBox = New System.Windows.Forms.TextBox
        Me.PollingLabel = New System.Windows.Forms.Label
        Me.PasswordBox = New System.Windows.Forms.TextBox
        Me.PasswordLabel = New System.Windows.Forms.Label
        Me.LoginBox = New System.Windows.Forms.TextBox
        Me.LoginLabel = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.CreatePrinterButton = New System.Windows.Forms.Button
        Me.CreatePrinterContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.CreatePrinterContextMenuEmailPrinter = New System.Windows.Forms.ToolStripMenuItem
        Me.CreatePrinterContextMenuDiskPrinter = New System.Windows.Forms.ToolStripMenuItem
        Me.DisplayNameInputBox = New System.Windows.Forms.TextBox
        Me.PrinterList = New System.Windows.Forms.ListView
        Me.PrinterName = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.Status = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.Jobs = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.Pages = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.Errors = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.DisplayName = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.Type = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.GoogleId = CType(New System.Windows.Forms.ColumnHeader, System.Windows.Forms.ColumnHeader)
        Me.PrinterContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PrinterContextMenuSavedJobs = New System.Windows.Forms.ToolStripMenuItem
        Me.PrinterContextMenuJobs = New System.Windows.Forms.ToolStripMenuItem
        Me.PrinterContextMenuHeldJobs = New System.Windows.Forms.ToolStripMenuItem
        Me.PrinterContextMenuArchivedJobs = New System.Windows.Forms.ToolStripMenuItem
        Me.PrinterContextMenuSharing = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.PrinterContextMenuSuspend = New System.Windows.Forms.ToolStripMenuItem
        Me.PrinterContextMenuHold = New System.Windows.Forms.ToolStripMenuItem
        Me.PrinterContextMenuResume = New System.Windows.Forms.ToolStripMenuItem
        Me.PrinterContextMenuCancelJob = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator
        Me.PrinterContextMenuDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.PrinterContextMenuProperties = New System.Windows.Forms.ToolStripMenuItem
        Me.AcceptConfigButton = New System.Windows.Forms.Button
        Me.HideButton = New System.Windows.Forms.Button
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.RestartButton = New System.Windows.Forms.Button
        Me.StopButton = New System.Windows.Forms.Button
        Me.StartButton = New System.Windows.Forms.Button
        Me.PauseButton = New System.Windows.Forms.Button
        Me.PrintButton = New System.Windows.Forms.Button
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.ServiceStatusLabel = New System.Windows.Forms.Label
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.StatusPicture = New System.Windows.Forms.PictureBox
        Me.FastTimer = New System.Windows.Forms.Timer(Me.components)
        Me.MenuStrip = New System.Windows.Forms.MenuStrip
        Me.FileMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMenuPrint = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMenuMinimize = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMenuAutoStart = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMenuOAuth2 = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMenuTrace = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMenuRawPrint = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMenuTestPrint = New System.Windows.Forms.ToolStripMenuItem
        Me.FileMenuProxy = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.FileMenuShutdown = New System.Windows.Forms.ToolStripMenuItem
        Me.SettingsMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenuVideo = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenuPurchase = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenuTransferLicense = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenuEmailTrace = New System.Windows.Forms.ToolStripMenuItem
        Me.HelpMenuAdminEmail = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator
        Me.HelpMenuAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.NewVersionMenu = New System.Windows.Forms.ToolStripMenuItem
        Me.NewVersionMenuDownload = New System.Windows.Forms.ToolStripMenuItem
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.StatusMessage = New System.Windows.Forms.ToolStripStatusLabel
        Me.AuthFormTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TrayContextMenu.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.CreatePrinterContextMenu.SuspendLayout()
        Me.PrinterContextMenu.SuspendLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.StatusPicture, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MenuStrip.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'TrayIcon
        '
        Me.TrayIcon.BalloonTipText = "Ballon tip text"
        Me.TrayIcon.BalloonTipTitle = "balloon tip title"
        Me.TrayIcon.ContextMenuStrip = Me.TrayContextMenu
        Me.TrayIcon.Text = "TrayIcon"
        Me.TrayIcon.Visible = True
        '
        'TrayContextMenu
        '
        Me.TrayContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ContextMenuStatusBox, Me.ToolStripSeparator1, Me.ContextMenuSubmitFile, Me.ContextMenuStart, Me.ContextMenuStop, Me.ContextMenuPause, Me.ContextMenuCancelAlarm, Me.ToolStripSeparator2, Me.ContextMenuOpen, Me.ContextMenuExit})
        Me.TrayContextMenu.Name = "ContextMenu"
        Me.TrayContextMenu.Size = New System.Drawing.Size(194, 193)
        '
        'ContextMenuStatusBox
        '
        Me.ContextMenuStatusBox.BackColor = System.Drawing.SystemColors.Window
        Me.ContextMenuStatusBox.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold)
        Me.ContextMenuStatusBox.Name = "ContextMenuStatusBox"
        Me.ContextMenuStatusBox.ReadOnly = True
        Me.ContextMenuStatusBox.Size = New System.Drawing.Size(100, 21)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(190, 6)
        '
        'ContextMenuSubmitFile
        '
        Me.ContextMenuSubmitFile.Image = CType(resources.GetObject("ContextMenuSubmitFile.Image"), System.Drawing.Image)
        Me.ContextMenuSubmitFile.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.ContextMenuSubmitFile.Name = "ContextMenuSubmitFile"
        Me.ContextMenuSubmitFile.Size = New System.Drawing.Size(193, 22)
        Me.ContextMenuSubmitFile.Text = "Submit File to Cloud Print"
        '
        'ContextMenuStart
        '
        Me.ContextMenuStart.Image = CType(resources.GetObject("ContextMenuStart.Image"), System.Drawing.Image)
        Me.ContextMenuStart.Name = "ContextMenuStart"
        Me.ContextMenuStart.Size = New System.Drawing.Size(193, 22)
        Me.ContextMenuStart.Text = "Start/Resume Service"
        '
        'ContextMenuStop
        '
        Me.ContextMenuStop.Image = CType(resources.GetObject("ContextMenuStop.Image"), System.Drawing.Image)
        Me.ContextMenuStop.Name = "ContextMenuStop"
        Me.ContextMenuStop.Size = New System.Drawing.Size(193, 22)
        Me.ContextMenuStop.Text = "Stop Service"
        '
        'ContextMenuPause
        '
        Me.ContextMenuPause.Image = CType(resources.GetObject("ContextMenuPause.Image"), System.Drawing.Image)
        Me.ContextMenuPause.Name = "ContextMenuPause"
        Me.ContextMenuPause.Size = New System.Drawing.Size(193, 22)
        Me.ContextMenuPause.Text = "Pause Service"
        '
        'ContextMenuCancelAlarm
        '
        Me.ContextMenuCancelAlarm.Enabled = False
        Me.ContextMenuCancelAlarm.Image = CType(resources.GetObject("ContextMenuCancelAlarm.Image"), System.Drawing.Image)
        Me.ContextMenuCancelAlarm.Name = "ContextMenuCancelAlarm"
        Me.ContextMenuCancelAlarm.Size = New System.Drawing.Size(193, 22)
        Me.ContextMenuCancelAlarm.Text = "Cancel Notification"
        Me.ContextMenuCancelAlarm.Visible = False
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(190, 6)
        '
        'ContextMenuOpen
        '
        Me.ContextMenuOpen.Image = CType(resources.GetObject("ContextMenuOpen.Image"), System.Drawing.Image)
        Me.ContextMenuOpen.Name = "ContextMenuOpen"
        Me.ContextMenuOpen.Size = New System.Drawing.Size(193, 22)
        Me.ContextMenuOpen.Text = "Open Service Controller"
        '
        'ContextMenuExit
        '
        Me.ContextMenuExit.Image = CType(resources.GetObject("ContextMenuExit.Image"), System.Drawing.Image)
        Me.ContextMenuExit.Name = "ContextMenuExit"
        Me.ContextMenuExit.ShowShortcutKeys = False
        Me.ContextMenuExit.Size = New System.Drawing.Size(193, 22)
        Me.ContextMenuExit.Text = "Exit"
        '
        'ServiceController
        '
        Me.ServiceController.ServiceName = "Cloud Print Service"
        '
        'UpdateTimer
        '
        Me.UpdateTimer.Enabled = True
        Me.UpdateTimer.Interval = 3000
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox2.Controls.Add(Me.AuthenticationLabel)
        Me.GroupBox2.Controls.Add(Me.AuthenticateButton)
        Me.GroupBox2.Controls.Add(Me.PollNowButton)
        Me.GroupBox2.Controls.Add(Me.NetworkTimeoutBox)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.PollingIntervalBox)
        Me.GroupBox2.Controls.Add(Me.PollingLabel)
        Me.GroupBox2.Controls.Add(Me.PasswordBox)
        Me.GroupBox2.Controls.Add(Me.PasswordLabel)
        Me.GroupBox2.Controls.Add(Me.LoginBox)
        Me.GroupBox2.Controls.Add(Me.LoginLabel)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 99)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(397, 79)
        Me.GroupBox2.TabIndex = 7
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Service Configuration"
        '
        'AuthenticationLabel
        '
        Me.AuthenticationLabel.AutoSize = True
        Me.AuthenticationLabel.Enabled = False
        Me.AuthenticationLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AuthenticationLabel.Location = New System.Drawing.Point(360, 55)
        Me.AuthenticationLabel.Name = "AuthenticationLabel"
        Me.AuthenticationLabel.Size = New System.Drawing.Size(26, 13)
        Me.AuthenticationLabel.TabIndex = 14
        Me.AuthenticationLabel.Text = "--->"
        Me.AuthenticationLabel.Visible = False
        '
        'AuthenticateButton
        '
        Me.AuthenticateButton.Enabled = False
        Me.AuthenticateButton.Image = My.Resources.Resources.PrimaryKeyHS
        Me.AuthenticateButton.Location = New System.Drawing.Point(178, 48)
        Me.AuthenticateButton.Name = "AuthenticateButton"
        Me.AuthenticateButton.Size = New System.Drawing.Size(25, 20)
        Me.AuthenticateButton.TabIndex = 6
        Me.ToolTip.SetToolTip(Me.AuthenticateButton, "Get Authorization to access Google Cloud Print.")
        Me.AuthenticateButton.UseVisualStyleBackColor = True
        Me.AuthenticateButton.Visible = False
        '
        'PollNowButton
        '
        Me.PollNowButton.Enabled = False
        Me.PollNowButton.ImageKey = "refresh"
        Me.PollNowButton.ImageList = Me.SmallImageList
        Me.PollNowButton.Location = New System.Drawing.Point(138, 48)
        Me.PollNowButton.Name = "PollNowButton"
        Me.PollNowButton.Size = New System.Drawing.Size(25, 20)
        Me.PollNowButton.TabIndex = 9
        Me.PollNowButton.Text = vbCrLf
        Me.ToolTip.SetToolTip(Me.PollNowButton, "Poll Cloud Printers Now.")
        Me.PollNowButton.UseVisualStyleBackColor = True
        '
        'SmallImageList
        '
        Me.SmallImageList.ImageStream = CType(resources.GetObject("SmallImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallImageList.TransparentColor = System.Drawing.Color.Magenta
        Me.SmallImageList.Images.SetKeyName(0, "printer")
        Me.SmallImageList.Images.SetKeyName(1, "listformat")
        Me.SmallImageList.Images.SetKeyName(2, "warning1")
        Me.SmallImageList.Images.SetKeyName(3, "stop")
        Me.SmallImageList.Images.SetKeyName(4, "success")
        Me.SmallImageList.Images.SetKeyName(5, "alert")
        Me.SmallImageList.Images.SetKeyName(6, "serious")
        Me.SmallImageList.Images.SetKeyName(7, "critical")
        Me.SmallImageList.Images.SetKeyName(8, "gear1")
        Me.SmallImageList.Images.SetKeyName(9, "gear2")
        Me.SmallImageList.Images.SetKeyName(10, "gear3")
        Me.SmallImageList.Images.SetKeyName(11, "info1")
        Me.SmallImageList.Images.SetKeyName(12, "ok")
        Me.SmallImageList.Images.SetKeyName(13, "help")
        Me.SmallImageList.Images.SetKeyName(14, "warning")
        Me.SmallImageList.Images.SetKeyName(15, "info")
        Me.SmallImageList.Images.SetKeyName(16, "error1")
        Me.SmallImageList.Images.SetKeyName(17, "report")
        Me.SmallImageList.Images.SetKeyName(18, "refresh")
        Me.SmallImageList.Images.SetKeyName(19, "print")
        Me.SmallImageList.Images.SetKeyName(20, "error")
        '
        'NetworkTimeoutBox
        '
        Me.NetworkTimeoutBox.Location = New System.Drawing.Point(303, 48)
        Me.NetworkTimeoutBox.Name = "NetworkTimeoutBox"
        Me.NetworkTimeoutBox.Size = New System.Drawing.Size(39, 20)
        Me.NetworkTimeoutBox.TabIndex = 10
        Me.ToolTip.SetToolTip(Me.NetworkTimeoutBox, "Timeout in secods for network operations.")
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(209, 50)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Network Timeout"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PollingIntervalBox
        '
        Me.PollingIntervalBox.Location = New System.Drawing.Point(84, 48)
        Me.PollingIntervalBox.Name = "PollingIntervalBox"
        Me.PollingIntervalBox.Size = New System.Drawing.Size(39, 20)
        Me.PollingIntervalBox.TabIndex = 8
        Me.ToolTip.SetToolTip(Me.PollingIntervalBox, "Time in seconds between polls of Cloud Print for new jobs.")
        '
        'PollingLabel
        '
        Me.PollingLabel.AutoSize = True
        Me.PollingLabel.Location = New System.Drawing.Point(2, 50)
        Me.PollingLabel.Name = "PollingLabel"
        Me.PollingLabel.Size = New System.Drawing.Size(76, 13)
        Me.PollingLabel.TabIndex = 4
        Me.PollingLabel.Text = "Polling Interval"
        Me.PollingLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PasswordBox
        '
        Me.PasswordBox.Location = New System.Drawing.Point(303, 21)
        Me.PasswordBox.Name = "PasswordBox"
        Me.PasswordBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordBox.Size = New System.Drawing.Size(87, 20)
        Me.PasswordBox.TabIndex = 7
        Me.ToolTip.SetToolTip(Me.PasswordBox, "Password for Google accont.")
        '
        'PasswordLabel
        '
        Me.PasswordLabel.AutoSize = True
        Me.PasswordLabel.Location = New System.Drawing.Point(244, 24)
        Me.PasswordLabel.Name = "PasswordLabel"
        Me.PasswordLabel.Size = New System.Drawing.Size(53, 13)
        Me.PasswordLabel.TabIndex = 2
        Me.PasswordLabel.Text = "Password"
        Me.PasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LoginBox
        '
        Me.LoginBox.Location = New System.Drawing.Point(84, 22)
        Me.LoginBox.Name = "LoginBox"
        Me.LoginBox.Size = New System.Drawing.Size(147, 20)
        Me.LoginBox.TabIndex = 6
        Me.ToolTip.SetToolTip(Me.LoginBox, "Login for Google account.")
        '
        'LoginLabel
        '
        Me.LoginLabel.AutoSize = True
        Me.LoginLabel.Location = New System.Drawing.Point(8, 24)
        Me.LoginLabel.Name = "LoginLabel"
        Me.LoginLabel.Size = New System.Drawing.Size(70, 13)
        Me.LoginLabel.TabIndex = 0
        Me.LoginLabel.Text = "Google Login"
        Me.LoginLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox3.Controls.Add(Me.CreatePrinterButton)
        Me.GroupBox3.Controls.Add(Me.DisplayNameInputBox)
        Me.GroupBox3.Controls.Add(Me.PrinterList)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 184)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(397, 217)
        Me.GroupBox3.TabIndex = 8
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Local Printers (Checked are registered with Google Cloud Print)"
        '
        'CreatePrinterButton
        '
        Me.CreatePrinterButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CreatePrinterButton.BackColor = System.Drawing.SystemColors.Control
        Me.CreatePrinterButton.ContextMenuStrip = Me.CreatePrinterContextMenu
        Me.CreatePrinterButton.FlatAppearance.BorderSize = 0
        Me.CreatePrinterButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CreatePrinterButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CreatePrinterButton.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CreatePrinterButton.Location = New System.Drawing.Point(380, 9)
        Me.CreatePrinterButton.Name = "CreatePrinterButton"
        Me.CreatePrinterButton.Size = New System.Drawing.Size(10, 8)
        Me.CreatePrinterButton.TabIndex = 11
        Me.ToolTip.SetToolTip(Me.CreatePrinterButton, "Create Special Printer.")
        Me.CreatePrinterButton.UseVisualStyleBackColor = False
        '
        'CreatePrinterContextMenu
        '
        Me.CreatePrinterContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.CreatePrinterContextMenuEmailPrinter, Me.CreatePrinterContextMenuDiskPrinter})
        Me.CreatePrinterContextMenu.Name = "CreatePrinterContextMenu"
        Me.CreatePrinterContextMenu.Size = New System.Drawing.Size(234, 48)
        '
        'CreatePrinterContextMenuEmailPrinter
        '
        Me.CreatePrinterContextMenuEmailPrinter.Image = CType(resources.GetObject("CreatePrinterContextMenuEmailPrinter.Image"), System.Drawing.Image)
        Me.CreatePrinterContextMenuEmailPrinter.Name = "CreatePrinterContextMenuEmailPrinter"
        Me.CreatePrinterContextMenuEmailPrinter.Size = New System.Drawing.Size(233, 22)
        Me.CreatePrinterContextMenuEmailPrinter.Text = "Create New Print-to-Email Printer"
        '
        'CreatePrinterContextMenuDiskPrinter
        '
        Me.CreatePrinterContextMenuDiskPrinter.Image = CType(resources.GetObject("CreatePrinterContextMenuDiskPrinter.Image"), System.Drawing.Image)
        Me.CreatePrinterContextMenuDiskPrinter.Name = "CreatePrinterContextMenuDiskPrinter"
        Me.CreatePrinterContextMenuDiskPrinter.Size = New System.Drawing.Size(233, 22)
        Me.CreatePrinterContextMenuDiskPrinter.Text = "Create New Print-to-Disk Printer"
        '
        'DisplayNameInputBox
        '
        Me.DisplayNameInputBox.Enabled = False
        Me.DisplayNameInputBox.Location = New System.Drawing.Point(287, 0)
        Me.DisplayNameInputBox.Name = "DisplayNameInputBox"
        Me.DisplayNameInputBox.Size = New System.Drawing.Size(10, 20)
        Me.DisplayNameInputBox.TabIndex = 13
        Me.DisplayNameInputBox.TabStop = False
        Me.DisplayNameInputBox.Visible = False
        '
        'PrinterList
        '
        Me.PrinterList.AllowColumnReorder = True
        Me.PrinterList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrinterList.CheckBoxes = True
        Me.PrinterList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.PrinterName, Me.Status, Me.Jobs, Me.Pages, Me.Errors, Me.DisplayName, Me.Type, Me.GoogleId})
        Me.PrinterList.ContextMenuStrip = Me.PrinterContextMenu
        Me.PrinterList.FullRowSelect = True
        Me.PrinterList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.PrinterList.LabelWrap = False
        Me.PrinterList.Location = New System.Drawing.Point(6, 19)
        Me.PrinterList.MultiSelect = False
        Me.PrinterList.Name = "PrinterList"
        Me.PrinterList.ShowGroups = False
        Me.PrinterList.Size = New System.Drawing.Size(385, 192)
        Me.PrinterList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.PrinterList.TabIndex = 12
        Me.PrinterList.UseCompatibleStateImageBehavior = False
        Me.PrinterList.View = System.Windows.Forms.View.Details
        '
        'PrinterName
        '
        Me.PrinterName.Tag = "name"
        Me.PrinterName.Text = "Printer Name"
        Me.PrinterName.Width = 186
        '
        'Status
        '
        Me.Status.Tag = "status"
        Me.Status.Text = "Status"
        Me.Status.Width = 116
        '
        'Jobs
        '
        Me.Jobs.Tag = "jobs"
        Me.Jobs.Text = "Total Jobs"
        Me.Jobs.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.Jobs.Width = 64
        '
        'Pages
        '
        Me.Pages.Tag = "pages"
        Me.Pages.Text = "Total Pages"
        Me.Pages.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.Pages.Width = 72
        '
        'Errors
        '
        Me.Errors.Tag = "errors"
        Me.Errors.Text = "Total Errors"
        Me.Errors.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.Errors.Width = 70
        '
        'DisplayName
        '
        Me.DisplayName.Tag = "displayname"
        Me.DisplayName.Text = "Display Name"
        Me.DisplayName.Width = 180
        '
        'Type
        '
        Me.Type.Text = "Type"
        '
        'GoogleId
        '
        Me.GoogleId.Text = "Google Id"
        Me.GoogleId.Width = 220
        '
        'PrinterContextMenu
        '
        Me.PrinterContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PrinterContextMenuSavedJobs, Me.PrinterContextMenuJobs, Me.PrinterContextMenuHeldJobs, Me.PrinterContextMenuArchivedJobs, Me.PrinterContextMenuSharing, Me.ToolStripSeparator4, Me.PrinterContextMenuSuspend, Me.PrinterContextMenuHold, Me.PrinterContextMenuResume, Me.PrinterContextMenuCancelJob, Me.ToolStripSeparator6, Me.PrinterContextMenuDelete, Me.PrinterContextMenuProperties})
        Me.PrinterContextMenu.Name = "PrinterContextMenu"
        Me.PrinterContextMenu.Size = New System.Drawing.Size(185, 258)
        '
        'PrinterContextMenuSavedJobs
        '
        Me.PrinterContextMenuSavedJobs.Enabled = False
        Me.PrinterContextMenuSavedJobs.Image = CType(resources.GetObject("PrinterContextMenuSavedJobs.Image"), System.Drawing.Image)
        Me.PrinterContextMenuSavedJobs.Name = "PrinterContextMenuSavedJobs"
        Me.PrinterContextMenuSavedJobs.Size = New System.Drawing.Size(184, 22)
        Me.PrinterContextMenuSavedJobs.Text = "View Saved Jobs"
        Me.PrinterContextMenuSavedJobs.Visible = False
        '
        'PrinterContextMenuJobs
        '
        Me.PrinterContextMenuJobs.Image = CType(resources.GetObject("PrinterContextMenuJobs.Image"), System.Drawing.Image)
        Me.PrinterContextMenuJobs.Name = "PrinterContextMenuJobs"
        Me.PrinterContextMenuJobs.Size = New System.Drawing.Size(184, 22)
        Me.PrinterContextMenuJobs.Text = "View Google Job List"
        '
        'PrinterContextMenuHeldJobs
        '
        Me.PrinterContextMenuHeldJobs.Enabled = False
        Me.PrinterContextMenuHeldJobs.Image = CType(resources.GetObject("PrinterContextMenuHeldJobs.Image"), System.Drawing.Image)
        Me.PrinterContextMenuHeldJobs.Name = "PrinterContextMenuHeldJobs"
        Me.PrinterContextMenuHeldJobs.Size = New System.Drawing.Size(184, 22)
        Me.PrinterContextMenuHeldJobs.Text = "View Held Jobs"
        Me.PrinterContextMenuHeldJobs.Visible = False
        '
        'PrinterContextMenuArchivedJobs
        '
        Me.PrinterContextMenuArchivedJobs.Enabled = False
        Me.PrinterContextMenuArchivedJobs.Image = CType(resources.GetObject("PrinterContextMenuArchivedJobs.Image"), System.Drawing.Image)
        Me.PrinterContextMenuArchivedJobs.Name = "PrinterContextMenuArchivedJobs"
        Me.PrinterContextMenuArchivedJobs.Size = New System.Drawing.Size(184, 22)
        Me.PrinterContextMenuArchivedJobs.Text = "View Archived Jobs"
        Me.PrinterContextMenuArchivedJobs.Visible = False
        '
        'PrinterContextMenuSharing
        '
        Me.PrinterContextMenuSharing.Image = My.Resources.Resources.users_1_
        Me.PrinterContextMenuSharing.Name = "PrinterContextMenuSharing"
        Me.PrinterContextMenuSharing.Size = New System.Drawing.Size(184, 22)
        Me.PrinterContextMenuSharing.Text = "Sharing"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(181, 6)
        '
        'PrinterContextMenuSuspend
        '
        Me.PrinterContextMenuSuspend.CheckOnClick = True
        Me.PrinterContextMenuSuspend.Image = CType(resources.GetObject("PrinterContextMenuSuspend.Image"), System.Drawing.Image)
        Me.PrinterContextMenuSuspend.Name = "PrinterContextMenuSuspend"
        Me.PrinterContextMenuSuspend.Size = New System.Drawing.Size(184, 22)
        Me.PrinterContextMenuSuspend.Text = "Suspend Printing"
        '
        'PrinterContextMenuHold
        '
        Me.PrinterContextMenuHold.CheckOnClick = True
        Me.PrinterContextMenuHold.Image = CType(resources.GetObject("PrinterContextMenuHold.Image"), System.Drawing.Image)
        Me.PrinterContextMenuHold.Name = "PrinterContextMenuHold"
        Me.PrinterContextMenuHold.Size = New System.Drawing.Size(184, 22)
        Me.PrinterContextMenuHold.Text = "Hold Print Jobs"
        '
        'PrinterContextMenuResume
        '
        Me.PrinterContextMenuResume.Enabled = False
        Me.PrinterContextMenuResume.Image = CType(resources.GetObject("PrinterContextMenuResume.Image"), System.Drawing.Image)
        Me.PrinterContextMenuResume.Name = "PrinterContextMenuResume"
        Me.PrinterContextMenuResume.Size = New System.Drawing.Size(184, 22)
        Me.PrinterContextMenuResume.Text = "Resume Printing"
        Me.PrinterContextMenuResume.Visible = False
        '
        'PrinterContextMenuCancelJob
        '
        Me.PrinterContextMenuCancelJob.Enabled = False
        Me.PrinterContextMenuCancelJob.Image = CType(resources.GetObject("PrinterContextMenuCancelJob.Image"), System.Drawing.Image)
        Me.PrinterContextMenuCancelJob.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.PrinterContextMenuCancelJob.Name = "PrinterContextMenuCancelJob"
        Me.PrinterContextMenuCancelJob.Size = New System.Drawing.Size(184, 22)
        Me.PrinterContextMenuCancelJob.Text = "Cancel Active Print Job"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        Me.ToolStripSeparator6.Size = New System.Drawing.Size(181, 6)
        '
        'PrinterContextMenuDelete
        '
        Me.PrinterContextMenuDelete.Image = CType(resources.GetObject("PrinterContextMenuDelete.Image"), System.Drawing.Image)
        Me.PrinterContextMenuDelete.Name = "PrinterContextMenuDelete"
        Me.PrinterContextMenuDelete.Size = New System.Drawing.Size(184, 22)
        Me.PrinterContextMenuDelete.Text = "Delete Special Printer"
        '
        'PrinterContextMenuProperties
        '
        Me.PrinterContextMenuProperties.Image = CType(resources.GetObject("PrinterContextMenuProperties.Image"), System.Drawing.Image)
        Me.PrinterContextMenuProperties.Name = "PrinterContextMenuProperties"
        Me.PrinterContextMenuProperties.Size = New System.Drawing.Size(184, 22)
        Me.PrinterContextMenuProperties.Text = "Properties"
        '
        'AcceptConfigButton
        '
        Me.AcceptConfigButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AcceptConfigButton.Location = New System.Drawing.Point(84, 406)
        Me.AcceptConfigButton.Name = "AcceptConfigButton"
        Me.AcceptConfigButton.Size = New System.Drawing.Size(75, 23)
        Me.AcceptConfigButton.TabIndex = 13
        Me.AcceptConfigButton.Text = "Accept"
        Me.ToolTip.SetToolTip(Me.AcceptConfigButton, "Accept configuration changes and restart service.")
        Me.AcceptConfigButton.UseVisualStyleBackColor = True
        '
        'HideButton
        '
        Me.HideButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HideButton.Location = New System.Drawing.Point(252, 406)
        Me.HideButton.Name = "HideButton"
        Me.HideButton.Size = New System.Drawing.Size(75, 23)
        Me.HideButton.TabIndex = 14
        Me.HideButton.Text = "Hide"
        Me.ToolTip.SetToolTip(Me.HideButton, "Send screen to Task Tray.")
        Me.HideButton.UseVisualStyleBackColor = True
        '
        'RestartButton
        '
        Me.RestartButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RestartButton.Image = CType(resources.GetObject("RestartButton.Image"), System.Drawing.Image)
        Me.RestartButton.Location = New System.Drawing.Point(341, 19)
        Me.RestartButton.Name = "RestartButton"
        Me.RestartButton.Size = New System.Drawing.Size(32, 23)
        Me.RestartButton.TabIndex = 5
        Me.ToolTip.SetToolTip(Me.RestartButton, "Restart Service.")
        Me.RestartButton.UseVisualStyleBackColor = True
        '
        'StopButton
        '
        Me.StopButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StopButton.Image = CType(resources.GetObject("StopButton.Image"), System.Drawing.Image)
        Me.StopButton.Location = New System.Drawing.Point(265, 19)
        Me.StopButton.Name = "StopButton"
        Me.StopButton.Size = New System.Drawing.Size(32, 23)
        Me.StopButton.TabIndex = 3
        Me.ToolTip.SetToolTip(Me.StopButton, "Stop Service.")
        Me.StopButton.UseVisualStyleBackColor = True
        '
        'StartButton
        '
        Me.StartButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StartButton.Image = CType(resources.GetObject("StartButton.Image"), System.Drawing.Image)
        Me.StartButton.Location = New System.Drawing.Point(227, 19)
        Me.StartButton.Name = "StartButton"
        Me.StartButton.Size = New System.Drawing.Size(32, 23)
        Me.StartButton.TabIndex = 2
        Me.ToolTip.SetToolTip(Me.StartButton, "Start/Resume Service.")
        Me.StartButton.UseVisualStyleBackColor = True
        '
        'PauseButton
        '
        Me.PauseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PauseButton.Image = CType(resources.GetObject("PauseButton.Image"), System.Drawing.Image)
        Me.PauseButton.Location = New System.Drawing.Point(303, 19)
        Me.PauseButton.Name = "PauseButton"
        Me.PauseButton.Size = New System.Drawing.Size(32, 23)
        Me.PauseButton.TabIndex = 4
        Me.ToolTip.SetToolTip(Me.PauseButton, "Pause Service.")
        Me.PauseButton.UseVisualStyleBackColor = True
        '
        'PrintButton
        '
        Me.PrintButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrintButton.Enabled = False
        Me.PrintButton.ImageKey = "print"
        Me.PrintButton.ImageList = Me.SmallImageList
        Me.PrintButton.Location = New System.Drawing.Point(375, 406)
        Me.PrintButton.Name = "PrintButton"
        Me.PrintButton.Size = New System.Drawing.Size(34, 23)
        Me.PrintButton.TabIndex = 15
        Me.PrintButton.Text = vbCrLf
        Me.ToolTip.SetToolTip(Me.PrintButton, "Submit File to Google Cloud Print.")
        Me.PrintButton.UseVisualStyleBackColor = True
        '
        'ErrorProvider
        '
        Me.ErrorProvider.ContainerControl = Me
        '
        'ServiceStatusLabel
        '
        Me.ServiceStatusLabel.AutoSize = True
        Me.ServiceStatusLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ServiceStatusLabel.Location = New System.Drawing.Point(52, 26)
        Me.ServiceStatusLabel.Name = "ServiceStatusLabel"
        Me.ServiceStatusLabel.Size = New System.Drawing.Size(0, 13)
        Me.ServiceStatusLabel.TabIndex = 1
        Me.ServiceStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.BackColor = System.Drawing.SystemColors.Control
        Me.GroupBox1.Controls.Add(Me.RestartButton)
        Me.GroupBox1.Controls.Add(Me.StopButton)
        Me.GroupBox1.Controls.Add(Me.StatusPicture)
        Me.GroupBox1.Controls.Add(Me.StartButton)
        Me.GroupBox1.Controls.Add(Me.PauseButton)
        Me.GroupBox1.Controls.Add(Me.ServiceStatusLabel)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 32)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(397, 61)
        Me.GroupBox1.TabIndex = 6
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Service Status"
        '
        'StatusPicture
        '
        Me.StatusPicture.Location = New System.Drawing.Point(15, 19)
        Me.StatusPicture.Name = "StatusPicture"
        Me.StatusPicture.Size = New System.Drawing.Size(31, 31)
        Me.StatusPicture.TabIndex = 5
        Me.StatusPicture.TabStop = False
        '
        'FastTimer
        '
        Me.FastTimer.Interval = 1000
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenu, Me.SettingsMenu, Me.HelpMenu, Me.NewVersionMenu})
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(424, 24)
        Me.MenuStrip.TabIndex = 11
        Me.MenuStrip.Text = "MenuStrip1"
        '
        'FileMenu
        '
        Me.FileMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileMenuPrint, Me.FileMenuMinimize, Me.FileMenuAutoStart, Me.FileMenuOAuth2, Me.FileMenuTrace, Me.FileMenuRawPrint, Me.FileMenuTestPrint, Me.FileMenuProxy, Me.ToolStripSeparator3, Me.FileMenuShutdown})
        Me.FileMenu.Name = "FileMenu"
        Me.FileMenu.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.F), System.Windows.Forms.Keys)
        Me.FileMenu.Size = New System.Drawing.Size(35, 20)
        Me.FileMenu.Text = "File"
        '
        'FileMenuPrint
        '
        Me.FileMenuPrint.Enabled = False
        Me.FileMenuPrint.Image = CType(resources.GetObject("FileMenuPrint.Image"), System.Drawing.Image)
        Me.FileMenuPrint.Name = "FileMenuPrint"
        Me.FileMenuPrint.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.FileMenuPrint.Size = New System.Drawing.Size(303, 22)
        Me.FileMenuPrint.Text = "Submit File to Cloud Print"
        '
        'FileMenuMinimize
        '
        Me.FileMenuMinimize.CheckOnClick = True
        Me.FileMenuMinimize.Enabled = False
        Me.FileMenuMinimize.Name = "FileMenuMinimize"
        Me.FileMenuMinimize.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.M), System.Windows.Forms.Keys)
        Me.FileMenuMinimize.Size = New System.Drawing.Size(303, 22)
        Me.FileMenuMinimize.Text = "Minimize to Task Tray"
        Me.FileMenuMinimize.Visible = False
        '
        'FileMenuAutoStart
        '
        Me.FileMenuAutoStart.CheckOnClick = True
        Me.FileMenuAutoStart.Enabled = False
        Me.FileMenuAutoStart.Name = "FileMenuAutoStart"
        Me.FileMenuAutoStart.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.FileMenuAutoStart.Size = New System.Drawing.Size(303, 22)
        Me.FileMenuAutoStart.Text = "Start Controller on Windows Login"
        Me.FileMenuAutoStart.Visible = False
        '
        'FileMenuOAuth2
        '
        Me.FileMenuOAuth2.CheckOnClick = True
        Me.FileMenuOAuth2.Enabled = False
        Me.FileMenuOAuth2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.FileMenuOAuth2.Name = "FileMenuOAuth2"
        Me.FileMenuOAuth2.Size = New System.Drawing.Size(303, 22)
        Me.FileMenuOAuth2.Text = "Enable OAuth2 Authentication"
        Me.FileMenuOAuth2.ToolTipText = "Enable OAuth2 Authentication Mode."
        Me.FileMenuOAuth2.Visible = False
        '
        'FileMenuTrace
        '
        Me.FileMenuTrace.CheckOnClick = True
        Me.FileMenuTrace.Enabled = False
        Me.FileMenuTrace.Name = "FileMenuTrace"
        Me.FileMenuTrace.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        Me.FileMenuTrace.Size = New System.Drawing.Size(303, 22)
        Me.FileMenuTrace.Text = "Enable Trace"
        Me.FileMenuTrace.Visible = False
        '
        'FileMenuRawPrint
        '
        Me.FileMenuRawPrint.Enabled = False
        Me.FileMenuRawPrint.Name = "FileMenuRawPrint"
        Me.FileMenuRawPrint.Size = New System.Drawing.Size(303, 22)
        Me.FileMenuRawPrint.Text = "Test print RAW file"
        Me.FileMenuRawPrint.Visible = False
        '
        'FileMenuTestPrint
        '
        Me.FileMenuTestPrint.Image = CType(resources.GetObject("FileMenuTestPrint.Image"), System.Drawing.Image)
        Me.FileMenuTestPrint.Name = "FileMenuTestPrint"
        Me.FileMenuTestPrint.Size = New System.Drawing.Size(303, 22)
        Me.FileMenuTestPrint.Text = "Test Printer Settings"
        '
        'FileMenuProxy
        '
        Me.FileMenuProxy.Enabled = False
        Me.FileMenuProxy.Image = My.Resources.Resources.Web_1_
        Me.FileMenuProxy.Name = "FileMenuProxy"
        Me.FileMenuProxy.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.FileMenuProxy.Size = New System.Drawing.Size(303, 22)
        Me.FileMenuProxy.Text = "Set Proxy Authentication"
        Me.FileMenuProxy.Visible = False
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(300, 6)
        '
        'FileMenuShutdown
        '
        Me.FileMenuShutdown.Image = CType(resources.GetObject("FileMenuShutdown.Image"), System.Drawing.Image)
        Me.FileMenuShutdown.Name = "FileMenuShutdown"
        Me.FileMenuShutdown.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.FileMenuShutdown.Size = New System.Drawing.Size(303, 22)
        Me.FileMenuShutdown.Text = "Shutdown Cloud Print Service Controller"
        '
        'SettingsMenu
        '
        Me.SettingsMenu.Name = "SettingsMenu"
        Me.SettingsMenu.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.S), System.Windows.Forms.Keys)
        Me.SettingsMenu.Size = New System.Drawing.Size(58, 20)
        Me.SettingsMenu.Text = "Settings"
        '
        'HelpMenu
        '
        Me.HelpMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.HelpMenuHelp, Me.HelpMenuVideo, Me.HelpMenuPurchase, Me.HelpMenuTransferLicense, Me.HelpMenuEmailTrace, Me.HelpMenuAdminEmail, Me.ToolStripSeparator5, Me.HelpMenuAbout})
        Me.HelpMenu.Name = "HelpMenu"
        Me.HelpMenu.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.HelpMenu.Size = New System.Drawing.Size(40, 20)
        Me.HelpMenu.Text = "Help"
        '
        'HelpMenuHelp
        '
        Me.HelpMenuHelp.Image = CType(resources.GetObject("HelpMenuHelp.Image"), System.Drawing.Image)
        Me.HelpMenuHelp.Name = "HelpMenuHelp"
        Me.HelpMenuHelp.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.H), System.Windows.Forms.Keys)
        Me.HelpMenuHelp.Size = New System.Drawing.Size(249, 22)
        Me.HelpMenuHelp.Text = "Help"
        '
        'HelpMenuVideo
        '
        Me.HelpMenuVideo.Image = CType(resources.GetObject("HelpMenuVideo.Image"), System.Drawing.Image)
        Me.HelpMenuVideo.Name = "HelpMenuVideo"
        Me.HelpMenuVideo.Size = New System.Drawing.Size(249, 22)
        Me.HelpMenuVideo.Text = "Videos"
        '
        'HelpMenuPurchase
        '
        Me.HelpMenuPurchase.Enabled = False
        Me.HelpMenuPurchase.Image = CType(resources.GetObject("HelpMenuPurchase.Image"), System.Drawing.Image)
        Me.HelpMenuPurchase.Name = "HelpMenuPurchase"
        Me.HelpMenuPurchase.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.P), System.Windows.Forms.Keys)
        Me.HelpMenuPurchase.Size = New System.Drawing.Size(249, 22)
        Me.HelpMenuPurchase.Text = "Purchase Cloud Print Service"
        Me.HelpMenuPurchase.Visible = False
        '
        'HelpMenuTransferLicense
        '
        Me.HelpMenuTransferLicense.Enabled = False
        Me.HelpMenuTransferLicense.Image = CType(resources.GetObject("HelpMenuTransferLicense.Image"), System.Drawing.Image)
        Me.HelpMenuTransferLicense.Name = "HelpMenuTransferLicense"
        Me.HelpMenuTransferLicense.Size = New System.Drawing.Size(249, 22)
        Me.HelpMenuTransferLicense.Text = "Transfer License"
        Me.HelpMenuTransferLicense.Visible = False
        '
        'HelpMenuEmailTrace
        '
        Me.HelpMenuEmailTrace.Enabled = False
        Me.HelpMenuEmailTrace.Image = CType(resources.GetObject("HelpMenuEmailTrace.Image"), System.Drawing.Image)
        Me.HelpMenuEmailTrace.Name = "HelpMenuEmailTrace"
        Me.HelpMenuEmailTrace.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.T), System.Windows.Forms.Keys)
        Me.HelpMenuEmailTrace.Size = New System.Drawing.Size(249, 22)
        Me.HelpMenuEmailTrace.Text = "Upload Trace Files"
        Me.HelpMenuEmailTrace.ToolTipText = "Upload Trace files to our server."
        Me.HelpMenuEmailTrace.Visible = False
        '
        'HelpMenuAdminEmail
        '
        Me.HelpMenuAdminEmail.Enabled = False
        Me.HelpMenuAdminEmail.Image = My.Resources.Resources.NewMessageHS_1_
        Me.HelpMenuAdminEmail.Name = "HelpMenuAdminEmail"
        Me.HelpMenuAdminEmail.Size = New System.Drawing.Size(249, 22)
        Me.HelpMenuAdminEmail.Text = "Set Administrative Email Address"
        Me.HelpMenuAdminEmail.Visible = False
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        Me.ToolStripSeparator5.Size = New System.Drawing.Size(246, 6)
        '
        'HelpMenuAbout
        '
        Me.HelpMenuAbout.Image = CType(resources.GetObject("HelpMenuAbout.Image"), System.Drawing.Image)
        Me.HelpMenuAbout.Name = "HelpMenuAbout"
        Me.HelpMenuAbout.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.A), System.Windows.Forms.Keys)
        Me.HelpMenuAbout.Size = New System.Drawing.Size(249, 22)
        Me.HelpMenuAbout.Text = "About"
        '
        'NewVersionMenu
        '
        Me.NewVersionMenu.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NewVersionMenuDownload})
        Me.NewVersionMenu.Enabled = False
        Me.NewVersionMenu.Name = "NewVersionMenu"
        Me.NewVersionMenu.ShortcutKeys = CType((System.Windows.Forms.Keys.Alt Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.NewVersionMenu.Size = New System.Drawing.Size(134, 20)
        Me.NewVersionMenu.Text = "New Version is Available"
        Me.NewVersionMenu.Visible = False
        '
        'NewVersionMenuDownload
        '
        Me.NewVersionMenuDownload.Enabled = False
        Me.NewVersionMenuDownload.Image = CType(resources.GetObject("NewVersionMenuDownload.Image"), System.Drawing.Image)
        Me.NewVersionMenuDownload.Name = "NewVersionMenuDownload"
        Me.NewVersionMenuDownload.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.D), System.Windows.Forms.Keys)
        Me.NewVersionMenuDownload.Size = New System.Drawing.Size(222, 22)
        Me.NewVersionMenuDownload.Text = "Download New Version"
        Me.NewVersionMenuDownload.Visible = False
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusMessage})
        Me.StatusStrip.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.StatusStrip.Location = New System.Drawing.Point(0, 452)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.ShowItemToolTips = True
        Me.StatusStrip.Size = New System.Drawing.Size(424, 5)
        Me.StatusStrip.TabIndex = 21
        Me.StatusStrip.Text = "StatusStrip"
        '
        'StatusMessage
        '
        Me.StatusMessage.AutoToolTip = True
        Me.StatusMessage.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.StatusMessage.Name = "StatusMessage"
        Me.StatusMessage.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.StatusMessage.Size = New System.Drawing.Size(0, 0)
        Me.StatusMessage.Spring = True
        Me.StatusMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'AuthFormTimer
        '
        Me.AuthFormTimer.Interval = 1000
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(424, 457)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.MenuStrip)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.AcceptConfigButton)
        Me.Controls.Add(Me.HideButton)
        Me.Controls.Add(Me.PrintButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.MenuStrip
        Me.MinimumSize = New System.Drawing.Size(432, 466)
        Me.Name = "MainForm"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Cloud Print for Windows"
        Me.TrayContextMenu.ResumeLayout(False)
        Me.TrayContextMenu.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.CreatePrinterContextMenu.ResumeLayout(False)
        Me.PrinterContextMenu.ResumeLayout(False)
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.StatusPicture, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
