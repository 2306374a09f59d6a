' Duplex keeps a list of DuplexOption entries, at most one per duplex type when filled through
' AddOption, and each option records its type name and whether it is the default.
Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
Public Class Duplex
    Public [option] As List(Of DuplexOption) = New List(Of DuplexOption)
    Public Sub AddOption(ByVal DuplexOption As DuplexOption)
        ' Options match by type name, so the first option of a type wins; adding LONG_EDGE again
        ' with IsDefault True is ignored and that default flag is lost.
        For Each d As DuplexOption In Me.option
            If d.type = DuplexOption.type Then Return
        Next
        Me.option.Add(DuplexOption)
    End Sub
    Public Overrides Function ToString() As String
        Dim ret As String = vbCrLf
        For Each o As DuplexOption In Me.option
            ret &= o.ToString() & vbCrLf
        Next
        Return ret
    End Function
End Class
Public Class DuplexOption
    Public type As String
    Public is_default As Boolean
    Public Enum DuplexType
        NO_DUPLEX
        LONG_EDGE
        SHORT_EDGE
    End Enum
    Public Sub New(Optional ByVal Duplex As DuplexType = DuplexType.NO_DUPLEX, Optional ByVal IsDefault As Boolean = False)
        Me.type = Duplex.ToString()
        Me.is_default = IsDefault
    End Sub
    Public Overrides Function ToString() As String
        Return "         type=" & Me.type & ";default=" & Me.is_default.ToString()
    End Function
End Class
End Namespace
