Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Microsoft.Win32
Imports CloudPrintService
Imports CloudPrintService.GoogleCloudPrint

''' <summary>
''' Runs stubs/CloudPrintServer on free ports with a fresh data folder for one test class.
''' </summary>
Public Class CloudPrintServerFixture
    Implements IDisposable

    ''' <summary>
    ''' The three ports are picked once per fixture and passed to the server on its command line in
    ''' the order HTTP, XMPP, SMTP.
    ''' </summary>
    Public ReadOnly HttpPort, XmppPort, SmtpPort As Integer
    ''' <summary>
    ''' Each fixture gets its own folder under the temp path. The server writes into it, the tests
    ''' add files to it, and Dispose deletes it with everything inside.
    ''' </summary>
    Public ReadOnly Data As String = Path.Combine(Path.GetTempPath, "cps-" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Server As Process

    Public Sub New()
        HttpPort = FreePort() : XmppPort = FreePort() : SmtpPort = FreePort()
        ' The server executable is looked up four directories above the test output folder, in the
        ' Debug net48 build of stubs/CloudPrintServer, and is run through mono.
        Dim Exe As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "..", "..", "..", "..", "stubs", "CloudPrintServer", "bin", "Debug", "net48", "CloudPrintServer.exe"))
        ' The server's arguments are the three ports followed by the data folder, joined with
        ' spaces. UseShellExecute must be False for standard output to be redirected.
        Server = Process.Start(New ProcessStartInfo("mono", String.Join(" ", Exe, HttpPort, XmppPort, SmtpPort, Data)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        ' Readiness is polled up to 100 times, 200 ms apart, so for about 20 seconds. The first
        ' request to the OAuth2 auth path that returns without a WebException ends the loop.
        For i As Integer = 1 To 100
            Try
                Using wc As New WebClient
                    wc.DownloadString(Url & "/o/oauth2/auth")
                End Using
                Exit For
            Catch ex As WebException
                Thread.Sleep(200)
            End Try
        Next
    End Sub

    Public ReadOnly Property Url As String
        Get
            Return "http://127.0.0.1:" & HttpPort.ToString
        End Get
    End Property

    Private Shared Function FreePort() As Integer
        ' Binding to port 0 makes the system choose an unused loopback port. The port is read
        ' back, and the listener is stopped so the server can bind to it.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>
    ''' The server is killed if it is still running. The method then waits up to 5 seconds for it to
    ''' exit before its data folder is deleted recursively.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Server.HasExited Then Server.Kill()
        Server.WaitForExit(5000)
        Directory.Delete(Data, True)
    End Sub
End Class

' The service's sign-in (OAuth2 user and robot account), the registration of its printers and the
' job notification, through the service's own code against the stand-in cloud.
<Collection("Service registry")>
Public Class ServiceGcpTests
    Implements IClassFixture(Of CloudPrintServerFixture)

    ''' <summary>
    ''' This is the key under HKLM that Main.ReadConfiguration reads. SignIn and the proxy test
    ''' write their values here and put back what was there before.
    ''' </summary>
    Private Const KeyName As String = "SOFTWARE\Cloud Print\Cloud Print Service"
    Private ReadOnly Cloud As CloudPrintServerFixture

    Public Sub New(ByVal Cloud As CloudPrintServerFixture)
        Me.Cloud = Cloud
    End Sub

    ''' <summary>
    ''' Points the service at the stand-in, stores an authorization code as the Controller does,
    ''' reads the configuration and signs in; gives back a step that restores the key.
    ''' </summary>
    Friend Shared Function SignIn(ByVal Cloud As CloudPrintServerFixture) As Action
        ' CreateSubKey opens the key writable and creates it if it is missing. The values are set
        ' and later restored through this same handle, which the returned step closes.
        Dim Key As RegistryKey = Registry.LocalMachine.CreateSubKey(KeyName)
        ' The auth code is stored encrypted with Util.EncryptString. The robot entries start
        ' empty, and the placeholder refresh token "update" is replaced after sign-in, as the
        ' login test checks.
        Dim Values As New Dictionary(Of String, Object) From {
            {"UseOAuth2", 1}, {"OAuth2AuthCode", CloudPrintService.Util.EncryptString("4/test")}, {"OAuth2RefreshToken", "update"},
            {"RobotXmppJid", ""}, {"RobotUser", ""}, {"CloudPrintURL", Cloud.Url & "/cloudprint/"}, {"OAuth2URL", Cloud.Url & "/o/oauth2/"},
            {"WebServicesURL1", Cloud.Url & "/ws1/"}, {"WebServicesURL2", Cloud.Url & "/ws2/"}, {"JabberHost", "127.0.0.1"}, {"JabberPort", Cloud.XmppPort},
            {"FileDirectory", Cloud.Data & "/service/"}}
        ' Old maps each name to its previous value, which is Nothing if the value was absent. This
        ' lets the undo step delete values the test added instead of leaving them behind.
        Dim Old As New Dictionary(Of String, Object)
        For Each kv In Values
            Old(kv.Key) = Key.GetValue(kv.Key)
            Key.SetValue(kv.Key, kv.Value)
        Next
        ' The FileDirectory folder is created before configuration is read, so the service has a
        ' place for its files under the fixture's data folder.
        Directory.CreateDirectory(Cloud.Data & "/service/")
        ' A fresh Interfaces object drops the tokens and proxy settings left by an earlier test
        ' before the configuration is read into it.
        Main.GCP = New Interfaces
        Main.ReadConfiguration(True)
        Main.ProgramState = Main.ProgramStates.CloudPrintLogin
        ' Starting from the CloudPrintLogin state, a successful sign-in must hand over to
        ' GetLocalPrinters.
        Assert.Equal(Main.ProgramStates.GetLocalPrinters, Main.CloudPrintLogin(Main.ProgramStates.CloudPrintLogin))
        ' Every name in Values is already in Old, so of the four names in the second loop only
        ' OAuth2RobotRefreshToken can still be deleted there, and only if it was not present
        ' before.
        Return Sub()
                   For Each kv In Old
                       If kv.Value Is Nothing Then Key.DeleteValue(kv.Key, False) Else Key.SetValue(kv.Key, kv.Value)
                   Next
                   For Each Name In {"OAuth2RobotRefreshToken", "RobotXmppJid", "RobotUser", "OAuth2RefreshToken"}
                       If Not Old.ContainsKey(Name) Then Key.DeleteValue(Name, False)
                   Next
                   Key.Close()
               End Sub
    End Function

    ' The Controller stores a proxy for all protocols as one plain host:port; the service uses it
    ' for http and https.
    <Fact>
    Public Sub ReadConfigurationTakesAProxyForAllProtocols()
        Dim Key As RegistryKey = Registry.LocalMachine.CreateSubKey(KeyName)
        ' Both earlier values are saved. Nothing means the value was absent, so the Finally block
        ' deletes it rather than writing it back.
        Dim Old = {Key.GetValue("UseProxySettings"), Key.GetValue("HttpProxyUri")}
        Key.SetValue("UseProxySettings", 1)
        Key.SetValue("HttpProxyUri", "proxy.example:8080")
        Main.GCP = New Interfaces
        Try
            ' The Finally block restores the registry even if ReadConfiguration throws. The
            ' asserts run only after the registry is restored.
            Main.ReadConfiguration(True)
        Finally
            If Old(0) Is Nothing Then Key.DeleteValue("UseProxySettings", False) Else Key.SetValue("UseProxySettings", Old(0))
            If Old(1) Is Nothing Then Key.DeleteValue("HttpProxyUri", False) Else Key.SetValue("HttpProxyUri", Old(1))
        End Try
        Assert.Equal("http://proxy.example:8080", Main.GCP.HttpProxy)
        Assert.Equal("http://proxy.example:8080", Main.GCP.HttpsProxy)
        Assert.True(Main.GCP.UseProxy)
    End Sub

    ' A new authorization code gives the user's tokens and a robot account for this proxy, both
    ' kept in the registry; the next sign-in refreshes both and keeps the robot.
    <Fact>
    Public Sub OAuth2LoginCreatesTheRobotAccount()
        Dim Restore = SignIn(Cloud)
        Try
            ' Secrets are read through the service's own key handle and decrypted with
            ' Util.DecryptString.
            Dim Key As RegistryKey = Main.SystemRegistryKey
            Dim Refresh As String = CloudPrintService.Util.DecryptString(Key.GetValue("OAuth2RefreshToken"))
            Assert.Equal(Main.GCP.OAuth2UserTokens.refresh_token, Refresh)
            Assert.NotEqual("update", Refresh)
            Dim Jid As String = CloudPrintService.Util.DecryptString(Key.GetValue("RobotXmppJid"))
            ' The robot's JID begins with the proxy id.
            Assert.StartsWith(Main.GCP.ProxyId, Jid)
            Assert.Equal(Main.GCP.OAuth2RobotTokens.refresh_token, CloudPrintService.Util.DecryptString(Key.GetValue("OAuth2RobotRefreshToken")))
            Assert.False(Main.GCP.OAuth2RobotTokens.IsExpired)

            Dim UserToken As String = Main.GCP.OAuth2UserTokens.access_token
            ' This second pass, in the CloudPrintReLogin state, must go straight to ProcessJobs.
            ' It must produce a new access token while keeping the same refresh token and robot
            ' JID.
            Main.ProgramState = Main.ProgramStates.CloudPrintReLogin
            Assert.Equal(Main.ProgramStates.ProcessJobs, Main.CloudPrintLogin(Main.ProgramStates.CloudPrintReLogin))
            Assert.NotEqual(UserToken, Main.GCP.OAuth2UserTokens.access_token)
            Assert.Equal(Refresh, Main.GCP.OAuth2UserTokens.refresh_token)
            Assert.Equal(Jid, Main.GCP.RobotXmppJid)
        Finally
            Restore()
        End Try
    End Sub

    ' A token the cloud does not know is answered 403, which sends the service back to sign-in.
    <Fact>
    Public Sub UnknownTokenLeadsToReLogin()
        Dim Restore = SignIn(Cloud)
        Try
            ' This is an access token the server has never issued.
            Main.GCP.OAuth2UserTokens.access_token = "revoked"
            Main.ProgramState = Main.ProgramStates.ProcessJobs
            ' Besides throwing a GCPException with ErrorCode 403, the call must move ProgramState
            ' from ProcessJobs to CloudPrintReLogin.
            Dim ex = Assert.Throws(Of GCPException)(Function() Main.GCP.GetPrinterList())
            Assert.Equal(403, ex.ErrorCode)
            Assert.Equal(Main.ProgramStates.CloudPrintReLogin, Main.ProgramState)
        Finally
            Restore()
        End Try
    End Sub

    ' A ClientLogin request whose proxy is enabled after New goes through that proxy.
    <Fact>
    Public Sub ClientLoginUsesTheProxySetAfterNew()
        ' A bare listener acts as the proxy. It only has to accept a connection, and nothing
        ' answers on it.
        Dim Proxy As New TcpListener(IPAddress.Loopback, 0)
        Proxy.Start()
        Try
            ' The accept is started before the request is made, so the connection is caught
            ' whenever it arrives.
            Dim Asked = Proxy.AcceptTcpClientAsync()
            Dim Request As New Login.ClientLoginRequest With {.Email = "user@example.com", .Password = "secret", .Source = "test"}
            Request.UseProxy = True
            Request.HttpsProxy = "http://127.0.0.1:" & CType(Proxy.LocalEndpoint, IPEndPoint).Port.ToString
            ' Login runs on its own thread because the proxy never replies. Its exceptions are
            ' swallowed, since only the connection attempt is checked.
            Dim Worker As New Thread(Sub()
                                         Try
                                             Request.Login()
                                         Catch ex As Exception
                                         End Try
                                     End Sub)
            Worker.Start()
            ' The test waits up to 10 seconds for the connection. Closing the connection ends the
            ' blocked Login so that Join returns.
            Assert.True(Asked.Wait(10000), "proxy not asked")
            Asked.Result.Close()
            Worker.Join()
        Finally
            Proxy.Stop()
        End Try
    End Sub

    ' The enabled CUPS queue is registered once under this proxy with its CDD; the next pass
    ' matches it by id. A job submitted to it is announced over XMPP to the robot and is the job
    ' the printer then fetches and downloads.
    <Fact>
    Public Sub PrinterRegistrationAndJobNotification()
        Dim Restore = SignIn(Cloud)
        ' The printers come from a separate HKCU key, which the Finally block deletes.
        Dim TestKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\CloudPrintGcpTests\Printers")
        Dim Jabber As JabberChannel = Nothing
        Try
            TestKey.CreateSubKey("CloudPDF").SetValue("Enabled", 1)
            Main.PrintersRegistryKey = TestKey
            Main.ProgramState = Main.ProgramStates.GetLocalPrinters
            ' GetPrinters returns MatchPrinters, and matching then returns CheckStartUP.
            Assert.Equal(Main.ProgramStates.MatchPrinters, Main.GetPrinters())
            Main.MonitorDirectories = False
            Main.ProgramState = Main.ProgramStates.MatchPrinters
            Assert.Equal(Main.ProgramStates.CheckStartUP, Main.MatchPrintersToCloudPrint())
            Dim Local As WindowsPrinter = Main.LocalPrinters.Single(Function(p) p.Name = "CloudPDF")
            Assert.True(Local.IsMatched)
            ' The cloud id given at registration is written back to the printer's registry subkey.
            Assert.Equal(Local.Id, TestKey.OpenSubKey("CloudPDF").GetValue("Id"))
            ' This is a second matching pass. The Single below fails if the pass registered the
            ' printer again.
            Main.MatchPrintersToCloudPrint()
            Dim Registered As GCPPrinter = Main.GCP.GetPrinterInfo(Main.GCP.GetPrinterList.Single.Id, 2)
            Assert.Equal(Local.Id, Registered.Id)
            Assert.Equal("2.0", Registered.GcpVersion)
            Assert.NotEmpty(Registered.CapabilitiesCDD.printer.GetMediaTypesCollection)
            ' The Controller offers the first paper name as the printer's default.
            Assert.Equal(Registered.CapabilitiesCDD.printer.GetMediaTypesCollection.Single(Function(m) m.is_default).GetDisplayName, Registered.PaperNames.Split(";"c)(0))

            ' These events are set from the channel's callbacks. The test waits on them with
            ' 20-second timeouts.
            Dim Notified As New ManualResetEvent(False), Connected As New ManualResetEvent(False)
            Dim Named As String = ""
            ' This channel is separate from Main.Jabber. It signs in as the robot with the robot's
            ' access token.
            Jabber = New JabberChannel("127.0.0.1", Cloud.XmppPort, Main.GCP.RobotXmppJid, Main.GCP.OAuth2RobotTokens.access_token, True, "test", "gmail.com", Main.GCP.ProxyId, "", "", "")
            AddHandler Jabber.OnConnected, Sub() Connected.Set()
            AddHandler Jabber.NewPrintJob, Sub(Id As String)
                                               Named = Id
                                               Notified.Set()
                                           End Sub
            ' The handlers are attached before Connect, so neither event can be missed.
            Jabber.Connect()
            Assert.True(Connected.WaitOne(20000), "xmpp not connected")

            Dim Source As String = Path.Combine(Cloud.Data, "page.pdf")
            ' The content is not a real PDF; only the downloaded bytes are compared.
            File.WriteAllText(Source, "%PDF-1.4 test")
            Dim Submitted As New Job(Source, "application/pdf", "Test page")
            Submitted.SetDocType("pdf")
            Submitted.CloudTicket = New DeviceDescription.CloudJobTicket
            Submitted.CloudTicket.print.SetCopies(2)
            Registered.SubmitJob(Submitted)
            Assert.True(Notified.WaitOne(20000), "no push")
            ' The push carries the printer's id, not the job's. The job itself is fetched below.
            Assert.Equal(Registered.Id, Named)

            ' Single requires that exactly one job is queued for this printer.
            Dim Fetched As Job = Main.GCP.GetPrintJobs(Local.Id).Single
            Assert.Equal(Submitted.Id, Fetched.Id)
            ' GetJobFiles downloads the document to FilePath and the ticket to TicketPath. The
            ' copies count of 2 must survive the round trip.
            Fetched.GetJobFiles(Local)
            Assert.Equal(File.ReadAllBytes(Source), File.ReadAllBytes(Fetched.FilePath))
            Assert.Equal(2, Main.GCP.DeserailizeCJT(File.ReadAllText(Fetched.TicketPath)).print.GetCopies)
        Finally
            ' Cleanup closes the channel, deletes the test printers key, and then restores the
            ' service key.
            If Jabber IsNot Nothing Then Jabber.Close()
            Registry.CurrentUser.DeleteSubKeyTree("Software\CloudPrintGcpTests")
            Restore()
        End Try
    End Sub

End Class
