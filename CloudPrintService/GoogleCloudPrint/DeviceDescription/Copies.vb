' Copies holds the default copy count and the maximum, 1 and 128 unless given, and ToString gives
' text such as "default=1;max=128".
Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
Public Class Copies
    Public [default] As Integer 'Default 1
    Public max As Integer
    Public Sub New(Optional ByVal DefaultSetting As Integer = 1, Optional ByVal Max As Integer = 128)
        Me.default = DefaultSetting
        Me.max = Max
    End Sub
    Public Overrides Function ToString() As String
        Return "default=" & Me.default.ToString() & ";max=" & Me.max.ToString()
    End Function
End Class
End Namespace
