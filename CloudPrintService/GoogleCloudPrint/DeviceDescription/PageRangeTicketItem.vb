' Holds the page intervals requested for printing. Each AddRange call appends one more interval,
' and ToString writes a heading line followed by one indented start/end line per interval.
Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
' * Describes the range of pages to be printed.
' * Default: the whole document is printed.
' * ticket_item_xsd:pageRangeType
Public Class PageRangeTicketItem
    Public interval As List(Of PageRangeInterval)
    Public Sub New()
        interval = New List(Of PageRangeInterval)
    End Sub

    Public Sub AddRange(ByVal Start As Integer, ByVal [End] As Integer)
        interval.Add(New PageRangeInterval(Start, [End]))
    End Sub

    Public Overrides Function ToString() As String
        Dim Ret As String = " pagerange:" + vbNewLine
        For Each PageRange As PageRangeInterval In interval
            ' The If operator prints notset when an interval's end holds Nothing, giving a line
            ' such as start=5;end=notset.
            Ret += "           start=" + PageRange.start.ToString() + ";end=" + If(PageRange.end, "notset").ToString() + vbNewLine
        Next
        Return Ret
    End Function
End Class
End Namespace
