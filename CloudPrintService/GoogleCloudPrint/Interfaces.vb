Option Compare Text

Imports System.IO
Imports System.Net
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Namespace GoogleCloudPrint

    ''' <summary>
    ''' The tokens the OAuth2 token endpoint returns for an authorization code or a refresh token.
    ''' </summary>
    Public Class OAuth2Tokens
        ''' <summary>
        ''' Field names match the token endpoint's JSON members, so JsonConvert fills them directly.
        ''' </summary>
        Public access_token As String = ""
        Public refresh_token As String = ""
        Public token_type As String = ""
        Public expires_in As Integer
        ''' <summary>
        ''' TokenRequest sets this again when the answer arrives, so expiry counts from receipt, not
        ''' from object creation.
        ''' </summary>
        Public IssueTime As Date = Now

        ''' <summary>
        ''' True from one minute before the access token runs out.
        ''' </summary>
        Public Function IsExpired() As Boolean
            ' Example: expires_in 3600 issued at 10:00 counts as expired from 10:59; expires_in 0
            ' is expired at once.
            Return Now >= IssueTime.AddSeconds(expires_in - 60)
        End Function

        Public Overrides Function ToString() As String
            ' The refresh token shows only as asterisks and the access token not at all, so the
            ' text can go to the trace.
            Return "type=" & token_type & ";expires_in=" & expires_in.ToString & ";issued=" & IssueTime.ToString & ";refresh=" & If(String.IsNullOrEmpty(refresh_token), "", "********")
        End Function
    End Class

    ''' <summary>
    ''' The client of the cloud print service (its HTTP API and OAuth2 sign-in). Calls carry the
    ''' user's bearer token; a 403 answer raises Error403 so the service signs in again.
    ''' </summary>
    Public Class Interfaces

        ''' <summary>
        ''' Raised inside Transfer just before the matching GCPException is thrown; handlers run on
        ''' the calling thread before the caller sees the exception.
        ''' </summary>
        Public Event Error403()

        ''' <summary>
        ''' For the CDD/CJT classes and the stored jobs: members left Nothing are not written and
        ''' enums are written by name.
        ''' </summary>
        Public Shared JsonSettings As New JsonSerializerSettings With {
            .NullValueHandling = NullValueHandling.Ignore,
            .ReferenceLoopHandling = ReferenceLoopHandling.Ignore,
            .Converters = New List(Of JsonConverter) From {New Converters.StringEnumConverter}}

        Public APIVersion As Integer = 2
        Public Authorization As String = ""
        Public ProxyId As String = ""
        Public ProxyName As String = ""
        ''' <summary>
        ''' Milliseconds, used as both the connect timeout and the read/write timeout of every
        ''' request.
        ''' </summary>
        Public NetworkTimeout As Integer = 90000
        Public UseSSL As Boolean = True
        Public OAuth2Authentication As Boolean
        Public OAuth2AuthorizationCode As String = ""
        Public OAuth2RefreshToken As String = ""
        Public OAuth2RobotRefreshToken As String = ""
        Public OAuth2ClientID As String = ""
        Public OAuth2ClientSecret As String = ""
        Public OAuth2UserTokens As OAuth2Tokens
        Public OAuth2RobotTokens As OAuth2Tokens
        Public RobotUser As String = ""
        Public RobotXmppJid As String = ""
        Public DumpJson As Boolean
        Public UseExtraFields As Boolean
        Public UseProxy As Boolean
        Public HttpProxy As String = ""
        Public HttpsProxy As String = ""
        Public HttpProxyUser As String = ""
        Public HttpProxyPassword As String = ""
        Public Language As String = ""
        ''' <summary>
        ''' Stamped by each RefreshXSRFToken call.
        ''' </summary>
        Public LastXSRFTime As Date = Now

        ''' <summary>
        ''' The cloud print API and the OAuth2 endpoints (registry values CloudPrintURL and OAuth2URL).
        ''' </summary>
        Public CloudPrintUrl As String = "https://www.google.com/cloudprint/"
        Public OAuth2Url As String = "https://accounts.google.com/o/oauth2/"

        ' ---- OAuth2 ----

        Public Function OAuth2GetAccessToken(ByVal AuthorizationCode As String, ByVal Robot As Boolean) As OAuth2Tokens
            ' A robot's code comes from createrobot and is redeemed with the "oob" redirect.
            Return TokenRequest("grant_type=authorization_code&code=" & Uri.EscapeDataString(AuthorizationCode) &
                                "&redirect_uri=" & If(Robot, "oob", Uri.EscapeDataString("urn:ietf:wg:oauth:2.0:oob")), "")
        End Function

        ''' <summary>
        ''' The refresh token passed in is copied into the result when the answer has none, so
        ''' callers can keep using the returned object.
        ''' </summary>
        Public Function Oauth2RefreshAccessToken(ByVal RefreshToken As String) As OAuth2Tokens
            Return TokenRequest("grant_type=refresh_token&refresh_token=" & Uri.EscapeDataString(RefreshToken), RefreshToken)
        End Function

        Private Function TokenRequest(ByVal Body As String, ByVal RefreshToken As String) As OAuth2Tokens
            ' Only the first field (grant_type=...) is traced, so the code or refresh token never
            ' reaches the trace.
            If Tracing() Then MyTrace(TraceLevel.Info, Body.Split("&"c)(0), 0)
            ' Client id and secret are appended after tracing for the same reason.
            Body &= "&client_id=" & Uri.EscapeDataString(NS(OAuth2ClientID)) & "&client_secret=" & Uri.EscapeDataString(NS(OAuth2ClientSecret))
            ' Authorize is False: the token endpoint is called without a bearer token, which also
            ' keeps Transfer from recursing into another refresh.
            Dim Reply As String = Send(OAuth2Url.TrimEnd("/"c) & "/token", "application/x-www-form-urlencoded", Encoding.UTF8.GetBytes(Body), False)
            Dim Tokens As OAuth2Tokens = JsonConvert.DeserializeObject(Of OAuth2Tokens)(Reply)
            ' An answer without an access token, such as an error JSON, becomes a GCPException
            ' carrying the raw reply.
            If String.IsNullOrEmpty(Tokens.access_token) Then Throw New GCPException("OAuth2 token request failed: " & Reply)
            ' A refresh answer need not repeat the refresh token.
            If String.IsNullOrEmpty(Tokens.refresh_token) Then Tokens.refresh_token = RefreshToken
            Tokens.IssueTime = Now
            Return Tokens
        End Function

        ''' <summary>
        ''' Creates the robot account of this proxy (RobotXmppJid, RobotUser) and returns its tokens.
        ''' </summary>
        Public Function CreateRobotAccount() As OAuth2Tokens
            ' RobotXmppJid and RobotUser are set from the reply before the code is redeemed, so
            ' they stay set even when redemption throws.
            Dim r As JObject = Request("createrobot", New String(,) {{"oauth_client_id", OAuth2ClientID}, {"proxy", ProxyId}})
            RobotXmppJid = r.Value(Of String)("xmpp_jid")
            RobotUser = r.Value(Of String)("user_email")
            Return OAuth2GetAccessToken(r.Value(Of String)("authorization_code"), True)
        End Function

        ''' <summary>
        ''' With OAuth2 the bearer token stands in for the old XSRF token: it is renewed here.
        ''' </summary>
        Public Sub RefreshXSRFToken()
            ' With no user signed in the tokens are left alone; LastXSRFTime is stamped either
            ' way.
            If OAuth2UserTokens IsNot Nothing Then OAuth2UserTokens = Oauth2RefreshAccessToken(OAuth2RefreshToken)
            LastXSRFTime = Now
        End Sub

        ' ---- printers ----

        ''' <summary>
        ''' The cloud printers registered by this proxy.
        ''' </summary>
        Public Function GetPrinterList() As List(Of GCPPrinter)
            ' Only printers of this ProxyId; a reply without printers gives an empty list.
            Return Printers(Request("list", New String(,) {{"proxy", ProxyId}}))
        End Function

        Public Function SearchPrinters(ByVal Query As String) As List(Of GCPPrinter)
            ' connection_status ALL asks for printers in any connection state.
            Return Printers(Request("search", New String(,) {{"q", Query}, {"connection_status", "ALL"}}))
        End Function

        ''' <summary>
        ''' One printer with its capabilities (CDD for Version 2) and access list. Throws
        ''' GCPException (ErrorCode 111) for an unknown printer.
        ''' </summary>
        Public Function GetPrinterInfo(ByVal PrinterId As String, ByVal Version As Integer) As GCPPrinter
            ' use_cdd is sent as true or false from Version, and an empty extra_fields is dropped
            ' by Request; taking (0) throws ArgumentOutOfRangeException if the reply lists no
            ' printer.
            Return Printers(Request("printer", New String(,) {{"printerid", PrinterId}, {"use_cdd", (Version = 2).ToString.ToLower},
                                                              {"extra_fields", If(UseExtraFields, "connectionStatus,semanticState,uiState,queuedJobsCount", "")}}))(0)
        End Function

        ''' <summary>
        ''' Turns each entry of printers into a GCPPrinter, keeping the reply's order.
        ''' </summary>
        Private Function Printers(ByVal Reply As JObject) As List(Of GCPPrinter)
            Dim List As New List(Of GCPPrinter)
            If Reply("printers") IsNot Nothing Then
                For Each p As JObject In Reply("printers")
                    List.Add(New GCPPrinter(p))
                Next
            End If
            Return List
        End Function

        Private Function PrinterFields(ByVal Printer As WindowsPrinter) As String(,)
            ' Row 0 must stay the printer name, since UpdatePrinter overwrites it with printerid;
            ' the tag key repeats and Request sends each row as its own part, so the service gets
            ' three tags.
            Return New String(,) {{"printer", Printer.Name}, {"display_name", Printer.DisplayName}, {"default_display_name", Printer.DisplayName},
                                  {"proxy", ProxyId}, {"description", Printer.Description}, {"location", Printer.Location},
                                  {"capabilities", Printer.PrinterCapabilitiesCDD.toJson}, {"use_cdd", "true"}, {"status", Printer.Status},
                                  {"tag", "type=" & Printer.Type}, {"tag", "driver=" & Printer.DriverName}, {"tag", "proxyname=" & ProxyName}}
        End Function

        ''' <summary>
        ''' Registers a local printer under this proxy and returns its cloud id.
        ''' </summary>
        Public Function RegisterPrinter(ByVal Printer As WindowsPrinter) As String
            ' The id comes from the first entry of the reply's printers array.
            Return Request("register", PrinterFields(Printer))("printers")(0).Value(Of String)("id")
        End Function

        Public Sub UpdatePrinter(ByVal Printer As WindowsPrinter)
            Dim Fields As String(,) = PrinterFields(Printer)
            ' Replaces the name row with the cloud id, so update gets the same fields as register
            ' plus the id.
            Fields(0, 0) = "printerid"
            Fields(0, 1) = Printer.Id
            Request("update", Fields)
        End Sub

        Public Sub DeletePrinter(ByVal PrinterId As String)
            Request("delete", New String(,) {{"printerid", PrinterId}})
        End Sub

        Public Sub SharePrinter(ByVal PrinterId As String, ByVal EmailAddress As String, ByVal SkipNotification As String)
            ' Every share grants role USER; an empty SkipNotification leaves that field out.
            Request("share", New String(,) {{"printerid", PrinterId}, {"scope", EmailAddress}, {"role", "USER"}, {"skip_notification", SkipNotification}})
        End Sub

        Public Sub UnSharePrinter(ByVal PrinterId As String, ByVal EmailAddress As String)
            Request("unshare", New String(,) {{"printerid", PrinterId}, {"scope", EmailAddress}})
        End Sub

        ' ---- jobs ----

        ''' <summary>
        ''' The queued jobs of a printer; none is an empty list.
        ''' </summary>
        Public Function GetPrintJobs(ByVal PrinterId As String) As List(Of Job)
            Try
                ' Only errorCode 413 becomes an empty list; any other GCPException propagates.
                Return Jobs(Request("fetch", New String(,) {{"printerid", PrinterId}}))
            Catch ex As GCPException When ex.ErrorCode = 413
                Return New List(Of Job)
            End Try
        End Function

        ''' <summary>
        ''' The jobs of a printer (all the user's jobs when PrinterId is empty) matching Query.
        ''' </summary>
        Public Function GetPrintJobs(ByVal PrinterId As String, ByVal Query As String) As List(Of Job)
            ' q is sent even when empty, since Request keeps that one empty field; an empty
            ' PrinterId is dropped, which gives all the user's jobs.
            Return Jobs(Request("jobs", New String(,) {{"printerid", PrinterId}, {"q", Query}}))
        End Function

        Public Function GetPrintJobsBySearch(ByVal Query As String) As List(Of Job)
            Return GetPrintJobs("", Query)
        End Function

        ''' <summary>
        ''' Maps each job entry onto a Job; a missing numberOfPages or fileSize becomes 0, and
        ''' missing tags an empty array.
        ''' </summary>
        Private Function Jobs(ByVal Reply As JObject) As List(Of Job)
            Dim List As New List(Of Job)
            If Reply("jobs") Is Nothing Then Return List
            For Each j As JObject In Reply("jobs")
                Dim Job As New Job
                Job.Id = j.Value(Of String)("id")
                Job.PrinterId = NS(j.Value(Of String)("printerid"))
                Job.PrinterName = NS(j.Value(Of String)("printerName"))
                Job.PrinterType = NS(j.Value(Of String)("printerType"))
                Job.Title = NS(j.Value(Of String)("title"))
                Job.SetDocType(NS(j.Value(Of String)("contentType")))
                Job.FileUrl = NS(j.Value(Of String)("fileUrl"))
                Job.TicketUrl = NS(j.Value(Of String)("ticketUrl"))
                Job.CreateTime = NS(j.Value(Of String)("createTime"))
                Job.UpdateTime = NS(j.Value(Of String)("updateTime"))
                Job.OwnerId = NS(j.Value(Of String)("ownerId"))
                Job.Message = NS(j.Value(Of String)("message"))
                Job.ErrorCode = NS(j.Value(Of String)("errorCode"))
                Job.PageCount = If(j.Value(Of Integer?)("numberOfPages"), 0)
                Job.FileSize = If(j.Value(Of Integer?)("fileSize"), 0)
                Job.Tags = If(j("tags") Is Nothing, {}, j("tags").Values(Of String).ToArray)
                Job.Status = NS(j.Value(Of String)("status"))
                ' semanticState is converted only when present; otherwise the field keeps its
                ' default.
                If j("semanticState") IsNot Nothing Then Job.SemanticState = j("semanticState").ToObject(Of DeviceDescription.PrintJobState)()
                List.Add(Job)
            Next
            Return List
        End Function

        ''' <summary>
        ''' Downloads the job's data file into FileDirectory, named by the job id.
        ''' </summary>
        Public Sub GetJobDataFile(ByVal Printer As WindowsPrinter, ByVal Job As Job)
            If Tracing() Then MyTrace(TraceLevel.Info, Printer.Name & ";" & Job.Id, 0)
            ' The extension is the DocType name in lower case, or dat when unset: id 1a-2b with
            ' DocType PDF is saved as 1a2b.pdf.
            Dim Ext As String = If(Job.DocType = Job.DocumentTypes.NOTSET, "dat", Job.DocType.ToString.ToLower)
            Job.FilePath = Main.FileDirectory & Job.Id.Replace("-", "") & "." & Ext
            Dim Data As Byte() = Download(Job.FileUrl)
            ' An existing file of that name is overwritten; FileSize then becomes the downloaded
            ' length, not the value the service listed.
            File.WriteAllBytes(Job.FilePath, Data)
            Job.FileSize = Data.Length
        End Sub

        ''' <summary>
        ''' Downloads the job's ticket (a CJT for version 2 printers) beside its data file.
        ''' </summary>
        Public Sub GetJobTicket(ByVal Job As Job)
            Job.TicketPath = Main.FileDirectory & Job.Id.Replace("-", "") & ".ticket"
            ' use_cjt is joined with & when TicketUrl already has a query, else with ?:
            ' ticket?jobid=5 becomes ticket?jobid=5&use_cjt=true for a version 2 job.
            File.WriteAllBytes(Job.TicketPath, Download(Job.TicketUrl & If(Job.TicketUrl.Contains("?"), "&", "?") & "use_cjt=" & (Job.GcpVersion = 2).ToString.ToLower))
        End Sub

        Public Function DeserailizeCJT(ByVal Json As String) As DeviceDescription.CloudJobTicket
            ' Reads with the same settings SubmitJob writes tickets with.
            Return JsonConvert.DeserializeObject(Of DeviceDescription.CloudJobTicket)(Json, JsonSettings)
        End Function

        ''' <summary>
        ''' Reports a job's state: StatusCode 0 for its current JobStatus, 1 cancelled, 2 failed.
        ''' </summary>
        Public Sub SendControl(ByVal Job As Job, ByVal StatusCode As Integer, ByVal Message As String, ByVal LogicalPages As Integer, ByVal PhysicalPages As Integer, ByVal GcpVersion As Integer)
            Dim Status As Job.JobStatusType = Job.JobStatus
            ' Any nonzero code reports ERROR whatever JobStatus holds; the page count sent is
            ' PhysicalPages.
            If StatusCode <> 0 Then Status = Job.JobStatusType.ERROR
            SendControl(Job.Id, Status, StatusCode, Message, GcpVersion, PhysicalPages)
        End Sub

        Public Sub SendControl(ByVal JobId As String, ByVal Status As Job.JobStatusType, ByVal Code As Integer, ByVal Message As String, ByVal GcpVersion As Integer, Optional ByVal Pages As Integer = 0)
            If Tracing() Then MyTrace(TraceLevel.Info, JobId & ";" & Status.ToString & ";" & Code.ToString & ";" & Message, 0)
            ' Version 2 printers get a semantic state diff as JSON; others get the older status,
            ' code, message and numberOfPages fields.
            If GcpVersion = 2 Then
                Request("control", New String(,) {{"jobid", JobId}, {"semantic_state_diff", New DeviceDescription.PrintJobStateDiff(Status, Code, NS(Message), Pages).toJson}})
            Else
                Request("control", New String(,) {{"jobid", JobId}, {"status", Status.ToString}, {"code", Code.ToString}, {"message", NS(Message)}, {"numberOfPages", Pages.ToString}})
            End If
        End Sub

        Public Sub DeleteJob(ByVal JobId As String)
            Request("deletejob", New String(,) {{"jobid", JobId}})
        End Sub

        ''' <summary>
        ''' Submits a job's file (or, for URL documents, its FileUrl) with its ticket and tags; the
        ''' job takes the id, status and times the service gives it.
        ''' </summary>
        Public Sub SubmitJob(ByVal Printer As GCPPrinter, ByVal Job As Job)
            If Tracing() Then MyTrace(TraceLevel.Info, Printer.Id & ";" & Job.Title, 0)
            ' Fields is a flat list of name, value, name, value, turned into rows by ToPairs;
            ' names may repeat, as tag does.
            Dim Fields As New List(Of String) From {"printerid", Printer.Id, "title", Job.Title}
            ' A cloud ticket wins over Capabilities; with neither, no ticket field is sent.
            If Job.CloudTicket IsNot Nothing Then
                Fields.AddRange({"ticket", JsonConvert.SerializeObject(Job.CloudTicket, JsonSettings)})
            ElseIf Job.Capabilities IsNot Nothing Then
                Fields.AddRange({"capabilities", Job.Capabilities.Json})
            End If
            For Each Tag As String In If(Job.Tags, {})
                Fields.AddRange({"tag", Tag})
            Next
            ' An HTML rendition, when there is one, is uploaded instead of FilePath.
            Dim FileName As String = If(String.IsNullOrEmpty(Job.HtmlFilePath), Job.FilePath, Job.HtmlFilePath)
            ' With no file, or ContentType url in any case, FileUrl is sent as the content and
            ' nothing is uploaded.
            If String.IsNullOrEmpty(FileName) OrElse Job.ContentType = "url" Then
                Fields.AddRange({"contentType", "url", "content", Job.FileUrl})
                FileName = ""
            Else
                Fields.AddRange({"contentType", Job.ContentType})
            End If
            Dim Reply As JObject = Request("submit", ToPairs(Fields), FileName)
            ' The reply's single job is wrapped as a jobs array so Jobs can parse it the same way
            ' as a listing.
            Dim Submitted As Job = Jobs(New JObject From {{"jobs", New JArray(Reply("job"))}})(0)
            Job.Id = Submitted.Id
            Job.PrinterId = Printer.Id
            Job.Status = Submitted.Status
            Job.CreateTime = Submitted.CreateTime
            Job.UpdateTime = Submitted.UpdateTime
            Job.OwnerId = Submitted.OwnerId
        End Sub

        Private Shared Function ToPairs(ByVal List As List(Of String)) As String(,)
            ' Example: 6 items give 3 rows of 2; with an odd count the last item has no partner
            ' and is left out, and an empty list gives zero rows.
            Dim Pairs(List.Count \ 2 - 1, 1) As String
            For i As Integer = 0 To List.Count \ 2 - 1
                Pairs(i, 0) = List(2 * i)
                Pairs(i, 1) = List(2 * i + 1)
            Next
            Return Pairs
        End Function

        ' ---- HTTP ----

        ''' <summary>
        ''' Posts the fields (and a file as "content") to the API method as multipart/form-data and
        ''' returns the answer; one with success false throws GCPException with its errorCode.
        ''' </summary>
        Private Function Request(ByVal Method As String, ByVal Fields As String(,), Optional ByVal FileName As String = "") As JObject
            If Tracing() Then MyTrace(TraceLevel.Verbose, Method, 0)
            ' A fresh boundary for each request, so it cannot collide with a boundary from an
            ' earlier body.
            Dim Boundary As String = "----" & Guid.NewGuid.ToString("N")
            Dim Body As New MemoryStream
            Dim Write = Sub(s As String)
                            Dim b = Encoding.UTF8.GetBytes(s)
                            Body.Write(b, 0, b.Length)
                        End Sub
            For i As Integer = 0 To Fields.GetUpperBound(0)
                ' Empty values are left out, except q, which is always sent.
                If String.IsNullOrEmpty(Fields(i, 1)) AndAlso Fields(i, 0) <> "q" Then Continue For
                Write("--" & Boundary & vbCrLf & "Content-Disposition: form-data; name=""" & Fields(i, 0) & """" & vbCrLf & vbCrLf & Fields(i, 1) & vbCrLf)
            Next
            If Not String.IsNullOrEmpty(FileName) Then
                ' The file goes as the part named content, with its bare file name and a generic
                ' binary type.
                Write("--" & Boundary & vbCrLf & "Content-Disposition: form-data; name=""content""; filename=""" & Path.GetFileName(FileName) & """" & vbCrLf &
                      "Content-Type: application/octet-stream" & vbCrLf & vbCrLf)
                Dim Data = File.ReadAllBytes(FileName)
                Body.Write(Data, 0, Data.Length)
                Write(vbCrLf)
            End If
            ' The closing boundary ends with --, which marks the end of the multipart body.
            Write("--" & Boundary & "--" & vbCrLf)
            Dim Reply As String = Send(CloudPrintUrl.TrimEnd("/"c) & "/" & Method, "multipart/form-data; boundary=" & Boundary, Body.ToArray, True)
            If DumpJson Then MyTrace(TraceLevel.Info, Method & ":" & Reply, 0)
            Dim Result As JObject = JObject.Parse(Reply)
            ' A reply without success gives Nothing, which the If treats as not true, so it
            ' passes; only an explicit false throws, with ErrorCode 0 when errorCode is absent.
            If Result.Value(Of Boolean?)("success") = False Then
                Throw New GCPException(NS(Result.Value(Of String)("message")), If(Result.Value(Of Integer?)("errorCode"), 0))
            End If
            Return Result
        End Function

        Private Function Download(ByVal Url As String) As Byte()
            ' Downloads carry the bearer token and, having no body, go as GET.
            Return Transfer(Url, Nothing, Nothing, True)
        End Function

        Private Function Send(ByVal Url As String, ByVal ContentType As String, ByVal Body As Byte(), ByVal Authorize As Boolean) As String
            ' Replies are decoded as UTF-8 whatever charset the server names.
            Return Encoding.UTF8.GetString(Transfer(Url, ContentType, Body, Authorize))
        End Function

        ''' <summary>
        ''' One HTTP request (POST when there is a body) through the configured proxy, with the
        ''' user's bearer token (renewed first when expired). A 403 answer raises Error403.
        ''' </summary>
        Private Function Transfer(ByVal Url As String, ByVal ContentType As String, ByVal Body As Byte(), ByVal Authorize As Boolean) As Byte()
            ' Each call builds a new request and reads the proxy and language fields afresh, so
            ' changes apply from the next call.
            Dim Req As HttpWebRequest = CType(WebRequest.Create(Url), HttpWebRequest)
            Req.Timeout = NetworkTimeout
            Req.ReadWriteTimeout = NetworkTimeout
            Req.UserAgent = Main.UserAgent
            Req.Headers.Add("X-CloudPrint-Proxy", NS(ProxyName))
            If Not String.IsNullOrEmpty(Language) Then Req.Headers.Add(HttpRequestHeader.AcceptLanguage, Language)
            If UseProxy Then
                ' An https URL uses HttpsProxy when set, otherwise HttpProxy; with both empty the
                ' system default proxy stays.
                Dim ProxyUrl As String = If(Url.StartsWith("https") AndAlso Not String.IsNullOrEmpty(HttpsProxy), HttpsProxy, HttpProxy)
                If Not String.IsNullOrEmpty(ProxyUrl) Then
                    Req.Proxy = New WebProxy(ProxyUrl)
                    If Not String.IsNullOrEmpty(HttpProxyUser) Then Req.Proxy.Credentials = New NetworkCredential(HttpProxyUser, HttpProxyPassword)
                End If
            End If
            If Authorize Then
                If OAuth2UserTokens Is Nothing Then Throw New GCPException("Not signed in to Google Cloud Print.")
                ' Renewal happens before the header is added, so each authorized call carries a
                ' token with more than a minute left; a failing refresh throws before anything is
                ' sent.
                If OAuth2UserTokens.IsExpired Then OAuth2UserTokens = Oauth2RefreshAccessToken(OAuth2RefreshToken)
                Req.Headers.Add(HttpRequestHeader.Authorization, "Bearer " & OAuth2UserTokens.access_token)
            End If
            Try
                If Body IsNot Nothing Then
                    Req.Method = "POST"
                    Req.ContentType = ContentType
                    Req.ContentLength = Body.Length
                    Using s As Stream = Req.GetRequestStream
                        s.Write(Body, 0, Body.Length)
                    End Using
                End If
                Using Resp As WebResponse = Req.GetResponse, s As Stream = Resp.GetResponseStream, m As New MemoryStream
                    s.CopyTo(m)
                    Return m.ToArray
                End Using
            Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse
                ' Only errors with an HTTP answer are caught here; timeouts and connection
                ' failures propagate as plain WebException.
                Dim Status As HttpStatusCode = CType(ex.Response, HttpWebResponse).StatusCode
                Dim Text As String = ""
                Using r As New StreamReader(ex.Response.GetResponseStream)
                    Text = r.ReadToEnd
                End Using
                ' The caller still gets the GCPException afterwards, with the numeric status, such
                ' as 403, as its ErrorCode.
                If Status = HttpStatusCode.Forbidden Then RaiseEvent Error403()
                Throw New GCPException(CInt(Status).ToString & " " & ex.Message & " " & Text, CInt(Status), ex)
            End Try
        End Function

    End Class

End Namespace
