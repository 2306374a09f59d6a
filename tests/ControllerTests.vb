Imports System.Net
Imports System.Reflection
Imports CloudPrintController
Imports Microsoft.Win32

' The controller's jobs that run without its window: ReadConfiguration from the shared registry
' key, the password cipher, the licence check and the Settings save. The key is shared with the
' service, so every test restores the values it found and shares the service tests' collection.
<Collection("Service registry")>
Public Class ControllerTests
    Implements IDisposable

    Private ReadOnly Saved As New Dictionary(Of String, Tuple(Of Object, RegistryValueKind))

    Private Shared Function ServiceKey() As RegistryKey
        Return Registry.LocalMachine.CreateSubKey("SOFTWARE\" & Util.AssemblyCompany & "\Cloud Print Service")
    End Function

    Public Sub New()
        Using Key = ServiceKey()
            For Each Name In Key.GetValueNames
                Saved(Name) = Tuple.Create(Key.GetValue(Name, Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames), Key.GetValueKind(Name))
            Next
        End Using
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Using Key = ServiceKey()
            For Each Name In Key.GetValueNames
                If Not Saved.ContainsKey(Name) Then Key.DeleteValue(Name)
            Next
            For Each Value In Saved
                Key.SetValue(Value.Key, Value.Value.Item1, Value.Value.Item2)
            Next
        End Using
    End Sub

    <Fact>
    Public Sub ReadConfigurationReadsThePreparedKey()
        Using Key = ServiceKey()
            Key.SetValue("StatusPort", 17300, RegistryValueKind.DWord)
            Key.SetValue("AutoLandscape", 0, RegistryValueKind.DWord)
            Key.SetValue("LoginPassword", Util.EncryptString("secret word"))
            Key.SetValue("SmtpFrom", Util.EncryptString("from@example.com"))
            Key.SetValue("LicenseKey", "")
        End Using
        Main.ReadConfiguration()
        Assert.Equal(17300, Main.StatusPort)
        Assert.False(Main.AutoLandscape)
        Assert.Equal("secret word", Main.LoginPassword)
        Assert.Equal("from@example.com", Main.SmtpFrom)
        Assert.Equal(Main.LicenseCode.Free, Main.License)
        ' The proxy id is made once and kept in the key.
        Assert.Equal(36, Main.ProxyId.Length)
        Using Key = ServiceKey()
            Assert.Equal(Main.ProxyId, Key.GetValue("ProxyId"))
        End Using
    End Sub

    ' A proxy the user's Internet Settings give as one plain host:port, for all protocols, is
    ' the proxy for both http and https.
    <Fact>
    Public Sub ReadConfigurationTakesTheUsersProxyForAllProtocols()
        Dim InternetSettings = "Software\Microsoft\Windows\CurrentVersion\Internet Settings"
        Dim Found As New Dictionary(Of String, Object)
        Dim Existed As Boolean
        Using Key = Registry.CurrentUser.OpenSubKey(InternetSettings)
            Existed = Key IsNot Nothing
        End Using
        Using Key = Registry.CurrentUser.CreateSubKey(InternetSettings)
            For Each Name In {"ProxyEnable", "ProxyServer"}
                Found(Name) = Key.GetValue(Name)
            Next
            Key.SetValue("ProxyEnable", 1, RegistryValueKind.DWord)
            Key.SetValue("ProxyServer", "proxy.example:8080")
        End Using
        Using Key = ServiceKey()
            Key.SetValue("UseProxySettings", 1, RegistryValueKind.DWord)
            Key.SetValue("LicenseKey", "")
        End Using
        Main.HttpProxy = "" : Main.HttpsProxy = "" : Main.UseProxy = False
        Try
            Main.ReadConfiguration()
        Finally
            Using Key = Registry.CurrentUser.CreateSubKey(InternetSettings)
                For Each Value In Found
                    If Value.Value Is Nothing Then Key.DeleteValue(Value.Key, False) Else Key.SetValue(Value.Key, Value.Value)
                Next
            End Using
            If Not Existed Then Registry.CurrentUser.DeleteSubKey(InternetSettings)
        End Try
        Assert.Equal("http://proxy.example:8080", Main.HttpProxy)
        Assert.Equal("http://proxy.example:8080", Main.HttpsProxy)
        Assert.True(Main.UseProxy)
        Main.UseProxy = False
    End Sub

    <Fact>
    Public Sub EncryptStringIsUndoneByDecryptString()
        Dim Cipher = Util.EncryptString("p@ss wörd")
        Assert.NotEqual("p@ss wörd", Cipher)
        Assert.NotEqual(Cipher, Util.EncryptString("p@ss wörd"))
        Assert.Equal("p@ss wörd", Util.DecryptString(Cipher))
    End Sub

    ' Values that are no cipher, such as the "update" marker, come back as they are.
    <Theory>
    <InlineData("")>
    <InlineData("update")>
    <InlineData("ENCRYPTED_CLIENT_ID_PLACEHOLDER")>
    Public Sub DecryptStringHandsBackPlainText(Text As String)
        Assert.Equal(Text, Util.DecryptString(Text))
    End Sub

    ' A licence key counts only when the licence server confirms it; refused, it is Free.
    <Fact>
    Public Sub CheckLicenseGivesFreeUnlessTheServerConfirms()
        Assert.Equal(Main.LicenseCode.Free, Util.CheckLicense(""))
        Dim Port = 17390
        Using Listener As New HttpListener
            Listener.Prefixes.Add("http://127.0.0.1:" & Port & "/")
            Listener.Start()
            Dim Asked As String = Nothing
            Dim Server = Threading.Tasks.Task.Run(Sub()
                                                      Dim Context = Listener.GetContext
                                                      Asked = Context.Request.Url.AbsolutePath
                                                      Dim Reply = Text.Encoding.UTF8.GetBytes("REFUSED;unknown key")
                                                      Context.Response.OutputStream.Write(Reply, 0, Reply.Length)
                                                      Context.Response.Close()
                                                  End Sub)
            Main.WebServicesUrl1 = "http://127.0.0.1:" & Port & "/"
            Main.WebServicesUrl2 = ""
            Assert.Equal(Main.LicenseCode.Free, Util.CheckLicense(Util.EncryptString("id;00AA00AA00AA;2")))
            Server.Wait(5000)
            Assert.Equal("/CheckLicense", Asked)
        End Using
    End Sub

    ' Settings' OK saves through MainForm.SaveSettings, which ends by restarting the controller:
    ' MyAssembly is pointed at this library meanwhile, so the restart it launches exits at once.
    ' MainForm needs the Controller's System.ServiceProcess stand-in, so this runs in an AppDomain
    ' that finds it in ctrl/ (see CloudPrint.Tests.vbproj); the values come back through GetData.
    <Fact>
    Public Sub SettingsSavedAreReadBack()
        Dim Setup As New AppDomainSetup With {
            .ApplicationBase = AppDomain.CurrentDomain.BaseDirectory,
            .PrivateBinPath = "ctrl",
            .ConfigurationFile = AppDomain.CurrentDomain.SetupInformation.ConfigurationFile}
        Dim Domain = AppDomain.CreateDomain("Controller", Nothing, Setup)
        Try
            Domain.DoCallBack(AddressOf SaveAndReadBack)
            Assert.NotEqual("sender@example.com", Domain.GetData("StoredSender"))
            Assert.Equal(17400, Domain.GetData("StatusPort"))
            Assert.Equal(3, Domain.GetData("PageFormattingMode"))
            Assert.False(Domain.GetData("CheckForUpdates"))
            Assert.False(Domain.GetData("AutoLandscape"))
            Assert.Equal("sender@example.com", Domain.GetData("SmtpSender"))
            Assert.True(Domain.GetData("AutoStart"))
        Finally
            AppDomain.Unload(Domain)
        End Try
    End Sub

    Private Shared Sub SaveAndReadBack()
        Main.ReadConfiguration()
        Main.StatusPort = 17400
        Main.PageFormattingMode = 3
        Main.CheckForUpdates = False
        Main.AutoLandscape = False
        Main.SmtpSender = "sender@example.com"
        ' Start on login is the Run key's value, as Windows keeps it.
        Dim RunKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run")
        Main.AutoStart = True
        ' The dialog's proxy boxes give "" when no proxy is set.
        Main.HttpProxyUser = ""
        Main.HttpProxyPassword = ""
        Dim Program = Util.MyAssembly
        Util.MyAssembly = GetType(ControllerTests).Assembly
        Try
            GetType(MainForm).GetMethod("SaveSettings", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New MainForm, Nothing)
        Finally
            Util.MyAssembly = Program
        End Try
        Dim Domain = AppDomain.CurrentDomain
        Using Key = ServiceKey()
            Domain.SetData("StoredSender", Key.GetValue("SmtpSender"))
        End Using
        Main.StatusPort = 0
        Main.CheckForUpdates = True
        Main.AutoLandscape = True
        Main.SmtpSender = ""
        Main.AutoStart = False
        Main.ReadConfiguration()
        Domain.SetData("StatusPort", Main.StatusPort)
        Domain.SetData("PageFormattingMode", Main.PageFormattingMode)
        Domain.SetData("CheckForUpdates", Main.CheckForUpdates)
        Domain.SetData("AutoLandscape", Main.AutoLandscape)
        Domain.SetData("SmtpSender", Main.SmtpSender)
        Domain.SetData("AutoStart", Main.AutoStart)
        RunKey.DeleteValue("Cloud Print Service Controller")
        RunKey.Close()
    End Sub

End Class
