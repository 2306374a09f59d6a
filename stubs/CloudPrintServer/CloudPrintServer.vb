' Stand-in for the outside hosts of the Cloud Print Service, all on 127.0.0.1: the cloud print HTTP
' API (/cloudprint/...), its OAuth2 sign-in (/o/oauth2/auth shows a code, /o/oauth2/token gives
' tokens for any code or a known refresh token), its XMPP push notification server, the vendor's
' web services (<WebServicesURL>Method, e.g. /ws1/CheckVersion) and an SMTP server (a sink).
' Printers, jobs, tickets, job files, tokens, reports and mails are kept in the data folder.
'   mono CloudPrintServer.exe <http port> <xmpp port> <smtp port> <data folder>
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Xml.Linq
Imports Newtonsoft.Json.Linq

''' <summary>
''' Serves local HTTP, XMPP and SMTP endpoints from one process, keeping printers, jobs, codes and
''' tokens in the JObject St, which handlers change under Lock and which Save writes to state.json
''' after each token grant and each API call. Main loads or creates that state, starts a background
''' accept thread per TCP port through Listen, then hands each HTTP request to Handle on the thread
''' pool. Handle routes by path to Token, Api, the download branch or WebService. Api's submit,
''' delete and control call Push, which writes to the XMPP channels that XmppSession put in Channels
''' after a subscribe iq.
''' </summary>
Module CloudPrintServer
    Const DefaultUser As String = "user@localhost"
    Dim Data, BaseUrl As String
    Dim St As JObject
    ReadOnly Lock As New Object
    ReadOnly Channels As New List(Of XmppChannel)

    Sub Main(ByVal args() As String)
        If args.Length < 4 Then
            Console.WriteLine("CloudPrintServer <http port> <xmpp port> <smtp port> <data folder>")
            Environment.Exit(2)
        End If
        Data = Path.GetFullPath(args(3))
        For Each d In {"files", "tickets", "mail", "webservices"}
            Directory.CreateDirectory(Path.Combine(Data, d))
        Next
        St = If(File.Exists(Path.Combine(Data, "state.json")), JObject.Parse(File.ReadAllText(Path.Combine(Data, "state.json"))), New JObject)
        For Each k In {"printers", "jobs"}
            If St(k) Is Nothing Then St(k) = New JArray
        Next
        For Each k In {"tokens", "refresh", "codes", "robots"}
            If St(k) Is Nothing Then St(k) = New JObject
        Next
        BaseUrl = "http://127.0.0.1:" & args(0)
        Listen(CInt(args(1)), AddressOf XmppSession)
        Listen(CInt(args(2)), AddressOf SmtpSession)
        Dim http As New HttpListener
        http.Prefixes.Add(BaseUrl & "/")
        http.Start()
        Console.WriteLine("listening on " & BaseUrl & ", xmpp " & args(1) & ", smtp " & args(2) & ", data " & Data)
        Do
            Dim ctx = http.GetContext()
            ThreadPool.QueueUserWorkItem(Sub() Handle(ctx))
        Loop
    End Sub

    Sub Listen(ByVal Port As Integer, ByVal Session As Action(Of TcpClient))
        Dim l As New TcpListener(IPAddress.Loopback, Port)
        l.Start()
        Dim t As New Thread(Sub()
                                Do
                                    Dim c = l.AcceptTcpClient()
                                    Dim w As New Thread(Sub()
                                                            Try
                                                                Session(c)
                                                            Catch ex As Exception
                                                            End Try
                                                            c.Close()
                                                        End Sub)
                                    w.IsBackground = True
                                    w.Start()
                                Loop
                            End Sub)
        t.IsBackground = True
        t.Start()
    End Sub

    Sub Save()
        File.WriteAllText(Path.Combine(Data, "state.json"), St.ToString)
    End Sub

    Function Stamp() As String
        Return CLng((DateTime.UtcNow - New DateTime(1970, 1, 1)).TotalMilliseconds).ToString
    End Function

    ' ---- HTTP ----

    Class Request
        Public Fields As New Dictionary(Of String, List(Of String))
        Public Files As New Dictionary(Of String, Byte())
        Public FileNames As New Dictionary(Of String, String)
        Function F(ByVal Name As String) As String
            Return If(Fields.ContainsKey(Name), Fields(Name)(0), "")
        End Function
        Function All(ByVal Name As String) As List(Of String)
            Return If(Fields.ContainsKey(Name), Fields(Name), New List(Of String))
        End Function
        Sub Add(ByVal Name As String, ByVal Value As String)
            If Not Fields.ContainsKey(Name) Then Fields(Name) = New List(Of String)
            Fields(Name).Add(Value)
        End Sub
    End Class

    Function ReadRequest(ByVal r As HttpListenerRequest) As Request
        Dim q As New Request
        For Each k As String In r.QueryString.AllKeys
            If k IsNot Nothing Then
                For Each v In r.QueryString.GetValues(k)
                    q.Add(k, v)
                Next
            End If
        Next
        Dim body As Byte()
        Using ms As New MemoryStream
            r.InputStream.CopyTo(ms)
            body = ms.ToArray
        End Using
        Dim ct As String = If(r.ContentType, "")
        Dim latin = Encoding.GetEncoding(28591)
        If ct.StartsWith("multipart/form-data") Then
            Dim boundary = "--" & ct.Substring(ct.IndexOf("boundary=") + 9).Trim(""""c)
            For Each part In latin.GetString(body).Split({boundary}, StringSplitOptions.None)
                Dim h = part.IndexOf(vbCrLf & vbCrLf)
                If h < 0 Then Continue For
                Dim head = part.Substring(0, h)
                Dim content = part.Substring(h + 4)
                If content.EndsWith(vbCrLf) Then content = content.Substring(0, content.Length - 2)
                Dim name = RegularExpressions.Regex.Match(head, "name=""([^""]*)""").Groups(1).Value
                Dim fname = RegularExpressions.Regex.Match(head, "filename=""([^""]*)""")
                If fname.Success Then
                    q.Files(name) = latin.GetBytes(content)
                    q.FileNames(name) = fname.Groups(1).Value
                Else
                    q.Add(name, Encoding.UTF8.GetString(latin.GetBytes(content)))
                End If
            Next
        ElseIf body.Length > 0 Then
            Dim form = Web.HttpUtility.ParseQueryString(Encoding.UTF8.GetString(body))
            For Each k As String In form.AllKeys
                If k IsNot Nothing Then
                    For Each v In form.GetValues(k)
                        q.Add(k, v)
                    Next
                End If
            Next
        End If
        Return q
    End Function

    Sub Reply(ByVal ctx As HttpListenerContext, ByVal Status As Integer, ByVal ContentType As String, ByVal Body As Byte())
        ctx.Response.StatusCode = Status
        ctx.Response.ContentType = ContentType
        ctx.Response.ContentLength64 = Body.Length
        ctx.Response.OutputStream.Write(Body, 0, Body.Length)
        ctx.Response.Close()
    End Sub

    Sub Reply(ByVal ctx As HttpListenerContext, ByVal Status As Integer, ByVal Text As String, Optional ByVal ContentType As String = "application/json; charset=utf-8")
        Reply(ctx, Status, ContentType, Encoding.UTF8.GetBytes(Text))
    End Sub

    Sub Handle(ByVal ctx As HttpListenerContext)
        Try
            Dim p = ctx.Request.Url.AbsolutePath
            Dim q = ReadRequest(ctx.Request)
            Dim method = p.Substring(p.LastIndexOf("/"c) + 1)
            ' Unlike Google's consent page, no sign-in, client or redirect check takes place here;
            ' the code is issued at once for the login_hint, or for DefaultUser when there is
            ' none.
            If p.StartsWith("/o/oauth2/") AndAlso p.EndsWith("/auth") Then
                Dim code = "4/" & Guid.NewGuid.ToString("N")
                SyncLock Lock
                    St("codes")(code) = If(q.F("login_hint") = "", DefaultUser, q.F("login_hint"))
                    Save()
                End SyncLock
                Reply(ctx, 200, "<html><head><title>Success code=" & code & "</title></head><body>Copy this code to the application: <input id=""code"" value=""" & code & """ readonly></body></html>", "text/html; charset=utf-8")
            ElseIf p = "/o/oauth2/token" Then
                Dim t = Token(q)
                Reply(ctx, If(t("error") Is Nothing, 200, 400), t.ToString)
            ElseIf p.StartsWith("/cloudprint/") Then
                Dim auth As String = If(ctx.Request.Headers("Authorization"), "")
                Dim user As String = Nothing
                SyncLock Lock
                    If auth.Contains(" ") Then user = St("tokens").Value(Of String)(auth.Substring(auth.IndexOf(" ") + 1))
                End SyncLock
                If user Is Nothing Then
                    Reply(ctx, 403, "<html><body>Error 403 (Forbidden)</body></html>", "text/html")
                ElseIf method = "download" Then
                    Dim j = FindJob(q.F("id"))
                    If j Is Nothing OrElse Not File.Exists(Path.Combine(Data, "files", j.Value(Of String)("id"))) Then
                        Reply(ctx, 404, "not found", "text/plain")
                    Else
                        Reply(ctx, 200, j.Value(Of String)("contentType"), File.ReadAllBytes(Path.Combine(Data, "files", j.Value(Of String)("id"))))
                    End If
                Else
                    Dim r As JObject
                    SyncLock Lock
                        r = Api(method, q, user)
                        Save()
                    End SyncLock
                    Reply(ctx, 200, r.ToString)
                End If
            Else
                Reply(ctx, 200, WebService(method, q), "text/plain; charset=utf-8")
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
            Try
                Reply(ctx, 500, ex.Message, "text/plain")
            Catch
            End Try
        End Try
    End Sub

    ' ---- OAuth2 ----

    Function Token(ByVal q As Request) As JObject
        SyncLock Lock
            Dim email As String, refresh As String
            ' Unlike an OAuth2 token endpoint, client_id, client_secret and redirect_uri are never
            ' checked here, and the refresh grant returns the same refresh token it was given.
            If q.F("grant_type") = "refresh_token" Then
                refresh = q.F("refresh_token")
                email = St("refresh").Value(Of String)(refresh)
                If email Is Nothing Then Return New JObject From {{"error", "invalid_grant"}}
            Else
                email = If(St("codes").Value(Of String)(q.F("code")), DefaultUser)
                CType(St("codes"), JObject).Remove(q.F("code"))
                refresh = "1/" & Guid.NewGuid.ToString("N")
                St("refresh")(refresh) = email
            End If
            ' expires_in is always 3600, yet entries in St("tokens") are never removed or aged, so
            ' unlike Google's tokens an access token stays valid here for as long as the state
            ' file lasts.
            Dim access = "ya29." & Guid.NewGuid.ToString("N")
            St("tokens")(access) = email
            Save()
            Return New JObject From {{"access_token", access}, {"token_type", "Bearer"}, {"expires_in", 3600}, {"refresh_token", refresh}}
        End SyncLock
    End Function

    ' A robot account acts for the user who created it.
    Function Owner(ByVal Email As String) As String
        Return If(St("robots").Value(Of String)(Email), Email)
    End Function

    ' ---- cloud print API ----

    Function Fail(ByVal Code As Integer, ByVal Message As String) As JObject
        Return New JObject From {{"success", False}, {"errorCode", Code}, {"message", Message}}
    End Function

    Function Ok(ByVal Message As String) As JObject
        Return New JObject From {{"success", True}, {"message", Message}}
    End Function

    Function Printers() As IEnumerable(Of JObject)
        Return St("printers").Cast(Of JObject)()
    End Function

    Function Jobs() As IEnumerable(Of JObject)
        Return St("jobs").Cast(Of JObject)()
    End Function

    Function FindJob(ByVal Id As String) As JObject
        SyncLock Lock
            Return Jobs.FirstOrDefault(Function(j) j.Value(Of String)("id") = Id)
        End SyncLock
    End Function

    Function Visible(ByVal p As JObject, ByVal User As String) As Boolean
        Return p.Value(Of String)("ownerId") = Owner(User) OrElse p("access").Any(Function(a) a.Value(Of String)("scope") = Owner(User))
    End Function

    Function Find(ByVal Id As String, ByVal User As String) As JObject
        Return Printers.FirstOrDefault(Function(p) p.Value(Of String)("id") = Id AndAlso Visible(p, User))
    End Function

    ' The printer as the API returns it; the stored capabilities text is sent as JSON.
    Function Out(ByVal p As JObject, ByVal Full As Boolean, ByVal User As String) As JObject
        Dim o = CType(p.DeepClone, JObject)
        o.Remove("capabilities")
        If p.Value(Of String)("ownerId") = Owner(User) Then o("tags").Value(Of JArray).Add("^own")
        If Full Then
            Dim caps = p.Value(Of String)("capabilities")
            If Not String.IsNullOrEmpty(caps) Then o("capabilities") = JToken.Parse(caps)
        Else
            o.Remove("access")
        End If
        o("queuedJobsCount") = Jobs.Where(Function(j) j.Value(Of String)("printerid") = p.Value(Of String)("id") AndAlso j.Value(Of String)("status") = "QUEUED").Count
        Return o
    End Function

    Sub SetPrinterFields(ByVal p As JObject, ByVal q As Request)
        For Each f In {"name:printer", "displayName:display_name", "defaultDisplayName:default_display_name", "description:description", "location:location", "status:status", "capabilities:capabilities", "type:type"}
            Dim k = f.Split(":"c)
            If q.Fields.ContainsKey(k(1)) Then p(k(0)) = q.F(k(1))
        Next
        If q.Fields.ContainsKey("use_cdd") Then p("gcpVersion") = If(q.F("use_cdd") = "true", "2.0", "1.0")
        If q.Fields.ContainsKey("tag") Then p("tags") = New JArray(q.All("tag"))
        If q.Files.ContainsKey("capabilities") Then p("capabilities") = Encoding.UTF8.GetString(q.Files("capabilities"))
        p("updateTime") = Stamp()
    End Sub

    Function Api(ByVal Method As String, ByVal q As Request, ByVal User As String) As JObject
        Dim r As JObject = Ok("")
        Select Case Method
            Case "register"
                Dim p As New JObject From {{"id", Guid.NewGuid.ToString}, {"proxy", q.F("proxy")}, {"type", "GOOGLE"}, {"connectionStatus", "ONLINE"},
                    {"gcpVersion", "1.0"}, {"ownerId", Owner(User)}, {"ownerName", Owner(User)}, {"tags", New JArray}, {"createTime", Stamp()},
                    {"quotaEnabled", False}, {"dailyQuota", 0},
                    {"access", New JArray(New JObject From {{"scope", Owner(User)}, {"email", Owner(User)}, {"name", Owner(User)}, {"role", "OWNER"}, {"type", "USER"}})}}
                SetPrinterFields(p, q)
                If p("displayName") Is Nothing Then p("displayName") = p("name")
                St("printers").Value(Of JArray).Add(p)
                r = Ok("Printer registered.")
                r("printers") = New JArray(Out(p, False, User))
            Case "list", "search"
                Dim text = q.F("q").ToLower
                r("printers") = New JArray(Printers.Where(Function(p) Visible(p, User) AndAlso
                                    If(Method = "list", p.Value(Of String)("proxy") = q.F("proxy"),
                                       (p.Value(Of String)("name") & " " & p.Value(Of String)("displayName") & " " & p.Value(Of String)("description") & " " & String.Join(" ", p("tags"))).ToLower.Contains(text))).
                                    Select(Function(p) Out(p, False, User)))
            Case "printer", "update", "delete", "fetch", "share", "unshare", "submit"
                Dim p = Find(q.F("printerid"), User)
                If p Is Nothing Then Return Fail(111, "Printer " & q.F("printerid") & " not found.")
                Dim id = p.Value(Of String)("id")
                Select Case Method
                    Case "printer"
                        r("printers") = New JArray(Out(p, True, User))
                    Case "update"
                        SetPrinterFields(p, q)
                        r = Ok("Printer updated.")
                    Case "delete"
                        p.Remove()
                        For Each j In Jobs.Where(Function(x) x.Value(Of String)("printerid") = id).ToList
                            DeleteJob(j)
                        Next
                        Push(p, id & "/delete")
                        r = Ok("Printer deleted.")
                    Case "fetch"
                        Dim queued = Jobs.Where(Function(j) j.Value(Of String)("printerid") = id AndAlso j.Value(Of String)("status") = "QUEUED").ToList
                        If queued.Count = 0 Then Return Fail(413, "No print job available on specified printer.")
                        r("jobs") = New JArray(queued)
                    Case "share"
                        If p.Value(Of String)("ownerId") <> Owner(User) Then Return Fail(8, "User is not authorized.")
                        p("access").Where(Function(a) a.Value(Of String)("scope") = q.F("scope")).ToList.ForEach(Sub(a) a.Remove())
                        p("access").Value(Of JArray).Add(New JObject From {{"scope", q.F("scope")}, {"email", q.F("scope")}, {"name", q.F("scope")}, {"role", If(q.F("role") = "", "USER", q.F("role"))}, {"type", "USER"}})
                        r = Ok("Printer shared.")
                    Case "unshare"
                        If p.Value(Of String)("ownerId") <> Owner(User) Then Return Fail(8, "User is not authorized.")
                        p("access").Where(Function(a) a.Value(Of String)("scope") = q.F("scope") AndAlso a.Value(Of String)("role") <> "OWNER").ToList.ForEach(Sub(a) a.Remove())
                        r = Ok("Printer unshared.")
                    Case "submit"
                        Dim jobid = Guid.NewGuid.ToString
                        Dim content As Byte() = If(q.Files.ContainsKey("content"), q.Files("content"), Encoding.UTF8.GetBytes(q.F("content")))
                        File.WriteAllBytes(Path.Combine(Data, "files", jobid), content)
                        File.WriteAllText(Path.Combine(Data, "tickets", jobid), If(q.F("ticket") <> "", q.F("ticket"), q.F("capabilities")))
                        Dim title = q.F("title")
                        If title = "" AndAlso q.FileNames.ContainsKey("content") Then title = q.FileNames("content")
                        Dim j As New JObject From {{"id", jobid}, {"printerid", id}, {"printerName", p.Value(Of String)("displayName")}, {"printerType", p.Value(Of String)("type")},
                            {"title", title}, {"contentType", If(q.F("contentType") = "", "application/pdf", q.F("contentType"))},
                            {"fileUrl", BaseUrl & "/cloudprint/download?id=" & jobid}, {"ticketUrl", BaseUrl & "/cloudprint/ticket?jobid=" & jobid},
                            {"createTime", Stamp()}, {"updateTime", Stamp()}, {"status", "QUEUED"}, {"ownerId", Owner(User)}, {"tags", New JArray(q.All("tag"))},
                            {"message", ""}, {"numberOfPages", 0}, {"fileSize", content.Length},
                            {"semanticState", New JObject From {{"version", "1.0"}, {"state", New JObject From {{"type", "QUEUED"}}}}}}
                        St("jobs").Value(Of JArray).Add(j)
                        Push(p, id)
                        r = Ok("Print job added.")
                        r("job") = j
                End Select
            Case "ticket", "control", "deletejob"
                Dim j = Jobs.FirstOrDefault(Function(x) x.Value(Of String)("id") = q.F("jobid"))
                If j Is Nothing OrElse Find(j.Value(Of String)("printerid"), User) Is Nothing Then Return Fail(413, "Job " & q.F("jobid") & " not found.")
                Select Case Method
                    Case "ticket"
                        Dim t = File.ReadAllText(Path.Combine(Data, "tickets", j.Value(Of String)("id")))
                        Return If(t.StartsWith("{"), JObject.Parse(t), New JObject)
                    Case "control"
                        If q.F("semantic_state_diff") <> "" Then
                            Dim diff = JObject.Parse(q.F("semantic_state_diff"))
                            Dim type = diff.SelectToken("state.type")?.ToString
                            j("semanticState")("state") = diff("state")
                            j("status") = If(type = "ABORTED", "ERROR", If(type = "STOPPED", "HELD", type))
                            If diff("pages_printed") IsNot Nothing Then j("numberOfPages") = diff("pages_printed")
                        Else
                            j("status") = q.F("status")
                            If q.F("numberOfPages") <> "" Then j("numberOfPages") = CInt(q.F("numberOfPages"))
                        End If
                        If j.Value(Of String)("status") = "QUEUED" Then Push(Find(j.Value(Of String)("printerid"), User), j.Value(Of String)("printerid"))
                        j("errorCode") = q.F("code")
                        j("message") = q.F("message")
                        j("updateTime") = Stamp()
                        r = Ok("Print job updated successfully.")
                        r("job") = j
                    Case "deletejob"
                        DeleteJob(j)
                        r = Ok("Print job deleted successfully.")
                End Select
            Case "jobs"
                Dim text = q.F("q").ToLower
                r("jobs") = New JArray(Jobs.Where(Function(j) (q.F("printerid") = "" OrElse j.Value(Of String)("printerid") = q.F("printerid")) AndAlso
                                           (j.Value(Of String)("ownerId") = Owner(User) OrElse Find(j.Value(Of String)("printerid"), User) IsNot Nothing) AndAlso
                                           (j.Value(Of String)("title") & " " & String.Join(" ", j("tags"))).ToLower.Contains(text)).
                                        OrderByDescending(Function(j) CLng(j.Value(Of String)("createTime"))))
            Case "createrobot"
                Dim robot = q.F("proxy") & "-" & Guid.NewGuid.ToString("N").Substring(0, 12) & "@cloudprint.robot.localhost"
                Dim code = "4/robot" & Guid.NewGuid.ToString("N")
                St("codes")(code) = robot
                St("robots")(robot) = Owner(User)
                r("xmpp_jid") = robot
                r("user_email") = robot
                r("authorization_code") = code
                r("confirmation_page_url") = BaseUrl & "/cloudprint/robot"
            Case Else
                Return Fail(400, "Unknown method " & Method)
        End Select
        Return r
    End Function

    Sub DeleteJob(ByVal j As JObject)
        For Each d In {"files", "tickets"}
            File.Delete(Path.Combine(Data, d, j.Value(Of String)("id")))
        Next
        j.Remove()
    End Sub

    ' ---- vendor web services ----

    Function WebService(ByVal Method As String, ByVal q As Request) As String
        Dim fields = String.Join(vbLf, q.Fields.Select(Function(f) f.Key & "=" & String.Join(";", f.Value)))
        Dim folder = Path.Combine(Data, "webservices")
        Select Case Method
            Case "CheckVersion"
                ' updateseq;download url;message, from the data folder (no newer version by default)
                Dim v = Path.Combine(Data, "version.txt")
                Return If(File.Exists(v), File.ReadAllText(v).Trim, "0;;")
            Case "ReportError", "UninstallReasons"
                SyncLock Lock
                    File.AppendAllText(Path.Combine(folder, Method & ".txt"), DateTime.UtcNow.ToString("u") & vbLf & fields & vbLf & vbLf)
                End SyncLock
                Return "OK"
            Case "UploadFile"
                For Each f In q.Files
                    File.WriteAllBytes(Path.Combine(folder, Stamp() & "-" & q.F("proxyid") & "-" & Path.GetFileName(q.FileNames(f.Key))), f.Value)
                Next
                Return "OK"
            Case "CheckLicense", "TransferLicense"
                Return "REFUSED;The licence server grants no licence."
        End Select
        Return "ERROR;Unknown method"
    End Function

    ' ---- SMTP sink ----

    Sub SmtpSession(ByVal c As TcpClient)
        Dim s = c.GetStream
        Dim rd As New StreamReader(s, Encoding.UTF8)
        Dim wr As New StreamWriter(s, New UTF8Encoding(False)) With {.AutoFlush = True, .NewLine = vbCrLf}
        wr.WriteLine("220 127.0.0.1 SMTP sink")
        Dim env As New StringBuilder
        Do
            Dim line = rd.ReadLine()
            If line Is Nothing Then Exit Do
            Dim cmd = line.ToUpper
            If cmd.StartsWith("QUIT") Then
                wr.WriteLine("221 Bye")
                Exit Do
            ElseIf cmd.StartsWith("MAIL") OrElse cmd.StartsWith("RCPT") Then
                env.AppendLine("X-Envelope: " & line)
                wr.WriteLine("250 OK")
            ElseIf cmd.StartsWith("DATA") Then
                wr.WriteLine("354 End data with <CR><LF>.<CR><LF>")
                Dim mail As New StringBuilder(env.ToString)
                Do
                    line = rd.ReadLine()
                    If line Is Nothing OrElse line = "." Then Exit Do
                    mail.AppendLine(If(line.StartsWith(".."), line.Substring(1), line))
                Loop
                File.WriteAllText(Path.Combine(Data, "mail", Stamp() & "-" & Guid.NewGuid.ToString("N").Substring(0, 8) & ".eml"), mail.ToString)
                env.Clear()
                wr.WriteLine("250 OK stored")
            ElseIf cmd.StartsWith("EHLO") OrElse cmd.StartsWith("HELO") OrElse cmd.StartsWith("RSET") OrElse cmd.StartsWith("NOOP") Then
                wr.WriteLine("250 127.0.0.1")
            Else
                wr.WriteLine("502 Command not implemented")
            End If
        Loop
    End Sub

    ' ---- XMPP ----

    Class XmppChannel
        Public Stream As NetworkStream
        Public Account, Jid As String
        Public Subscribed As Boolean
        Sub Send(ByVal Text As String)
            Dim b = Encoding.UTF8.GetBytes(Text)
            SyncLock Me
                Stream.Write(b, 0, b.Length)
            End SyncLock
        End Sub
    End Class

    ' Takes the next whole top-level element (or stream open/close tag) off the buffer.
    Function NextElement(ByRef Buffer As String) As String
        Buffer = Buffer.TrimStart()
        If Buffer.StartsWith("<?") Then
            Dim e = Buffer.IndexOf("?>")
            If e < 0 Then Return Nothing
            Buffer = Buffer.Substring(e + 2)
            Return NextElement(Buffer)
        End If
        Dim gt = Buffer.IndexOf(">"c)
        If Not Buffer.StartsWith("<") OrElse gt < 0 Then Return Nothing
        Dim head = Buffer.Substring(0, gt + 1)
        Dim size = gt + 1
        If Not (head.StartsWith("<stream:stream") OrElse head.StartsWith("</") OrElse head.EndsWith("/>")) Then
            Dim name = RegularExpressions.Regex.Match(head, "^<([^\s/>]+)").Groups(1).Value
            Dim e = Buffer.IndexOf("</" & name & ">")
            If e < 0 Then Return Nothing
            size = e + name.Length + 3
        End If
        Dim el = Buffer.Substring(0, size)
        Buffer = Buffer.Substring(size)
        Return el
    End Function

    Sub XmppSession(ByVal c As TcpClient)
        Dim ch As New XmppChannel With {.Stream = c.GetStream}
        Dim buf = ""
        Dim b(8191) As Byte
        Dim dec = Encoding.UTF8.GetDecoder
        Try
            Do
                Dim n = ch.Stream.Read(b, 0, b.Length)
                If n <= 0 Then Exit Do
                Dim chars(dec.GetCharCount(b, 0, n) - 1) As Char
                dec.GetChars(b, 0, n, chars, 0)
                buf &= New String(chars)
                Do
                    Dim el = NextElement(buf)
                    If el Is Nothing Then Exit Do
                    If el.StartsWith("<stream:stream") Then
                        ch.Send("<?xml version='1.0'?><stream:stream from='127.0.0.1' id='" & Guid.NewGuid.ToString("N") & "' version='1.0' xmlns='jabber:client' xmlns:stream='http://etherx.jabber.org/streams'>")
                        If ch.Account Is Nothing Then
                            ch.Send("<stream:features><mechanisms xmlns='urn:ietf:params:xml:ns:xmpp-sasl'><mechanism>X-OAUTH2</mechanism><mechanism>PLAIN</mechanism></mechanisms></stream:features>")
                        Else
                            ch.Send("<stream:features><bind xmlns='urn:ietf:params:xml:ns:xmpp-bind'/><session xmlns='urn:ietf:params:xml:ns:xmpp-session'/></stream:features>")
                        End If
                    ElseIf el.StartsWith("</stream:stream") Then
                        ch.Send("</stream:stream>")
                        Exit Try
                    ElseIf el.StartsWith("<auth") Then
                        ' SASL: base64 of NUL user NUL token (X-OAUTH2) or password (PLAIN)
                        Dim parts = Encoding.UTF8.GetString(Convert.FromBase64String(XElement.Parse(el).Value)).Split(ChrW(0))
                        SyncLock Lock
                            ' SASL PLAIN normally checks a password, but here both mechanisms need
                            ' the third field to be an access token known in St("tokens"). The
                            ' authcid in parts(1) becomes the JID without being matched to that
                            ' token's account.
                            ch.Account = If(parts.Length = 3, St("tokens").Value(Of String)(parts(2)), Nothing)
                        End SyncLock
                        If ch.Account Is Nothing Then
                            ch.Send("<failure xmlns='urn:ietf:params:xml:ns:xmpp-sasl'><not-authorized/></failure></stream:stream>")
                            Exit Try
                        End If
                        ch.Jid = parts(1)
                        ch.Send("<success xmlns='urn:ietf:params:xml:ns:xmpp-sasl'/>")
                    ElseIf el.StartsWith("<iq") Then
                        Dim iq = XElement.Parse(el)
                        Dim child = iq.Elements.FirstOrDefault
                        Dim answer = ""
                        If child IsNot Nothing AndAlso child.Name.LocalName = "bind" Then
                            Dim res = child.Elements.FirstOrDefault(Function(x) x.Name.LocalName = "resource")
                            ch.Jid = ch.Jid.Split("/"c)(0) & "/" & If(res Is Nothing, Guid.NewGuid.ToString("N").Substring(0, 8), res.Value)
                            answer = "<bind xmlns='urn:ietf:params:xml:ns:xmpp-bind'><jid>" & System.Security.SecurityElement.Escape(ch.Jid) & "</jid></bind>"
                        ElseIf child IsNot Nothing AndAlso child.Name.LocalName = "subscribe" Then
                            ch.Subscribed = True
                            SyncLock Channels
                                Channels.Add(ch)
                            End SyncLock
                        End If
                        ' Every iq gets an empty result here, whatever its type or child. RFC 6120
                        ' has a server answer an unsupported get or set with an error instead.
                        ch.Send("<iq type='result' id='" & CStr(iq.Attribute("id")) & "'>" & answer & "</iq>")
                    End If
                Loop
            Loop
        Finally
            SyncLock Channels
                Channels.Remove(ch)
            End SyncLock
        End Try
    End Sub

    ' Tells the subscribed connections of the printer's owner (and their robots) about the printer.
    Sub Push(ByVal Printer As JObject, ByVal Data As String)
        Dim list As List(Of XmppChannel)
        SyncLock Channels
            list = Channels.Where(Function(c) Owner(c.Account) = Printer.Value(Of String)("ownerId")).ToList
        End SyncLock
        For Each c In list
            Try
                c.Send("<message from='cloudprint.google.com' to='" & System.Security.SecurityElement.Escape(c.Jid) & "'><push:push channel='cloudprint.google.com' xmlns:push='google:push'><push:recipient to='" &
                       System.Security.SecurityElement.Escape(c.Jid) & "'></push:recipient><push:data>" & Convert.ToBase64String(Encoding.UTF8.GetBytes(Data)) & "</push:data></push:push></message>")
            Catch ex As Exception
            End Try
        Next
    End Sub

End Module
