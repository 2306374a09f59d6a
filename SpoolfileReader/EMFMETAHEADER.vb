Option Compare Text

''' <summary>
''' The ENHMETAHEADER record that starts each EMF page. The constructor reads it from the current
''' position and leaves the stream just past the header (nSize bytes).
''' </summary>
Public Class EMFMETAHEADER

    Public ReadOnly Property Size As Integer
    Public ReadOnly Property FileSize As Integer
    Public ReadOnly Property RecordCount As Integer
    Public ReadOnly Property DPIX As Integer
    Public ReadOnly Property DPIY As Integer
    Public ReadOnly Property WidthPx As Integer
    Public ReadOnly Property HeightPx As Integer

    Public Sub New(ByVal FileReader As System.IO.BinaryReader)
        Dim Start As Long = FileReader.BaseStream.Position
        FileReader.ReadInt32() 'iType, always EMR_HEADER
        _Size = FileReader.ReadInt32()
        FileReader.ReadBytes(16) 'rclBounds
        ' rclFrame is in 0.01 mm units
        Dim FrameLeft As Integer = FileReader.ReadInt32()
        Dim FrameTop As Integer = FileReader.ReadInt32()
        Dim FrameRight As Integer = FileReader.ReadInt32()
        Dim FrameBottom As Integer = FileReader.ReadInt32()
        FileReader.ReadInt32() 'dSignature " EMF"
        FileReader.ReadInt32() 'nVersion
        _FileSize = FileReader.ReadInt32()
        _RecordCount = FileReader.ReadInt32()
        FileReader.ReadBytes(16) 'nHandles, sReserved, nDescription, offDescription, nPalEntries
        Dim DevicePxX As Integer = FileReader.ReadInt32()
        Dim DevicePxY As Integer = FileReader.ReadInt32()
        Dim DeviceMmX As Integer = FileReader.ReadInt32()
        Dim DeviceMmY As Integer = FileReader.ReadInt32()
        ' For example, 5100 px over 216 mm gives 600 dpi.
        If DeviceMmX > 0 Then _DPIX = CInt(DevicePxX * 25.4 / DeviceMmX)
        If DeviceMmY > 0 Then _DPIY = CInt(DevicePxY * 25.4 / DeviceMmY)
        ' The frame turned into device pixels, e.g. 20320 (203.2 mm) at 600 dpi gives 4800.
        _WidthPx = CInt((FrameRight - FrameLeft) / 2540.0 * _DPIX)
        _HeightPx = CInt((FrameBottom - FrameTop) / 2540.0 * _DPIY)
        FileReader.BaseStream.Seek(Start + _Size, IO.SeekOrigin.Begin)
    End Sub

End Class
