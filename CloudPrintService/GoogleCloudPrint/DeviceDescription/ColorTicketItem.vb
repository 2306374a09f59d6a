Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
' * Controls whether the printed output is in color or black and white.
' * Default: Determined by the printer
' * ticket_item_xsd:ColorType
Public Class ColorTicketItem
    ''' <summary>
    ''' A new item without arguments is STANDARD_MONOCHROME, while PrinterTicketSection.GetColor
    ''' builds one with STANDARD_COLOR. This default applies only to direct construction.
    ''' </summary>
    Public type As String = ColorOption.ColorType.STANDARD_MONOCHROME.ToString()

    '* The type of the color space.
    '* Must be one of the printer description element vendor_id.
    Public vendor_id As String = ""

    Public Sub New()

    End Sub

    Public Sub New(ByVal Type As ColorOption.ColorType, ByVal Id As String)
        Me.type = Type.ToString()
        vendor_id = Id
    End Sub

    Public Overrides Function ToString() As String
        Return "     color: type=" + type.ToString() + ";id=" + vendor_id + vbNewLine
    End Function

End Class
End Namespace
