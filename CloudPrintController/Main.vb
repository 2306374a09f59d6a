' Starts a tray controller for a print service. Main reads the command-line switches and stops if
' another copy is already running, unless it is restarting. It then sets the trace level, loads
' the embedded icons, calls ReadConfiguration, sets process-wide HTTPS options and runs MainForm
' until it closes. The module's public fields are state shared by the whole program:
' ReadConfiguration fills nearly all of them from the machine-wide registry key, writes back a few
' generated or normalized values, and can be run again to reload. Main relies on this order: trace
' settings first, then configuration, then the network options and the form. Option Compare Text
' makes the = and <> string comparisons in this file ignore case.
Option Compare Text
Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports System.Security.Principal
Module Main
    ''' <summary>
    ''' MultiThread starts as True, but ReadConfiguration replaces it with the stored MultiThreaded
    ''' value, which also defaults to True. FileDirectory and SubmissionDirectoryPath always end in
    ''' a backslash once loaded.
    ''' </summary>
    Public ProxyId, FileDirectory, SubmissionDirectoryPath, ProxyName As String, MultiThread As Boolean = True
    Public PollingInterval As Integer
    Public OAuth2Authentication As Boolean
    Public OAuth2AuthorizationCode As String
    ''' <summary>
    ''' On every load in OAuth2 mode, SaveAuthorizationCode and OrigAuthorizationCode are both set
    ''' to the decrypted authorization code, so all three fields start out equal. When OAuth2 is
    ''' off, they keep whatever they held before.
    ''' </summary>
    Public SaveAuthorizationCode As String
    Public OrigAuthorizationCode As String
    Public RobotUser As String, LoginEmail As String, AdminEmail As String, LoginPassword As String, LoginSource As String, LoginGCPService As String
    Public NetworkTimeout As Integer, UpdateTimeout As Integer, StatusPort As Integer, BufferSize As Integer
    Public Restart As Boolean, StartMinimized As Boolean, CheckForUpdates As Boolean, DocumentationMode As Boolean
    Public DownloadURL As String = "", NewVersionMessage As String
    Public DateInstalled As Date
    Public License As LicenseCode
    ''' <summary>
    ''' ExcludedPrinterPorts stays Nothing until ReadConfiguration splits the stored
    ''' semicolon-separated list into it.
    ''' </summary>
    Public ExcludedPrinterPorts() As String = Nothing, DefaultPrinterDriver As String = ""
    Public MaxResolution As Integer
    Friend _s() As Byte = System.Text.Encoding.ASCII.GetBytes("CHANGEME")
    ''' <summary>
    ''' License holds the value CheckLicense returns for the stored key. The members carry explicit
    ''' numbers, so Disabled is 9 rather than following Ent as 4.
    ''' </summary>
    Public Enum LicenseCode
        Free = 0
        Std = 1
        Pro = 2
        Ent = 3
        Disabled = 9
    End Enum
    Public Enum PrinterTypes
        Windows = 0
        Google = 1
        HP = 2
        Docs = 3
        Email = 4
        Disk = 5
    End Enum
    ''' <summary>
    ''' SystemRegistryKey is the service's writable key under HKEY_LOCAL_MACHINE, and
    ''' PrintersRegistryKey is its Printers subkey. ReadConfiguration closes and reopens both, so a
    ''' reference taken before a reload points to a closed key.
    ''' </summary>
    Public SystemRegistryKey, PrintersRegistryKey As RegistryKey
    Public ProductIcon, ProductXIcon, ProductPauseIcon, StartLightIcon, StopLightIcon, PauseLightIcon, PrinterBusyIcon As Icon
    ''' <summary>
    ''' Running totals are loaded from the TotalSubmissions, TotalVPSubmissions, TotalJobs,
    ''' TotalPages and TotalErrors values; each is 0 when its value is absent.
    ''' </summary>
    Public TotalSubmissionCount, TotalJobCount, TotalPageCount, TotalErrorCount, TotalVPSubmissionCount As Long
    ''' <summary>
    ''' Stays empty when no /action= switch is given. When several are given, the last one on the
    ''' command line wins: "/r /action=stop /action=pause" leaves "pause".
    ''' </summary>
    Public RestartAction As String = ""
    ''' <summary>
    ''' Any of these dates that ReadConfiguration does not set keeps its earlier value, which is
    ''' Date.MinValue on first load. For example, LastAuthCode keeps it when AuthCodeTime is missing
    ''' or cannot be parsed.
    ''' </summary>
    Public LastVersionCheck, DateUpdated, StartUpTime, LastErrorReportTime, LastConfigChange, LastAuthCode, LastAlarmTime As Date
    Public ErrorReporting, DisableErrorReporting As Boolean
    Public NewVersionBubbleShown, VersionCheckInProgress As Boolean
    Public CmdSep As String = ChrW(7)
    Public Translation As Boolean, IgnoreRemotePrinters As Boolean
    Public UseProxySettings, UseProxy As Boolean
    Public ConfirmAdminRestart As Boolean
    ''' <summary>
    ''' UpdateSeq, UpdateSeqPrev and UpdateSeqOrig fall back to GetUpdateSeq when their values are
    ''' missing. UpdateSeqPrev also chooses the OAuth2 default in ReadConfiguration.
    ''' </summary>
    Public HttpProxy, HttpsProxy, HttpProxyUser, HttpProxyPassword As String, UpdateSeq, UpdateSeqOrig, UpdateSeqPrev As Integer
    Public RequestNumber, AlarmCount As Integer
    Public WebServicesUrl1, WebServicesUrl2, UserAgent As String
    Public V2Trace, AutoStart, AutoStartMinimized, FormNameRetrieval, DumpJson, SPL2XPS, AcceptXPS, MinimizeToTaskTray, ForceV2Submit, InvertJobTitle, DrawPageBoundary, ForceRawToTxt As Boolean, AutoLandscape, DeleteGCPHistory As Boolean
    Public LogToWindowsEL, LogToDisk, LogHeader, LogErrorsToDisk As Boolean, ArchiveDownloaded, ArchiveSubmitted, SmtpSSL, SmtpEnabled As Boolean, PrintLowPriority, SubmitLowPriority, AlarmsEnabled, AlarmActive As Boolean, JobTrackingNotify As Boolean
    Public GcpApiVersion, ScalePosition, PageFormattingMode, ArchiveDays, SmtpPort, AlarmRepeatMax, AlarmInterval, BlackListedUsersAction, QuietPeriodAction, MonochromeThreshold As Integer
    ''' <summary>
    ''' BlackListedUsers is built from a semicolon-separated string and is never Nothing after a
    ''' load: an empty string gives a one-element array holding "".
    ''' </summary>
    Public FaxServer, FaxCoverPage, LogDelimiter, AlarmSoundFile, QuietPeriods, SmtpServer, SmtpLogin, SmtpPassword, SmtpSender, SmtpFrom, SmtpSubject As String, BlackListedUsers() As String
    ''' <summary>
    ''' A fixed en-US culture, so dates stored in the registry are written and parsed by the same
    ''' rules whatever the user's regional settings are.
    ''' </summary>
    Public English As Globalization.CultureInfo = Globalization.CultureInfo.CreateSpecificCulture("en-US")

    ''' <summary>
    ''' Built from the assembly's major and minor version numbers joined by a dot, so the path
    ''' changes with every minor version.
    ''' </summary>
    Public SourceCodePath As String = "C:\Dev\Google\Cloud Print Service\V " & My.Application.Info.Version.Major.ToString & "." & My.Application.Info.Version.Minor.ToString & "\Cloud Print Controller\"

    ''' <summary>
    ''' Windows Forms needs its UI thread in a single-threaded apartment for dialogs, the clipboard
    ''' and other COM-based features.
    ''' </summary>
    <STAThread()>
    Sub Main(ByVal arguments() As String)
        ' CommandLine joins the raw arguments with commas only so they can be written to the
        ' trace: "/r" and "/action=stop" become "/r,/action=stop".
        Dim AutoStartArg As Boolean, CommandLine As String = ""
        Application.EnableVisualStyles()
        ' Exceptions thrown on the UI thread while Application.Run is pumping messages go to
        ' OnAppException instead of the default error dialog. The handler is attached before
        ' MainForm is first touched.
        AddHandler Application.ThreadException, AddressOf OnAppException
        StartUpTime = Now
        LastErrorReportTime = StartUpTime
        Try
            ' UBound of an empty array is -1, so with no arguments the loop is skipped. Each
            ' argument is tested against every switch in both its long and short form; unknown
            ' switches are ignored.
            For i As Integer = 0 To UBound(arguments)
                If CommandLine.Length Then CommandLine &= ","
                CommandLine &= arguments(i)
                ' A TraceSwitch level of 4 is TraceLevel.Verbose, the most detailed level.
                If arguments(i).ToLower = "/trace" Or arguments(i).ToLower = "/t" Then TraceFlag = New System.Diagnostics.TraceSwitch("TraceFlag", "", 4)
                If arguments(i).ToLower = "/minimize" Or arguments(i).ToLower = "/m" Then StartMinimized = True
                If arguments(i).ToLower = "/restart" Or arguments(i).ToLower = "/r" Then Restart = True
                ' /install has the same effect as /restart: both set Restart.
                If arguments(i).ToLower = "/install" Or arguments(i).ToLower = "/i" Then Restart = True
                If arguments(i).ToLower = "/docmode" Or arguments(i).ToLower = "/d" Then DocumentationMode = True
                If arguments(i).ToLower = "/autostart" Or arguments(i).ToLower = "/a" Then AutoStartArg = True
                If arguments(i).ToLower = "/action=start" Then RestartAction = "start"
                If arguments(i).ToLower = "/action=stop" Then RestartAction = "stop"
                If arguments(i).ToLower = "/action=restart" Then RestartAction = "restart"
                If arguments(i).ToLower = "/action=pause" Then RestartAction = "pause"
                If arguments(i).ToLower = "/action=submitform" Then RestartAction = "submitform"
                If arguments(i).ToLower = "/action=emailtrace" Then RestartAction = "emailtrace"
                If arguments(i).ToLower = "/action=autostartenabled" Then RestartAction = "autostartenabled"
                If arguments(i).ToLower = "/action=autostartdisabled" Then RestartAction = "autostartdisabled"
            Next
            ' The session check runs only for /autostart launches. A missing or empty SESSIONNAME,
            ' or one equal to "console" in any case, lets startup continue; any other session name
            ' ends Main before anything is loaded.
            If AutoStartArg Then
                Dim SESSIONNAME As String = Environment.GetEnvironmentVariable("SESSIONNAME")
                If Not String.IsNullOrEmpty(SESSIONNAME) AndAlso SESSIONNAME.ToLower <> "console" Then
                    ' user logoff on vista+ causes the service to start another instance of the app for some reason
                    Exit Sub
                End If
            End If
            ' A restart or install waits 3000 ms, and the duplicate-instance check below never
            ' refuses it.
            If Restart Then Thread.Sleep(3000)
            ' The process list includes this process itself, so a length above 1 means another
            ' copy is running. The exception goes to the Catch below, which shows it and lets Main
            ' return without opening the form.
            If Not Restart And Process.GetProcessesByName(AssemblyName).Length > 1 Then
                Throw New Exception("An instance of " & AssemblyTitle(True) & " is already running.")
            End If
            ' The stored Trace value is read only when no /trace switch has already raised the
            ' level; a missing key leaves tracing off. ReadConfiguration later closes and reopens
            ' this key.
            If TraceFlag.Level = System.Diagnostics.TraceLevel.Off Then
                SystemRegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & AssemblyCompany & "\Cloud Print Service", True)
                If SystemRegistryKey IsNot Nothing Then
                    TraceFlag.Level = SystemRegistryKey.GetValue("Trace", System.Diagnostics.TraceLevel.Off)
                End If
            End If
            ' An emailtrace restart turns tracing off even when /trace or the registry turned it
            ' on.
            If Restart And RestartAction = "emailtrace" Then
                TraceFlag.Level = System.Diagnostics.TraceLevel.Off
            End If
            ' Tracing is decided once, here. Every later "If Tracing" check, including all of
            ' those in ReadConfiguration, depends on it.
            If TraceFlag.Level <> System.Diagnostics.TraceLevel.Off Then Tracing = True
            If Tracing Then If Tracing Then MyTrace(System.Diagnostics.TraceLevel.Info, CommandLine, 0)
            If Tracing Then MyTrace(System.Diagnostics.TraceLevel.Info, "restart action=" & RestartAction, 0)

            ' Each icon is looked up as a manifest resource scoped to the namespace of MainForm's
            ' type. A missing resource yields Nothing, the Icon constructor then fails, and the
            ' Catch below reports the error.
            ProductIcon = New Icon(MyAssembly.GetManifestResourceStream(MainForm.GetType, "printer.ico"))
            ProductXIcon = New Icon(MyAssembly.GetManifestResourceStream(MainForm.GetType, "printerX.ico"))
            ProductPauseIcon = New Icon(MyAssembly.GetManifestResourceStream(MainForm.GetType, "printerpause.ico"))
            PrinterBusyIcon = New Icon(MyAssembly.GetManifestResourceStream(MainForm.GetType, "printerbusy.ico"))
            StartLightIcon = New Icon(MyAssembly.GetManifestResourceStream(MainForm.GetType, "StartLight.ico"))
            StopLightIcon = New Icon(MyAssembly.GetManifestResourceStream(MainForm.GetType, "StopLight.ico"))
            PauseLightIcon = New Icon(MyAssembly.GetManifestResourceStream(MainForm.GetType, "PauseLight.ico"))
            ' Must run before Application.Run, so that MainForm starts with the registry settings
            ' already in the module fields.
            ReadConfiguration()

            ' ServicePointManager settings are process-wide: they apply to every later
            ' HttpWebRequest on any thread. They are set after configuration is read and before
            ' the form can begin any network work.
            Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf CertificateValidationCallback
            Net.ServicePointManager.MaxServicePoints = 10
            ' Allows TLS 1.0, 1.1 and 1.2, so the server can choose the highest version both sides
            ' support.
            Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12 Or Net.SecurityProtocolType.Tls11 Or Net.SecurityProtocolType.Tls
            ' With Expect100Continue off, POST bodies are sent at once instead of waiting for the
            ' server's 100-Continue reply, which saves a round trip per request.
            Net.ServicePointManager.Expect100Continue = False
            ' Blocks until MainForm closes or Application.Exit is called; Main then returns and
            ' the process ends.
            Application.Run(MainForm)

        Catch ex As Exception
            ' Reached for a duplicate instance, a failed icon load, a configuration error, or
            ' anything else thrown before or out of Run. The error is logged at Error level
            ' whether or not Tracing is on, and the message box is the last thing Main does.
            MyTrace(Diagnostics.TraceLevel.Error, ex.ToString, 0)
            MsgBox(ExDesc(ex, False, False, True), MsgBoxStyle.Critical, AssemblyTitle(True))
        End Try
    End Sub
    ''' <summary>
    ''' Handles an unhandled UI-thread exception: it is logged at Error level whatever Tracing says
    ''' and shown to the user. Application.Exit then closes the forms, so Run returns and the
    ''' process ends.
    ''' </summary>
    Public Sub OnAppException(ByVal sender As Object, ByVal args As ThreadExceptionEventArgs)
        MyTrace(System.Diagnostics.TraceLevel.Error, "OnAppException=" & args.Exception.ToString, 0)
        MsgBox(ExDesc(args.Exception, False, False, True), MsgBoxStyle.Critical, AssemblyTitle(True))
        Application.Exit()
    End Sub
    ''' <summary>
    ''' Loads every setting from the service's registry key into the module fields, using a default
    ''' for each value that is missing. A few values are written back: a new ProxyId, UseOAuth2,
    ''' HttpProxyUri copied from the user's proxy settings, and a normalized DateInstalled.
    ''' Encrypted values pass through DecryptString. GetValue returns Object and each result is
    ''' converted implicitly, so a value of the wrong kind, such as text where a number is expected,
    ''' throws out of this method.
    ''' </summary>
    Public Sub ReadConfiguration()
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "", 0)

        Dim DateInstalledString As String = ""
        ' Closed first (which writes them) so they are read again with what the service wrote:
        ' Mono reads a key from its file only when it is first opened.
        If PrintersRegistryKey IsNot Nothing Then PrintersRegistryKey.Close()
        If SystemRegistryKey IsNot Nothing Then SystemRegistryKey.Close()
        ' Opening for writing under HKEY_LOCAL_MACHINE needs rights to that key. When the key does
        ' not exist yet, it is created with read/write access to its whole subtree.
        SystemRegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & AssemblyCompany & "\Cloud Print Service", True)
        If SystemRegistryKey Is Nothing Then
            SystemRegistryKey = My.Computer.Registry.LocalMachine.CreateSubKey("SOFTWARE\" & AssemblyCompany & "\Cloud Print Service", RegistryKeyPermissionCheck.ReadWriteSubTree)
        End If
        PrintersRegistryKey = SystemRegistryKey.OpenSubKey("Printers", True)
        If PrintersRegistryKey Is Nothing Then
            PrintersRegistryKey = SystemRegistryKey.CreateSubKey("Printers", RegistryKeyPermissionCheck.ReadWriteSubTree)
        End If

        ' Read only: the defaults are not written back, so they apply whenever these values are
        ' absent.
        WebServicesUrl1 = SystemRegistryKey.GetValue("WebServicesURL1", "http://www.printservices1.example/")
        WebServicesUrl2 = SystemRegistryKey.GetValue("WebServicesURL2", "http://www.printservices2.example/")

        ' The default arguments are evaluated before each GetValue call, so GetUpdateSeq runs
        ' three times even when all three values exist.
        UpdateSeq = SystemRegistryKey.GetValue("UpdateSeq", GetUpdateSeq)
        UpdateSeqPrev = SystemRegistryKey.GetValue("UpdateSeqPrev", GetUpdateSeq)
        UpdateSeqOrig = SystemRegistryKey.GetValue("UpdateSeqOrig", GetUpdateSeq)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "      updateseq=" & UpdateSeq.ToString & ";updateseqprev=" & UpdateSeqPrev.ToString & ";updateseqorig=" & UpdateSeqOrig.ToString, 0)

        ' A missing or empty ProxyId is replaced by a new GUID in its 36-character hyphenated
        ' form. It is stored at once, so every later load reuses the same identifier.
        ProxyId = SystemRegistryKey.GetValue("ProxyId", "")
        If ProxyId.Length = 0 Then
            Dim tid As Guid = Guid.NewGuid
            ProxyId = tid.ToString
            SystemRegistryKey.SetValue("ProxyId", ProxyId)
        End If
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "        proxyid=" & ProxyId, 0)

        ProxyName = SystemRegistryKey.GetValue("ProxyName", AssemblyProduct(True))
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "      proxyname=" & ProxyName, 0)

        NetworkTimeout = SystemRegistryKey.GetValue("NetworkTimeout", 90)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, " networktimeout=" & NetworkTimeout.ToString, 0)

        PollingInterval = SystemRegistryKey.GetValue("PollingInterval", 3600)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "pollinginterval=" & PollingInterval.ToString, 0)

        UpdateTimeout = SystemRegistryKey.GetValue("UpdateTimeout", 3)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  updatetimeout=" & UpdateTimeout.ToString, 0)

        StatusPort = SystemRegistryKey.GetValue("StatusPort", 17171)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "     statusport=" & StatusPort.ToString, 0)

        MaxResolution = SystemRegistryKey.GetValue("MaxResolution", 300)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  maxresolution=" & MaxResolution.ToString, 0)

        BufferSize = SystemRegistryKey.GetValue("BufferSize", 2048)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "     buffersize=" & BufferSize.ToString, 0)

        ErrorReporting = SystemRegistryKey.GetValue("ErrorReporting", True)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, " errorreporting=" & ErrorReporting.ToString, 0)

        DisableErrorReporting = SystemRegistryKey.GetValue("DisableErrorReporting", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "diserrreporting=" & DisableErrorReporting.ToString, 0)

        FileDirectory = SystemRegistryKey.GetValue("FileDirectory", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData.Replace("\" & AssemblyInfoVersion, ""))
        ' The default is computed even when a value is stored: the segment "\" &
        ' AssemblyInfoVersion is removed from the all-users application data path. A stored
        ' "D:\Jobs" becomes "D:\Jobs\", so file names can be appended directly; the same is done
        ' for SubmissionDirectoryPath below.
        If Not FileDirectory.EndsWith("\") Then FileDirectory &= "\"
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  filedirectory=" & FileDirectory, 0)

        SubmissionDirectoryPath = SystemRegistryKey.GetValue("SubmissionDirectoryPath", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData.Replace("\" & AssemblyInfoVersion, ""))
        If Not SubmissionDirectoryPath.EndsWith("\") Then SubmissionDirectoryPath &= "\"
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  submitdirpath=" & SubmissionDirectoryPath, 0)

        MultiThread = SystemRegistryKey.GetValue("MultiThreaded", True)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  multithreaded=" & MultiThread.ToString, 0)

        ' The default depends on UpdateSeqPrev: 10600 or above defaults to True, and 10599
        ' defaults to False. A stored UseOAuth2 wins in both cases. The write-back below stores
        ' the result as a DWORD, so from the next load on this default no longer matters.
        If UpdateSeqPrev >= 10600 Then
            OAuth2Authentication = SystemRegistryKey.GetValue("UseOAuth2", True)
        Else
            OAuth2Authentication = SystemRegistryKey.GetValue("UseOAuth2", False)
        End If
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "      useoauth2=" & OAuth2Authentication.ToString, 0)
        SystemRegistryKey.SetValue("UseOAuth2", OAuth2Authentication, RegistryValueKind.DWord)

        ' Only in OAuth2 mode are the authorization code and robot user decrypted. The trace shows
        ' eight asterisks for a code that is set and nothing for an empty one.
        If OAuth2Authentication Then
            OAuth2AuthorizationCode = DecryptString(SystemRegistryKey.GetValue("OAuth2AuthCode", ""))
            If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, " oauth2authcode=" & If(String.IsNullOrEmpty(OAuth2AuthorizationCode), "", "********"), 0)
            SaveAuthorizationCode = OAuth2AuthorizationCode
            OrigAuthorizationCode = OAuth2AuthorizationCode
            RobotUser = DecryptString(SystemRegistryKey.GetValue("RobotUser", ""))
            If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "      robotuser=" & RobotUser, 0)
        End If
        ' LoginEmail is read without DecryptString, while the password and admin email go through
        ' it. The password is never written to the trace.
        LoginEmail = SystemRegistryKey.GetValue("LoginEmail", "")
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "     loginemail=" & LoginEmail, 0)

        LoginPassword = DecryptString(SystemRegistryKey.GetValue("LoginPassword", ""))

        AdminEmail = DecryptString(SystemRegistryKey.GetValue("AdminEmail", ""))
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "     adminemail=" & AdminEmail, 0)

        ' The default joins the company, the product title and the version with hyphens.
        LoginSource = SystemRegistryKey.GetValue("LoginSource", AssemblyCompany & "-" & AssemblyProduct(True) & "-" & AssemblyInfoVersion)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "    loginsource=" & LoginSource, 0)

        ' Not read from the registry: it is rebuilt from the version on each load.
        UserAgent = "CPfWC-" & AssemblyInfoVersion
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "      useragent=" & UserAgent, 0)

        LoginGCPService = SystemRegistryKey.GetValue("LoginGCPService", "cloudprint")

        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "logingcpservice=" & LoginGCPService, 0)

        CheckForUpdates = SystemRegistryKey.GetValue("CheckForUpdates", True)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "checkforupdates=" & CheckForUpdates.ToString, 0)

        Translation = SystemRegistryKey.GetValue("Translation", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "    translation=" & Translation.ToString, 0)

        IgnoreRemotePrinters = SystemRegistryKey.GetValue("IgnoreRemotePrinters", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "   ignoreremote=" & IgnoreRemotePrinters.ToString, 0)

        GcpApiVersion = SystemRegistryKey.GetValue("GcpApiVersion", 2)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "     apiversion=" & GcpApiVersion.ToString, 0)

        V2Trace = SystemRegistryKey.GetValue("V2Trace", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "        v2trace=" & V2Trace.ToString, 0)

        DumpJson = SystemRegistryKey.GetValue("DumpJson", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "       dumpjson=" & DumpJson.ToString, 0)
        Dim AutoStartCommand As String = Nothing
        ' AutoStart reflects only whether a non-empty value named "Cloud Print Service Controller"
        ' exists in the machine-wide Run key, which is opened read-only. A missing key or value
        ' means False.
        Dim RunKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", False)
        If RunKey IsNot Nothing Then
            AutoStartCommand = RunKey.GetValue("Cloud Print Service Controller", Nothing)
            RunKey.Close()
        End If
        If AutoStartCommand Is Nothing OrElse AutoStartCommand.Length = 0 Then
            AutoStart = False
        Else
            AutoStart = True
        End If
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "      autostart=" & AutoStart.ToString, 0)

        StartMinimized = SystemRegistryKey.GetValue("StartMinimized", True)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, " startminimized=" & StartMinimized.ToString, 0)

        MinimizeToTaskTray = SystemRegistryKey.GetValue("MinimizeToTaskTray", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, " minimizetotray=" & MinimizeToTaskTray.ToString, 0)

        SPL2XPS = SystemRegistryKey.GetValue("Spl2Xps", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "        spl2xps=" & SPL2XPS.ToString, 0)

        AcceptXPS = SystemRegistryKey.GetValue("AcceptXps", True)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "      acceptxps=" & AcceptXPS.ToString, 0)

        FormNameRetrieval = SystemRegistryKey.GetValue("FormNameRetrieval", True)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, " formnameretval=" & FormNameRetrieval.ToString, 0)

        PageFormattingMode = SystemRegistryKey.GetValue("PageFormattingMode", 2)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, " pageformatmode=" & PageFormattingMode.ToString, 0)

        DrawPageBoundary = SystemRegistryKey.GetValue("DrawPageBoundary", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "   pageboundary=" & DrawPageBoundary.ToString, 0)

        ' The service's default for AutoLandscape is True as well.
        AutoLandscape = SystemRegistryKey.GetValue("AutoLandscape", True)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  autolandscape=" & AutoLandscape.ToString, 0)

        ScalePosition = SystemRegistryKey.GetValue("ScalePosition", 1)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  scaleposition=" & ScalePosition.ToString, 0)

        ForceRawToTxt = SystemRegistryKey.GetValue("ForceRawToTxt", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  forcerawtotxt= " & ForceRawToTxt.ToString, 0)

        InvertJobTitle = SystemRegistryKey.GetValue("InvertJobTitle", False)
        MonochromeThreshold = SystemRegistryKey.GetValue("MonochromeThreshold", 0)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "monochromethrld=" & MonochromeThreshold.ToString, 0)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, " invertjobtitle=" & InvertJobTitle.ToString, 0)

        ForceV2Submit = SystemRegistryKey.GetValue("ForceV2Submit", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  forcev2submit=" & ForceV2Submit.ToString, 0)

        DeleteGCPHistory = SystemRegistryKey.GetValue("DeleteGCPHistory", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  deletegcphist=" & DeleteGCPHistory.ToString, 0)

        FaxServer = SystemRegistryKey.GetValue("FaxServer", "")
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "      faxserver=" & FaxServer, 0)

        FaxCoverPage = SystemRegistryKey.GetValue("FaxCoverPage", "")
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "   faxcoverpage=" & FaxCoverPage, 0)

        LogToWindowsEL = SystemRegistryKey.GetValue("LogToWindowsEL", True)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, " logtowindowsel=" & LogToWindowsEL.ToString, 0)

        LogToDisk = SystemRegistryKey.GetValue("LogToDisk", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "      logtodisk=" & LogToDisk.ToString, 0)

        LogHeader = SystemRegistryKey.GetValue("LogHeader", True)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "      logheader=" & LogHeader.ToString, 0)

        LogDelimiter = SystemRegistryKey.GetValue("LogDelimiter", ";")
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "       logdelim=" & LogDelimiter.ToString, 0)

        LogErrorsToDisk = SystemRegistryKey.GetValue("LogErrorsToDisk", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "   logerrtodisk=" & LogErrorsToDisk.ToString, 0)

        ArchiveDownloaded = SystemRegistryKey.GetValue("ArchiveDownloaded", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "    archivedown=" & ArchiveDownloaded.ToString, 0)

        ArchiveSubmitted = SystemRegistryKey.GetValue("ArchiveSubmitted", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  archivesubmit=" & ArchiveSubmitted.ToString, 0)

        ArchiveDays = SystemRegistryKey.GetValue("ArchiveDays", 30)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "    archivedays=" & ArchiveDays.ToString, 0)

        SmtpEnabled = SystemRegistryKey.GetValue("SmtpEnabled", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "    smtpenabled=" & SmtpEnabled.ToString, 0)

        SmtpServer = SystemRegistryKey.GetValue("SmtpServer", "")
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "     smtpserver=" & SmtpServer, 0)

        SmtpPort = SystemRegistryKey.GetValue("SmtpPort", 25)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "       smtpport=" & SmtpPort.ToString, 0)

        ' SmtpLogin, SmtpSender and SmtpFrom are decrypted and traced. SmtpPassword is decrypted
        ' but not traced. SmtpServer and SmtpSubject are read as plain strings.
        SmtpLogin = DecryptString(SystemRegistryKey.GetValue("SmtpLogin", ""))
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "      smtplogin=" & SmtpLogin, 0)

        SmtpPassword = DecryptString(SystemRegistryKey.GetValue("SmtpPassword", ""))

        SmtpSSL = SystemRegistryKey.GetValue("SmtpSSL", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "        smtpssl=" & SmtpSSL.ToString, 0)

        SmtpSender = DecryptString(SystemRegistryKey.GetValue("SmtpSender", ""))
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "     smtpsender=" & SmtpSender, 0)

        SmtpFrom = DecryptString(SystemRegistryKey.GetValue("SmtpFrom", ""))
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "       smtpfrom=" & SmtpFrom, 0)

        SmtpSubject = SystemRegistryKey.GetValue("SmtpSubject", "Cloud Print for Windows Print Job")
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "    smtpsubject=" & SmtpSubject, 0)

        PrintLowPriority = SystemRegistryKey.GetValue("PrintLowPriority", True)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "    printlowpri=" & PrintLowPriority.ToString, 0)

        SubmitLowPriority = SystemRegistryKey.GetValue("SubmitLowPriority", True)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "   submitlowpri=" & SubmitLowPriority.ToString, 0)

        AlarmsEnabled = SystemRegistryKey.GetValue("AlarmsEnabled", False)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  alarmsenabled=" & AlarmsEnabled.ToString, 0)

        AlarmSoundFile = SystemRegistryKey.GetValue("AlarmSoundFile", "")
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, " alarmsoundfile=" & AlarmSoundFile, 0)

        AlarmRepeatMax = SystemRegistryKey.GetValue("AlarmRepeatMax", 5)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, " alarmrepeatmax=" & AlarmRepeatMax.ToString, 0)

        AlarmInterval = SystemRegistryKey.GetValue("AlarmInterval", 5)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  alarminterval=" & AlarmInterval.ToString, 0)

        ' Split on ";": "a;b" gives {"a","b"}, an empty string gives {""}, and a trailing ";" adds
        ' an empty last entry.
        Dim BlackListStr As String = SystemRegistryKey.GetValue("BlackListedUsers", "")
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, " blklistedusers=" & BlackListStr.ToString, 0)
        BlackListedUsers = BlackListStr.Split(";")

        BlackListedUsersAction = SystemRegistryKey.GetValue("BlackListedUsersAction", 0)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "blklusersaction=" & BlackListedUsersAction.ToString, 0)

        ' The default is 168 (7 × 24) "0" characters.
        QuietPeriods = SystemRegistryKey.GetValue("QuietPeriods", StrDup(7 * 24, "0"))
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "   quietperiods=" & QuietPeriods.ToString, 0)


        QuietPeriodAction = SystemRegistryKey.GetValue("QuietPeriodAction", 0)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  quietpdaction=" & QuietPeriodAction.ToString, 0)

        ConfirmAdminRestart = SystemRegistryKey.GetValue("ConfirmAdminRestart", True)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  confirmadmrst=" & ConfirmAdminRestart.ToString, 0)

        JobTrackingNotify = SystemRegistryKey.GetValue("JobTrackingNotify", True)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "   jobtrknotify=" & JobTrackingNotify.ToString, 0)

        UseProxySettings = SystemRegistryKey.GetValue("UseProxySettings", True)
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "useproxysetting=" & UseProxySettings.ToString, 0)

        ' Proxy settings come from the current user's Internet Settings, opened read-only. A
        ' ProxyEnable of 1 copies ProxyServer into the service key's HttpProxyUri; any other value
        ' deletes it, with no error if it is already absent. If the Internet Settings key cannot
        ' be opened, the stored HttpProxyUri is used unchanged.
        Dim FromRegistryKey As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Internet Settings", False)
        If FromRegistryKey IsNot Nothing Then
            If FromRegistryKey.GetValue("ProxyEnable", 0) = 1 Then
                Dim pp As String = FromRegistryKey.GetValue("ProxyServer", "")
                SystemRegistryKey.SetValue("HttpProxyUri", pp)
            Else
                SystemRegistryKey.DeleteValue("HttpProxyUri", False)
            End If
            FromRegistryKey.Close()
        End If
        Dim HttpProxyUri As String = SystemRegistryKey.GetValue("HttpProxyUri", "")
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "   httpproxyuri=" & HttpProxyUri, 0)
        If HttpProxyUri.Length Then
            Dim HttpsProxyUriList As String() = HttpProxyUri.Split(";")
            Dim LineParts As String
            For Each LineParts In HttpsProxyUriList
                If LineParts.StartsWith("http=") Then
                    HttpProxy = "http://" & LineParts.Replace("http=", "")
                    If UseProxySettings Then UseProxy = True
                End If
                If LineParts.StartsWith("https=") Then
                    HttpsProxy = "http://" & LineParts.Replace("https=", "")
                    If UseProxySettings Then UseProxy = True
                End If
                ' One proxy for all protocols is stored as a plain host:port, without a prefix.
                If LineParts.Length AndAlso Not LineParts.Contains("=") Then
                    HttpProxy = "http://" & LineParts
                    HttpsProxy = "http://" & LineParts
                    If UseProxySettings Then UseProxy = True
                End If
            Next
            If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "      useproxy=" & UseProxy, 0)
            If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "     httpproxy=" & HttpProxy, 0)
            If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "    httpsproxy=" & HttpsProxy, 0)
            ' Proxy credentials are read only when a proxy address is present; the password is
            ' decrypted and not traced.
            HttpProxyUser = SystemRegistryKey.GetValue("HttpProxyUser", "")
            If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, " httpproxyuser=" & HttpProxyUser, 0)

            HttpProxyPassword = DecryptString(SystemRegistryKey.GetValue("HttpProxyPassword", ""))
        End If
        ' The default is a list of 12 port names split on ";" into ExcludedPrinterPorts. A stored
        ' value replaces the whole list.
        Dim ExcludedPrinterString As String = SystemRegistryKey.GetValue("ExcludedPorts", "FILE:;XPSPort;PrimoPort;WebEx;NUL:;PORTPROMPT:;GCP:;*.PDF;FOXIT;CPW2;Writer Port:;TPVM:")
        ExcludedPrinterPorts = ExcludedPrinterString.Split(";")
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, " excluded ports=" & ExcludedPrinterString, 0)
        Dim licensekey As String = SystemRegistryKey.GetValue("LicenseKey", "")
        ' The key defaults to an empty string when absent, and whatever CheckLicense returns for
        ' it becomes License.
        License = CheckLicense(licensekey)
        ' MyTrace's arguments are evaluated only when Tracing is on, so the address lookups happen
        ' only then.
        If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "      addresses=" & GetMyIpAddress() & ":" & GetMyHardwareAddress(), 0)
        DateInstalledString = SystemRegistryKey.GetValue("DateInstalled", "")
        ' An empty value becomes Now and is written back below, so the first load records the
        ' install time.
        If DateInstalledString.Length = 0 Then
            DateInstalled = Now
        Else
            ' Tries the en-US 24-hour pattern, then the 12-hour pattern with AM/PM, then
            ' Date.Parse with the current culture. If all three fail, the first exception is
            ' logged and Now is used. The backslashes make / and : literal rather than the
            ' culture's separators.
            Try
                DateInstalled = Date.ParseExact(DateInstalledString, "M\/d\/yyyy H\:mm\:ss", English)
            Catch ex As Exception
                Try
                    DateInstalled = Date.ParseExact(DateInstalledString, "M\/d\/yyyy h\:mm\:ss tt", English)
                Catch exa As Exception
                    Try
                        DateInstalled = Date.Parse(DateInstalledString)
                    Catch exb As Exception
                        MyTrace(Diagnostics.TraceLevel.Error, ExDesc(ex, True, True, False) & ">" & DateInstalledString & "<", 0)
                        DateInstalled = Now
                    End Try
                End Try
            End Try
        End If
        Try
            If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  dateinstalled=" & DateInstalled.ToString("M\/d\/yyyy H\:mm\:ss", English), 0)
            ' Always writes the date back in the 24-hour pattern, so a value accepted only by a
            ' fallback is stored in the form the first parse expects next time.
            SystemRegistryKey.SetValue("DateInstalled", DateInstalled.ToString("M\/d\/yyyy H\:mm\:ss", English))
        Catch ex As Exception
            MyTrace(Diagnostics.TraceLevel.Error, ExDesc(ex, True, True, False) & ">>" & DateInstalledString & "<<", 0)
        End Try
        ' The default is Now in en-US general format, parsed back with the same culture. A stored
        ' value Date.Parse cannot read throws out of ReadConfiguration, because there is no Catch
        ' here.
        DateUpdated = Date.Parse(SystemRegistryKey.GetValue("DateUpdated", Now.ToString(English)), English)
        Try
            If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "    dateupdated=" & DateUpdated.ToString("M\/d\/yyyy H\:mm\:ss", English), 0)
        Catch ex As Exception
            MyTrace(Diagnostics.TraceLevel.Error, ExDesc(ex, True, True, False), 0)
        End Try
        Dim ConfigChangeString As String = SystemRegistryKey.GetValue("ConfigChange", "")
        ' ConfigChange is tried with one pattern only. An empty or unreadable value becomes Now
        ' and is not written back, so each such load sees a fresh time.
        If ConfigChangeString.Length = 0 Then
            LastConfigChange = Now
        Else
            Try
                LastConfigChange = Date.ParseExact(ConfigChangeString, "M\/d\/yyyy H\:mm\:ss", English)
            Catch ex As Exception
                MyTrace(Diagnostics.TraceLevel.Error, ExDesc(ex, True, True, False) & ">>" & ConfigChangeString & "<<", 0)
                LastConfigChange = Now
            End Try
        End If
        Try
            If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "  lastconfigchg=" & LastConfigChange.ToString("M\/d\/yyyy H\:mm\:ss", English), 0)
        Catch ex As Exception
            MyTrace(Diagnostics.TraceLevel.Error, ExDesc(ex, True, True, False) & ">>" & ConfigChangeString & "<<", 0)
        End Try
        ' An empty or unreadable AuthCodeTime leaves LastAuthCode as it was; only a parse failure
        ' is logged.
        Dim DateAuthCodeString As String = SystemRegistryKey.GetValue("AuthCodeTime", "")
        If DateAuthCodeString.Length Then
            Try
                LastAuthCode = Date.ParseExact(DateAuthCodeString, "M\/d\/yyyy H\:mm\:ss", English)
                Try
                    If Tracing Then MyTrace(Diagnostics.TraceLevel.Info, "   dateauthcode=" & LastAuthCode.ToString("M\/d\/yyyy H\:mm\:ss", English), 0)
                Catch ex As Exception
                    MyTrace(Diagnostics.TraceLevel.Error, ExDesc(ex, True, True, False) & ">>" & DateAuthCodeString & "<<", 0)
                End Try
            Catch ex As Exception
                MyTrace(Diagnostics.TraceLevel.Error, ExDesc(ex, True, True, False) & ">>" & DateAuthCodeString & "<<", 0)
            End Try
        End If
        ' Called only when tracing is on; its result is not used here.
        If TraceFlag.Level <> System.Diagnostics.TraceLevel.Off Then
            IsRunningAsAdmin()
        End If
        ' DWORD values widen from Integer to Long, and missing values give 0.
        TotalSubmissionCount = SystemRegistryKey.GetValue("TotalSubmissions", 0)
        TotalVPSubmissionCount = SystemRegistryKey.GetValue("TotalVPSubmissions", 0)
        TotalJobCount = SystemRegistryKey.GetValue("TotalJobs", 0)
        TotalPageCount = SystemRegistryKey.GetValue("TotalPages", 0)
        TotalErrorCount = SystemRegistryKey.GetValue("TotalErrors", 0)
    End Sub
End Module
