Option Compare Text

Imports System.IO
Imports System.Threading
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports CloudPrintService.GoogleCloudPrint.DeviceDescription

Namespace GoogleCloudPrint

    ''' <summary>
    ''' A local printer shared with the cloud: a spooler printer, or an Email or Disk printer that
    ''' exists only in the registry (Printers\&lt;Name&gt;). ProcessJobs fetches its queued cloud
    ''' jobs and prints them; held jobs wait as files in FileDirectory until released.
    ''' </summary>
    Public Class WindowsPrinter

        ''' <summary>
        ''' Same list and numbers as the controller's PrinterTypes. Type holds the name.
        ''' </summary>
        Public Enum PrinterType
            Windows = 0
            Google = 1
            HP = 2
            Docs = 3
            Email = 4
            Disk = 5
        End Enum

        ''' <summary>
        ''' The name shared with the cloud and used as the registry subkey; WindowsName is the
        ''' spooler's name (empty for Email and Disk printers).
        ''' </summary>
        Public Name As String = ""
        Public WindowsName As String = ""
        Public Id As String = ""
        Public Type As String = PrinterType.Windows.ToString
        Public DisplayName As String = ""
        Public Description As String = ""
        Public Location As String = ""
        Public Recipients As String = ""
        Public DriverName As String = ""
        Public PortName As String = ""
        Public Enabled As Boolean
        Public IsMatched As Boolean
        Public IsInitialized As Boolean
        Public Suspended As Boolean
        Public Held As Boolean
        Public CancelJob As Boolean
        Public PrintProcessRunning As Boolean
        Public JobPushed As Boolean
        Public IsMSFax As Boolean
        Public IsScaled As Boolean
        Public GcpVersion As Integer = 2
        Public PrinterCapabilitiesCDD As CloudDeviceDescription
        Public JobCount As Integer
        Public PageCount As Integer
        Public ErrorCount As Integer
        Public Status As String = "Idle"

        ''' <summary>
        ''' Reads the printer's settings from its registry subkey. WindowsName is empty for Email
        ''' and Disk printers.
        ''' </summary>
        Public Sub New(ByVal Name As String, ByVal WindowsName As String, ByVal PrinterKey As RegistryKey)
            Me.Name = Name
            Me.WindowsName = WindowsName
            Enabled = CBool(PrinterKey.GetValue("Enabled", False))
            Id = PrinterKey.GetValue("Id", "")
            Type = PrinterKey.GetValue("Type", PrinterType.Windows.ToString)
            DisplayName = PrinterKey.GetValue("DisplayName", "")
            If DisplayName.Length = 0 Then DisplayName = Name
            Description = PrinterKey.GetValue("Description", "")
            Location = PrinterKey.GetValue("Location", "")
            Recipients = PrinterKey.GetValue("Recipients", "")
            JobCount = PrinterKey.GetValue("JobCount", 0)
            PageCount = PrinterKey.GetValue("PageCount", 0)
            ErrorCount = PrinterKey.GetValue("ErrorCount", 0)
        End Sub

        ''' <summary>
        ''' status, jobs, pages and errors, each led by CmdSep, as the controller's "printer"
        ''' message expects them after the name.
        ''' </summary>
        Public ReadOnly Property CurrentStatus As String
            Get
                Dim s As String = Status
                If Suspended Then
                    s = "Suspended"
                ElseIf Held Then
                    s = "Held"
                End If
                Return CmdSep & s & CmdSep & JobCount.ToString & CmdSep & PageCount.ToString & CmdSep & ErrorCount.ToString
            End Get
        End Property

        ''' <summary>
        ''' Builds the cloud device description from the driver's settings: content types, page
        ''' orientation, copies, collate, duplex, colour, resolutions and paper sizes. Email and
        ''' Disk printers take any document and have no other capability.
        ''' </summary>
        Public Sub InitializeCapabilities()
            Dim cdd As New CloudDeviceDescription
            cdd.printer.AddContentType("application/pdf")
            If Type <> PrinterType.Windows.ToString Then
                cdd.printer.AddContentType("*/*")
            Else
                If AcceptXps Then cdd.printer.AddContentType("application/vnd.ms-xpsdocument")
                Dim settings As New Drawing.Printing.PrinterSettings With {.PrinterName = WindowsName}
                If Not settings.IsValid Then Throw New PrintingException("Printer " & WindowsName & " not found.")
                cdd.printer.AddOrientation(OrientationOption.OrientationType.PORTRAIT, Not settings.DefaultPageSettings.Landscape)
                cdd.printer.AddOrientation(OrientationOption.OrientationType.LANDSCAPE, settings.DefaultPageSettings.Landscape)
                ' Mono reports no maximum (0) for CUPS queues; Copies then keeps its own.
                cdd.printer.copies = If(settings.MaximumCopies > 0, New Copies(1, settings.MaximumCopies), New Copies())
                cdd.printer.collate = New Collate(True)
                cdd.printer.AddDuplex(DuplexOption.DuplexType.NO_DUPLEX, True)
                If settings.CanDuplex Then
                    cdd.printer.AddDuplex(DuplexOption.DuplexType.LONG_EDGE)
                    cdd.printer.AddDuplex(DuplexOption.DuplexType.SHORT_EDGE)
                End If
                If settings.SupportsColor Then cdd.printer.AddColor(ColorOption.ColorType.STANDARD_COLOR, "color", "", True)
                cdd.printer.AddColor(ColorOption.ColorType.STANDARD_MONOCHROME, "monochrome", "", Not settings.SupportsColor)
                For Each r As Drawing.Printing.PrinterResolution In settings.PrinterResolutions
                    If r.Kind = Drawing.Printing.PrinterResolutionKind.Custom AndAlso r.X > 0 AndAlso r.Y > 0 Then
                        cdd.printer.AddDpi(Math.Min(r.X, MaxResolution), Math.Min(r.Y, MaxResolution))
                    End If
                Next
                If cdd.printer.dpi Is Nothing Then cdd.printer.AddDpi(MaxResolution, MaxResolution, True)
                Dim defaultpaper As String = settings.DefaultPageSettings.PaperSize.PaperName
                For Each p As Drawing.Printing.PaperSize In settings.PaperSizes
                    ' PaperSize is in hundredths of an inch; a micron is 1/25400 inch.
                    cdd.printer.AddMediaType(MediaOption.MediaName.NA_LETTER, p.Width * 254, p.Height * 254, p.PaperName, False, p.PaperName = defaultpaper, p.PaperName)
                Next
                IsMSFax = DriverName.Contains("Fax")
            End If
            cdd.printer.FixCapabilitiesDefaults()
            PrinterCapabilitiesCDD = cdd
            IsInitialized = True
        End Sub

        ''' <summary>
        ''' The cloud asked for this printer to be removed: it stops taking jobs and is no longer
        ''' enabled in the registry.
        ''' </summary>
        Public Sub Disable()
            If Tracing() Then MyTrace(TraceLevel.Info, Name, 0)
            Enabled = False
            IsMatched = False
            Id = ""
            Dim key As RegistryKey = PrintersRegistryKey.OpenSubKey(Name, True)
            If key IsNot Nothing Then
                key.SetValue("Enabled", 0, RegistryValueKind.DWord)
                key.SetValue("Id", "")
                key.Close()
            End If
            SendStatus("printer" & CmdSep & Name & CurrentStatus, 0)
        End Sub

        ''' <summary>
        ''' Fetches the printer's queued cloud jobs and prints them one by one, or keeps them as held
        ''' jobs while the printer is held. QuietPeriodAction (1 defer, 2 skip, 3 delete) applies in
        ''' a quiet hour, BlackListedUsersAction (1 skip, 2 delete) to jobs of listed owners.
        ''' Runs on a pool thread; EndRun clears PrintProcessRunning at the end.
        ''' </summary>
        Public Sub ProcessJobs(Optional ByVal State As Object = Nothing)
            If Tracing() Then MyTrace(TraceLevel.Info, Name, 0)
            JobPushed = False
            If PrintingLowPriority Then Thread.CurrentThread.Priority = ThreadPriority.BelowNormal
            Try
                If Suspended OrElse StopPrinting Then Return
                Dim quietaction As Integer = 0
                If IsQuietPeriod(Now) Then quietaction = QuietPeriodAction
                If quietaction = 1 Then
                    If Tracing() Then MyTrace(TraceLevel.Info, "quiet period, jobs deferred", 0)
                    Return
                End If
                Dim jobs As List(Of Job) = GCP.GetPrintJobs(Id)
                If jobs Is Nothing Then Return
                If Tracing() Then MyTrace(TraceLevel.Info, jobs.Count.ToString & " jobs", 0)
                Dim count As Integer
                For Each job As Job In jobs
                    If StopPrinting OrElse Suspended OrElse ProgramState <> ProgramStates.ProcessJobs Then Exit For
                    count += 1
                    If count > JobListMax Then Exit For
                    If CancelJob Then
                        CancelJob = False
                        GCP.SendControl(job, 1, "Job cancelled", 0, 0, GcpVersion)
                        Continue For
                    End If
                    If IsBlackListed(job.OwnerId) AndAlso BlackListedUsersAction <> 0 Then
                        SkipJob(job, BlackListedUsersAction = 2, "User " & job.OwnerId & " not allowed to print.")
                        Continue For
                    End If
                    If quietaction <> 0 Then
                        SkipJob(job, quietaction = 3, "Printing not allowed during quiet period.")
                        Continue For
                    End If
                    Status = "Printing"
                    SendStatus("printer" & CmdSep & Name & CurrentStatus, 0)
                    Try
                        If Held Then
                            HoldJob(job)
                        Else
                            PrintJob(job)
                        End If
                    Catch ex As Exception
                        JobFailed(job, ex)
                    Finally
                        Status = "Idle"
                    End Try
                Next
            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString, 0)
                ErrorCount += 1
            Finally
                SaveCounts()
                CancelJob = False
                EndRun()
                SendStatus("printer" & CmdSep & Name & CurrentStatus, 0)
            End Try
        End Sub

        ''' <summary>
        ''' Prints every held job of this printer (the controller's "print held" command).
        ''' </summary>
        Public Sub ProcessHeldJobs(Optional ByVal State As Object = Nothing)
            If Tracing() Then MyTrace(TraceLevel.Info, Name, 0)
            Try
                PrintStoredJobs(GetHeldJobs(False), False)
            Finally
                SaveCounts()
                EndRun()
                SendStatus("printer" & CmdSep & Name & CurrentStatus, 0)
            End Try
        End Sub

        ''' <summary>
        ''' Ends a run of the printer's thread. A job pushed while it ran (ProcessPrinter sets
        ''' JobPushed) is fetched by a ProcessJobs run queued here.
        ''' </summary>
        Friend Sub EndRun()
            SyncLock Me
                PrintProcessRunning = JobPushed
                If JobPushed Then ThreadPool.QueueUserWorkItem(New WaitCallback(AddressOf ProcessJobs))
            End SyncLock
        End Sub

        ''' <summary>
        ''' Prints stored jobs. A held job's files are deleted once it is printed; an archived job
        ''' is a reprint and keeps its files.
        ''' </summary>
        Friend Sub PrintStoredJobs(ByVal Jobs As List(Of Job), ByVal Archived As Boolean)
            For Each job As Job In Jobs
                If StopPrinting OrElse Suspended Then Exit For
                Status = "Printing"
                Try
                    job.IsHeld = False
                    job.IsArchived = Archived
                    job.Downloaded = True
                    job.JobStatus = Job.JobStatusType.DOWNLOADED
                    PrintJob(job)
                    If Not Archived Then DeleteJobFiles(FileDirectory, job.Id)
                Catch ex As Exception
                    JobFailed(job, ex)
                Finally
                    Status = "Idle"
                End Try
            Next
        End Sub

        Private Sub PrintJob(ByVal Job As Job)
            Job.PrinterName = Name
            Job.GetJobFiles(Me)
            Job.PrintTheJob(Me)
            JobCount += 1
            TotalJobCount += 1
        End Sub

        ''' <summary>
        ''' Downloads the job and keeps it in FileDirectory as &lt;id&gt;.json beside its files; the
        ''' cloud job is set to HELD so it is not fetched again.
        ''' </summary>
        Private Sub HoldJob(ByVal Job As Job)
            If Tracing() Then MyTrace(TraceLevel.Info, Job.Id, 0)
            Job.PrinterName = Name
            Job.GetJobFiles(Me)
            Job.IsHeld = True
            Job.JobStatus = Job.JobStatusType.HELD
            Job.SerialzeJob(FileDirectory & Job.Id.Replace("-", "") & ".json")
            GCP.SendControl(Job.Id, Job.JobStatusType.HELD, 0, "", GcpVersion)
        End Sub

        Private Sub SkipJob(ByVal Job As Job, ByVal Delete As Boolean, ByVal Message As String)
            If Tracing() Then MyTrace(TraceLevel.Info, Job.Id & ";delete=" & Delete.ToString & ";" & Message, 0)
            If Delete Then
                GCP.DeleteJob(Job.Id)
            Else
                GCP.SendControl(Job, 2, Message, 0, 0, GcpVersion)
            End If
            If LogToWindowsEL Then WriteEventLog(String.Format("Job '{0}' from '{1}' not printed on {2}: {3}", Job.Title, Job.OwnerId, Name, Message), EventLogEntryType.Warning)
        End Sub

        Private Sub JobFailed(ByVal Job As Job, ByVal ex As Exception)
            ErrorCount += 1
            TotalErrorCount += 1
            Dim msg As String = String.Format("Job '{0}' failed on {1}." & vbCrLf & "{2}", Job.Title, Name, ExDesc(ex, False, True, True).Trim)
            MyTrace(TraceLevel.Error, ex.ToString, 0)
            WriteEventLog(msg, EventLogEntryType.Error)
            SendStatus("joberror" & CmdSep & msg, 0)
        End Sub

        ''' <summary>
        ''' QuietPeriods holds one char per hour of the week (Monday 0:00 first): 0 none, 1 the
        ''' first half hour, 2 the second half, 3 the whole hour.
        ''' </summary>
        Public Shared Function IsQuietPeriod(ByVal Time As Date) As Boolean
            If String.IsNullOrEmpty(QuietPeriods) OrElse QuietPeriodAction = 0 Then Return False
            Dim day As Integer = (CInt(Time.DayOfWeek) + 6) Mod 7
            Dim pos As Integer = day * 24 + Time.Hour
            If pos >= QuietPeriods.Length Then Return False
            Select Case QuietPeriods.Chars(pos)
                Case "1"c : Return Time.Minute < 30
                Case "2"c : Return Time.Minute >= 30
                Case "3"c : Return True
            End Select
            Return False
        End Function

        Public Shared Function IsBlackListed(ByVal Owner As String) As Boolean
            If BlackListedUsers Is Nothing OrElse String.IsNullOrEmpty(Owner) Then Return False
            For Each user As String In BlackListedUsers
                If user.Trim.Length > 0 AndAlso String.Compare(user.Trim, Owner, True) = 0 Then Return True
            Next
            Return False
        End Function

        Private Sub SaveCounts()
            Try
                Dim key As RegistryKey = PrintersRegistryKey.OpenSubKey(Name, True)
                If key Is Nothing Then Return
                key.SetValue("JobCount", JobCount, RegistryValueKind.DWord)
                key.SetValue("PageCount", PageCount, RegistryValueKind.DWord)
                key.SetValue("ErrorCount", ErrorCount, RegistryValueKind.DWord)
                key.Close()
            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString, 0)
            End Try
        End Sub

        ''' <summary>
        ''' Held jobs of this printer, stored in FileDirectory. With ReleasedOnly, just those the
        ''' controller released (set back to QUEUED).
        ''' </summary>
        Public Function GetHeldJobs(ByVal ReleasedOnly As Boolean) As List(Of Job)
            Return LoadJobs(FileDirectory, ReleasedOnly)
        End Function

        ''' <summary>
        ''' Archived downloaded jobs of this printer. With ReprintOnly, just those the controller
        ''' asked to reprint (set back to QUEUED).
        ''' </summary>
        Public Function GetArchivedDownloadedJobs(ByVal ReprintOnly As Boolean) As List(Of Job)
            Return LoadJobs(FileDirectory & "Archives\Downloaded\", ReprintOnly)
        End Function

        Public Function GetSavedJobs() As List(Of Job)
            Return LoadJobs(FileDirectory & "Archives\Saved\", False)
        End Function

        Private Function LoadJobs(ByVal Directory As String, ByVal QueuedOnly As Boolean) As List(Of Job)
            Dim jobs As New List(Of Job)
            If Not IO.Directory.Exists(Directory) Then Return jobs
            For Each file As String In IO.Directory.GetFiles(Directory, "*.json")
                Try
                    Dim json As String = DeleteJobTicketJson(IO.File.ReadAllText(file))
                    Dim job As Job = JsonConvert.DeserializeObject(json, GetType(Job), Interfaces.JsonSettings)
                    If job.PrinterId <> Id Then Continue For
                    If QueuedOnly AndAlso job.JobStatus <> Job.JobStatusType.QUEUED Then Continue For
                    jobs.Add(job)
                Catch ex As Exception
                    MyTrace(TraceLevel.Error, file & ": " & ex.Message, 0)
                End Try
            Next
            Return jobs
        End Function

    End Class

End Namespace
