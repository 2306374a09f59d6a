Option Compare Text

Imports Microsoft.VisualBasic
Imports System.IO.Path
Imports System.Threading
Imports System.Drawing.Printing
Imports System.Printing
Imports Microsoft.Win32
Imports System.Net
Imports System.Text
Imports CloudPrintService.GoogleCloudPrint
Imports CloudPrintService.GoogleCloudPrint.Base
Imports System.Net.Sockets
Imports System.ServiceProcess

Partial Module Main

    ''' <summary>
    ''' Runs on its own thread and makes one pass about every second until StopPrinting is set. Each
    ''' pass reports busy changes, keeps the XSRF token and the XMPP link alive, and queues daily
    ''' archive cleanup and periodic job tracking on the thread pool. Locals such as
    ''' PollingLoopStartTime and JobTrackingCounter carry state from one pass to the next.
    ''' </summary>
    Public Sub BusyMonitor()
        Dim JabberAttemptStarted As Boolean
        Dim PrinterEnabled As Boolean
        Dim PrinterEnabledPrior As Boolean
        Dim PollingLoopStartTime As DateTime = Now()
        Dim JobTrackingCounter As Int32
        Dim JabberAttemptStartTime As DateTime
        Dim JabberLastAttemptDisconnected As Boolean

        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        While Not StopPrinting
            PrinterEnabled = False
            ' While suspended, nothing else is checked. The flag set here makes the first pass
            ' after resume restart XMPP at once, without the usual five-minute wait, and without
            ' the failure message.
            If IsSuspended Then JabberLastAttemptDisconnected = True : Thread.Sleep(1000) : Continue While

            ThreadPool.GetAvailableThreads(AvailableWorker, AvailableIO)

            ' The service counts as idle only when exactly one pool worker is in use. For example,
            ' with MaxWorker 32, AvailableWorker 31 is idle and 30 is busy. StopThreads uses the
            ' same test to decide that work has finished.
            If MaxWorker - 1 <> AvailableWorker Then PrinterEnabled = True
            If Not PrinterEnabled Then
                ' In single-thread mode printing runs inline, not on a pool worker, so
                ' CurrentPrinter (set in ProcessPrinters) is checked as well.
                If CurrentPrinter IsNot Nothing AndAlso CurrentPrinter.PrintProcessRunning Then
                    PrinterEnabled = True
                End If
            End If

            ' A "busy" status is sent only when the value flips, so a steady state sends nothing
            ' more.
            If PrinterEnabled <> PrinterEnabledPrior Then
                SendStatus("busy" & CmdSep & PrinterEnabled.ToString, 0)
                PrinterEnabledPrior = PrinterEnabled
            End If

            ' DateDiff counts hour boundaries, so the token is refreshed once twelve or more have
            ' passed. A failed refresh is only traced, and the loop goes on.
            If DateDiff(DateInterval.Hour, GCP.LastXSRFTime, Now) > 11 Then
                Try
                    GCP.RefreshXSRFToken()
                Catch ex As Exception
                    MyTrace(TraceLevel.Error, ex.ToString, 0)
                End Try
            End If

            ' An outage is timed only while restarts remain. JabberAttemptStarted records when
            ' this outage was first seen and is cleared once connected or disabled, so the next
            ' outage starts a fresh timer.
            If Jabber IsNot Nothing AndAlso Not Jabber.Connected AndAlso JabberRestartCount < 100 Then
                If Not JabberAttemptStarted Then
                    JabberAttemptStarted = True
                    JabberAttemptStartTime = Now
                End If
                ' initial xmpp failure
                If DateDiff(DateInterval.Minute, JabberAttemptStartTime, Now) > 5 Or JabberLastAttemptDisconnected Then
                    If Tracing Then MyTrace(TraceLevel.Info, "restart xmpp", 0)
                    JabberAttemptStarted = False
                    ' Jabber_OnDisconnect counts the restart and queues JabberRestartThread.
                    ' Passing the suspend flag keeps a restart after resume from sending the
                    ' joberror message.
                    Jabber_OnDisconnect(JabberLastAttemptDisconnected)
                    JabberLastAttemptDisconnected = False
                End If
            Else
                JabberAttemptStarted = False
            End If

            If Jabber IsNot Nothing AndAlso Jabber.Connected Then
                ' Jabber_OnConnected also sets LastJabberPingTime, so a new connection is not
                ' pinged until more than four minute boundaries have passed.
                If DateDiff(DateInterval.Minute, LastJabberPingTime, Now) > 4 Then
                    Jabber.Ping()
                    LastJabberPingTime = Now
                End If
            End If

            'check for next day
            If ArchiveDownloaded Or ArchiveSubmitted Then
                ' PollingLoopStartTime is reset at the end of every pass. The day difference is
                ' therefore non-zero only on the pass that crosses midnight, so cleanup is queued
                ' about once a day.
                If Not DateDiff(DateInterval.Day, PollingLoopStartTime, Now()) = 0 Then
                    ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf DeleteArchivedJobsThread))
                    If Tracing() Then ReportThreads()
                End If
            End If
            'check for job tracking
            If JobTracking Then
                ' The counter counts passes of roughly one second. With JobTrackingInterval 60,
                ' CheckTrackedJobs is queued on the 61st pass, and the count restarts whether or
                ' not any jobs were tracked.
                JobTrackingCounter += 1
                If JobTrackingCounter > JobTrackingInterval Then
                    If SubmittedJobs.Count <> 0 Then
                        ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf CheckTrackedJobs))
                        If Tracing() Then ReportThreads()
                    End If
                    JobTrackingCounter = 0
                End If
            End If

            PollingLoopStartTime = Now
            Thread.Sleep(1000)
        End While

        If Tracing() Then MyTrace(TraceLevel.Info, "end", 0)

    End Sub

    ''' <summary>
    ''' Only OAuth2 is accepted; otherwise this throws. The user token comes from exchanging the
    ''' authorization code, or from the stored refresh token. The robot account is then created or
    ''' its token refreshed, with each new secret saved encrypted in the registry. The returned
    ''' state depends on whether this was a first login or a re-login.
    ''' </summary>
    Public Function CloudPrintLogin(ByVal InputState As ProgramStates) As ProgramStates
        Dim Authorization As String = ""

        If Tracing() Then MyTrace(TraceLevel.Info, InputState.ToString & ";oauth2=" & GCP.OAuth2Authentication.ToString, 0)

        If GCP.OAuth2Authentication Then
            If String.IsNullOrEmpty(GCP.OAuth2AuthorizationCode) And String.IsNullOrEmpty(GCP.OAuth2RefreshToken) Then
                Throw New PrintingException("Google Authorization Code not set, cannot login to Google Cloud Print. Click 'Get Google Authorization' on Controller screen.")
            End If
            Try
                ' A missing refresh token, or the value "update", forces a fresh exchange of the
                ' authorization code. The stored robot id is blanked at the same time, before it
                ' is read back below.
                If String.IsNullOrEmpty(GCP.OAuth2RefreshToken) OrElse GCP.OAuth2RefreshToken = "update" Then
                    GCP.OAuth2UserTokens = GCP.OAuth2GetAccessToken(GCP.OAuth2AuthorizationCode, False)
                    GCP.OAuth2RefreshToken = GCP.OAuth2UserTokens.refresh_token
                    If String.IsNullOrEmpty(GCP.OAuth2RefreshToken) Then MyTrace(TraceLevel.Error, "Empty Refresh Token from Oauth: " & GCP.OAuth2UserTokens.ToString, 0)
                    SystemRegistryKey.SetValue("OAuth2RefreshToken", EncryptString(GCP.OAuth2RefreshToken), RegistryValueKind.String)
                    SystemRegistryKey.SetValue("RobotXmppJid", "", RegistryValueKind.String)
                Else
                    GCP.OAuth2UserTokens = GCP.Oauth2RefreshAccessToken(GCP.OAuth2RefreshToken)
                End If

                GCP.RobotXmppJid = DecryptString(SystemRegistryKey.GetValue("RobotXmppJid", ""))
                GCP.RobotUser = DecryptString(SystemRegistryKey.GetValue("RobotUser", ""))
                If Tracing() Then MyTrace(TraceLevel.Info, "  robotxmppjid=" & GCP.RobotXmppJid & ";robotuser=" & GCP.RobotUser, 0)

                ' With no robot id, a robot account is created and its id, user and refresh token
                ' are persisted. The robot user is also reported as a "robotuser" status.
                ' Otherwise only the robot access token is refreshed.
                If String.IsNullOrEmpty(GCP.RobotXmppJid) Then
                    GCP.OAuth2RobotTokens = GCP.CreateRobotAccount
                    SystemRegistryKey.SetValue("RobotXmppJid", EncryptString(GCP.RobotXmppJid), RegistryValueKind.String)
                    SystemRegistryKey.SetValue("RobotUser", EncryptString(GCP.RobotUser), RegistryValueKind.String)
                    SendStatus("robotuser" & CmdSep & GCP.RobotUser, 0)
                    GCP.OAuth2RobotRefreshToken = GCP.OAuth2RobotTokens.refresh_token
                    SystemRegistryKey.SetValue("OAuth2RobotRefreshToken", EncryptString(GCP.OAuth2RobotRefreshToken), RegistryValueKind.String)
                Else
                    GCP.OAuth2RobotTokens = GCP.Oauth2RefreshAccessToken(GCP.OAuth2RobotRefreshToken)
                End If
            Catch ex As Exception
                ' Every failure in the token steps comes out as one PrintingException, with the
                ' cause kept as its inner exception.
                Throw New PrintingException("Login to Google Cloud Print failed:", ex)
            End Try
            If Tracing() Then MyTrace(TraceLevel.Info, "Google OAuth2 Authorization Successful", 0)
        Else
            Throw New PrintingException("OAuth2 authorization with Google not selected on Settings screen. Cannot login to Google Cloud Print.")
        End If

        LastLoginTime = Now
        GCP.Authorization = Authorization

        ' A first login moves on to GetLocalPrinters and a re-login goes back to ProcessJobs. If
        ' the state has meanwhile moved elsewhere, that state is returned instead.
        If ProgramState = ProgramStates.CloudPrintLogin Or ProgramState = ProgramStates.CloudPrintReLogin Then
            If InputState = ProgramStates.CloudPrintLogin Then
                Return ProgramStates.GetLocalPrinters
            ElseIf InputState = ProgramStates.CloudPrintReLogin Then
                Return ProgramStates.ProcessJobs
            End If
        Else
            Return ProgramState
        End If

    End Function

    ''' <summary>
    ''' Fills LocalPrinters, then advances to MatchPrinters unless something changed ProgramState
    ''' during the scan.
    ''' </summary>
    Public Function GetPrinters() As ProgramStates
        If Tracing() Then MyTrace(TraceLevel.Info, "", 0)

        GetLocalPrinters(LocalPrinters)
        If ProgramState = ProgramStates.GetLocalPrinters Then
            Return ProgramStates.MatchPrinters
        Else
            Return ProgramState
        End If

    End Function

    Public Function MatchPrintersToCloudPrint() As ProgramStates
        If Tracing() Then MyTrace(TraceLevel.Info, "", 0)

        ' The cloud list is fetched once, before any additions, so DeleteGCPPrinters later works
        ' from this earlier snapshot.
        Dim gcpPrinters As List(Of GoogleCloudPrint.GCPPrinter) = GCP.GetPrinterList

        MatchPrinters(LocalPrinters, gcpPrinters)
        AddGCPPrinters(LocalPrinters)
        UpdateGCPPrinters(LocalPrinters)
        DeleteGCPPrinters(gcpPrinters)
        CleanUpRegistry(LocalPrinters)

        GC.Collect()

        ' With directory monitoring on, startup goes through StartDirectoryMonitoring, which
        ' itself moves on to CheckStartUP.
        If ProgramState = ProgramStates.MatchPrinters Then
            If MonitorDirectories Then
                Return ProgramStates.StartDirectoryMonitoring
            Else
                Return ProgramStates.CheckStartUP
            End If
        Else
            Return ProgramState
        End If

    End Function

    ''' <summary>
    ''' Makes one pass over LocalPrinters and starts work for each enabled, matched printer while
    ''' the state is ProcessJobs. After every printer, processed or not, it waits up to
    ''' PollingLoopDelay on EWH. A "poll" command, a resumed printer or a non-multithread job
    ''' notification sets EWH and cuts that wait short.
    ''' </summary>
    Public Function ProcessPrinters() As ProgramStates
        If Tracing() Then MyTrace(TraceLevel.Info, "", 0)

        For Each printer As WindowsPrinter In LocalPrinters
            If ProgramState = ProgramStates.ProcessJobs And printer.Enabled And printer.IsMatched Then
                If MultiThread Then
                    ' The check and set of PrintProcessRunning happen under the printer's lock,
                    ' which ProcessPrinter and UpdatePrinter also take. This keeps two of them
                    ' from queuing a second thread for the same printer.
                    SyncLock printer
                        If Not printer.PrintProcessRunning Then
                            printer.PrintProcessRunning = True
                            If Tracing() Then MyTrace(TraceLevel.Verbose, "  queueing new printer thread: " & printer.Name, 0)
                            ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf printer.ProcessJobs))
                            If Tracing() Then ReportThreads()
                        Else
                            If Tracing() Then MyTrace(TraceLevel.Info, "  printer thread already running", 0)
                        End If
                    End SyncLock
                Else
                    If Not printer.PrintProcessRunning Then
                        ' Set before the inline call so that BusyMonitor reports busy while it
                        ' runs.
                        CurrentPrinter = printer
                        printer.ProcessJobs()
                    End If
                End If
            End If
            EWH.WaitOne(PollingLoopDelay)
        Next

        Return ProgramState

    End Function

    ''' <summary>
    ''' Handles a notification for one printer id. An id ending in "/delete" has that text removed,
    ''' for example "abc/delete" becomes "abc", and the printer is disabled rather than processed.
    ''' If a thread is already running, JobPushed is set instead of starting a second one.
    ''' </summary>
    Public Sub ProcessPrinter(ByVal PrinterId As String)
        If Tracing() Then MyTrace(TraceLevel.Info, PrinterId, 0)

        Dim delete As Boolean

        If PrinterId.EndsWith("/delete") Then delete = True : PrinterId = PrinterId.Replace("/delete", "")

        For Each printer As WindowsPrinter In LocalPrinters
            If printer.Id = PrinterId AndAlso printer.Enabled AndAlso printer.IsMatched Then
                SyncLock printer
                    If delete Then
                        printer.Disable()
                        Return
                    ElseIf Not printer.PrintProcessRunning Then
                        printer.PrintProcessRunning = True
                        If Tracing() Then MyTrace(TraceLevel.Verbose, "  queueing new printer thread: " & printer.Name, 0)
                        ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf printer.ProcessJobs))
                        If Tracing() Then ReportThreads()
                        Return
                    Else
                        If Tracing() Then MyTrace(TraceLevel.Info, "  printer thread already running", 0)
                        printer.JobPushed = True
                        Return
                    End If
                End SyncLock
            End If
        Next

        ' Reached only when no enabled, matched local printer has this id.
        MyTrace(TraceLevel.Error, "Printer Id not matched: " & PrinterId & ";delete=" & delete.ToString, 0)

    End Sub

    ''' <summary>
    ''' Shutdown sets Shutingdown and closes XMPP if it is connected. It then waits through
    ''' StopThreads and reports ShutdownComplete whether or not all threads finished in time.
    ''' </summary>
    Public Function Shutdown() As ProgramStates
        If Tracing() Then MyTrace(TraceLevel.Info, "", 0)

        Shutingdown = True

        If Jabber IsNot Nothing AndAlso Jabber.Connected Then
            Jabber.Close()
        End If

        StopThreads()

        If Tracing() Then MyTrace(TraceLevel.Info, "Completed", 0)

        Return ProgramStates.ShutdownComplete

    End Function
    ''' <summary>
    ''' StopPrinting is what the loops in BusyMonitor, JabberRestartThread and
    ''' DeleteArchivedJobsThread check. This method then polls once a second until only one pool
    ''' worker is in use, or until ThreadShutdownWait seconds pass, for example at most about 30
    ''' sleeps for 30. No thread is forced to stop.
    ''' </summary>
    Public Sub StopThreads()
        Dim ShutdownCounter As Integer
        Dim ThreadsRunning As Boolean = True
        If Tracing() Then MyTrace(TraceLevel.Info, "", 0)

        StopPrinting = True
        While ThreadsRunning And ShutdownCounter < ThreadShutdownWait
            ThreadPool.GetAvailableThreads(AvailableWorker, AvailableIO)
            If Tracing() Then MyTrace(TraceLevel.Verbose, "mw=" & MaxWorker.ToString & ";aw=" & AvailableWorker.ToString & ";mio=" & MaxIO.ToString & ";avio=" & AvailableIO.ToString, 0)
            If MaxWorker - 1 = AvailableWorker Then
                ThreadsRunning = False
            End If
            If ThreadsRunning Then
                If Tracing() Then MyTrace(TraceLevel.Info, "waiting for thread completion...", 0)
                Thread.Sleep(1000)
                ShutdownCounter += 1
            End If
        End While
        If Tracing() Then MyTrace(TraceLevel.Info, "Completed", 0)

    End Sub

    Public Sub CheckStartUp()
        Dim OS As Util.OSTypes
        Dim PrinterCount As Integer
        Dim NumberOfUsers As Integer
        Dim msg As String = ""

        If Tracing() Then MyTrace(TraceLevel.Info, "", 0)

        ' Any license other than Free, Pro or Ent refuses to start on the listed Windows Server
        ' versions.
        If Not License = LicenseCode.Free And Not License = LicenseCode.Pro And Not License = LicenseCode.Ent Then
            OSVersionString(OS)
            If OS = OSTypes.Windows2003 Or OS = OSTypes.Windows2008 Or OS = OSTypes.Windows2012 Then
                Throw New Exception("Must have Pro/Ent License to use with Windows Server.")
            End If
        End If

        For Each wp As WindowsPrinter In LocalPrinters
            If wp.IsInitialized And wp.IsMatched Then
                PrinterCount += 1
                msg = msg & vbCrLf & wp.Name
            End If
        Next

        ValidateVPPorts()

        If JabberEnabled Then StartJabber()

        If LogToWindowsEL Then
            ' The integer count is used as a Boolean, so any non-zero count selects the message
            ' listing printer names.
            If PrinterCount Then
                WriteEventLog("Service startup completed successfully. Printers exported:" & msg, EventLogEntryType.Information)
            Else
                WriteEventLog("Service startup completed successfully. No Printers exported.", EventLogEntryType.Information)
            End If
        End If

        If License = LicenseCode.Ent And Not MaxUsers = 0 Then
            If UserAccounts IsNot Nothing Then NumberOfUsers = UserAccounts.Count
            WriteEventLog("Enterprise Edition, " & NumberOfUsers.ToString & " user accounts registered of " & MaxUsers.ToString & " licensed.", EventLogEntryType.Information)
        End If
        If License = LicenseCode.Pro And Not MaxUsers = 0 Then
            If UserAccounts IsNot Nothing Then NumberOfUsers = UserAccounts.Count
            WriteEventLog("Professional Edition, " & NumberOfUsers.ToString & " user accounts registered of " & MaxUsers.ToString & " licensed.", EventLogEntryType.Information)
        End If

        ' A new list replaces any earlier one, so jobs tracked before this point are dropped.
        If JobTracking Then SubmittedJobs = New List(Of GoogleCloudPrint.Job)

        ' Until this is set, UDPReceiveCallBack reads each datagram and discards it.
        StartUpCompleted = True
    End Sub

    Public Sub OpenStatusPort()
        If Tracing() Then MyTrace(TraceLevel.Info, StatusPort.ToString, 0)
        ' Status goes out on StatusPort and commands arrive on the next port. For example, 9000
        ' sends to 9000 and listens on 9001.
        IPSendPoint.Port = StatusPort
        IPEndPoint.Port = StatusPort + 1
        UDPListener = New UdpClient(IPEndPoint)
        UDPListener.BeginReceive(New AsyncCallback(AddressOf UDPReceiveCallBack), Nothing)
        ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf CleanUpJabberAndPorts))
        If Tracing() Then ReportThreads()
    End Sub

    ''' <summary>
    ''' Under OAuth2 the robot id and access token are used; an expired token is refreshed first,
    ''' and a failed refresh is only traced, so the old token is still tried. Otherwise the login
    ''' email and password are used.
    ''' </summary>
    Private Sub StartJabber()
        Dim authid As String
        Dim id() As String
        Dim authtoken As String
        Dim domainname As String = ""
        Dim xmppname As String = ""

        If Tracing() Then MyTrace(TraceLevel.Info, "OAuth2=" & GCP.OAuth2Authentication.ToString, 0)

        If GCP.OAuth2Authentication Then
            If GCP.OAuth2RobotTokens.IsExpired Then
                Try
                    GCP.OAuth2RobotTokens = GCP.Oauth2RefreshAccessToken(GCP.OAuth2RobotRefreshToken)
                Catch ex As Exception
                    If Tracing() Then MyTrace(TraceLevel.Info, ex.ToString, 0)
                End Try
            End If
            authid = GCP.RobotXmppJid
            authtoken = GCP.OAuth2RobotTokens.access_token
        Else
            authid = LoginEmail
            authtoken = LoginPassword
        End If

        id = authid.Split("@"c)
        If id.Length > 0 Then xmppname = id(0)
        If id.Length > 1 Then domainname = id(1)

        ' Option Compare Text already makes these comparisons case-insensitive. For a domain other
        ' than gmail.com or googlemail.com, the whole id becomes the XMPP name and JabberServer
        ' the domain. An id with no "@" also gets JabberServer as its domain.
        If Not domainname.Length = 0 And Not domainname.ToLower = "gmail.com" And Not domainname.ToLower = "googlemail.com" Then
            xmppname = authid
            domainname = JabberServer
        End If

        If domainname.Length = 0 Then domainname = JabberServer


        ' Jabber is declared WithEvents, since its events are handled with Handles. Assigning a
        ' new channel therefore moves the Handles handlers to it, and the old instance no longer
        ' raises into them.
        Jabber = New JabberChannel(JabberHost, JabberPort, xmppname, authtoken, GCP.OAuth2Authentication, LoginSource, domainname, GCP.ProxyId, GCP.HttpProxy, GCP.HttpProxyUser, GCP.HttpProxyPassword)
        Jabber.Connect()
    End Sub

    Private Sub UDPReceiveCallBack(ByVal AR As IAsyncResult)
        Dim RP As System.Net.IPEndPoint = Nothing
        Dim JP As JobParms
        Dim returnMessage As String

        If Tracing() Then MyTrace(TraceLevel.Info, "", 0)
        ' The sender endpoint is filled in but not used. The reply goes through SendStatus.
        Dim Bytes As Byte() = UDPListener.EndReceive(AR, RP)
        returnMessage = Text.Encoding.UTF8.GetString(Bytes)
        If Tracing() Then MyTrace(TraceLevel.Info, "(" & returnMessage.Length.ToString & ")=" & returnMessage, 0)

        If StartUpCompleted Then
            Try
                ' Fields are positional after the verb. For submit they are: printer id, title,
                ' file path, doc type, tags, copies, orientation, zoom, paper and delete flag.
                ' Orientation is changed only for "landscape", and a non-numeric zoom throws,
                ' which drops the whole message.
                Dim parts() As String = returnMessage.Split(CmdSep)
                Dim verb As String = parts(0).ToLower

                If verb = "printer" Then
                    UpdatePrinter(parts(1), parts(2))
                ElseIf verb = "submit" Then
                    JP = New JobParms(parts(1), parts(3))
                    JP.JobTitle = parts(2)
                    JP.DocType = parts(4)
                    JP.Tags = parts(5)
                    JP.Copies = parts(6)
                    If parts(7).ToLower = "landscape" Then JP.Orientation = PageOrientation.Landscape
                    JP.Zoom = Integer.Parse(parts(8))
                    JP.PaperName = parts(9)
                    JP.DeleteFile = CBool(parts(10))
                    SubmitJob(JP)
                ElseIf verb = "printerlist" Then
                    PrinterList()
                ElseIf verb = "printerjoblist" Then
                    JobList(parts(1))
                ElseIf verb = "printersharelist" Then
                    ShareList(parts(1))
                ElseIf verb = "job" Then
                    JobCommand(parts(1), parts(2), parts(3))
                ElseIf verb = "addshare" Then
                    SharePrinter(parts(1), parts(2), parts(3))
                ElseIf verb = "deleteshare" Then
                    DeletePrinterShare(parts(1), parts(2))
                ElseIf verb = "poll" Then
                    EWH.Set()
                ElseIf verb = "testerror" Then
                    ReportErrorNoWait("Test Service Error")
                End If
            Catch ex As Exception
                ' A message with missing or malformed fields is dropped; the receive below is
                ' armed again for the next one.
                MyTrace(TraceLevel.Error, ex.ToString, 0)
            End Try
        End If

        ' Receiving is armed again after each datagram, whether it was handled, rejected or
        ' discarded before startup completed.
        UDPListener.BeginReceive(New AsyncCallback(AddressOf UDPReceiveCallBack), Nothing)

    End Sub

    ''' <summary>
    ''' Looks up an initialized, matched, enabled printer by name, case-insensitive under Option
    ''' Compare Text. Suspend and held toggle their flags. Resuming sets EWH, and releasing held
    ''' starts ProcessJobs if no thread is running. Printheld starts ProcessHeldJobs and cancel sets
    ''' CancelJob. Every command sent to a found printer, known or not, is answered with the name
    ''' followed directly by CurrentStatus.
    ''' </summary>
    Public Sub UpdatePrinter(ByVal PrinterName As String, ByVal Command As String)
        Dim vCommand As String

        If Tracing() Then MyTrace(TraceLevel.Info, PrinterName & ";" & Command, 0)

        For Each printer As WindowsPrinter In LocalPrinters
            If printer.IsInitialized And printer.IsMatched And printer.Enabled Then
                If PrinterName = printer.Name Then
                    vCommand = Command.ToLower
                    If vCommand = "suspend" Then
                        If printer.Suspended Then
                            ' Setting EWH ends the current wait in ProcessPrinters early, so the
                            ' resumed printer is looked at sooner.
                            printer.Suspended = False : EWH.Set()
                        Else
                            printer.Suspended = True
                        End If

                    ElseIf vCommand = "held" Then
                        If printer.Held Then
                            printer.Held = False
                            SyncLock printer
                                If Not printer.PrintProcessRunning Then
                                    printer.PrintProcessRunning = True
                                    If Tracing() Then MyTrace(TraceLevel.Verbose, "queueing held printer thread: " & printer.Name, 0)
                                    ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf printer.ProcessJobs))
                                    If Tracing() Then ReportThreads()
                                End If
                            End SyncLock
                        Else
                            printer.Held = True
                        End If
                    ElseIf vCommand = "printheld" Then
                        SyncLock printer
                            If Not printer.PrintProcessRunning Then
                                printer.PrintProcessRunning = True
                                If Tracing() Then MyTrace(TraceLevel.Verbose, "queueing held printer thread: " & printer.Name, 0)
                                ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf printer.ProcessHeldJobs))
                                If Tracing() Then ReportThreads()
                            End If
                        End SyncLock
                    ElseIf vCommand = "cancel" Then
                        printer.CancelJob = True
                    ElseIf vCommand = "status" Then
                    End If

                    'Return message (printer name = printer status)
                    SendStatus("printer" & CmdSep & printer.Name & printer.CurrentStatus, 0)
                    ' Only the first printer with that name is handled. If none qualifies, no
                    ' reply is sent.
                    Return
                End If
            End If
        Next

    End Sub

End Module
