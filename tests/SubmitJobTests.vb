Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Microsoft.Win32
Imports CloudPrintService
Imports CloudPrintService.GoogleCloudPrint

' The service's submission, monitored folders, job tracking, lists, job commands and
' housekeeping, with the test playing the Controller over UDP against the stand-in cloud.
<Collection("Service registry")>
Public Class SubmitJobTests
    Implements IClassFixture(Of CloudPrintServerFixture)

    ''' <summary>
    ''' The test binds this port as the Controller, and the service's status port is Port + 1, which
    ''' is where Ask sends. The shared client is bound once, and every test in the class uses it.
    ''' </summary>
    Private Const Port As Integer = 17471
    Private Shared ReadOnly Controller As New UdpClient(New IPEndPoint(IPAddress.Loopback, Port))
    ''' <summary>
    ''' The status port lives in Main and stays open across tests, so only the first Start opens it.
    ''' </summary>
    Private Shared PortOpen As Boolean
    Private ReadOnly Cloud As CloudPrintServerFixture
    ''' <summary>
    ''' Start sets this each time to the cloud's record of the CUPS queue.
    ''' </summary>
    Private Printer As GCPPrinter

    Public Sub New(ByVal Cloud As CloudPrintServerFixture)
        Me.Cloud = Cloud
    End Sub

    ''' <summary>
    ''' Signs in, registers the CUPS queue and opens the service's UDP port as its start-up does.
    ''' </summary>
    Private Function Start() As Action
        ' SignIn hands back its own undo action; the cleanup returned below calls it last.
        Dim Restore = ServiceGcpTests.SignIn(Cloud)
        Dim TestKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\CloudPrintSubmitTests\Printers")
        TestKey.CreateSubKey("CloudPDF").SetValue("Enabled", 1)
        Main.PrintersRegistryKey = TestKey
        ' Folder monitoring stays off here. MonitoredFolderSubmitsFilesAndSpoolFiles starts it
        ' itself through StartDirectoryMonitoring.
        Main.MonitorDirectories = False
        ' ProgramState is set before each step to the state the start-up would be in when it makes
        ' that call.
        Main.ProgramState = Main.ProgramStates.GetLocalPrinters
        Main.GetPrinters()
        Main.ProgramState = Main.ProgramStates.MatchPrinters
        Main.MatchPrintersToCloudPrint()
        Printer = Main.GCP.GetPrinterInfo(Main.LocalPrinters.Single(Function(p) p.Name = "CloudPDF").Id, 2)
        ' Both are reset so each test begins with nothing tracked and no submissions counted. For
        ' example, the submit test expects exactly four tracked jobs and a count of 1.
        Main.SubmittedJobs = New List(Of Job)
        Main.SubmissionCount = 0
        If Not PortOpen Then
            Main.StatusPort = Port
            Main.OpenStatusPort()
            PortOpen = True
        End If
        Main.StartUpCompleted = True
        ' With a 20-second timeout, a reply that never comes makes Receive throw instead of
        ' hanging the test.
        Controller.Client.ReceiveTimeout = 20000
        ' Callers must run this in Finally. It deletes the test's registry key and undoes the
        ' sign-in.
        Return Sub()
                   Main.StartUpCompleted = False
                   Registry.CurrentUser.DeleteSubKeyTree("Software\CloudPrintSubmitTests")
                   Restore()
               End Sub
    End Function

    ''' <summary>
    ''' Sends the fields as the Controller does and gives the replies up to one starting with Last.
    ''' </summary>
    Private Shared Function Ask(ByVal Last As String, ParamArray Fields() As String) As List(Of String)
        Dim From As IPEndPoint = Nothing
        ' Leftover datagrams are drained first so the replies collected below belong to this
        ' request.
        While Controller.Available > 0
            Controller.Receive(From)
        End While
        ' BEL (ChrW(7)) separates the fields, the same separator the replies use.
        Dim Bytes As Byte() = Text.Encoding.UTF8.GetBytes(String.Join(ChrW(7), Fields))
        Controller.Send(Bytes, Bytes.Length, New IPEndPoint(IPAddress.Loopback, Port + 1))
        Dim Replies As New List(Of String)
        ' An empty Last means no reply is read; those callers then poll the cloud instead.
        If Last = "" Then Return Replies
        ' Every datagram is collected up to the first one starting with Last. For example,
        ' Ask("printerlistend", "printerlist") returns all the printerlistitem lines followed by
        ' the end line.
        Do
            Replies.Add(Text.Encoding.UTF8.GetString(Controller.Receive(From)))
        Loop Until Replies.Last.StartsWith(Last)
        Return Replies
    End Function

    Private Function CloudJob(ByVal Title As String) As Job
        ' Submission happens off the request, so the cloud is polled for up to 100 × 200 ms = 20
        ' s. The first job with a matching title wins, and Nothing means it never appeared.
        For i As Integer = 1 To 100
            Dim Found As Job = Main.GCP.GetPrintJobs(Printer.Id, "").FirstOrDefault(Function(j) j.Title = Title)
            If Found IsNot Nothing Then Return Found
            Thread.Sleep(200)
        Next
        Return Nothing
    End Function

    Private Function Stored(ByVal Folder As String, ByVal Job As Job) As String
        Return File.ReadAllText(Path.Combine(Cloud.Data, Folder, Job.Id))
    End Function

    ''' <summary>
    ''' Waits until the stand-in's error service has stored a report holding Text.
    ''' </summary>
    Private Function Reported(ByVal Text As String) As Boolean
        Dim Reports As String = Path.Combine(Cloud.Data, "webservices", "ReportError.txt")
        ' Polls for up to 50 × 200 ms = 10 s, because reports are sent in the background.
        For i As Integer = 1 To 50
            If File.Exists(Reports) AndAlso File.ReadAllText(Reports).Contains(Text) Then Return True
            Thread.Sleep(200)
        Next
        Return False
    End Function

    ' A file with its ticket and tags, a URL, a text file (as HTML) and a Drive link reach the
    ' cloud as the Controller's submit sends them; a deleted source goes; the free edition stops
    ' after three jobs a day until the next day.
    <Fact>
    Public Sub SubmitCommandSendsFileUrlTextAndDriveLink()
        Dim Restore = Start()
        Try
            Dim Source As String = Path.Combine(Cloud.Data, "letter.pdf")
            File.Copy("/usr/share/cups/data/classified.pdf", Source, True)
            ' Fields after the command are printer id, title, path, type, tags separated by ';',
            ' copies, orientation, "100", paper and a final flag. With the flag True, the source
            ' file is gone afterwards, as checked below.
            Ask("", "submit", Printer.Id, "Letter", Source, "pdf", "red;blue", "2", "landscape", "100", "A4", "True")
            Dim Sent As Job = CloudJob("Letter")
            Assert.Equal("application/pdf", Sent.ContentType)
            Assert.Equal({"red", "blue"}, Sent.Tags.Take(2))
            ' The two given tags keep their order, and a guid= tag is added third.
            Assert.StartsWith("guid=", Sent.Tags(2))
            Dim Ticket = Main.GCP.DeserailizeCJT(Stored("tickets", Sent))
            Assert.Equal(2, Ticket.print.GetCopies)
            Assert.Contains("LANDSCAPE", Stored("tickets", Sent))
            Assert.Contains("""vendor_id"":""A4""", Stored("tickets", Sent))
            Assert.False(File.Exists(Source))

            ' For type url, the cloud stores the URL itself as the job's content.
            Ask("", "submit", Printer.Id, "Page", "http://127.0.0.1/report.pdf", "url", "", "1", "", "100", "", "False")
            Assert.Equal("http://127.0.0.1/report.pdf", Stored("files", CloudJob("Page")))
            Dim Note As String = Path.Combine(Cloud.Data, "note.txt")
            File.WriteAllText(Note, "first" & vbCrLf & "second")
            ' A txt file goes up as text/html, with its line breaks turned into <br>.
            Ask("", "submit", Printer.Id, "Note", Note, "txt", "", "1", "", "100", "", "False")
            Dim Html As Job = CloudJob("Note")
            Assert.Equal("text/html", Html.ContentType)
            Assert.Contains("first<br>", Stored("files", Html))
            ' The pause lets the third submission be counted before the fourth arrives.
            Thread.Sleep(500)
            ' A fourth job on the same day is refused with a joberror reply, but its True flag
            ' still removes the source file.
            Dim Reply = Ask("joberror", "submit", Printer.Id, "Fourth", Note, "txt", "", "1", "", "100", "", "True")
            Assert.Contains("Daily Submission Limit Reached", Reply.Last)
            Assert.False(File.Exists(Note))

            ' Moving the last submission back a day starts a new day's count, so after Plan the
            ' count is 1.
            Main.LastSubmissionTime = Now.AddDays(-1)
            Dim Link As String = Path.Combine(Cloud.Data, "plan.gsheet")
            ' The .gsheet file holds JSON, and its url is what reaches the cloud.
            File.WriteAllText(Link, "{""url"": ""https://docs.example/spreadsheets/d/1"", ""doc_id"": ""1""}")
            Ask("", "submit", Printer.Id, "Plan", Link, "gsheet", "", "1", "", "100", "", "False")
            Assert.Equal("https://docs.example/spreadsheets/d/1", Stored("files", CloudJob("Plan")))
            Thread.Sleep(500)
            ' Letter, Page, Note and Plan are tracked; the refused Fourth is not.
            Assert.Equal(4, Main.SubmittedJobs.Count)
            Assert.Equal(1, Main.SubmissionCount)
        Finally
            Restore()
        End Try
    End Sub

    ' One folder per cloud printer with its id; a PDF dropped there and a spool file (made into a
    ' PDF with the spool job's copies) are submitted, an excluded extension is not; a vanished
    ' file does not stop the queue.
    <Fact>
    Public Sub MonitoredFolderSubmitsFilesAndSpoolFiles()
        Dim Restore = Start()
        Try
            Main.SubmissionDirectoryPath = Cloud.Data & "/submit\"
            ' No cloud printer has the name Gone, so StartDirectoryMonitoring is expected to
            ' remove this folder.
            Directory.CreateDirectory(Cloud.Data & "/submit/Gone")
            Main.ProgramState = Main.ProgramStates.StartDirectoryMonitoring
            ' Setting up the folders hands back the next state, CheckStartUP.
            Assert.Equal(Main.ProgramStates.CheckStartUP, Main.StartDirectoryMonitoring())
            Dim Folder As String = Cloud.Data & "/submit/CloudPDF/"
            Assert.False(Directory.Exists(Cloud.Data & "/submit/Gone"))
            ' Each printer folder gets a PrinterId.txt holding its cloud printer id.
            Assert.Equal(Printer.Id, File.ReadAllText(Folder & "PrinterId.txt"))

            ' setup.ini has an excluded extension, so it stays in the folder and never reaches the
            ' cloud.
            File.WriteAllText(Folder & "setup.ini", "x")
            File.Copy("/usr/share/cups/data/classified.pdf", Folder & "dropped.pdf")
            ' The spool job's DEVMODE asks for 3 copies and its job info names the document
            ' Report. The converted PDF is expected under that title with 3 copies in its ticket.
            Dim Spool As String = SpoolfileReaderTests.WriteSpoolFile("Report;alice;\\PC1;CloudPDF;cpwPrint;NT EMF 1.008;1;2;1;0;2;1", SpoolfileReaderTests.EmfPage(100))
            File.Copy(Spool, Folder & "report.spl")
            File.Delete(Spool)
            Assert.Equal("application/pdf", CloudJob("dropped.pdf").ContentType)
            Dim Converted As Job = CloudJob("Report")
            Assert.StartsWith("%PDF", Stored("files", Converted))
            Assert.Equal(3, Main.GCP.DeserailizeCJT(Stored("tickets", Converted)).print.GetCopies)
            Assert.True(File.Exists(Folder & "setup.ini"))
            Assert.DoesNotContain(Main.GCP.GetPrintJobs(Printer.Id, ""), Function(j) j.Title = "setup.ini")

            ' A file gone before its turn no longer holds up the files queued behind it.
            Dim Queued As String = Cloud.Data & "/queued/"
            Directory.CreateDirectory(Queued)
            File.WriteAllText(Queued & "PrinterId.txt", Printer.Id)
            File.Copy("/usr/share/cups/data/classified.pdf", Queued & "behind.pdf")
            ' gone.pdf is never created, yet it is queued ahead of behind.pdf.
            Main.PrintJobQueue.Enqueue(Queued & "gone.pdf")
            Main.PrintJobQueue.Enqueue(Queued & "behind.pdf")
            Main.ProcessJobQueue()
            Assert.NotNull(CloudJob("behind.pdf"))
            ' A file with no printer id beside it fails under its own name.
            Directory.CreateDirectory(Cloud.Data & "/stray/")
            File.WriteAllText(Cloud.Data & "/stray/stray.pdf", "x")
            Dim From As IPEndPoint = Nothing
            ' Draining here means the joberror read below comes from this file.
            While Controller.Available > 0
                Controller.Receive(From)
            End While
            Main.PrintJobQueue.Enqueue(Cloud.Data & "/stray/stray.pdf")
            Main.ProcessJobQueue()
            Dim Reported As String
            Do
                Reported = Text.Encoding.UTF8.GetString(Controller.Receive(From))
            Loop Until Reported.StartsWith("joberror")
            Assert.Contains("Submit of job 'stray.pdf' failed", Reported)
        Finally
            ' The watchers outlive the test in Main.DirectoryMonitors, so they are disposed here.
            For Each Watcher As FileSystemWatcher In Main.DirectoryMonitors
                Watcher.Dispose()
            Next
            Restore()
        End Try
    End Sub

    ' A tracked job in error is reported to the Controller and (on the first pass) to the vendor's
    ' error service, one queued again is "Waiting", and a done job is no longer tracked.
    <Fact>
    Public Sub TrackedJobsReportErrorWaitingAndDone()
        Dim Restore = Start()
        Try
            Dim Source As String = Path.Combine(Cloud.Data, "tracked.pdf")
            File.Copy("/usr/share/cups/data/classified.pdf", Source, True)
            Ask("", "submit", Printer.Id, "Tracked", Source, "pdf", "", "1", "", "100", "", "False")
            Dim Sent As Job = CloudJob("Tracked")
            ' The pause gives the submission time to be added to SubmittedJobs.
            Thread.Sleep(500)
            Assert.Single(Main.SubmittedJobs)

            Dim From As IPEndPoint = Nothing
            While Controller.Available > 0 : Controller.Receive(From) : End While
            ' The job is set to ERROR in the cloud with a message; the next CheckTrackedJobs reads
            ' that status.
            Main.GCP.SendControl(Sent.Id, Job.JobStatusType.ERROR, 0, "paper jam", 2)
            ' Resetting to StartUpTime makes this check count as the first pass, so the vendor
            ' report is sent as well.
            Main.LastErrorReportTime = Main.StartUpTime
            Main.CheckTrackedJobs()
            ' The Controller's message puts the printer id in parentheses; the vendor report below
            ' has no id and uses ";Status=ERROR".
            Assert.Contains("Job Tracked on CloudPDF (" & Printer.Id & ") has not been printed. Status: ERROR", Text.Encoding.UTF8.GetString(Controller.Receive(From)))
            Assert.True(Reported("Job Tracked on CloudPDF has not been printed.;Status=ERROR"))

            ' A QUEUED job is reported to the Controller as "Waiting".
            Main.GCP.SendControl(Sent.Id, Job.JobStatusType.QUEUED, 0, "", 2)
            Main.CheckTrackedJobs()
            Assert.Equal("joberror" & ChrW(7) & "Job Tracked on CloudPDF has not been printed. Status: Waiting", Text.Encoding.UTF8.GetString(Controller.Receive(From)))

            ' A DONE job is dropped from SubmittedJobs.
            Main.GCP.SendControl(Sent.Id, Job.JobStatusType.DONE, 0, "", 2)
            Main.CheckTrackedJobs()
            Assert.Empty(Main.SubmittedJobs)
        Finally
            Restore()
        End Try
    End Sub

    ' The printer list, the job lists, sharing and the job commands answer as the Controller's
    ' windows read them.
    <Fact>
    Public Sub ListsAndJobCommands()
        Dim Restore = Start()
        Try
            Dim Listed = Ask("printerlistend", "printerlist")
            ' Each printer item carries the queue name followed by the cloud printer id.
            Assert.Contains(Listed, Function(m) m.StartsWith("printerlistitem" & ChrW(7) & "CloudPDF" & ChrW(7) & Printer.Id & ChrW(7)))

            Dim Source As String = Path.Combine(Cloud.Data, "listed.pdf")
            File.Copy("/usr/share/cups/data/classified.pdf", Source, True)
            Ask("", "submit", Printer.Id, "Listed", Source, "pdf", "", "1", "", "100", "", "False")
            Dim Sent As Job = CloudJob("Listed")
            ' The first reply names the printer, and each job item holds id, title and status in
            ' that order.
            Dim Jobs = Ask("joblistend", "printerjoblist", "id=" & Printer.Id)
            Assert.StartsWith("joblistprinter" & ChrW(7) & "CloudPDF", Jobs(0))
            Assert.Contains(Jobs, Function(m) m.StartsWith("joblistitem") AndAlso m.Contains(Sent.Id & ChrW(7) & "Listed" & ChrW(7) & "QUEUED"))

            Assert.Contains("bob@example.com", Ask("jobdone", "addshare", Printer.Id, "bob@example.com", "True").Last)
            ' The share list is asked for by printer name, whereas addshare and deleteshare take
            ' the id.
            Assert.Contains(Ask("sharelistend", "printersharelist", "CloudPDF"), Function(m) m.StartsWith("sharelistitem" & ChrW(7) & "bob@example.com"))
            Ask("jobdone", "deleteshare", Printer.Id, "bob@example.com")
            Assert.DoesNotContain(Ask("sharelistend", "printersharelist", "CloudPDF"), Function(m) m.Contains("bob@example.com"))

            Main.GCP.SendControl(Sent.Id, Job.JobStatusType.ERROR, 0, "", 2)
            ' Reprinting a job in error puts it back in QUEUED. No reply is read, so the test
            ' waits a second before checking the cloud.
            Ask("", "job", "CloudPDF", Sent.Id, "reprint")
            Thread.Sleep(1000)
            Assert.Equal(Job.JobStatusType.QUEUED, CloudJob("Listed").JobStatus)

            Dim Submitted As String = Main.FileDirectory & "Archives/Submitted/"
            Directory.CreateDirectory(Submitted)
            ' Archived jobs are named by the job id without hyphens: a .pdf for the content and a
            ' .json written by SerialzeJob. The "+arcsub" list reads these.
            Sent.FilePath = Submitted & Sent.Id.Replace("-", "") & ".pdf"
            File.Copy("/usr/share/cups/data/classified.pdf", Sent.FilePath)
            Sent.SerialzeJob(Submitted & Sent.Id.Replace("-", "") & ".json")
            Assert.Contains(Ask("joblistend", "printerjoblist", "CloudPDF+arcsub"), Function(m) m.Contains(Sent.Id & ChrW(7) & "Listed"))
            ' Resubmitting makes a second cloud job titled Listed, and deletearcsub removes both
            ' archived files, so the checks below expect a count of 2 and an empty match.
            Ask("", "job", "CloudPDF", Sent.Id, "resubmitarcsub")
            Ask("", "job", "CloudPDF", Sent.Id, "deletearcsub")
            Thread.Sleep(2000)
            Assert.Equal(2, Main.GCP.GetPrintJobs(Printer.Id, "").Where(Function(j) j.Title = "Listed").Count)
            Assert.Empty(Directory.GetFiles(Submitted, Sent.Id.Replace("-", "") & ".*"))

            Dim Archived As String = Main.FileDirectory & "Archives/Downloaded/"
            Directory.CreateDirectory(Archived)
            File.WriteAllText(Archived & Sent.Id.Replace("-", "") & ".pdf", "x")
            ' deletearcdl removes the Downloaded archive's file; delete removes the job from the
            ' cloud.
            Ask("", "job", "CloudPDF", Sent.Id, "deletearcdl")
            Ask("", "job", "CloudPDF", Sent.Id, "delete")
            Thread.Sleep(2000)
            Assert.Empty(Directory.GetFiles(Archived, Sent.Id.Replace("-", "") & ".*"))
            Assert.DoesNotContain(Main.GCP.GetPrintJobs(Printer.Id, ""), Function(j) j.Id = Sent.Id)
        Finally
            Restore()
        End Try
    End Sub

    ' The daily clean-up removes archived files older than ArchiveDays; the Controller's test
    ' error reaches the vendor's error service.
    <Fact>
    Public Sub ArchiveCleanupAndErrorReport()
        Dim Restore = Start()
        Try
            Dim Archived As String = Main.FileDirectory & "Archives/Submitted/"
            Directory.CreateDirectory(Archived)
            File.WriteAllText(Archived & "old.pdf", "x")
            ' This file is ArchiveDays + 2 days old (32 days if ArchiveDays is 30), past the
            ' limit; new.pdf keeps today's date.
            File.SetLastWriteTime(Archived & "old.pdf", Now.AddDays(-Main.ArchiveDays - 2))
            File.WriteAllText(Archived & "new.pdf", "x")
            Main.DeleteArchivedJobsThread()
            Assert.Equal({"new.pdf"}, Directory.GetFiles(Archived).Select(Function(f) Path.GetFileName(f)))
            ' Before anything is archived there is no Archives folder, and nothing to clean.
            Dim Files As String = Main.FileDirectory
            ' A folder with no Archives inside must not make the clean-up fail. FileDirectory is
            ' restored in Finally because the other tests build paths from it.
            Main.FileDirectory = Cloud.Data & "/unarchived/"
            Directory.CreateDirectory(Main.FileDirectory)
            Try
                Main.DeleteArchivedJobsThread()
            Finally
                Main.FileDirectory = Files
            End Try

            ' As in the tracked-jobs test, this makes the error report due, so testerror reaches
            ' the vendor's service.
            Main.LastErrorReportTime = Main.StartUpTime
            Ask("", "testerror")
            Assert.True(Reported("message=Test Service Error"))
        Finally
            Restore()
        End Try
    End Sub

    ' The housekeeping loop tells the Controller that the service is busy and renews the sign-in
    ' token once it is older than 11 hours.
    <Fact>
    Public Sub BusyMonitorSendsBusyFlagAndRenewsToken()
        Dim Restore = Start()
        Try
            Dim Token As String = Main.GCP.OAuth2UserTokens.access_token
            ' Twelve hours back is past the 11-hour limit, so the monitor is expected to renew the
            ' token.
            Main.GCP.LastXSRFTime = Now.AddHours(-12)
            Dim From As IPEndPoint = Nothing
            While Controller.Available > 0 : Controller.Receive(From) : End While
            ' Two thread-pool items keep pool threads busy for 3 s while the monitor runs; under
            ' that load the monitor is expected to send busy True.
            For i As Integer = 1 To 2
                ThreadPool.QueueUserWorkItem(Sub() Thread.Sleep(3000))
            Next
            Dim Monitor As New Thread(AddressOf Main.BusyMonitor)
            Monitor.Start()
            Assert.Equal("busy" & ChrW(7) & "True", Text.Encoding.UTF8.GetString(Controller.Receive(From)))
            ' StopPrinting ends the monitor's loop, and Join waits for it before the token checks.
            ' It is reset in Finally.
            Main.StopPrinting = True
            Monitor.Join()
            Assert.NotEqual(Token, Main.GCP.OAuth2UserTokens.access_token)
            Assert.True(Main.GCP.LastXSRFTime > Now.AddMinutes(-1))
        Finally
            Main.StopPrinting = False
            Restore()
        End Try
    End Sub

    ' A held job the Controller lists and releases is printed on its CUPS queue and is done in
    ' the cloud.
    <Fact>
    Public Sub ReleasedHeldJobIsPrinted()
        Dim Restore = Start()
        Try
            Dim Source As String = Path.Combine(Cloud.Data, "held.pdf")
            File.Copy("/usr/share/cups/data/classified.pdf", Source, True)
            Ask("", "submit", Printer.Id, "Held", Source, "pdf", "", "1", "", "100", "", "False")
            Dim Held As Job = CloudJob("Held")
            ' The job's files are fetched for the CUPS queue, then the job is marked HELD and
            ' written to FileDirectory as the id without hyphens plus .json, which the "+held"
            ' list reads.
            Held.GetJobFiles(Main.LocalPrinters.Single(Function(p) p.Name = "CloudPDF"))
            Held.JobStatus = Job.JobStatusType.HELD
            Held.SerialzeJob(Main.FileDirectory & Held.Id.Replace("-", "") & ".json")
            Assert.Contains(Ask("joblistend", "printerjoblist", "CloudPDF+held"), Function(m) m.Contains(Held.Id & ChrW(7) & "Held" & ChrW(7) & "HELD"))
            Ask("", "job", "CloudPDF", Held.Id, "release")
            ' Printing is asynchronous, so the cloud is polled for up to 100 × 300 ms = 30 s; a
            ' job still not DONE fails the assertion after the loop.
            For i As Integer = 1 To 100
                If CloudJob("Held").JobStatus = Job.JobStatusType.DONE Then Exit For
                Thread.Sleep(300)
            Next
            Assert.Equal(Job.JobStatusType.DONE, CloudJob("Held").JobStatus)
        Finally
            Restore()
        End Try
    End Sub

End Class
