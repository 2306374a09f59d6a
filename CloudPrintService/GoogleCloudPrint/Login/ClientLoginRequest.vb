' Sends an account login as an HTML form post and returns the parsed security token. Callers set
' Email, Password and Source, optionally a Captcha and proxy settings, then call Login. Login
' validates the settings, completes the address, applies the proxy and passes everything to
' LoginRaw. The web services protocol layer posts the form and parses the reply through the Match
' patterns on ClientSecurityToken. A 403 reply is parsed into a ClientLoginException, which is
' thrown instead of the WebException.
Option Compare Text


Imports System.IO
Imports System.Net
Imports System.Web.Services.Protocols

Imports CloudPrintService.GoogleCloudPrint.Login

Namespace GoogleCloudPrint.Login
Public Class ClientLoginRequest
    Inherits HttpPostClientProtocol

    ' Url of the Client Login handler
    ' https://www.google.com/accounts/ClientLogin


    ' Set URL
    Public Sub New()
        ' The timeout is in milliseconds, so 15 seconds becomes 15000.
        Url = "https://www.google.com/accounts/ClientLogin"
        Timeout = CInt(Fix(New System.TimeSpan(0, 0, 15).TotalMilliseconds))

    End Sub

    ''' <summary>
    ''' Service starts with this value, so only Email, Password and Source must be set before Login.
    ''' </summary>
    Public Const DefaultService As String = "cloudprint"

    Private _Email As String

    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(ByVal Value As String)
            _Email = Value
        End Set
    End Property

    Private _Password As String

    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal Value As String)
            _Password = Value
        End Set
    End Property

    Private _Service As String = DefaultService

    Public Property Service() As String
        Get
            Return _Service
        End Get
        Set(ByVal Value As String)
            _Service = Value
        End Set
    End Property


    Private _Source As String
    
    Public Property Source() As String
        Get
            Return _Source
        End Get
        Set(ByVal Value As String)
            _Source = Value
        End Set
    End Property


    Private _Captcha As Captcha
    
    Public Property Captcha() As Captcha
        Get
            Return _Captcha
        End Get
        Set(ByVal Value As Captcha)
            _Captcha = Value
        End Set
    End Property

    ''' <summary>
    ''' The proxy properties are read only when UseProxy is True at the time Login runs.
    ''' </summary>
    Private _UseProxy As Boolean = False

    Public Property UseProxy() As Boolean
        Get
            Return _UseProxy
        End Get
        Set(ByVal Value As Boolean)
            _UseProxy = Value
        End Set
    End Property


    Private _HttpProxy As String

    Public Property HttpProxy() As String
        Get
            Return _HttpProxy
        End Get
        Set(ByVal Value As String)
            _HttpProxy = Value
        End Set
    End Property


    Private _HttpsProxy As String

    Public Property HttpsProxy() As String
        Get
            Return _HttpsProxy
        End Get
        Set(ByVal Value As String)
            _HttpsProxy = Value
        End Set
    End Property

    Private _HttpProxyUser As String

    Public Property HttpProxyUser() As String
        Get
            Return _HttpProxyUser
        End Get
        Set(ByVal Value As String)
            _HttpProxyUser = Value
        End Set
    End Property

    Private _HttpProxyPassword As String

    Public Property HttpProxyPassword() As String
        Get
            Return _HttpProxyPassword
        End Get
        Set(ByVal Value As String)
            _HttpProxyPassword = Value
        End Set
    End Property

    Public Function Login() As ClientSecurityToken
        If Util.Tracing Then
            Util.MyTrace(TraceLevel.Info, "", 0)
        End If

        ' These checks run before any network work; the Service check fails only if a caller has
        ' set it to Nothing.
        If Email Is Nothing Then
            Throw New InvalidOperationException("The email must be set")
        End If

        If Password Is Nothing Then
            Throw New InvalidOperationException("The password must be set")
        End If

        If Source Is Nothing Then
            Throw New InvalidOperationException("The source must be set")
        End If

        If Service Is Nothing Then
            Throw New InvalidOperationException("The service must be set")
        End If

        Try

            Dim EmailAmp As String = Email
            ' An address without @ gets a default mail domain appended. The completed address is
            ' both posted and stored on the returned token.
            If Email.IndexOf("@") = -1 Then
                EmailAmp = EmailAmp + "@gmail.com"
            End If

            If Util.Tracing = True Then
                Util.MyTrace(TraceLevel.Info, "url=" + Me.Url + ";email=" + Email + ";source=" + Me.Source + ";service=" + Me.Service, 0)
            End If

            Dim LoginCaptchaToken As String = Nothing
            Dim LoginCaptchaAnswer As String = Nothing
            ' Without a Captcha, both values stay Nothing and are passed to LoginRaw as Nothing.
            If Not Me.Captcha Is Nothing Then
                LoginCaptchaToken = Me.Captcha.Token
            End If

            If Not Me.Captcha Is Nothing Then
                LoginCaptchaAnswer = Me.Captcha.Answer
            End If

            Dim Result As ClientSecurityToken

            ' Add Proxy if configured and enabled (set by the caller after New)
            If Me.UseProxy = True Then
                SetProxy(Me)
            End If
            ' Email is not part of the reply, because the token reader fills only the properties
            ' tagged with Match, so it is set here.
            Result = LoginRaw(EmailAmp, Password, Service, Source, LoginCaptchaToken, LoginCaptchaAnswer)
            Result.Email = EmailAmp

            Return Result

        Catch e As WebException

            ' e.Response is Nothing for failures that got no reply, such as a timeout, so the
            ' status check is guarded.
            Dim Response As HttpWebResponse = CType(e.Response, HttpWebResponse)
            ' Read the content of the response to decipher the cause of the error
            If Not Response Is Nothing AndAlso _
                Response.StatusCode = HttpStatusCode.Forbidden Then
                ' This call always ends in a throw, so a 403 leaves here as a
                ' ClientLoginException. The counter increment and the rethrow below run only for
                ' other failures.
                ReadClientLoginFailureResponse(Response)
            End If
            Main.TotalErrorCount += 1
            ' Rethrow
            Throw
        End Try
    End Function


    ' Description of responses from ClientLogin can be found at 
    ' http://code.google.com/apis/accounts/AuthForInstalledApps.html#Request
    <HttpMethod(GetType(TextReturnReader), GetType(HtmlFormParameterWriter))> _
    Public Function LoginRaw(ByVal Email As String, ByVal Passwd As String, _
                ByVal service As String, ByVal source As String, _
                ByVal logintoken As String, ByVal logincaptcha As String) _
                        As ClientSecurityToken

        ' Through HtmlFormParameterWriter, the six parameter names become the posted form field
        ' names, so renaming them changes the request. TextReturnReader then parses the reply text
        ' into a ClientSecurityToken.
        Return CType(Invoke("LoginRaw", Url, New Object(5) {Email, Passwd, service, source, logintoken, logincaptcha}), ClientSecurityToken)

    End Function

    Friend Shared Sub ReadClientLoginFailureResponse(ByVal response As HttpWebResponse)
        Dim Reader As New TextReturnReader
        ' PatternMatcher reads the Match attributes on ClientLoginException, so the failure body
        ' fills URL, ErrorCode and the captcha fields.
        Reader.Initialize(New PatternMatcher(GetType(ClientLoginException)))
        Using Stream As Stream = response.GetResponseStream()
            Throw CType(Reader.Read(response, Stream), ClientLoginException)
        End Using
    End Sub

#Region "Proxy Settings"

    ' Does configuration specify a proxy, and are we using HTTP or HTTPS?
    Private Sub SetProxy(ByRef Request As ClientLoginRequest)
        Dim Uri As Uri
        If Util.Tracing Then
            Util.MyTrace(TraceLevel.Verbose, "", 0)
        End If
        ' The proxy is chosen by the scheme of Url, so with the default https address only
        ' HttpsProxy is consulted.
        Uri = New Uri(Request.Url)
        If Uri.Scheme.ToLower = "http" Then
            If HttpProxy.Length > 0 Then
                Request.Proxy = New WebProxy(HttpProxy)
            End If
        End If
        If Uri.Scheme.ToLower = "https" Then
            If HttpsProxy.Length > 0 Then
                Request.Proxy = New WebProxy(HttpsProxy)
            End If
        End If
        ' Credentials are attached only when a proxy was assigned and a user name is given.
        If Not Request.Proxy Is Nothing AndAlso Not HttpProxyUser Is Nothing Then
            ' Set the user credentials if required.
            Request.Proxy.Credentials = New System.Net.NetworkCredential(HttpProxyUser, HttpProxyPassword)
        End If

    End Sub

#End Region

End Class

End Namespace
