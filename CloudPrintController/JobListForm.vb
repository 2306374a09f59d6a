' Lists the print jobs of one printer in a ListView, either its cloud jobs or a local held,
' archived-downloaded, archived-submitted or saved list, and lets the user delete, reprint,
' release, resubmit or open them. GetJobList sends a PrinterJobList request through
' MainForm.SendCommand and returns at once. The results come back later through three public
' callbacks: JobListPrinter with the printer details, JobListItem once per job, and JobListReady
' at the end, which turns on sorting. Each callback may be called from another thread and
' re-invokes itself on the UI thread. Each menu action sends one "job" command per selected row,
' waits three seconds and fetches the list again. Option Compare Text makes the status checks and
' Select Case on status text below case-insensitive.
Option Compare Text
Imports Microsoft.Win32
Imports System.Environment
Public Class JobListForm
    ''' <summary>
    ''' True while the form is being laid out, so Form_Move and Form_Resize don't write the registry
    ''' before LocateScreen has placed the window. It is cleared at the end of Load and set again in
    ''' FormClosed, so the same form instance behaves the same way each time it is shown.
    ''' </summary>
    Dim FormLoad = True
    ''' <summary>
    ''' Set by the caller before showing the form, and sent with every list and job command.
    ''' </summary>
    Public PrinterId As String
    ''' <summary>
    ''' The caller sets these mode flags before Show. Every branch tests them in the same order
    ''' (held, archived downloaded, archived submitted, saved), so the first true flag wins. With
    ''' all of them false the form shows the cloud job list.
    ''' </summary>
    Public HeldJobs As Boolean
    Public ArchivedDownloadedJobs As Boolean
    Public ArchivedSubmittedJobs As Boolean
    Public SavedJobs As Boolean
    ''' <summary>
    ''' The delegate types let each public callback wrap itself and be passed to Me.Invoke when
    ''' JobList.InvokeRequired reports a non-UI thread.
    ''' </summary>
    Public Delegate Sub _JobListPrinter(Message As String)
    Public Delegate Sub _JobListItem(Message As String)
    Public Delegate Sub _JobListClose()
    Public Delegate Sub _JobListReady()
    ''' <summary>
    ''' Orders rows by their Tag string, which JobListItem sets to field 1 of the job message.
    ''' JobListReady installs it.
    ''' </summary>
    Public Class TagComparer
        Implements IComparer
        ''' <summary>
        ''' Reads the direction from the owning ListView's Sorting property instead of storing its
        ''' own. With Sorting = Descending, x tagged "b" and y tagged "a" runs Compare("a","b") =
        ''' -1, so x is placed first.
        ''' </summary>
        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
            'by Tag value in ascending order
            If CType(x, ListViewItem).ListView.Sorting = SortOrder.Ascending Then
                Return String.Compare(CType(x, ListViewItem).Tag, CType(y, ListViewItem).Tag)
            Else
                Return String.Compare(CType(y, ListViewItem).Tag, CType(x, ListViewItem).Tag)
            End If
            'switching x and y changes the order from ascending to descending
        End Function
    End Class

    ''' <summary>
    ''' Chooses which SmallImageList image SetStatusMessage puts next to the status text.
    ''' </summary>
    Private Enum StatusMessageType
        Clear
        Ok
        Info
        Warning
        [Error]
        Processing
    End Enum

    ''' <summary>
    ''' Clears the rows so a reopened form does not show stale jobs before the new fetch, and
    ''' restores FormLoad so the next Load does not save its placement to the registry.
    ''' </summary>
    Private Sub JobListForm_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        JobList.Items.Clear()
        FormLoad = True
    End Sub

    ''' <summary>
    ''' Column widths and order are saved under the form's name, the same key SetColumns reads in
    ''' Load.
    ''' </summary>
    Private Sub JobListForm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        SaveColumns(Me.Name, JobList)
    End Sub

    Private Sub JobListForm_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' Opens Help.chm from the application folder at topic id "70". Marking the key handled
        ' stops further processing of it.
        If e.KeyData = Keys.F1 Then
            Help.ShowHelp(Me, My.Application.Info.DirectoryPath & "\Help.chm", HelpNavigator.TopicId, "70")
            e.Handled = True
        End If

    End Sub

    ''' <summary>
    ''' The layout is restored while FormLoad is still True, so the Move and Resize events this
    ''' triggers don't overwrite the saved values.
    ''' </summary>
    Private Sub JobListForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        If Tracing Then MyTrace(TraceLevel.Info)
        LocateScreen("JobListWindow", Me)
        FixColumns(JobList)
        SetColumns(Me.Name, JobList)
        FormLoad = False
        ' The flags pick the window caption and group title. The View menu entry is shown only for
        ' the local lists, whose rows the double-click handler can open.
        If HeldJobs Then
            Me.Text = "Cloud Print Held Jobs List"
            GroupBox2.Text = "Held Print Jobs"
            JobContextMenuView.Visible = True
        ElseIf ArchivedDownloadedJobs Then
            Me.Text = "Cloud Print Archived Downloaded Jobs List"
            GroupBox2.Text = "Archived Downloaded Print Jobs"
            JobContextMenuView.Visible = True
        ElseIf ArchivedSubmittedJobs Then
            Me.Text = "Cloud Print Archived Submitted Jobs List"
            GroupBox2.Text = "Archived Submitted Print Jobs"
            JobContextMenuView.Visible = True
        ElseIf SavedJobs Then
            Me.Text = "Cloud Print Saved Jobs List"
            GroupBox2.Text = "Saved Print Jobs"
            JobContextMenuView.Visible = True
        Else
            Me.Text = "Cloud Print Google Jobs List"
            GroupBox2.Text = "Google Print Jobs"
            JobContextMenuView.Visible = False
        End If
        ' Empties the printer detail boxes so details from a previous showing stay blank until
        ' JobListPrinter fills them.
        PrinterNameBox.Text = ""
        PrinterTypeBox.Text = ""
        PrinterDescBox.Text = ""
        PrinterLocnBox.Text = ""
        DisplayNameBox.Text = ""
        GetJobList()

    End Sub

    ''' <summary>
    ''' Starts an asynchronous fetch. The rows are filled later by JobListItem, and the sorter comes
    ''' back in JobListReady.
    ''' </summary>
    Private Sub GetJobList()
        If Tracing Then MyTrace(TraceLevel.Info)
        JobCountBox.Text = ""
        JobList.Items.Clear()
        ' Removing the comparer keeps rows that arrive during the fetch from being ordered by Tag.
        ' JobListReady installs a new TagComparer when the list is complete.
        JobList.ListViewItemSorter = Nothing
        ' The list kind is sent as a suffix joined to the printer id with "+", for example
        ' "+held". The cloud list sends the bare id.
        If HeldJobs Then
            MainForm.SendCommand("PrinterJobList" & CmdSep & PrinterId & "+held")
            SetStatusMessage(StatusMessageType.Processing, "Getting Printer Held Jobs List...please wait.")
        ElseIf ArchivedDownloadedJobs Then
            MainForm.SendCommand("PrinterJobList" & CmdSep & PrinterId & "+arcdl")
            SetStatusMessage(StatusMessageType.Processing, "Getting Printer Archived Jobs List...please wait.")
        ElseIf ArchivedSubmittedJobs Then
            MainForm.SendCommand("PrinterJobList" & CmdSep & PrinterId & "+arcsub")
            SetStatusMessage(StatusMessageType.Processing, "Getting Printer Archived Jobs List...please wait.")
        ElseIf SavedJobs Then
            MainForm.SendCommand("PrinterJobList" & CmdSep & PrinterId & "+saved")
            SetStatusMessage(StatusMessageType.Processing, "Getting Printer Saved Jobs List...please wait.")
        Else
            MainForm.SendCommand("PrinterJobList" & CmdSep & PrinterId)
            SetStatusMessage(StatusMessageType.Processing, "Getting Printer Job List from Google Cloud Print...please wait.")
        End If
    End Sub

    ''' <summary>
    ''' Lets another thread close the form. The call is re-run on the UI thread when needed, because
    ''' Close must run there.
    ''' </summary>
    Public Sub JobListClose()
        Dim MyDele As _JobListClose

        If JobList.InvokeRequired Then
            MyDele = New _JobListClose(AddressOf JobListClose)
            Me.Invoke(MyDele)
        Else
            If Tracing Then MyTrace(TraceLevel.Info)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Shows the printer header sent back for a list request. The message must split into at least
    ''' eight CmdSep fields. Fields 1–4 fill name, type, description and location, 6 fills the
    ''' display name and 7 the job count; fields 0 and 5 are not shown.
    ''' </summary>
    Public Sub JobListPrinter(Message As String)
        Dim MyDele As _JobListPrinter

        If JobList.InvokeRequired Then
            MyDele = New _JobListPrinter(AddressOf JobListPrinter)
            Me.Invoke(MyDele, New Object() {Message})
        Else
            If Tracing Then MyTrace(TraceLevel.Info, Message)
            Dim P As String() = Message.Split(CmdSep)
            PrinterNameBox.Text = P(1)
            PrinterTypeBox.Text = P(2)
            PrinterDescBox.Text = P(3)
            PrinterLocnBox.Text = P(4)
            DisplayNameBox.Text = P(6)
            JobCountBox.Text = P(7)
            ' Repaints and pumps messages so the header appears while job rows are still arriving.
            Refresh()
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Adds one row for each job message. Needed fields: 1 tag, 2 title, 3 raw status, 4 content
    ''' type, 5 created, 6 updated, 7 message, 8 owner id, so at least nine fields.
    ''' </summary>
    Public Sub JobListItem(Message As String)
        Dim MyDele As _JobListItem
        Dim Status As String = ""
        Dim Color As Color
        Dim S() As String
        Dim SS As ListViewItem.ListViewSubItem

        If JobList.InvokeRequired Then
            MyDele = New _JobListItem(AddressOf JobListItem)
            ' Any exception from marshalling to the UI thread is swallowed, so that job row is
            ' silently lost.
            Try
                Me.Invoke(MyDele, New Object() {Message})
            Catch
            End Try
        Else
            If Tracing Then MyTrace(TraceLevel.Info, Message)
            S = Message.Split(CmdSep)
            ' The file icon comes from the part after "/" in the content type, so
            ' "application/pdf" gives "pdf". A type with no "/" falls back to "txt".
            Dim Ext As String() = S(4).Split("/")
            Dim Type As String
            If Ext.Length > 1 Then
                Type = Ext(1)
            Else
                Type = "txt"
            End If
            ' Every row is added under the same key "title", so rows can't be told apart by key.
            ' The handlers find a job through its Tag.
            Dim LvI As ListViewItem = JobList.Items.Add("title", S(2), SetFileIcon(Type, JobList))
            ' The Tag holds at least two ";"-separated parts. Each handler reads the job id from
            ' part 1, and TagComparer sorts on the whole string.
            LvI.Tag = S(1)
            ' The raw status is mapped to the display words that JobContextMenu_Opening and the
            ' handlers test, such as "DONE" to "Printed". An unknown status is shown as sent, in
            ' black, and enables no status-specific menu item. "QUEUED" and "SUBMITTED" both
            ' become "Waiting".
            Select Case S(3)
                Case "DONE"
                    Status = "Printed"
                    Color = Drawing.Color.Green
                Case "SAVED"
                    Status = "Saved"
                    Color = Drawing.Color.Black
                Case "ERROR"
                    Status = "Error"
                    Color = Drawing.Color.Red
                Case "QUEUED", "SUBMITTED"
                    Status = "Waiting"
                    Color = Drawing.Color.Orange
                Case "HELD"
                    Status = "Held"
                    Color = Drawing.Color.Orange
                Case "IN_PROGRESS"
                    Status = "Printing"
                    Color = Drawing.Color.Blue
                Case "EXPIRED"
                    Status = "Expired"
                    Color = Drawing.Color.DarkGray
                Case "ARCHIVED"
                    Status = "Archived"
                    Color = Drawing.Color.Black
                Case Else
                    Status = S(3)
                    Color = Drawing.Color.Black
            End Select
            SS = LvI.SubItems.Add(Status)
            ' Without this, the row's style would override the per-subitem ForeColor and the
            ' status colour would not show.
            LvI.UseItemStyleForSubItems = False
            SS.ForeColor = Color
            SS.Name = "status"
            SS = LvI.SubItems.Add(S(4))
            SS.Name = "type"
            SS = LvI.SubItems.Add(S(5))
            SS.Name = "created"
            SS = LvI.SubItems.Add(S(6))
            SS.Name = "updated"
            ' Owner id is added before the message, so the column order differs from the field
            ' order. The subitem names, not positions, are what the rest of the form looks up.
            SS = LvI.SubItems.Add(S(8))
            SS.Name = "ownerid"
            SS = LvI.SubItems.Add(S(7))
            SS.Name = "message"
        End If
    End Sub

    ''' <summary>
    ''' Called once the last job row has arrived. Setting the sorter after Sorting makes the
    ''' ListView sort all rows once, newest Tag first given the descending order.
    ''' </summary>
    Public Sub JobListReady()
        Dim MyDele As _JobListReady

        If JobList.InvokeRequired Then
            MyDele = New _JobListReady(AddressOf JobListReady)
            Me.Invoke(MyDele)
        Else
            If Tracing Then MyTrace(TraceLevel.Info)
            JobList.Sorting = SortOrder.Descending
            JobList.ListViewItemSorter = New TagComparer()
            SetStatusMessage(StatusMessageType.Info, "Done.")
        End If
    End Sub

    ''' <summary>
    ''' Each click advances one step around a cycle: Details → Tile → LargeIcon → SmallIcon → List →
    ''' Details. The tooltip names the view just chosen.
    ''' </summary>
    Private Sub ListFormatButton_Click(sender As System.Object, e As System.EventArgs) Handles ListFormatButton.Click
        If Tracing Then MyTrace(TraceLevel.Info)
        If JobList.View = View.Details Then
            JobList.View = View.Tile
            ToolTip.SetToolTip(ListFormatButton, "Tile")
        ElseIf JobList.View = View.LargeIcon Then
            JobList.View = View.SmallIcon
            ToolTip.SetToolTip(ListFormatButton, "Small Icon")
        ElseIf JobList.View = View.List Then
            JobList.View = View.Details
            ToolTip.SetToolTip(ListFormatButton, "Details")
        ElseIf JobList.View = View.SmallIcon Then
            JobList.View = View.List
            ToolTip.SetToolTip(ListFormatButton, "List")
        ElseIf JobList.View = View.Tile Then
            JobList.View = View.LargeIcon
            ToolTip.SetToolTip(ListFormatButton, "Large Icon")
        End If

    End Sub

    ''' <summary>
    ''' The Clear type removes the icon but still sets the text, so Clear with an empty message
    ''' blanks the label.
    ''' </summary>
    Private Sub SetStatusMessage(MessageType As StatusMessageType, Message As String)
        If Tracing Then MyTrace(TraceLevel.Info, Message)
        Select Case MessageType
            Case StatusMessageType.Info
                StatusMessage.Image = SmallImageList.Images("info")
            Case StatusMessageType.Warning
                StatusMessage.Image = SmallImageList.Images("warning")
            Case StatusMessageType.Error
                StatusMessage.Image = SmallImageList.Images("error")
            Case StatusMessageType.Ok
                StatusMessage.Image = SmallImageList.Images("ok")
            Case StatusMessageType.Processing
                StatusMessage.Image = SmallImageList.Images("gear3")
            Case StatusMessageType.Clear
                StatusMessage.Image = Nothing
        End Select
        StatusMessage.Text = Message
    End Sub

    ''' <summary>
    ''' The menu state is set from the first selected row only, but the click handlers act on every
    ''' selected row. Opening is cancelled when nothing is selected, so the handlers can rely on a
    ''' selection when started from the menu.
    ''' </summary>
    Private Sub JobContextMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles JobContextMenu.Opening
        Dim Lvi As ListViewItem, Status As String
        If Tracing Then MyTrace(TraceLevel.Info)
        If JobList.SelectedItems.Count = 0 Then
            e.Cancel = True
        Else
            Lvi = JobList.SelectedItems(0)
            JobContextMenuReprint.Enabled = False
            JobContextMenuReprint.Visible = True
            ' Visibility depends on the list mode and enabled state on the job status. Reprint is
            ' hidden for held, archived-submitted and saved lists. Release appears only in the
            ' held list, and ReSubmit only in the archived-submitted list.
            If HeldJobs Or ArchivedSubmittedJobs Or SavedJobs Then
                JobContextMenuReprint.Visible = False
            End If
            JobContextMenuDelete.Enabled = False
            JobContextMenuRelease.Enabled = False
            JobContextMenuRelease.Visible = False
            JobContextMenuReSubmit.Enabled = False
            JobContextMenuReSubmit.Visible = False
            If HeldJobs Then
                JobContextMenuRelease.Visible = True
            End If
            If ArchivedSubmittedJobs Then
                JobContextMenuReSubmit.Visible = True
            End If
            Status = Lvi.SubItems("status").Text
            If Status = "Printed" Or Status = "Saved" Then
                ' A printed job may be printed again, as the Reprint handler allows.
                If Status = "Printed" Then JobContextMenuReprint.Enabled = True
                JobContextMenuDelete.Enabled = True
            ElseIf Status = "Error" Then
                JobContextMenuReprint.Enabled = True
                JobContextMenuDelete.Enabled = True
            ElseIf Status = "Waiting" Then
                JobContextMenuDelete.Enabled = True
            ElseIf Status = "Held" Then
                JobContextMenuDelete.Enabled = True
                JobContextMenuRelease.Enabled = True
            ElseIf Status = "Archived" Then
                ' An archived row means reprint in the archived-downloaded list and resubmit
                ' otherwise. Either way it can be deleted.
                If ArchivedDownloadedJobs Then
                    JobContextMenuReprint.Enabled = True
                    JobContextMenuDelete.Enabled = True
                Else
                    JobContextMenuDelete.Enabled = True
                    JobContextMenuReSubmit.Enabled = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The command action depends on the list mode, for example "deleteheld" or "deletearcsub".
    ''' Every selected row gets a command, whatever its status.
    ''' </summary>
    Private Sub JobContextMenuDelete_Click(sender As System.Object, e As System.EventArgs) Handles JobContextMenuDelete.Click
        Dim jobid As String
        Dim item As ListViewItem
        If Tracing Then MyTrace(TraceLevel.Info)
        SetStatusMessage(StatusMessageType.Info, "Submitting Delete Request...please wait.")
        ' Lets the status label repaint before the loop and the three-second wait block the UI
        ' thread.
        Application.DoEvents()
        For Each item In JobList.SelectedItems
            jobid = (CStr(item.Tag)).Split(";")(1)
            If Tracing Then MyTrace(TraceLevel.Info, jobid)
            If HeldJobs Then
                MainForm.SendCommand("job" & CmdSep & PrinterId & CmdSep & jobid & CmdSep & "deleteheld")
            ElseIf SavedJobs Then
                MainForm.SendCommand("job" & CmdSep & PrinterId & CmdSep & jobid & CmdSep & "deletesaved")
            ElseIf ArchivedDownloadedJobs Then
                MainForm.SendCommand("job" & CmdSep & PrinterId & CmdSep & jobid & CmdSep & "deletearcdl")
            ElseIf ArchivedSubmittedJobs Then
                MainForm.SendCommand("job" & CmdSep & PrinterId & CmdSep & jobid & CmdSep & "deletearcsub")
            Else
                ' In the cloud list a row shown as "Printing" is skipped, while the other selected
                ' rows are still deleted.
                If Not item.SubItems("status").Text = "Printing" Then
                    MainForm.SendCommand("job" & CmdSep & PrinterId & CmdSep & jobid & CmdSep & "delete")
                End If
            End If
        Next
        ' Blocks the UI thread for three seconds before the list is requested again, so the
        ' refresh comes after the commands were sent.
        Threading.Thread.Sleep(3000)
        JobList.SelectedItems.Clear()
        GetJobList()
    End Sub

    Private Sub JobContextMenuReprint_Click(sender As System.Object, e As System.EventArgs) Handles JobContextMenuReprint.Click
        Dim Lvi As ListViewItem
        Dim jobid As String
        Dim Poll As Boolean

        If Tracing Then MyTrace(TraceLevel.Info)
        SetStatusMessage(StatusMessageType.Info, "Submitting Reprint Request..please wait")
        Application.DoEvents()
        For Each Lvi In JobList.SelectedItems
            ' Printed and Error rows get "reprint", and Archived rows get "reprintarcdl". Other
            ' selected rows are skipped.
            If Lvi.SubItems("status").Text = "Printed" Or Lvi.SubItems("status").Text = "Error" Then
                jobid = (CStr(Lvi.Tag)).Split(";")(1)
                If Tracing Then MyTrace(TraceLevel.Info, jobid)
                MainForm.SendCommand("job" & CmdSep & PrinterId & CmdSep & jobid & CmdSep & "reprint")
                Poll = True
            End If
            If Lvi.SubItems("status").Text = "Archived" Then
                jobid = (CStr(Lvi.Tag)).Split(";")(1)
                If Tracing Then MyTrace(TraceLevel.Info, jobid)
                MainForm.SendCommand("job" & CmdSep & PrinterId & CmdSep & jobid & CmdSep & "reprintarcdl")
                Poll = True
            End If
        Next
        ' One "poll" command follows, and only if at least one reprint was sent.
        If Poll Then MainForm.SendCommand("poll")
        Threading.Thread.Sleep(3000)

        JobList.SelectedItems.Clear()
        GetJobList()
    End Sub


    Private Sub RefreshButton_Click(sender As System.Object, e As System.EventArgs) Handles RefreshButton.Click
        If Tracing Then MyTrace(TraceLevel.Info)
        GetJobList()
    End Sub

    Private Sub Form_Move(sender As Object, e As System.EventArgs) Handles Me.Move
        Dim i As Integer
        ' Only the normal window state is saved, so minimised or maximised positions never replace
        ' the stored placement. Values go under the same "JobListWindow" prefix that Load passes
        ' to LocateScreen.
        If (Me.WindowState = FormWindowState.Normal) And Not FormLoad Then
            SystemRegistryKey.SetValue("JobListWindowTop", Location.Y, RegistryValueKind.DWord)
            SystemRegistryKey.SetValue("JobListWindowLeft", Location.X, RegistryValueKind.DWord)
            ' The screen is stored as its index in Screen.AllScreens, found by matching the
            ' DeviceName of the screen that holds the form.
            For i = 0 To Screen.AllScreens.Length - 1
                If Screen.AllScreens(i).DeviceName = Screen.FromControl(Me).DeviceName Then
                    SystemRegistryKey.SetValue("JobListWindowScreen", i, RegistryValueKind.DWord)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Mirrors Form_Move for the size, with the same normal-state and FormLoad checks, and stores
    ''' the screen index again.
    ''' </summary>
    Private Sub Form_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        Dim i As Integer
        If (Me.WindowState = FormWindowState.Normal) And Not FormLoad Then
            SystemRegistryKey.SetValue("JobListWindowHeight", Me.Height, RegistryValueKind.DWord)
            SystemRegistryKey.SetValue("JobListWindowWidth", Me.Width, RegistryValueKind.DWord)
            For i = 0 To Screen.AllScreens.Length - 1
                If Screen.AllScreens(i).DeviceName = Screen.FromControl(Me).DeviceName Then
                    SystemRegistryKey.SetValue("JobListWindowScreen", i, RegistryValueKind.DWord)
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sends "release" only for selected rows whose status is "Held", then refreshes after the same
    ''' three-second pause.
    ''' </summary>
    Private Sub JobContextMenuRelease_Click(sender As System.Object, e As System.EventArgs) Handles JobContextMenuRelease.Click
        Dim lvi As ListViewItem
        Dim jobid As String
        If Tracing Then MyTrace(TraceLevel.Info)
        SetStatusMessage(StatusMessageType.Info, "Submitting Release Request..please wait")
        Application.DoEvents()
        For Each lvi In JobList.SelectedItems
            If lvi.SubItems("status").Text = "Held" Then
                jobid = (CStr(lvi.Tag)).Split(";")(1)
                If Tracing Then MyTrace(TraceLevel.Info, jobid)
                MainForm.SendCommand("job" & CmdSep & PrinterId & CmdSep & jobid & CmdSep & "release")
            End If
        Next
        Threading.Thread.Sleep(3000)
        JobList.SelectedItems.Clear()
        GetJobList()
    End Sub

    ''' <summary>
    ''' e is typed Object so that JobContextMenuView_Click can pass plain EventArgs. The type check
    ''' on sender lets that call through with JobList.
    ''' </summary>
    Private Sub JobList_MouseDoubleClick(sender As Object, e As Object) Handles JobList.MouseDoubleClick
        Dim MyType As Type = GetType(ListView)
        Dim lvi As ListViewItem
        If Tracing Then MyTrace(TraceLevel.Info)
        If MyType.IsInstanceOfType(sender) Then
            ' Only the first selected row is opened.
            lvi = CType(sender, ListView).SelectedItems(0)
            ' Only rows with a local copy (Held, Archived or Saved) are opened. The "message"
            ' subitem holds the file path, and Process.Start opens it with the shell's associated
            ' program.
            If lvi.SubItems("status").Text = "Held" Or lvi.SubItems("status").Text = "Archived" Or lvi.SubItems("status").Text = "Saved" Then
                Dim Filename = lvi.SubItems("message").Text
                If Tracing Then MyTrace(TraceLevel.Info, Filename)
                SetStatusMessage(StatusMessageType.Info, "Loading document viewer...please wait")
                Try
                    Process.Start(Filename)
                Catch Ex As Exception
                    ' A failure to open is reported in a message box titled with the product name.
                    ' Afterwards the status is set to "Done." in either case.
                    MsgBox(Ex.Message, MsgBoxStyle.Critical, AssemblyProduct(True))
                End Try
                SetStatusMessage(StatusMessageType.Info, "Done.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sends "resubmitarcsub" only for selected rows whose status is "Archived", then waits three
    ''' seconds and re-fetches like the other actions.
    ''' </summary>
    Private Sub JobContextMenuReSubmit_Click(sender As System.Object, e As System.EventArgs) Handles JobContextMenuReSubmit.Click
        Dim lvi As ListViewItem
        Dim jobid As String
        If Tracing Then MyTrace(TraceLevel.Info)
        SetStatusMessage(StatusMessageType.Info, "Submitting ReSubmit Request..please wait")
        Application.DoEvents()
        For Each lvi In JobList.SelectedItems
            If lvi.SubItems("status").Text = "Archived" Then
                jobid = (CStr(lvi.Tag)).Split(";")(1)
                If Tracing Then MyTrace(TraceLevel.Info, jobid)
                MainForm.SendCommand("job" & CmdSep & PrinterId & CmdSep & jobid & CmdSep & "resubmitarcsub")
            End If
        Next
        Threading.Thread.Sleep(3000)
        JobList.SelectedItems.Clear()
        GetJobList()
    End Sub

    ''' <summary>
    ''' Reuses the double-click handler, with the same status filter and first-row rule.
    ''' </summary>
    Private Sub JobContextMenuView_Click(sender As System.Object, e As System.EventArgs) Handles JobContextMenuView.Click
        If Tracing Then MyTrace(TraceLevel.Info)
        JobList_MouseDoubleClick(JobList, e)
    End Sub
End Class
