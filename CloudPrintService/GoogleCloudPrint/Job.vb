Option Compare Text
Imports System.Drawing.Printing.PrinterSettings
Imports System.Printing
Imports System.IO
Imports System.Printing.PrintTicket
Imports CloudPrintService.GoogleCloudPrint.DeviceDescription

Namespace GoogleCloudPrint
''' <summary>
''' This class represents a print job and contains the Title, 
''' local Id, remote Id and Printer Name of a job.
''' Provides functions to gather job files (capabilities, settings, ticket and data files)
''' and to print it.
''' </summary>
<Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Globalization", "CA1304")> _
<Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Globalization", "CA1301")> _
Partial Public Class Job
    ''' <summary>
    ''' The local unique identifier of the job instance
    ''' </summary>
    ''' <remarks></remarks>
    Public Id As String = ""

    ''' <summary>
    ''' The Title of the print job as it is seen in the windows print spooler
    ''' </summary>
    ''' <remarks></remarks>
    Public _Title As String = ""

    ''' <summary>
    ''' The Message sent with the print job
    ''' </summary>
    ''' <remarks></remarks>
    Public Message As String = ""

    ''' <summary>
    ''' The Content Type (mimeType) returned with the job
    ''' </summary>
    ''' <remarks></remarks>
    Public ContentType As String = ""

    ''' <summary>
    ''' The WindowsPrinter which is assigned to print the job
    ''' </summary>
    ''' <remarks></remarks>
    Public Printer As GCPPrinter

    ''' <summary>
    ''' The Id of the printer, needed to get the job data files
    ''' </summary>
    ''' <remarks></remarks>
    Public PrinterId As String = ""

    ''' <summary>
    ''' The printers name, as it will be seen in the windows printers list
    ''' </summary>
    ''' <remarks></remarks>
    Public PrinterName As String = ""

    ''' <summary>
    ''' Set through Status or JobStatus only, so both fields stay consistent.
    ''' </summary>
    Private _Status As String = ""
    Private _JobStatus As JobStatusType = JobStatusType.DRAFT

    Public SemanticState As DeviceDescription.PrintJobState

    ''' <summary>
    ''' The user who has registered the job
    ''' </summary>
    ''' <remarks></remarks>
    Public OwnerId As String = ""

    ''' <summary>
    ''' The URL to which the data file can be downloaded
    ''' </summary>
    ''' <remarks></remarks>
    Public FileUrl As String = ""

    ''' <summary>
    ''' The local path name to store the job data file
    ''' </summary>
    ''' <remarks></remarks>
    Public FilePath As String = ""

    ''' <summary>
    ''' The local path name to store the job data file
    ''' </summary>
    ''' <remarks></remarks>
    Public HtmlFilePath As String = ""

    ''' <summary>
    ''' The size of the job data file in bytes
    ''' </summary>
    ''' <remarks></remarks>
    Public FileSize As Integer

    ''' <summary>
    ''' The Doctype (filetype)
    ''' </summary>
    ''' <remarks></remarks>
    Public DocType As DocumentTypes = DocumentTypes.NOTSET

    Public PageResolutionX As Integer
    Public PageResolutionY As Integer

    ''' <summary>
    ''' The URL to which the print ticket file can be downloaded
    ''' </summary>
    ''' <remarks></remarks>
    Public TicketUrl As String = ""

    ''' <summary>
    ''' The local path name to store the job print ticket file
    ''' </summary>
    ''' <remarks></remarks>
    Public TicketPath As String = ""

    Public ErrorCode As String = ""

    ''' <summary>
    ''' Array of tags attached to the job
    ''' </summary>
    ''' <remarks></remarks>
    Public Tags() As String

    ''' <summary>
    ''' The remote GCP printer type
    ''' </summary>
    ''' <remarks></remarks>
    Public PrinterType As String = ""

    ''' <summary>
    ''' The fax target address with this job
    ''' </summary>
    ''' <remarks></remarks>
    Public FaxTarget As String = ""

    ''' <summary>
    ''' The create date/time of the job 
    ''' </summary>
    ''' <remarks></remarks>
    Public CreateTime As String = ""

    ''' <summary>
    ''' The date and time when the last changes on job status happend
    ''' </summary>
    ''' <remarks></remarks>
    Public UpdateTime As String = ""

    ''' <summary>
    ''' Delimited infos
    ''' 1. SENDERDOMAIN;
    ''' 2. PRINT_AS_IMAGE;
    ''' 3. USERNAME;
    ''' 4. READCOUNT;
    ''' </summary>
    ''' <remarks></remarks>
    Public EmailRecipients As String = ""

    ''' <summary>
    ''' This gates both GetJobFiles (skip the download) and PrintTheJob (require it).
    ''' </summary>
    Public Downloaded As Boolean
    Public DownloadTime As Date


    ''' <summary>
    ''' The last date and time when the status was sent back to the cloud service
    ''' </summary>
    ''' <remarks></remarks>
    Public StatusUpdateTime As Date

    ''' <summary>
    ''' The number of pages printed
    ''' </summary>
    ''' <remarks></remarks>
    Public PageCount As Integer

    ''' <summary>
    ''' The number of physical pages printed with copies
    ''' </summary>
    ''' <remarks></remarks>
    Public PhysicalPagesPrinted As Integer

    ''' <summary>
    ''' The number of logical pages printed with copies
    ''' </summary>
    ''' <remarks></remarks>
    Public LogicalPagesPrinted As Integer

    ''' <summary>
    ''' The PrinterSettings as created from the GCP capabilities settings of the printer
    ''' </summary>
    ''' <remarks></remarks>
    Public PrinterSettings As Drawing.Printing.PrinterSettings

    ''' <summary>
    ''' The scaling of how the job is printed in Percent. 
    ''' </summary>
    ''' <remarks></remarks>
    Public ScalingFactor As Integer

    ''' <summary>
    ''' Rotation of printed pages in 90 degree steps. 
    ''' </summary>
    ''' <remarks></remarks>
    Public Rotation As Integer

    Public TrackingNotifications As Integer
    Public NupBorders As Boolean

    Public IsHeld As Boolean
    ''' <summary>
    ''' When set, no status is sent to the service, no alarm is raised, and the local files are kept
    ''' after printing.
    ''' </summary>
    Public IsArchived As Boolean
    Public IsSaved As Boolean

    ''' <summary>
    ''' This version controls how to treat the printer settings.
    ''' This depends on on how much features the printer has.
    ''' </summary>
    ''' <remarks></remarks>
    Public GcpVersion As Integer = 1

    Public Capabilities As Capabilities.SubmitCapabilities
    Public CloudTicket As DeviceDescription.CloudJobTicket

    ''' <summary>
    ''' The windows job print ticket
    ''' </summary>
    ''' <remarks></remarks>
    Public JobTicket As PrintTicket

    ''' <summary>
    ''' The pages in the printed document which should be printed
    ''' </summary>
    ''' <remarks></remarks>
    Public PageRanges As List(Of PageRangeInterval)

    ''' <summary>
    ''' The print margins to be applied to the print job
    ''' </summary>
    ''' <remarks></remarks>
    Public Margins As MarginsTicketItem


    Public Sub New()
    End Sub

    ''' <summary>
    ''' This sets _Title directly, so the online document title substitution in the Title setter is
    ''' not applied.
    ''' </summary>
    Public Sub New(ByVal FilePath As String, ByVal Type As String, ByVal Title As String)
        ContentType = Type
        Me.FilePath = FilePath
        _Title = Title
    End Sub

    Public Property Title() As String
        Get
            Return _Title
        End Get
        Set(ByVal value As String)
            ' String.Contains ignores Option Compare Text, so these matches are case-sensitive. Or
            ' evaluates all three checks, and a Nothing value throws.
            If value.Contains("docsviewer") Or value.Contains("apps-viewer") Or value.Contains("docs.google") Then
                value = "Google Online Document"
            End If
            _Title = value
        End Set
    End Property


    Public Function Copies() As Integer
        If Not PrinterSettings Is Nothing Then
            Return (PrinterSettings.Copies)
        Else : Return 1
        End If
    End Function

    ''' <summary>
    ''' Use this property to get or set the full status of the job. You can use any of these values:
    ''' IN_PROGRESS, QUEUED, DONE, ERROR, QUEUED_FOR_RETRY, FAILED, DELETED or ABORTED
    ''' </summary>
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal value As String)
            _Status = value
            ' Assigning JobStatus also rewrites _Status with the enum name, so Status reads back
            ' that name rather than the text that was assigned.
            JobStatus = Util.GetEnumValue(_JobStatus, value)
        End Set
    End Property

    Public Property JobStatus() As JobStatusType
        Get
            Return _JobStatus
        End Get
        Set(ByVal value As JobStatusType)
            _JobStatus = value
            ' This keeps _Status and _JobStatus in step whichever property is set.
            _Status = value.ToString
        End Set
    End Property

    ''' <summary>
    ''' Convert the createtime to DateTime
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateDate() As Date
        If String.IsNullOrEmpty(Me.CreateTime) Then
            ' An empty timestamp yields the current time, not a missing value.
            Return Now
        Else
            Return Util.ConvertTimestamp(Me.CreateTime)
        End If
    End Function

    ''' <summary>
    ''' Convert the updatetime to DateTime
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function UpdateDate() As Date
        If String.IsNullOrEmpty(Me.UpdateTime) Then
            ' An empty timestamp yields the current time, not a missing value.
            Return Now
        Else
            Return Util.ConvertTimestamp(Me.UpdateTime)
        End If
    End Function

    ''' <summary>
    ''' ToString is used to tracing a job instance. Shows the status
    ''' </summary>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String
        Dim Returnvalue As String
        Returnvalue = ControlChars.CrLf & "     id:" & Me.Id.ToString() & _
                      ControlChars.CrLf & "  title:" & Me.Title.ToString() & _
                      ControlChars.CrLf & "ownerid:" & Me.OwnerId.ToString() & _
                      ControlChars.CrLf & "message:" & Me.Message.ToString() & _
                      ControlChars.CrLf & "content:" & Me.ContentType.ToString() & _
                      ControlChars.CrLf & "doctype:" & Me.DocType.ToString() & _
                      ControlChars.CrLf & "prnttyp:" & Me.PrinterType.ToString() & _
                      ControlChars.CrLf & "printer:" & Me.PrinterId.ToString() & _
                      ControlChars.CrLf & "  email:" & Me.EmailRecipients.ToString() & _
                      ControlChars.CrLf & " status:" & Me.Status.ToString & _
                      ControlChars.CrLf & "semstat>" & Me.SemanticState?.ToString & _
                      ControlChars.CrLf & "fileurl:" & Me.FileUrl.ToString() & _
                      ControlChars.CrLf & "tickurl:" & Me.TicketUrl.ToString() & _
                      ControlChars.CrLf & "errorcd:" & Me.ErrorCode.ToString() & _
                      ControlChars.CrLf & "created:" & Me.CreateDate.ToString() & _
                      ControlChars.CrLf & "updated:" & Me.UpdateDate.ToString() & _
                      ControlChars.CrLf & "statupd:" & Me.StatusUpdateTime.ToString() & _
                      ControlChars.CrLf & "   tags:" & ControlChars.CrLf
        ' No tags, or an empty array (UBound -1), lists no tags.
        For TagsIndex As Integer = 0 To UBound(If(Me.Tags, New String() {}))
            Returnvalue &= "    " & Me.Tags(TagsIndex) & ControlChars.CrLf
        Next TagsIndex

        Return Returnvalue
    End Function

    ''' <summary>
    ''' Downloads the data file and ticket once and marks the job DOWNLOADED. On failure it reports
    ''' to the service and rethrows.
    ''' </summary>
    Public Sub GetJobFiles(ByVal Printer As WindowsPrinter)
        Dim T0 As Date = Now
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, Id, 0)
        Try
            Me.GcpVersion = Printer.GcpVersion

            ' Already downloaded jobs return here without fetching again, but GcpVersion above is
            ' still refreshed from the printer.
            If Me.Downloaded Then
                Exit Sub
            End If

            ' The data file is fetched before the ticket. Downloaded is set only after both
            ' return, so a failure leaves it False.
            Main.GCP.GetJobDataFile(Printer, Me)
            Main.GCP.GetJobTicket(Me)
            Me.Downloaded = True
            Me.DownloadTime = Now
            Me.StatusUpdateTime = Now
            ' PrintTheJob proceeds only from this status.
            Me.JobStatus = JobStatusType.DOWNLOADED

            If Main.LogToDisk Then LogJob(LogType.download)
            If Util.Tracing Then
                Util.MyTrace(TraceLevel.Info, "download done in " & CStr(DateDiff(DateInterval.Second, T0, Now)) & "s", 0)
            End If
        Catch ex As Exception
            JobStatus = JobStatusType.ERROR
            ' The second argument is 1 when the printer cancels failed jobs and 2 otherwise. Page
            ' counts are sent as zero because nothing was printed.
            If Printer.CancelJob Then
                Main.GCP.SendControl(Me, 1, Util.ExDesc(ex, False, False, False), 0, 0, Me.GcpVersion)
            Else
                Main.GCP.SendControl(Me, 2, Util.ExDesc(ex, False, False, False), 0, 0, Me.GcpVersion)
            End If
            ' The message is empty, so callers find the cause in InnerException.
            Throw New Exception("", ex)
        End Try
    End Sub

    ''' <summary>
    ''' Prints a downloaded job on a Windows, email or disk printer. It then reports the page
    ''' counts, logs and archives the job, and sends jobdone.
    ''' </summary>
    Public Sub PrintTheJob(ByVal Printer As WindowsPrinter)
        Dim Message As String
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, Id, 0)
        ' A job that is not downloaded, or that has moved on to ERROR, IN_PROGRESS or DONE, is
        ' skipped, so it is never printed twice.
        If Not Me.Downloaded OrElse Me.JobStatus <> JobStatusType.DOWNLOADED Then
            Exit Sub
        End If

        Try
            ' Version 1 printers use the original settings builder and every other version uses
            ' the V2 builder. Settings are built before IN_PROGRESS is reported, so a settings
            ' failure is reported as ERROR.
            If Printer.GcpVersion = 1 Then
                Me.CreatePrinterSettings(Printer)
            Else
                Me.CreatePrinterSettingsV2(Printer)
            End If
            Me.JobStatus = JobStatusType.IN_PROGRESS
            ' Archived jobs are reprints of local copies and send no status to the service.
            If Not Me.IsArchived Then Main.GCP.SendControl(Me, 0, "", 0, 0, Me.GcpVersion)
            ' Printer.Type is compared as a string against enum names. Option Compare Text makes
            ' these comparisons case-insensitive.
            If Printer.Type = WindowsPrinter.PrinterType.Windows.ToString Then
                If DocType = DocumentTypes.PDF Then
                    PrinterUtil.PrintPDFPagesToPrinter(Printer, Me)
                ElseIf DocType = DocumentTypes.XPS Or DocType = DocumentTypes.OXPS Then
                    PrinterUtil.PrintXPSPagesToPrinter(Printer, Me)
                ElseIf DocType = DocumentTypes.RAW Then
                    PrinterUtil.PrintRAWFileToPrinter(Printer, Me)
                Else
                    Throw New PrintingException("Print file is not PDF/XPS/RAW")
                End If
            ElseIf Printer.Type = WindowsPrinter.PrinterType.Email.ToString Then
                PrinterUtil.PrintToEmail(Printer, Me)
            ElseIf Printer.Type = WindowsPrinter.PrinterType.Disk.ToString AndAlso Main.License = Main.LicenseCode.Pro Then
                Me.SaveDownloadedJob(False)
            End If
            Me.JobStatus = JobStatusType.DONE
            ' The counts are multiplied by Copies only here, after printing; for example, 3
            ' physical pages with Copies = 2 reports 6. Copies is 1 when no PrinterSettings were
            ' built.
            Me.PhysicalPagesPrinted = Me.PhysicalPagesPrinted * Copies
            Me.LogicalPagesPrinted = Me.LogicalPagesPrinted * Copies
            ' The second report carries the final page counts, already including copies.
            If Not Me.IsArchived Then Main.GCP.SendControl(Me, 0, "", Me.LogicalPagesPrinted, Me.PhysicalPagesPrinted, Me.GcpVersion)
            If Util.Tracing Then
                Util.MyTrace(TraceLevel.Info, "pagecount=" & PageCount.ToString & _
                                              ";phypages=" & PhysicalPagesPrinted.ToString & _
                                              ";logpages=" & LogicalPagesPrinted.ToString, 0)
            End If

            If Main.LogToWindowsEL Then
                Message = String.Format("Job '{0}', type '{1}', from '{2}' successfully printed on {3}.", Me.Title, Me.ContentType, Me.OwnerId, Printer.Name)
                ' The page line is omitted when no physical pages were counted.
                If Me.PhysicalPagesPrinted <> 0 Then Message &= String.Format(ControlChars.CrLf & "{0} Pages. ", Me.PhysicalPagesPrinted)
                Message &= String.Format("{0}bytes.", Util.FormatFileSize(Me.FileSize, False))
                Util.WriteEventLog(Message, EventLogEntryType.Information)
            End If

            If Main.LogToDisk AndAlso Main.License = Main.LicenseCode.Pro Then
                If Printer.Type = WindowsPrinter.PrinterType.Windows.ToString Then
                    LogJob(LogType.print)
                ElseIf Printer.Type = WindowsPrinter.PrinterType.Email.ToString Then
                    LogJob(LogType.email)
                ElseIf Printer.Type = WindowsPrinter.PrinterType.Disk.ToString Then
                    LogJob(LogType.disk)
                End If
            End If
            If Me.PhysicalPagesPrinted <> 0 Then
                Message = String.Format("Job '{0}' successfully printed on {1}." & ControlChars.CrLf & "{2} Pages.", Me.Title, Printer.Name, Me.PhysicalPagesPrinted)
            Else
                Message = String.Format("Job '{0}' successfully printed on {1}.", Me.Title, Printer.Name)
            End If

            ' The archive step runs before the jobdone status is sent.
            If Main.License = Main.LicenseCode.Pro AndAlso Main.ArchiveDownloaded Then
                ArchiveDownloadedJob(Me.IsArchived)
            End If

            Util.SendStatus("jobdone" & Main.CmdSep & Message, 0)

            If Main.AlarmsEnabled AndAlso Not Me.IsArchived Then Util.SendStatus("alarm", 0)
            ' The totals count physical pages including copies.
            Printer.PageCount += Me.PhysicalPagesPrinted
            Main.TotalPageCount += Me.PhysicalPagesPrinted

            ' The service-side job is deleted only after all local reporting, logging and
            ' archiving are done.
            If Main.DeleteGCPHistory Then Main.GCP.DeleteJob(Me.Id)

        Catch ex As Exception
            ' The page count sent here is whatever was counted so far; if the failure came before
            ' the copies multiplication, it covers one copy only.
            Me.JobStatus = JobStatusType.ERROR
            If Not Me.IsArchived Then
                If Printer.CancelJob Then
                    Main.GCP.SendControl(Me, 1, Util.ExDesc(ex, False, False, False), 0, Me.PhysicalPagesPrinted, Me.GcpVersion)
                Else
                    Main.GCP.SendControl(Me, 2, Util.ExDesc(ex, False, False, False), 0, Me.PhysicalPagesPrinted, Me.GcpVersion)
                End If
            End If
            Throw New Exception("", ex)
        Finally
            Try
                ' Files are removed only when tracing is off and the job is not archived, so they
                ' are kept for diagnosis otherwise. This runs after both success and failure.
                If Util.TraceFlag.Level = TraceLevel.Off And Not Me.IsArchived Then
                    My.Computer.FileSystem.DeleteFile(Me.FilePath)
                    My.Computer.FileSystem.DeleteFile(Me.TicketPath)
                End If
            Catch ex As Exception
                Util.MyTrace(TraceLevel.Error, ex.ToString, 0)
            End Try
        End Try
    End Sub

End Class
End Namespace
