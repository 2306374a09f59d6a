Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports Docnet.Core
Imports Docnet.Core.Models

''' <summary>
''' Renders the pages of a PDF file to bitmaps for printing, through PDFium (package
''' Docnet.Core). Pages are numbered from 1. A document reader renders at one scale, so a reader
''' is opened for each resolution asked for.
''' </summary>
Public Class Sorax

    Private mFileName As String
    Private mPassword As String
    Private mReader As Docnet.Core.Readers.IDocReader
    Private mReaderDpi As Single
    Public PageCount As Integer

    Public Sub OpenPDF(ByVal FileName As String, ByVal UserPassword As String, ByVal OwnerPassword As String)
        ClosePDF()
        mFileName = NativePath(FileName)
        mPassword = If(String.IsNullOrEmpty(UserPassword), OwnerPassword, UserPassword)
        OpenReader(72)
        PageCount = mReader.GetPageCount()
    End Sub

    Private Sub OpenReader(ByVal Dpi As Single)
        If mReader IsNot Nothing Then mReader.Dispose()
        ' PDF units are 1/72 inch, so the scaling factor is dpi / 72.
        mReader = DocLib.Instance.GetDocReader(mFileName, mPassword, New PageDimensions(Dpi / 72.0))
        mReaderDpi = Dpi
    End Sub

    ''' <summary>
    ''' Renders one page at Dpi on white, turned by Rotation degrees (a multiple of 90). Graphics
    ''' is the device the page is meant for; the bitmap's resolution is set to Dpi.
    ''' </summary>
    Public Function GetPageBitmap(ByVal Page As Integer, ByVal Graphics As Graphics, ByVal Rotation As Integer, ByVal Dpi As Single) As Image
        If Dpi <= 0 Then Dpi = Graphics.DpiX
        If Dpi <> mReaderDpi Then OpenReader(Dpi)
        Using PageReader = mReader.GetPageReader(Page - 1)
            Dim Width As Integer = PageReader.GetPageWidth()
            Dim Height As Integer = PageReader.GetPageHeight()
            Dim Bgra As Byte() = PageReader.GetImage()
            Using Rendered As New Bitmap(Width, Height, PixelFormat.Format32bppArgb)
                Dim Data As BitmapData = Rendered.LockBits(New Rectangle(0, 0, Width, Height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
                For Row As Integer = 0 To Height - 1
                    Marshal.Copy(Bgra, Row * Width * 4, Data.Scan0 + Row * Data.Stride, Width * 4)
                Next
                Rendered.UnlockBits(Data)
                ' PDFium leaves unpainted areas transparent; the page is laid on white paper. It stays
                ' 32 bpp: libgdiplus's RotateFlip corrupts memory on 24 bpp bitmaps.
                Dim Result As New Bitmap(Width, Height, PixelFormat.Format32bppArgb)
                Using g As Graphics = Graphics.FromImage(Result)
                    g.Clear(Color.White)
                    g.DrawImage(Rendered, 0, 0, Width, Height)
                End Using
                Select Case ((Rotation Mod 360) + 360) Mod 360
                    Case 90 : Result.RotateFlip(RotateFlipType.Rotate90FlipNone)
                    Case 180 : Result.RotateFlip(RotateFlipType.Rotate180FlipNone)
                    Case 270 : Result.RotateFlip(RotateFlipType.Rotate270FlipNone)
                End Select
                Result.SetResolution(Dpi, Dpi)
                Return Result
            End Using
        End Using
    End Function

    ''' <summary>
    ''' True when the first page is wider than it is high; False for what is no local file (a
    ''' URL job's address).
    ''' </summary>
    Public Function IsPDFLandscape(ByVal FileName As String) As Boolean
        If Not IO.File.Exists(NativePath(FileName)) Then Return False
        Using Reader = DocLib.Instance.GetDocReader(NativePath(FileName), New PageDimensions(1.0))
            Using PageReader = Reader.GetPageReader(0)
                Return PageReader.GetPageWidth() > PageReader.GetPageHeight()
            End Using
        End Using
    End Function

    ''' <summary>
    ''' PDFium opens the file itself, past Mono's mapping of "\" in paths, so the separators are
    ''' made the system's own (no change on Windows).
    ''' </summary>
    Private Shared Function NativePath(ByVal FileName As String) As String
        Return FileName.Replace("\"c, IO.Path.DirectorySeparatorChar)
    End Function

    Public Sub ClosePDF()
        If mReader IsNot Nothing Then mReader.Dispose()
        mReader = Nothing
        mReaderDpi = 0
        PageCount = 0
    End Sub

End Class
