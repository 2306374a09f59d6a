Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
' Requests collation of printed pages.
' Default: all printers must support this
' ticket_item_xsd:empty
Public Class CollateTicketItem
    ''' <summary>
    ''' This is False when the item is created with the parameterless constructor. An absent item
    ''' also reads as no collation.
    ''' </summary>
    Public collate As Boolean
    Public Sub New()
    End Sub
    Public Sub New(ByVal Collate As Boolean)
        Me.collate = Collate
    End Sub
    Public Overrides Function ToString() As String
        Return "   collate:" + collate.ToString() + vbNewLine
    End Function
    
End Class
End Namespace
