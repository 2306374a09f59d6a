Option Compare Text
Imports System.Text.RegularExpressions

''' <summary>
''' Lists who a printer is shared with and adds or removes shares. The service answers
''' "PrinterShareList" with sharelistprinter, sharelistitem... and sharelistend (or sharelistclose),
''' which MainForm.ProcessMessages hands to the Share* methods from its worker thread.
''' </summary>
Public Class SharingForm
    ''' <summary>
    ''' FormLoad stays True until Load has placed the window and set up the columns. Until then, the
    ''' Move and Resize handlers below do not write those setup changes to the registry.
    ''' </summary>
    Dim FormLoad = True
    Public PrinterName As String
    Dim PrinterId As String = ""
    ''' <summary>
    ''' These delegates let each Share* method call itself again on the UI thread with the same
    ''' arguments.
    ''' </summary>
    Public Delegate Sub _ShareListPrinter(Message As String)
    Public Delegate Sub _ShareListItem(Message As String)
    Public Delegate Sub _ShareListClose()
    Public Delegate Sub _ShareListReady()

    Private Sub SharingForm_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        If Tracing Then MyTrace(TraceLevel.Info, PrinterName)
        Icon = ProductIcon
        LocateScreen("SharingWindow", Me)
        FixColumns(ShareList)
        SetColumns(Me.Name, ShareList)
        FormLoad = False
        ' GetShareList runs after FormLoad is cleared. It only sends the request and returns, and
        ' the list fills in later as replies arrive.
        GetShareList()
    End Sub

    Private Sub SharingForm_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        SaveColumns(Me.Name, ShareList)
    End Sub

    Private Sub SharingForm_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        If e.KeyData = Keys.F1 Then
            Help.ShowHelp(Me, My.Application.Info.DirectoryPath & "\Help.chm", HelpNavigator.TopicId, "50")
            e.Handled = True
        End If
    End Sub

    Private Sub SharingForm_Move(sender As Object, e As EventArgs) Handles Me.Move
        ' The position is saved only for a Normal window after loading. Unlike the settings
        ' window, no screen index is stored.
        If WindowState = FormWindowState.Normal And Not FormLoad Then
            SystemRegistryKey.SetValue("SharingWindowTop", Location.Y, Microsoft.Win32.RegistryValueKind.DWord)
            SystemRegistryKey.SetValue("SharingWindowLeft", Location.X, Microsoft.Win32.RegistryValueKind.DWord)
        End If
    End Sub

    Private Sub SharingForm_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If WindowState = FormWindowState.Normal And Not FormLoad Then
            SystemRegistryKey.SetValue("SharingWindowHeight", Height, Microsoft.Win32.RegistryValueKind.DWord)
            SystemRegistryKey.SetValue("SharingWindowWidth", Width, Microsoft.Win32.RegistryValueKind.DWord)
        End If
    End Sub

    Private Sub GetShareList()
        ' Clearing the list and disabling both buttons before the request means a stale row cannot
        ' be removed and no add can be sent until ShareListReady turns them back on.
        ShareList.Items.Clear()
        AddButton.Enabled = False
        RemoveButton.Enabled = False
        MainForm.SendCommand("PrinterShareList" & CmdSep & PrinterName)
        StatusMessage.Text = "Getting Printer Sharing List from Google Cloud Print...please wait."
    End Sub

    Public Sub ShareListClose()
        ' Each Share* method is called from MainForm's worker thread. Invoke blocks that thread
        ' while the same method runs again on the UI thread, where InvokeRequired is False.
        If ShareList.InvokeRequired Then
            Me.Invoke(New _ShareListClose(AddressOf ShareListClose))
        Else
            If Tracing Then MyTrace(TraceLevel.Info)
            Me.Close()
        End If
    End Sub

    Public Sub ShareListPrinter(Message As String)
        If ShareList.InvokeRequired Then
            Me.Invoke(New _ShareListPrinter(AddressOf ShareListPrinter), New Object() {Message})
        Else
            If Tracing Then MyTrace(TraceLevel.Info, Message)
            ' 1 name, 2 type, 3 description, 4 location, 5 driver, 6 display name, 7 GCP id.
            Dim P As String() = Message.Split(CmdSep)
            ' A reply split into fewer than eight parts throws IndexOutOfRangeException here.
            PrinterNameBox.Text = P(1)
            DisplayNameBox.Text = P(6)
            PrinterId = P(7)
        End If
    End Sub

    Public Sub ShareListItem(Message As String)
        If ShareList.InvokeRequired Then
            Me.Invoke(New _ShareListItem(AddressOf ShareListItem), New Object() {Message})
        Else
            If Tracing Then MyTrace(TraceLevel.Info, Message)
            ' 1 name, 2 type, 3 membership, 4 role, 5 email, 6 pending, 7 key.
            Dim S As String() = Message.Split(CmdSep)
            ' The email is the item text, and RemoveButton sends that text to delete the share.
            ' The sub-items that follow are name, type, role, membership and pending, so role
            ' comes before membership.
            Dim LvI As ListViewItem = ShareList.Items.Add(S(5))
            LvI.SubItems.Add(S(1))
            LvI.SubItems.Add(S(2))
            LvI.SubItems.Add(S(4))
            LvI.SubItems.Add(S(3))
            ' Under Option Compare Text, "true" in any case also shows as Pending.
            LvI.SubItems.Add(If(S(6) = "True", "Pending", ""))
        End If
    End Sub

    Public Sub ShareListReady()
        If ShareList.InvokeRequired Then
            Me.Invoke(New _ShareListReady(AddressOf ShareListReady))
        Else
            If Tracing Then MyTrace(TraceLevel.Info)
            AddButton.Enabled = True
            ' Remove is enabled only if a row is still selected. An empty list shows "0 shares."
            RemoveButton.Enabled = ShareList.SelectedItems.Count > 0
            StatusMessage.Text = ShareList.Items.Count.ToString & " shares."
        End If
    End Sub

    Private Sub ShareList_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ShareList.SelectedIndexChanged
        ' Tying Remove to AddButton.Enabled keeps it off while a list request is outstanding, even
        ' if the user selects a row.
        RemoveButton.Enabled = AddButton.Enabled AndAlso ShareList.SelectedItems.Count > 0
    End Sub

    ''' <summary>
    ''' The service reports the outcome as a jobdone or joberror balloon; the list is asked for
    ''' again after the service has had time to act, as the job list does.
    ''' </summary>
    Private Sub AddButton_Click(sender As Object, e As EventArgs) Handles AddButton.Click
        If Not Regex.IsMatch(EmailBox.Text.Trim, "^[^@\s]+@[^@\s]+\.[^@\s]+$") Then
            StatusMessage.Text = "Please enter a valid email address."
            Return
        End If
        ' The last field is NotifyBox inverted as lower-case text: checked sends "false" and
        ' unchecked sends "true".
        MainForm.SendCommand("addshare" & CmdSep & PrinterId & CmdSep & EmailBox.Text.Trim & CmdSep & (Not NotifyBox.Checked).ToString.ToLower)
        EmailBox.Text = ""
        ' Sleep blocks the UI thread for three seconds before the list is requested again.
        Threading.Thread.Sleep(3000)
        GetShareList()
    End Sub

    Private Sub RemoveButton_Click(sender As Object, e As EventArgs) Handles RemoveButton.Click
        ' One deleteshare command is sent for each selected row, keyed by that row's email text.
        For Each LvI As ListViewItem In ShareList.SelectedItems
            MainForm.SendCommand("deleteshare" & CmdSep & PrinterId & CmdSep & LvI.Text)
        Next
        Threading.Thread.Sleep(3000)
        GetShareList()
    End Sub

    Private Sub RefreshButton_Click(sender As Object, e As EventArgs) Handles RefreshButton.Click
        GetShareList()
    End Sub
End Class
