<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class SpecialPrinterPropertiesForm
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SpecialPrinterPropertiesForm))
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.StatusMessage = New System.Windows.Forms.ToolStripStatusLabel
        Me.MyAcceptButton = New System.Windows.Forms.Button
        Me.MyCancelButton = New System.Windows.Forms.Button
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.EmailRecipientsBox = New System.Windows.Forms.TextBox
        Me.PrinterNameBox = New System.Windows.Forms.TextBox
        Me.DisplayNameBox = New System.Windows.Forms.TextBox
        Me.DescriptionBox = New System.Windows.Forms.TextBox
        Me.LocationBox = New System.Windows.Forms.TextBox
        Me.TabControl = New System.Windows.Forms.TabControl
        Me.BasicTab = New System.Windows.Forms.TabPage
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.EmailTab = New System.Windows.Forms.TabPage
        Me.Label1 = New System.Windows.Forms.Label
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog
        Me.StatusStrip.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.BasicTab.SuspendLayout()
        Me.EmailTab.SuspendLayout()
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
        Me.MyAcceptButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.MyAcceptButton.Location = New System.Drawing.Point(141, 313)
        Me.MyAcceptButton.Name = "MyAcceptButton"
        Me.MyAcceptButton.Size = New System.Drawing.Size(56, 23)
        Me.MyAcceptButton.TabIndex = 900
        Me.MyAcceptButton.Text = "Accept"
        Me.ToolTip.SetToolTip(Me.MyAcceptButton, "Accept Changes.")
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
        Me.SmallImageList.Images.SetKeyName(12, "error")
        '
        'EmailRecipientsBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.EmailRecipientsBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.EmailRecipientsBox.Location = New System.Drawing.Point(15, 24)
        Me.EmailRecipientsBox.Multiline = True
        Me.EmailRecipientsBox.Name = "EmailRecipientsBox"
        Me.EmailRecipientsBox.Size = New System.Drawing.Size(387, 68)
        Me.EmailRecipientsBox.TabIndex = 200
        Me.ToolTip.SetToolTip(Me.EmailRecipientsBox, "List of Email Recipients for Emailed Print Jobs (separate with comma).")
        '
        'PrinterNameBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.PrinterNameBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.PrinterNameBox.Location = New System.Drawing.Point(19, 29)
        Me.PrinterNameBox.Name = "PrinterNameBox"
        Me.PrinterNameBox.Size = New System.Drawing.Size(186, 20)
        Me.PrinterNameBox.TabIndex = 100
        Me.ToolTip.SetToolTip(Me.PrinterNameBox, "Printer Name.")
        '
        'DisplayNameBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.DisplayNameBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.DisplayNameBox.Location = New System.Drawing.Point(228, 29)
        Me.DisplayNameBox.Name = "DisplayNameBox"
        Me.DisplayNameBox.Size = New System.Drawing.Size(186, 20)
        Me.DisplayNameBox.TabIndex = 101
        Me.ToolTip.SetToolTip(Me.DisplayNameBox, "Printer Display Name (shown in Google Cloud Print).")
        '
        'DescriptionBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.DescriptionBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.DescriptionBox.Location = New System.Drawing.Point(19, 78)
        Me.DescriptionBox.Name = "DescriptionBox"
        Me.DescriptionBox.Size = New System.Drawing.Size(186, 20)
        Me.DescriptionBox.TabIndex = 104
        Me.ToolTip.SetToolTip(Me.DescriptionBox, "Optional Description for the Printer.")
        '
        'LocationBox
        '
        Me.ErrorProvider.SetIconAlignment(Me.LocationBox, System.Windows.Forms.ErrorIconAlignment.MiddleLeft)
        Me.LocationBox.Location = New System.Drawing.Point(228, 78)
        Me.LocationBox.Name = "LocationBox"
        Me.LocationBox.Size = New System.Drawing.Size(186, 20)
        Me.LocationBox.TabIndex = 106
        Me.ToolTip.SetToolTip(Me.LocationBox, "Optional Printer Location.")
        '
        'TabControl
        '
        Me.TabControl.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl.Controls.Add(Me.BasicTab)
        Me.TabControl.Controls.Add(Me.EmailTab)
        Me.TabControl.Location = New System.Drawing.Point(12, 4)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(428, 303)
        Me.TabControl.TabIndex = 24
        '
        'BasicTab
        '
        Me.BasicTab.Controls.Add(Me.Label5)
        Me.BasicTab.Controls.Add(Me.LocationBox)
        Me.BasicTab.Controls.Add(Me.Label4)
        Me.BasicTab.Controls.Add(Me.DescriptionBox)
        Me.BasicTab.Controls.Add(Me.Label3)
        Me.BasicTab.Controls.Add(Me.DisplayNameBox)
        Me.BasicTab.Controls.Add(Me.Label2)
        Me.BasicTab.Controls.Add(Me.PrinterNameBox)
        Me.BasicTab.Location = New System.Drawing.Point(4, 22)
        Me.BasicTab.Name = "BasicTab"
        Me.BasicTab.Padding = New System.Windows.Forms.Padding(3)
        Me.BasicTab.Size = New System.Drawing.Size(420, 277)
        Me.BasicTab.TabIndex = 0
        Me.BasicTab.Text = "Basic Properties"
        Me.BasicTab.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(226, 61)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(81, 13)
        Me.Label5.TabIndex = 107
        Me.Label5.Text = "Printer Location"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(17, 61)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(93, 13)
        Me.Label4.TabIndex = 105
        Me.Label4.Text = "Printer Description"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(226, 12)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(105, 13)
        Me.Label3.TabIndex = 103
        Me.Label3.Text = "Printer Display Name"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(17, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 101
        Me.Label2.Text = "Printer Name"
        '
        'EmailTab
        '
        Me.EmailTab.Controls.Add(Me.Label1)
        Me.EmailTab.Controls.Add(Me.EmailRecipientsBox)
        Me.EmailTab.Location = New System.Drawing.Point(4, 22)
        Me.EmailTab.Name = "EmailTab"
        Me.EmailTab.Size = New System.Drawing.Size(420, 277)
        Me.EmailTab.TabIndex = 3
        Me.EmailTab.Text = "Email Printer"
        Me.EmailTab.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(164, 13)
        Me.Label1.TabIndex = 23
        Me.Label1.Text = "Recipients for Emailed Print Jobs:"
        '
        'ErrorProvider
        '
        Me.ErrorProvider.ContainerControl = Me
        '
        'SpecialPrinterPropertiesForm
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
        Me.Name = "SpecialPrinterPropertiesForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Special Printer Properties"
        Me.TopMost = True
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.TabControl.ResumeLayout(False)
        Me.BasicTab.ResumeLayout(False)
        Me.BasicTab.PerformLayout()
        Me.EmailTab.ResumeLayout(False)
        Me.EmailTab.PerformLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusMessage As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents MyAcceptButton As System.Windows.Forms.Button
    Friend WithEvents MyCancelButton As System.Windows.Forms.Button
    Friend WithEvents SmallImageList As System.Windows.Forms.ImageList
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents BasicTab As System.Windows.Forms.TabPage
    Friend WithEvents EmailTab As System.Windows.Forms.TabPage
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents EmailRecipientsBox As System.Windows.Forms.TextBox
    Friend WithEvents ErrorProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents DisplayNameBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents PrinterNameBox As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LocationBox As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents DescriptionBox As System.Windows.Forms.TextBox
End Class
