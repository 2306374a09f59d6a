' Replacement for the PDFCreatorPilotLib COM component (PDFDocument4, a commercial EMF to PDF
' library), which Linux lacks. It does the work by handing on to PDFsharp (MIT): each EMF played
' onto a page is drawn by System.Drawing (libgdiplus under Mono) into an image at the page
' resolution, and the image is placed on the PDF page. Sizes and positions are in PageResolution
' units (dots per inch). The component's licence call SetLicenseData accepts any data and does
' nothing (it is that component's licence, not this product's).
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports PdfSharp.Drawing
Imports PdfSharp.Pdf

Public Interface PDFDocument4
    Property UseLogging As Boolean
    Property ProducePDFA As Boolean
    Property DefaultFontFace As String
    Property PageResolution As Integer
    Property PageWidth As Double
    Property PageHeight As Double
    ReadOnly Property PlayMetafileMethodResult As Integer
    Sub SetLicenseData(ByVal Licensee As String, ByVal LicenseKey As String)
    Sub SetTitle(ByVal Title As String, ByVal Flags As Integer)
    Sub SetSubject(ByVal Subject As String, ByVal Flags As Integer)
    Sub SetAuthor(ByVal Author As String, ByVal Flags As Integer)
    Function NewPage() As Integer
    Sub PlayMetaFileFromBuffer(ByRef Buffer As Object, ByVal Size As Integer, ByVal x As Double, ByVal y As Double, ByVal xscale As Double, ByVal yscale As Double)
    Function GetLastError() As String
    Sub SaveToFile(ByVal FileName As String, ByVal Open As Boolean)
End Interface

''' <summary>
''' A PDF document that starts with one page; NewPage adds the next one, and the page properties
''' and PlayMetaFileFromBuffer act on the last page.
''' </summary>
Public Class PDFDocument4Class
    Implements PDFDocument4

    Private ReadOnly mDocument As New PdfDocument
    Private mPage As PdfPage
    Private mLastError As String = ""

    Public Property UseLogging As Boolean Implements PDFDocument4.UseLogging
    Public Property ProducePDFA As Boolean Implements PDFDocument4.ProducePDFA
    ''' <summary>
    ''' Kept only: the fonts of a played EMF are chosen by System.Drawing.
    ''' </summary>
    Public Property DefaultFontFace As String = "" Implements PDFDocument4.DefaultFontFace
    Public Property PageResolution As Integer = 72 Implements PDFDocument4.PageResolution
    Public ReadOnly Property PlayMetafileMethodResult As Integer Implements PDFDocument4.PlayMetafileMethodResult

    Public Sub New()
        mPage = mDocument.AddPage()
    End Sub

    Public Property PageWidth As Double Implements PDFDocument4.PageWidth
        Get
            Return mPage.Width.Point * PageResolution / 72
        End Get
        Set(value As Double)
            mPage.Width = XUnit.FromPoint(value * 72 / PageResolution)
        End Set
    End Property

    Public Property PageHeight As Double Implements PDFDocument4.PageHeight
        Get
            Return mPage.Height.Point * PageResolution / 72
        End Get
        Set(value As Double)
            mPage.Height = XUnit.FromPoint(value * 72 / PageResolution)
        End Set
    End Property

    Public Sub SetLicenseData(ByVal Licensee As String, ByVal LicenseKey As String) Implements PDFDocument4.SetLicenseData
    End Sub

    Public Sub SetTitle(ByVal Title As String, ByVal Flags As Integer) Implements PDFDocument4.SetTitle
        mDocument.Info.Title = Title
    End Sub

    Public Sub SetSubject(ByVal Subject As String, ByVal Flags As Integer) Implements PDFDocument4.SetSubject
        mDocument.Info.Subject = Subject
    End Sub

    Public Sub SetAuthor(ByVal Author As String, ByVal Flags As Integer) Implements PDFDocument4.SetAuthor
        mDocument.Info.Author = Author
    End Sub

    ''' <summary>
    ''' Adds a page of the same size as the last one and returns its index.
    ''' </summary>
    Public Function NewPage() As Integer Implements PDFDocument4.NewPage
        Dim previous As PdfPage = mPage
        mPage = mDocument.AddPage()
        mPage.Width = previous.Width
        mPage.Height = previous.Height
        Return mDocument.PageCount - 1
    End Function

    ''' <summary>
    ''' Draws the EMF held in the first Size bytes of Buffer (a Byte array) on the page with its
    ''' top left corner at x, y, its pixel size scaled by xscale and yscale. PlayMetafileMethodResult
    ''' is 1 when it was drawn, else 0 with the reason in GetLastError.
    ''' </summary>
    Public Sub PlayMetaFileFromBuffer(ByRef Buffer As Object, ByVal Size As Integer, ByVal x As Double, ByVal y As Double, ByVal xscale As Double, ByVal yscale As Double) Implements PDFDocument4.PlayMetaFileFromBuffer
        _PlayMetafileMethodResult = 0
        mLastError = ""
        Try
            Using emf As New Metafile(New MemoryStream(CType(Buffer, Byte()), 0, Size))
                Dim width As Integer = Math.Max(1, CInt(emf.Width * xscale))
                Dim height As Integer = Math.Max(1, CInt(emf.Height * yscale))
                Using bitmap As New Bitmap(width, height), png As New MemoryStream
                    bitmap.SetResolution(PageResolution, PageResolution)
                    Using g As Graphics = Graphics.FromImage(bitmap)
                        g.Clear(Color.White)
                        g.DrawImage(emf, 0, 0, width, height)
                    End Using
                    bitmap.Save(png, ImageFormat.Png)
                    png.Position = 0
                    Using image As XImage = XImage.FromStream(png), gfx As XGraphics = XGraphics.FromPdfPage(mPage)
                        gfx.DrawImage(image, x * 72 / PageResolution, y * 72 / PageResolution, width * 72 / PageResolution, height * 72 / PageResolution)
                    End Using
                End Using
            End Using
            _PlayMetafileMethodResult = 1
        Catch ex As Exception
            mLastError = ex.Message
        End Try
    End Sub

    Public Function GetLastError() As String Implements PDFDocument4.GetLastError
        Return mLastError
    End Function

    ''' <summary>
    ''' Saves the document; Open (show it in a viewer) is not followed by a service.
    ''' </summary>
    Public Sub SaveToFile(ByVal FileName As String, ByVal Open As Boolean) Implements PDFDocument4.SaveToFile
        If ProducePDFA Then mDocument.SetPdfA()
        mDocument.Save(FileName)
    End Sub

End Class
