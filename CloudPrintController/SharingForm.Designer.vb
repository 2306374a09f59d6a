<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SharingForm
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
        Me.PrinterLabel = New System.Windows.Forms.Label
        Me.PrinterNameBox = New System.Windows.Forms.Label
        Me.DisplayNameBox = New System.Windows.Forms.Label
        Me.ShareList = New System.Windows.Forms.ListView
        Me.EmailColumn = New System.Windows.Forms.ColumnHeader
        Me.NameColumn = New System.Windows.Forms.ColumnHeader
        Me.TypeColumn = New System.Windows.Forms.ColumnHeader
        Me.RoleColumn = New System.Windows.Forms.ColumnHeader
        Me.MembershipColumn = New System.Windows.Forms.ColumnHeader
        Me.PendingColumn = New System.Windows.Forms.ColumnHeader
        Me.EmailBox = New System.Windows.Forms.TextBox
        Me.NotifyBox = New System.Windows.Forms.CheckBox
        Me.AddButton = New System.Windows.Forms.Button
        Me.RemoveButton = New System.Windows.Forms.Button
        Me.RefreshButton = New System.Windows.Forms.Button
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.StatusMessage = New System.Windows.Forms.ToolStripStatusLabel
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'PrinterLabel
        '
        Me.PrinterLabel.AutoSize = True
        Me.PrinterLabel.Location = New System.Drawing.Point(12, 12)
        Me.PrinterLabel.Name = "PrinterLabel"
        Me.PrinterLabel.Text = "Printer:"
        '
        'PrinterNameBox
        '
        Me.PrinterNameBox.AutoSize = True
        Me.PrinterNameBox.Location = New System.Drawing.Point(70, 12)
        Me.PrinterNameBox.Name = "PrinterNameBox"
        '
        'DisplayNameBox
        '
        Me.DisplayNameBox.AutoSize = True
        Me.DisplayNameBox.Location = New System.Drawing.Point(70, 30)
        Me.DisplayNameBox.Name = "DisplayNameBox"
        '
        'ShareList
        '
        Me.ShareList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ShareList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.EmailColumn, Me.NameColumn, Me.TypeColumn, Me.RoleColumn, Me.MembershipColumn, Me.PendingColumn})
        Me.ShareList.FullRowSelect = True
        Me.ShareList.HideSelection = False
        Me.ShareList.Location = New System.Drawing.Point(12, 52)
        Me.ShareList.Name = "ShareList"
        Me.ShareList.Size = New System.Drawing.Size(560, 220)
        Me.ShareList.TabIndex = 0
        Me.ShareList.View = System.Windows.Forms.View.Details
        Me.EmailColumn.Text = "Email"
        Me.EmailColumn.Width = 170
        Me.NameColumn.Text = "Name"
        Me.NameColumn.Width = 120
        Me.TypeColumn.Text = "Type"
        Me.RoleColumn.Text = "Role"
        Me.MembershipColumn.Text = "Membership"
        Me.MembershipColumn.Width = 80
        Me.PendingColumn.Text = "Status"
        '
        'EmailBox
        '
        Me.EmailBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.EmailBox.Location = New System.Drawing.Point(12, 282)
        Me.EmailBox.Name = "EmailBox"
        Me.EmailBox.Size = New System.Drawing.Size(220, 20)
        Me.EmailBox.TabIndex = 1
        '
        'NotifyBox
        '
        Me.NotifyBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NotifyBox.AutoSize = True
        Me.NotifyBox.Checked = True
        Me.NotifyBox.Location = New System.Drawing.Point(240, 284)
        Me.NotifyBox.Name = "NotifyBox"
        Me.NotifyBox.TabIndex = 2
        Me.NotifyBox.Text = "Notify"
        '
        'AddButton
        '
        Me.AddButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AddButton.Location = New System.Drawing.Point(310, 280)
        Me.AddButton.Name = "AddButton"
        Me.AddButton.Size = New System.Drawing.Size(75, 23)
        Me.AddButton.TabIndex = 3
        Me.AddButton.Text = "Share"
        '
        'RemoveButton
        '
        Me.RemoveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RemoveButton.Location = New System.Drawing.Point(391, 280)
        Me.RemoveButton.Name = "RemoveButton"
        Me.RemoveButton.Size = New System.Drawing.Size(75, 23)
        Me.RemoveButton.TabIndex = 4
        Me.RemoveButton.Text = "Remove"
        '
        'RefreshButton
        '
        Me.RefreshButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RefreshButton.Location = New System.Drawing.Point(497, 280)
        Me.RefreshButton.Name = "RefreshButton"
        Me.RefreshButton.Size = New System.Drawing.Size(75, 23)
        Me.RefreshButton.TabIndex = 5
        Me.RefreshButton.Text = "Refresh"
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.StatusMessage})
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusMessage.Name = "StatusMessage"
        '
        'SharingForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(584, 336)
        Me.Controls.Add(Me.StatusStrip)
        Me.Controls.Add(Me.RefreshButton)
        Me.Controls.Add(Me.RemoveButton)
        Me.Controls.Add(Me.AddButton)
        Me.Controls.Add(Me.NotifyBox)
        Me.Controls.Add(Me.EmailBox)
        Me.Controls.Add(Me.ShareList)
        Me.Controls.Add(Me.DisplayNameBox)
        Me.Controls.Add(Me.PrinterNameBox)
        Me.Controls.Add(Me.PrinterLabel)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.Name = "SharingForm"
        Me.Text = "Cloud Print Printer Sharing"
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
    Friend WithEvents PrinterLabel As System.Windows.Forms.Label
    Friend WithEvents PrinterNameBox As System.Windows.Forms.Label
    Friend WithEvents DisplayNameBox As System.Windows.Forms.Label
    Friend WithEvents ShareList As System.Windows.Forms.ListView
    Friend WithEvents EmailColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents NameColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents TypeColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents RoleColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents MembershipColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents PendingColumn As System.Windows.Forms.ColumnHeader
    Friend WithEvents EmailBox As System.Windows.Forms.TextBox
    Friend WithEvents NotifyBox As System.Windows.Forms.CheckBox
    Friend WithEvents AddButton As System.Windows.Forms.Button
    Friend WithEvents RemoveButton As System.Windows.Forms.Button
    Friend WithEvents RefreshButton As System.Windows.Forms.Button
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusMessage As System.Windows.Forms.ToolStripStatusLabel
End Class
