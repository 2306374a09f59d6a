Option Compare Text

Imports System.Drawing.Printing
Imports System.IO
Imports System.Printing
Imports Newtonsoft.Json

Namespace GoogleCloudPrint

    Partial Public Class Job

        ''' <summary>
        ''' Job states as the cloud and the controller name them (DRAFT first: a new job). The
        ''' cjs* names are the same states under the names PrintJobStateDiff maps to cloud states.
        ''' </summary>
        Public Enum JobStatusType
            DRAFT
            DOWNLOADED
            QUEUED
            HELD
            IN_PROGRESS
            DONE
            [ERROR]
            STOPPED
            EXPIRED
            SAVED
            SUBMITTED
            ARCHIVED
            QUEUED_FOR_RETRY
            FAILED
            DELETED
            ABORTED
            cjsQUEUED = QUEUED
            cjsPROCESSING = IN_PROGRESS
            cjsRETRY = QUEUED_FOR_RETRY
            cjsCOMPLETED = DONE
            cjsERROR = [ERROR]
        End Enum

        ''' <summary>
        ''' Document kinds by file extension; SetDocType also takes the content (MIME) type.
        ''' </summary>
        Public Enum DocumentTypes
            NOTSET
            PDF
            XPS
            OXPS
            RAW
            URL
            GDOC
            GSHEET
            TXT
            HTML
            DOC
            DOCX
            XLS
            XLSX
            PPT
            PPTX
            RTF
            JPG
            JPEG
            PNG
            GIF
            BMP
            TIF
            TIFF
            PS
        End Enum

        Public Enum LogType
            download
            print
            email
            disk
        End Enum

        Private Shared ReadOnly ContentTypes As New Dictionary(Of DocumentTypes, String) From {
            {DocumentTypes.RAW, "application/octet-stream"}, {DocumentTypes.NOTSET, "application/octet-stream"},
            {DocumentTypes.PDF, "application/pdf"}, {DocumentTypes.XPS, "application/vnd.ms-xpsdocument"},
            {DocumentTypes.OXPS, "application/oxps"}, {DocumentTypes.URL, "url"},
            {DocumentTypes.GDOC, "url"}, {DocumentTypes.GSHEET, "url"},
            {DocumentTypes.TXT, "text/plain"}, {DocumentTypes.HTML, "text/html"},
            {DocumentTypes.DOC, "application/msword"}, {DocumentTypes.DOCX, "application/vnd.openxmlformats-officedocument.wordprocessingml.document"},
            {DocumentTypes.XLS, "application/vnd.ms-excel"}, {DocumentTypes.XLSX, "application/vnd.openxmlformats-officedocument.spreadsheetml.sheet"},
            {DocumentTypes.PPT, "application/vnd.ms-powerpoint"}, {DocumentTypes.PPTX, "application/vnd.openxmlformats-officedocument.presentationml.presentation"},
            {DocumentTypes.RTF, "application/rtf"}, {DocumentTypes.JPG, "image/jpeg"}, {DocumentTypes.JPEG, "image/jpeg"},
            {DocumentTypes.PNG, "image/png"}, {DocumentTypes.GIF, "image/gif"}, {DocumentTypes.BMP, "image/bmp"},
            {DocumentTypes.TIF, "image/tiff"}, {DocumentTypes.TIFF, "image/tiff"}, {DocumentTypes.PS, "application/postscript"}}

        ''' <summary>
        ''' Sets DocType and ContentType from a file extension ("pdf", ".PDF") or a content type
        ''' ("application/pdf"). Anything unknown is NOTSET, sent as application/octet-stream; that
        ''' content type comes back as RAW (listed first), printer data sent to the printer as it is.
        ''' </summary>
        Public Sub SetDocType(ByVal Type As String)
            Type = Util.NS(Type).Trim.TrimStart("."c)
            If Type.Contains("/") Then
                DocType = ContentTypes.FirstOrDefault(Function(kv) String.Compare(kv.Value, Type, True) = 0).Key
                ContentType = Type
            Else
                DocType = Util.GetEnumValue(DocumentTypes.NOTSET, Type)
                ContentType = ContentTypes(DocType)
            End If
        End Sub

        Public Sub AddTag(ByVal Tag As String)
            If Tags Is Nothing Then
                Tags = {Tag}
            Else
                Tags = Tags.Concat({Tag}).ToArray
            End If
        End Sub

        ''' <summary>
        ''' The value of a "name=value" tag, or "" when the job has none.
        ''' </summary>
        Public Function GetTag(ByVal Name As String) As String
            If Tags Is Nothing Then Return ""
            For Each Tag As String In Tags
                If Tag IsNot Nothing AndAlso Tag.StartsWith(Name & "=") Then Return Tag.Substring(Name.Length + 1)
            Next
            Return ""
        End Function

        ''' <summary>
        ''' Writes the job as JSON. PrinterSettings is left out (it is built again from the ticket
        ''' when the job prints); the Windows print ticket is dropped again on reading
        ''' (DeleteJobTicketJson).
        ''' </summary>
        Public Sub SerialzeJob(ByVal FileName As String)
            Dim Settings As Drawing.Printing.PrinterSettings = PrinterSettings
            Try
                PrinterSettings = Nothing
                File.WriteAllText(FileName, JsonConvert.SerializeObject(Me, Formatting.Indented, Interfaces.JsonSettings))
            Finally
                PrinterSettings = Settings
            End Try
        End Sub

        ''' <summary>
        ''' The printer's own vendor items, "id=value" pairs separated by ";".
        ''' </summary>
        Public Sub AddCustomVendorTicketItems(ByVal Printer As GCPPrinter)
            For Each Item As String In Printer.CustomVendorTicketItems.Split(";"c)
                Dim Pos As Integer = Item.IndexOf("="c)
                If Pos > 0 Then CloudTicket.print.AddVendorTicketItem(Item.Substring(0, Pos).Trim, Item.Substring(Pos + 1).Trim)
            Next
        End Sub

        ''' <summary>
        ''' Version 1 printers get no settings from the cloud ticket: the job prints with the
        ''' printer's defaults, one page per sheet, unscaled, at MaxResolution.
        ''' </summary>
        Private Sub CreatePrinterSettings(ByVal Printer As WindowsPrinter)
            If Tracing Then MyTrace(TraceLevel.Info, Printer.Name, 0)
            PrinterSettings = New Drawing.Printing.PrinterSettings With {.PrinterName = Printer.WindowsName}
            JobTicket = New System.Printing.PrintTicket With {.PagesPerSheet = 1, .PageScalingFactor = 100}
            ScalingFactor = 100
            PageResolutionX = MaxResolution
            PageResolutionY = MaxResolution
        End Sub

        ''' <summary>
        ''' An Email printer only needs the recipients, which a job may bring as a vendor item.
        ''' </summary>
        Private Sub CreateEmailPrinterSettingsV2(ByVal Printer As WindowsPrinter)
            CloudTicket = Main.GCP.DeserailizeCJT(My.Computer.FileSystem.ReadAllText(TicketPath))
            For Each v As DeviceDescription.VendorTicketItem In CloudTicket.print.GetVendorTicketItems()
                If v.id.Replace("psk:", "").Replace("ns0000:", "") = "EmailRecipients" Then EmailRecipients = v.value
            Next
            If Tracing Then MyTrace(TraceLevel.Info, Printer.Name & ";to=" & EmailRecipients, 0)
        End Sub

        Private Function MicronsToInches(ByVal Microns As Integer) As Double
            Return Microns / 25400.0
        End Function

        ''' <summary>
        ''' Picks the tray named in a ticket's input bin item for both settings objects: the
        ''' printer's paper source of that name or kind, else its default source.
        ''' </summary>
        Private Function SetPaperSource(ByVal Bin As String, ByVal Ticket As PrintTicket) As PaperSource
            Dim Kind As PaperSourceKind
            Select Case Bin
                Case "Manual", "ManualFeed"
                    Ticket.InputBin = InputBin.Manual
                    Kind = PaperSourceKind.Manual
                Case "Cassette"
                    Ticket.InputBin = InputBin.Cassette
                    Kind = PaperSourceKind.Cassette
                Case "Tractor"
                    Ticket.InputBin = InputBin.Tractor
                    Kind = PaperSourceKind.TractorFeed
                Case "AutoSheetFeeder"
                    Ticket.InputBin = InputBin.AutoSheetFeeder
                    Kind = PaperSourceKind.AutomaticFeed
                Case Else
                    Ticket.InputBin = InputBin.AutoSelect
                    Kind = PaperSourceKind.AutomaticFeed
            End Select
            For Each Source As PaperSource In PrinterSettings.PaperSources
                If Source.SourceName = Bin Then Return Source
            Next
            For Each Source As PaperSource In PrinterSettings.PaperSources
                If Source.Kind = Kind Then Return Source
            Next
            Return PrinterSettings.DefaultPageSettings.PaperSource
        End Function

        ''' <summary>
        ''' Appends a line to FileDirectory\Log Files\&lt;type&gt;-&lt;yyyyMM&gt;.log, fields joined by
        ''' LogDelimiter; a new file starts with a header line when LogHeader is set.
        ''' </summary>
        Private Sub LogJob(ByVal Type As LogType)
            Try
                Dim Folder As String = Main.FileDirectory & "Log Files\"
                Directory.CreateDirectory(Folder)
                Dim LogFile As String = Folder & Type.ToString & "-" & Now.ToString("yyyyMM") & ".log"
                Dim d As String = Main.LogDelimiter
                Dim Line As String = ""
                If Main.LogHeader AndAlso Not File.Exists(LogFile) Then
                    Line = String.Join(d, {"date", "time", "type", "jobid", "title", "owner", "printer", "contenttype", "bytes", "pages", "status"}) & vbCrLf
                End If
                Line &= String.Join(d, {Now.ToString("yyyy-MM-dd"), Now.ToString("HH:mm:ss"), Type.ToString, Id, Title, OwnerId, PrinterName, ContentType, FileSize.ToString, PhysicalPagesPrinted.ToString, Status}) & vbCrLf
                File.AppendAllText(LogFile, Line)
            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString, 0)
            End Try
        End Sub

        ''' <summary>
        ''' A Disk printer's job: its files and JSON are kept in Archives\Saved.
        ''' </summary>
        Public Sub SaveDownloadedJob(ByVal DeleteSource As Boolean)
            IsSaved = True
            StoreJob(Main.FileDirectory & "Archives\Saved\", DeleteSource)
        End Sub

        ''' <summary>
        ''' Keeps a printed job in Archives\Downloaded for a later reprint; a job printed from
        ''' there already is not stored again.
        ''' </summary>
        Public Sub ArchiveDownloadedJob(ByVal AlreadyArchived As Boolean)
            If AlreadyArchived Then Return
            StoreJob(Main.FileDirectory & "Archives\Downloaded\", False)
        End Sub

        ''' <summary>
        ''' Copies (or moves) the data and ticket files to Folder under the job's file name and
        ''' writes the JSON beside them, pointing at the copies.
        ''' </summary>
        Private Sub StoreJob(ByVal Folder As String, ByVal Move As Boolean)
            If Tracing Then MyTrace(TraceLevel.Info, Id & ">" & Folder, 0)
            Directory.CreateDirectory(Folder)
            Dim Name As String = Folder & Id.Replace("-", "")
            Dim Data As String = FilePath, Ticket As String = TicketPath
            Try
                FilePath = Name & Path.GetExtension(Data)
                File.Copy(Data, FilePath, True)
                If Not String.IsNullOrEmpty(Ticket) AndAlso File.Exists(Ticket) Then
                    TicketPath = Name & ".ticket"
                    File.Copy(Ticket, TicketPath, True)
                End If
                SerialzeJob(Name & ".json")
                If Move Then
                    File.Delete(Data)
                    If Not String.IsNullOrEmpty(Ticket) Then File.Delete(Ticket)
                End If
            Finally
                If Not Move Then
                    FilePath = Data
                    TicketPath = Ticket
                End If
            End Try
        End Sub

    End Class

End Namespace
