<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdminEmailPromptForm
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LabelBox = New System.Windows.Forms.Label
        Me.AdminEmailBox = New System.Windows.Forms.TextBox
        Me.ErrorLabel = New System.Windows.Forms.Label
        Me.AcceptButtn = New System.Windows.Forms.Button
        Me.CancelButtn = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'LabelBox
        '
        Me.LabelBox.Location = New System.Drawing.Point(12, 12)
        Me.LabelBox.Name = "LabelBox"
        Me.LabelBox.Size = New System.Drawing.Size(270, 18)
        Me.LabelBox.Text = "Administrative email address:"
        '
        'AdminEmailBox
        '
        Me.AdminEmailBox.Location = New System.Drawing.Point(12, 34)
        Me.AdminEmailBox.Name = "AdminEmailBox"
        Me.AdminEmailBox.Size = New System.Drawing.Size(270, 20)
        Me.AdminEmailBox.TabIndex = 0
        '
        'ErrorLabel
        '
        Me.ErrorLabel.ForeColor = System.Drawing.Color.Red
        Me.ErrorLabel.Location = New System.Drawing.Point(12, 58)
        Me.ErrorLabel.Name = "ErrorLabel"
        Me.ErrorLabel.Size = New System.Drawing.Size(270, 18)
        '
        'AcceptButtn
        '
        Me.AcceptButtn.Location = New System.Drawing.Point(126, 80)
        Me.AcceptButtn.Name = "AcceptButtn"
        Me.AcceptButtn.Size = New System.Drawing.Size(75, 23)
        Me.AcceptButtn.TabIndex = 1
        Me.AcceptButtn.Text = "Accept"
        '
        'CancelButtn
        '
        Me.CancelButtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButtn.Location = New System.Drawing.Point(207, 80)
        Me.CancelButtn.Name = "CancelButtn"
        Me.CancelButtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelButtn.TabIndex = 2
        Me.CancelButtn.Text = "Cancel"
        '
        'AdminEmailPromptForm
        '
        Me.AcceptButton = Me.AcceptButtn
        Me.CancelButton = Me.CancelButtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(294, 115)
        Me.Controls.Add(Me.CancelButtn)
        Me.Controls.Add(Me.AcceptButtn)
        Me.Controls.Add(Me.ErrorLabel)
        Me.Controls.Add(Me.AdminEmailBox)
        Me.Controls.Add(Me.LabelBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AdminEmailPromptForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents LabelBox As System.Windows.Forms.Label
    Friend WithEvents AdminEmailBox As System.Windows.Forms.TextBox
    Friend WithEvents ErrorLabel As System.Windows.Forms.Label
    Friend WithEvents AcceptButtn As System.Windows.Forms.Button
    Friend WithEvents CancelButtn As System.Windows.Forms.Button
End Class
