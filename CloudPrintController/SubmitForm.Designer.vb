<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SubmitForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SubmitForm))
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.BrowseButton = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SubmitButton = New System.Windows.Forms.Button()
        Me.CancelSubmitButton = New System.Windows.Forms.Button()
        Me.TitleBox = New System.Windows.Forms.TextBox()
        Me.CopiesBox = New System.Windows.Forms.NumericUpDown()
        Me.LandscapeBox = New System.Windows.Forms.CheckBox()
        Me.ZoomBox = New System.Windows.Forms.NumericUpDown()
        Me.IncludeLocalBox = New System.Windows.Forms.CheckBox()
        Me.ListFormatButton = New System.Windows.Forms.Button()
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.PrinterList = New System.Windows.Forms.ListView()
        Me.DisplayName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.PrinterLocation = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Description = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Type = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Status = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.PrinterName = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Driver = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.PrinterOwner = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.GoogleId = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.PrinterContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PrinterContextMenuViewJobs = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrinterContextMenuViewSubmitted = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrinterContextMenuCreatePrinter = New System.Windows.Forms.ToolStripMenuItem()
        Me.PrinterContextMenuCreateGooglePrinter = New System.Windows.Forms.ToolStripMenuItem()
        Me.LargeImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PaperBox = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusMessage = New System.Windows.Forms.ToolStripStatusLabel()
        Me.FileListBox = New System.Windows.Forms.ComboBox()
        CType(Me.CopiesBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ZoomBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PrinterContextMenu.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.Title = "Select File to be Printed"
        '
        'BrowseButton
        '
        Me.BrowseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BrowseButton.Location = New System.Drawing.Point(408, 18)
        Me.BrowseButton.Name = "BrowseButton"
        Me.BrowseButton.Size = New System.Drawing.Size(50, 20)
        Me.BrowseButton.TabIndex = 1
        Me.BrowseButton.Text = "Browse"
        Me.ToolTip.SetToolTip(Me.BrowseButton, "Browse for File to Print.")
        Me.BrowseButton.UseVisualStyleBackColor = True
        '
        'SubmitButton
        '
        Me.SubmitButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.SubmitButton.Location = New System.Drawing.Point(120, 318)
        Me.SubmitButton.Name = "SubmitButton"
        Me.SubmitButton.Size = New System.Drawing.Size(75, 23)
        Me.SubmitButton.TabIndex = 14
        Me.SubmitButton.Text = "Submit"
        Me.ToolTip.SetToolTip(Me.SubmitButton, "Submit File to Cloud Print.")
        Me.SubmitButton.UseVisualStyleBackColor = True
        '
        'CancelSubmitButton
        '
        Me.CancelSubmitButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelSubmitButton.Location = New System.Drawing.Point(287, 318)
        Me.CancelSubmitButton.Name = "CancelSubmitButton"
        Me.CancelSubmitButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelSubmitButton.TabIndex = 15
        Me.CancelSubmitButton.Text = "Cancel"
        Me.ToolTip.SetToolTip(Me.CancelSubmitButton, "Cancel.")
        Me.CancelSubmitButton.UseVisualStyleBackColor = True
        '
        'TitleBox
        '
        Me.TitleBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TitleBox.Location = New System.Drawing.Point(37, 43)
        Me.TitleBox.Name = "TitleBox"
        Me.TitleBox.Size = New System.Drawing.Size(358, 20)
        Me.TitleBox.TabIndex = 2
        Me.ToolTip.SetToolTip(Me.TitleBox, "Optional Title for Print job.")
        '
        'CopiesBox
        '
        Me.CopiesBox.Location = New System.Drawing.Point(48, 68)
        Me.CopiesBox.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.CopiesBox.Name = "CopiesBox"
        Me.CopiesBox.Size = New System.Drawing.Size(40, 20)
        Me.CopiesBox.TabIndex = 3
        Me.ToolTip.SetToolTip(Me.CopiesBox, "Number of copies to print.")
        Me.CopiesBox.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'LandscapeBox
        '
        Me.LandscapeBox.Location = New System.Drawing.Point(98, 69)
        Me.LandscapeBox.Name = "LandscapeBox"
        Me.LandscapeBox.Size = New System.Drawing.Size(83, 20)
        Me.LandscapeBox.TabIndex = 4
        Me.LandscapeBox.Text = "Landscape"
        Me.LandscapeBox.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ToolTip.SetToolTip(Me.LandscapeBox, "Select for Landscape orientation.")
        Me.LandscapeBox.UseVisualStyleBackColor = True
        '
        'ZoomBox
        '
        Me.ZoomBox.Enabled = False
        Me.ZoomBox.Increment = New Decimal(New Integer() {10, 0, 0, 0})
        Me.ZoomBox.Location = New System.Drawing.Point(408, 68)
        Me.ZoomBox.Maximum = New Decimal(New Integer() {200, 0, 0, 0})
        Me.ZoomBox.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.ZoomBox.Name = "ZoomBox"
        Me.ZoomBox.Size = New System.Drawing.Size(44, 20)
        Me.ZoomBox.TabIndex = 6
        Me.ToolTip.SetToolTip(Me.ZoomBox, "Print Pages at this percentage of normal size.")
        Me.ZoomBox.Value = New Decimal(New Integer() {100, 0, 0, 0})
        Me.ZoomBox.Visible = False
        '
        'IncludeLocalBox
        '
        Me.IncludeLocalBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.IncludeLocalBox.Location = New System.Drawing.Point(291, 12)
        Me.IncludeLocalBox.Name = "IncludeLocalBox"
        Me.IncludeLocalBox.Size = New System.Drawing.Size(140, 20)
        Me.IncludeLocalBox.TabIndex = 9
        Me.IncludeLocalBox.Text = "Include Local Printers"
        Me.IncludeLocalBox.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.ToolTip.SetToolTip(Me.IncludeLocalBox, "Include printers on this PC in list.")
        Me.IncludeLocalBox.UseVisualStyleBackColor = True
        '
        'ListFormatButton
        '
        Me.ListFormatButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListFormatButton.ImageKey = "listformat"
        Me.ListFormatButton.ImageList = Me.SmallImageList
        Me.ListFormatButton.Location = New System.Drawing.Point(434, 10)
        Me.ListFormatButton.Margin = New System.Windows.Forms.Padding(0)
        Me.ListFormatButton.Name = "ListFormatButton"
        Me.ListFormatButton.Size = New System.Drawing.Size(24, 22)
        Me.ListFormatButton.TabIndex = 7
        Me.ToolTip.SetToolTip(Me.ListFormatButton, "Change List Format.")
        Me.ListFormatButton.UseVisualStyleBackColor = False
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
        Me.SmallImageList.Images.SetKeyName(17, "fedex")
        Me.SmallImageList.Images.SetKeyName(18, "drive")
        Me.SmallImageList.Images.SetKeyName(19, "android")
        Me.SmallImageList.Images.SetKeyName(20, "error")
        '
        'PrinterList
        '
        Me.PrinterList.AllowColumnReorder = True
        Me.PrinterList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PrinterList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.DisplayName, Me.PrinterLocation, Me.Description, Me.Type, Me.Status, Me.PrinterName, Me.Driver, Me.PrinterOwner, Me.GoogleId})
        Me.PrinterList.ContextMenuStrip = Me.PrinterContextMenu
        Me.PrinterList.FullRowSelect = True
        Me.PrinterList.HideSelection = False
        Me.PrinterList.LargeImageList = Me.LargeImageList
        Me.PrinterList.Location = New System.Drawing.Point(4, 35)
        Me.PrinterList.Name = "PrinterList"
        Me.PrinterList.Size = New System.Drawing.Size(454, 157)
        Me.PrinterList.SmallImageList = Me.SmallImageList
        Me.PrinterList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.PrinterList.TabIndex = 8
        Me.PrinterList.UseCompatibleStateImageBehavior = False
        Me.PrinterList.View = System.Windows.Forms.View.Details
        '
        'DisplayName
        '
        Me.DisplayName.Tag = "displayname"
        Me.DisplayName.Text = "Display Name"
        Me.DisplayName.Width = 180
        '
        'PrinterLocation
        '
        Me.PrinterLocation.Tag = "location"
        Me.PrinterLocation.Text = "Location"
        Me.PrinterLocation.Width = 126
        '
        'Description
        '
        Me.Description.Tag = "description"
        Me.Description.Text = "Description"
        Me.Description.Width = 148
        '
        'Type
        '
        Me.Type.Tag = "type"
        Me.Type.Text = "Type"
        '
        'Status
        '
        Me.Status.Tag = "status"
        Me.Status.Text = "Status"
        '
        'PrinterName
        '
        Me.PrinterName.Tag = "printername"
        Me.PrinterName.Text = "Printer Name"
        Me.PrinterName.Width = 180
        '
        'Driver
        '
        Me.Driver.Tag = "driver"
        Me.Driver.Text = "Driver"
        Me.Driver.Width = 200
        '
        'PrinterOwner
        '
        Me.PrinterOwner.Text = "Owner"
        Me.PrinterOwner.Width = 200
        '
        'GoogleId
        '
        Me.GoogleId.Tag = "googleid"
        Me.GoogleId.Text = "Google Id"
        Me.GoogleId.Width = 220
        '
        'PrinterContextMenu
        '
        Me.PrinterContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PrinterContextMenuViewJobs, Me.PrinterContextMenuViewSubmitted, Me.PrinterContextMenuCreatePrinter, Me.PrinterContextMenuCreateGooglePrinter})
        Me.PrinterContextMenu.Name = "PrinterContextMenu"
        Me.PrinterContextMenu.Size = New System.Drawing.Size(218, 92)
        '
        'PrinterContextMenuViewJobs
        '
        Me.PrinterContextMenuViewJobs.Image = CType(resources.GetObject("PrinterContextMenuViewJobs.Image"), System.Drawing.Image)
        Me.PrinterContextMenuViewJobs.Name = "PrinterContextMenuViewJobs"
        Me.PrinterContextMenuViewJobs.Size = New System.Drawing.Size(217, 22)
        Me.PrinterContextMenuViewJobs.Text = "View Job List"
        '
        'PrinterContextMenuViewSubmitted
        '
        Me.PrinterContextMenuViewSubmitted.Enabled = False
        Me.PrinterContextMenuViewSubmitted.Image = CType(resources.GetObject("PrinterContextMenuViewSubmitted.Image"), System.Drawing.Image)
        Me.PrinterContextMenuViewSubmitted.Name = "PrinterContextMenuViewSubmitted"
        Me.PrinterContextMenuViewSubmitted.Size = New System.Drawing.Size(217, 22)
        Me.PrinterContextMenuViewSubmitted.Text = "View Archived Submitted Jobs"
        Me.PrinterContextMenuViewSubmitted.Visible = False
        '
        'PrinterContextMenuCreatePrinter
        '
        Me.PrinterContextMenuCreatePrinter.Image = CType(resources.GetObject("PrinterContextMenuCreatePrinter.Image"), System.Drawing.Image)
        Me.PrinterContextMenuCreatePrinter.Name = "PrinterContextMenuCreatePrinter"
        Me.PrinterContextMenuCreatePrinter.ShowShortcutKeys = False
        Me.PrinterContextMenuCreatePrinter.Size = New System.Drawing.Size(217, 22)
        Me.PrinterContextMenuCreatePrinter.Text = "Create Windows Virtual Printer"
        '
        'PrinterContextMenuCreateGooglePrinter
        '
        Me.PrinterContextMenuCreateGooglePrinter.Enabled = False
        Me.PrinterContextMenuCreateGooglePrinter.Image = CType(resources.GetObject("PrinterContextMenuCreateGooglePrinter.Image"), System.Drawing.Image)
        Me.PrinterContextMenuCreateGooglePrinter.Name = "PrinterContextMenuCreateGooglePrinter"
        Me.PrinterContextMenuCreateGooglePrinter.ShowShortcutKeys = False
        Me.PrinterContextMenuCreateGooglePrinter.Size = New System.Drawing.Size(217, 22)
        Me.PrinterContextMenuCreateGooglePrinter.Text = "Create Windows Virtual Printer"
        Me.PrinterContextMenuCreateGooglePrinter.Visible = False
        '
        'LargeImageList
        '
        Me.LargeImageList.ImageStream = CType(resources.GetObject("LargeImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.LargeImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.LargeImageList.Images.SetKeyName(0, "printer")
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.FileListBox)
        Me.GroupBox1.Controls.Add(Me.PaperBox)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.ZoomBox)
        Me.GroupBox1.Controls.Add(Me.LandscapeBox)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.CopiesBox)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.TitleBox)
        Me.GroupBox1.Controls.Add(Me.BrowseButton)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(464, 96)
        Me.GroupBox1.TabIndex = 18
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "File to be Printed"
        '
        'PaperBox
        '
        Me.PaperBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PaperBox.Location = New System.Drawing.Point(214, 68)
        Me.PaperBox.MaxDropDownItems = 10
        Me.PaperBox.Name = "PaperBox"
        Me.PaperBox.Size = New System.Drawing.Size(181, 21)
        Me.PaperBox.Sorted = True
        Me.PaperBox.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(180, 71)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(35, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Paper"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Enabled = False
        Me.Label3.Location = New System.Drawing.Point(362, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(45, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Zoom %"
        Me.Label3.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 71)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Copies"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(27, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Title"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.IncludeLocalBox)
        Me.GroupBox2.Controls.Add(Me.ListFormatButton)
        Me.GroupBox2.Controls.Add(Me.PrinterList)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 114)
        Me.GroupBox2.MinimumSize = New System.Drawing.Size(464, 198)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(464, 198)
        Me.GroupBox2.TabIndex = 19
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Select Printer"
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusMessage})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 352)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(488, 22)
        Me.StatusStrip.TabIndex = 20
        Me.StatusStrip.Text = "StatusStrip"
        '
        'StatusMessage
        '
        Me.StatusMessage.AutoSize = False
        Me.StatusMessage.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.StatusMessage.Name = "StatusMessage"
        Me.StatusMessage.Overflow = System.Windows.Forms.ToolStripItemOverflow.Never
        Me.StatusMessage.Size = New System.Drawing.Size(473, 17)
        Me.StatusMessage.Spring = True
        Me.StatusMessage.Text = "Status Message"
        Me.StatusMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FileListBox
        '
        Me.FileListBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.FileListBox.Location = New System.Drawing.Point(9, 19)
        Me.FileListBox.Name = "FileListBox"
        Me.FileListBox.Size = New System.Drawing.Size(386, 21)
        Me.FileListBox.TabIndex = 0
        Me.ToolTip.SetToolTip(Me.FileListBox, "Full Path to File to be Printed.")
        '
        'SubmitForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ClientSize = New System.Drawing.Size(488, 374)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.SubmitButton)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.CancelSubmitButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(496, 401)
        Me.Name = "SubmitForm"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Submit File to Google Cloud Print"
        CType(Me.CopiesBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ZoomBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PrinterContextMenu.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents BrowseButton As System.Windows.Forms.Button
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents SubmitButton As System.Windows.Forms.Button
    Friend WithEvents CancelSubmitButton As System.Windows.Forms.Button
    Friend WithEvents PrinterList As System.Windows.Forms.ListView
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LargeImageList As System.Windows.Forms.ImageList
    Friend WithEvents SmallImageList As System.Windows.Forms.ImageList
    Friend WithEvents ListFormatButton As System.Windows.Forms.Button
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents DisplayName As System.Windows.Forms.ColumnHeader
    Friend WithEvents Description As System.Windows.Forms.ColumnHeader
    Friend WithEvents PrinterLocation As System.Windows.Forms.ColumnHeader
    Friend WithEvents Type As System.Windows.Forms.ColumnHeader
    Friend WithEvents Driver As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TitleBox As System.Windows.Forms.TextBox
    Friend WithEvents LandscapeBox As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents CopiesBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ZoomBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents PrinterContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PrinterContextMenuCreatePrinter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Status As System.Windows.Forms.ColumnHeader
    Friend WithEvents GoogleId As System.Windows.Forms.ColumnHeader
    Friend WithEvents PrinterName As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents PaperBox As System.Windows.Forms.ComboBox
    Friend WithEvents PrinterOwner As System.Windows.Forms.ColumnHeader
    Friend WithEvents IncludeLocalBox As System.Windows.Forms.CheckBox
    Friend WithEvents PrinterContextMenuCreateGooglePrinter As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrinterContextMenuViewJobs As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PrinterContextMenuViewSubmitted As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents FileListBox As System.Windows.Forms.ComboBox
End Class
