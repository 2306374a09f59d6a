''' <summary>
''' A printing, login or submission failure whose message is meant for the user as it stands. The
''' state machine and the job routines report it through the event log and a joberror status.
''' </summary>
Public Class PrintingException
    Inherits Exception

    Public Sub New(ByVal Message As String)
        MyBase.New(Message)
    End Sub

    Public Sub New(ByVal Message As String, ByVal Inner As Exception)
        MyBase.New(Message, Inner)
    End Sub

End Class
