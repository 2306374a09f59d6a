' A dialog for editing a weekly quiet-hours schedule and a list of blacklisted users. The caller
' fills the public fields before showing the form. Load copies those fields into the radio
' buttons, the text box and a 7×24 grid. Clicking grid cells or column headers steps each cell
' through four codes. Accept writes the controls back into the same fields and closes with
' DialogResult OK.
Option Compare Text

Public Class QuietTimes
    ''' <summary>
    ''' Holds one code character per hour at index day*24 + hour, with Monday as day 0. It needs at
    ''' least 168 characters, because Load reads positions up to 167. Example: Wednesday 14:00 is
    ''' 2*24 + 14 = 62.
    ''' </summary>
    Public QuietPeriods As String
    ''' <summary>
    ''' The values 0 to 3 select the Disabled, Defer, Skip and Delete buttons in that order.
    ''' </summary>
    Public QuietPeriodAction As Integer
    Public BlackListedUsersAction As Integer
    ''' <summary>
    ''' This must not be Nothing before Load runs, because Load reads its Length.
    ''' </summary>
    Public BlackListedUsers() As String

    Private Sub QuietTimes_KeyUp(sender As Object, e As KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyData = Keys.F1 Then
            Help.ShowHelp(Me, My.Application.Info.DirectoryPath + "\Help.chm", HelpNavigator.TopicId, "116")
            e.Handled = True
        End If
    End Sub

    Private Sub QuietTimes_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        ' A value outside 0 to 2 leaves no blacklist button checked.
        Select Case BlackListedUsersAction
            Case 0
                BlackListDisabledButton.Checked = True
            Case 1
                BlackListSkipButton.Checked = True
            Case 2
                BlackListDeleteButton.Checked = True
        End Select

        ' Joins the names with semicolons and appends them to whatever text the box already holds.
        ' For example, {"ann","bob"} becomes "ann;bob".
        For X = 0 To BlackListedUsers.Length - 1
            If Not (X = 0) Then
                BlackListedUsersBox.Text &= ";"
            End If
            BlackListedUsersBox.Text &= BlackListedUsers(X)
        Next

        QuietGrid.ColumnHeadersDefaultCellStyle.Font = New Drawing.Font(QuietGrid.ColumnHeadersDefaultCellStyle.Font, FontStyle.Regular)
        QuietGrid.RowHeadersDefaultCellStyle.Font = New Drawing.Font(QuietGrid.RowHeadersDefaultCellStyle.Font, FontStyle.Regular)
        ' Adds one row per day. Load addresses 24 columns in each row, so the grid must have at
        ' least 24 columns.
        QuietGrid.Rows.Add(7)
        ' Clears the selection made by default so that no cell starts highlighted. This line
        ' assumes a selected cell exists.
        QuietGrid.SelectedCells(0).Selected = False

        Select Case QuietPeriodAction
            Case 0
                QuietDisabledButton.Checked = True
            Case 1
                QuietDeferButton.Checked = True
            Case 2
                QuietSkipButton.Checked = True
            Case 3
                QuietDeleteButton.Checked = True
        End Select

        For row = 0 To 6
            Select Case row
                Case 0
                    QuietGrid.Rows(row).HeaderCell.Value = "Mon"
                Case 1
                    QuietGrid.Rows(row).HeaderCell.Value = "Tue"
                Case 2
                    QuietGrid.Rows(row).HeaderCell.Value = "Wed"
                Case 3
                    QuietGrid.Rows(row).HeaderCell.Value = "Thu"
                Case 4
                    QuietGrid.Rows(row).HeaderCell.Value = "Fri"
                Case 5
                    QuietGrid.Rows(row).HeaderCell.Value = "Sat"
                Case 6
                    QuietGrid.Rows(row).HeaderCell.Value = "Sun"
            End Select

            For col = 0 To 23
                Dim pos As Integer = (row * 24) + col
                Dim b As String = QuietPeriods.Chars(pos)
                ' The Tag keeps the code, and Accept copies it back into the string.
                QuietGrid.Rows(row).Cells(col).Tag = b
                ' Code 1 marks minutes 0-29 of the hour, code 2 marks minutes 30-59, and code 3
                ' marks the whole hour. Any other character keeps its Tag but is given no colour.
                Select Case b
                    Case "0"
                        QuietGrid.Rows(row).Cells(col).Style.BackColor = Color.White
                        QuietGrid.Rows(row).Cells(col).ToolTipText = ""
                    Case "1"
                        QuietGrid.Rows(row).Cells(col).Style.BackColor = Color.Yellow
                        QuietGrid.Rows(row).Cells(col).ToolTipText = "0-29"
                    Case "2"
                        QuietGrid.Rows(row).Cells(col).Style.BackColor = Color.Orange
                        QuietGrid.Rows(row).Cells(col).ToolTipText = "30-59"
                    Case "3"
                        QuietGrid.Rows(row).Cells(col).Style.BackColor = Color.Red
                        QuietGrid.Rows(row).Cells(col).ToolTipText = "0-59"
                End Select
            Next col
        Next row
    End Sub

    Private Sub MyAcceptButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyAcceptButton.Click
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        ' Starting from the existing string keeps its length and leaves any characters past 167
        ' unchanged.
        Dim s As New Text.StringBuilder(QuietPeriods)
        ' If more than one button were checked, the last matching test would win.
        If BlackListDisabledButton.Checked Then
            BlackListedUsersAction = 0
        End If

        If BlackListSkipButton.Checked Then
            BlackListedUsersAction = 1
        End If

        If BlackListDeleteButton.Checked Then
            BlackListedUsersAction = 2
        End If

        ' An empty box gives an array with one empty string. Spaces around the names are kept.
        BlackListedUsers = BlackListedUsersBox.Text.Split(";"c)

        If QuietDisabledButton.Checked Then
            QuietPeriodAction = 0
        End If

        If QuietDeferButton.Checked Then
            QuietPeriodAction = 1
        End If

        If QuietSkipButton.Checked Then
            QuietPeriodAction = 2
        End If

        If QuietDeleteButton.Checked Then
            QuietPeriodAction = 3
        End If

        For row = 0 To 6
            For col = 0 To 23
                Dim pos As Integer = (row * 24) + col
                ' The Tag holds a one-character string, which converts implicitly to its Char.
                s.Chars(pos) = QuietGrid.Rows(row).Cells(col).Tag
            Next col
        Next row
        QuietPeriods = s.ToString()
        If Tracing Then MyTrace(TraceLevel.Info, QuietPeriods, 0)
        ' The fields change only on this path, so closing the form any other way leaves them as
        ' the caller set them.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub QuietGrid_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles QuietGrid.CellClick
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        ' Each selected cell advances one step. A drag-selection therefore cycles every selected
        ' cell together.
        For Each Cell As DataGridViewCell In QuietGrid.SelectedCells
            FormatCell(Cell)
            If Tracing Then MyTrace(TraceLevel.Info, "  cell row=" & Cell.RowIndex.ToString & ";col=" & Cell.ColumnIndex.ToString & ";tag=" + Cell.Tag, 0)
        Next
    End Sub
    ''' <summary>
    ''' Steps the Tag 0→1→2→3→0 and repaints the cell to match. A Tag outside these codes is left
    ''' unchanged. Deselecting the cell lets its new colour show.
    ''' </summary>
    Private Sub FormatCell(ByVal Cell As DataGridViewCell)
        Cell.Selected = False
        Select Case Cell.Tag
            Case "0"
                Cell.Tag = "1"
            Case "1"
                Cell.Tag = "2"
            Case "2"
                Cell.Tag = "3"
            Case "3"
                Cell.Tag = "0"
        End Select
        Select Case Cell.Tag
            Case "0"
                Cell.Style.BackColor = Color.White
                Cell.ToolTipText = ""
            Case "1"
                Cell.Style.BackColor = Color.Yellow
                Cell.ToolTipText = "0-29"
            Case "2"
                Cell.Style.BackColor = Color.Orange
                Cell.ToolTipText = "30-59"
            Case "3"
                Cell.Style.BackColor = Color.Red
                Cell.ToolTipText = "0-59"
        End Select
    End Sub

    Private Sub QuietGrid_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles QuietGrid.ColumnHeaderMouseClick
        ' Advances that hour in every day's row one step at a time, so cells that held different
        ' codes still differ afterwards.
        For row = 0 To QuietGrid.Rows.Count - 1
            FormatCell(QuietGrid.Rows(row).Cells(e.ColumnIndex))
        Next row
    End Sub
End Class
