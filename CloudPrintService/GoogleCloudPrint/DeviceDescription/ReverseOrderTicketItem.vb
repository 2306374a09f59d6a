Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
' * Requests page reversal; the printing of pages starts with the last page.
' * Default: all printers must support this
' * ticket_item_xsd:empty
Public Class ReverseOrderTicketItem
    Public reverse_order As Boolean
    Public Sub New()
    End Sub

    Public Sub New(ByVal ReverseOrder As Boolean)
        reverse_order = ReverseOrder
    End Sub
    Public Overrides Function ToString() As String
        ' Printed under the label "reverse", not the field name reverse_order, e.g. "
        ' reverse:True".
        Return "   reverse:" + reverse_order.ToString() + vbNewLine
    End Function
End Class
End Namespace
