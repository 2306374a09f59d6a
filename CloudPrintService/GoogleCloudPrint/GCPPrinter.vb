Option Compare Text

Imports System.IO
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace GoogleCloudPrint

    ''' <summary>
    ''' A printer of the cloud print service as its API describes it, with its capabilities
    ''' (CDD for version 2.0 printers) and access list.
    ''' </summary>
    Public Class GCPPrinter

        Public Enum PrinterType
            GOOGLE
            FedEx
        End Enum

        ''' <summary>
        ''' The order gives UiState its meaning: index 0 is IDLE and 3 is OFFLINE, and
        ''' GetUiStateCaption reads the caption back by that index.
        ''' </summary>
        Private Shared ReadOnly UiStates() As String = {"IDLE", "PROCESSING", "STOPPED", "OFFLINE"}

        Public Id As String = ""
        Public Name As String = ""
        Public DisplayName As String = ""
        Public Description As String = ""
        Public Location As String = ""
        Public DriverName As String = ""
        Public Type As String = ""
        Public Proxy As String = ""
        Public ProxyName As String = ""
        Public OwnerId As String = ""
        ''' <summary>
        ''' Kept as text; a printer read without gcpVersion keeps 1.0.
        ''' </summary>
        Public GcpVersion As String = "1.0"
        Public ConnectionStatus As String = ""
        ''' <summary>
        ''' An index into UiStates, not the state itself.
        ''' </summary>
        Public UiState As Integer
        Public QueuedJobsCount As Integer
        ''' <summary>
        ''' Paper display names joined by ";", built by the constructor from whichever capability
        ''' form the printer sent.
        ''' </summary>
        Public PaperNames As String = ""
        Public QuotaEnabled As Boolean
        Public DailyQuota As Integer
        Public Tags As New List(Of String)
        Public Access As New List(Of PrinterAccess)
        Public JobList As New List(Of Job)
        ''' <summary>
        ''' Capabilities holds the array form and CapabilitiesCDD the object form with a printer
        ''' member; the constructor fills at most one of them.
        ''' </summary>
        Public Capabilities As New List(Of Capabilities.PrinterCapability)
        Public CapabilitiesCDD As New DeviceDescription.CloudDeviceDescription
        Public CustomJobTicket As String = ""
        Public CustomVendorTicketItems As String = ""

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Builds the printer from one entry of an API reply; absent members keep the field
        ''' defaults or the fallbacks below.
        ''' </summary>
        Public Sub New(ByVal Json As JObject)
            Id = NS(Json.Value(Of String)("id"))
            Name = NS(Json.Value(Of String)("name"))
            DisplayName = NS(If(Json.Value(Of String)("displayName"), Name))
            Description = NS(Json.Value(Of String)("description"))
            Location = NS(Json.Value(Of String)("location"))
            Type = NS(Json.Value(Of String)("type"))
            Proxy = NS(Json.Value(Of String)("proxy"))
            OwnerId = NS(Json.Value(Of String)("ownerId"))
            GcpVersion = NS(If(Json.Value(Of String)("gcpVersion"), "1.0"))
            ConnectionStatus = NS(Json.Value(Of String)("connectionStatus"))
            QueuedJobsCount = If(Json.Value(Of Integer?)("queuedJobsCount"), 0)
            QuotaEnabled = If(Json.Value(Of Boolean?)("quotaEnabled"), False)
            DailyQuota = If(Json.Value(Of Integer?)("dailyQuota"), 0)
            If Json("tags") IsNot Nothing Then Tags = Json("tags").Values(Of String).ToList
            ' Tags must be read before these lookups, since GetTag searches Tags.
            DriverName = GetTag("driver")
            ProxyName = GetTag("proxyname")
            ' Without uiState.summary the state is derived: connection status ONLINE or empty
            ' gives IDLE, anything else OFFLINE; under Option Compare Text the comparison ignores
            ' case.
            Dim Summary As String = If(Json.SelectToken("uiState.summary")?.ToString, If(ConnectionStatus = "ONLINE" OrElse ConnectionStatus = "", "IDLE", "OFFLINE"))
            ' A summary outside UiStates maps to 0: for "ERROR" IndexOf gives -1, which Math.Max
            ' turns into 0, IDLE.
            UiState = Math.Max(0, Array.IndexOf(UiStates, Summary.ToUpper))
            If Json("access") IsNot Nothing Then
                For Each a As JObject In Json("access")
                    ' The scope member of each access entry is kept as Key; a missing is_pending
                    ' counts as False.
                    Access.Add(New PrinterAccess With {.Email = NS(a.Value(Of String)("email")), .Name = NS(a.Value(Of String)("name")),
                               .Type = NS(a.Value(Of String)("type")), .Membership = NS(a.Value(Of String)("membership")),
                               .Role = NS(a.Value(Of String)("role")), .Key = NS(a.Value(Of String)("scope")),
                               .Is_Pending = If(a.Value(Of Boolean?)("is_pending"), False)})
                Next
            End If
            Dim Caps As JToken = Json("capabilities")
            Dim Serializer As JsonSerializer = JsonSerializer.Create(Interfaces.JsonSettings)
            ' An object with a printer member is read as a device description and an array as the
            ' older capability list; any other shape leaves both empty and PaperNames blank.
            If TypeOf Caps Is JObject AndAlso Caps("printer") IsNot Nothing Then
                CapabilitiesCDD = Caps.ToObject(Of DeviceDescription.CloudDeviceDescription)(Serializer)
                ' Ordering by Not is_default puts the default first, since False sorts before
                ' True: Letter (default) and A4 give "Letter;A4" whichever order they arrived in.
                PaperNames = String.Join(";", CapabilitiesCDD.printer.GetMediaTypesCollection.OrderBy(Function(m) Not m.is_default).Select(Function(m) m.GetDisplayName))
            ElseIf TypeOf Caps Is JArray Then
                Capabilities = Caps.ToObject(Of List(Of Capabilities.PrinterCapability))(Serializer)
                ' Found without regard to case by GetCapability; without this capability
                ' PaperNames stays empty.
                Dim Media = GetCapability("psk:PageMediaSize")
                If Media IsNot Nothing AndAlso Media.Options IsNot Nothing Then PaperNames = String.Join(";", Media.Options.Select(Function(o) o.DisplayName))
            End If
        End Sub

        ''' <summary>
        ''' The value of the printer's tag Name=value, or "".
        ''' </summary>
        Private Function GetTag(ByVal TagName As String) As String
            For Each Tag As String In Tags
                ' The = in the prefix keeps driver from matching a tag such as drivers=x; only the
                ' first match counts, and everything after the first = is kept, so driver=a=b
                ' gives a=b.
                If Tag.StartsWith(TagName & "=") Then Return Tag.Substring(TagName.Length + 1)
            Next
            Return ""
        End Function

        ''' <summary>
        ''' The printer's tags, joined by ";" (by line breaks when Multiline).
        ''' </summary>
        Public Function TagList(ByVal Multiline As Boolean) As String
            Return String.Join(If(Multiline, vbCrLf, ";"), Tags)
        End Function

        Public Function GetOwner() As String
            Return OwnerId
        End Function

        Public Function GetUiStateCaption() As String
            Return UiStates(UiState)
        End Function

        Public Function GetCapability(ByVal CapabilityName As String) As Capabilities.PrinterCapability
            ' Name comparison follows Option Compare Text, so case is ignored; the result is
            ' Nothing when no capability matches.
            Return Capabilities.FirstOrDefault(Function(c) c.Name = CapabilityName)
        End Function

        ''' <summary>
        ''' The printer's own job ticket and vendor ticket items ("id=value;id=value") come from its
        ''' tags job_ticket= and vendor_ticket_items=.
        ''' </summary>
        Public Sub GetCustomJobTicket()
            CustomJobTicket = GetTag("job_ticket")
        End Sub

        Public Sub GetCustomVendorTicketItems()
            CustomVendorTicketItems = GetTag("vendor_ticket_items")
        End Sub

        ''' <summary>
        ''' The printer's jobs as the cloud print service lists them.
        ''' </summary>
        Public Sub GetAllJobs()
            ' Replaces JobList with the service's answer for an empty query.
            JobList = Main.GCP.GetPrintJobs(Id, "")
        End Sub

        ''' <summary>
        ''' The jobs submitted to this printer and kept in Archives\Submitted; with QueuedOnly, just
        ''' the queued ones.
        ''' </summary>
        Public Sub GetArchivedSubmittedJobs(ByVal QueuedOnly As Boolean)
            ' JobList is emptied first, so a missing folder leaves no jobs rather than the
            ' previous ones.
            JobList = New List(Of Job)
            Dim Folder As String = Main.FileDirectory & "Archives\Submitted\"
            If Not Directory.Exists(Folder) Then Return
            For Each FileName As String In Directory.GetFiles(Folder, "*.json")
                Try
                    ' A file that cannot be read or parsed is traced and skipped, so one bad file
                    ' does not stop the rest.
                    Dim Job As Job = JsonConvert.DeserializeObject(Main.DeleteJobTicketJson(File.ReadAllText(FileName)), GetType(Job), Interfaces.JsonSettings)
                    ' Jobs of other printers are passed over; ids are compared without regard to
                    ' case.
                    If Job.PrinterId <> Id Then Continue For
                    If QueuedOnly AndAlso Job.JobStatus <> Job.JobStatusType.QUEUED Then Continue For
                    JobList.Add(Job)
                Catch ex As Exception
                    MyTrace(TraceLevel.Error, FileName & ": " & ex.Message, 0)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' Submits the job to this printer; with ArchiveSubmitted (Pro) its file and JSON are kept
        ''' in Archives\Submitted for a later resubmit.
        ''' </summary>
        Public Sub SubmitJob(ByVal Job As Job)
            ' The submit comes first: it gives Job its service id, which names the archived files,
            ' and a failing submit throws before anything is archived.
            Main.GCP.SubmitJob(Me, Job)
            If Main.ArchiveSubmitted AndAlso Main.License = Main.LicenseCode.Pro AndAlso Not String.IsNullOrEmpty(Job.FilePath) Then
                Try
                    Dim Folder As String = Main.FileDirectory & "Archives\Submitted\"
                    Directory.CreateDirectory(Folder)
                    Dim Source As String = Job.FilePath
                    ' FilePath points at the archive copy while the JSON is written, so the stored
                    ' job refers to the copy; the source path is put back afterwards. Example: id
                    ' ab-12 with source doc.pdf gives ab12.pdf and ab12.json.
                    Job.FilePath = Folder & Job.Id.Replace("-", "") & Path.GetExtension(Source)
                    File.Copy(Source, Job.FilePath, True)
                    Job.SerialzeJob(Folder & Job.Id.Replace("-", "") & ".json")
                    Job.FilePath = Source
                Catch ex As Exception
                    ' Archive errors are only traced, so a job that was submitted is not reported
                    ' as failed.
                    MyTrace(TraceLevel.Error, ex.ToString, 0)
                End Try
            End If
        End Sub

        Public Overrides Function ToString() As String
            Return vbCrLf & "     id:" & Id & vbCrLf & "   name:" & Name & vbCrLf & "display:" & DisplayName & vbCrLf & "   type:" & Type &
                   vbCrLf & "  proxy:" & Proxy & vbCrLf & "version:" & GcpVersion & vbCrLf & " status:" & ConnectionStatus & vbCrLf & "   tags:" & TagList(False)
        End Function

    End Class

End Namespace
