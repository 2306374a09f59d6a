Imports System.Drawing
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Microsoft.Win32
Imports CloudPrintService
Imports CloudPrintService.GoogleCloudPrint

' The service's start and stop, and the rules they rest on. The tests that change the service's
' registry key share one collection, so they never run at the same time.
<Collection("Service registry")>
Public Class ServiceTests

    Private Const KeyName As String = "SOFTWARE\Cloud Print\Cloud Print Service"

    Private Shared ReadOnly ServiceDir As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "002_CloudPrintService", "src", "bin", "Debug", "net48"))

    ''' <summary>
    ''' Sets registry values for one test and gives back a step that restores the old ones.
    ''' </summary>
    Private Shared Function SetValues(ParamArray Values() As Object) As Action
        Dim Key As RegistryKey = Registry.LocalMachine.CreateSubKey(KeyName)
        Dim Old As New Dictionary(Of String, Object)
        For i As Integer = 0 To Values.Length - 1 Step 2
            Old(Values(i)) = Key.GetValue(Values(i))
            Key.SetValue(Values(i), Values(i + 1))
        Next
        ' Mono writes its registry files later unless asked; the service reads them at its start.
        Key.Flush()
        Return Sub()
                   For Each kv In Old
                       If kv.Value Is Nothing Then Key.DeleteValue(kv.Key, False) Else Key.SetValue(kv.Key, kv.Value)
                   Next
                   Key.Flush()
                   Key.Close()
               End Sub
    End Function

    ' A service run by mono-service reads its settings, and a login it cannot make (OAuth2 not
    ' chosen) is reported to the controller as a startup failure before the process ends.
    <Fact>
    Public Sub StartWithoutOAuth2ReportsStartupFailure()
        Dim Restore = SetValues("UseOAuth2", 0, "StatusPort", 17371, "JabberEnabled", 0, "MonitorDirectories", 0)
        Dim LockFile As String = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString & ".lock")
        Try
            Using Listener As New UdpClient(New IPEndPoint(IPAddress.Loopback, 17371))
                Listener.Client.ReceiveTimeout = 30000
                Dim Info As New ProcessStartInfo("mono-service", "-l:" & LockFile & " -d:" & ServiceDir & " CloudPrintService.exe") With {.UseShellExecute = False}
                Info.EnvironmentVariables("MONO_IOMAP") = "all"
                Process.Start(Info).WaitForExit()
                Dim Message As String = ""
                While Not Message.StartsWith("joberror")
                    Dim From As IPEndPoint = Nothing
                    Message = System.Text.Encoding.UTF8.GetString(Listener.Receive(From))
                End While
                Assert.Contains("Service startup failed", Message)
                Assert.Contains("OAuth2", Message)
            End Using
            ' StateMachine waits 5 s after the report and then ends the process.
            Dim Pid As Integer = CInt(File.ReadAllText(LockFile).Trim)
            Dim Deadline As Date = Now.AddSeconds(20)
            While Now < Deadline AndAlso Process.GetProcesses.Any(Function(p) p.Id = Pid)
                Thread.Sleep(500)
            End While
            Assert.False(Process.GetProcesses.Any(Function(p) p.Id = Pid), "service still running")
        Finally
            Restore()
            File.Delete(LockFile)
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
        Finally
            Registry.CurrentUser.DeleteSubKeyTree("Software\CloudPrintTests")
        End Try
    End Sub

End Class
