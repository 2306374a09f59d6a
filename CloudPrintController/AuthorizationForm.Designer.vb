<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AuthorizationForm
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
        Me.StepOneLabel = New System.Windows.Forms.Label
        Me.URIBox = New System.Windows.Forms.TextBox
        Me.OpenBrowserButton = New System.Windows.Forms.Button
        Me.StepTwoLabel = New System.Windows.Forms.Label
        Me.CodeBox = New System.Windows.Forms.TextBox
        Me.AcceptButtn = New System.Windows.Forms.Button
        Me.CancelButtn = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'StepOneLabel
        '
        Me.StepOneLabel.Location = New System.Drawing.Point(12, 12)
        Me.StepOneLabel.Name = "StepOneLabel"
        Me.StepOneLabel.Size = New System.Drawing.Size(460, 18)
        Me.StepOneLabel.Text = "1. Open this address in your browser and sign in to the Google account for Cloud Print:"
        '
        'URIBox
        '
        Me.URIBox.Location = New System.Drawing.Point(12, 34)
        Me.URIBox.Name = "URIBox"
        Me.URIBox.ReadOnly = True
        Me.URIBox.Size = New System.Drawing.Size(370, 20)
        Me.URIBox.TabIndex = 0
        '
        'OpenBrowserButton
        '
        Me.OpenBrowserButton.Location = New System.Drawing.Point(388, 32)
        Me.OpenBrowserButton.Name = "OpenBrowserButton"
        Me.OpenBrowserButton.Size = New System.Drawing.Size(84, 23)
        Me.OpenBrowserButton.TabIndex = 1
        Me.OpenBrowserButton.Text = "Open Browser"
        '
        'StepTwoLabel
        '
        Me.StepTwoLabel.Location = New System.Drawing.Point(12, 66)
        Me.StepTwoLabel.Name = "StepTwoLabel"
        Me.StepTwoLabel.Size = New System.Drawing.Size(460, 18)
        Me.StepTwoLabel.Text = "2. Allow access, then paste the code the browser shows here:"
        '
        'CodeBox
        '
        Me.CodeBox.Location = New System.Drawing.Point(12, 88)
        Me.CodeBox.Name = "CodeBox"
        Me.CodeBox.Size = New System.Drawing.Size(460, 20)
        Me.CodeBox.TabIndex = 2
        '
        'AcceptButtn
        '
        Me.AcceptButtn.Location = New System.Drawing.Point(316, 120)
        Me.AcceptButtn.Name = "AcceptButtn"
        Me.AcceptButtn.Size = New System.Drawing.Size(75, 23)
        Me.AcceptButtn.TabIndex = 3
        Me.AcceptButtn.Text = "Accept"
        '
        'CancelButtn
        '
        Me.CancelButtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButtn.Location = New System.Drawing.Point(397, 120)
        Me.CancelButtn.Name = "CancelButtn"
        Me.CancelButtn.Size = New System.Drawing.Size(75, 23)
        Me.CancelButtn.TabIndex = 4
        Me.CancelButtn.Text = "Cancel"
        '
        'AuthorizationForm
        '
        Me.AcceptButton = Me.AcceptButtn
        Me.CancelButton = Me.CancelButtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 155)
        Me.Controls.Add(Me.CancelButtn)
        Me.Controls.Add(Me.AcceptButtn)
        Me.Controls.Add(Me.CodeBox)
        Me.Controls.Add(Me.StepTwoLabel)
        Me.Controls.Add(Me.OpenBrowserButton)
        Me.Controls.Add(Me.URIBox)
        Me.Controls.Add(Me.StepOneLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AuthorizationForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents StepOneLabel As System.Windows.Forms.Label
    Friend WithEvents URIBox As System.Windows.Forms.TextBox
    Friend WithEvents OpenBrowserButton As System.Windows.Forms.Button
    Friend WithEvents StepTwoLabel As System.Windows.Forms.Label
    Friend WithEvents CodeBox As System.Windows.Forms.TextBox
    Friend WithEvents AcceptButtn As System.Windows.Forms.Button
    Friend WithEvents CancelButtn As System.Windows.Forms.Button
End Class
