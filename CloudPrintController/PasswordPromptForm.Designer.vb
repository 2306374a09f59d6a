Option Explicit On
Option Strict On
Option Infer Off

Imports System

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PasswordPromptForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PasswordPromptForm))
        Me.PasswordBox = New System.Windows.Forms.TextBox
        Me.AcceptButtn = New System.Windows.Forms.Button
        Me.LabelBox = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'PasswordBox
        '
        Me.PasswordBox.Location = New System.Drawing.Point(25, 55)
        Me.PasswordBox.Name = "PasswordBox"
        Me.PasswordBox.Size = New System.Drawing.Size(195, 20)
        Me.PasswordBox.TabIndex = 1
        Me.PasswordBox.UseSystemPasswordChar = True
        Me.PasswordBox.WordWrap = False
        '
        'AcceptButtn
        '
        Me.AcceptButtn.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.AcceptButtn.Location = New System.Drawing.Point(99, 89)
        Me.AcceptButtn.Name = "AcceptButtn"
        Me.AcceptButtn.Size = New System.Drawing.Size(53, 23)
        Me.AcceptButtn.TabIndex = 2
        Me.AcceptButtn.Text = "Accept"
        Me.AcceptButtn.UseVisualStyleBackColor = True
        '
        'LabelBox
        '
        Me.LabelBox.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.LabelBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.LabelBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelBox.Location = New System.Drawing.Point(25, 12)
        Me.LabelBox.Multiline = True
        Me.LabelBox.Name = "LabelBox"
        Me.LabelBox.Size = New System.Drawing.Size(195, 37)
        Me.LabelBox.TabIndex = 3
        Me.LabelBox.Text = "Please enter your Windows user (XXXX) password:"
        Me.LabelBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.LabelBox.UseSystemPasswordChar = True
        '
        'PasswordPromptForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(250, 124)
        Me.Controls.Add(Me.LabelBox)
        Me.Controls.Add(Me.AcceptButtn)
        Me.Controls.Add(Me.PasswordBox)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PasswordPromptForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "PasswordPrompt"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PasswordBox As System.Windows.Forms.TextBox
    Friend WithEvents AcceptButtn As System.Windows.Forms.Button
    Friend WithEvents LabelBox As System.Windows.Forms.TextBox
End Class
