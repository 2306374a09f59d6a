<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class About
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
        Me.ProductLabel = New System.Windows.Forms.Label
        Me.TitleLabel = New System.Windows.Forms.Label
        Me.EditionLabel = New System.Windows.Forms.Label
        Me.CompanyLabel = New System.Windows.Forms.Label
        Me.CopyrightLabel = New System.Windows.Forms.Label
        Me.OKButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ProductLabel
        '
        Me.ProductLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ProductLabel.Location = New System.Drawing.Point(12, 12)
        Me.ProductLabel.Name = "ProductLabel"
        Me.ProductLabel.Size = New System.Drawing.Size(320, 24)
        '
        'TitleLabel
        '
        Me.TitleLabel.Location = New System.Drawing.Point(12, 44)
        Me.TitleLabel.Name = "TitleLabel"
        Me.TitleLabel.Size = New System.Drawing.Size(320, 18)
        '
        'EditionLabel
        '
        Me.EditionLabel.Location = New System.Drawing.Point(12, 66)
        Me.EditionLabel.Name = "EditionLabel"
        Me.EditionLabel.Size = New System.Drawing.Size(320, 18)
        '
        'CompanyLabel
        '
        Me.CompanyLabel.Location = New System.Drawing.Point(12, 88)
        Me.CompanyLabel.Name = "CompanyLabel"
        Me.CompanyLabel.Size = New System.Drawing.Size(320, 18)
        '
        'CopyrightLabel
        '
        Me.CopyrightLabel.Location = New System.Drawing.Point(12, 110)
        Me.CopyrightLabel.Name = "CopyrightLabel"
        Me.CopyrightLabel.Size = New System.Drawing.Size(320, 18)
        '
        'OKButton
        '
        Me.OKButton.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.OKButton.Location = New System.Drawing.Point(257, 140)
        Me.OKButton.Name = "OKButton"
        Me.OKButton.Size = New System.Drawing.Size(75, 23)
        Me.OKButton.TabIndex = 0
        Me.OKButton.Text = "OK"
        '
        'About
        '
        Me.AcceptButton = Me.OKButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(344, 175)
        Me.Controls.Add(Me.OKButton)
        Me.Controls.Add(Me.CopyrightLabel)
        Me.Controls.Add(Me.CompanyLabel)
        Me.Controls.Add(Me.EditionLabel)
        Me.Controls.Add(Me.TitleLabel)
        Me.Controls.Add(Me.ProductLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "About"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
    End Sub
    Friend WithEvents ProductLabel As System.Windows.Forms.Label
    Friend WithEvents TitleLabel As System.Windows.Forms.Label
    Friend WithEvents EditionLabel As System.Windows.Forms.Label
    Friend WithEvents CompanyLabel As System.Windows.Forms.Label
    Friend WithEvents CopyrightLabel As System.Windows.Forms.Label
    Friend WithEvents OKButton As System.Windows.Forms.Button
End Class
