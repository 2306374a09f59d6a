Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Text
Imports System.Windows.Forms
Imports CloudPrintController

' The jobs of the Controller's window, run through the handlers its buttons and menus call. The
' forms need the Controller's System.ServiceProcess stand-in, so each job runs in an AppDomain
' that finds it in ctrl/ (as in ControllerTests); the commands are read where the service reads
' them, from a UDP socket on StatusPort + 1.
<Collection("Service registry")>
Public Class ControllerJobTests

    Private Shared Function RunInController(ByVal Job As CrossAppDomainDelegate, Optional ByVal Argument As Object = Nothing) As Object
        Dim Setup As New AppDomainSetup With {
            .ApplicationBase = AppDomain.CurrentDomain.BaseDirectory,
            .PrivateBinPath = "ctrl",
            .ConfigurationFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile}
        Dim Domain = AppDomain.CreateDomain("Controller", Nothing, Setup)
        Try
            Domain.SetData("Argument", Argument)
            Domain.DoCallBack(Job)
            Return Domain.GetData("Result")
        Finally
            AppDomain.Unload(Domain)
        End Try
    End Function

    Private Shared Sub Handler(ByVal Form As Form, ByVal Name As String, Optional ByVal Sender As Object = Nothing)
        Form.GetType.GetMethod(Name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {Sender, EventArgs.Empty})
    End Sub

    ''' <summary>A socket where the service would listen, with the Controller sending to it.</summary>
    Private Shared Function ServiceSocket() As UdpClient
        Dim Socket As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Socket.Client.ReceiveTimeout = 10000
        Main.StatusPort = CType(Socket.Client.LocalEndPoint, IPEndPoint).Port - 1
        Return Socket
    End Function

    Private Shared Function Received(ByVal Socket As UdpClient, ByVal Count As Integer) As String
        Dim Commands As New List(Of String)
        For i As Integer = 1 To Count
            Commands.Add(Encoding.UTF8.GetString(Socket.Receive(Nothing)).Replace(Main.CmdSep, "|"))
        Next
        Return String.Join(" / ", Commands)
    End Function

    ' The Free Edition exports one printer: Accept with two checked is refused before any write.
    <Fact>
    Public Sub AcceptKeepsTheFreeEditionToOnePrinter()
        Assert.Equal("Only one printer may be selected with the Free Edition.", RunInController(AddressOf AcceptTwoPrinters))
    End Sub

    Private Shared Sub AcceptTwoPrinters()
        Main.License = Main.LicenseCode.Free
        Main.OAuth2Authentication = True
        Main.OAuth2AuthorizationCode = "" : Main.SaveAuthorizationCode = "" : Main.OrigAuthorizationCode = ""
        Dim Form As New MainForm
        Form.PollingIntervalBox.Text = "3600"
        Form.NetworkTimeoutBox.Text = "90"
        Form.PrinterList.Items.Add("First").Checked = True
        Form.PrinterList.Items.Add("Second").Checked = True
        Handler(Form, "AcceptButton_Click")
        AppDomain.CurrentDomain.SetData("Result", Form.StatusMessage.Text)
    End Sub

    ' The printer menu's Suspend, Hold and Cancel and the Poll Now button send their commands.
    <Fact>
    Public Sub PrinterMenuAndPollNowSendTheirCommands()
        Assert.Equal("printer|CloudPDF|suspend / printer|CloudPDF|held / printer|CloudPDF|cancel / poll", RunInController(AddressOf PrinterCommands))
    End Sub

    Private Shared Sub PrinterCommands()
        Using Service = ServiceSocket()
            Dim Form As New MainForm
            ' Selection needs the list's window handle.
            If Form.PrinterList.Handle = IntPtr.Zero Then Return
            Form.PrinterList.Items.Add("CloudPDF").Selected = True
            Handler(Form, "PrinterContextMenuSuspend_Click", Form.PrinterContextMenuSuspend)
            Handler(Form, "PrinterContextMenuHold_Click", Form.PrinterContextMenuHold)
            Handler(Form, "PrinterContextMenuCancelJob_Click")
            Handler(Form, "PollNowButton_Click")
            AppDomain.CurrentDomain.SetData("Result", Received(Service, 4))
        End Using
    End Sub

    ' The job list shows the service's rows; Delete asks the service to delete each selected job
    ' but one that is printing, then asks for the list again.
    <Fact>
    Public Sub JobListDeleteSkipsThePrintingJob()
        Assert.Equal("Error,Printing / job|CloudPDF|job1|delete / PrinterJobList|CloudPDF", RunInController(AddressOf DeleteJobs))
    End Sub

    Private Shared Sub DeleteJobs()
        Using Service = ServiceSocket()
            Dim Form As New JobListForm With {.PrinterId = "CloudPDF"}
            If Form.JobList.Handle = IntPtr.Zero Then Return
            Form.JobListItem(String.Join(Main.CmdSep, "joblistitem", "1;job1", "a.pdf", "ERROR", "application/pdf", "", "", "", "me"))
            Form.JobListItem(String.Join(Main.CmdSep, "joblistitem", "2;job2", "b.pdf", "IN_PROGRESS", "application/pdf", "", "", "", "me"))
            Dim Shown = String.Join(",", From Item As ListViewItem In Form.JobList.Items Select Item.SubItems("status").Text)
            For Each Item As ListViewItem In Form.JobList.Items
                Item.Selected = True
            Next
            Handler(Form, "JobContextMenuDelete_Click")
            AppDomain.CurrentDomain.SetData("Result", Shown & " / " & Received(Service, 2))
        End Using
    End Sub

    ' The service's status datagrams, as ProcessMessages hands them on: jobdone shows its balloon
    ' and status line, alarm offers Cancel Notification in the tray menu, which takes it back.
    <Fact>
    Public Sub StatusMessagesShowTheJobAndTheAlarm()
        Assert.Equal("Job 7 printed True False", RunInController(AddressOf StatusMessages))
    End Sub

    Private Shared Sub StatusMessages()
        Main.AlarmsEnabled = True
        Dim Form As New MainForm
        Dim Queue = CType(GetType(MainForm).GetField("MessageQueue", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form), BlockingQueue(Of String))
        Queue.Enqueue("jobdone" & Main.CmdSep & "Job 7 printed")
        Queue.Enqueue("alarm")
        ' The queue is stopped once the alarm is handled (or after ten seconds), ending the loop.
        Threading.Tasks.Task.Run(Sub()
                                     Threading.SpinWait.SpinUntil(Function() Form.ContextMenuCancelAlarm.Enabled, 10000)
                                     Queue.Stop()
                                 End Sub)
        Form.ProcessMessages()
        Dim Offered = Form.ContextMenuCancelAlarm.Enabled
        Handler(Form, "ContextMenuCancelAlarm_Click")
        AppDomain.CurrentDomain.SetData("Result", Form.StatusMessage.Text & " " & Offered & " " & Form.ContextMenuCancelAlarm.Enabled)
    End Sub

    ' A status line the service sends while the loop runs on its thread-pool thread sets the
    ' window's controls from the window's own thread.
    <Fact>
    Public Sub StatusMessagesFromThePoolReachTheWindowOnItsThread()
        Assert.Equal("robot@example.com False", RunInController(AddressOf StatusMessagesNoWait))
    End Sub

    Private Shared Sub StatusMessagesNoWait()
        Dim Form As New MainForm
        Form.UpdateTimer.Stop()
        If Form.Handle = IntPtr.Zero OrElse Form.LoginBox.Handle = IntPtr.Zero Then Return
        Dim CrossThread As Boolean
        AddHandler Form.LoginBox.TextChanged, Sub() CrossThread = CrossThread Or Form.LoginBox.InvokeRequired
        Dim Queue = CType(GetType(MainForm).GetField("MessageQueue", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form), BlockingQueue(Of String))
        Queue.Enqueue("robotuser" & Main.CmdSep & "robot@example.com")
        Queue.Enqueue("busy" & Main.CmdSep & "false")
        Form.ProcessMessagesNoWait()
        Dim Waited = Diagnostics.Stopwatch.StartNew
        While Form.LoginBox.Text <> "robot@example.com" AndAlso Waited.ElapsedMilliseconds < 10000
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Queue.Stop()
        AppDomain.CurrentDomain.SetData("Result", Form.LoginBox.Text & " " & CrossThread)
    End Sub

    ' Submit sends the chosen file with its options (the paper from the printer's own list) to the
    ' cloud printer picked from the list the service sent, and keeps the file in the recent-file
    ' list (here under a test key).
    <Fact>
    Public Sub SubmitSendsTheFileToTheChosenPrinter()
        Dim Document = Path.Combine(Path.GetTempPath, "ControllerJobTests.txt")
        Assert.Equal("submit|gcp-1|Report|" & Document & "|txt||2|Landscape|100|A4|False " & Document, RunInController(AddressOf SubmitFile))
    End Sub

    Private Shared Sub SubmitFile()
        Dim Key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\CloudPrintTests\Controller")
        Key.CreateSubKey("MRF").Close()
        Main.SystemRegistryKey = Key
        Dim Document = Path.Combine(Path.GetTempPath, "ControllerJobTests.txt")
        File.WriteAllText(Document, "page")
        Try
            Using Service = ServiceSocket()
                Dim Form As New SubmitForm With {.MainForm = New MainForm}
                If Form.PrinterList.Handle = IntPtr.Zero Then Return
                Form.IncludeLocalBox.Checked = True
                Form.PrinterListItem(String.Join(Main.CmdSep, "printerlistitem", "Office", "gcp-1", "GOOGLE", "", "", "", "", "ONLINE", "Office", "A4", "me", "", "", "", "", ""))
                Form.PrinterList.Items(0).Selected = True
                Form.FileListBox.Text = Document
                Form.TitleBox.Text = "Report"
                Form.CopiesBox.Value = 2
                Form.LandscapeBox.Checked = True
                Handler(Form, "SubmitButton_Click")
                AppDomain.CurrentDomain.SetData("Result", Received(Service, 1) & " " & Key.OpenSubKey("MRF").GetValue("0"))
            End Using
        Finally
            File.Delete(Document)
            Key.Close()
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\CloudPrintTests\Controller")
        End Try
    End Sub

    ' Closing the window takes its tray icon and menu with it, so none is left to the finalizer at
    ' exit.
    <Fact>
    Public Sub ClosingTheWindowRemovesItsTrayIcon()
        Assert.True(RunInController(AddressOf DisposeWindow))
    End Sub

    ' A close asked for while the printers load is refused, and the window goes on taking the
    ' service's messages.
    <Fact>
    Public Sub CloseRefusedWhilePrintersLoadKeepsTheMessages()
        Assert.Equal("True True", RunInController(AddressOf CloseWhileLoading))
    End Sub

    Private Shared Sub CloseWhileLoading()
        Dim Key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\CloudPrintTests\Controller")
        Main.SystemRegistryKey = Key
        Try
            Dim Form As New MainForm
            GetType(MainForm).GetField("PrinterLoadInProgress", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Form, True)
            Dim Closing As New FormClosingEventArgs(CloseReason.UserClosing, False)
            GetType(MainForm).GetMethod("MainForm_FormClosing", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {Form, Closing})
            Dim Queue = CType(GetType(MainForm).GetField("MessageQueue", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form), BlockingQueue(Of String))
            AppDomain.CurrentDomain.SetData("Result", Closing.Cancel & " " & Queue.Enqueue("busy" & Main.CmdSep & "false"))
        Finally
            Key.Close()
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\CloudPrintTests\Controller")
        End Try
    End Sub

    ' A double click on the printer list away from any printer opens no name editor.
    <Fact>
    Public Sub DoubleClickOffThePrintersOpensNoEditor()
        Assert.Equal(False, RunInController(AddressOf DoubleClickEmptyArea))
    End Sub

    Private Shared Sub DoubleClickEmptyArea()
        Dim Form As New MainForm
        If Form.PrinterList.Handle = IntPtr.Zero Then Return
        Dim At As New MouseEventArgs(MouseButtons.Left, 2, 5, 60, 0)
        GetType(MainForm).GetMethod("PrinterList_MouseDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {Form.PrinterList, At})
        GetType(MainForm).GetMethod("PrinterList_MouseDoubleClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, {Form.PrinterList, At})
        AppDomain.CurrentDomain.SetData("Result", Form.DisplayNameInputBox.Visible)
    End Sub

    ' Upload Trace Files hands the Controller's trace to the web services and deletes it; when the
    ' upload fails the error is shown and the trace is kept.
    <Fact>
    Public Sub UploadTraceFilesReportsAFailedUpload()
        Using Cloud As New CloudPrintServerFixture
            Assert.Equal("Trace file upload complete. 1 / True True", RunInController(AddressOf UploadTraces, {Cloud.Url & "/", Cloud.Data}))
        End Using
    End Sub

    Private Shared Sub UploadTraces()
        Dim Cloud = CType(AppDomain.CurrentDomain.GetData("Argument"), String())
        Dim Folder = Path.GetDirectoryName(GetType(MainForm).Assembly.Location)
        Dim Key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\CloudPrintTests\Controller")
        Main.SystemRegistryKey = Key
        Main.ProxyId = "tracetest"
        Dim Results As New List(Of String)
        Try
            Dim Form As New MainForm
            ' Closes the message box that reports a failure.
            Dim Closer As New Timer With {.Interval = 200}
            AddHandler Closer.Tick, Sub()
                                        For Each Box In Application.OpenForms.OfType(Of Form).Where(Function(f) f IsNot Form).ToList
                                            Box.Close()
                                        Next
                                    End Sub
            Closer.Start()
            For Each Url In {Cloud(0), "http://127.0.0.1:1/"}
                Main.WebServicesUrl1 = Url : Main.WebServicesUrl2 = Url
                File.WriteAllText(Path.Combine(Folder, "cloudprintcontroller.exe.tra"), "trace")
                GetType(MainForm).GetMethod("UploadTraceFiles", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, Nothing)
                If Url = Cloud(0) Then
                    Results.Add(Form.StatusMessage.Text & " " & Directory.GetFiles(Path.Combine(Cloud(1), "webservices"), "*-tracetest-*-cloudprintcontroller.tra").Length)
                Else
                    Results.Add(Form.StatusMessage.Text.StartsWith("Unable to upload") & " " & (Directory.GetFiles(Folder, "*-cloudprintcontroller.tra").Length = 1))
                End If
            Next
            Closer.Stop()
        Finally
            Key.Close()
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\CloudPrintTests\Controller")
            For Each Trace In Directory.GetFiles(Folder, "*.tra")
                File.Delete(Trace)
            Next
        End Try
        AppDomain.CurrentDomain.SetData("Result", String.Join(" / ", Results))
    End Sub

    Private Shared Sub DisposeWindow()
        Dim Form As New MainForm
        Dim Removed As Boolean
        AddHandler Form.TrayIcon.Disposed, Sub() Removed = True
        Form.Dispose()
        AppDomain.CurrentDomain.SetData("Result", Removed And Form.TrayContextMenu.IsDisposed)
    End Sub

End Class
