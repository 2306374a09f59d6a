Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
' * Controls the number of sides to be printed.
' * Default: NO_DUPLEX
' * ticket_item_xsd:DuplexType
Public Class DuplexTicketItem
    ''' <summary>
    ''' Holds the DuplexType member name as text, so a new item without arguments reads back as
    ''' NO_DUPLEX.
    ''' </summary>
    Public type As String = DuplexOption.DuplexType.NO_DUPLEX.ToString()

    Public Sub New()

    End Sub

    Public Sub New(ByVal Type As DuplexOption.DuplexType)
        Me.type = Type.ToString()
    End Sub
    Public Overrides Function ToString() As String
        Return "    duplex:" + type.ToString() + vbNewLine
    End Function
End Class
End Namespace
