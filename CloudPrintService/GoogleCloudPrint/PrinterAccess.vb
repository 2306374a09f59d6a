' Holds one access entry for a printer: who has it, their role and whether it is still pending.
' ToString dumps the entry for tracing.
Namespace GoogleCloudPrint

    Public Class PrinterAccess
        ''' <summary>
        ''' The string fields start empty rather than Nothing, so ToString can call ToString on them
        ''' unless they are later set to Nothing.
        ''' </summary>
        Public Email As String = ""
        Public Name As String = ""
        Public Type As String = ""
        Public Membership As String = ""
        Public Role As String = ""
        Public Key As String = ""
        Public Is_Pending As Boolean

        Public Overrides Function ToString() As String
            Return _
                vbCrLf & " ----name:" & Name.ToString &
                vbCrLf & "     type:" & Type.ToString &
                vbCrLf & "    email:" & Email.ToString &
                vbCrLf & "  memship:" & Membership.ToString &
                vbCrLf & "     role:" & Role.ToString &
                vbCrLf & "      key:" & Key.ToString &
                vbCrLf & "  pending:" & Is_Pending.ToString

        End Function

    End Class

End Namespace
