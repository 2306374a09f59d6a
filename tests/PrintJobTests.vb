Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Microsoft.Win32
Imports CloudPrintService
Imports CloudPrintService.GoogleCloudPrint
Imports CloudPrintService.GoogleCloudPrint.DeviceDescription

' Cloud jobs reaching the local printers: fetched by polling or on the XMPP push, downloaded,
' printed (PDF and RAW on the CUPS queue CloudPDF, an Email printer, a Disk printer, a fax) and
' reported back to the stand-in cloud, and the rules ProcessJobs applies, through the service's own code.
<Collection("Service registry")>
Public Class PrintJobTests
    Implements IClassFixture(Of CloudPrintServerFixture)

    Private Const PrintersKey As String = "Software\CloudPrintJobTests"
    Private ReadOnly Cloud As CloudPrintServerFixture
    Private Status As UdpClient

    Public Sub New(ByVal Cloud As CloudPrintServerFixture)
        Me.Cloud = Cloud
    End Sub

    ''' <summary>
    ''' Signs in, registers CloudPDF, an Email and a Disk printer and turns the status messages to
    ''' a local port; gives back a step that undoes it.
    ''' </summary>
    Private Function Start() As Action
        Dim Restore = ServiceGcpTests.SignIn(Cloud)
        Dim Key As RegistryKey = Registry.CurrentUser.CreateSubKey(PrintersKey & "\Printers")
        Key.CreateSubKey("CloudPDF").SetValue("Enabled", 1)
        For Each Kind In {"Email", "Disk"}
            Dim p As RegistryKey = Key.CreateSubKey(Kind & "Printer")
            p.SetValue("Enabled", 1)
            p.SetValue("Type", Kind)
            p.SetValue("Recipients", "office@example.com")
        Next
        Main.PrintersRegistryKey = Key
        Main.MonitorDirectories = False
        ' Printers keep their cloud ids between tests; held jobs of an earlier test are dropped.
        Array.ForEach(Directory.GetFiles(Main.FileDirectory, "*.json"), Sub(f) File.Delete(f))
        Main.GetPrinters()
        Main.MatchPrintersToCloudPrint()
        Main.ProgramState = Main.ProgramStates.ProcessJobs
        Main.MultiThread = False
        Main.StopPrinting = False
        Status = New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
        Status.Client.ReceiveTimeout = 100
        Main.IPSendPoint.Port = CType(Status.Client.LocalEndPoint, IPEndPoint).Port
        Return Sub()
                   Main.JabberReconnect = 0
                   If Main.Jabber IsNot Nothing Then Main.Jabber.Close()
                   Main.Jabber = Nothing
                   Status.Close()
                   Main.QuietPeriodAction = 0
                   Main.BlackListedUsersAction = 0
                   Registry.CurrentUser.DeleteSubKeyTree(PrintersKey)
                   Restore()
               End Sub
    End Function

    Private Function Printer(ByVal Type As String) As WindowsPrinter
        Return Main.LocalPrinters.First(Function(p) p.Type = Type AndAlso (Type <> "Windows" OrElse p.Name = "CloudPDF"))
    End Function

    ''' <summary>
    ''' Submits a file to a local printer's cloud printer, as another user's client would.
    ''' </summary>
    Private Function Submit(ByVal Local As WindowsPrinter, ByVal FilePath As String, ByVal Type As String, Optional ByVal Ticket As CloudJobTicket = Nothing) As String
        Dim Job As New Job(FilePath, Type, Path.GetFileName(FilePath))
        Job.CloudTicket = If(Ticket, New CloudJobTicket)
        Main.GCP.GetPrinterInfo(Local.Id, 2).SubmitJob(Job)
        Return Job.Id
    End Function

    ''' <summary>
    ''' The job as the cloud keeps it; Nothing once deleted.
    ''' </summary>
    Private Function CloudJob(ByVal Id As String) As Job
        Return Main.GCP.GetPrintJobs("", "").FirstOrDefault(Function(j) j.Id = Id)
    End Function

    Private Function WaitFor(ByVal Condition As Func(Of Boolean), Optional ByVal Seconds As Integer = 30) As Boolean
        Dim Deadline As Date = Now.AddSeconds(Seconds)
        While Not Condition() AndAlso Now < Deadline
            Thread.Sleep(200)
        End While
        Return Condition()
    End Function

    Private Function Messages() As List(Of String)
        Dim List As New List(Of String)
        Try
            While True
                Dim From As IPEndPoint = Nothing
                List.Add(Text.Encoding.UTF8.GetString(Status.Receive(From)))
            End While
        Catch ex As SocketException
        End Try
        Return List
    End Function

    Private Function WritePdf(ByVal Pages As Integer) As String
        Dim FileName As String = Path.Combine(Cloud.Data, Guid.NewGuid.ToString("N") & ".pdf")
        Using Doc As New PdfSharp.Pdf.PdfDocument
            For i As Integer = 1 To Pages
                Doc.AddPage()
            Next
            Doc.Save(FileName)
        End Using
        Return FileName
    End Function

    ''' <summary>
    ''' The folder cups-pdf writes to (its "Out" setting, ${HOME} being root's).
    ''' </summary>
    Private Shared Function CupsPdfFolder() As String
        Dim Line = File.ReadAllLines("/etc/cups/cups-pdf.conf").FirstOrDefault(Function(l) l.StartsWith("Out "))
        Return If(Line Is Nothing, "/var/spool/cups-pdf/ANONYMOUS", Line.Substring(4).Trim.Replace("${HOME}", "/root"))
    End Function

    ''' <summary>
    ''' Waits for a PDF from cups-pdf written after Since that passes Check (pages, landscape).
    ''' </summary>
    Private Function CupsPdf(ByVal Since As Date, ByVal Check As Func(Of Integer, Boolean, Boolean)) As String
        Dim Found As String = Nothing
        WaitFor(Function()
                    For Each f In Directory.GetFiles(CupsPdfFolder, "*.pdf").Where(Function(x) File.GetLastWriteTime(x) >= Since.AddSeconds(-1))
                        Try
                            Dim Reader As New Sorax
                            Reader.OpenPDF(f, Nothing, Nothing)
                            Dim Pages As Integer = Reader.PageCount
                            Reader.ClosePDF()
                            If Check(Pages, Reader.IsPDFLandscape(f)) Then Found = f : Return True
                        Catch ex As Exception
                        End Try
                    Next
                    Return False
                End Function, 60)
        Return Found
    End Function

    ' Polling fetches a PDF job; its ticket's copies, orientation and open page range (2 to the
    ' end) go to the CUPS queue; the cloud gets IN_PROGRESS, then DONE with pages x copies.
    <Fact>
    Public Sub PdfJobPrintsOnTheCupsQueue()
        Dim Undo = Start()
        Try
            Dim Local = Printer("Windows")
            Dim Ticket As New CloudJobTicket
            Ticket.print.SetCopies(2)
            Ticket.print.SetOrientation(OrientationOption.OrientationType.LANDSCAPE)
            Ticket.print.page_range = New PageRangeTicketItem
            Ticket.print.page_range.interval.Add(New PageRangeInterval(2))
            Main.AlarmsEnabled = True
            Dim Since As Date = Now
            Dim Id = Submit(Local, WritePdf(3), "application/pdf", Ticket)
            Main.ProcessPrinters()
            Dim Done = CloudJob(Id)
            Assert.Equal("DONE", Done.Status)
            Assert.Equal(4, Done.PageCount)
            Assert.Equal(4, Local.PageCount)
            Assert.NotNull(CupsPdf(Since, Function(Pages, Landscape) Pages = 2 AndAlso Landscape))
            Dim Sent = Messages()
            Assert.Contains(Sent, Function(m) m.StartsWith("jobdone" & Main.CmdSep & "Job '"))
            Assert.Contains("alarm", Sent)
        Finally
            Main.AlarmsEnabled = False
            Undo()
        End Try
    End Sub

    ' With XMPP on, the push starts the printer's thread and a RAW job goes to the queue through
    ' the winspool stand-in; a ping keeps the link, a dropped one is restarted and the next push
    ' is still served.
    <Fact>
    Public Sub PushedRawJobPrintsAndDroppedLinkIsRestarted()
        Dim Undo = Start()
        Try
            Dim Local = Printer("Windows")
            Main.MultiThread = True
            Main.JabberReconnect = 1
            Main.JabberRestartCount = 0
            Main.JabberRestartThread()
            Assert.True(WaitFor(Function() Main.Jabber.Connected), "xmpp not connected")
            Dim Raw As String = Path.Combine(Cloud.Data, "page.ps")
            File.WriteAllText(Raw, "%!PS" & vbLf & "/Helvetica findfont 24 scalefont setfont 72 700 moveto (RAW) show showpage" & vbLf)
            Dim Since As Date = Now
            Dim Id = Submit(Local, Raw, "application/octet-stream")
            Assert.True(WaitFor(Function() CloudJob(Id).Status = "DONE"), CloudJob(Id).Status)
            Assert.NotNull(CupsPdf(Since, Function(Pages, Landscape) Pages = 1))

            Main.Jabber.Ping()
            Thread.Sleep(500)
            Assert.True(Main.Jabber.Connected, "ping dropped the link")
            Dim First As JabberChannel = Main.Jabber
            Dim Client = CType(GetType(JabberChannel).GetField("Client", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(First), TcpClient)
            Client.Client.Shutdown(SocketShutdown.Both)
            Assert.True(WaitFor(Function() Main.Jabber IsNot First AndAlso Main.Jabber.Connected), "xmpp not restarted")
            Assert.Equal(1, Main.JabberRestartCount)
            Id = Submit(Local, Raw, "application/octet-stream")
            Assert.True(WaitFor(Function() CloudJob(Id).Status = "DONE"), CloudJob(Id).Status)
        Finally
            Undo()
        End Try
    End Sub

    ' An Email printer mails the file with the template's fields filled to the job's recipients;
    ' with DeleteGCPHistory the job is then deleted from the cloud.
    <Fact>
    Public Sub EmailPrinterMailsTheJob()
        Dim Undo = Start()
        Try
            Main.SmtpEnabled = True
            Main.SmtpSender = "service@localhost"
            Main.SmtpFrom = "printer@localhost"
            Main.SmtpServer = "127.0.0.1"
            Main.SmtpPort = Cloud.SmtpPort
            Main.DeleteGCPHistory = True
            Dim Ticket As New CloudJobTicket
            Ticket.print.AddVendorTicketItem("EmailRecipients", "boss@example.com")
            Dim Id = Submit(Printer("Email"), WritePdf(2), "application/pdf", Ticket)
            Main.ProcessPrinters()
            Assert.Null(CloudJob(Id))
            Dim Mail As String = Directory.GetFiles(Path.Combine(Cloud.Data, "mail")).Select(Function(f) File.ReadAllText(f)).Single(Function(m) m.Contains(Id.Replace("-", "")))
            Assert.Contains("RCPT TO:<boss@example.com>", Mail)
            ' The HTML body is the base64 block after the text/html part's headers.
            Dim Lines = Mail.Replace(vbCr, "").Split(CChar(vbLf))
            Dim i As Integer = Array.FindIndex(Lines, Function(l) l.Contains("text/html"))
            While Lines(i).Trim.Length > 0 : i += 1 : End While
            Dim Base64 As New Text.StringBuilder
            i += 1
            While Lines(i).Trim.Length > 0 : Base64.Append(Lines(i).Trim) : i += 1 : End While
            Dim Body = Text.Encoding.UTF8.GetString(Convert.FromBase64String(Base64.ToString))
            Assert.Contains(Id, Body)
            Assert.DoesNotContain("[TITLE]", Body)
            Assert.Equal(2, Printer("Email").PageCount)
        Finally
            Main.DeleteGCPHistory = False
            Main.SmtpEnabled = False
            Undo()
        End Try
    End Sub

    ' A Disk printer saves a job only under a Pro licence; the free edition reports the job done
    ' and keeps nothing.
    <Fact>
    Public Sub DiskPrinterSavesNothingWithoutPro()
        Dim Undo = Start()
        Try
            Dim Id = Submit(Printer("Disk"), WritePdf(1), "application/pdf")
            Main.ProcessPrinters()
            Assert.Equal("DONE", CloudJob(Id).Status)
            Assert.False(Directory.Exists(Main.FileDirectory & "Archives\Saved\"))
        Finally
            Undo()
        End Try
    End Sub

    ' A fax printer sends each rendered page, to the number the job names, through the fax
    ' stand-in's outbox.
    <Fact>
    Public Sub FaxPrinterSendsThePages()
        Dim Undo = Start()
        Dim Outbox As String = Path.Combine(Cloud.Data, "fax")
        Try
            Environment.SetEnvironmentVariable("FAX_FOLDER", Outbox)
            Dim Local = Printer("Windows")
            Local.IsMSFax = True
            Dim Ticket As New CloudJobTicket
            Ticket.print.AddVendorTicketItem("FaxTarget", "555-1234")
            Dim Id = Submit(Local, WritePdf(2), "application/pdf", Ticket)
            Main.ProcessPrinters()
            Assert.Equal("DONE", CloudJob(Id).Status)
            Dim Sent As String = Directory.GetDirectories(Outbox).Single
            Assert.Equal(2, Directory.GetFiles(Sent, "*.tiff").Length)
            Assert.Contains("To: 555-1234", File.ReadAllText(Path.Combine(Sent, "fax.txt")))
            ' A ten-digit number with its area code is a number too, not a contact name.
            Ticket = New CloudJobTicket
            Ticket.print.AddVendorTicketItem("FaxTarget", "555-123-4567")
            Id = Submit(Local, WritePdf(1), "application/pdf", Ticket)
            Main.ProcessPrinters()
            Assert.Equal("DONE", CloudJob(Id).Status)
            Assert.Single(Directory.GetDirectories(Outbox), Function(d) File.ReadAllText(Path.Combine(d, "fax.txt")).Contains("To: 555-123-4567"))
        Finally
            Environment.SetEnvironmentVariable("FAX_FOLDER", Nothing)
            Undo()
        End Try
    End Sub

    ' Quiet periods defer, skip or delete jobs; blacklisted owners' jobs are skipped or deleted.
    <Fact>
    Public Sub QuietPeriodsAndBlackListedUsers()
        Dim Undo = Start()
        Try
            Dim Local = Printer("Email")
            Main.QuietPeriods = StrDup(168, "3")
            Dim Results As New List(Of String)
            For Each Action In {1, 2, 3}
                Main.QuietPeriodAction = Action
                Dim Id = Submit(Local, WritePdf(1), "application/pdf")
                Main.ProcessPrinters()
                Results.Add(If(CloudJob(Id)?.Status, "deleted"))
                If Action = 1 Then Main.GCP.DeleteJob(Id)
            Next
            Main.QuietPeriodAction = 0
            Main.BlackListedUsers = {"someone@example.com", "USER@localhost"}
            For Each Action In {1, 2}
                Main.BlackListedUsersAction = Action
                Dim Id = Submit(Local, WritePdf(1), "application/pdf")
                Main.ProcessPrinters()
                Results.Add(If(CloudJob(Id)?.Status, "deleted"))
            Next
            Assert.Equal({"QUEUED", "ERROR", "deleted", "ERROR", "deleted"}, Results)
            Assert.Equal(0, Local.JobCount)
        Finally
            Main.BlackListedUsers = {""}
            Undo()
        End Try
    End Sub

    ' A held printer keeps its jobs (HELD in the cloud); a released job and "printheld" print
    ' them. A suspended printer fetches nothing; cancel ends the active job.
    <Fact>
    Public Sub HeldSuspendedAndCancelledJobs()
        Dim Undo = Start()
        Try
            Dim Local = Printer("Email")
            Main.SmtpEnabled = True
            Main.SmtpSender = "service@localhost"
            Main.SmtpFrom = "printer@localhost"
            Main.SmtpServer = "127.0.0.1"
            Main.SmtpPort = Cloud.SmtpPort
            Main.UpdatePrinter(Local.Name, "held")
            Dim First = Submit(Local, WritePdf(1), "application/pdf")
            Dim Second = Submit(Local, WritePdf(1), "application/pdf")
            Main.ProcessPrinters()
            Assert.Equal("HELD", CloudJob(First).Status)
            Assert.Equal(2, Local.GetHeldJobs(False).Count)
            Main.JobCommand(Local.Id, First, "release")
            Assert.True(WaitFor(Function() CloudJob(First).Status = "DONE"))
            Assert.Equal("HELD", CloudJob(Second).Status)
            WaitFor(Function() Not Local.PrintProcessRunning)
            Main.UpdatePrinter(Local.Name, "printheld")
            Assert.True(WaitFor(Function() CloudJob(Second).Status = "DONE" AndAlso Not Local.PrintProcessRunning))
            Assert.Empty(Local.GetHeldJobs(False))
            Main.UpdatePrinter(Local.Name, "held")
            WaitFor(Function() Not Local.PrintProcessRunning)

            Main.UpdatePrinter(Local.Name, "suspend")
            Dim Third = Submit(Local, WritePdf(1), "application/pdf")
            Main.ProcessPrinters()
            Assert.Equal("QUEUED", CloudJob(Third).Status)
            Main.UpdatePrinter(Local.Name, "suspend")
            Main.UpdatePrinter(Local.Name, "cancel")
            Main.ProcessPrinters()
            Assert.Equal("ERROR", CloudJob(Third).Status)
            Assert.Equal(2, Local.JobCount)
        Finally
            Main.SmtpEnabled = False
            Undo()
        End Try
    End Sub

    ' While a job prints, the controller hears that its printer is Printing; the printer menu's
    ' Cancel then stops that job, which the cloud gets as ERROR.
    <Fact>
    Public Sub PrintingJobIsShownAndCancelled()
        Dim Undo = Start()
        Try
            Dim Local = Printer("Windows")
            Dim Id = Submit(Local, WritePdf(60), "application/pdf")
            Main.ProcessPrinter(Local.Id)
            Assert.True(WaitFor(Function() Local.Status = "Printing"))
            Assert.Contains(Messages(), Function(m) m.StartsWith("printer" & Main.CmdSep & Local.Name & Main.CmdSep & "Printing"))
            Main.UpdatePrinter(Local.Name, "cancel")
            Assert.True(WaitFor(Function() Not Local.PrintProcessRunning AndAlso CloudJob(Id).Status = "ERROR"))
        Finally
            Undo()
        End Try
    End Sub

    ' A job pushed while its printer prints another is printed right after it, with no poll.
    <Fact>
    Public Sub JobPushedWhilePrintingIsPrinted()
        Dim Undo = Start()
        Try
            Dim Local = Printer("Windows")
            Dim First = Submit(Local, WritePdf(20), "application/pdf")
            Main.ProcessPrinter(Local.Id)
            Assert.True(WaitFor(Function() Local.Status = "Printing"))
            Dim Second = Submit(Local, WritePdf(1), "application/pdf")
            Main.ProcessPrinter(Local.Id)
            Assert.True(WaitFor(Function() Not Local.PrintProcessRunning AndAlso CloudJob(Second).Status = "DONE"), CloudJob(Second).Status)
            Assert.Equal("DONE", CloudJob(First).Status)
        Finally
            Undo()
        End Try
    End Sub

    ' A monochrome job on the colour queue comes out black and white at the Monochrome Threshold:
    ' a dark gray page (under half) prints black.
    <Fact>
    Public Sub MonochromeThresholdPrintsBlackAndWhite()
        Dim Undo = Start()
        Try
            Main.MonochromeThreshold = 5
            Dim Gray As String = Path.Combine(Cloud.Data, "gray.pdf")
            Using Doc As New PdfSharp.Pdf.PdfDocument
                Dim Page = Doc.AddPage()
                Using g = PdfSharp.Drawing.XGraphics.FromPdfPage(Page)
                    g.DrawRectangle(New PdfSharp.Drawing.XSolidBrush(PdfSharp.Drawing.XColor.FromArgb(80, 80, 80)), 0, 0, Page.Width.Point, Page.Height.Point)
                End Using
                Doc.Save(Gray)
            End Using
            Dim Ticket As New CloudJobTicket
            Ticket.print.SetColor(ColorOption.ColorType.STANDARD_MONOCHROME, "")
            Dim Since As Date = Now
            Dim Id = Submit(Printer("Windows"), Gray, "application/pdf", Ticket)
            Main.ProcessPrinters()
            Assert.Equal("DONE", CloudJob(Id).Status)
            Dim Printed = CupsPdf(Since, Function(Pages, Landscape) Pages = 1)
            Dim Reader As New Sorax
            Reader.OpenPDF(Printed, Nothing, Nothing)
            Using Canvas As New Drawing.Bitmap(1, 1), g = Drawing.Graphics.FromImage(Canvas), Shown As Drawing.Bitmap = Reader.GetPageBitmap(1, g, 0, 36)
                Assert.True(Shown.GetPixel(Shown.Width \ 2, Shown.Height \ 2).R < 20)
            End Using
            Reader.ClosePDF()
        Finally
            Main.MonochromeThreshold = 0
            Undo()
        End Try
    End Sub

    ''' <summary>
    ''' Prints the PDF on CloudPDF with the ticket and gives back its one printed sheet at 36 dpi.
    ''' </summary>
    Private Function PrintedSheet(ByVal Pdf As String, ByVal Ticket As CloudJobTicket) As Drawing.Bitmap
        ' CupsPdf allows a second, so the sheet of the job before is not taken for this one.
        Thread.Sleep(1100)
        Dim Since As Date = Now
        Dim Id = Submit(Printer("Windows"), Pdf, "application/pdf", Ticket)
        Main.ProcessPrinters()
        Assert.Equal("DONE", CloudJob(Id).Status)
        Dim Reader As New Sorax
        Reader.OpenPDF(CupsPdf(Since, Function(Pages, Landscape) Pages = 1), Nothing, Nothing)
        Using Canvas As New Drawing.Bitmap(1, 1), g = Drawing.Graphics.FromImage(Canvas)
            PrintedSheet = Reader.GetPageBitmap(1, g, 0, 36)
        End Using
        Reader.ClosePDF()
    End Function

    ' Scaled pages keep to the sheet. Two per sheet at half size through the Graphics transform
    ' (formatting mode 1): the second page, black, fills the lower half. The black page alone at
    ' 80%, centered (the default): it starts a tenth in, so the sheet's top-left quarter is black.
    <Fact>
    Public Sub ScaledPagesArePlacedOnTheSheet()
        Dim Undo = Start()
        Try
            Dim Pdf As String = Path.Combine(Cloud.Data, "white-black.pdf")
            Using Doc As New PdfSharp.Pdf.PdfDocument
                Doc.AddPage()
                Dim Page = Doc.AddPage()
                Using g = PdfSharp.Drawing.XGraphics.FromPdfPage(Page)
                    g.DrawRectangle(PdfSharp.Drawing.XBrushes.Black, 0, 0, Page.Width.Point, Page.Height.Point)
                End Using
                Doc.Save(Pdf)
            End Using
            Main.PageFormattingMode = 1
            Dim Ticket As New CloudJobTicket
            Ticket.print.AddVendorTicketItem("PagesPerSheet", "2")
            Ticket.print.AddVendorTicketItem("PageScalingFactor", "50")
            Using Sheet = PrintedSheet(Pdf, Ticket)
                Assert.True(Sheet.GetPixel(Sheet.Width \ 4, Sheet.Height * 9 \ 10).R < 20, "2-up")
            End Using
            Main.PageFormattingMode = 2
            Ticket = New CloudJobTicket
            Ticket.print.page_range = New PageRangeTicketItem
            Ticket.print.page_range.interval.Add(New PageRangeInterval(2))
            Ticket.print.AddVendorTicketItem("PageScalingFactor", "80")
            Using Sheet = PrintedSheet(Pdf, Ticket)
                Assert.True(Sheet.GetPixel(Sheet.Width \ 4, Sheet.Height \ 4).R < 20, "80%")
            End Using
        Finally
            Main.PageFormattingMode = 2
            Undo()
        End Try
    End Sub

    ' RAW data goes to the queue from a file that another reader holds open.
    <Fact>
    Public Sub RawFileOpenElsewherePrints()
        Dim Raw As String = Path.Combine(Cloud.Data, "open.ps")
        File.WriteAllText(Raw, "%!PS" & vbLf & "showpage" & vbLf)
        Using Reader As New FileStream(Raw, FileMode.Open, FileAccess.Read, FileShare.Read)
            Assert.Equal(0, RawPrinterHelper.SendFileToPrinter("CloudPDF", "open", Raw))
        End Using
    End Sub

    ' A job that cannot print is reported ERROR and counted; the controller hears the cause.
    <Fact>
    Public Sub FailingJobIsReported()
        Dim Undo = Start()
        Try
            Dim Local = Printer("Windows")
            Dim Broken As String = Path.Combine(Cloud.Data, "broken.pdf")
            File.WriteAllText(Broken, "%PDF-1.4 not really")
            Dim Id = Submit(Local, Broken, "application/pdf")
            Main.ProcessPrinters()
            Assert.Equal("ERROR", CloudJob(Id).Status)
            Assert.Equal(1, Local.ErrorCount)
            Dim Report = Messages.Single(Function(m) m.StartsWith("joberror"))
            Assert.Matches("failed on CloudPDF\.\r\n.+", Report)
            ' With Log Errors to Disk File the error is in the error log as well.
            Main.LogErrorsToDisk = True
            Submit(Local, Broken, "application/pdf")
            Main.ProcessPrinters()
            Assert.Matches(";CloudPrintService;.*Exception", File.ReadAllText(Main.FileDirectory & "Log Files/error-" & Now.ToString("yyyyMM") & ".log"))
        Finally
            Main.LogErrorsToDisk = False
            Undo()
        End Try
    End Sub

    ' The slips of issue 6: a job with nothing set traces, an open page range shows, and a held
    ' job of a printer that is not local is released to no other printer.
    <Fact>
    Public Sub SlipsOnThePrintPath()
        Assert.Contains("tickurl:", New Job().ToString)
        Dim Range As New PageRangeTicketItem
        Range.AddRange(3, 0)
        Assert.Contains("start=3;end=notset", Range.ToString)

        Dim Undo = Start()
        Try
            Dim Local = Printer("Email")
            Main.UpdatePrinter(Local.Name, "held")
            Dim Id = Submit(Local, WritePdf(1), "application/pdf")
            Main.ProcessPrinters()
            Main.LocalPrinters.Remove(Local)
            Main.JobCommand(Local.Id, Id, "release")
            Thread.Sleep(1000)
            Assert.Equal("HELD", CloudJob(Id).Status)
            Assert.All(Main.LocalPrinters, Sub(p) Assert.False(p.PrintProcessRunning))
        Finally
            Undo()
        End Try
    End Sub

End Class
