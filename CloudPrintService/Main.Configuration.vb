Option Compare Text

Imports System.ComponentModel
Imports System.IO
Imports System.Printing
Imports System.Threading
Imports Newtonsoft.Json
Imports System.Drawing
Imports System.Drawing.Printing
Imports Microsoft.Win32
Imports System.Xml
Imports System.Net
Imports System.Windows.Forms
Imports CloudPrintService.GoogleCloudPrint
Imports HtmlAgilityPack

Partial Module Main

    ''' <summary>
    ''' Reads every service setting from the registry key named after the assembly's company and
    ''' title into module globals and GCP fields, writing a few values back (ProxyId, a raised
    ''' PollingInterval, the normalised DateInstalled). A value name that is absent yields the
    ''' default given to GetValue. It returns CloudPrintLogin when ProgramState is ReadConfiguration
    ''' and otherwise returns ProgramState unchanged. It throws when the license is Disabled, and
    ''' also when DateUpdated cannot be parsed.
    ''' </summary>
    Function ReadConfiguration(Optional DontOpenStatusPort As Boolean = False) As ProgramStates

        If Tracing Then Util.MyTrace(TraceLevel.Info, "", 0)

        ' Opened writable because later steps store ProxyId, PollingInterval, DateInstalled and
        ' other values here. When the key is missing it is created with ReadWriteSubTree, so every
        ' subkey opened beneath it is writable too.
        SystemRegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & Util.AssemblyCompany() & "\" & Util.AssemblyTitle(False), True)
        If SystemRegistryKey Is Nothing Then
            SystemRegistryKey = My.Computer.Registry.LocalMachine.CreateSubKey("SOFTWARE\" & Util.AssemblyCompany() & "\" & Util.AssemblyTitle(False), RegistryKeyPermissionCheck.ReadWriteSubTree)
        End If

        If Tracing Then Util.MyTrace(TraceLevel.Info, "     apiversion=" & GCP.APIVersion.ToString, 0)
        ' Values come back as Object and are converted implicitly into each global's type. A
        ' stored DWORD 0 or 1 and a stored "True"/"False" string both convert to Boolean.
        DetailedTrace = SystemRegistryKey.GetValue("V2Trace", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "        v2trace=" & DetailedTrace.ToString, 0)
        ErrorReporting = SystemRegistryKey.GetValue("ErrorReporting", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, " errorreporting=" & ErrorReporting.ToString, 0)
        DisableErrorReporting = SystemRegistryKey.GetValue("DisableErrorReporting", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "diserrreporting=" & DisableErrorReporting.ToString, 0)

        WebServicesUrl1 = SystemRegistryKey.GetValue("WebServicesURL1", "http://www.webservices-one.example/")
        WebServicesUrl2 = SystemRegistryKey.GetValue("WebServicesURL2", "http://www.webservices-two.example/")
        ' The three sequence values fall back to Util.GetUpdateSeq only when absent. Those
        ' fallbacks are not written back to the registry.
        UpdateSeq = SystemRegistryKey.GetValue("UpdateSeq", Util.GetUpdateSeq)
        UpdateSeqPrev = SystemRegistryKey.GetValue("UpdateSeqPrev", Util.GetUpdateSeq)
        UpdateSeqOrig = SystemRegistryKey.GetValue("UpdateSeqOrig", Util.GetUpdateSeq)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "      updateseq=" & UpdateSeq.ToString & ";updateseqprev=" & UpdateSeqPrev.ToString & ";updateseqorig=" & UpdateSeqOrig.ToString, 0)

        StatusPort = SystemRegistryKey.GetValue("StatusPort", 17171)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "     statusport=" & StatusPort.ToString, 0)
        ' Passing DontOpenStatusPort as True reads StatusPort but leaves OpenStatusPort uncalled.
        ' Every other step runs the same way in both cases.
        If Not DontOpenStatusPort Then OpenStatusPort()

        'Printers key
        PrintersRegistryKey = SystemRegistryKey.OpenSubKey("Printers", True)
        If PrintersRegistryKey Is Nothing Then
            PrintersRegistryKey = SystemRegistryKey.CreateSubKey("Printers", RegistryKeyPermissionCheck.ReadWriteSubTree)
        End If

        'Generate ProxyId
        GCP.ProxyId = SystemRegistryKey.GetValue("ProxyId", "")
        If GCP.ProxyId.Length = 0 Then
            GCP.ProxyId = System.Guid.NewGuid().ToString
            SystemRegistryKey.SetValue("ProxyId", GCP.ProxyId)
        End If
        If Tracing Then Util.MyTrace(TraceLevel.Info, "        proxyid=" & GCP.ProxyId, 0)

        'Get ProxyName
        GCP.ProxyName = SystemRegistryKey.GetValue("ProxyName", Util.AssemblyProduct(True))
        If Tracing Then Util.MyTrace(TraceLevel.Info, "      proxyname=" & GCP.ProxyName, 0)

        'Get network timeout
        GCP.NetworkTimeout = SystemRegistryKey.GetValue("NetworkTimeout", 90) * 1000
        If Tracing Then Util.MyTrace(TraceLevel.Info, " networktimeout=" & GCP.NetworkTimeout.ToString, 0)

        'Get resume delay
        ResumeDelay = SystemRegistryKey.GetValue("ResumeDelay", 30) * 1000
        If Tracing Then Util.MyTrace(TraceLevel.Info, "    resumedelay=" & ResumeDelay.ToString, 0)

        'Get polling interval
        PollingInterval = SystemRegistryKey.GetValue("PollingInterval", 3600) * 1000
        If PollingInterval < 30000 Then
            PollingInterval = 30000
            SystemRegistryKey.SetValue("PollingInterval", 30, RegistryValueKind.DWord)
        End If
        If Tracing Then Util.MyTrace(TraceLevel.Info, "pollinginterval=" & PollingInterval.ToString, 0)

        'Get polling loop delay
        PollingLoopDelay = SystemRegistryKey.GetValue("PollingLoopDelay", 250)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "   pollingdelay=" & PollingLoopDelay.ToString, 0)

        'Get udp message delay
        UdpMessageDelay = SystemRegistryKey.GetValue("UdpMessageDelay", 25)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "udpmessagedelay=" & UdpMessageDelay.ToString, 0)

        'Get buffer size
        BufferSize = SystemRegistryKey.GetValue("BufferSize", 2048)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "     buffersize=" & BufferSize.ToString, 0)

        'Get maximum print resolution
        MaxResolution = SystemRegistryKey.GetValue("MaxResolution", 300)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "  maxresolution=" & MaxResolution.ToString, 0)
        'Get scaling enable
        ScalingEnabled = SystemRegistryKey.GetValue("ScalingEnabled", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "  scalingenabled=" & ScalingEnabled.ToString, 0)
        'Get file system location
        FileDirectory = SystemRegistryKey.GetValue("FileDirectory", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData.Replace("\" & Util.AssemblyInfoVersion(), ""))
        If Not FileDirectory.EndsWith("\") Then FileDirectory &= "\"
        If Tracing Then Util.MyTrace(TraceLevel.Info, "  filedirectory=" & FileDirectory, 0)
        'Should we use multiple threads to print?
        MultiThread = SystemRegistryKey.GetValue("MultiThreaded", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "  multithreaded=" & MultiThread.ToString, 0)

        'SSL Options
        GCP.UseSSL = SystemRegistryKey.GetValue("UseSSL", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "         usessl=" & GCP.UseSSL.ToString, 0)
        GCP.CloudPrintUrl = SystemRegistryKey.GetValue("CloudPrintURL", If(GCP.UseSSL, "https", "http") & "://www.google.com/cloudprint/")
        If Tracing Then Util.MyTrace(TraceLevel.Info, "  cloudprinturl=" & GCP.CloudPrintUrl, 0)
        GCP.OAuth2Url = SystemRegistryKey.GetValue("OAuth2URL", "https://accounts.google.com/o/oauth2/")
        If Tracing Then Util.MyTrace(TraceLevel.Info, "      oauth2url=" & GCP.OAuth2Url, 0)
        GCP.OAuth2Authentication = SystemRegistryKey.GetValue("UseOAuth2", 0)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "      useoauth2=" & GCP.OAuth2Authentication.ToString, 0)

        ' The OAuth2 values are loaded only when UseOAuth2 is nonzero; otherwise the GCP fields
        ' keep whatever they already held. Stored codes and tokens pass through
        ' Util.DecryptString. Traces show only asterisks, or nothing when a value is empty.
        If GCP.OAuth2Authentication Then
            GCP.OAuth2AuthorizationCode = Util.DecryptString(SystemRegistryKey.GetValue("OAuth2AuthCode", ""))
            If Tracing Then Util.MyTrace(TraceLevel.Info, "     oauth2auth=" & If(String.IsNullOrEmpty(GCP.OAuth2AuthorizationCode), "", "********"), 0)
            GCP.OAuth2RefreshToken = Util.DecryptString(SystemRegistryKey.GetValue("OAuth2RefreshToken", ""))
            If Tracing Then Util.MyTrace(TraceLevel.Info, "  oauth2refresh=" & If(String.IsNullOrEmpty(GCP.OAuth2RefreshToken), "", "********"), 0)
            GCP.OAuth2RobotRefreshToken = Util.DecryptString(SystemRegistryKey.GetValue("OAuth2RobotRefreshToken", ""))
            If Tracing Then Util.MyTrace(TraceLevel.Info, "   robotrefresh=" & If(String.IsNullOrEmpty(GCP.OAuth2RobotRefreshToken), "", "********"), 0)
            GCP.RobotUser = Util.DecryptString(SystemRegistryKey.GetValue("RobotUser", ""))
            If Tracing Then Util.MyTrace(TraceLevel.Info, "      robotuser=" & GCP.RobotUser, 0)
            ' The client ID and secret are not read from the registry; both come from fixed
            ' strings passed through Util.DecryptString.
            GCP.OAuth2ClientID = Util.DecryptString("NDUxNTg0MTM1MDc0LWI4YTNxaTM1bzV2NW10dWQwaDRtNWI4MDQ2MHJtZ2VhLmFwcHMuZ29vZ2xldXNlcmNvbnRlbnQuY29t")
            GCP.OAuth2ClientSecret = Util.DecryptString("OEQfFREeWmOVdoRzg1nGtIXYRO5AjisZ")
        End If

        LoginEmail = SystemRegistryKey.GetValue("LoginEmail", "")
        If Tracing Then Util.MyTrace(TraceLevel.Info, "     loginemail=" & LoginEmail, 0)

        ' LoginPassword is decrypted but never traced. AdminEmail is decrypted and traced in full.
        LoginPassword = Util.DecryptString(SystemRegistryKey.GetValue("LoginPassword", ""))
        AdminEmail = Util.DecryptString(SystemRegistryKey.GetValue("AdminEmail", ""))
        If Tracing Then Util.MyTrace(TraceLevel.Info, "     adminemail=" & AdminEmail, 0)

        ' The default source is company, product and version joined by hyphens, so it changes when
        ' the assembly version changes unless a value is stored.
        LoginSource = SystemRegistryKey.GetValue("LoginSource", Util.AssemblyCompany() & "-" & Util.AssemblyProduct(True) & "-" & Util.AssemblyInfoVersion())
        If Tracing Then Util.MyTrace(TraceLevel.Info, "    loginsource=" & LoginSource, 0)
        UserAgent = "CPfWS-" & Util.AssemblyInfoVersion()
        If Tracing Then Util.MyTrace(TraceLevel.Info, "      useragent=" & UserAgent, 0)

        'Get GCP login service to use
        LoginGCPService = SystemRegistryKey.GetValue("LoginGCPService", "cloudprint")
        If Tracing Then Util.MyTrace(TraceLevel.Info, "logingcpservice=" & LoginGCPService, 0)
        'Get ports to exclude
        Dim TempExcPorts As String = SystemRegistryKey.GetValue("ExcludedPorts", "FILE:;XPSPort;PrimoPort;WebEx;NUL:;PORTPROMPT:;GCP:;*.PDF;FOXIT;CPW2;Writer Port:;TPVM:")
        ExcludedPrinterPorts = TempExcPorts.Split(";")
        If Tracing Then Util.MyTrace(TraceLevel.Info, " excluded ports=" & TempExcPorts, 0)

        'Enable/Disable printer notification
        JabberEnabled = SystemRegistryKey.GetValue("JabberEnabled", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "  jabberenabled=" & JabberEnabled.ToString, 0)
        JabberPort = SystemRegistryKey.GetValue("JabberPort", 5222)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "     jabberport=" & JabberPort.ToString, 0)
        JabberReconnect = SystemRegistryKey.GetValue("JabberReconnect", 30)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "jabberreconnect=" & JabberReconnect.ToString, 0)
        JabberHost = SystemRegistryKey.GetValue("JabberHost", "talk.google.com")
        If Tracing Then Util.MyTrace(TraceLevel.Info, "     jabberhost=" & JabberHost, 0)
        JabberServer = SystemRegistryKey.GetValue("JabberServer", "gmail.com")
        If Tracing Then Util.MyTrace(TraceLevel.Info, "   jabberserver=" & JabberServer, 0)

        'User visible registry variables
        MonitorDirectories = SystemRegistryKey.GetValue("MonitorDirectories", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "monitordirectry=" & MonitorDirectories.ToString, 0)
        SubmissionDirectoryPath = SystemRegistryKey.GetValue("SubmissionDirectoryPath", My.Computer.FileSystem.SpecialDirectories.AllUsersApplicationData.Replace("\" & Util.AssemblyInfoVersion(), ""))
        If Not SubmissionDirectoryPath.EndsWith("\") Then SubmissionDirectoryPath &= "\"
        If Tracing Then Util.MyTrace(TraceLevel.Info, "  submitdirpath=" & SubmissionDirectoryPath, 0)
        SubmitDelay = SystemRegistryKey.GetValue("SubmitDelay", 1) * 1000
        If Tracing Then Util.MyTrace(TraceLevel.Info, "    submitdelay=" & SubmitDelay.ToString, 0)
        ' The stored value replaces only ".ini". The four fixed extensions are always appended, so
        ' they stay excluded whatever is stored.
        Dim TempExcEns As String = SystemRegistryKey.GetValue("ExcludedExtensions", ".ini") & ";.emf;.pdx;.xpx;.xpp"
        ExcludedExtensions = TempExcEns.Split(";")
        If Tracing Then Util.MyTrace(TraceLevel.Info, "   excluded ext=" & TempExcEns, 0)
        AutoLandscape = SystemRegistryKey.GetValue("AutoLandscape", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "  autolandscape=" & AutoLandscape.ToString, 0)
        UsePrinterDefaults = SystemRegistryKey.GetValue("UsePrinterDefaults", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "printerdefaults=" & UsePrinterDefaults.ToString, 0)
        FormNameRetrieval = SystemRegistryKey.GetValue("FormNameRetrieval", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, " formnameretval=" & FormNameRetrieval.ToString, 0)
        GCP.DumpJson = SystemRegistryKey.GetValue("DumpJson", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "       dumpjson=" & GCP.DumpJson.ToString, 0)

        PageFormattingMode = SystemRegistryKey.GetValue("PageFormattingMode", 2)
        If Tracing Then Util.MyTrace(TraceLevel.Info, " pageformatmode=" & PageFormattingMode.ToString, 0)
        DrawPageBoundary = SystemRegistryKey.GetValue("DrawPageBoundary", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "   pageboundary=" & DrawPageBoundary.ToString, 0)
        ScalePosition = SystemRegistryKey.GetValue("ScalePosition", 1)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "  scaleposition=" & ScalePosition.ToString, 0)

        UseDisplayDC = SystemRegistryKey.GetValue("UseDisplayDC", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "   usedisplaydc=" & UseDisplayDC.ToString, 0)
        PrintLoopDelay = SystemRegistryKey.GetValue("PrintLoopDelay", 100)
        If Tracing Then Util.MyTrace(TraceLevel.Info, " printloopdelay=" & PrintLoopDelay.ToString, 0)

        ForcePaperSize = SystemRegistryKey.GetValue("ForcePaperSize", 0)
        If Tracing Then Util.MyTrace(TraceLevel.Info, " forcepapersize=" & ForcePaperSize.ToString, 0)
        ApplyHardMargins = SystemRegistryKey.GetValue("ApplyHardMargins", 1)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "applyhardmargin=" & ApplyHardMargins.ToString, 0)
        PdfLeftOffset = SystemRegistryKey.GetValue("PdfLeftOffset", 0)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "  pdfleftoffset=" & PdfLeftOffset.ToString, 0)
        PdfTopOffset = SystemRegistryKey.GetValue("PdfTopOffset", 0)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "   pdftopoffset=" & PdfTopOffset.ToString, 0)
        MonochromeThreshold = SystemRegistryKey.GetValue("MonochromeThreshold", 0)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "monochromethrld=" & MonochromeThreshold.ToString, 0)

        ' Caps how many fetched cloud jobs one WindowsPrinter.ProcessJobs run handles. The loop
        ' exits when its counter exceeds this value, so with 1024 the 1025th job waits for a later
        ' run.
        JobListMax = SystemRegistryKey.GetValue("JobListMax", 1024)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "     joblistmax=" & JobListMax.ToString, 0)

        ' When True, WindowsPrinter.ProcessJobs lowers its pool thread to BelowNormal priority
        ' before fetching jobs.
        PrintingLowPriority = SystemRegistryKey.GetValue("PrintLowPriority", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "    printlowpri=" & PrintingLowPriority.ToString, 0)
        SubmitLowPriority = SystemRegistryKey.GetValue("SubmitLowPriority", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "   submitlowpri=" & SubmitLowPriority.ToString, 0)
        PCPDefaultFont = SystemRegistryKey.GetValue("GenericTextFont", "Courier New")
        If Tracing Then Util.MyTrace(TraceLevel.Info, "generictextfont=" & PCPDefaultFont, 0)

        Spl2Xps = SystemRegistryKey.GetValue("Spl2Xps", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "        spl2xps=" & Spl2Xps.ToString, 0)
        ' Read by WindowsPrinter.InitializeCapabilities. When True, spooler printers also
        ' advertise the XPS content type next to PDF.
        AcceptXps = SystemRegistryKey.GetValue("AcceptXps", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "      acceptxps=" & AcceptXps.ToString, 0)

        ForceRawToTxt = SystemRegistryKey.GetValue("ForceRawToTxt", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "  forcerawtotxt= " & ForceRawToTxt.ToString, 0)

        Translation = SystemRegistryKey.GetValue("Translation", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "    translation=" & Translation.ToString, 0)

        IgnoreRemotePrinters = SystemRegistryKey.GetValue("IgnoreRemotePrinters", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "   ignoreremote=" & IgnoreRemotePrinters.ToString, 0)

        FedExEnabled = SystemRegistryKey.GetValue("FedExEnabled", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "   fedexenabled=" & FedExEnabled.ToString, 0)

        IgnoreCertErrors = SystemRegistryKey.GetValue("IgnoreCertErrors", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, " ignorecerterrs=" & IgnoreCertErrors.ToString, 0)

        KeepAlive = SystemRegistryKey.GetValue("KeepAlive", 0)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "      keepalive=" & KeepAlive.ToString, 0)

        InvertJobTitle = SystemRegistryKey.GetValue("InvertJobTitle", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, " invertjobtitle=" & InvertJobTitle.ToString, 0)

        GCP.UseExtraFields = SystemRegistryKey.GetValue("UseExtraFields", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, " useextrafields=" & GCP.UseExtraFields.ToString, 0)

        FaxServer = SystemRegistryKey.GetValue("FaxServer", "")
        If Tracing Then Util.MyTrace(TraceLevel.Info, "      faxserver=" & FaxServer, 0)
        FaxCoverPage = SystemRegistryKey.GetValue("FaxCoverPage", "")
        If Tracing Then Util.MyTrace(TraceLevel.Info, "   faxcoverpage=" & FaxCoverPage, 0)

        DeleteGCPHistory = SystemRegistryKey.GetValue("DeleteGCPHistory", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "  deletegcphist=" & DeleteGCPHistory.ToString, 0)

        'Registry keys concerning the archive of submitted documents
        'Do we log to the Windows event logger?
        LogToWindowsEL = SystemRegistryKey.GetValue("LogToWindowsEL", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, " logtowindowsel=" & LogToWindowsEL.ToString, 0)
        LogToDisk = SystemRegistryKey.GetValue("LogToDisk", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "      logtodisk=" & LogToDisk.ToString, 0)
        LogDelimiter = SystemRegistryKey.GetValue("LogDelimiter", ";")
        If Tracing Then Util.MyTrace(TraceLevel.Info, "       logdelim=" & LogDelimiter.ToString, 0)
        LogHeader = SystemRegistryKey.GetValue("LogHeader", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "      logheader=" & LogHeader.ToString, 0)
        LogErrorsToDisk = SystemRegistryKey.GetValue("LogErrorsToDisk", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "   logerrtodisk=" & LogErrorsToDisk.ToString, 0)
        'Archive enablers
        ArchiveDownloaded = SystemRegistryKey.GetValue("ArchiveDownloaded", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "    archivedown=" & ArchiveDownloaded.ToString, 0)
        ArchiveSubmitted = SystemRegistryKey.GetValue("ArchiveSubmitted", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "  archivesubmit=" & ArchiveSubmitted.ToString, 0)
        ArchiveDays = SystemRegistryKey.GetValue("ArchiveDays", 30)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "    archivedays=" & ArchiveDays.ToString, 0)

        'Registry keys concerning the SMTP server for receiving jobs via email
        SmtpEnabled = SystemRegistryKey.GetValue("SmtpEnabled", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "    smtpenabled=" & SmtpEnabled.ToString, 0)
        SmtpServer = SystemRegistryKey.GetValue("SmtpServer", "")
        If Tracing Then Util.MyTrace(TraceLevel.Info, "     smtpserver=" & SmtpServer, 0)
        SmtpPort = SystemRegistryKey.GetValue("SmtpPort", 25)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "       smtpport=" & SmtpPort.ToString, 0)
        SmtpLogin = Util.DecryptString(SystemRegistryKey.GetValue("SmtpLogin", ""))
        If Tracing Then Util.MyTrace(TraceLevel.Info, "      smtplogin=" & SmtpLogin, 0)
        SmtpPassword = Util.DecryptString(SystemRegistryKey.GetValue("SmtpPassword", ""))
        If Tracing Then Util.MyTrace(TraceLevel.Info, "   smtppassword=" & If(String.IsNullOrEmpty(SmtpPassword), "", "********"), 0)
        SmtpSSL = SystemRegistryKey.GetValue("SmtpSSL", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "        smtpssl=" & SmtpSSL.ToString, 0)
        SmtpSender = Util.DecryptString(SystemRegistryKey.GetValue("SmtpSender", ""))
        If Tracing Then Util.MyTrace(TraceLevel.Info, "     smtpsender=" & SmtpSender, 0)
        SmtpFrom = Util.DecryptString(SystemRegistryKey.GetValue("SmtpFrom", ""))
        If Tracing Then Util.MyTrace(TraceLevel.Info, "       smtpfrom=" & SmtpFrom, 0)
        SmtpSubject = SystemRegistryKey.GetValue("SmtpSubject", "Cloud Print for Windows Print Job")
        If Tracing Then Util.MyTrace(TraceLevel.Info, "    smtpsubject=" & SmtpSubject, 0)

        'Do we have an alarms enabled?
        AlarmsEnabled = SystemRegistryKey.GetValue("AlarmsEnabled", False)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "  alarmsenabled=" & AlarmsEnabled.ToString, 0)

        'Should we ignore jobs from certain users (case insensitive)?
        Dim TempBlkUsers As String = SystemRegistryKey.GetValue("BlackListedUsers", "")
        If Tracing Then Util.MyTrace(TraceLevel.Info, " blklistedusers=" & TempBlkUsers.ToString, 0)
        BlackListedUsers = TempBlkUsers.Split(";")
        ' Action 0 turns the blacklist off in ProcessJobs. Action 1 returns a listed owner's job
        ' to the cloud through SendControl, and 2 deletes it.
        BlackListedUsersAction = SystemRegistryKey.GetValue("BlackListedUsersAction", 0)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "blklusersaction=" & BlackListedUsersAction.ToString, 0)

        'Are we suppose to print anything during a "Quiet Period"?
        QuietPeriods = SystemRegistryKey.GetValue("QuietPeriods", New String("0", 24 * 7))
        If Tracing Then Util.MyTrace(TraceLevel.Info, "   quietperiods=" & QuietPeriods.ToString, 0)
        ' With 0, IsQuietPeriod always returns False. In a quiet hour, 1 defers the whole run, 2
        ' skips each job back to the cloud, and 3 deletes each job.
        QuietPeriodAction = SystemRegistryKey.GetValue("QuietPeriodAction", 0)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "  quietpdaction=" & QuietPeriodAction.ToString, 0)
        ThreadShutdownWait = SystemRegistryKey.GetValue("ThreadShutdownWait", 10)
        If Tracing Then Util.MyTrace(TraceLevel.Info, " threadshutwait=" & ThreadShutdownWait.ToString, 0)

        'Common job tracking parameters
        JobTracking = SystemRegistryKey.GetValue("JobTracking", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "    jobtracking=" & JobTracking.ToString, 0)
        JobTrackingNotify = SystemRegistryKey.GetValue("JobTrackingNotify", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "   jobtrknotify=" & JobTrackingNotify.ToString, 0)
        JobTrackingMaxNotify = SystemRegistryKey.GetValue("JobTrackingMaxNofity", 3)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "jobtrkmaxnotify=" & JobTrackingMaxNotify.ToString, 0)
        JobTrackingInterval = SystemRegistryKey.GetValue("JobTrackingInterval", 300)
        If Tracing Then Util.MyTrace(TraceLevel.Info, " jobtrkinterval=" & JobTrackingInterval.ToString, 0)

        ' This sets *overall* .NET cert handling policy
        ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf Util.CertificateValidationCallback)

        'Set the maximum number of service points
        ServicePointManager.MaxServicePoints = 10
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12 Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls

        'Proxy settings
        UseProxySettings = SystemRegistryKey.GetValue("UseProxySettings", True)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "useproxysetting=" & UseProxySettings.ToString, 0)
        If UseProxySettings Then
            Dim TempProxy As String = SystemRegistryKey.GetValue("HttpProxyUri", "")
            If Tracing Then Util.MyTrace(TraceLevel.Info, "   httpproxyuri=" & TempProxy, 0)
            ' Length is used as a Boolean, so any non-empty string enters the block. Proxy user
            ' and password are therefore read only when a proxy string is stored.
            If TempProxy.Length Then
                Dim Proxies() As String = TempProxy.Split(";")
                For Each Proxy In Proxies
                    If Proxy.StartsWith("http=") Then
                        GCP.HttpProxy = "http://" & Proxy.Replace("http=", "")
                        GCP.UseProxy = True
                    End If
                    If Proxy.StartsWith("https=") Then
                        GCP.HttpsProxy = "http://" & Proxy.Replace("https=", "")
                        GCP.UseProxy = True
                    End If
                    ' One proxy for all protocols is stored as a plain host:port, without a prefix.
                    If Proxy.Length AndAlso Not Proxy.Contains("=") Then
                        GCP.HttpProxy = "http://" & Proxy
                        GCP.HttpsProxy = "http://" & Proxy
                        GCP.UseProxy = True
                    End If
                Next
                If Tracing Then Util.MyTrace(TraceLevel.Info, "        useproxy=" & GCP.UseProxy, 0)
                If Tracing Then Util.MyTrace(TraceLevel.Info, "       httpproxy=" & GCP.HttpProxy, 0)
                If Tracing Then Util.MyTrace(TraceLevel.Info, "      httpsproxy=" & GCP.HttpsProxy, 0)


                GCP.HttpProxyUser = SystemRegistryKey.GetValue("HttpProxyUser", "")
                If Tracing Then Util.MyTrace(TraceLevel.Info, "  httpproxyuser=" & GCP.HttpProxyUser, 0)
                ' The proxy password is decrypted and never traced, unlike the user name.
                GCP.HttpProxyPassword = Util.DecryptString(SystemRegistryKey.GetValue("HttpProxyPassword", ""))
            End If
        End If

        PrinterCapFile = SystemRegistryKey.GetValue("PrinterCapFile", "DefaultPrinterCapabilities.xml")
        If Tracing Then Util.MyTrace(TraceLevel.Info, " printercapfile=" & PrinterCapFile, 0)

        PrinterTicketFile = SystemRegistryKey.GetValue("PrinterTicketFile", "DefaultPrinterTicket.xml")
        If Tracing Then Util.MyTrace(TraceLevel.Info, " printertikfile=" & PrinterTicketFile, 0)

        EmailTemplateFile = SystemRegistryKey.GetValue("EmailTemplateFile", "EmailTemplate.htm")
        If Tracing Then Util.MyTrace(TraceLevel.Info, " emailtemplfile=" & EmailTemplateFile, 0)

        'Is automatic starting enabled?
        Dim RegKey As RegistryKey
        Dim FullStartString As String = Nothing
        ' AutoStart depends only on whether the machine Run key holds a value with this exact
        ' name; its content is not checked. The key is opened read-only and closed at once.
        RegKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion\Run", False)
        If Not RegKey Is Nothing Then
            FullStartString = RegKey.GetValue("Cloud Print Service Controller", Nothing)
            RegKey.Close()
        End If
        If Not FullStartString Is Nothing Then
            AutoStart = True
        Else
            AutoStart = False
        End If
        If Tracing Then Util.MyTrace(TraceLevel.Info, "      autostart=" & AutoStart.ToString, 0)

        'Check license
        Dim TempLic As String = SystemRegistryKey.GetValue("LicenseKey", "")
        ' A Disabled license throws here, so ReadConfiguration stops. The settings below this
        ' point keep their previous values, and the caller receives the exception.
        License = Util.CheckLicense(TempLic)
        If License = LicenseCode.Disabled Then
            Throw New Exception("This instance of Cloud Print is DISABLED." & vbNewLine _
                                & "Contact Example Vendor Corp.")
        End If

        ' The version check runs only when the service is not set to start automatically.
        If Not AutoStart Then Util.CheckVersionNoWait()

        If Tracing Then Util.MyTrace(TraceLevel.Info, "      addresses=" & Util.GetMyIpAddress(True) & "/" & Util.GetMyHardwareAddress(False), 0)

        'Get the time the service was installed
        Dim TempDT As String = SystemRegistryKey.GetValue("DateInstalled", "")
        ' An empty value means a first run, so the current time becomes the install time. It is
        ' written back below in 24-hour form.
        If TempDT.Length = 0 Then
            DateInstalled = Now
        Else
            ' Three attempts are made in order. The first is the invariant 24-hour format, the
            ' second the same format with a 12-hour clock and AM/PM marker, the third a plain
            ' current-culture Parse. If all three fail, the error of the first attempt is logged
            ' and the current time is used.
            Try
                DateInstalled = DateTime.ParseExact(TempDT, "M\/d\/yyyy H\:mm\:ss", English)
            Catch exi As Exception
                Try
                    DateInstalled = DateTime.ParseExact(TempDT, "M\/d\/yyyy h\:mm\:ss tt", English)
                Catch ex As Exception
                    Try
                        DateInstalled = DateTime.Parse(TempDT)
                    Catch exp As Exception
                        MyTrace(TraceLevel.Error, Util.ExDesc(exi, True, True, False) & ">" & TempDT & "<", 0)
                        DateInstalled = Now
                    End Try
                End Try
            End Try
        End If
        Try
            If Tracing Then MyTrace(TraceLevel.Info, "  dateinstalled=" & DateInstalled.ToString("M\/d\/yyyy H\:mm\:ss", English), 0)
            ' The value is normalised to the 24-hour format, so the next run parses it on the
            ' first attempt whatever form was stored.
            SystemRegistryKey.SetValue("DateInstalled", DateInstalled.ToString("M\/d\/yyyy H\:mm\:ss", English))
        Catch ex As Exception
            MyTrace(TraceLevel.Error, Util.ExDesc(ex, True, True, False) & ">>" & TempDT & "<<", 0)
        End Try

        'Retrieve the time at which the configuration was last updated
        DateUpdated = DateTime.Parse(SystemRegistryKey.GetValue("DateUpdated", Now.ToString(English)), English)
        Try
            If Tracing Then MyTrace(TraceLevel.Info, "    dateupdated=" & DateUpdated.ToString("M\/d\/yyyy H\:mm\:ss", English), 0)
        Catch ex As Exception
            MyTrace(TraceLevel.Error, Util.ExDesc(ex, True, True, False), 0)
        End Try

        'Get the time when the last configuration change was made
        Dim TempCC As String = SystemRegistryKey.GetValue("ConfigChange", "")
        ' Only the 24-hour format is accepted here. A missing or unparsable value becomes the
        ' current time, and unlike DateInstalled it is not written back.
        If TempCC.Length = 0 Then
            LastConfigChange = Now
        Else
            Try
                LastConfigChange = DateTime.ParseExact(TempCC, "M\/d\/yyyy H\:mm\:ss", English)
            Catch ex As Exception
                MyTrace(TraceLevel.Error, Util.ExDesc(ex, True, True, False) & ">>" & TempCC & "<<", 0)
                LastConfigChange = Now
            End Try
        End If
        Try
            If Tracing Then MyTrace(TraceLevel.Info, "  dateconfigchg=" & LastConfigChange.ToString("M\/d\/yyyy H\:mm\:ss", English), 0)
        Catch ex As Exception
            MyTrace(TraceLevel.Error, Util.ExDesc(ex, True, True, False) & ">>" & TempCC & "<<", 0)
        End Try

        Dim TempAC As String = SystemRegistryKey.GetValue("AuthCodeTime", "")
        ' These three times are assigned only when present and parseable. Otherwise LastAuthCode,
        ' LastAccessToken and LastShutDown keep their previous values, and a bad value is only
        ' logged.
        If TempAC.Length Then
            Try
                LastAuthCode = DateTime.ParseExact(TempAC, "M\/d\/yyyy H\:mm\:ss", English)
                Try
                    If Tracing Then MyTrace(TraceLevel.Info, "   dateauthcode=" & LastAuthCode.ToString("M\/d\/yyyy H\:mm\:ss", English), 0)
                Catch ex As Exception
                    MyTrace(TraceLevel.Error, Util.ExDesc(ex, True, True, False) & ">>" & TempAC & "<<", 0)
                End Try
            Catch ex As Exception
                MyTrace(TraceLevel.Error, Util.ExDesc(ex, True, True, False) & ">>" & TempAC & "<<", 0)
            End Try
        End If

        Dim TempAT As String = SystemRegistryKey.GetValue("AccessTokenTime", "")
        If TempAT.Length Then
            Try
                LastAccessToken = DateTime.ParseExact(TempAT, "M\/d\/yyyy H\:mm\:ss", English)
                Try
                    If Tracing Then MyTrace(TraceLevel.Info, "dateaccesstoken=" & LastAccessToken.ToString("M\/d\/yyyy H\:mm\:ss", English), 0)
                Catch ex As Exception
                    MyTrace(TraceLevel.Error, Util.ExDesc(ex, True, True, False) & ">>" & TempAT & "<<", 0)
                End Try
            Catch ex As Exception
                MyTrace(TraceLevel.Error, Util.ExDesc(ex, True, True, False) & ">>" & TempAT & "<<", 0)
            End Try
        End If

        Dim TempLSD As String = SystemRegistryKey.GetValue("LastShutdownTime", "")
        If TempLSD.Length Then
            Try
                LastShutDown = DateTime.ParseExact(TempLSD, "M\/d\/yyyy H\:mm\:ss", English)
                Try
                    If Tracing Then MyTrace(TraceLevel.Info, "   dateshutdown=" & LastShutDown.ToString("M\/d\/yyyy H\:mm\:ss", English), 0)
                Catch ex As Exception
                    MyTrace(TraceLevel.Error, Util.ExDesc(ex, True, True, False) & ">>" & TempLSD & "<<", 0)
                End Try
            Catch ex As Exception
                MyTrace(TraceLevel.Error, Util.ExDesc(ex, True, True, False) & ">>" & TempLSD & "<<", 0)
            End Try
        End If

        'Get total job/page count
        TotalSubmissionCount = SystemRegistryKey.GetValue("TotalSubmissions", 0)
        TotalVPSubmissionCount = SystemRegistryKey.GetValue("TotalVPSubmissions", 0)
        TotalJobCount = SystemRegistryKey.GetValue("TotalJobs", 0)
        TotalPageCount = SystemRegistryKey.GetValue("TotalPages", 0)
        TotalErrorCount = SystemRegistryKey.GetValue("TotalErrors", 0)
        ' A stored job total of zero, whether absent or a true zero, sets InitializeTotals.
        If TotalJobCount = 0 Then InitializeTotals = True

        ' Stores the thread pool's current maximum worker and I/O thread counts in MaxWorker and
        ' MaxIO.
        ThreadPool.GetMaxThreads(MaxWorker, MaxIO)

        ' Without a stored value, the language is the two-letter code of the reading thread's
        ' current culture.
        GCP.Language = SystemRegistryKey.GetValue("Language", Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName)
        If Tracing Then Util.MyTrace(TraceLevel.Info, "       language=" & GCP.Language, 0)

        If Tracing Then Util.ReportThreads()

        'Return program state to begin with
        If ProgramState = ProgramStates.ReadConfiguration Then
            Return ProgramStates.CloudPrintLogin
        Else
            Return ProgramState
        End If
    End Function

End Module
