' Describes a failed account login. Its properties are filled from the text of the failure
' response through the Match pattern on each property. GetCaptcha turns the captcha fields into a
' Captcha object when the error calls for one, and Message builds readable text from the error
' code.
Option Compare Text


Imports System.Web.Services.Protocols

Namespace GoogleCloudPrint.Login
Public Class ClientLoginException
    Inherits Exception

    Private _URL As String

    ''' <summary>
    ''' Each pattern's first group captures the text after the key up to the next whitespace, so
    ''' URL=abc def yields abc.
    ''' </summary>
    <Match("URL=(\S+)")> _
    Public Property URL() As String
        Get
            Return _URL
        End Get
        Set(ByVal Value As String)
            _URL = Value
        End Set
    End Property

    ''' <summary>
    ''' Stays Unknown when the response carries no Error line, which ErrorMessage then reports
    ''' through its Case Else.
    ''' </summary>
    Private _ErrorCode As ClientLoginErrorCode = ClientLoginErrorCode.Unknown

    <Match("Error=(\S+)")> _
    Public Property ErrorCode() As ClientLoginErrorCode
        Get
            Return _ErrorCode
        End Get
        Set(ByVal Value As ClientLoginErrorCode)
            _ErrorCode = Value
        End Set
    End Property

    Private _CaptchaToken As String

    <Match("CaptchaToken=(\S+)")> _
    Public Property CaptchaToken() As String
        Get
            Return _CaptchaToken
        End Get
        Set(ByVal Value As String)
            _CaptchaToken = Value
        End Set
    End Property

    Private _CaptchaURL As String

    <Match("CaptchaURL=(\S+)")> _
    Public Property CaptchaURL() As String
        Get
            Return _CaptchaURL
        End Get
        Set(ByVal Value As String)
            _CaptchaURL = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing for every error code except CaptchaRequired. When a captcha is required,
    ''' both the token and the URL must have been parsed, and New Uri throws if the URL text is not
    ''' a valid absolute address.
    ''' </summary>
    Function GetCaptcha() As Captcha
        If ErrorCode <> ClientLoginErrorCode.CaptchaRequired Then
            Return Nothing
        End If

        If CaptchaToken Is Nothing OrElse CaptchaURL Is Nothing Then
            Throw New InvalidOperationException("The captcha is incomplete.")
        End If

        Return New Captcha(CaptchaToken, New Uri(CaptchaURL))
    End Function

    ''' <summary>
    ''' Overrides the base message, so logging or displaying the exception shows the mapped error
    ''' text.
    ''' </summary>
    Overrides ReadOnly Property Message() As String
        Get
            Return String.Format("Login to Google account failed: {0}", ErrorMessage)
        End Get
    End Property


    Function ErrorMessage() As String
        Select Case Me.ErrorCode
            Case ClientLoginErrorCode.AccountDeleted
                Return "Account Deleted"
            Case ClientLoginErrorCode.AccountDisabled
                Return "Account Disabled"
            Case ClientLoginErrorCode.CaptchaRequired
                Return "Captcha Required"
            Case ClientLoginErrorCode.LoginOrPasswordInvalid
                Return "Login or Password Invalid"
            Case ClientLoginErrorCode.NotVerified
                Return "Account Not Verified"
            Case ClientLoginErrorCode.ServiceUnavailable
                Return "Service Unavailable"
            Case ClientLoginErrorCode.TermsNotAgreed
                Return "Terms Not Agreed"
            Case Else
                Return "Uknown"
        End Select

    End Function

End Class
End Namespace
