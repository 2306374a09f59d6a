' Carries a captcha challenge's token and image address from a failed login back to the caller.
' The caller fills in Answer before the next login attempt, which sends the token and the answer
' together.
Option Compare Text


Namespace GoogleCloudPrint.Login
''' <summary>
''' A captcha challenge presented to a user.
''' </summary>
''' <remarks>
''' See also http://code.google.com/apis/accounts/AuthForInstalledApps.html#Request where
''' this capability is described.
''' </remarks>
Public Class Captcha
    ''' <summary>
    ''' The constructor is Friend, so code outside this assembly gets instances only from methods
    ''' such as ClientLoginException.GetCaptcha.
    ''' </summary>
    Friend Sub New(ByVal token As String, ByVal imageUrl As System.Uri)
        _Token = token
        _ImageUrl = imageUrl
    End Sub

    Private _Token As String

    Public ReadOnly Property Token() As String
        Get
            Return _Token
        End Get
    End Property
    Private _ImageUrl As Uri

    Public ReadOnly Property ImageUrl() As Uri
        Get
            Return _ImageUrl
        End Get
    End Property
    Private _Answer As String = String.Empty

    Public Property Answer() As String
        Get
            Return _Answer
        End Get
        Set(ByVal Value As String)
            ' Rejecting Nothing keeps Answer a string at all times; it starts as an empty string.
            If Value Is Nothing Then
                Throw New ArgumentNullException
            End If
            _Answer = Value
        End Set
    End Property
End Class
End Namespace
