Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
' * Contains four elements, each of which must be a Positive Integer 
' * or zero to specify the margin in microns. These elements are 
' * top_microns, right_microns, bottom_microns, left_microns.
Public Class MarginsTicketItem
    '* Top margin in microns.
    '* Must be a non-negative integer
    Public top_microns As Integer

    '* Right margin in microns.
    '* Must be a non-negative integer
    Public right_microns As Integer

    '* Bottom margin in microns.
    '* Must be a non-negative integer
    Public bottom_microns As Integer

    '* Left margin in microns.
    '* Must be a non-negative integer
    Public left_microns As Integer

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Parameter order is top, left, bottom, right, which differs from the order in the class
    ''' comment. A 10 mm top margin is passed as 10000.
    ''' </summary>
    Public Sub New(ByVal Top As Integer, ByVal Left As Integer, ByVal Bottom As Integer, ByVal Right As Integer)
        top_microns = Top
        left_microns = Left
        bottom_microns = Bottom
        right_microns = Right
    End Sub

    Public Overrides Function ToString() As String
        ' Output follows the constructor order, e.g. "   margins: t=10000;l=0;b=0;r=0".
        Return "   margins: t=" + top_microns.ToString() + ";l=" + left_microns.ToString() + ";b=" + bottom_microns.ToString() + ";r=" + right_microns.ToString() + vbNewLine
    End Function
End Class
End Namespace
