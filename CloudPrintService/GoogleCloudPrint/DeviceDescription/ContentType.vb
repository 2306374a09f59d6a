' Holds the building blocks of a printer description: content types, vendor-defined capabilities,
' and input and output trays. A VendorCapability carries one of three payloads (range, select or
' typed value). Its type string records which payload was set last, and ToString picks the payload
' to show from that string. Enum values are stored as their names through ToString, so a field
' holds text such as "SELECT" or "INPUT_TRAY". Option Compare Text makes the string matches in
' ToString case-insensitive.
Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
Public Class SupportedContentType
    Public content_type As String
    Public Sub New(ByVal ContentType As String)
        Me.content_type = ContentType
    End Sub
    Public Overrides Function ToString() As String
        Return Me.content_type
    End Function
End Class
''' <summary>
''' ToString shows only the payload named by type, but setting another kind does not clear an
''' earlier payload, so a capability can carry several; DeleteSingletonCapabilities in
''' PrinterDescriptionSection tests the payload fields, not type.
''' </summary>
Public Class VendorCapability
    Public id As String
    Public display_name As String
    Public type As String
    Public Enum CapabilityType
        RANGE
        [SELECT]
        TYPED_VALUE
    End Enum
    Public range_cap As RangeCapability
    Public select_cap As SelectCapability
    Public typed_value_cap As TypedValueCapability

    Public Sub New()
    End Sub

    Public Sub New(ByVal Id As String, ByVal DisplayName As String)
        Me.id = Id
        Me.display_name = DisplayName
    End Sub

    ''' <summary>
    ''' Replaces any earlier range payload outright; min, max and the default stay strings, so
    ''' nothing here checks that they are numbers or that RangeMin is below RangeMax.
    ''' </summary>
    Public Sub SetRange(ByVal Type As RangeCapability.RangeValueType, ByVal RangeMin As String, ByVal RangeMax As String, Optional ByVal DefaultValue As String = "")
        Me.type = CapabilityType.RANGE.ToString()
        Me.range_cap = New RangeCapability(Type, RangeMin, RangeMax, DefaultValue)
    End Sub
    ''' <summary>
    ''' Creates the select payload on first use and appends on every call, so options keep call
    ''' order and repeated values are all kept; e.g. AddSelection("A4") then AddSelection("A3", "",
    ''' True) yields two options with display names "A4" and "A3", the second marked default.
    ''' </summary>
    Public Sub AddSelection(ByVal Value As String, Optional ByVal DisplayName As String = "", Optional ByVal [default] As Boolean = False)
        If Me.select_cap Is Nothing Then Me.select_cap = New SelectCapability
        Me.type = CapabilityType.SELECT.ToString()
        Me.select_cap.AddOption(Value, DisplayName, [default])
    End Sub
    ''' <summary>
    ''' Reuses an existing typed payload and overwrites its value type and default, so only the last
    ''' call's settings survive.
    ''' </summary>
    Public Sub SetTypedValue(ByVal Type As TypedValueCapability.ValueType, Optional ByVal [default] As String = "")
        If Me.typed_value_cap Is Nothing Then Me.typed_value_cap = New TypedValueCapability
        Me.type = CapabilityType.TYPED_VALUE.ToString()
        Me.typed_value_cap.value_type = Type.ToString()
        Me.typed_value_cap.default = [default]
    End Sub
    ''' <summary>
    ''' A type still Nothing, as after the parameterless constructor, falls to Case Else and prints
    ''' only id and name.
    ''' </summary>
    Public Overrides Function ToString() As String
        Select Case Me.type
            Case CapabilityType.RANGE.ToString
                Return "type=" & Me.type & ";id=" & Me.id & ";name=" & Me.display_name & ";" & range_cap.ToString()
            Case CapabilityType.SELECT.ToString
                Return "type=" & Me.type & ";id=" & Me.id & ";name=" & Me.display_name & vbCrLf & select_cap.ToString()
            Case CapabilityType.TYPED_VALUE.ToString
                Return "type=" & Me.type & ";id=" & Me.id & ";name=" & Me.display_name & ";" & typed_value_cap.ToString()
            Case Else
                Return "type=" & Me.type & ";id=" & Me.id & ";name=" & Me.display_name
        End Select
    End Function
End Class
''' <summary>
''' Holds a numeric range as text, with value_type taken from RangeValueType, for example "INTEGER"
''' or "FLOAT".
''' </summary>
Public Class RangeCapability
    Public value_type As String
    Public [default] As String
    Public min As String
    Public max As String
    Public Enum RangeValueType
        FLOAT
        [INTEGER]
    End Enum
    Public Sub New(ByVal Type As RangeValueType, ByVal Min As String, ByVal max As String, Optional ByVal DefaultValue As String = "")
        Me.value_type = Type.ToString()
        Me.max = max
        Me.min = Min
        Me.default = DefaultValue
    End Sub
    Public Overrides Function ToString() As String
        Return "type=" & Me.value_type & ";min=" & Me.min.ToArray() & ";max=" & Me.max.ToArray() & ";def=" & Me.default & vbCrLf
    End Function
End Class
''' <summary>
''' ToString emits a header line and then each option, indented, on its own line.
''' </summary>
Public Class SelectCapability
    Public [option] As List(Of SelectOption) = New List(Of SelectOption)
    Public Sub AddOption(ByVal Value As String, Optional ByVal DisplayName As String = "", Optional ByVal [Default] As Boolean = False)
        Me.option.Add(New SelectOption(Value, DisplayName, [Default]))
    End Sub
    Public Overrides Function ToString() As String
        Dim ret As String = "      options>" & vbCrLf
        For Each sel As SelectOption In Me.option
            ret &= "        " & sel.ToString() & vbCrLf
        Next
        Return ret
    End Function
End Class
Public Class SelectOption
    Public value As String
    Public display_name As String
    Public is_default As Boolean
    Public Sub New()
    End Sub
    Public Sub New(ByVal Value As String, Optional ByVal DisplayName As String = "", Optional ByVal [Default] As Boolean = False)
        Me.value = Value
        ' An empty DisplayName makes the display name equal the value, e.g. Value "LETTER" with no
        ' name prints value=LETTER;display=LETTER;def=False.
        If DisplayName.Length = 0 Then Me.display_name = Value Else Me.display_name = DisplayName
        Me.is_default = [Default]
    End Sub
    Public Overrides Function ToString() As String
        Return "value=" & Me.value & ";display=" & Me.display_name & ";def=" & Me.is_default.ToString()
    End Function
End Class
Public Class TypedValueCapability
    Public value_type As String
    Public [default] As String
    Public Enum ValueType
        [BOOLEAN]
        FLOAT
        [INTEGER]
        [STRING]
    End Enum
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Fills the same two fields that SetTypedValue sets, in one step from the enum name and the
    ''' default text.
    ''' </summary>
    Public Sub New(ByVal Type As ValueType, Optional ByVal DefaultValue As String = "")
        Me.value_type = Type.ToString()
        Me.default = DefaultValue
    End Sub

    Public Overrides Function ToString() As String
        Return "type=" & Me.value_type & ";def=" & Me.default & vbCrLf
    End Function
End Class
''' <summary>
''' InputTray and OutputTray share one shape: the tray kind as its enum name, an optional vendor id,
''' an index and an optional custom name.
''' </summary>
Public Class InputTray
    Public vendor_id As String
    Public type As String
    Public index As Integer
    'the name of this tray, as displayed to the user
    Public custom_display_name As String

    Public Enum TrayType
        CUSTOM
        INPUT_TRAY
        BYPASS_TRAY
        MANUAL_FEED_TRAY
        LCT 'Large Capacity Tray
        ENVELOPE_TRAY
        ROLL
    End Enum
    Public Sub New()
    End Sub
    Public Sub New(ByVal TrayType As TrayType, Optional ByVal Id As String = "", Optional ByVal Index As Integer = 0, Optional ByVal customDisplayName As String = "")
        Me.type = TrayType.ToString()
        ' Empty strings leave vendor_id and custom_display_name as Nothing rather than storing an
        ' empty value; OutputTray does the same.
        If Id.Length <> 0 Then Me.vendor_id = Id
        Me.index = Index
        If customDisplayName.Length <> 0 Then Me.custom_display_name = customDisplayName
    End Sub
    Public Overrides Function ToString() As String
        Return "type=" & Me.type & ";name=" & Util.NS(Me.custom_display_name) & ";id=" & Util.NS(Me.vendor_id) & ";index=" & Me.index.ToString()
    End Function
End Class
Public Class OutputTray
    Public vendor_id As String
    Public type As String
    Public index As Integer
    'the name of this bin, as displayed to the user
    Public custom_display_name As String

    Public Enum TrayType
        CUSTOM
        OUTPUT_BIN
        MAILBOX
        STACKER
    End Enum
    Public Sub New()
    End Sub
    Public Sub New(ByVal TrayType As TrayType, Optional ByVal Id As String = "", Optional ByVal Index As Integer = 0, Optional ByVal CustomDisplayName As String = "")
        Me.type = TrayType.ToString()
        If Id.Length <> 0 Then Me.vendor_id = Id
        Me.index = Index
        If CustomDisplayName.Length <> 0 Then Me.custom_display_name = CustomDisplayName
    End Sub
    Public Overrides Function ToString() As String
        Return "type=" & Me.type & ";name=" & Util.NS(Me.custom_display_name) & ";id=" & Util.NS(Me.vendor_id) & ";index=" & Me.index.ToString()
    End Function
End Class
End Namespace
