<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UninstallReasonForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UninstallReasonForm))
        Me.OK_Button = New System.Windows.Forms.Button
        Me.FeedbackBox = New System.Windows.Forms.TextBox
        Me.LabelBox = New System.Windows.Forms.TextBox
        Me.UpdateBox = New System.Windows.Forms.CheckBox
        Me.FeaturesBox = New System.Windows.Forms.CheckBox
        Me.DidNotWorkBox = New System.Windows.Forms.CheckBox
        Me.CostBox = New System.Windows.Forms.CheckBox
        Me.TroubleUsingBox = New System.Windows.Forms.CheckBox
        Me.JustLookingBox = New System.Windows.Forms.CheckBox
        Me.OtherBox = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'OK_Button
        '
        Me.OK_Button.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.OK_Button.Location = New System.Drawing.Point(212, 344)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(62, 23)
        Me.OK_Button.TabIndex = 0
        Me.OK_Button.Text = "OK"
        '
        'FeedbackBox
        '
        Me.FeedbackBox.Location = New System.Drawing.Point(10, 226)
        Me.FeedbackBox.Multiline = True
        Me.FeedbackBox.Name = "FeedbackBox"
        Me.FeedbackBox.Size = New System.Drawing.Size(456, 112)
        Me.FeedbackBox.TabIndex = 1
        '
        'LabelBox
        '
        Me.LabelBox.BackColor = System.Drawing.SystemColors.Window
        Me.LabelBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelBox.Location = New System.Drawing.Point(10, 4)
        Me.LabelBox.Multiline = True
        Me.LabelBox.Name = "LabelBox"
        Me.LabelBox.ReadOnly = True
        Me.LabelBox.Size = New System.Drawing.Size(456, 52)
        Me.LabelBox.TabIndex = 2
        Me.LabelBox.Text = " We see you are uninstalling Cloud Print for Windows. Your feedback is important " & _
            "to  us and we would love to take advantage of it to improve our product. Please" & _
            " tell us    why you’re uninstalling."
        '
        'UpdateBox
        '
        Me.UpdateBox.AutoSize = True
        Me.UpdateBox.Location = New System.Drawing.Point(12, 62)
        Me.UpdateBox.Name = "UpdateBox"
        Me.UpdateBox.Size = New System.Drawing.Size(206, 17)
        Me.UpdateBox.TabIndex = 3
        Me.UpdateBox.Text = "I am uninstalling to update the product"
        Me.UpdateBox.UseVisualStyleBackColor = True
        '
        'FeaturesBox
        '
        Me.FeaturesBox.AutoSize = True
        Me.FeaturesBox.Location = New System.Drawing.Point(12, 85)
        Me.FeaturesBox.Name = "FeaturesBox"
        Me.FeaturesBox.Size = New System.Drawing.Size(461, 17)
        Me.FeaturesBox.TabIndex = 4
        Me.FeaturesBox.Text = "This product doesn't have the features I'm looking for (please provide additional" & _
            " detail below)"
        Me.FeaturesBox.UseVisualStyleBackColor = True
        '
        'DidNotWorkBox
        '
        Me.DidNotWorkBox.AutoSize = True
        Me.DidNotWorkBox.Location = New System.Drawing.Point(12, 108)
        Me.DidNotWorkBox.Name = "DidNotWorkBox"
        Me.DidNotWorkBox.Size = New System.Drawing.Size(385, 17)
        Me.DidNotWorkBox.TabIndex = 5
        Me.DidNotWorkBox.Text = "The product didn’t work as expected (please provide additional detail below)"
        Me.DidNotWorkBox.UseVisualStyleBackColor = True
        '
        'CostBox
        '
        Me.CostBox.AutoSize = True
        Me.CostBox.Location = New System.Drawing.Point(12, 131)
        Me.CostBox.Name = "CostBox"
        Me.CostBox.Size = New System.Drawing.Size(446, 17)
        Me.CostBox.TabIndex = 6
        Me.CostBox.Text = "The cost of the product is more than I want to pay (please provide additional deta" & _
            "il below)"
        Me.CostBox.UseVisualStyleBackColor = True
        '
        'TroubleUsingBox
        '
        Me.TroubleUsingBox.AutoSize = True
        Me.TroubleUsingBox.Location = New System.Drawing.Point(12, 154)
        Me.TroubleUsingBox.Name = "TroubleUsingBox"
        Me.TroubleUsingBox.Size = New System.Drawing.Size(437, 17)
        Me.TroubleUsingBox.TabIndex = 7
        Me.TroubleUsingBox.Text = "I had trouble figuring out how to use the product (please provide additional deta" & _
            "il below)"
        Me.TroubleUsingBox.UseVisualStyleBackColor = True
        '
        'JustLookingBox
        '
        Me.JustLookingBox.AutoSize = True
        Me.JustLookingBox.Location = New System.Drawing.Point(12, 177)
        Me.JustLookingBox.Name = "JustLookingBox"
        Me.JustLookingBox.Size = New System.Drawing.Size(320, 17)
        Me.JustLookingBox.TabIndex = 8
        Me.JustLookingBox.Text = "I was just looking at the product, and I never intended to buy it"
        Me.JustLookingBox.UseVisualStyleBackColor = True
        '
        'OtherBox
        '
        Me.OtherBox.AutoSize = True
        Me.OtherBox.Location = New System.Drawing.Point(12, 200)
        Me.OtherBox.Name = "OtherBox"
        Me.OtherBox.Size = New System.Drawing.Size(159, 17)
        Me.OtherBox.TabIndex = 9
        Me.OtherBox.Text = "Other (please specify below)"
        Me.OtherBox.UseVisualStyleBackColor = True
        '
        'UninstallReasonForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(478, 379)
        Me.Controls.Add(Me.OtherBox)
        Me.Controls.Add(Me.JustLookingBox)
        Me.Controls.Add(Me.TroubleUsingBox)
        Me.Controls.Add(Me.CostBox)
        Me.Controls.Add(Me.DidNotWorkBox)
        Me.Controls.Add(Me.FeaturesBox)
        Me.Controls.Add(Me.UpdateBox)
        Me.Controls.Add(Me.OK_Button)
        Me.Controls.Add(Me.LabelBox)
        Me.Controls.Add(Me.FeedbackBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UninstallReasonForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Uninstall Feedback"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents FeedbackBox As System.Windows.Forms.TextBox
    Friend WithEvents LabelBox As System.Windows.Forms.TextBox
    Friend WithEvents UpdateBox As System.Windows.Forms.CheckBox
    Friend WithEvents FeaturesBox As System.Windows.Forms.CheckBox
    Friend WithEvents DidNotWorkBox As System.Windows.Forms.CheckBox
    Friend WithEvents CostBox As System.Windows.Forms.CheckBox
    Friend WithEvents TroubleUsingBox As System.Windows.Forms.CheckBox
    Friend WithEvents JustLookingBox As System.Windows.Forms.CheckBox
    Friend WithEvents OtherBox As System.Windows.Forms.CheckBox

End Class
