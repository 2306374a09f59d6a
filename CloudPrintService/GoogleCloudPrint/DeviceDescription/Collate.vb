' Collate and ReverseOrder each wrap one Boolean [default] flag, with collation on and reverse
' order off unless told otherwise, and ToString gives just "True" or "False".
Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
Public Class Collate
    Public [default] As Boolean
    Public Sub New(Optional ByVal DefaultSetting As Boolean = True)
        Me.default = DefaultSetting
    End Sub
    Public Overrides Function ToString() As String
        Return Me.default.ToString()
    End Function
End Class
Public Class ReverseOrder
    Public [default] As Boolean 'Default false
    Public Sub New(Optional ByVal DefaultSetting As Boolean = False)
        Me.default = DefaultSetting
    End Sub
    Public Overrides Function ToString() As String
        Return Me.default.ToString()
    End Function
End Class
End Namespace
