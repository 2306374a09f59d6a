Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
Public Class MediaSize
    ''' <summary>
    ''' Each paper size is one entry, printed in list order.
    ''' </summary>
    Public [option] As List(Of MediaOption) = New List(Of MediaOption)
    Public Overrides Function ToString() As String
        Dim ret As String = vbCrLf
        For Each o As MediaOption In Me.option
            ret &= o.ToString() & vbCrLf
        Next
        Return ret
    End Function
End Class
Public Class MediaOption
    Public name As String
    Public width_microns As Integer
    Public height_microns As Integer
    Public is_continuous_feed As Boolean
    Public custom_display_name As String = ""
    Public vendor_id As String = ""
    Public is_default As Boolean
    ''' <summary>
    ''' Only NA_LETTER can be named through the typed constructor; any other name comes in only by
    ''' setting name directly, as when a description is read from JSON.
    ''' </summary>
    Public Enum MediaName
        NA_LETTER
    End Enum
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Sizes are in microns: US Letter, 8.5 by 11 inches, is 215900 by 279400.
    ''' </summary>
    Public Sub New(ByVal Media As MediaName, ByVal WidthMicrons As Integer, ByVal HeightMicrons As Integer, ByVal CustomDisplayName As String, ByVal ContinuousFeed As Boolean, ByVal IsDefault As Boolean, ByVal VendorId As String)
        Me.name = Media.ToString()
        Me.width_microns = WidthMicrons
        Me.height_microns = HeightMicrons
        Me.custom_display_name = CustomDisplayName
        Me.is_continuous_feed = ContinuousFeed
        Me.is_default = IsDefault
        Me.vendor_id = VendorId
    End Sub
    ''' <summary>
    ''' The custom display name when there is one, else the standard name.
    ''' </summary>
    Public Function GetDisplayName() As String
        ' An empty custom name counts as none, so such a size shows under its standard name;
        ' GCPPrinter joins these names into PaperNames.
        If Not String.IsNullOrEmpty(custom_display_name) Then Return custom_display_name
        Return Util.NS(name)
    End Function
    Public Overrides Function ToString() As String
        ' Shows both the standard and the custom name, so a dump reveals which one GetDisplayName
        ' would pick.
        Return "         name=" & Util.NS(Me.name) & ";display=" & Me.custom_display_name & ";w=" & Me.width_microns.ToString() & ";h=" & Me.height_microns.ToString() & ";id=" & Me.vendor_id & ";default=" & Me.is_default.ToString()
    End Function
End Class
End Namespace
