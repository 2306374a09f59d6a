Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
Public Class Dpi
    ''' <summary>
    ''' Each supported resolution is one entry; an empty list prints as a lone line break.
    ''' </summary>
    Public [option] As List(Of DpiOption) = New List(Of DpiOption)
    Public Overrides Function ToString() As String
        ' Starts with a line break so the first option begins on the line after its label; each
        ' option then ends with its own.
        Dim ret As String = vbCrLf
        For Each o As DpiOption In Me.option
            ret &= o.ToString() & vbCrLf
        Next
        Return ret
    End Function
End Class
Public Class DpiOption
    Public horizontal_dpi As Integer
    Public vertical_dpi As Integer
    Public is_default As Boolean
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Example: New DpiOption(600, 300, True) prints as h=600;v=300;default=True.
    ''' </summary>
    Public Sub New(ByVal HorizontalDpi As Integer, ByVal VerticalDpi As Integer, Optional ByVal IsDefault As Boolean = False)
        Me.horizontal_dpi = HorizontalDpi
        Me.vertical_dpi = VerticalDpi
        Me.is_default = IsDefault
    End Sub
    Public Overrides Function ToString() As String
        Return "         h=" & Me.horizontal_dpi.ToString() & ";v=" & Me.vertical_dpi.ToString() & ";default=" & Me.is_default.ToString()
    End Function
End Class
End Namespace
