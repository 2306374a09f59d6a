Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
' The resolution (dpi) used for printing.
' All printers must support 150, 300, and 600.The Cloud Print Service
' is allowed to print with higher resolutions if the printer supports
' them.
' ticket_item_xsd:PositiveDpiResolution
Public Class DpiTicketItem
    ' Horizontal resolution, in dpi.
    ' Must be a positive, non-zero, integer.
    Public horizontal_dpi As Integer = 300

    ' Vertical resolution, in dpi.
    ' Must be a positive, non-zero, integer.
    Public vertical_dpi As Integer = 300

    Public Sub New()

    End Sub

    Public Sub New(ByVal HorizontalDpi As Integer, ByVal VerticalDpi As Integer)
        horizontal_dpi = HorizontalDpi
        vertical_dpi = VerticalDpi
    End Sub

    Public Overrides Function ToString() As String
        ' For 600 horizontal by 300 vertical dpi this gives "       dpi: h=600;v=300". Horizontal
        ' always comes first, as in the constructor.
        Return "       dpi: h=" + horizontal_dpi.ToString() + ";v=" + vertical_dpi.ToString() + vbNewLine
    End Function
End Class
End Namespace
