Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports CloudPrintService.GoogleCloudPrint

Partial Public Class PrinterUtil

    ''' <summary>
    ''' Prints a PDF job through a PrintDocument whose handlers (BeginPrint, PrintPage, EndPrint)
    ''' render each page with Sorax. The print area is the printable area (ApplyHardMargins) or
    ''' the whole sheet, in hundredths of an inch, moved by PdfLeftOffset/PdfTopOffset. A fax
    ''' printer collects the pages as TIFF files, sent at the end by FaxFinish.
    ''' </summary>
    Public Shared Sub PrintPDFPagesToPrinter(ByVal Printer As WindowsPrinter, ByVal Job As Job)

        Dim processing As New PrinterUtil
        Dim starttime As DateTime = Now

        If Tracing Then MyTrace(TraceLevel.Info, Printer.Name & ";" & Job.FilePath, 0)

        Try
            processing.mPrinter = Printer
            processing.mJob = Job
            processing.mSorax = New Sorax
            processing.mSorax.OpenPDF(Job.FilePath, processing.mPassword, processing.mPassword)
            Job.PageCount = processing.mSorax.PageCount
            Job.PrinterSettings.FromPage = 1
            Job.PrinterSettings.ToPage = Job.PageCount

            Dim Page As PageSettings = Job.PrinterSettings.DefaultPageSettings
            Dim Width, Height As Integer
            ' A driver that gives no printable area for the paper (Mono's for a custom size)
            ' prints on the whole sheet.
            If ApplyHardMargins AndAlso Not Page.PrintableArea.IsEmpty Then
                Width = Page.PrintableArea.Width
                Height = Page.PrintableArea.Height
                ' PrintableArea is given for portrait paper.
                If Page.Landscape Then
                    Width = Page.PrintableArea.Height
                    Height = Page.PrintableArea.Width
                End If
            Else
                Width = Page.Bounds.Width
                Height = Page.Bounds.Height
            End If
            processing.mPrintArea = New Rectangle(PdfLeftOffset, PdfTopOffset, Width, Height)
            processing.mColorPrinter = Job.PrinterSettings.SupportsColor
            processing.mDrawPageBoundary = DrawPageBoundary
            processing.mImageAttr = New ImageAttributes
            processing.mImageAttr.SetColorMatrix(processing.GrayScaleMatrix)
            ' MonochromeThreshold (1-10) turns the gray into black and white at that tenth.
            If MonochromeThreshold > 0 Then processing.mImageAttr.SetThreshold(MonochromeThreshold / 10)
            If Tracing Then MyTrace(TraceLevel.Info, "pages=" & Job.PageCount.ToString & ";printarea=" & processing.mPrintArea.ToString, 0)

            processing.mPrintPDFDocument = New PrintDocument
            processing.mPrintPDFDocument.PrinterSettings = Job.PrinterSettings
            processing.mPrintPDFDocument.DefaultPageSettings = Page
            processing.mPrintPDFDocument.DocumentName = Job.Title
            processing.mPrintPDFDocument.PrintController = New StandardPrintController
            processing.mPrintPDFDocument.Print()

            If Printer.IsMSFax Then processing.FaxFinish()
            If Tracing Then MyTrace(TraceLevel.Info, "Done printing: " & Job.PageCount.ToString & " pages in " & DateDiff(DateInterval.Second, starttime, Now).ToString & "s", 0)
        Catch ex As Exception
            ' Wrapped with an empty message, as the other print routines do.
            Throw New Exception("", ex)
        Finally
            If processing.mSorax IsNot Nothing Then processing.mSorax.ClosePDF()
            If processing.mPrintPDFDocument IsNot Nothing Then processing.mPrintPDFDocument.Dispose()
            processing.mPrintPDFDocument = Nothing
            processing = Nothing
        End Try

    End Sub

End Class
