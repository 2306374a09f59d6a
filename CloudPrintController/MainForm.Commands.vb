' Covers the main form's work as controller of the Cloud Print service: restarting it, checking
' text and number fields, and exchanging UTF-8 text datagrams with it. Received datagrams go
' through UDPReceiveCallBack into MessageQueue. ProcessMessages, usually started on a thread-pool
' thread by ProcessMessagesNoWait, drains that queue and sends each message to the printer list,
' the tray icon or an open list form, marshalling UI changes onto the UI thread. Commands go the
' other way through SendCommand, built from CmdSep-separated fields. Option Compare Text makes the
' = and Select Case string tests below case-insensitive.
Option Compare Text

#Region " Imports "

Imports System
Imports System.Linq
Imports System.Text
Imports System.Drawing
Imports System.Data
Imports System.Windows.Forms
Imports System.Web
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.ServiceProcess
Imports System.Diagnostics
Imports Microsoft.Win32

#End Region ' Imports

Partial Public Class MainForm

#Region " Generic UI Routines "

    ''' <summary>
    ''' Stops UpdateTimer for the whole restart so periodic status polling does not run alongside
    ''' it. Each wait allows up to one minute, and UpdateStatus runs before and after each wait so
    ''' the form shows the intermediate states.
    ''' </summary>
    Public Sub RestartService()
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, "", 0)
        Try
            UpdateTimer.Stop()
            ' A True result from ServiceControllerStop ends the method here, before any wait or
            ' start.
            If ServiceControllerStop("restart") Then Exit Sub
            UpdateStatus()
            ServiceController.WaitForStatus(ServiceControllerStatus.Stopped, New TimeSpan(0, 1, 0))
            UpdateStatus()
            ' Pauses one second between the Stopped state and the start request.
            Thread.Sleep(1000)
            ServiceControllerStart()
            UpdateStatus()
            ServiceController.WaitForStatus(ServiceControllerStatus.Running, New TimeSpan(0, 1, 0))
            UpdateStatus()
        Catch ex As Exception
            Util.MyTrace(TraceLevel.Error, ex.ToString(), 0)
            SetStatusMessage(StatusMessageType.Error, Util.ExDesc(ex, False, False, False), Nothing)
            MsgBox(Util.ExDesc(ex, False, False, True), MsgBoxStyle.Exclamation, Util.AssemblyTitle(True))
        End Try
        UpdateTimer.Start()
    End Sub

    ''' <summary>
    ''' Copies the control's text into ResultValue before checking, so the caller gets the text even
    ''' when False is returned. On failure the reason goes to the status bar with the control passed
    ''' along, and False is returned.
    ''' </summary>
    Public Function EditLength(ByVal Control As Control, ByRef ResultValue As String, Optional ByVal MinLength As Integer = 0, Optional ByVal MaxLength As Integer = 32767) As Boolean
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, Control.Name & "=" & Control.Text & ";min=" & MinLength.ToString & ";max=" & MaxLength.ToString & ";act=" & Control.Text.Length.ToString, 0)
        Try
            ResultValue = Control.Text
            ' Empty text with MinLength 0 is reported as missing. Empty text with a positive
            ' MinLength falls to the next branch. For example, MinLength 3 gives "Value must be at
            ' least 3 characters."
            If ResultValue.Length = 0 And MinLength = 0 Then
                Throw New Exception("Value is missing.")
            ElseIf (ResultValue.Length < MinLength) Then
                Throw New Exception("Value must be at least " _
                    & MinLength.ToString() & " characters.")
            ElseIf (ResultValue.Length > MaxLength) Then
                Throw New Exception("Value must be at most " _
                    & MaxLength.ToString() & " characters.")
            End If
            Return True
        Catch ex As Exception
            SetStatusMessage(StatusMessageType.Error, ex.Message, Control)
        End Try
        Return False
    End Function

    ''' <summary>
    ''' On failure the exception text goes to the status bar and False is returned. ResultValue
    ''' keeps the parsed number even when it is out of range.
    ''' </summary>
    Public Function EditNumeric(ByVal Control As Control, ByRef ResultValue As Integer, Optional ByVal MinValue As Integer = 0, Optional ByVal MaxValue As Integer = 32767) As Boolean
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, Control.Name & "=" & Control.Text & ";min=" & MinValue.ToString & ";max=" & MaxValue.ToString, 0)
        Try
            ' Non-numeric text or text beyond the Integer range makes Parse throw, and that
            ' exception's own message is shown. For example, "abc" fails here, while "70000"
            ' parses but fails the default MaxValue of 32767 as "Value too large (32767)."
            ResultValue = Integer.Parse(Control.Text)
            If ResultValue < MinValue Then
                Throw New Exception("Value too small (" & MinValue.ToString & ").")
            ElseIf ResultValue > MaxValue Then
                Throw New Exception("Value too large (" & MaxValue.ToString & ").")
            End If
            Return True
        Catch ex As Exception
            SetStatusMessage(StatusMessageType.Error, ex.Message, Control)
        End Try
        Return False
    End Function

#End Region ' Generic UI Routines 

#Region " Cloud Print Command support "

    ''' <summary>
    ''' Runs on an I/O thread for each datagram. EndReceive fills EP with the sender, which is not
    ''' used further.
    ''' </summary>
    Private Sub UDPReceiveCallBack(ByVal AR As System.IAsyncResult)
        Dim EP As IPEndPoint = Nothing
        Dim Buffer As Byte() = UDPListener.EndReceive(AR, EP)
        Dim Result As String = System.Text.Encoding.UTF8.GetString(Buffer)
        ' Only queues the text. The work happens later in ProcessMessages.
        MessageQueue.Enqueue(Result)
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, "(" & Result.Length.ToString & ")=" & Result, 0)
        ' Re-arms the receive after queuing, so exactly one receive is pending at a time and the
        ' chain of receives keeps going.
        UDPListener.BeginReceive(New AsyncCallback(AddressOf UDPReceiveCallBack), Nothing)
    End Sub

    ''' <summary>
    ''' The loop runs until Dequeue yields Nothing. Unknown first words and messages with too few
    ''' fields are dropped without notice.
    ''' </summary>
    Public Sub ProcessMessages()
        Dim Message As String = MessageQueue.Dequeue()
        While Not Message Is Nothing
            If Util.Tracing Then Util.MyTrace(TraceLevel.Info, "(" & Message.Length.ToString & ")=" & Message, 0)
            ' CChar takes the first character of CmdSep as the separator. For example, the five
            ' fields printer, name, Idle, 2, 7 give 5 parts. That takes the first branch below,
            ' with pages 7 and errors set to "" by MessagePart.
            Dim MessageParts As String() = Message.Split(CChar(CmdSep))
            Select Case MessageParts(0)
                Case "printer"
                    ' At least four parts supplies a job count, and MessagePart fills missing page
                    ' and error fields with "". With exactly three parts only the status is set.
                    ' With fewer parts nothing is done.
                    If MessageParts.Length > 3 Then
                        UpdatePrinterStatus(MessageParts(1), MessageParts(2), MessageParts(3), MessagePart(MessageParts, 4), MessagePart(MessageParts, 5))
                    ElseIf MessageParts.Length > 2 Then
                        UpdatePrinterStatus(MessageParts(1), MessageParts(2), "", "", "")
                    End If
                Case "jobdone"
                    If MessageParts.Length > 1 Then DisplayTrayMessage(MessageParts(1), ToolTipIcon.Info)
                Case "joberror"
                    If MessageParts.Length > 1 Then DisplayTrayMessage(MessageParts(1), ToolTipIcon.Warning)
                Case "robotuser"
                    ' In DocumentationMode a fixed placeholder replaces the reported account in
                    ' LoginBox. This loop runs on a thread-pool thread, so LoginBox is set on the
                    ' UI thread.
                    If DocumentationMode Then
                        Me.Invoke(New MethodInvoker(Sub() LoginBox.Text = "xxxx@gmail.com"))
                    ElseIf MessageParts.Length > 1 Then
                        Me.Invoke(New MethodInvoker(Sub() LoginBox.Text = MessageParts(1)))
                    End If
                Case "busy"
                    ' Only "busy" with a value other than "true" resets the tray icon to
                    ' ProductIcon (on the UI thread); "true" only sets the flag.
                    If MessageParts.Length > 1 Then
                        If MessageParts(1) = "true" Then
                            ServiceIsBusy = True
                        Else
                            ServiceIsBusy = False
                            BusyIcon = False
                            Me.Invoke(New MethodInvoker(Sub() TrayIcon.Icon = ProductIcon))
                        End If
                    End If
                ' The list messages pass the whole unsplit message, so the receiving form does its
                ' own parsing. Messages for a form that is not open, or has been disposed, are
                ' discarded.
                Case "printerlistitem"
                    If Not SubmitForm Is Nothing Then
                        If Not SubmitForm.IsDisposed Then
                            SubmitForm.PrinterListItem(Message)
                        End If
                    End If
                Case "printerlistclose"
                    If Not SubmitForm Is Nothing Then
                        If Not SubmitForm.IsDisposed Then
                            SubmitForm.PrinterListClose()
                        End If
                    End If
                Case "printerlistend"
                    If Not SubmitForm Is Nothing Then
                        If Not SubmitForm.IsDisposed Then
                            SubmitForm.PrinterListReady()
                        End If
                    End If
                Case "joblistprinter"
                    If Not JobListForm Is Nothing Then
                        If Not JobListForm.IsDisposed Then
                            JobListForm.JobListPrinter(Message)
                        End If
                    End If
                Case "joblistitem"
                    If Not JobListForm Is Nothing Then
                        If Not JobListForm.IsDisposed Then
                            JobListForm.JobListItem(Message)
                        End If
                    End If
                Case "joblistclose"
                    If Not JobListForm Is Nothing Then
                        If Not JobListForm.IsDisposed Then
                            JobListForm.JobListClose()
                        End If
                    End If
                Case "joblistend"
                    If Not JobListForm Is Nothing Then
                        If Not JobListForm.IsDisposed Then
                            JobListForm.JobListReady()
                        End If
                    End If
                Case "sharelistprinter"
                    If Not SharingForm Is Nothing Then
                        If Not SharingForm.IsDisposed Then
                            SharingForm.ShareListPrinter(Message)
                        End If
                    End If
                Case "sharelistitem"
                    If Not SharingForm Is Nothing Then
                        If Not SharingForm.IsDisposed Then
                            SharingForm.ShareListItem(Message)
                        End If
                    End If
                Case "sharelistclose"
                    If Not SharingForm Is Nothing Then
                        If Not SharingForm.IsDisposed Then
                            SharingForm.ShareListClose()
                        End If
                    End If
                Case "sharelistend"
                    If Not SharingForm Is Nothing Then
                        If Not SharingForm.IsDisposed Then
                            SharingForm.ShareListReady()
                        End If
                    End If
                ' Any extra fields after "alarm" are ignored.
                Case "alarm"
                    AlarmStart()
            End Select
            Message = MessageQueue.Dequeue()
        End While
    End Sub

    ''' <summary>
    ''' Returns "" rather than throwing when Index is past the end. For example, index 5 of a 4-part
    ''' array gives "".
    ''' </summary>
    Private Shared Function MessagePart(ByVal Parts As String(), ByVal Index As Integer) As String
        If Index < Parts.Length Then Return Parts(Index)
        Return ""
    End Function

    Delegate Sub AsyncProcessMessages()
    ''' <summary>
    ''' Runs ProcessMessages on a thread-pool thread through the delegate's BeginInvoke and returns
    ''' at once. The IAsyncResult is not waited on.
    ''' </summary>
    Public Sub ProcessMessagesNoWait()
        Dim DelProcessMessages As New AsyncProcessMessages(AddressOf ProcessMessages)
        Dim Ar As IAsyncResult = DelProcessMessages.BeginInvoke(Nothing, Nothing)
    End Sub

    Delegate Sub _UpdatePrinterStatus(ByVal PrinterName As String, ByVal Status As String, ByVal JobCount As String, ByVal PageCount As String, ByVal ErrorCount As String)
    ''' <summary>
    ''' Called from the message thread. Invoke is synchronous, so the worker waits until the UI
    ''' thread has applied the update.
    ''' </summary>
    Private Sub UpdatePrinterStatus(ByVal PrinterName As String, ByVal Status As String, Optional ByVal JobCount As String = "", Optional ByVal PageCount As String = "", Optional ByVal ErrorCount As String = "")
        If PrinterList.InvokeRequired Then
            Dim d As New _UpdatePrinterStatus(AddressOf Me.UpdatePrinterStatus)
            Me.Invoke(d, New Object() {PrinterName, Status, JobCount, PageCount, ErrorCount})
        Else
            If Util.Tracing Then Util.MyTrace(TraceLevel.Info, PrinterName & "=" & Status, 0)
            For Each LI As ListViewItem In PrinterList.Items
                ' An empty PrinterName updates every row. A non-empty name updates only the first
                ' row whose text matches, ignoring case.
                If LI.Text = PrinterName Or PrinterName.Length = 0 Then
                    Dim LISI As ListViewItem.ListViewSubItem
                    LISI = LI.SubItems("status")
                    LISI.Text = Status
                    ' An empty count leaves that column as it was. This lets the three-part
                    ' "printer" message change only the status.
                    If JobCount.Length > 0 Then
                        LISI = LI.SubItems("jobs")
                        LISI.Text = JobCount
                    End If
                    If PageCount.Length > 0 Then
                        LISI = LI.SubItems("pages")
                        LISI.Text = PageCount
                    End If
                    If ErrorCount.Length > 0 Then
                        LISI = LI.SubItems("errors")
                        LISI.Text = ErrorCount
                        ' Any error count other than "0" turns the column red, for example "3" or
                        ' "00".
                        If LISI.Text <> "0" Then LISI.ForeColor = Color.Red
                    End If
                    ' A named update returns after its row, without reaching the Refresh below.
                    If PrinterName.Length <> 0 Then
                        Exit Sub
                    End If
                End If
            Next
            PrinterList.Refresh()
        End If
    End Sub

    Delegate Sub _DisplayTrayMessage(ByVal Message As String, ByVal Icon As ToolTipIcon)
    ''' <summary>
    ''' Shows the text both as a five-second tray balloon and in the status bar. The status bar
    ''' severity is mapped from Icon.
    ''' </summary>
    Friend Sub DisplayTrayMessage(ByVal Message As String, Optional ByVal Icon As ToolTipIcon = ToolTipIcon.Info)
        ' ProcessMessages runs on a thread-pool thread; Mono draws the balloon as a window of the
        ' calling thread, so it is shown from the UI thread.
        If PrinterList.InvokeRequired Then
            Me.Invoke(New _DisplayTrayMessage(AddressOf DisplayTrayMessage), New Object() {Message, Icon})
            Exit Sub
        End If
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, Message, 0)
        TrayIcon.BalloonTipTitle = "Cloud Print Service"
        TrayIcon.BalloonTipText = Message
        TrayIcon.BalloonTipIcon = Icon
        TrayIcon.ShowBalloonTip(5 * 1000)
        ' ToolTipIcon.None has no case here, so that message only appears in the balloon.
        Select Case Icon
            Case ToolTipIcon.Info
                SetStatusMessage(StatusMessageType.Info, Message, Nothing)
            Case ToolTipIcon.Warning
                SetStatusMessage(StatusMessageType.Warning, Message, Nothing)
            Case ToolTipIcon.Error
                SetStatusMessage(StatusMessageType.Error, Message, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Returns False when the process already runs as administrator, so the caller may go on.
    ''' Returns True when the caller must stop, either because the user cancelled or because a
    ''' restart with elevation was started.
    ''' </summary>
    Public Function CheckAccess(Optional ByVal Action As String = "") As Boolean
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, Action, 0)
        If Util.IsRunningAsAdmin() Then
            If Util.Tracing Then Util.MyTrace(TraceLevel.Verbose, "access granted", 0)
            Return False
        End If
        ' When ConfirmAdminRestart is off, the restart goes ahead without asking.
        If Main.ConfirmAdminRestart Then
            If MsgBox("Access to the Cloud Print Service is denied." & vbCrLf & vbCrLf _
                & "Click Ok to restart in Administrator mode." _
                , MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.Critical, Util.AssemblyTitle(True)) _
                    = MsgBoxResult.Cancel Then
                If Util.Tracing Then Util.MyTrace(TraceLevel.Verbose, "access denied, user cancelled", 0)
                Return True
            End If
        End If
        If Util.Tracing Then Util.MyTrace(TraceLevel.Verbose, "access denied, restart as admin", 0)
        RestartController(Action)
        Return True
    End Function

    ''' <summary>
    ''' Starts a new copy of this executable with "/restart" and an optional "/action=" argument,
    ''' then closes this form. For example, Action "sharing" gives the arguments "/restart
    ''' /action=sharing". Returns True only when the new process was started.
    ''' </summary>
    Public Function RestartController(Optional ByVal Action As String = "", Optional ByRef AsAdmin As Boolean = True) As Boolean
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, Action, 0)
        Try
            Dim pr As New Process()
            pr.StartInfo.FileName = Util.MyAssembly.Location
            ' The "runas" shell verb asks Windows for elevation for the new process.
            If AsAdmin Then pr.StartInfo.Verb = "runas"
            pr.StartInfo.Arguments = "/restart"
            If Action.Length <> 0 Then pr.StartInfo.Arguments &= " /action=" & Action
            pr.Start()
            ' ShuttingDown is set before Close, as in FileMenuShutdown_Click.
            ShuttingDown = True
            Me.Close()
            Return True
        Catch ex As System.ComponentModel.Win32Exception
            ' 1223 is the Windows code for an operation cancelled by the user, as when the
            ' elevation prompt is declined. It is traced only when tracing is on and is shown in a
            ' box only if ConfirmAdminRestart is set. Other codes always get an error trace and a
            ' message box.
            If ex.NativeErrorCode = 1223 Then
                If Util.Tracing Then Util.MyTrace(TraceLevel.Warning, ex.ToString, 0)
            Else
                Util.MyTrace(TraceLevel.Error, ex.ToString & ";errorcode=" & ex.NativeErrorCode.ToString, 0)
            End If
            SetStatusMessage(StatusMessageType.Error, Util.ExDesc(ex, False, False, False), Nothing)
            If ex.NativeErrorCode = 1223 Then
                If Main.ConfirmAdminRestart Then
                    MsgBox(Util.ExDesc(ex, False, False, True), MsgBoxStyle.Exclamation, Util.AssemblyTitle(True))
                End If
            Else
                MsgBox(Util.ExDesc(ex, False, False, True), MsgBoxStyle.Exclamation, Util.AssemblyTitle(True))
            End If
        Catch ex As Exception
            Util.MyTrace(TraceLevel.Error, ex.ToString, 0)
            SetStatusMessage(StatusMessageType.Error, Util.ExDesc(ex, False, False, False), Nothing)
            MsgBox(Util.ExDesc(ex, False, False, True), MsgBoxStyle.Exclamation, Util.AssemblyTitle(True))
        End Try
        Return False
    End Function

#End Region ' Cloud Print Command support 

#Region " Control Events - Help "

    ''' <summary>
    ''' Each tick refreshes the displayed service state.
    ''' </summary>
    Private Sub FastTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FastTimer.Tick
        UpdateStatus()
    End Sub

    Private Sub HelpMenuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenuAbout.Click
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, "", 0)
        My.Forms.About.Show()
    End Sub

    Private Sub FileMenuShutdown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles FileMenuShutdown.Click
        ' Ignored while printers are loading.
        If PrinterLoadInProgress Then Exit Sub
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, "", 0)
        ShuttingDown = True
        Me.Close()
    End Sub

    Private Sub NewVersionMenuDownload_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NewVersionMenuDownload.Click
        ' Shell execution opens the address in the user's default handler. ErrorDialog lets
        ' Windows show its own dialog if that fails. There is no catch here.
        Dim sInfo As New System.Diagnostics.ProcessStartInfo(DownloadURL)
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, DownloadURL, 0)
        sInfo.ErrorDialog = True
        sInfo.UseShellExecute = True
        Process.Start(sInfo)
    End Sub

    Private Sub HelpMenuPurchase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenuPurchase.Click
        Dim PurchaseURL As String = "http://www.printvendor.example/cpspurchase.asp?Licensekey="
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, "", 0)
        Try
            ' The license key parameter is the encrypted text of ProxyId and this machine's
            ' hardware address joined by ";". It is URL-encoded so that characters in the
            ' encrypted text survive the query string.
            PurchaseURL &= HttpUtility.UrlEncode(Util.EncryptString(ProxyId & _
                ";" & Util.GetMyHardwareAddress()))
            Dim sInfo As New System.Diagnostics.ProcessStartInfo(PurchaseURL)
            sInfo.ErrorDialog = True
            sInfo.UseShellExecute = True
            Process.Start(sInfo)
        Catch ex As Exception
            Util.MyTrace(TraceLevel.Error, ex.ToString, 0)
            SetStatusMessage(StatusMessageType.Error, Util.ExDesc(ex, False, False, False), Nothing)
            MsgBox(Util.ExDesc(ex, False, False, True), MsgBoxStyle.Exclamation, Util.AssemblyTitle(True))
        End Try
    End Sub

    Private Sub HelpMenuHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenuHelp.Click
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, My.Application.Info.DirectoryPath & "\Help.chm", 0)
        ' Opens the help file from the application folder at its table of contents.
        Help.ShowHelp(Me, My.Application.Info.DirectoryPath & "\Help.chm", HelpNavigator.TableOfContents)
    End Sub

#End Region ' Control Events - Help 

#Region " Control Events - Taskbar "

    Private Sub ContextMenuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContextMenuOpen.Click
        If PrinterLoadInProgress Then Exit Sub
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, "", 0)
        ' Visible first: see TrayIcon_MouseClick.
        Me.Visible = True
        ShowInTaskbar = True
        ' Restores the window if it was minimized, before giving it focus.
        Me.WindowState = FormWindowState.Normal
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Hides and disables every menu item first, then turns on only the items that suit the
    ''' selected row's checked state, its type and the service state. Setting e.Cancel suppresses
    ''' the menu when nothing applies.
    ''' </summary>
    Private Sub PrinterContextMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles PrinterContextMenu.Opening
        If PrinterLoadInProgress Then Exit Sub
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, "", 0)
        If PrinterList.SelectedItems.Count = 0 Then
            e.Cancel = True
            Exit Sub
        End If
        Dim LI As ListViewItem = PrinterList.SelectedItems(0)
        For Each M As ToolStripItem In PrinterContextMenu.Items
            M.Enabled = False
            M.Visible = False
        Next
        ' An unchecked row offers only Delete and Properties, and only for the Email and Disk
        ' types. Any other type gets no menu.
        If Not LI.Checked Then
            If LI.SubItems("Type").Text = Main.PrinterTypes.Email.ToString() Then
                PrinterContextMenuDelete.Visible = True
                PrinterContextMenuDelete.Enabled = True
                PrinterContextMenuProperties.Visible = True
                PrinterContextMenuProperties.Enabled = True
            ElseIf LI.SubItems("Type").Text = Main.PrinterTypes.Disk.ToString() Then
                PrinterContextMenuDelete.Visible = True
                PrinterContextMenuDelete.Enabled = True
                PrinterContextMenuProperties.Visible = True
                PrinterContextMenuProperties.Enabled = True
            Else
                e.Cancel = True
            End If
        Else
            ' An unset Tag also counts as empty here, since VB compares Nothing equal to "".
            If LI.Tag = "" Then
                SetStatusMessage(StatusMessageType.Warning, "Printer not yet Registered.", Nothing)
                Exit Sub
            End If
            ' Refresh makes Status read the service's current state instead of a cached value.
            ServiceController.Refresh()
            ' When the service is not running, only Properties is offered, and only for Email and
            ' Disk printers.
            If ServiceController.Status <> ServiceControllerStatus.Running Then
                If LI.SubItems("Type").Text = Main.PrinterTypes.Email.ToString() _
                    Or LI.SubItems("Type").Text = Main.PrinterTypes.Disk.ToString() Then
                    PrinterContextMenuProperties.Visible = True
                    PrinterContextMenuProperties.Enabled = True
                Else
                    e.Cancel = True
                End If
                Exit Sub
            End If
            PrinterContextMenuJobs.Visible = True
            PrinterContextMenuJobs.Enabled = True
            PrinterContextMenuSharing.Visible = True
            ' Sharing stays a Pro and Enterprise feature (as set in MainFormVisibleChanged).
            PrinterContextMenuSharing.Enabled = License = LicenseCode.Pro Or License = LicenseCode.Ent
            PrinterContextMenuSuspend.Enabled = True
            PrinterContextMenuSuspend.Visible = True
            If LI.SubItems("Type").Text = Main.PrinterTypes.Disk.ToString() Then
                PrinterContextMenuSavedJobs.Visible = True
                PrinterContextMenuSavedJobs.Enabled = True
            End If
            ' The Suspend and Hold check marks follow words in the Status text. Idle or Quiet
            ' clears both, even when Suspended or Held is also present.
            PrinterContextMenuSuspend.Checked = LI.SubItems("Status").Text.Contains("Suspended")
            PrinterContextMenuHold.Enabled = True
            PrinterContextMenuHold.Visible = True
            PrinterContextMenuHold.Checked = LI.SubItems("Status").Text.Contains("Held")
            If LI.SubItems("Status").Text.Contains("Idle") Or LI.SubItems("Status").Text.Contains("Quiet") Then
                PrinterContextMenuSuspend.Checked = False
                PrinterContextMenuHold.Checked = False
            End If
            ' Held Jobs is offered only while Hold shows checked.
            If PrinterContextMenuHold.Checked Then
                PrinterContextMenuHeldJobs.Enabled = True
                PrinterContextMenuHeldJobs.Visible = True
            Else
                PrinterContextMenuHeldJobs.Enabled = False
                PrinterContextMenuHeldJobs.Visible = False
            End If
            If ArchiveDownloaded Then
                PrinterContextMenuArchivedJobs.Enabled = True
                PrinterContextMenuArchivedJobs.Visible = True
            End If
            ' Cancel Job is always visible on this path but is enabled only while the status
            ' contains Printing or Downloading.
            PrinterContextMenuCancelJob.Visible = True
            If LI.SubItems("Status").Text.Contains("Printing") Or LI.SubItems("Status").Text.Contains("Downloading") Then
                PrinterContextMenuCancelJob.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each command goes out as a single UTF-8 datagram to IPSendPoint, with no reply awaited. A
    ''' send failure is reported in the status bar and in a message box, and is not rethrown.
    ''' </summary>
    Public Sub SendCommand(ByVal Message As String)
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, Message, 0)
        Try
            Dim Buffer As Byte() = System.Text.Encoding.UTF8.GetBytes(Message)
            UDPSender.Send(Buffer, Buffer.Length, IPSendPoint)
        Catch ex As Exception
            Util.MyTrace(TraceLevel.Error, ex.ToString, 0)
            SetStatusMessage(StatusMessageType.Error, Util.ExDesc(ex, False, False, False), Nothing)
            MsgBox(Util.ExDesc(ex, False, False, True), MsgBoxStyle.Exclamation, Util.AssemblyTitle(True))
        End Try
    End Sub

    ''' <summary>
    ''' The same "suspend" command is sent in either direction. Only the status text depends on the
    ''' item's Checked state at click time.
    ''' </summary>
    Private Sub PrinterContextMenuSuspend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrinterContextMenuSuspend.Click
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, "", 0)
        ' Assumes a selected row, which the Opening handler requires before this menu can show.
        Dim LI As ListViewItem = PrinterList.SelectedItems(0)
        SendCommand("printer" & CmdSep & LI.Text & CmdSep & "suspend")
        If CType(sender, ToolStripMenuItem).Checked Then
            SetStatusMessage(StatusMessageType.Info, "Printer Suspend Request sent to Service.", Nothing)
        Else
            SetStatusMessage(StatusMessageType.Info, "Printer Resume Request sent to Service.", Nothing)
        End If
    End Sub

    Private Sub PrinterContextMenuResume_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PrinterContextMenuResume.Click
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, "", 0)
        Dim LI As ListViewItem = PrinterList.SelectedItems(0)
        ' Sends "printheld" for the selected printer, even though the status text speaks of
        ' resuming.
        SendCommand("printer" & CmdSep & LI.Text & CmdSep & "printheld")
        SetStatusMessage(StatusMessageType.Info, "Printer Resume Request sent to Service.", Nothing)
    End Sub

#End Region ' Control Events - Taskbar

End Class
