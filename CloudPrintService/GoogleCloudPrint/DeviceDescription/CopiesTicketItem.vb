Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
Public Class CopiesTicketItem
    ' The number of copies to be printed.
    ' Default: 1
    ' ticket_item_xsd:nonNegativeInteger
    Public copies As Integer = 1
    Public Sub New()
    End Sub
    Public Sub New(ByVal Copies As Integer)
        Me.copies = Copies
    End Sub
    Public Overrides Function ToString() As String
        ' The label is right-aligned to ten characters like the other items, e.g. "    copies:2".
        Return "    copies:" + copies.ToString() + vbNewLine

    End Function
End Class
End Namespace
