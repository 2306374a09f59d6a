' Handles printer-sharing requests, watches per-printer submission folders for dropped job files
' and submits them, acts on commands for held and archived jobs, and reacts to
' notification-connection and service events. StartDirectoryMonitoring builds one folder per
' printer, holding a PrinterId.txt, and attaches a watcher. DirectoryFileChanged queues changed
' paths into PrintJobQueue and starts one ProcessJobQueue worker, guarded by the
' ProcessingJobQueue flag. That worker reads the printer id back from the file's folder. Results
' go out as SendStatus messages whose fields are joined by CmdSep, and failures usually also reach
' the event log and TotalErrorCount.
Option Compare Text
Imports System.Drawing.Printing
Imports System.IO
Imports Newtonsoft.Json
Imports CloudPrintService.GoogleCloudPrint


Partial Module Main

    ''' <summary>
    ''' Reports a printer's sharing list as a run of status messages: one "sharelistprinter" record,
    ''' one "sharelistitem" per access entry, then "sharelistend". The receiver reads fields by
    ''' position, so adding or reordering fields changes the message format.
    ''' </summary>
    Public Sub ShareListThread(ByVal PrinterId As String)
        If Tracing Then MyTrace(TraceLevel.Info, PrinterId, 0)
        Dim GCPPrinter As GCPPrinter = Nothing
        Try
            GCPPrinter = GCP.GetPrinterInfo(PrinterId, 1)
            Dim Data As String = "sharelistprinter"
            Data &= CmdSep & GCPPrinter.Name
            Data &= CmdSep & GCPPrinter.Type
            Data &= CmdSep & GCPPrinter.Description
            Data &= CmdSep & GCPPrinter.Location
            Data &= CmdSep & GCPPrinter.DriverName
            Data &= CmdSep & GCPPrinter.DisplayName
            Data &= CmdSep & GCPPrinter.Id
            Data &= CmdSep & GCPPrinter.QuotaEnabled.ToString
            Data &= CmdSep & GCPPrinter.DailyQuota.ToString

            SendStatus(Data, 0)

            ' With no access entries, "sharelistprinter" is followed directly by "sharelistend".
            For Each PA As GoogleCloudPrint.PrinterAccess In GCPPrinter.Access
                Data = "sharelistitem"
                Data &= CmdSep & PA.Name
                Data &= CmdSep & PA.Type
                Data &= CmdSep & PA.Membership
                Data &= CmdSep & PA.Role
                Data &= CmdSep & PA.Email
                Data &= CmdSep & PA.Is_Pending.ToString
                Data &= CmdSep & PA.Key
                SendStatus(Data, 0)
            Next

            SendStatus("sharelistend", 0)

        Catch ex As Exception
            ' On failure "sharelistclose" takes the place of "sharelistend" and is sent before the
            ' "joberror" message, even when some items were already sent.
            MyTrace(TraceLevel.Error, ex.ToString, 0)
            Dim ErrorMsg = "Printer Sharing List Request failed:" & vbCrLf & ExDesc(ex, False, False, False)
            WriteEventLog(ErrorMsg, EventLogEntryType.Warning)
            SendStatus("sharelistclose", 0)
            SendStatus("joberror" & CmdSep & ErrorMsg, 0)

            TotalErrorCount += 1
        End Try

    End Sub

    ''' <summary>
    ''' SkipNotification is passed through to GCP.SharePrinter unchanged as a string. Success is
    ''' reported as "jobdone". Failure is reported as "joberror", an event-log warning and one more
    ''' TotalErrorCount.
    ''' </summary>
    Public Sub SharePrinter(ByVal PrinterId As String, ByVal EmailAddress As String, ByVal SkipNotification As String)
        If Tracing Then MyTrace(TraceLevel.Info, PrinterId & ";" & EmailAddress, 0)

        Try
            GCP.SharePrinter(PrinterId, EmailAddress, SkipNotification)
            SendStatus("jobdone" & CmdSep & "Printer sharing request sent to " & EmailAddress, 0)

        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString, 0)
            Dim ErrorMsg = ExDesc(ex, False, False, False)
            WriteEventLog(ErrorMsg, EventLogEntryType.Warning)
            SendStatus("joberror" & CmdSep & ErrorMsg, 0)

            TotalErrorCount += 1
        End Try

    End Sub

    ''' <summary>
    ''' Same reporting pattern as SharePrinter, for removing one address's access.
    ''' </summary>
    Public Sub DeletePrinterShare(ByVal PrinterId As String, ByVal EmailAddress As String)
        If Tracing Then MyTrace(TraceLevel.Info, PrinterId & ";" & EmailAddress, 0)

        Try
            GCP.UnSharePrinter(PrinterId, EmailAddress)
            SendStatus("jobdone" & CmdSep & "Shared printer removed for " & EmailAddress, 0)

        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString, 0)
            Dim ErrorMsg = ExDesc(ex, False, False, False)
            WriteEventLog(ErrorMsg, EventLogEntryType.Warning)
            SendStatus("joberror" & CmdSep & ErrorMsg, 0)

            TotalErrorCount += 1
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the submission folders from the current printer list and starts watching them. Any
    ''' exception is rethrown to the caller. It returns CheckStartUP only while the state is still
    ''' StartDirectoryMonitoring; a state set meanwhile, such as CloudPrintReLogin from
    ''' GCP_Error403, is returned unchanged.
    ''' </summary>
    Public Function StartDirectoryMonitoring() As ProgramStates
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        Try
            DirectoryMonitors = New Collection()
            Dim GCPPrinters As List(Of GCPPrinter) = GCP.SearchPrinters("")
            Dim DirectoryLine As String

            Dim SourceDirectories As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetDirectories(SubmissionDirectoryPath)
            For Each DirectoryLine In SourceDirectories
                Try
                    ' Every other subfolder is removed with its contents, including any stray job
                    ' files. Under Option Compare Text the two names match case-insensitively. A
                    ' folder that fails to delete is only traced, and the loop moves on.
                    If Path.GetFileName(DirectoryLine) <> "Log Files" And Path.GetFileName(DirectoryLine) <> "Archives" Then
                        My.Computer.FileSystem.DeleteDirectory(DirectoryLine, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    End If
                Catch ex As Exception
                    MyTrace(TraceLevel.Error, ex.ToString, 0)
                End Try
            Next

            If Tracing Then MyTrace(TraceLevel.Info, GCPPrinters.Count.ToString & " printers on GCP", 0)

            For Each GCPPrinter As GCPPrinter In GCPPrinters
                ' SubmissionDirectoryPath is joined without a separator, so it must end with one.
                ' Example: DisplayName "Office" and Location "Floor 2  " give "Office-Floor 2". A
                ' location that is empty or fails PrinterLocationValid adds nothing.
                Dim DirectoryPath = SubmissionDirectoryPath & GCPPrinter.DisplayName
                If GCPPrinter.Location.Length > 0 AndAlso PrinterLocationValid(GCPPrinter.Location) Then
                    DirectoryPath &= "-" & GCPPrinter.Location.TrimEnd(" "c)
                End If
                ' Two printers that produce the same path share one folder, and PrinterId.txt then
                ' holds the id of the later one.
                If My.Computer.FileSystem.DirectoryExists(DirectoryPath) Then
                    If Tracing Then MyTrace(TraceLevel.Info, "  exists: " & DirectoryPath, 0)
                Else
                    If Tracing Then MyTrace(TraceLevel.Info, "  create: " & DirectoryPath, 0)

                    My.Computer.FileSystem.CreateDirectory(DirectoryPath)
                End If

                'Store the Google printer id with the submission directory

                My.Computer.FileSystem.WriteAllText(DirectoryPath & "\PrinterId.txt", GCPPrinter.Id, False)

                ' Only Changed is handled. Each watcher is kept in DirectoryMonitors so it stays
                ' referenced while monitoring runs. The watcher gets the system's separators,
                ' since Mono's does not map "\" in paths (no change on Windows).
                Dim fsw = New FileSystemWatcher(DirectoryPath.Replace("\"c, Path.DirectorySeparatorChar))
                ' The handler is attached before EnableRaisingEvents, so no event is raised
                ' without a handler.
                AddHandler fsw.Changed, New FileSystemEventHandler(AddressOf Main.DirectoryFileChanged)
                fsw.EnableRaisingEvents = True
                ' No key is given, so the collection keeps watchers only by position.
                DirectoryMonitors.Add(fsw, Nothing)
            Next
            If ProgramState = ProgramStates.StartDirectoryMonitoring Then Return ProgramStates.CheckStartUP
            Return ProgramState

        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Runs on pool threads for each Changed event. It filters out files that are not jobs and
    ''' queues each remaining path once.
    ''' </summary>
    Sub DirectoryFileChanged(ByVal source As Object, ByVal e As System.IO.FileSystemEventArgs)
        If Tracing Then MyTrace(TraceLevel.Info, e.ChangeType.ToString & ": " & e.FullPath, 0)

        If Path.GetFileName(e.FullPath) = "PrinterId.txt" Then Return ' Created for each output directory, leave it be

        ' IsExcludedExtension decides, per extension, which changed files are never submitted.
        If IsExcludedExtension(Path.GetExtension(e.Name)) Then Return
        ' Only names with ".spl." inside are skipped. Example: "doc.spl.tmp" returns here, while
        ' "doc.spl" goes on and is converted later in ProcessJobQueue.
        If e.FullPath.Contains(".spl.") Then Return '.spl files to be ignored 

        ' Events come on several pool threads: the check, the enqueue and the flag are taken
        ' under the queue's lock, and the flag is set before the worker is queued.
        SyncLock PrintJobQueue.SyncRoot
            ' A single write often raises several Changed events. Checking the exact path string
            ' keeps one queue entry per file until the worker removes it.
            If PrintJobQueue.Contains(e.FullPath) = False Then
                If Tracing Then MyTrace(TraceLevel.Info, "  queueing: " & e.FullPath, 0)

                PrintJobQueue.Enqueue(e.FullPath)
                ' ProcessingJobQueue keeps a single worker running. A new worker starts only after
                ' the current one has emptied the queue and cleared the flag.
                If ProcessingJobQueue = False Then
                    ProcessingJobQueue = True
                    System.Threading.ThreadPool.QueueUserWorkItem(AddressOf ProcessJobQueue)
                    If Tracing Then ReportThreads()
                End If
            End If
        End SyncLock

    End Sub

    ''' <summary>
    ''' Drains PrintJobQueue first-in first-out. Each pass waits SubmitDelay, then looks at the head
    ''' without removing it and tries an exclusive open to learn whether the writer has finished. A
    ''' file still busy stays at the head and is retried after another delay, so it holds back the
    ''' files queued behind it. Each error is logged per file, and the loop goes on.
    ''' </summary>
    Public Sub ProcessJobQueue()
        Dim JobFilePath As String = ""
        Dim ErrorMsg As String
        Dim PJ As JobParms = Nothing

        ProcessingJobQueue = True
        If Tracing Then MyTrace(TraceLevel.Info, PrintJobQueue.Count.ToString, 0)

        While PrintJobQueue.Count > 0
            System.Threading.Thread.Sleep(SubmitDelay)
            If Tracing Then MyTrace(TraceLevel.Info, "  queue=" & PrintJobQueue.Count.ToString(), 0)
            Try
                ' Peek throws on an empty queue, which ends the loop the same way the Count check
                ' does.
                JobFilePath = CStr(PrintJobQueue.Peek)
            Catch ex As Exception
                Exit While
            End Try

            Try
                Dim TestStream As New FileStream(JobFilePath, FileMode.Open, FileAccess.ReadWrite, FileShare.None) 'This is to create an error if the original file is still being written
                TestStream.Close()
            Catch ex As System.IO.FileNotFoundException
                If Tracing Then MyTrace(TraceLevel.Info, "  file gone:" & JobFilePath, 0)
                ' A vanished file is removed and the loop goes on with the other queued files.
                JobFilePath = CStr(PrintJobQueue.Dequeue)
                Continue While
            Catch ex As Exception
                ' The path is not dequeued, so the same file is tried again on the next pass.
                If Tracing Then MyTrace(TraceLevel.Info, "  file busy:" & JobFilePath, 0)
                Continue While
            End Try

            ' The file leaves the queue before submission, so a failed submit is not retried. A
            ' later Changed event for the same path would queue it again.
            JobFilePath = CStr(PrintJobQueue.Dequeue)
            PJ = Nothing

            Try
                Dim PrinterId As String
                ' This reads the PrinterId.txt that StartDirectoryMonitoring wrote into the job
                ' file's own folder. If that file is missing, the catch below runs with PJ still
                ' Nothing.
                PrinterId = My.Computer.FileSystem.ReadAllText(Path.GetDirectoryName(JobFilePath) & "\" & "PrinterId.txt")

                ' For .spl spool files, the file is first converted with PrinterUtil into another
                ' format and then submitted. All other extensions are submitted as they are. In
                ' both cases DeleteFile is set on the job.
                If Path.GetExtension(JobFilePath).ToLower = ".spl" Then
                    PJ = New JobParms(PrinterId, JobFilePath)
                    PJ.DeleteFile = True
                    ' Spl2Xps picks the converter: SPL2XPSTXT when it is True, SPL2PDFTXT
                    ' otherwise.
                    If Spl2Xps = True Then
                        PrinterUtil.SPL2XPSTXT(PJ)
                    Else
                        PrinterUtil.SPL2PDFTXT(PJ)
                    End If
                    SubmitJob(PJ)
                    Continue While
                Else
                    PJ = New JobParms(PrinterId, JobFilePath)
                    PJ.DeleteFile = True
                    SubmitJob(PJ)
                End If

            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString, 0)
                ' When no job has been created for this file, the message names the file.
                ErrorMsg = String.Format("Submit of job '{0}' failed." & vbCrLf & "{1}", If(PJ Is Nothing, Path.GetFileName(JobFilePath), PJ.JobTitle), ExDesc(ex, False, False, False))
                WriteEventLog(ErrorMsg, EventLogEntryType.Warning)
                SendStatus("joberror" & CmdSep & ErrorMsg, 0)

                TotalErrorCount += 1
            End Try
        End While

        ' The flag is cleared only after the queue is seen empty. Paths queued after this point
        ' start a new worker through DirectoryFileChanged.
        ProcessingJobQueue = False

        If Tracing Then MyTrace(TraceLevel.Info, "end", 0)
    End Sub

    ''' <summary>
    ''' Dispatches one command string; Option Compare Text makes the match case-insensitive. Each
    ''' test is separate, so an unknown command does nothing. PrinterId is only traced. A failure is
    ''' only traced and written to the event log: no status message is sent and TotalErrorCount is
    ''' unchanged.
    ''' </summary>
    Public Sub JobCommand(ByVal PrinterId As String, ByVal jobId As String, ByVal Command As String)
        If Tracing Then MyTrace(TraceLevel.Info, Command & ">" & jobId & ";printer=" & PrinterId, 0)
        Try
            If Command = "delete" Then GCP.DeleteJob(jobId)
            ' "reprint" acts on the remote job through GCP, setting its status back to QUEUED. The
            ' "delete*" commands remove local files from the held folder or one of the Archives
            ' subfolders.
            If Command = "reprint" Then GCP.SendControl(jobId, Job.JobStatusType.QUEUED, 0, "", 1)
            If Command = "deleteheld" Then DeleteJobFiles(FileDirectory, jobId)
            If Command = "deletearcdl" Then DeleteJobFiles(FileDirectory & "Archives\Downloaded\", jobId)
            If Command = "deletearcsub" Then DeleteJobFiles(FileDirectory & "Archives\Submitted\", jobId)
            If Command = "deletesaved" Then DeleteJobFiles(FileDirectory & "Archives\Saved\", jobId)

            If Command = "release" Then ReleaseJob(jobId)
            If Command = "reprintarcdl" Then ReprintJob(jobId)
            If Command = "resubmitarcsub" Then ResubmitJob(jobId)

        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString, 0)
            Dim ErrorMsg = "Print Job Delete/Reprint/Release Request failed:" & vbCrLf & ExDesc(ex, True, True, False)
            WriteEventLog(ErrorMsg, EventLogEntryType.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes every top-level file in Directory whose name is the job id without hyphens, with any
    ''' extension. Example: id "ab-12-cd" gives the pattern "ab12cd.*", which matches ab12cd.json
    ''' and ab12cd.pdf. A file that fails to delete is only traced.
    ''' </summary>
    Friend Sub DeleteJobFiles(ByVal Directory As String, JobId As String)
        If Tracing Then MyTrace(TraceLevel.Info, Directory & ";job=" & JobId, 0)

        ' The id is checked before it becomes a search pattern, so it can carry no characters the
        ' platform rejects in file names.
        If Not IsJobFileName(JobId.Replace("-", "")) Then
            If Tracing Then MyTrace(TraceLevel.Info, "invalid job id=" & JobId, 0)
            Return
        End If

        For Each file In My.Computer.FileSystem.GetFiles(Directory, FileIO.SearchOption.SearchTopLevelOnly, JobId.Replace("-", "") & ".*")
            If Tracing Then MyTrace(TraceLevel.Info, "delete=" & file, 0)
            Try
                My.Computer.FileSystem.DeleteFile(file)
            Catch ex As Exception
                If Tracing Then MyTrace(TraceLevel.Info, ex.ToString, 0)
            End Try
        Next
    End Sub


    ''' <summary>
    ''' True when the name is non-empty, has none of the platform's invalid file-name characters,
    ''' and is not made only of dots. Example: ".." gives False, while "ab12cd" gives True.
    ''' </summary>
    Private Function IsJobFileName(ByVal Name As String) As Boolean
        Return Name.Length > 0 AndAlso Name.IndexOfAny(Path.GetInvalidFileNameChars()) < 0 AndAlso Name.Trim("."c).Length > 0
    End Function

    ''' <summary>
    ''' Converts a job id into the base name its files use: hyphens are removed and the result is
    ''' checked. An invalid id throws ArgumentException, which JobCommand catches and logs.
    ''' </summary>
    Private Function JobFileName(ByVal JobId As String) As String
        Dim Name As String = JobId.Replace("-", "")
        If Not IsJobFileName(Name) Then Throw New ArgumentException("Invalid job id: " & JobId, "JobId")
        Return Name
    End Function

    ''' <summary>
    ''' Takes the held ticket from FileDirectory and rewrites it in place with status QUEUED. It
    ''' then finds the local printer named in the ticket and starts that printer's ProcessThread,
    ''' unless one is already running.
    ''' </summary>
    Private Sub ReleaseJob(ByVal JobId As String)
        If Tracing Then MyTrace(TraceLevel.Info, JobId, 0)

        Dim JsonFile = FileDirectory & JobFileName(JobId) & ".json"
        Dim GCPJobTicket As String = My.Computer.FileSystem.ReadAllText(JsonFile)

        GCPJobTicket = DeleteJobTicketJson(GCPJobTicket)

        Dim job As Job = JsonConvert.DeserializeObject(GCPJobTicket, GetType(Job), GoogleCloudPrint.Interfaces.JsonSettings)
        job.JobStatus = Job.JobStatusType.QUEUED
        job.SerialzeJob(JsonFile)

        Dim wp As WindowsPrinter = Nothing
        ' After the loop, wp is either the match or, with no match, the last printer (Nothing for
        ' an empty list). That is why the id is compared again. A mismatch throws
        ' PrintingException, which JobCommand logs.
        For Each wp In LocalPrinters
            If wp.id = job.PrinterId Then Exit For
        Next
        If wp?.Id <> job.PrinterId Then Throw New PrintingException("Printer " & job.PrinterId & " is not a local printer.")

        ' The flag is set before the work item is queued, so a second release for the same printer
        ' does not start another thread. The ticket has already been saved as QUEUED by then.
        If wp.PrintProcessRunning = False Then
            wp.PrintProcessRunning = True
            If Tracing Then MyTrace(TraceLevel.Verbose, "queueing printer thread: " & wp.Name & " (" & wp.id & ")", 0)
            Dim PA As New ProcessPrinterArgs With {.wp = wp}
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf PA.ProcessThread)
            If Tracing Then ReportThreads()
        End If
    End Sub

    ''' <summary>
    ''' Same steps as ReleaseJob, but for a ticket in Archives\Downloaded. The ticket is rewritten
    ''' where it is, and ReprintThread is started instead of ProcessThread.
    ''' </summary>
    Private Sub ReprintJob(ByVal JobId As String)
        If Tracing Then MyTrace(TraceLevel.Info, JobId, 0)

        Dim JsonFile = FileDirectory & "Archives\Downloaded\" & JobFileName(JobId) & ".json"
        Dim GCPJobTicket As String = My.Computer.FileSystem.ReadAllText(JsonFile)

        GCPJobTicket = DeleteJobTicketJson(GCPJobTicket)

        Dim job As Job = JsonConvert.DeserializeObject(GCPJobTicket, GetType(Job), GoogleCloudPrint.Interfaces.JsonSettings)
        job.JobStatus = Job.JobStatusType.QUEUED
        job.SerialzeJob(JsonFile)

        Dim wp As WindowsPrinter = Nothing
        For Each wp In LocalPrinters
            If wp.id = job.PrinterId Then Exit For
        Next
        If wp?.Id <> job.PrinterId Then Throw New PrintingException("Printer " & job.PrinterId & " is not a local printer.")

        If wp.PrintProcessRunning = False Then
            wp.PrintProcessRunning = True
            If Tracing Then MyTrace(TraceLevel.Verbose, "queueing printer thread: " & wp.Name, 0)
            Dim PA As New ProcessPrinterArgs With {.wp = wp}
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf PA.ReprintThread)
            If Tracing Then ReportThreads()
        End If
    End Sub

    ''' <summary>
    ''' Sends an archived submitted ticket to GCP again. It fetches the printer's details and calls
    ''' GCP.SubmitJob. No local printer is needed, and the stored ticket is not rewritten.
    ''' </summary>
    Private Sub ResubmitJob(ByVal JobId As String)
        If Tracing Then MyTrace(TraceLevel.Info, JobId, 0)

        Dim JsonFile = FileDirectory & "Archives\Submitted\" & JobFileName(JobId) & ".json"
        Dim GCPJobTicket As String = My.Computer.FileSystem.ReadAllText(JsonFile)

        GCPJobTicket = DeleteJobTicketJson(GCPJobTicket)

        Dim job As Job = JsonConvert.DeserializeObject(GCPJobTicket, GetType(Job), GoogleCloudPrint.Interfaces.JsonSettings)

        Dim printer As GCPPrinter = Nothing
        printer = GCP.GetPrinterInfo(job.PrinterId, 2)

        GCP.SubmitJob(printer, job)

    End Sub
    ''' <summary>
    ''' In MultiThread mode the printer is processed directly on the thread that raised the event.
    ''' Otherwise only EWH.Set is called, and the printer id is used just for tracing.
    ''' </summary>
    Private Sub Jabber_NewPrintJob(ByVal PrinterId As String) Handles Jabber.NewPrintJob
        If Tracing Then MyTrace(TraceLevel.Info, PrinterId, 0)
        If Main.MultiThread Then
            ProcessPrinter(PrinterId)
        Else
            EWH.Set()
        End If
    End Sub

    Private Sub Jabber_OnConnected() Handles Jabber.OnConnected
        If Tracing Then MyTrace(TraceLevel.Verbose, "", 0)
        ' Connecting resets LastJabberPingTime to the current time.
        LastJabberPingTime = Now
    End Sub
    ''' <summary>
    ''' Reconnects only when the close was not requested and JabberReconnect is nonzero.
    ''' JabberRestartCount is never reset here, so at most 100 restarts are queued. Warnings go out
    ''' on restarts 1, 10 and 50 unless suppressed. The next disconnect after restart 100 sends
    ''' "disabled" and moves the count to 101, after which disconnects do nothing.
    ''' </summary>
    Private Sub Jabber_OnDisconnect(Optional ByVal SuppressErrorMessage As Boolean = False) Handles Jabber.OnDisconnect
        If Tracing Then MyTrace(TraceLevel.Verbose, "", 0)

        If Jabber.Closing = False AndAlso JabberReconnect <> 0 Then
            If JabberRestartCount < 100 Then
                JabberRestartCount += 1
                If (JabberRestartCount = 1 Or JabberRestartCount = 10 Or JabberRestartCount = 50) And SuppressErrorMessage = False Then
                    SendStatus("joberror" & CmdSep & "XMPP connection for Print Job Notifications has failed." & vbCrLf & _
                               "Will attempt to reconnect. TCP port 5222 must be open for outgoing connections.", 0)
                End If
                If Tracing Then MyTrace(TraceLevel.Warning, "xmpp disconnect restart=" & JabberRestartCount.ToString, 0)
                System.Threading.ThreadPool.QueueUserWorkItem(AddressOf JabberRestartThread)
                If Tracing Then ReportThreads()
            ElseIf JabberRestartCount = 100 Then
                JabberRestartCount += 1
                SendStatus("joberror" & CmdSep & "XMPP Print Job Notifications disabled.", 0)
                MyTrace(TraceLevel.Error, "xmpp restart disabled", 0)
            End If
        End If
    End Sub

    Private Sub Jabber_OnError(ByVal Message As String) Handles Jabber.OnError
        ' Outside suspension an error is traced and also sent as "joberror"; while suspended it is
        ' only traced at Verbose level.
        If IsSuspended = False Then   'We expect timeout errors while suspended
            MyTrace(TraceLevel.Error, Message, 0)
            SendStatus("joberror" & CmdSep & Message, 0)
        Else
            If Tracing Then MyTrace(TraceLevel.Verbose, Message, 0)
        End If
    End Sub
    ''' <summary>
    ''' Runs on a pool thread. It waits in one-second steps while HoldJabberRestart is set, then
    ''' waits JabberReconnect more seconds before calling StartJabber. Example: JabberReconnect = 30
    ''' gives about 30 seconds after the hold clears. StopPrinting is checked each second and ends
    ''' the wait without reconnecting.
    ''' </summary>
    Public Sub JabberRestartThread()
        Dim SecondsDown As Integer

        'This is needed to avoid stack overflow when connection is intermittent
        If Tracing Then MyTrace(TraceLevel.Verbose, "", 0)

        While HoldJabberRestart = True And StopPrinting = False
            System.Threading.Thread.Sleep(1000)
        End While

        If StopPrinting Then
        Else
            While SecondsDown < JabberReconnect And StopPrinting = False
                System.Threading.Thread.Sleep(1000)
                SecondsDown += 1
            End While

            If StopPrinting Then Return

            StartJabber()

            If Tracing Then MyTrace(TraceLevel.Verbose, "end", 0)
        End If
    End Sub

    Private Sub GCP_Error403() Handles GCP.Error403
        ' A 403 from GCP sends the program into the re-login state. StartDirectoryMonitoring
        ' passes that state on instead of CheckStartUP.
        ProgramState = ProgramStates.CloudPrintReLogin
    End Sub

    Private Sub NetworkStatus_AvailabilityChanged(ByVal sender As Object, ByVal e As CSharpUtility.NetworkStatusChangedArgs)
        If Tracing Then MyTrace(TraceLevel.Info, "available=" & e.IsAvailable.ToString, 0)

        ' Only the time of the change is recorded here; whether the network went up or down is
        ' traced and not stored.
        LastNetworkChange = Now
    End Sub

    ''' <summary>
    ''' Deletes files in each direct subfolder of Archives once their creation date is more than
    ''' ArchiveDays days back. DateDiff counts day boundaries, so with ArchiveDays = 7, a file
    ''' created 8 calendar days ago is removed and one from 7 days ago is kept. Files lying directly
    ''' in Archives or deeper than one level are not touched. StopPrinting ends the scan between
    ''' files.
    ''' </summary>
    Friend Sub DeleteArchivedJobsThread()
        If Tracing Then MyTrace(TraceLevel.Info, ArchiveDays.ToString, 0)
        ' Nothing archived yet: there is no Archives folder to clean.
        If Not My.Computer.FileSystem.DirectoryExists(FileDirectory & "\Archives") Then Return

        For Each SubDir In My.Computer.FileSystem.GetDirectories(FileDirectory & "\Archives")
            If StopPrinting Then Exit For

            For Each File In My.Computer.FileSystem.GetFiles(SubDir)
                If StopPrinting Then Exit For

                Dim FileInfo As FileInfo = My.Computer.FileSystem.GetFileInfo(File)

                If DateDiff(DateInterval.Day, FileInfo.CreationTime, Now) > ArchiveDays Then
                    If Tracing Then MyTrace(TraceLevel.Verbose, File, 0)
                    ' A file that cannot be deleted (locked or read-only) is only traced, and the
                    ' rest are still tried.
                    Try
                        My.Computer.FileSystem.DeleteFile(File)
                    Catch ex As Exception
                        If Tracing Then MyTrace(TraceLevel.Info, ex.ToString, 0)
                    End Try
                End If
            Next
        Next
    End Sub

End Module
