' Polls the cloud print service for each job this process has submitted and reports problem
' states, and also declares the program's state, orientation and license enumerations and the
' parameter object describing one print job. CheckTrackedJobs works on the shared SubmittedJobs
' collection. It looks each job up by its "guid" tag and drops the job once it is finished, no
' longer found, or has been checked more than JobTrackingMaxNotify times.
Imports System.IO
Imports Microsoft.Win32
Imports Library
Imports jabber
Imports CloudPrintService.Util
Imports CloudPrintService.GoogleCloudPrint
Imports System.ServiceProcess
Imports System.Diagnostics
Imports SpoolFileReader
Imports CloudPrintService.JSON
Imports System.Reflection


Partial Module Main

    Sub CheckTrackedJobs()
        ' Iterate over a copy so that SubmittedJobs.Remove inside the loop does not disturb the
        ' enumeration.
        Dim submit As List(Of Job) = SubmittedJobs.ToList
        If Tracing Then MyTrace(TraceLevel.Info, "jobs=" & submit.Count.ToString)
        Try
            For Each item In submit
                ' Stopping exits early and leaves the remaining jobs tracked for a later call.
                If StopPrinting Then Exit For
                Dim jobs = GCP.GetPrintJobsBySearch(item.GetTag("guid"))
                ' A Nothing result makes this comparison Nothing, which If treats as False. So a
                ' failed lookup, no match or several matches all fall to the Else branch and drop
                ' the job.
                If jobs?.Count = 1 Then
                    Dim printJob = jobs(0)
                    If Tracing Then MyTrace(TraceLevel.Info, "job " & item.GetTag("guid") & " found, status=" & printJob.Status)
                    ' The counter rises once for each check that finds the job. With
                    ' JobTrackingMaxNotify = 3, the fourth such check removes the job whatever its
                    ' status.
                    item.TrackingNotifications += 1
                    If printJob.JobStatus = Job.JobStatusType.DONE Or item.TrackingNotifications > JobTrackingMaxNotify Then
                        If Tracing Then MyTrace(TraceLevel.Info, "job " & item.GetTag("guid") & " done or max notify, deleting")
                        SubmittedJobs.Remove(item)
                    ElseIf printJob.JobStatus = Job.JobStatusType.ERROR Or printJob.JobStatus = Job.JobStatusType.STOPPED Or printJob.JobStatus = Job.JobStatusType.EXPIRED Then
                        Dim msg As String
                        ' The status message and event log entry are sent on every check while the
                        ' job stays in an error state, as long as notification is enabled.
                        If JobTrackingNotify Then
                            msg = "Job " & item.Title & " on " & item.Printer.DisplayName &
                                        " (" & item.Printer.Id & ") has not been printed. Status: " & printJob.Status _
                                        & " (" & printJob.SemanticState.state.Description & ")"
                            SendStatus("joberror" & Main.CmdSep & msg, 0)
                            If LogToWindowsEL Then WriteEventLog(msg, EventLogEntryType.Error)
                        End If
                        ' The detailed printer diagnostics are reported only on the first check
                        ' that finds the job, so later checks do not repeat them.
                        If item.TrackingNotifications = 1 Then
                            msg = "Job " & item.Title & " on " & item.Printer.DisplayName &
                                            " has not been printed.;Status=" & printJob.Status & " (" & printJob.SemanticState.state.Description & ");printer=" & item.Printer.Name &
                                            ";driver=" & item.Printer.DriverName & ";type=" & item.Printer.Type &
                                             ";proxy=" & item.Printer.Proxy & ";proxy-name=" & item.Printer.ProxyName &
                                             ";cstatus=" & item.Printer.ConnectionStatus & ";uistate=" & item.Printer.UiState.ToString &
                                             ";ticket=" & item.CloudTicket.ToString
                            ReportErrorNoWait(msg)
                        End If
                    ElseIf printJob.JobStatus = Job.JobStatusType.QUEUED Or printJob.JobStatus = Job.JobStatusType.HELD Then
                        Dim msg As String
                        msg = "Job " & item.Title & " on " & item.Printer.DisplayName & " has not been printed. Status: Waiting"
                        ' Waiting jobs are reported on every check regardless of
                        ' JobTrackingNotify, and they stay tracked until done or over the
                        ' notification limit.
                        SendStatus("joberror" & Main.CmdSep & msg, 0)
                        If LogToWindowsEL Then WriteEventLog(msg, EventLogEntryType.Warning)
                    End If
                Else
                    If Tracing Then MyTrace(TraceLevel.Info, "job " & item.GetTag("guid") & " not found, deleting")
                    SubmittedJobs.Remove(item)
                End If
            Next
        Catch ex As Exception
            ' An exception ends the whole pass. Jobs not yet visited keep their counters and are
            ' retried on the next call.
            MyTrace(TraceLevel.Error, ex.ToString)
        End Try
        If Tracing Then MyTrace(TraceLevel.Info, "end")
    End Sub

    Enum ProgramStates
        ReadConfiguration
        CloudPrintLogin
        GetLocalPrinters
        MatchPrinters
        StartDirectoryMonitoring
        CheckStartUP
        ProcessJobs
        StartShutdown
        ShutdownComplete
        Paused
        Abort
        CloudPrintReLogin
    End Enum

    Enum PageOrientation
        Portrait
        Landscape
    End Enum

    Enum LicenseCode
        Free
        [Std]
        Pro
        Ent
        ''' <summary>
        ''' The explicit 9 sets Disabled apart from the implicit values Free=0, Std=1, Pro=2 and
        ''' Ent=3.
        ''' </summary>
        Disabled = 9
    End Enum

    Public Class JobParms
        ''' <summary>
        ''' A Nothing argument fails on .Length with a NullReferenceException, not with these
        ''' messages.
        ''' </summary>
        Sub New(PrinterId As String, JobFilePath As String)
            If PrinterId.Length = 0 Then Throw New Exception("Invalid Printer Id")
            Me.PrinterId = PrinterId
            If JobFilePath.Length = 0 Then Throw New Exception("Invalid Job File Path")
            Me.JobFilePath = JobFilePath
            ' For "C:\spool\report.pdf" the title becomes "report.pdf" and the DocType below
            ' becomes "pdf". A path with no extension gives an empty DocType.
            JobTitle = Path.GetFileName(JobFilePath)
            DocType = Path.GetExtension(JobFilePath).Replace(".", "")
        End Sub
        Public PrinterId As String = ""
        Public JobTitle As String = ""
        Public JobFilePath As String = ""
        Public DocType As String = ""
        Public Tags As String = ""
        Public DeleteFile As Boolean
        Public Copies As String = "1"
        Public Orientation As PageOrientation = PageOrientation.Portrait
        Public PaperName As String = "Letter"
        Public PaperSchemaName As String = "NorthAmericaLetter"
        Public PaperSizeWidthMicrons As Integer
        Public PaperSizeHeightMicrons As Integer
        Public FromSPL As Boolean
        Public Duplex As DevMode.DM_DUPLEX = DevMode.DM_DUPLEX.SIMPLEX
        Public Collate As DevMode.DM_COLLATE = DevMode.DM_COLLATE.[FALSE]
        Public Color As DevMode.DM_COLOR = DevMode.DM_COLOR.COLOR
        Public Source As DevMode.DM_SOURCE = DevMode.DM_SOURCE.AUTO
        Public Quality As DevMode.DM_QUALITY = DevMode.DM_QUALITY.MEDIUM
        Public TToption As DevMode.DM_TTOption = DevMode.DM_TTOption.DOWNLOAD
        Public Nup As DevMode.DM_NUP = DevMode.DM_NUP.SYSTEM
        Property Zoom As Integer
            Set(value As Integer)
                ' Values below 1 fall back to 100, so 0 or -5 store 100 while 150 is kept. Writes
                ' straight to _Zoom skip this check.
                If value < 1 Then value = 100
                _Zoom = value
            End Set
            Get
                Return _Zoom
            End Get
        End Property
        Public _Zoom As Integer = 100
        Public PagesPerSide As Integer = 1
        Public Border As EMFSpoolfileReader.BorderFlags = EMFSpoolfileReader.BorderFlags.NO_BORDER_PRINT
        Public Booklet As EMFSpoolfileReader.BookletFlags
        Public NupDirection As EMFSpoolfileReader.NupDirection = EMFSpoolfileReader.NupDirection.DOWN_THEN_RIGHT
        Public PageOrder As EMFSpoolfileReader.PageOrderFlags = EMFSpoolfileReader.PageOrderFlags.NORMAL_PRINT
        Public Resolution As Integer
        Public PageCount As Integer
        Public ByteCount As Integer
    End Class

End Module
