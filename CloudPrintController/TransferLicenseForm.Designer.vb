<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TransferLicenseForm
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TransferLicenseForm))
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.StatusMessage = New System.Windows.Forms.ToolStripStatusLabel()
        Me.MyAcceptButton = New System.Windows.Forms.Button()
        Me.MyCancelButton = New System.Windows.Forms.Button()
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.ErrorProvider = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.SourceBox = New System.Windows.Forms.TextBox()
        Me.TargetBox = New System.Windows.Forms.TextBox()
        Me.SourceLabel = New System.Windows.Forms.Label()
        Me.TargetLabel = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.StatusStrip.SuspendLayout()
        CType(Me.ErrorProvider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusMessage})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 258)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(452, 22)
        Me.StatusStrip.TabIndex = 21
        Me.StatusStrip.Text = "StatusStrip"
        '
        'StatusMessage
        '
        Me.StatusMessage.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.StatusMessage.Name = "StatusMessage"
        Me.StatusMessage.Size = New System.Drawing.Size(406, 17)
        Me.StatusMessage.Spring = True
        Me.StatusMessage.Text = "Status Message"
        Me.StatusMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'MyAcceptButton
        '
        Me.MyAcceptButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.MyAcceptButton.Location = New System.Drawing.Point(142, 215)
        Me.MyAcceptButton.Name = "MyAcceptButton"
        Me.MyAcceptButton.Size = New System.Drawing.Size(56, 23)
        Me.MyAcceptButton.TabIndex = 900
        Me.MyAcceptButton.Text = "Transfer"
        Me.ToolTip.SetToolTip(Me.MyAcceptButton, "Request Transfer or close and Restart if Transfer was Successful.")
        Me.MyAcceptButton.UseVisualStyleBackColor = True
        '
        'MyCancelButton
        '
        Me.MyCancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MyCancelButton.CausesValidation = False
        Me.MyCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.MyCancelButton.Location = New System.Drawing.Point(249, 215)
        Me.MyCancelButton.Name = "MyCancelButton"
        Me.MyCancelButton.Size = New System.Drawing.Size(58, 23)
        Me.MyCancelButton.TabIndex = 901
        Me.MyCancelButton.Text = "Cancel"
        Me.ToolTip.SetToolTip(Me.MyCancelButton, "Cancel Request.")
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
        'SourceBox
        '
        Me.SourceBox.Location = New System.Drawing.Point(21, 106)
        Me.SourceBox.Name = "SourceBox"
        Me.SourceBox.Size = New System.Drawing.Size(402, 20)
        Me.SourceBox.TabIndex = 902
        '
        'TargetBox
        '
        Me.TargetBox.Location = New System.Drawing.Point(21, 172)
        Me.TargetBox.Name = "TargetBox"
        Me.TargetBox.Size = New System.Drawing.Size(402, 20)
        Me.TargetBox.TabIndex = 903
        '
        'SourceLabel
        '
        Me.SourceLabel.AutoSize = True
        Me.SourceLabel.Location = New System.Drawing.Point(23, 88)
        Me.SourceLabel.Name = "SourceLabel"
        Me.SourceLabel.Size = New System.Drawing.Size(157, 13)
        Me.SourceLabel.TabIndex = 904
        Me.SourceLabel.Text = "Source Proxy ID or License Key"
        '
        'TargetLabel
        '
        Me.TargetLabel.AutoSize = True
        Me.TargetLabel.Location = New System.Drawing.Point(23, 154)
        Me.TargetLabel.Name = "TargetLabel"
        Me.TargetLabel.Size = New System.Drawing.Size(154, 13)
        Me.TargetLabel.TabIndex = 905
        Me.TargetLabel.Text = "Target Proxy ID or License Key"
        '
        'TextBox3
        '
        Me.TextBox3.BackColor = System.Drawing.SystemColors.Window
        Me.TextBox3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox3.Location = New System.Drawing.Point(21, 12)
        Me.TextBox3.Multiline = True
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.ReadOnly = True
        Me.TextBox3.Size = New System.Drawing.Size(402, 63)
        Me.TextBox3.TabIndex = 907
        Me.TextBox3.Text = resources.GetString("TextBox3.Text")
        '
        'TransferLicenseForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(452, 280)
        Me.Controls.Add(Me.TextBox3)
        Me.Controls.Add(Me.TargetLabel)
        Me.Controls.Add(Me.SourceLabel)
        Me.Controls.Add(Me.TargetBox)
        Me.Controls.Add(Me.SourceBox)
        Me.Controls.Add(Me.MyCancelButton)
        Me.Controls.Add(Me.MyAcceptButton)
        Me.Controls.Add(Me.StatusStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(460, 300)
        Me.Name = "TransferLicenseForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Transfer License"
        Me.TopMost = True
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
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
    Friend WithEvents ErrorProvider As System.Windows.Forms.ErrorProvider
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TargetLabel As System.Windows.Forms.Label
    Friend WithEvents SourceLabel As System.Windows.Forms.Label
    Friend WithEvents TargetBox As System.Windows.Forms.TextBox
    Friend WithEvents SourceBox As System.Windows.Forms.TextBox
End Class
