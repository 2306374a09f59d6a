' Holds the service's configuration and runtime state as module-wide fields, and runs the
' service's life cycle through StateMachine. The loop reads configuration, logs in to cloud print,
' finds the local printers, matches them to cloud print, starts directory monitoring and runs the
' startup check, then polls for jobs until a shutdown state is reached. Each step returns the next
' ProgramState. Because ProgramState is public, other code can change it between passes, and EWH
' can cut a polling sleep short. Any exception is logged and reported as a startup failure, and
' the process then ends. Option Compare Text makes VB string operators such as = and Like, and
' InStr, case-insensitive in this file.
Option Compare Text

Imports System.Drawing.Printing
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Security
Imports System.Text
Imports System.Threading
Imports System.Web
Imports Microsoft.Win32
Imports System.Security.Principal
Imports System.Security.Permissions
Imports System.Printing
Imports System.Security.Cryptography.X509Certificates

Imports GcpInterface = CloudPrintService.GoogleCloudPrint.Interfaces
Imports CloudPrintService.GoogleCloudPrint
Imports CloudPrintService.GoogleCloudPrint.Login
Imports CloudPrintService.XCPInterface

Partial Module Main
    ''' <summary>
    ''' Shared cloud print interface. After each polling sleep, StateMachine reads its
    ''' OAuth2Authentication flag to decide whether to check the login age.
    ''' </summary>
    Public WithEvents GCP As New GcpInterface
    Public WithEvents Jabber As JabberChannel
    Public FileDirectory As String
    Public MultiThread As Boolean = True
    Public MonitorDirectories As Boolean = True

    ''' <summary>
    ''' Starts at ReadConfiguration, so the first pass of StateMachine reads the configuration. The
    ''' loop reads this again before every pass, so a value set by other code takes effect on the
    ''' next pass.
    ''' </summary>
    Public ProgramState As ProgramStates = ProgramStates.ReadConfiguration
    ''' <summary>
    ''' Timeout in milliseconds for the EWH.WaitOne sleeps in the ProcessJobs and Paused states.
    ''' </summary>
    Public PollingInterval As Integer
    Public PollingLoopDelay As Integer
    Public License As LicenseCode = LicenseCode.Free
    Public LoginEmail As String
    Public AdminEmail As String
    Public LoginPassword As String
    Public LoginSource As String
    Public LoginGCPService As String
    Public StatusPort As Integer
    Public ThreadShutdownWait As Integer
    Public CurrentPrinter As WindowsPrinter = Nothing
    Public StopPrinting As Boolean
    Public Shutingdown As Boolean
    Public ScalingEnabled As Boolean
    Public ApplyHardMargins As Boolean
    Public MaxWorker As Integer
    Public MaxIO As Integer
    Public AvailableWorker As Integer
    Public AvailableIO As Integer
    Public MaxResolution As Integer
    Public BufferSize As Integer
    Public SubmitDelay As Integer
    ''' <summary>
    ''' AutoReset, so one Set releases a single waiting WaitOne and resets itself. A Set made while
    ''' nothing waits makes the next WaitOne return at once, and only that one.
    ''' </summary>
    Public EWH As New EventWaitHandle(False, EventResetMode.AutoReset)
    Public StartException As Exception = Nothing
    Public PrintersRegistryKey As RegistryKey
    Public UDPSender As New UdpClient
    Public IPEndPoint As New IPEndPoint(IPAddress.Loopback, StatusPort + 1)
    Public IPSendPoint As New IPEndPoint(IPAddress.Loopback, StatusPort)
    Public UDPListener As UdpClient
    Private _ServiceMain As ServiceMain
    Friend _s As Byte() = Encoding.ASCII.GetBytes("CHANGEME")
    Public ExcludedPrinterPorts() As String = Nothing
    Public JabberHost As String
    Public JabberServer As String
    Public JabberPort As Integer
    Public JobTrackingMaxNotify As Integer
    Public JobTrackingInterval As Integer
    Public JabberEnabled As Boolean
    Public SmtpEnabled As Boolean
    Public AcceptXps As Boolean
    Public UsePrinterDefaults As Boolean
    Public JabberReconnect As Integer
    Public JabberRestartCount As Integer
    Public UdpMessageDelay As Integer
    Public JobListMax As Integer
    Public MonochromeThreshold As Integer
    ''' <summary>
    ''' Queue.Synchronized makes each single call thread-safe, but enumerating the queue is not
    ''' covered.
    ''' </summary>
    Public PrintJobQueue As Queue = Queue.Synchronized(New Queue())
    Public PrintingLowPriority As Boolean
    Public SubmitLowPriority As Boolean
    Public UseVendorTicketItems As Boolean
    Public ProcessingJobQueue As Boolean
    Public AlarmsEnabled As Boolean
    Public AlarmActive As Boolean
    Public AutoStart As Boolean
    Public JobTracking As Boolean
    Public JobTrackingNotify As Boolean
    Public SubmissionDirectoryPath As String
    Public ExcludedExtensions() As String = Nothing
    ''' <summary>
    ''' Starts at midnight of the day the module is first used.
    ''' </summary>
    Public LastSubmissionTime As Date = Today
    Public SubmissionCount As Integer
    Public SmtpPort As Integer
    Public ForcePaperSize As Integer
    Public PdfLeftOffset As Integer
    Public PdfTopOffset As Integer
    Public TotalSubmissionCount As Long
    Public TotalJobCount As Long
    Public TotalPageCount As Long
    Public TotalErrorCount As Long
    Public TotalVPSubmissionCount As Long
    Public SystemRegistryKey As RegistryKey
    Public ErrorReporting As Boolean
    Public DisableErrorReporting As Boolean
    Public DeleteGCPHistory As Boolean
    Public AutoLandscape As Boolean
    Public PCPDefaultFont As String
    Public FaxServer As String
    Public FaxCoverPage As String
    Public StartUpCompleted As Boolean
    Public LogToWindowsEL As Boolean
    Public FormNameRetrieval As Boolean
    Public Spl2Xps As Boolean
    Public DrawPageBoundary As Boolean
    Public DateInstalled As Date
    Public StartUpTime As Date
    Public LastErrorReportTime As Date
    Public LastConfigChange As Date
    Public LastAuthCode As Date
    Public LastLoginTime As Date
    Public LastPowerChange As Date
    Public LastNetworkChange As Date
    Public LastStartUp As Date
    Public DateUpdated As Date
    Public RobotXmppJid As String
    Public PrinterCapFile As String
    Public PrinterTicketFile As String
    Public EmailTemplateFile As String
    Public BlackListedUsers() As String
    ''' <summary>
    ''' ChrW(7) separates a command name from its text in status messages, as in "joberror" &amp;
    ''' CmdSep &amp; sError. It cannot appear in normal message text.
    ''' </summary>
    Public CmdSep As String = ChrW(7)
    Public Translation As Boolean
    Public FedExEnabled As Boolean
    Public ForceRawToTxt As Boolean
    Public InitializeTotals As Boolean
    Public LogToDisk As Boolean
    Public PageFormattingMode As Integer
    Public ScalePosition As Integer
    Public MaxUsers As Integer
    Public MaxPrinters As Integer
    Public ArchiveDays As Integer
    Public BlackListedUsersAction As Integer
    Public UpdateSeq As Integer
    Public UpdateSeqOrig As Integer
    Public UpdateSeqPrev As Integer
    Public ResumeDelay As Integer
    Public PrintLoopDelay As Integer
    Public QuietPeriodAction As Integer
    Public WebServicesUrl1 As String
    Public WebServicesUrl2 As String
    Public UserAgent As String
    Public LastFedExRetCode As String
    Public LogDelimiter As String
    Public IsSuspended As Boolean
    Public UseDisplayDC As Boolean
    Public ArchiveDownloaded As Boolean
    Public ArchiveSubmitted As Boolean
    Public SmtpSSL As Boolean
    Public HoldJabberRestart As Boolean
    Public IgnoreRemotePrinters As Boolean
    Public DetailedTrace As Boolean
    Public LogHeader As Boolean
    Public LogErrorsToDisk As Boolean
    Public IgnoreCertErrors As Boolean
    Public KeepAlive As Boolean
    Public InvertJobTitle As Boolean
    Public ForceV2Submit As Boolean
    Public UseProxySettings As Boolean
    Public LastJabberPingTime As Date
    Public LastShutDown As Date
    Public LastAccessToken As Date
    Public SmtpServer As String
    Public SmtpLogin As String
    Public SmtpPassword As String
    Public SmtpSender As String
    Public SmtpFrom As String
    Public SmtpSubject As String
    Public QuietPeriods As String
    ''' <summary>
    ''' Fixed culture for formatting stored dates, so the LastShutdownTime string does not depend on
    ''' the machine's regional settings.
    ''' </summary>
    Public English As Globalization.CultureInfo = Globalization.CultureInfo.CreateSpecificCulture("en-US")
    Public UserAccounts As Collection
    Public LocalPrinters As List(Of WindowsPrinter)
    Public DirectoryMonitors As Collection
    Public SubmittedJobs As List(Of Job)
    ''' <summary>
    ''' Unrestricted printing permission; StateMachine sets its level to AllPrinting before the loop
    ''' starts.
    ''' </summary>
    Private perm As New Drawing.Printing.PrintingPermission(PermissionState.Unrestricted)
    ''' <summary>
    ''' Runs until ProgramState reaches ShutdownComplete or Abort, or until an exception escapes. It
    ''' never returns normally, because the End after the Try block ends the process.
    ''' </summary>
    Public Sub StateMachine(ByVal ServiceMain As ServiceMain)
        Dim sError As String
        ' Keeps CheckStartUp to the first pass through CheckStartUP, even if a later re-login
        ' leads back to that state.
        Dim bFirstTime As Boolean = True

        _ServiceMain = ServiceMain
        StartUpTime = Now
        ' The error-report clock starts at service start, not at the epoch.
        LastErrorReportTime = StartUpTime
        perm.Level = PrintingPermissionLevel.AllPrinting
        ' Subscribed before the loop, so network changes during configuration and login are also
        ' seen.
        AddHandler CSharpUtility.NetworkStatus.AvailabilityChanged, AddressOf NetworkStatus_AvailabilityChanged
        StopPrinting = False
        Try
            While ProgramState <> ProgramStates.ShutdownComplete AndAlso ProgramState <> ProgramStates.Abort
                If Tracing Then MyTrace(TraceLevel.Info, "programstate=" & ProgramState.ToString)
                Select Case ProgramState
                    Case ProgramStates.ReadConfiguration
                        ' False is passed to ReadConfiguration, and its result becomes the next
                        ' state.
                        ProgramState = ReadConfiguration(False)
                    Case ProgramStates.CloudPrintLogin, ProgramStates.CloudPrintReLogin
                        ' Both login states go to the same routine, which is given the current
                        ' state so it can tell a first login from a re-login.
                        ProgramState = CloudPrintLogin(ProgramState)
                    Case ProgramStates.GetLocalPrinters
                        ProgramState = GetPrinters()
                    Case ProgramStates.MatchPrinters
                        ProgramState = MatchPrintersToCloudPrint()
                    Case ProgramStates.StartDirectoryMonitoring
                        ProgramState = StartDirectoryMonitoring()
                    Case ProgramStates.CheckStartUP
                        If bFirstTime Then
                            CheckStartUp()
                            bFirstTime = False
                        End If
                        ' CheckStartUP always moves straight to ProcessJobs, whether or not the
                        ' check ran this time.
                        ProgramState = ProgramStates.ProcessJobs
                    Case ProgramStates.ProcessJobs
                        ' The loop sleeps only if ProcessPrinters returns ProcessJobs. Any other
                        ' result is handled on the next pass without delay.
                        ProgramState = ProcessPrinters()
                        If ProgramState = ProgramStates.ProcessJobs Then
                            If Tracing Then MyTrace(TraceLevel.Verbose, "sleeping...")
                            EWH.WaitOne(PollingInterval)
                            If Tracing Then MyTrace(TraceLevel.Verbose, "awake...")
                            If Not GCP.OAuth2Authentication Then
                                'check if oauth2 token needs refreshing before it expires
                                If DateDiff(DateInterval.Hour, LastLoginTime, Now) >= 11 Then  'expires in 12hrs
                                    ' DateDiff counts hour boundaries crossed, not whole hours
                                    ' elapsed. A login at 08:59 checked at 19:00 gives 11 and
                                    ' forces a re-login after 10 hours 1 minute. A login at 08:00
                                    ' checked at 18:59 gives 10 and does not.
                                    ProgramState = ProgramStates.CloudPrintReLogin
                                End If
                            End If
                        End If
                    ' Paused never moves to another state here. It repeats until ProgramState is
                    ' changed from outside this loop, and each pass clears AlarmActive.
                    Case ProgramStates.Paused
                        If Tracing Then MyTrace(TraceLevel.Verbose, "sleeping...")
                        AlarmActive = False
                        EWH.WaitOne(PollingInterval)
                        If Tracing Then MyTrace(TraceLevel.Verbose, "awake...")
                    Case ProgramStates.StartShutdown
                        ' The loop ends only when Shutdown returns ShutdownComplete or Abort. Any
                        ' other result is dispatched on the next pass.
                        ProgramState = Shutdown()
                    Case Else
                        ' Caught by the general handler below and reported as a startup failure,
                        ' like any other error.
                        Throw New Exception("Unknown program state=" & ProgramState.ToString)
                End Select
            End While
            LastShutDown = Now
            ' The backslashes make "/" and ":" literal, so the culture's separators are not
            ' substituted. For example, 2:05:09 PM is written with its time part as 14:05:09. This
            ' runs after Abort too, not only after a normal shutdown.
            SystemRegistryKey.SetValue("LastShutdownTime", LastShutDown.ToString("M\/d\/yyyy H\:mm\:ss", English), RegistryValueKind.String)
            ' Mono writes registry changes out a little later; End below would lose them.
            SystemRegistryKey.Flush()
            If LogToWindowsEL Then WriteEventLog("Service shutdown successfully.")
        Catch clEx As ClientLoginException
            ' A wrong login or password is traced only as a warning and only when Tracing is on.
            ' Other client-login errors are always traced as errors.
            If clEx.ErrorCode = ClientLoginErrorCode.LoginOrPasswordInvalid Then
                If Tracing Then MyTrace(TraceLevel.Warning, ExDesc(clEx))
            Else
                MyTrace(TraceLevel.Error, ExDesc(clEx))
            End If
            ' Written to the event log whatever LogToWindowsEL says, unlike the success message
            ' above.
            WriteEventLog(ExDesc(clEx), EventLogEntryType.Error)
            sError = String.Format("Service startup failed." & vbNewLine & "{0}", ExDesc(clEx))

            SendStatus("joberror" & CmdSep & sError)
            ' Waits up to 5 seconds before the process ends. A Set on EWH cuts this short.
            EWH.WaitOne(5000)
        Catch ex As System.Exception
            MyTrace(TraceLevel.Error, ExDesc(ex, True, True))
            If ex.Message.Contains("3.0.0.0") Then
                sError = "Service startup failed: .Net Framework v3.5 not installed."
            Else
                sError = String.Format("Service startup failed:" & vbNewLine & "{0}", ExDesc(ex))
            End If

            WriteEventLog(sError, EventLogEntryType.Error)
            SendStatus("joberror" & CmdSep & sError)
            EWH.WaitOne(5000)
        Finally
            ' Runs on every path, including after the failure pauses. The End that follows then
            ' stops the whole process, so nothing that called StateMachine runs afterwards.
            If Tracing Then MyTrace(TraceLevel.Info, "end")
        End Try

        End
    End Sub


End Module
