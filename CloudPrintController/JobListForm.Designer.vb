<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JobListForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(JobListForm))
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.RefreshButton = New System.Windows.Forms.Button()
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ListFormatButton = New System.Windows.Forms.Button()
        Me.JobList = New System.Windows.Forms.ListView()
        Me.Title = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.Status = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.Type = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.CreateDate = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.UpdateDate = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.OwnerId = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.Message = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
        Me.JobContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.JobContextMenuView = New System.Windows.Forms.ToolStripMenuItem()
        Me.JobContextMenuDelete = New System.Windows.Forms.ToolStripMenuItem()
        Me.JobContextMenuReprint = New System.Windows.Forms.ToolStripMenuItem()
        Me.JobContextMenuReSubmit = New System.Windows.Forms.ToolStripMenuItem()
        Me.JobContextMenuRelease = New System.Windows.Forms.ToolStripMenuItem()
        Me.LargeImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.PrinterGroupBox = New System.Windows.Forms.GroupBox()
        Me.DisplayNameBox = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.PrinterLocnBox = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.PrinterDescBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PrinterTypeBox = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.PrinterNameBox = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.JobCountBox = New System.Windows.Forms.TextBox()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusMessage = New System.Windows.Forms.ToolStripStatusLabel()
        Me.JobContextMenu.SuspendLayout
        Me.PrinterGroupBox.SuspendLayout
        Me.GroupBox2.SuspendLayout
        Me.StatusStrip.SuspendLayout
        Me.SuspendLayout
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.Title = "Select File to be Printed"
        '
        'RefreshButton
        '
        Me.RefreshButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.RefreshButton.ImageKey = "refresh"
        Me.RefreshButton.ImageList = Me.SmallImageList
        Me.RefreshButton.Location = New System.Drawing.Point(466, 10)
        Me.RefreshButton.Margin = New System.Windows.Forms.Padding(0)
        Me.RefreshButton.Name = "RefreshButton"
        Me.RefreshButton.Size = New System.Drawing.Size(24, 22)
        Me.RefreshButton.TabIndex = 2
        Me.ToolTip.SetToolTip(Me.RefreshButton, "Refresh Job List.")
        Me.RefreshButton.UseVisualStyleBackColor = false
        '
        'SmallImageList
        '
        Me.SmallImageList.ImageStream = CType(resources.GetObject("SmallImageList.ImageStream"),System.Windows.Forms.ImageListStreamer)
        Me.SmallImageList.TransparentColor = System.Drawing.Color.Magenta
        Me.SmallImageList.Images.SetKeyName(0, "printer")
        Me.SmallImageList.Images.SetKeyName(1, "listformat")
        Me.SmallImageList.Images.SetKeyName(2, "refresh")
        Me.SmallImageList.Images.SetKeyName(3, "error")
        Me.SmallImageList.Images.SetKeyName(4, "gear3")
        Me.SmallImageList.Images.SetKeyName(5, "info")
        Me.SmallImageList.Images.SetKeyName(6, "warning")
        Me.SmallImageList.Images.SetKeyName(7, "ok")
        '
        'ListFormatButton
        '
        Me.ListFormatButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ListFormatButton.ImageKey = "listformat"
        Me.ListFormatButton.ImageList = Me.SmallImageList
        Me.ListFormatButton.Location = New System.Drawing.Point(499, 10)
        Me.ListFormatButton.Margin = New System.Windows.Forms.Padding(0)
        Me.ListFormatButton.Name = "ListFormatButton"
        Me.ListFormatButton.Size = New System.Drawing.Size(24, 22)
        Me.ListFormatButton.TabIndex = 3
        Me.ToolTip.SetToolTip(Me.ListFormatButton, "Change List Format.")
        Me.ListFormatButton.UseVisualStyleBackColor = false
        '
        'JobList
        '
        Me.JobList.AllowColumnReorder = true
        Me.JobList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.JobList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.Title, Me.Status, Me.Type, Me.CreateDate, Me.UpdateDate, Me.OwnerId, Me.Message})
        Me.JobList.ContextMenuStrip = Me.JobContextMenu
        Me.JobList.LargeImageList = Me.LargeImageList
        Me.JobList.Location = New System.Drawing.Point(4, 35)
        Me.JobList.Name = "JobList"
        Me.JobList.Size = New System.Drawing.Size(519, 205)
        Me.JobList.SmallImageList = Me.SmallImageList
        Me.JobList.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.JobList.TabIndex = 4
        Me.JobList.UseCompatibleStateImageBehavior = false
        Me.JobList.View = System.Windows.Forms.View.Details
        '
        'Title
        '
        Me.Title.Tag = "title"
        Me.Title.Text = "Title"
        Me.Title.Width = 180
        '
        'Status
        '
        Me.Status.Tag = "status"
        Me.Status.Text = "Status"
        '
        'Type
        '
        Me.Type.Tag = "type"
        Me.Type.Text = "Type"
        Me.Type.Width = 100
        '
        'CreateDate
        '
        Me.CreateDate.Tag = "created"
        Me.CreateDate.Text = "Created"
        Me.CreateDate.Width = 140
        '
        'UpdateDate
        '
        Me.UpdateDate.Tag = "updated"
        Me.UpdateDate.Text = "Updated"
        Me.UpdateDate.Width = 140
        '
        'OwnerId
        '
        Me.OwnerId.Text = "Owner Id"
        Me.OwnerId.Width = 140
        '
        'Message
        '
        Me.Message.Tag = "message"
        Me.Message.Text = "Message"
        Me.Message.Width = 200
        '
        'JobContextMenu
        '
        Me.JobContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.JobContextMenuView, Me.JobContextMenuDelete, Me.JobContextMenuReprint, Me.JobContextMenuReSubmit, Me.JobContextMenuRelease})
        Me.JobContextMenu.Name = "JobContextMenu"
        Me.JobContextMenu.Size = New System.Drawing.Size(170, 136)
        '
        'JobContextMenuView
        '
        Me.JobContextMenuView.Image = CType(resources.GetObject("JobContextMenuView.Image"),System.Drawing.Image)
        Me.JobContextMenuView.Name = "JobContextMenuView"
        Me.JobContextMenuView.Size = New System.Drawing.Size(169, 22)
        Me.JobContextMenuView.Text = "View Job"
        Me.JobContextMenuView.Visible = false
        '
        'JobContextMenuDelete
        '
        Me.JobContextMenuDelete.Image = CType(resources.GetObject("JobContextMenuDelete.Image"),System.Drawing.Image)
        Me.JobContextMenuDelete.ImageTransparentColor = System.Drawing.Color.Fuchsia
        Me.JobContextMenuDelete.Name = "JobContextMenuDelete"
        Me.JobContextMenuDelete.Size = New System.Drawing.Size(169, 22)
        Me.JobContextMenuDelete.Text = "Delete Job(s)"
        '
        'JobContextMenuReprint
        '
        Me.JobContextMenuReprint.Enabled = false
        Me.JobContextMenuReprint.Image = CType(resources.GetObject("JobContextMenuReprint.Image"),System.Drawing.Image)
        Me.JobContextMenuReprint.Name = "JobContextMenuReprint"
        Me.JobContextMenuReprint.Size = New System.Drawing.Size(169, 22)
        Me.JobContextMenuReprint.Text = "Reprint Job(s)"
        '
        'JobContextMenuReSubmit
        '
        Me.JobContextMenuReSubmit.Enabled = false
        Me.JobContextMenuReSubmit.Image = CType(resources.GetObject("JobContextMenuReSubmit.Image"),System.Drawing.Image)
        Me.JobContextMenuReSubmit.Name = "JobContextMenuReSubmit"
        Me.JobContextMenuReSubmit.Size = New System.Drawing.Size(169, 22)
        Me.JobContextMenuReSubmit.Text = "ReSubmit Job(s)"
        Me.JobContextMenuReSubmit.Visible = false
        '
        'JobContextMenuRelease
        '
        Me.JobContextMenuRelease.Enabled = false
        Me.JobContextMenuRelease.Image = CType(resources.GetObject("JobContextMenuRelease.Image"),System.Drawing.Image)
        Me.JobContextMenuRelease.Name = "JobContextMenuRelease"
        Me.JobContextMenuRelease.Size = New System.Drawing.Size(169, 22)
        Me.JobContextMenuRelease.Text = "Release Held Job(s)"
        '
        'LargeImageList
        '
        Me.LargeImageList.ImageStream = CType(resources.GetObject("LargeImageList.ImageStream"),System.Windows.Forms.ImageListStreamer)
        Me.LargeImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.LargeImageList.Images.SetKeyName(0, "printer")
        Me.LargeImageList.Images.SetKeyName(1, "listformat")
        Me.LargeImageList.Images.SetKeyName(2, "refresh")
        Me.LargeImageList.Images.SetKeyName(3, "error.png")
        Me.LargeImageList.Images.SetKeyName(4, "gear3.png")
        Me.LargeImageList.Images.SetKeyName(5, "info.png")
        Me.LargeImageList.Images.SetKeyName(6, "warning.png")
        Me.LargeImageList.Images.SetKeyName(7, "ok.png")
        '
        'PrinterGroupBox
        '
        Me.PrinterGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.PrinterGroupBox.Controls.Add(Me.DisplayNameBox)
        Me.PrinterGroupBox.Controls.Add(Me.Label5)
        Me.PrinterGroupBox.Controls.Add(Me.PrinterLocnBox)
        Me.PrinterGroupBox.Controls.Add(Me.Label4)
        Me.PrinterGroupBox.Controls.Add(Me.PrinterDescBox)
        Me.PrinterGroupBox.Controls.Add(Me.Label3)
        Me.PrinterGroupBox.Controls.Add(Me.PrinterTypeBox)
        Me.PrinterGroupBox.Controls.Add(Me.Label2)
        Me.PrinterGroupBox.Controls.Add(Me.PrinterNameBox)
        Me.PrinterGroupBox.Controls.Add(Me.Label1)
        Me.PrinterGroupBox.Location = New System.Drawing.Point(12, 12)
        Me.PrinterGroupBox.Name = "PrinterGroupBox"
        Me.PrinterGroupBox.Size = New System.Drawing.Size(529, 85)
        Me.PrinterGroupBox.TabIndex = 18
        Me.PrinterGroupBox.TabStop = false
        Me.PrinterGroupBox.Text = "Printer"
        '
        'DisplayNameBox
        '
        Me.DisplayNameBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.DisplayNameBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.DisplayNameBox.Location = New System.Drawing.Point(48, 33)
        Me.DisplayNameBox.Name = "DisplayNameBox"
        Me.DisplayNameBox.ReadOnly = true
        Me.DisplayNameBox.Size = New System.Drawing.Size(235, 13)
        Me.DisplayNameBox.TabIndex = 12
        Me.DisplayNameBox.TabStop = false
        Me.DisplayNameBox.Text = "Printer Name"
        Me.DisplayNameBox.WordWrap = false
        '
        'Label5
        '
        Me.Label5.AutoSize = true
        Me.Label5.Location = New System.Drawing.Point(6, 33)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(41, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Display"
        '
        'PrinterLocnBox
        '
        Me.PrinterLocnBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.PrinterLocnBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PrinterLocnBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.PrinterLocnBox.Location = New System.Drawing.Point(48, 66)
        Me.PrinterLocnBox.Name = "PrinterLocnBox"
        Me.PrinterLocnBox.ReadOnly = true
        Me.PrinterLocnBox.Size = New System.Drawing.Size(328, 13)
        Me.PrinterLocnBox.TabIndex = 10
        Me.PrinterLocnBox.TabStop = false
        Me.PrinterLocnBox.Text = "Printer Name"
        Me.PrinterLocnBox.WordWrap = false
        '
        'Label4
        '
        Me.Label4.AutoSize = true
        Me.Label4.Location = New System.Drawing.Point(6, 66)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(31, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Locn"
        '
        'PrinterDescBox
        '
        Me.PrinterDescBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.PrinterDescBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PrinterDescBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.PrinterDescBox.Location = New System.Drawing.Point(48, 50)
        Me.PrinterDescBox.Name = "PrinterDescBox"
        Me.PrinterDescBox.ReadOnly = true
        Me.PrinterDescBox.Size = New System.Drawing.Size(328, 13)
        Me.PrinterDescBox.TabIndex = 8
        Me.PrinterDescBox.TabStop = false
        Me.PrinterDescBox.Text = "Printer Name"
        Me.PrinterDescBox.WordWrap = false
        '
        'Label3
        '
        Me.Label3.AutoSize = true
        Me.Label3.Location = New System.Drawing.Point(6, 50)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(32, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Desc"
        '
        'PrinterTypeBox
        '
        Me.PrinterTypeBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.PrinterTypeBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PrinterTypeBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.PrinterTypeBox.Location = New System.Drawing.Point(429, 16)
        Me.PrinterTypeBox.Name = "PrinterTypeBox"
        Me.PrinterTypeBox.ReadOnly = true
        Me.PrinterTypeBox.Size = New System.Drawing.Size(94, 13)
        Me.PrinterTypeBox.TabIndex = 6
        Me.PrinterTypeBox.TabStop = false
        Me.PrinterTypeBox.Text = "Google"
        Me.PrinterTypeBox.WordWrap = false
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = true
        Me.Label2.Location = New System.Drawing.Point(392, 16)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(31, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Type"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'PrinterNameBox
        '
        Me.PrinterNameBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PrinterNameBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.PrinterNameBox.Location = New System.Drawing.Point(48, 16)
        Me.PrinterNameBox.Name = "PrinterNameBox"
        Me.PrinterNameBox.ReadOnly = true
        Me.PrinterNameBox.Size = New System.Drawing.Size(235, 13)
        Me.PrinterNameBox.TabIndex = 4
        Me.PrinterNameBox.TabStop = false
        Me.PrinterNameBox.Text = "Printer Name"
        Me.PrinterNameBox.WordWrap = false
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Location = New System.Drawing.Point(6, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(35, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Name"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.RefreshButton)
        Me.GroupBox2.Controls.Add(Me.JobCountBox)
        Me.GroupBox2.Controls.Add(Me.ListFormatButton)
        Me.GroupBox2.Controls.Add(Me.JobList)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 101)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(529, 246)
        Me.GroupBox2.TabIndex = 19
        Me.GroupBox2.TabStop = false
        Me.GroupBox2.Text = "Print Jobs"
        '
        'JobCountBox
        '
        Me.JobCountBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.JobCountBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0,Byte))
        Me.JobCountBox.Location = New System.Drawing.Point(9, 16)
        Me.JobCountBox.Name = "JobCountBox"
        Me.JobCountBox.ReadOnly = true
        Me.JobCountBox.Size = New System.Drawing.Size(51, 13)
        Me.JobCountBox.TabIndex = 11
        Me.JobCountBox.Text = "360"
        Me.JobCountBox.WordWrap = false
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusMessage})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 350)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(553, 22)
        Me.StatusStrip.TabIndex = 20
        Me.StatusStrip.Text = "StatusStrip"
        '
        'StatusMessage
        '
        Me.StatusMessage.Name = "StatusMessage"
        Me.StatusMessage.Size = New System.Drawing.Size(83, 17)
        Me.StatusMessage.Text = "Status Message"
        '
        'JobListForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ClientSize = New System.Drawing.Size(553, 372)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.PrinterGroupBox)
        Me.Controls.Add(Me.GroupBox2)
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.KeyPreview = true
        Me.MinimumSize = New System.Drawing.Size(561, 399)
        Me.Name = "JobListForm"
        Me.ShowInTaskbar = false
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Cloud Print Job List"
        Me.JobContextMenu.ResumeLayout(false)
        Me.PrinterGroupBox.ResumeLayout(false)
        Me.PrinterGroupBox.PerformLayout
        Me.GroupBox2.ResumeLayout(false)
        Me.GroupBox2.PerformLayout
        Me.StatusStrip.ResumeLayout(false)
        Me.StatusStrip.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents JobList As System.Windows.Forms.ListView
    Friend WithEvents PrinterGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents LargeImageList As System.Windows.Forms.ImageList
    Friend WithEvents SmallImageList As System.Windows.Forms.ImageList
    Friend WithEvents ListFormatButton As System.Windows.Forms.Button
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents Title As System.Windows.Forms.ColumnHeader
    Friend WithEvents CreateDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents Status As System.Windows.Forms.ColumnHeader
    Friend WithEvents Type As System.Windows.Forms.ColumnHeader
    Friend WithEvents UpdateDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Message As System.Windows.Forms.ColumnHeader
    Friend WithEvents PrinterTypeBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PrinterNameBox As System.Windows.Forms.TextBox
    Friend WithEvents PrinterDescBox As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PrinterLocnBox As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents JobCountBox As System.Windows.Forms.TextBox
    Friend WithEvents JobContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents JobContextMenuDelete As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents JobContextMenuReprint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents DisplayNameBox As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents OwnerId As System.Windows.Forms.ColumnHeader
    Friend WithEvents JobContextMenuRelease As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents JobContextMenuReSubmit As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents JobContextMenuView As System.Windows.Forms.ToolStripMenuItem
End Class
