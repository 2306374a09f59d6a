Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
' * Specifies the orientation to be used when printing, that is, either
' * portrait or landscape.
' * Default: PORTRAIT
' * ticket_item_xsd:PageOrientationType
Public Class PageOrientationTicketItem
    ''' <summary>
    ''' Kept as the OrientationType member name. PrinterTicketSection.GetOrientation maps only
    ''' PORTRAIT and LANDSCAPE back to the enum.
    ''' </summary>
    Public type As String = OrientationOption.OrientationType.PORTRAIT.ToString()
    Public Sub New()

    End Sub

    Public Sub New(ByVal Type As OrientationOption.OrientationType)
        Me.type = Type.ToString()
    End Sub
    Public Overrides Function ToString() As String
        Return "    orient:" + type.ToString() + vbNewLine
    End Function
End Class
End Namespace
