' Color keeps a list of ColorOption entries, and ToString starts with a line break and then puts
' each option's text on its own line.
Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
Public Class Color
    Public [option] As List(Of ColorOption) = New List(Of ColorOption)
    Public Overrides Function ToString() As String
        Dim ret As String = vbCrLf
        For Each coo As ColorOption In Me.option
            ret &= coo.ToString() & vbCrLf
        Next
        Return ret
    End Function
End Class
End Namespace
