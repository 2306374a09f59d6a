Imports System.Drawing
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Xml.Linq
Imports Microsoft.Win32
Imports CloudPrintService
Imports CloudPrintService.GoogleCloudPrint

' The service's start and stop, and the rules they rest on. The tests that change the service's
' registry key share one collection, so they never run at the same time.
<Collection("Service registry")>
Public Class ServiceTests

    Private Shared ReadOnly ServiceDir As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "CloudPrintService", "bin", "Debug", "net48"))

    ''' <summary>
    ''' A Mono registry of the service's own (MONO_REGISTRY_PATH), holding its key with Values and,
    ''' when given, an enabled printer; so no other program's settings reach the run.
    ''' </summary>
    Private Shared Function ServiceRegistry(ByVal Values As Dictionary(Of String, Object), Optional ByVal Printer As String = Nothing) As String
        Dim Root As String = Path.Combine(Path.GetTempPath, "cpsreg-" & Guid.NewGuid.ToString("N"))
        Dim KeyDir As String = Path.Combine(Root, "LocalMachine", "software", "cloud print", "cloud print service")
        WriteValues(KeyDir, Values)
        If Printer IsNot Nothing Then WriteValues(Path.Combine(KeyDir, "printers", Printer.ToLower), New Dictionary(Of String, Object) From {{"Enabled", 1}})
        Return Root
    End Function

    Private Shared Sub WriteValues(ByVal KeyDir As String, ByVal Values As Dictionary(Of String, Object))
        Directory.CreateDirectory(KeyDir)
        Dim Xml As New XElement("values", Values.Select(Function(kv) New XElement("value", New XAttribute("name", kv.Key), New XAttribute("type", If(TypeOf kv.Value Is Integer, "int", "string")), kv.Value)))
        Xml.Save(Path.Combine(KeyDir, "values.xml"))
    End Sub

    ''' <summary>
    ''' Starts the service as mono-service does and returns the process id from its lock file.
    ''' </summary>
    Private Shared Function StartService(ByVal RegistryRoot As String, ByVal LockFile As String) As Integer
        Dim Info As New ProcessStartInfo("mono-service", "-l:" & LockFile & " -d:" & ServiceDir & " CloudPrintService.exe") With {.UseShellExecute = False}
        Info.EnvironmentVariables("MONO_IOMAP") = "all"
        Info.EnvironmentVariables("MONO_REGISTRY_PATH") = RegistryRoot
        Process.Start(Info).WaitForExit()
        ' The daemon writes its id a moment after mono-service has returned.
        For i As Integer = 1 To 100
            If File.Exists(LockFile) AndAlso File.ReadAllText(LockFile).Trim.Length > 0 Then Exit For
            Thread.Sleep(100)
        Next
        Return CInt(File.ReadAllText(LockFile).Trim)
    End Function

    Private Shared Function Running(ByVal Pid As Integer) As Boolean
        Return Process.GetProcesses.Any(Function(p) p.Id = Pid)
    End Function

    Private Shared Function WaitForExit(ByVal Pid As Integer, ByVal Seconds As Integer) As Boolean
        Dim Deadline As Date = Now.AddSeconds(Seconds)
        While Now < Deadline AndAlso Running(Pid)
            Thread.Sleep(250)
        End While
        Return Not Running(Pid)
    End Function

    ''' <summary>
    ''' The next status message whose command word is Command, as the controller receives it.
    ''' </summary>
    Private Shared Function Receive(ByVal Listener As UdpClient, ByVal Command As String) As String()
        While True
            Dim From As IPEndPoint = Nothing
            Dim Parts() As String = System.Text.Encoding.UTF8.GetString(Listener.Receive(From)).Split(ChrW(7))
            If Parts(0) = Command Then Return Parts
        End While
        Return Nothing
    End Function

    Private Shared Function FreeUdpPort() As Integer
        Using u As New UdpClient(New IPEndPoint(IPAddress.Loopback, 0))
            Return CType(u.Client.LocalEndPoint, IPEndPoint).Port
        End Using
    End Function

    ' The README's run against the stand-in cloud: the service reads its settings, signs in with an
    ' authorization code stored as the controller stores it, creates the robot account, registers
    ' the enabled CUPS queue, connects XMPP, reaches ProcessJobs, pauses, continues and stops.
    <Fact>
    Public Sub ServiceRunsAgainstTheCloudAndStops()
        Using Cloud As New CloudPrintServerFixture
            Dim Port As Integer = FreeUdpPort()
            Dim Root As String = ServiceRegistry(New Dictionary(Of String, Object) From {
                {"UseOAuth2", 1}, {"OAuth2AuthCode", Util.EncryptString("4/code")}, {"OAuth2RefreshToken", "update"},
                {"CloudPrintURL", Cloud.Url & "/cloudprint/"}, {"OAuth2URL", Cloud.Url & "/o/oauth2/"},
                {"WebServicesURL1", Cloud.Url & "/ws1/"}, {"WebServicesURL2", Cloud.Url & "/ws2/"},
                {"JabberHost", "127.0.0.1"}, {"JabberPort", Cloud.XmppPort}, {"StatusPort", Port},
                {"MonitorDirectories", 0}, {"FileDirectory", Path.Combine(Cloud.Data, "service") & "/"}}, "CloudPDF")
            Dim LockFile As String = Path.Combine(Root, "service.lock")
            Try
                Using Listener As New UdpClient(New IPEndPoint(IPAddress.Loopback, Port))
                    Listener.Client.ReceiveTimeout = 90000
                    Dim Pid As Integer = StartService(Root, LockFile)
                    Assert.EndsWith("@cloudprint.robot.localhost", Receive(Listener, "robotuser")(1))
                    Assert.Equal({"printer", "CloudPDF", "Idle"}, Receive(Listener, "printer").Take(3))
                    Dim State As String = File.ReadAllText(Path.Combine(Cloud.Data, "state.json"))
                    Assert.Contains("""CloudPDF""", State)
                    ' A status message with too few fields or a zoom that is no number is dropped;
                    ' the service still answers the next one.
                    For Each Message In {"printer", String.Join(ChrW(7), "submit", "id", "title", "file.pdf", "pdf", "", "1", "", "x", "", "False"), "printerlist"}
                        Dim Bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(Message)
                        Listener.Send(Bytes, Bytes.Length, New IPEndPoint(IPAddress.Loopback, Port + 1))
                    Next
                    Receive(Listener, "printerlistend")
                    ' Paused, the service polls no more; continued, it processes the printers again.
                    Process.Start("kill", "-USR1 " & Pid).WaitForExit()
                    Thread.Sleep(1000)
                    Process.Start("kill", "-USR2 " & Pid).WaitForExit()
                    Assert.Equal("CloudPDF", Receive(Listener, "printer")(1))
                    Process.Start("kill", "-TERM " & Pid).WaitForExit()
                    Assert.True(WaitForExit(Pid, 30), "service still running")
                End Using
                Dim Stored As String = File.ReadAllText(Path.Combine(Root, "LocalMachine", "software", "cloud print", "cloud print service", "values.xml"))
                Assert.Contains("LastShutdownTime", Stored)
                Assert.Contains("RobotXmppJid", Stored)
            Finally
                Directory.Delete(Root, True)
            End Try
        End Using
    End Sub

    ' A login it cannot make (OAuth2 not chosen) is reported to the controller as a startup failure,
    ' and the process ends.
    <Fact>
    Public Sub StartWithoutOAuth2ReportsStartupFailure()
        Dim Port As Integer = FreeUdpPort()
        Dim Root As String = ServiceRegistry(New Dictionary(Of String, Object) From {{"UseOAuth2", 0}, {"StatusPort", Port}, {"JabberEnabled", 0}, {"MonitorDirectories", 0}})
        Try
            Using Listener As New UdpClient(New IPEndPoint(IPAddress.Loopback, Port))
                Listener.Client.ReceiveTimeout = 90000
                Dim Pid As Integer = StartService(Root, Path.Combine(Root, "service.lock"))
                Dim Message As String = Receive(Listener, "joberror")(1)
                Assert.Contains("Service startup failed", Message)
                Assert.Contains("OAuth2", Message)
                ' StateMachine waits 5 s after the report and then ends the process.
                Assert.True(WaitForExit(Pid, 20), "service still running")
            End Using
        Finally
            Directory.Delete(Root, True)
        End Try
    End Sub

    Private Class TestService
        Inherits ServiceMain
        Public Sub Pause()
            OnPause()
        End Sub
        Public Sub [Continue]()
            OnContinue()
        End Sub
        Public Sub StopService()
            OnStop()
        End Sub
    End Class

    ' Pause, continue and stop lead the state machine through the states its Case labels handle;
    ' OnStop returns once the state machine has finished.
    <Fact>
    Public Sub PauseContinueAndStopSetTheProgramState()
        Dim Service As New TestService
        Main.ProgramState = Main.ProgramStates.ProcessJobs
        Service.Pause()
        Assert.Equal(Main.ProgramStates.Paused, Main.ProgramState)
        Service.Continue()
        Assert.Equal(Main.ProgramStates.ProcessJobs, Main.ProgramState)
        Dim SeenShutdown As Boolean
        Dim StateMachine As New Thread(Sub()
                                           While Main.ProgramState <> Main.ProgramStates.StartShutdown
                                               Thread.Sleep(50)
                                           End While
                                           SeenShutdown = True
                                           Main.ProgramState = Main.ProgramStates.ShutdownComplete
                                       End Sub)
        StateMachine.Start()
        Service.StopService()
        Assert.True(SeenShutdown)
        Assert.Equal(Main.ProgramStates.ShutdownComplete, Main.ProgramState)
    End Sub

    ' Quiet hours: one char per hour of the week from Monday 0:00; 1 = first half hour,
    ' 2 = second half, 3 = whole hour. They count only while an action is chosen.
    <Fact>
    Public Sub QuietPeriodHoursAndBlackList()
        Dim Hours As Char() = StrDup(168, "0").ToCharArray
        Hours(24 + 14) = "1"c ' Tuesday 14:00-14:29
        Hours(6 * 24 + 23) = "3"c ' Sunday 23:00-23:59
        Main.QuietPeriods = New String(Hours)
        Main.QuietPeriodAction = 1
        Assert.True(WindowsPrinter.IsQuietPeriod(New Date(2024, 1, 2, 14, 10, 0)))
        Assert.False(WindowsPrinter.IsQuietPeriod(New Date(2024, 1, 2, 14, 40, 0)))
        Assert.True(WindowsPrinter.IsQuietPeriod(New Date(2024, 1, 7, 23, 59, 0)))
        Assert.False(WindowsPrinter.IsQuietPeriod(New Date(2024, 1, 1, 23, 30, 0)))
        Main.QuietPeriodAction = 0
        Assert.False(WindowsPrinter.IsQuietPeriod(New Date(2024, 1, 2, 14, 10, 0)))

        Main.BlackListedUsers = "bob@example.com; ann@example.com".Split(";"c)
        Assert.True(WindowsPrinter.IsBlackListed("ANN@example.com"))
        Assert.False(WindowsPrinter.IsBlackListed("carl@example.com"))
        Main.BlackListedUsers = {""}
        Assert.False(WindowsPrinter.IsBlackListed(""))
    End Sub

    ' Cloud status names set the job's status; an unknown name leaves it as it was.
    <Fact>
    Public Sub JobStatusAndDocTypeFromCloudNames()
        Dim Job As New Job
        Job.Status = "in_progress"
        Assert.Equal(Job.JobStatusType.IN_PROGRESS, Job.JobStatus)
        Assert.Equal(Job.JobStatusType.cjsPROCESSING, Job.JobStatus)
        Job.Status = "NO_SUCH_STATE"
        Assert.Equal("IN_PROGRESS", Job.Status)

        Job.SetDocType(".PDF")
        Assert.Equal(Job.DocumentTypes.PDF, Job.DocType)
        Assert.Equal("application/pdf", Job.ContentType)
        Job.SetDocType("image/png")
        Assert.Equal(Job.DocumentTypes.PNG, Job.DocType)
        Job.SetDocType("xyz")
        Assert.Equal(Job.DocumentTypes.NOTSET, Job.DocType)

        Job.AddTag("")
        Job.AddTag("guid=1234")
        Assert.Equal("1234", Job.GetTag("guid"))
        Assert.Equal("", Job.GetTag("owner"))
    End Sub

    ' PDF pages render through PDFium at the resolution asked for, on white.
    <Fact>
    Public Sub SoraxRendersPdfPages()
        Dim Pdf As String = "/usr/share/cups/data/classified.pdf"
        Dim Sorax As New Sorax
        Sorax.OpenPDF(Pdf, Nothing, Nothing)
        Assert.Equal(1, Sorax.PageCount)
        Using g As Graphics = Graphics.FromImage(New Bitmap(1, 1))
            Using Page As Bitmap = Sorax.GetPageBitmap(1, g, 0, 100)
                Assert.Equal(New Size(850, 1100), Page.Size)
                Assert.Equal(Color.White.ToArgb, Page.GetPixel(0, 0).ToArgb)
            End Using
            Using Turned As Bitmap = Sorax.GetPageBitmap(1, g, 90, 50)
                Assert.Equal(New Size(550, 425), Turned.Size)
            End Using
        End Using
        Sorax.ClosePDF()
        Assert.False(Sorax.IsPDFLandscape(Pdf))
    End Sub

    ' The CUPS queue is a local printer; once enabled in the registry its capabilities are read
    ' from the driver for registration.
    <Fact>
    Public Sub LocalPrintersIncludeTheCupsQueue()
        Dim TestKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\CloudPrintTests\Printers")
        Try
            TestKey.CreateSubKey("CloudPDF").SetValue("Enabled", 1)
            Main.PrintersRegistryKey = TestKey
            Main.ExcludedPrinterPorts = "FILE:;NUL:".Split(";"c)
            Main.MaxResolution = 300
            Main.AcceptXps = False
            Dim Printers As List(Of WindowsPrinter) = Nothing
            Main.GetLocalPrinters(Printers)
            Dim Pdf As WindowsPrinter = Printers.Single(Function(p) p.Name = "CloudPDF")
            Assert.True(Pdf.Enabled)
            Assert.True(Pdf.IsInitialized)
            Assert.Equal("Windows", Pdf.Type)
            Dim Cdd = Pdf.PrinterCapabilitiesCDD.printer
            Assert.Equal("application/pdf", Cdd.supported_content_type(0).content_type)
            Assert.Contains(Cdd.GetMediaTypesCollection, Function(m) m.is_default)
            Assert.Equal(Main.CmdSep & "Idle" & Main.CmdSep & "0" & Main.CmdSep & "0" & Main.CmdSep & "0", Pdf.CurrentStatus)
            ' Duplex options with no default and no NO_DUPLEX: the first one becomes the default.
            Dim Section As New DeviceDescription.PrinterDescriptionSection
            Section.AddDuplex(DeviceDescription.DuplexOption.DuplexType.LONG_EDGE)
            Section.AddDuplex(DeviceDescription.DuplexOption.DuplexType.SHORT_EDGE)
            Section.FixCapabilitiesDefaults()
            Assert.True(Section.duplex.option(0).is_default)

            ' A forced paper size (raw kind 1, Letter) gives the print ticket the printer's Letter
            ' size in 1/96 inch.
            Dim Forced As New Job With {.TicketPath = Path.GetTempFileName}
            File.WriteAllText(Forced.TicketPath, Newtonsoft.Json.JsonConvert.SerializeObject(New DeviceDescription.CloudJobTicket))
            Main.ForcePaperSize = 1
            GetType(Job).GetMethod("CreatePrinterSettingsV2", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Forced, {Pdf})
            File.Delete(Forced.TicketPath)
            Assert.Equal(816.0, Forced.JobTicket.PageMediaSize.Width.Value)
            Assert.Equal(1056.0, Forced.JobTicket.PageMediaSize.Height.Value)
        Finally
            Main.ForcePaperSize = 0
            Registry.CurrentUser.DeleteSubKeyTree("Software\CloudPrintTests")
        End Try
    End Sub

End Class
