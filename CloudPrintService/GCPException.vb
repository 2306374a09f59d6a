' Exception carrying an optional numeric status code, which is prefixed to the message text only
' when nonzero.
Option Compare Text
Option Explicit On
Option Strict On
Option Infer On

Public Class GCPException
    Inherits Exception

    Public Sub New()
    End Sub

    Sub New(ByVal Message As String, Optional ErrorCode As Integer = 0, Optional InnerException As Exception = Nothing)

        MyBase.New(Message, InnerException)
        Me.ErrorCode = ErrorCode
    End Sub

    Public ErrorCode As Integer
    Public Overrides ReadOnly Property Message As String
        Get
            ' Zero is the constructor default and means no code; for example, code 403 with
            ' message "Denied" yields "Google Status Message (403): Denied".
            If ErrorCode = 0 Then Return MyBase.Message
            Return "Google Status Message (" & ErrorCode.ToString & "): " & MyBase.Message
        End Get
    End Property
End Class
