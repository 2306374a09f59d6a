<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProxyPromptForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ProxyPromptForm))
        Me.Label1 = New System.Windows.Forms.Label
        Me.PasswordBox = New System.Windows.Forms.TextBox
        Me.AcceptButtn = New System.Windows.Forms.Button
        Me.UserNameBox = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.HttpServerBox = New System.Windows.Forms.Label
        Me.HttpsServerBox = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(19, 142)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(119, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Proxy Server Password:"
        '
        'PasswordBox
        '
        Me.PasswordBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PasswordBox.Location = New System.Drawing.Point(23, 158)
        Me.PasswordBox.Name = "PasswordBox"
        Me.PasswordBox.Size = New System.Drawing.Size(195, 20)
        Me.PasswordBox.TabIndex = 1
        Me.PasswordBox.UseSystemPasswordChar = True
        Me.PasswordBox.WordWrap = False
        '
        'AcceptButtn
        '
        Me.AcceptButtn.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AcceptButtn.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.AcceptButtn.Location = New System.Drawing.Point(98, 193)
        Me.AcceptButtn.Name = "AcceptButtn"
        Me.AcceptButtn.Size = New System.Drawing.Size(53, 23)
        Me.AcceptButtn.TabIndex = 2
        Me.AcceptButtn.Text = "Accept"
        Me.AcceptButtn.UseVisualStyleBackColor = True
        '
        'UserNameBox
        '
        Me.UserNameBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.UserNameBox.Location = New System.Drawing.Point(24, 114)
        Me.UserNameBox.Name = "UserNameBox"
        Me.UserNameBox.Size = New System.Drawing.Size(195, 20)
        Me.UserNameBox.TabIndex = 0
        Me.UserNameBox.WordWrap = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 98)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(126, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Proxy Server User Name:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(21, 26)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(93, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Http Proxy Server:"
        '
        'HttpServerBox
        '
        Me.HttpServerBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HttpServerBox.AutoSize = True
        Me.HttpServerBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HttpServerBox.Location = New System.Drawing.Point(21, 39)
        Me.HttpServerBox.Name = "HttpServerBox"
        Me.HttpServerBox.Size = New System.Drawing.Size(111, 13)
        Me.HttpServerBox.TabIndex = 5
        Me.HttpServerBox.Text = "Http Proxy Server:"
        '
        'HttpsServerBox
        '
        Me.HttpsServerBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HttpsServerBox.AutoSize = True
        Me.HttpsServerBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HttpsServerBox.Location = New System.Drawing.Point(21, 74)
        Me.HttpsServerBox.Name = "HttpsServerBox"
        Me.HttpsServerBox.Size = New System.Drawing.Size(117, 13)
        Me.HttpsServerBox.TabIndex = 7
        Me.HttpsServerBox.Text = "Https Proxy Server:"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(21, 61)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(98, 13)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "Https Proxy Server:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(37, 4)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(169, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Enter Proxy Server Authentication "
        '
        'ProxyPromptForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(250, 229)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.HttpsServerBox)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.HttpServerBox)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.UserNameBox)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.AcceptButtn)
        Me.Controls.Add(Me.PasswordBox)
        Me.Controls.Add(Me.Label1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ProxyPromptForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "ProxyPrompt"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents PasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents AcceptButtn As System.Windows.Forms.Button
    Friend WithEvents UserNameBox As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents HttpServerBox As System.Windows.Forms.Label
    Friend WithEvents HttpsServerBox As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
End Class
