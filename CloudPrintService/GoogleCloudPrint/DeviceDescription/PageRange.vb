' PageRange holds its intervals in a list named default, and each PageRangeInterval stores a start
' page and an end that may be unset.
Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
Public Class PageRange
    Public [default] As List(Of PageRangeInterval)
    Public Overrides Function ToString() As String
        Dim ret As String = vbCrLf
        For Each itv As PageRangeInterval In Me.default
            ret &= itv.ToString() & vbCrLf
        Next
        Return ret
    End Function
    Public Sub New()
        Me.default = New List(Of PageRangeInterval)
    End Sub
End Class
Public Class PageRangeInterval
    Public start As Integer
    Public [end] As Object
    Public Sub New()
    End Sub
    Public Sub New(ByVal Start As Integer, Optional ByVal [End] As Integer = 0)
        Me.start = Start
        ' An End of 0 means no end: the Object field stays Nothing and ToString shows "notset",
        ' e.g. New PageRangeInterval(5) prints start=5;end=notset.
        If [End] <> 0 Then
            Me.end = [End]
        End If
    End Sub
    Public Overrides Function ToString() As String
        Return "        start=" & Me.start.ToString() & ";end=" & If(Me.end, "notset").ToString()
    End Function
End Class
End Namespace
