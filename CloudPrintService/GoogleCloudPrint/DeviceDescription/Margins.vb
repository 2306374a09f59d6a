' Margins holds a list of MarginsOption entries, each a margin kind with four edge sizes in the
' units named by its fields plus a default flag; ToString prints one option per line.
Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
Public Class Margins
    Public [option] As List(Of MarginsOption)
    Public Sub New()
        Me.option = New List(Of MarginsOption)
    End Sub
    Public Overrides Function ToString() As String
        Dim ret As String = vbCrLf
        For Each marp As MarginsOption In Me.option
            ret &= marp.ToString() & vbCrLf
        Next
        Return ret
    End Function
End Class
Public Class MarginsOption
    ''' <summary>
    ''' An option built with the parameterless constructor keeps type "CUSTOM" until it is set
    ''' otherwise.
    ''' </summary>
    Public type As String = MarginsOption.MarginsType.CUSTOM.ToString()
    Public is_default As Boolean
    Public top_microns As Integer
    Public right_microns As Integer
    Public bottom_microns As Integer
    Public left_microns As Integer
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Parameters run Top, Left, Bottom, Right rather than clockwise, so a caller passing top,
    ''' right, bottom, left swaps the side margins; ToString prints them in the same order as t, l,
    ''' b, r.
    ''' </summary>
    Public Sub New(ByVal MarginType As MarginsType, ByVal Top As Integer, ByVal Left As Integer, ByVal Bottom As Integer, ByVal Right As Integer, Optional ByVal IsDefault As Boolean = False)
        Me.type = MarginType.ToString()
        Me.is_default = IsDefault
        Me.top_microns = Top
        Me.left_microns = Left
        Me.bottom_microns = Bottom
        Me.right_microns = Right
    End Sub
    Public Overrides Function ToString() As String
        Return "         type=" & Me.type & ";t=" & Me.top_microns.ToString() & ";l=" & Me.left_microns.ToString() & ";b=" & Me.bottom_microns.ToString() & ";r=" & Me.right_microns.ToString() & ";default=" & Me.is_default.ToString()
    End Function
    Public Enum MarginsType
        BORDERLESS
        STANDARD
        CUSTOM
    End Enum
End Class
End Namespace
