Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
Public Class ColorOption
    ''' <summary>
    ''' Kept as the enum's name rather than the enum, so the field holds whatever text a description
    ''' supplies; a new option starts as STANDARD_COLOR.
    ''' </summary>
    Public type As String = ColorType.STANDARD_COLOR.ToString()
    Public vendor_id As String = ""
    Public custom_display_name As String = ""
    Public is_default As Boolean
    Public Enum ColorType
        STANDARD_COLOR
        STANDARD_MONOCHROME
        CUSTOM_COLOR
        CUSTOM_MONOCHROME
        AUTO
    End Enum
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Type is stored by name, so ColorType.AUTO becomes the text AUTO.
    ''' </summary>
    Public Sub New(ByVal Type As ColorType, ByVal Id As String, ByVal CustomDisplayName As String, Optional ByVal IsDefault As Boolean = False)
        Me.type = Type.ToString()
        Me.vendor_id = Id
        Me.custom_display_name = CustomDisplayName
        Me.is_default = IsDefault
    End Sub
    ''' <summary>
    ''' Indented nine spaces so the option sits under its section label when a description is
    ''' dumped.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "         type=" & Me.type & ";id=" & Me.vendor_id & ";name=" & Me.custom_display_name & ";default=" & Me.is_default.ToString()
    End Function
End Class
End Namespace
