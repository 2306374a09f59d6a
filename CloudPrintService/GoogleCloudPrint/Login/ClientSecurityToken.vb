' Holds the credentials returned by a successful login. Auth, SID and LSID are taken from lines of
' the reply text through their Match patterns. Email is set afterwards by the login code to the
' full address actually sent.
Option Compare Text


Imports System.Web.Services.Protocols

Namespace GoogleCloudPrint.Login
''' <summary>
''' Serializable lets a token be stored and later restored as a whole.
''' </summary>
<Serializable()> _
Public Class ClientSecurityToken
    Private _Email As String
    
    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(ByVal Value As String)
            _Email = Value
        End Set
    End Property

    Private _Auth As String
    
    <Match("Auth=(\S+)")> _
    Public Property Auth() As String
        Get
            Return _Auth
        End Get
        Set(ByVal Value As String)
            _Auth = Value
        End Set
    End Property


    Private _SID As String
    
    <Match("SID=(\S+)")> _
    Public Property SID() As String
        Get
            Return _SID
        End Get
        Set(ByVal Value As String)
            _SID = Value
        End Set
    End Property

    Private _LSID As String
    
    <Match("LSID=(\S+)")> _
    Public Property LSID() As String
        Get
            Return _LSID
        End Get
        Set(ByVal Value As String)
            _LSID = Value
        End Set
    End Property

End Class
End Namespace
