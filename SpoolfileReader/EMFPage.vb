' Wraps one enhanced-metafile page read from a binary stream. The constructor reads an
' EMFMETAHEADER at the current position, then rewinds and copies the whole metafile into a byte
' array, which it parses into a GDI+ Metafile. The thumbnail and full-bitmap methods all draw from
' that Metafile, and SaveEMFToFile writes the byte array. All of these need a full load, because
' with LoadHeaderOnly both _EMF and _MetaFile stay Nothing.
Option Compare Text
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices

Public Class EMFPage

    ''' <summary>
    ''' Parsed from _EMF. Stays Nothing when the page was built with LoadHeaderOnly.
    ''' </summary>
    Private _MetaFile As Metafile
    Private _Header As EMFMETAHEADER
    Private _EMF() As Byte

    <DllImport("gdi32.dll")> _
    Private Shared Function CopyEnhMetaFile(ByVal hemfSrc As IntPtr, ByVal lpszFile As String) As IntPtr
    End Function

    <DllImport("gdi32.dll")> _
    Private Shared Function DeleteEnhMetaFile(ByVal hemf As IntPtr) As Integer
    End Function

    Public ReadOnly Property MetaFile() As Metafile
        Get
            Return _MetaFile
        End Get
    End Property

    Public ReadOnly Property EMFBytes() As Byte()
        Get
            Return _EMF
        End Get
    End Property

    Public Sub SaveEMFToFile(ByVal FileName As String)
        My.Computer.FileSystem.WriteAllBytes(FileName, _EMF, False)
    End Sub

    Public Sub SaveEMFHandleToFile(ByVal Handle As IntPtr, ByVal FileName As String)
        ' CopyEnhMetaFile writes a copy of the metafile behind Handle to FileName and returns a
        ' handle to that copy, which is deleted at once. The source handle remains the caller's to
        ' free, for example with DeleteEMFHandle.
        DeleteEnhMetaFile(CopyEnhMetaFile(Handle, FileName))
    End Sub

    Public Sub DeleteEMFHandle(ByVal Handle As IntPtr)
        DeleteEnhMetaFile(Handle)
    End Sub

    Public ReadOnly Property Header() As EMFMETAHEADER
        Get
            Return _Header
        End Get
    End Property

    Public Function Thumbnail(Optional ByVal ScaleFactor As Single = 0.05) As Image
        ' Scales the metafile's pixel size. For example, 2000 x 3000 at the default 0.05 gives a
        ' 100 x 150 thumbnail, and the Single products are converted implicitly to Integer.
        Return _MetaFile.GetThumbnailImage(_MetaFile.Width * ScaleFactor, _MetaFile.Height * ScaleFactor, AddressOf AbortThumbnail, IntPtr.Zero)
    End Function

    ''' <summary>
    ''' Takes Height before Width, while GetThumbnailImage takes width first.
    ''' </summary>
    Public Function Thumbnail(ByVal Height As Integer, ByVal Width As Integer) As Image
        Return _MetaFile.GetThumbnailImage(Width, Height, AddressOf AbortThumbnail, IntPtr.Zero)
    End Function

    Public Function GetImage() As Image
        Dim bm As New Bitmap(_MetaFile.Width, _MetaFile.Height)
        ' Matching the metafile's size and DPI lets the DrawImage below map the page onto the
        ' bitmap one to one.
        bm.SetResolution(_MetaFile.HorizontalResolution, _MetaFile.VerticalResolution)

        Dim Acanvas As Graphics

        Acanvas = Graphics.FromImage(bm)
        Acanvas.CompositingMode = CompositingMode.SourceOver
        Acanvas.CompositingQuality = CompositingQuality.HighQuality
        Acanvas.SmoothingMode = SmoothingMode.HighQuality
        Acanvas.InterpolationMode = InterpolationMode.HighQualityBicubic
        Acanvas.PixelOffsetMode = PixelOffsetMode.HighQuality

        Acanvas.DrawImage(_MetaFile, 0, 0, _MetaFile.Width, _MetaFile.Height)
        ' Only the Graphics is disposed; the returned bitmap belongs to the caller.
        Acanvas.Dispose()
        Return bm
    End Function

    Public Sub New(ByVal FileReader As System.IO.BinaryReader, Optional ByVal LoadHeaderOnly As Boolean = False)
        MyTrace(TraceLevel.Info, "creating new EMFPage")
        Dim Seek As Long
        Dim MemEMf As IO.MemoryStream

        ' Start of the metafile, kept so the header read can be undone.
        Seek = FileReader.BaseStream.Position
        _Header = New EMFMETAHEADER(FileReader)
        MyTrace(TraceLevel.Verbose, "  emf record count=" & _Header.RecordCount.ToString & ";emf file size=" & _Header.FileSize.ToString & ";emf header size=" & _Header.Size.ToString)

        ' Header-only leaves the stream positioned just past the header.
        If (LoadHeaderOnly = True) Then Return

        ' The header is part of the metafile bytes, so reading restarts at its first byte.
        FileReader.BaseStream.Seek(Seek, IO.SeekOrigin.Begin)
        Dim Available As Long = FileReader.BaseStream.Length - Seek
        ' Clamps to what the stream still holds. For example, FileSize 5000 with 3000 bytes left
        ' reads only 3000.
        Dim ByteCount As Long = Math.Min(CLng(_Header.FileSize), Available)
        _EMF = FileReader.ReadBytes(CInt(ByteCount))
        MemEMf = New IO.MemoryStream(_EMF)

        Try
            _MetaFile = New Metafile(MemEMf)
        Catch ex As Runtime.InteropServices.ExternalException

            ' Logs the GDI+ error code in decimal and hex before rethrowing.
            MyTrace(TraceLevel.Error, "errorcode=" & ex.ErrorCode.ToString & "(" & Hex(ex.ErrorCode) & ")")
            Throw ex
        End Try
        MemEMf.Close()
        MemEMf.Dispose()

        MyTrace(TraceLevel.Verbose, "  MetaFileDpiW=" & _MetaFile.HorizontalResolution.ToString & ";MetaFileDpiH=" & _MetaFile.VerticalResolution.ToString & ";MetaFileWidth=" & _MetaFile.Width.ToString & ";MetaFileHeight=" & _MetaFile.Height.ToString)
        MyTrace(TraceLevel.Verbose, "    EmfHdrDpiW=" & _Header.DPIX.ToString & ";EmfHdrDpiH=" & _Header.DPIY.ToString & ";EmfHdrWidth=" & _Header.WidthPx.ToString & ";EmfHdrHeight=" & _Header.HeightPx.ToString)

    End Sub

    ''' <summary>
    ''' Always returns False, so thumbnail generation is never aborted.
    ''' </summary>
    Private Function AbortThumbnail() As Boolean
        Return False
    End Function

End Class
