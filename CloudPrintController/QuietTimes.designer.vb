<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QuietTimes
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(QuietTimes))
        Me.QuietGroup = New System.Windows.Forms.GroupBox()
        Me.QuietDeleteButton = New System.Windows.Forms.RadioButton()
        Me.QuietSkipButton = New System.Windows.Forms.RadioButton()
        Me.QuietDisabledButton = New System.Windows.Forms.RadioButton()
        Me.QuietGrid = New System.Windows.Forms.DataGridView()
        Me.hour0 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour7 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour8 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour9 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour10 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour11 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour12 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour13 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour14 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour15 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour16 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour17 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour18 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour19 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour20 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour21 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour22 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.hour23 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MyAcceptButton = New System.Windows.Forms.Button()
        Me.MyCancelButton = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.BlackListedUsersBox = New System.Windows.Forms.TextBox()
        Me.BlackListGroup = New System.Windows.Forms.GroupBox()
        Me.BlackListDeleteButton = New System.Windows.Forms.RadioButton()
        Me.BlackListSkipButton = New System.Windows.Forms.RadioButton()
        Me.BlackListDisabledButton = New System.Windows.Forms.RadioButton()
        Me.QuietDeferButton = New System.Windows.Forms.RadioButton()
        Me.QuietGroup.SuspendLayout()
        CType(Me.QuietGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BlackListGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'QuietGroup
        '
        Me.QuietGroup.Controls.Add(Me.QuietDeferButton)
        Me.QuietGroup.Controls.Add(Me.QuietDeleteButton)
        Me.QuietGroup.Controls.Add(Me.QuietSkipButton)
        Me.QuietGroup.Controls.Add(Me.QuietDisabledButton)
        Me.QuietGroup.Controls.Add(Me.QuietGrid)
        Me.QuietGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.QuietGroup.Location = New System.Drawing.Point(14, 92)
        Me.QuietGroup.Name = "QuietGroup"
        Me.QuietGroup.Size = New System.Drawing.Size(573, 228)
        Me.QuietGroup.TabIndex = 408
        Me.QuietGroup.TabStop = False
        Me.QuietGroup.Text = "Quiet Times"
        '
        'QuietDeleteButton
        '
        Me.QuietDeleteButton.AutoSize = True
        Me.QuietDeleteButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.QuietDeleteButton.Location = New System.Drawing.Point(376, 16)
        Me.QuietDeleteButton.Name = "QuietDeleteButton"
        Me.QuietDeleteButton.Size = New System.Drawing.Size(129, 17)
        Me.QuietDeleteButton.TabIndex = 8
        Me.QuietDeleteButton.TabStop = True
        Me.QuietDeleteButton.Text = "Delete Jobs from GCP"
        Me.ToolTip.SetToolTip(Me.QuietDeleteButton, "Delete Job from GCP.")
        Me.QuietDeleteButton.UseVisualStyleBackColor = True
        '
        'QuietSkipButton
        '
        Me.QuietSkipButton.AutoSize = True
        Me.QuietSkipButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.QuietSkipButton.Location = New System.Drawing.Point(223, 16)
        Me.QuietSkipButton.Name = "QuietSkipButton"
        Me.QuietSkipButton.Size = New System.Drawing.Size(118, 17)
        Me.QuietSkipButton.TabIndex = 7
        Me.QuietSkipButton.TabStop = True
        Me.QuietSkipButton.Text = "Skip Jobs with Error"
        Me.ToolTip.SetToolTip(Me.QuietSkipButton, "Skip Job.")
        Me.QuietSkipButton.UseVisualStyleBackColor = True
        '
        'QuietDisabledButton
        '
        Me.QuietDisabledButton.AutoSize = True
        Me.QuietDisabledButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.QuietDisabledButton.Location = New System.Drawing.Point(12, 16)
        Me.QuietDisabledButton.Name = "QuietDisabledButton"
        Me.QuietDisabledButton.Size = New System.Drawing.Size(66, 17)
        Me.QuietDisabledButton.TabIndex = 5
        Me.QuietDisabledButton.TabStop = True
        Me.QuietDisabledButton.Text = "Disabled"
        Me.ToolTip.SetToolTip(Me.QuietDisabledButton, "Turn off Quiet Times.")
        Me.QuietDisabledButton.UseVisualStyleBackColor = True
        '
        'QuietGrid
        '
        Me.QuietGrid.AllowUserToAddRows = False
        Me.QuietGrid.AllowUserToDeleteRows = False
        Me.QuietGrid.AllowUserToResizeColumns = False
        Me.QuietGrid.AllowUserToResizeRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.QuietGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.QuietGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.QuietGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.hour0, Me.hour1, Me.hour2, Me.hour3, Me.hour4, Me.hour5, Me.hour6, Me.hour7, Me.hour8, Me.hour9, Me.hour10, Me.hour11, Me.hour12, Me.hour13, Me.hour14, Me.hour15, Me.hour16, Me.hour17, Me.hour18, Me.hour19, Me.hour20, Me.hour21, Me.hour22, Me.hour23})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.QuietGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.QuietGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.QuietGrid.Location = New System.Drawing.Point(6, 39)
        Me.QuietGrid.MultiSelect = False
        Me.QuietGrid.Name = "QuietGrid"
        Me.QuietGrid.ReadOnly = True
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.QuietGrid.RowHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.QuietGrid.RowHeadersWidth = 66
        Me.QuietGrid.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
        Me.QuietGrid.ScrollBars = System.Windows.Forms.ScrollBars.None
        Me.QuietGrid.ShowEditingIcon = False
        Me.QuietGrid.ShowRowErrors = False
        Me.QuietGrid.Size = New System.Drawing.Size(561, 180)
        Me.QuietGrid.TabIndex = 9
        '
        'hour0
        '
        Me.hour0.HeaderText = "0"
        Me.hour0.Name = "hour0"
        Me.hour0.ReadOnly = True
        Me.hour0.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour0.Width = 20
        '
        'hour1
        '
        Me.hour1.HeaderText = "1"
        Me.hour1.Name = "hour1"
        Me.hour1.ReadOnly = True
        Me.hour1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour1.Width = 20
        '
        'hour2
        '
        Me.hour2.HeaderText = "2"
        Me.hour2.Name = "hour2"
        Me.hour2.ReadOnly = True
        Me.hour2.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour2.Width = 20
        '
        'hour3
        '
        Me.hour3.HeaderText = "3"
        Me.hour3.Name = "hour3"
        Me.hour3.ReadOnly = True
        Me.hour3.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour3.Width = 20
        '
        'hour4
        '
        Me.hour4.HeaderText = "4"
        Me.hour4.Name = "hour4"
        Me.hour4.ReadOnly = True
        Me.hour4.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour4.Width = 20
        '
        'hour5
        '
        Me.hour5.HeaderText = "5"
        Me.hour5.Name = "hour5"
        Me.hour5.ReadOnly = True
        Me.hour5.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour5.Width = 20
        '
        'hour6
        '
        Me.hour6.HeaderText = "6"
        Me.hour6.Name = "hour6"
        Me.hour6.ReadOnly = True
        Me.hour6.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour6.Width = 20
        '
        'hour7
        '
        Me.hour7.HeaderText = "7"
        Me.hour7.Name = "hour7"
        Me.hour7.ReadOnly = True
        Me.hour7.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour7.Width = 20
        '
        'hour8
        '
        Me.hour8.HeaderText = "8"
        Me.hour8.Name = "hour8"
        Me.hour8.ReadOnly = True
        Me.hour8.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour8.Width = 20
        '
        'hour9
        '
        Me.hour9.HeaderText = "9"
        Me.hour9.Name = "hour9"
        Me.hour9.ReadOnly = True
        Me.hour9.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour9.Width = 20
        '
        'hour10
        '
        Me.hour10.HeaderText = "10"
        Me.hour10.Name = "hour10"
        Me.hour10.ReadOnly = True
        Me.hour10.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour10.Width = 21
        '
        'hour11
        '
        Me.hour11.HeaderText = "11"
        Me.hour11.Name = "hour11"
        Me.hour11.ReadOnly = True
        Me.hour11.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour11.Width = 21
        '
        'hour12
        '
        Me.hour12.HeaderText = "12"
        Me.hour12.Name = "hour12"
        Me.hour12.ReadOnly = True
        Me.hour12.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour12.Width = 21
        '
        'hour13
        '
        Me.hour13.HeaderText = "13"
        Me.hour13.Name = "hour13"
        Me.hour13.ReadOnly = True
        Me.hour13.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour13.Width = 21
        '
        'hour14
        '
        Me.hour14.HeaderText = "14"
        Me.hour14.Name = "hour14"
        Me.hour14.ReadOnly = True
        Me.hour14.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour14.Width = 21
        '
        'hour15
        '
        Me.hour15.HeaderText = "15"
        Me.hour15.Name = "hour15"
        Me.hour15.ReadOnly = True
        Me.hour15.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour15.Width = 21
        '
        'hour16
        '
        Me.hour16.HeaderText = "16"
        Me.hour16.Name = "hour16"
        Me.hour16.ReadOnly = True
        Me.hour16.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour16.Width = 21
        '
        'hour17
        '
        Me.hour17.HeaderText = "17"
        Me.hour17.Name = "hour17"
        Me.hour17.ReadOnly = True
        Me.hour17.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour17.Width = 21
        '
        'hour18
        '
        Me.hour18.HeaderText = "18"
        Me.hour18.Name = "hour18"
        Me.hour18.ReadOnly = True
        Me.hour18.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour18.Width = 21
        '
        'hour19
        '
        Me.hour19.HeaderText = "19"
        Me.hour19.Name = "hour19"
        Me.hour19.ReadOnly = True
        Me.hour19.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour19.Width = 21
        '
        'hour20
        '
        Me.hour20.HeaderText = "20"
        Me.hour20.Name = "hour20"
        Me.hour20.ReadOnly = True
        Me.hour20.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour20.Width = 21
        '
        'hour21
        '
        Me.hour21.HeaderText = "21"
        Me.hour21.Name = "hour21"
        Me.hour21.ReadOnly = True
        Me.hour21.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour21.Width = 21
        '
        'hour22
        '
        Me.hour22.HeaderText = "22"
        Me.hour22.Name = "hour22"
        Me.hour22.ReadOnly = True
        Me.hour22.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour22.Width = 21
        '
        'hour23
        '
        Me.hour23.HeaderText = "23"
        Me.hour23.Name = "hour23"
        Me.hour23.ReadOnly = True
        Me.hour23.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.hour23.Width = 21
        '
        'MyAcceptButton
        '
        Me.MyAcceptButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.MyAcceptButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MyAcceptButton.Location = New System.Drawing.Point(195, 326)
        Me.MyAcceptButton.Name = "MyAcceptButton"
        Me.MyAcceptButton.Size = New System.Drawing.Size(65, 23)
        Me.MyAcceptButton.TabIndex = 901
        Me.MyAcceptButton.Text = "Accept"
        Me.ToolTip.SetToolTip(Me.MyAcceptButton, "Accept Changes.")
        Me.MyAcceptButton.UseVisualStyleBackColor = True
        '
        'MyCancelButton
        '
        Me.MyCancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MyCancelButton.CausesValidation = False
        Me.MyCancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.MyCancelButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MyCancelButton.Location = New System.Drawing.Point(346, 326)
        Me.MyCancelButton.Name = "MyCancelButton"
        Me.MyCancelButton.Size = New System.Drawing.Size(68, 23)
        Me.MyCancelButton.TabIndex = 902
        Me.MyCancelButton.Text = "Cancel"
        Me.ToolTip.SetToolTip(Me.MyCancelButton, "Cancel Changes.")
        Me.MyCancelButton.UseVisualStyleBackColor = True
        '
        'BlackListedUsersBox
        '
        Me.BlackListedUsersBox.Location = New System.Drawing.Point(12, 42)
        Me.BlackListedUsersBox.Name = "BlackListedUsersBox"
        Me.BlackListedUsersBox.Size = New System.Drawing.Size(550, 20)
        Me.BlackListedUsersBox.TabIndex = 4
        Me.ToolTip.SetToolTip(Me.BlackListedUsersBox, "Google Logins not allowed to print.")
        '
        'BlackListGroup
        '
        Me.BlackListGroup.Controls.Add(Me.BlackListedUsersBox)
        Me.BlackListGroup.Controls.Add(Me.BlackListDeleteButton)
        Me.BlackListGroup.Controls.Add(Me.BlackListSkipButton)
        Me.BlackListGroup.Controls.Add(Me.BlackListDisabledButton)
        Me.BlackListGroup.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BlackListGroup.Location = New System.Drawing.Point(14, 12)
        Me.BlackListGroup.Name = "BlackListGroup"
        Me.BlackListGroup.Size = New System.Drawing.Size(573, 74)
        Me.BlackListGroup.TabIndex = 903
        Me.BlackListGroup.TabStop = False
        Me.BlackListGroup.Text = "Black Listed Users"
        '
        'BlackListDeleteButton
        '
        Me.BlackListDeleteButton.AutoSize = True
        Me.BlackListDeleteButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BlackListDeleteButton.Location = New System.Drawing.Point(376, 19)
        Me.BlackListDeleteButton.Name = "BlackListDeleteButton"
        Me.BlackListDeleteButton.Size = New System.Drawing.Size(129, 17)
        Me.BlackListDeleteButton.TabIndex = 3
        Me.BlackListDeleteButton.TabStop = True
        Me.BlackListDeleteButton.Text = "Delete Jobs from GCP"
        Me.ToolTip.SetToolTip(Me.BlackListDeleteButton, "Delete Job from GCP.")
        Me.BlackListDeleteButton.UseVisualStyleBackColor = True
        '
        'BlackListSkipButton
        '
        Me.BlackListSkipButton.AutoSize = True
        Me.BlackListSkipButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BlackListSkipButton.Location = New System.Drawing.Point(223, 19)
        Me.BlackListSkipButton.Name = "BlackListSkipButton"
        Me.BlackListSkipButton.Size = New System.Drawing.Size(118, 17)
        Me.BlackListSkipButton.TabIndex = 2
        Me.BlackListSkipButton.TabStop = True
        Me.BlackListSkipButton.Text = "Skip Jobs with Error"
        Me.ToolTip.SetToolTip(Me.BlackListSkipButton, "Skip Job.")
        Me.BlackListSkipButton.UseVisualStyleBackColor = True
        '
        'BlackListDisabledButton
        '
        Me.BlackListDisabledButton.AutoSize = True
        Me.BlackListDisabledButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BlackListDisabledButton.Location = New System.Drawing.Point(113, 19)
        Me.BlackListDisabledButton.Name = "BlackListDisabledButton"
        Me.BlackListDisabledButton.Size = New System.Drawing.Size(66, 17)
        Me.BlackListDisabledButton.TabIndex = 1
        Me.BlackListDisabledButton.TabStop = True
        Me.BlackListDisabledButton.Text = "Disabled"
        Me.ToolTip.SetToolTip(Me.BlackListDisabledButton, "Turn off Black List.")
        Me.BlackListDisabledButton.UseVisualStyleBackColor = True
        '
        'QuietDeferButton
        '
        Me.QuietDeferButton.AutoSize = True
        Me.QuietDeferButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.QuietDeferButton.Location = New System.Drawing.Point(113, 16)
        Me.QuietDeferButton.Name = "QuietDeferButton"
        Me.QuietDeferButton.Size = New System.Drawing.Size(76, 17)
        Me.QuietDeferButton.TabIndex = 6
        Me.QuietDeferButton.TabStop = True
        Me.QuietDeferButton.Text = "Defer Jobs"
        Me.ToolTip.SetToolTip(Me.QuietDeferButton, "Defer Jobs until Quiet Time is over.")
        Me.QuietDeferButton.UseVisualStyleBackColor = True
        '
        'QuietTimes
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(599, 361)
        Me.Controls.Add(Me.BlackListGroup)
        Me.Controls.Add(Me.MyCancelButton)
        Me.Controls.Add(Me.MyAcceptButton)
        Me.Controls.Add(Me.QuietGroup)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "QuietTimes"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Quiet Times"
        Me.TopMost = True
        Me.QuietGroup.ResumeLayout(False)
        Me.QuietGroup.PerformLayout()
        CType(Me.QuietGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BlackListGroup.ResumeLayout(False)
        Me.BlackListGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents QuietGroup As System.Windows.Forms.GroupBox
    Friend WithEvents QuietGrid As System.Windows.Forms.DataGridView
    Friend WithEvents MyAcceptButton As System.Windows.Forms.Button
    Friend WithEvents MyCancelButton As System.Windows.Forms.Button
    Friend WithEvents ToolTip As ToolTip
    Friend WithEvents QuietDeleteButton As RadioButton
    Friend WithEvents QuietSkipButton As RadioButton
    Friend WithEvents QuietDisabledButton As RadioButton
    Friend WithEvents BlackListGroup As GroupBox
    Friend WithEvents BlackListedUsersBox As TextBox
    Friend WithEvents BlackListDeleteButton As RadioButton
    Friend WithEvents BlackListSkipButton As RadioButton
    Friend WithEvents BlackListDisabledButton As RadioButton
    Friend WithEvents hour0 As DataGridViewTextBoxColumn
    Friend WithEvents hour1 As DataGridViewTextBoxColumn
    Friend WithEvents hour2 As DataGridViewTextBoxColumn
    Friend WithEvents hour3 As DataGridViewTextBoxColumn
    Friend WithEvents hour4 As DataGridViewTextBoxColumn
    Friend WithEvents hour5 As DataGridViewTextBoxColumn
    Friend WithEvents hour6 As DataGridViewTextBoxColumn
    Friend WithEvents hour7 As DataGridViewTextBoxColumn
    Friend WithEvents hour8 As DataGridViewTextBoxColumn
    Friend WithEvents hour9 As DataGridViewTextBoxColumn
    Friend WithEvents hour10 As DataGridViewTextBoxColumn
    Friend WithEvents hour11 As DataGridViewTextBoxColumn
    Friend WithEvents hour12 As DataGridViewTextBoxColumn
    Friend WithEvents hour13 As DataGridViewTextBoxColumn
    Friend WithEvents hour14 As DataGridViewTextBoxColumn
    Friend WithEvents hour15 As DataGridViewTextBoxColumn
    Friend WithEvents hour16 As DataGridViewTextBoxColumn
    Friend WithEvents hour17 As DataGridViewTextBoxColumn
    Friend WithEvents hour18 As DataGridViewTextBoxColumn
    Friend WithEvents hour19 As DataGridViewTextBoxColumn
    Friend WithEvents hour20 As DataGridViewTextBoxColumn
    Friend WithEvents hour21 As DataGridViewTextBoxColumn
    Friend WithEvents hour22 As DataGridViewTextBoxColumn
    Friend WithEvents hour23 As DataGridViewTextBoxColumn
    Friend WithEvents QuietDeferButton As RadioButton
End Class
