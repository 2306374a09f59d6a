' PageOrientation holds a list of OrientationOption entries, created empty by its constructor so
' options can be added at once; each option stores PORTRAIT, LANDSCAPE or AUTO as text with a
' default flag.
Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
Public Class PageOrientation
    Public [option] As List(Of OrientationOption)
    Public Overrides Function ToString() As String
        Dim ret As String = vbCrLf
        For Each o As OrientationOption In Me.option
            ret &= o.ToString() & vbCrLf
        Next
        Return ret
    End Function
    Public Sub New()
        Me.option = New List(Of OrientationOption)
    End Sub
End Class
Public Class OrientationOption
    Public type As String 'portrait,landscape or auto
    Public is_default As Boolean
    Public Enum OrientationType
        PORTRAIT
        LANDSCAPE
        AUTO
    End Enum
    ''' <summary>
    ''' With no arguments the option is PORTRAIT and not default, e.g. New OrientationOption()
    ''' prints type=PORTRAIT;default=False.
    ''' </summary>
    Public Sub New(Optional ByVal Orientation As OrientationType = OrientationType.PORTRAIT, Optional ByVal IsDefault As Boolean = False)
        Me.type = Orientation.ToString()
        Me.is_default = IsDefault
    End Sub
    Public Overrides Function ToString() As String
        Return "         type=" & Me.type & ";default=" & Me.is_default.ToString()
    End Function
End Class
End Namespace
