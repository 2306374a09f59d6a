Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
' * Specifies the size of the media on which the printed pages are
' * placed. Media sizes can have attributes, such as whether they are 
' * cut-sheet media or roll media. Media sizes that are roll media must 
' * garner has_roll_media_type from the Media Capabilities module. Both 
' * vendor_id and media sizes (as specified in element width and height) 
' * must be from the standard printer description:
' * http://code.google.com/apis/cloudprint/docs/paper_sizes.html.
' * Default: the default media size of the chosen printer (PaperSize 
' * element with a type attribute of "Default").
Public Class MediaSizeTicketItem
    '     * The media size name, template, or sample.
    '     * Must be one of the printer description element vendor_id,
    '     * template, or sample.
    Public vendor_id As String = ""

    '     * Width of the media on which pages will be printed, in microns.
    '     * Must be an integer number greater than 0.
    Public width_microns As Integer = 215900 'US Letter 215.9 mm × 279.4 mm
    '     * Height of the media on which pages will be printed, in microns.
    '     * Must be an integer number greater than 0.
    Public height_microns As Integer = 279400

    ''' <summary>
    ''' Neither constructor sets this, so it stays False unless assigned directly.
    ''' </summary>
    Public is_continuous_feed As Boolean

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Sizes are in microns, width first. A4 is 210000 by 297000, and the US Letter default of
    ''' 215900 microns is 215.9 mm, or 8.5 inches.
    ''' </summary>
    Public Sub New(ByVal WidthMicrons As Integer, ByVal HeightMicrons As Integer, ByVal VendorId As String)
        width_microns = WidthMicrons
        height_microns = HeightMicrons
        vendor_id = VendorId
    End Sub

    Public Overrides Function ToString() As String
        ' US Letter without an id prints " mediasize: id=;w=215900;h=279400 (microns)".
        Return " mediasize: id=" + vendor_id + ";w=" + width_microns.ToString() + ";h=" + height_microns.ToString() + " (microns)" + vbNewLine
    End Function
End Class
End Namespace
