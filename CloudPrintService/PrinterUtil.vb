' Prints cloud print jobs on Windows by several routes and converts Windows spool files into job
' files. For PDF jobs a PrintDocument raises BeginPrint, then PrintPage once per sheet, then
' EndPrint; PrintPage asks CheckPageRange which pages to draw, and PrintPDFPage renders each page
' into its slot, all sharing mCurrentPage, mJob and mPrinter. On fax printers BeginPrint calls
' FaxInitialize, each page adds a TIFF to mFaxPageFiles, and FaxFinish submits them after the last
' page. XPS submission and contact lookup run on single-threaded-apartment threads, after which
' the caller checks mXPSException for a failure. Option Compare Text makes string = and <>
' case-insensitive, though Replace and Contains stay case-sensitive.
Option Compare Text

Imports System.Drawing.Printing
Imports System.Printing
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports System.Collections.Generic
Imports System.Windows.Xps.Packaging
Imports System.Xml
Imports FAXCOMEXLib
Imports System.Security.Permissions
Imports System.Drawing.Imaging
Imports System.Xml.XPath
Imports System.Net.Mail
Imports System.Drawing.Drawing2D
Imports PDFCreatorPilotLib
Imports CloudPrintService.GoogleCloudPrint
Imports CloudPrintService.GoogleCloudPrint.DeviceDescription
Imports SpoolfileReader
Imports Microsoft.Communications.Contacts

Public Class PrinterUtil

    ''' <summary>
    ''' Each of its BeginPrint, PrintPage and EndPrint events is handled below, so printing with it
    ''' runs the range, fit and fax logic of this class.
    ''' </summary>
    Private WithEvents mPrintPDFDocument As PrintDocument
    ''' <summary>
    ''' Source page number being rendered; BeginPrint sets it to FromPage, PrintPage advances it
    ''' past skipped and printed pages, and CheckPageRange, GetPageBitmap and the fax TIFF name all
    ''' read it.
    ''' </summary>
    Private mCurrentPage As Integer
    Private mPassword As String
    ''' <summary>
    ''' Job being printed; it supplies page ranges, ticket, resolution and scaling, and receives the
    ''' physical and logical page counts.
    ''' </summary>
    Private mJob As Job
    Private mPrinter As WindowsPrinter
    ''' <summary>
    ''' Renderer whose GetPageBitmap supplies each page image in PrintPDFPage.
    ''' </summary>
    Private mSorax As Sorax
    Private mPDF As PDFDocument4
    ''' <summary>
    ''' Bitmap-backed Graphics made in BeginPrint only when UseDisplayDC is set, handed to the
    ''' renderer in place of the printer's, and disposed in EndPrint.
    ''' </summary>
    Private mGraphics As System.Drawing.Graphics
    Private mDisplayBitmap As Bitmap
    ''' <summary>
    ''' Carries an exception out of a worker thread: PrintXPS stores its failure here, and the
    ''' thread that called Join rethrows it; FaxInitialize checks it the same way after its contact
    ''' thread.
    ''' </summary>
    Private mXPSException As Exception
    ''' <summary>
    ''' When set, a black outline of the area a page was drawn into is added after the page, drawn
    ''' with the transform reset.
    ''' </summary>
    Private mDrawPageBoundary As Boolean
    ''' <summary>
    ''' Together with page settings that ask for no color, makes PrintPDFPage draw through
    ''' mImageAttr.
    ''' </summary>
    Private mColorPrinter As Boolean


    ''' <summary>
    ''' FaxInitialize runs before the first page so that PrintPDFPage can collect TIFF pages.
    ''' Rendering starts at FromPage. With UseDisplayDC, a Graphics made from a bitmap of the
    ''' embedded icon is used instead of the printer's for rendering, and EndPrint disposes it
    ''' and its bitmap.
    ''' </summary>
    Private Sub PrintPDFDocument_BeginPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles mPrintPDFDocument.BeginPrint

        If Tracing Then MyTrace(TraceLevel.Info, mPrintPDFDocument.PrinterSettings.PrinterName & ";from=" & mPrintPDFDocument.PrinterSettings.FromPage.ToString & ";to=" & mPrintPDFDocument.PrinterSettings.ToPage.ToString, 0)

        If mPrinter.IsMSFax Then
            FaxInitialize()
        End If

        ' With OriginAtMargins off, drawing coordinates start at the printable area's top-left
        ' corner rather than at the margins, and the positions computed in PrintPDFPage are
        ' measured from there.
        mPrintPDFDocument.OriginAtMargins = False
        mCurrentPage = mPrintPDFDocument.PrinterSettings.FromPage
        If UseDisplayDC Then
            ' The icon only seeds the bitmap; Using disposes it once converted, while the bitmap
            ' lives on until EndPrint.
            Using myIcon As New Icon(MyAssembly.GetManifestResourceStream(GetType(PrinterUtil), "printer.ico"))
                mDisplayBitmap = myIcon.ToBitmap()
            End Using
            mGraphics = Graphics.FromImage(mDisplayBitmap)
        End If

    End Sub

    ''' <summary>
    ''' Releases what BeginPrint made for UseDisplayDC; the Nothing checks cover runs where it was
    ''' not set, and clearing the fields keeps a later run from reaching disposed objects.
    ''' </summary>
    Private Sub PrintPDFDocument_EndPrint(ByVal sender As Object, ByVal e As PrintEventArgs) Handles mPrintPDFDocument.EndPrint

        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        If mGraphics IsNot Nothing Then
            mGraphics.Dispose()
        End If
        mGraphics = Nothing
        If mDisplayBitmap IsNot Nothing Then
            mDisplayBitmap.Dispose()
        End If
        mDisplayBitmap = Nothing

    End Sub

    ''' <summary>
    ''' Outcome of CheckPageRange for one page: EndofPages means nothing is left to draw, PrintPage
    ''' means draw it and continue, SkipPage means advance without drawing, and PrintLastPage means
    ''' draw it and end the job.
    ''' </summary>
    Private Enum PageRangeResult
        EndofPages
        PrintPage
        SkipPage
        PrintLastPage
    End Enum

    ''' <summary>
    ''' Decides what to do with a page; PrintPage only ever passes mCurrentPage, and the fallthrough
    ''' at the end reads mCurrentPage too. Example with ranges 1-2 and 4-open and ToPage 6: page 2
    ''' ends a range that is not the last, so it gives PrintPage; page 3 matches none and gives
    ''' SkipPage; pages 4 and 5 give PrintPage; page 6 closes the final range and gives
    ''' PrintLastPage.
    ''' </summary>
    Private Function CheckPageRange(ByVal PageNumber As Integer) As PageRangeResult

        Dim index As Integer
        Dim interval As DeviceDescription.PageRangeInterval = Nothing

        ' Without ranges every page from FromPage prints and reaching ToPage marks the last, so
        ' with ToPage 5 pages 1 to 4 give PrintPage and page 5 gives PrintLastPage.
        If mJob.PageRanges Is Nothing OrElse mJob.PageRanges.Count = 0 Then
            If mCurrentPage >= mPrintPDFDocument.PrinterSettings.ToPage Then
                Return PageRangeResult.PrintLastPage
            End If
            Return PageRangeResult.PrintPage
        End If

        With mJob
            For Each interval In mJob.PageRanges
                ' One-based count of intervals, so index equal to Count identifies the final
                ' interval, whose end page finishes the job.
                index = index + 1
                ' An open end (Nothing) runs to the last page.
                Dim last As Integer = If(interval.end, mPrintPDFDocument.PrinterSettings.ToPage)
                ' Start is inclusive and the end page is handled separately, so a page inside a
                ' range but before its end always continues the job.
                If PageNumber >= interval.start And PageNumber < last Then
                    Return PageRangeResult.PrintPage
                End If
                ' The end page of an earlier range still prints and lets later ranges follow; only
                ' the final range's end stops the job.
                If PageNumber = last Then
                    If index = mJob.PageRanges.Count Then
                        Return PageRangeResult.PrintLastPage
                    Else
                        Return PageRangeResult.PrintPage
                    End If
                End If
            Next
        End With

        ' A page outside every range is skipped until ToPage is reached, after which EndofPages
        ' stops the caller's skip loop.
        If mCurrentPage >= mPrintPDFDocument.PrinterSettings.ToPage Then
            Return PageRangeResult.EndofPages
        End If
        Return PageRangeResult.SkipPage

    End Function

    ''' <summary>
    ''' Fires once per physical sheet and fills its PagesPerSheet slots one after another, each slot
    ''' taking the next page CheckPageRange allows. For example, with two pages per sheet and pages
    ''' 1 to 3, the first sheet gets pages 1 and 2 with HasMorePages True, and the second gets page
    ''' 3, whose PrintLastPage result clears HasMorePages and leaves slot 2 empty.
    ''' </summary>
    Private Sub PrintPDFDocument_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles mPrintPDFDocument.PrintPage

        If Tracing Then MyTrace(TraceLevel.Info, "page=" & mCurrentPage.ToString, 0)

        ' Counted per sheet, whereas PrintPDFPage counts each drawn page in LogicalPagesPrinted.
        mJob.PhysicalPagesPrinted += 1

        Dim NupPosition As Integer
        ' NupPosition runs from 1 to PagesPerSheet, and forcing it to 99 below ends the sheet
        ' early once the job's last page is drawn. With PagesPerSheet 0 nothing is drawn and
        ' HasMorePages keeps its default of False, which ends the job.
        Do While NupPosition < mJob.JobTicket.PagesPerSheet
            NupPosition += 1
            Dim pgrr As PageRangeResult = CheckPageRange(mCurrentPage)
            ' Pages outside the ranges are stepped over without drawing until a printable page or
            ' EndofPages comes back; a nonzero PrintLoopDelay, in milliseconds, also pauses on
            ' each skipped page.
            Do While pgrr = PageRangeResult.SkipPage
                If Tracing Then MyTrace(TraceLevel.Verbose, "skipping page " & mCurrentPage.ToString, 0)
                If PrintLoopDelay Then Thread.Sleep(PrintLoopDelay)
                mCurrentPage += 1
                pgrr = CheckPageRange(mCurrentPage)
            Loop
            ' EndofPages draws nothing, so the slot stays blank on a partly filled sheet.
            If Not pgrr = PageRangeResult.EndofPages Then
                PrintPDFPage(e, NupPosition)
            End If
            ' Either ending result clears HasMorePages so PrintDocument prints no further sheet.
            If pgrr = PageRangeResult.PrintLastPage Or pgrr = PageRangeResult.EndofPages Then
                e.HasMorePages = False
                NupPosition = 99
            Else
                ' Set on every slot, so only the value left by the sheet's last slot counts;
                ' mCurrentPage moves on so the next slot or sheet starts at the following page.
                e.HasMorePages = True
                If PrintLoopDelay Then Thread.Sleep(PrintLoopDelay)
                mCurrentPage += 1
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Renders mCurrentPage into slot NupPosition of the sheet. PrintArea is a Rectangle copied
    ''' from mPrintArea, so ScalePrintArea's ByRef changes reshape only this page's copy.
    ''' PageFormattingMode picks the placement: below 2 the image is drawn at a point under a scale
    ''' transform, 2 stretches it into the print area, and any higher value draws it at its physical
    ''' size capped by the print area.
    ''' </summary>
    Private Sub PrintPDFPage(ByVal e As PrintPageEventArgs, ByVal NupPosition As Integer)

        Dim PrintArea As Rectangle = mPrintArea
        Dim xScaleFactor, yScaleFactor, ScaleFactor As Single
        Dim xStart, yStart As Integer

        If Tracing Then MyTrace(TraceLevel.Info, "page=" & mCurrentPage.ToString & ";landscape=" & e.PageSettings.Landscape.ToString & ";displaydc=" & UseDisplayDC.ToString & ";pfm=" & PageFormattingMode.ToString & ";nuppos=" & NupPosition.ToString, 0)

        ' Checked before each page is rendered; the PrintingException leaves through the PrintPage
        ' handler and ends the print run.
        If mPrinter.CancelJob Or mPrinter.Suspended Or StopPrinting Then
            If Tracing Then MyTrace(TraceLevel.Info, "job cancelled", 0)
            Throw New PrintingException("Print job cancelled")
        End If

        ' Starts as the job's horizontal resolution; the transform branches multiply it by the
        ' scale for the trace, and the physical-size branch divides the image's pixels by it to
        ' get inches.
        Dim targetdpi As Single = mJob.PageResolutionX

        Dim page As System.Drawing.Image
        ' Under UseDisplayDC the renderer is handed the bitmap Graphics from BeginPrint instead of
        ' the printer's.
        If UseDisplayDC Then
            page = mSorax.GetPageBitmap(mCurrentPage, mGraphics, mJob.Rotation, targetdpi)
        Else
            page = mSorax.GetPageBitmap(mCurrentPage, e.Graphics, mJob.Rotation, targetdpi)
        End If

        ' Modes 0 and 1, and any lower value, scale with a transform and draw at a point.
        If PageFormattingMode < 2 Then
            Dim clipw, cliph As Integer
            ' Each slot on the sheet sets its own scale, so the transform of the slot before must
            ' not compound with it.
            e.Graphics.ResetTransform()
            ' Fit to the printable clip: each factor compares clip size in page units with image
            ' pixels, and the smaller one is kept so the whole page fits. For example, a clip of
            ' 800 by 1050 and an image of 2550 by 3300 give 0.3137 and 0.3182, so 0.3137 is kept,
            ' and a ScalingFactor of 90 turns it into 0.2824.
            If mPrinter.IsScaled Then
                clipw = e.Graphics.VisibleClipBounds.Width
                cliph = e.Graphics.VisibleClipBounds.Height
                If Tracing Then MyTrace(TraceLevel.Info, "    clipareah=" & e.Graphics.VisibleClipBounds.Height.ToString & ";clipareaw=" & e.Graphics.VisibleClipBounds.Width.ToString & ";unit=" & e.Graphics.PageUnit.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, " marginbounds=" & e.MarginBounds.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, "      margins=" & e.PageSettings.Margins.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, "    printarea=" & PrintArea.ToString, 0)
                xScaleFactor = clipw / page.Width
                yScaleFactor = cliph / page.Height
                If Tracing Then MyTrace(TraceLevel.Info, "    imagevres=" & page.VerticalResolution.ToString & ";imagehres=" & page.HorizontalResolution.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, "pageimagesize=" & page.Size.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, "   ymaxpixels=" & cliph.ToString & ";xmaxpixels=" & clipw.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, "      yfactor=" & yScaleFactor.ToString & ";xfactor=" & xScaleFactor.ToString & ";jobscalingfactor=" & mJob.ScalingFactor.ToString, 0)
                If yScaleFactor > xScaleFactor Then
                    ScaleFactor = xScaleFactor
                Else
                    ScaleFactor = yScaleFactor
                End If
                ' ScalingFactor is a percentage, so 100 keeps the fitted size and smaller values
                ' shrink it further.
                ScaleFactor = ScaleFactor * (mJob.ScalingFactor / 100)
                targetdpi = targetdpi * ScaleFactor
                If Tracing Then MyTrace(TraceLevel.Info, "        scale=" & ScaleFactor.ToString & ";rdpi=" & mJob.PageResolutionX.ToString & ";odpi=" & targetdpi.ToString, 0)
                e.Graphics.ScaleTransform(ScaleFactor, ScaleFactor)
            Else
                ' Without fitting only the job's percentage applies, so 100 leaves the transform
                ' at identity.
                ScaleFactor = mJob.ScalingFactor / 100
                targetdpi = targetdpi * ScaleFactor
                If Tracing Then MyTrace(TraceLevel.Info, " scale=" & ScaleFactor.ToString & ";rdpi=" & mJob.PageResolutionX.ToString & ";odpi=" & targetdpi.ToString, 0)
                e.Graphics.ScaleTransform(ScaleFactor, ScaleFactor)
            End If

            ' Offsets apply only when shrinking; at 100 percent or more the page is drawn at the
            ' origin.
            If mJob.ScalingFactor < 100 Then
                ' The offset is computed before the transform scales it. For example, an area 800
                ' wide at 0.8 gives xStart 320, which the transform places 256 page units from the
                ' left.
                If ScalePosition = 1 Then
                    xStart = PrintArea.Width * ScaleFactor / 2
                    yStart = PrintArea.Height * ScaleFactor / 2
                End If
                ' With several pages per sheet each page starts at its own slot. ScalePrintArea
                ' gives the slot unscaled, so dividing by the scale places it under the transform.
                If mJob.JobTicket.PagesPerSheet > 1 Then
                    ScalePrintArea(mJob.ScalingFactor / 100, NupPosition, e.PageSettings.Landscape, PrintArea)
                    xStart = PrintArea.X / ScaleFactor
                    yStart = PrintArea.Y / ScaleFactor
                End If
            End If

            ' DrawImage given only a point draws the image at its original physical size, set by
            ' its resolution, and the scale transform then applies to both size and position.
            e.Graphics.DrawImage(page, xStart, yStart)

            ' Resetting the transform first draws the outline in unscaled page units, where
            ' PrintArea is measured, rather than shrinking it with the page.
            If mDrawPageBoundary Then
                e.Graphics.ResetTransform()
                e.Graphics.DrawRectangle(Pens.Black, PrintArea)
            End If

        Else

            Dim xdim, ydim As Single
            ' Mode 2 stretches the whole image into PrintArea, or into the slot ScalePrintArea
            ' gives, regardless of the image's own resolution.
            If PageFormattingMode = 2 Then
                xScaleFactor = PrintArea.Width / page.Width
                yScaleFactor = PrintArea.Height / page.Height
                If Tracing Then MyTrace(TraceLevel.Info, "     imagevres=" & page.VerticalResolution.ToString & ";imagehres=" & page.HorizontalResolution.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, " pageimagesize=" & page.Size.ToString & ";pagephydim=" & page.PhysicalDimension.ToString & ";bounds=" & page.GetBounds(GraphicsUnit.Pixel).ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, "       margins=" & e.PageSettings.Margins.ToString & " (1/100in)", 0)
                If Tracing Then MyTrace(TraceLevel.Info, "     printarea=" & PrintArea.ToString & " (1/100in)", 0)
                If Tracing Then MyTrace(TraceLevel.Info, "       xfactor=" & xScaleFactor.ToString & ";yfactor=" & yScaleFactor.ToString & ";jobscalingfactor=" & mJob.ScalingFactor.ToString, 0)
                ' Source rectangle covering every pixel of the image, so nothing is cropped.
                Dim targetrect As New Rectangle(0, 0, page.Width, page.Height)
                ' Stretching resamples the image, and bicubic interpolation keeps that smooth; the
                ' setting stays on this Graphics for the rest of the page.
                e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                ' Any percentage other than 100 goes to ScalePrintArea, which changes only areas
                ' below 100 percent, so enlarging keeps the full area.
                If mJob.ScalingFactor <> 100 Then
                    ScaleFactor = mJob.ScalingFactor / 100
                    ScalePrintArea(ScaleFactor, NupPosition, e.PageSettings.Landscape, PrintArea)
                End If
                ' A color printer whose page settings ask for no color draws through mImageAttr;
                ' otherwise the image is drawn as it is.
                If mColorPrinter And Not e.PageSettings.Color Then
                    e.Graphics.DrawImage(page, PrintArea, targetrect.X, targetrect.Y, targetrect.Width, targetrect.Height, GraphicsUnit.Pixel, mImageAttr)
                Else
                    e.Graphics.DrawImage(page, PrintArea, targetrect, GraphicsUnit.Pixel)
                End If
                If mDrawPageBoundary Then
                    e.Graphics.ResetTransform()
                    e.Graphics.DrawRectangle(Pens.Black, PrintArea)
                End If
            Else
                ' Physical size: pixels divided by dpi give inches, and times 100 give the
                ' hundredths of an inch the print area uses. For example, 2550 by 3300 pixels at
                ' 300 dpi are 8.5 by 11 inches, a rectangle of 850 by 1100; against an 800 by 1050
                ' area both sides are cut back to the area.
                xdim = page.Width / targetdpi
                ydim = page.Height / targetdpi
                xScaleFactor = PrintArea.Width / page.Width
                yScaleFactor = PrintArea.Height / page.Height
                If Tracing Then MyTrace(TraceLevel.Info, "      imagevres=" & page.VerticalResolution.ToString & ";imagehres=" & page.HorizontalResolution.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, "  pageimagesize=" & page.Size.ToString & ";pagephydim=" & page.PhysicalDimension.ToString & ";bounds=" & page.GetBounds(GraphicsUnit.Pixel).ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, "  pageimagesize={width=" & xdim.ToString & "in, height=" & ydim.ToString & "in}", 0)
                If Tracing Then MyTrace(TraceLevel.Info, "        margins=" & e.PageSettings.Margins.ToString & " (1/100in)", 0)
                If Tracing Then MyTrace(TraceLevel.Info, "      printarea=" & PrintArea.ToString & " (1/100in)", 0)
                If Tracing Then MyTrace(TraceLevel.Info, "        xfactor=" & xScaleFactor.ToString & ";yfactor=" & yScaleFactor.ToString & ";jobscalingfactor=" & mJob.ScalingFactor.ToString, 0)
                Dim targetrect As New Rectangle(0, 0, page.Width, page.Height)
                Dim printrect As New Rectangle(0, 0, xdim * 100, ydim * 100)
                ' Each side is capped on its own and the image is then stretched into printrect,
                ' so an oversized image is squeezed to fit that side instead of being cropped, and
                ' its aspect ratio can change.
                If printrect.Width > PrintArea.Width Then
                    printrect.Width = PrintArea.Width
                End If
                If printrect.Height > PrintArea.Height Then
                    printrect.Height = PrintArea.Height
                End If
                If Tracing Then MyTrace(TraceLevel.Info, "customprintarea=" & printrect.ToString, 0)
                e.Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
                If mJob.ScalingFactor <> 100 Then
                    ScaleFactor = mJob.ScalingFactor / 100
                    ' The shrink or n-up slot is applied to the physical-size rectangle, not to
                    ' PrintArea, so the outline below matches what was drawn.
                    ScalePrintArea(ScaleFactor, NupPosition, e.PageSettings.Landscape, printrect)
                End If
                If mColorPrinter And Not e.PageSettings.Color Then
                    e.Graphics.DrawImage(page, printrect, targetrect.X, targetrect.Y, targetrect.Width, targetrect.Height, GraphicsUnit.Pixel, mImageAttr)
                Else
                    e.Graphics.DrawImage(page, printrect, targetrect, GraphicsUnit.Pixel)
                End If
                If mDrawPageBoundary Then
                    e.Graphics.ResetTransform()
                    e.Graphics.DrawRectangle(Pens.Black, printrect)
                End If
            End If


        End If

        ' Each rendered page is also kept as a TIFF for the fax body, named by replacing ".pdf" in
        ' the job path. For example, job.pdf page 3 becomes job-page3.tiff. String.Replace is
        ' case-sensitive, so the path must contain ".pdf" in lowercase. The paths are kept in
        ' print order for FaxFinish. Image.Save hands the path to native code as it is, so
        ' backslashes (MONO_IOMAP) become the system's separator.
        If mPrinter.IsMSFax Then
            Dim pagefile As String = mJob.FilePath.Replace(".pdf", "-page" & mCurrentPage.ToString & ".tiff").Replace("\"c, Path.DirectorySeparatorChar)
            page.Save(pagefile, ImageFormat.Tiff)
            mFaxPageFiles.Add(pagefile)
        End If

        ' The image is disposed only after any fax TIFF has been written from it.
        page.Dispose()
        ' Counts pages drawn, so with two pages per sheet three pages make two physical and three
        ' logical pages.
        mJob.LogicalPagesPrinted += 1

    End Sub

    ''' <summary>
    ''' Shrinks a print area in place for ScaleFactor below 1 and, with 2 or 4 pages per sheet,
    ''' moves it to slot NupPosition. Slot locations use the already shrunk size as their step, so
    ''' with 4 pages per sheet a 1000 by 800 area at 0.5 becomes 500 by 400 and slot 4 starts at
    ''' (500,400). Factors of 1 or more, and PagesPerSheet values other than 1, 2 and 4, leave the
    ''' area unchanged.
    ''' </summary>
    Public Sub ScalePrintArea(ByVal ScaleFactor As Single, ByVal NupPosition As Integer, ByVal Landscape As Boolean, ByRef PrintArea As Rectangle)

        If Tracing Then MyTrace(TraceLevel.Info, "sc=" & ScaleFactor.ToString & "pa=" & PrintArea.ToString & ";spos=" & ScalePosition.ToString & ";nuppos=" & NupPosition.ToString, 0)

        If ScaleFactor >= 1 Then
            ' no scaling, enlarging
        Else
            ' A single page per sheet only shrinks, keeping its location unless ScalePosition is
            ' 1.
            If mJob.JobTicket.PagesPerSheet = 1 Then
                PrintArea.Size = New Size(PrintArea.Width * ScaleFactor, PrintArea.Height * ScaleFactor)
                If ScalePosition = 1 Then
                    ' Centering puts half the freed width and height before the page, which
                    ' assumes the area starts at (0,0). For example, 800x1000 at 0.8 becomes
                    ' 640x800 at (80,100).
                    PrintArea.Location = New Point(PrintArea.Width * (1 - ScaleFactor) / ScaleFactor / 2, PrintArea.Height * (1 - ScaleFactor) / ScaleFactor / 2)
                End If
            ElseIf mJob.JobTicket.PagesPerSheet = 2 Then
                ' Landscape sheets put the two pages side by side, splitting the width; portrait
                ' sheets stack them, splitting the height, and the other side keeps its full
                ' length. For example, a landscape area 1000 wide at 0.5 gives slots 500 wide at x
                ' 0 and x 500; positions other than 1 and 2 leave the area unchanged.
                If Landscape Then
                    Select Case NupPosition
                        Case 1
                            PrintArea.Size = New Size(PrintArea.Width * ScaleFactor, PrintArea.Height)
                            PrintArea.Location = New Point(0, 0)
                        Case 2
                            PrintArea.Size = New Size(PrintArea.Width * ScaleFactor, PrintArea.Height)
                            PrintArea.Location = New Point(PrintArea.Width, 0)
                    End Select
                Else
                    Select Case NupPosition
                        Case 1
                            PrintArea.Size = New Size(PrintArea.Width, PrintArea.Height * ScaleFactor)
                            PrintArea.Location = New Point(0, 0)
                        Case 2
                            PrintArea.Size = New Size(PrintArea.Width, PrintArea.Height * ScaleFactor)
                            PrintArea.Location = New Point(0, PrintArea.Height)
                    End Select
                End If
            ElseIf mJob.JobTicket.PagesPerSheet = 4 Then
                ' Four pages shrink both sides, and positions 1 to 4 fill the sheet left to right,
                ' then top to bottom; any other position keeps the shrunk size at the original
                ' location.
                PrintArea.Size = New Size(PrintArea.Width * ScaleFactor, PrintArea.Height * ScaleFactor)
                Select Case NupPosition
                    Case 1
                        PrintArea.Location = New Point(0, 0)
                    Case 2
                        PrintArea.Location = New Point(PrintArea.Width, 0)
                    Case 3
                        PrintArea.Location = New Point(0, PrintArea.Height)
                    Case 4
                        PrintArea.Location = New Point(PrintArea.Width, PrintArea.Height)
                End Select
            End If

            If Tracing Then MyTrace(TraceLevel.Info, "printarea=" & PrintArea.ToString, 0)
        End If

    End Sub
    ''' <summary>
    ''' Submits an XPS job file straight to the Windows queue instead of rendering it. It fills a
    ''' fresh instance with the printer and job, runs PrintXPS on a single-threaded-apartment thread
    ''' and blocks on Join until it ends, so the caller sees the result synchronously.
    ''' </summary>
    Public Shared Sub PrintXPSPagesToPrinter(ByVal Printer As WindowsPrinter, ByVal Job As Job)

        Dim processing As New PrinterUtil
        Dim starttime As DateTime = Now
        Dim printThread As Thread

        If Tracing Then MyTrace(TraceLevel.Info, Printer.Name & ";" & Job.FilePath, 0)

        ' Under the Free license the page count is forced to 1 before it becomes ToPage.
        If Main.License = LicenseCode.Free Then
            Job.PageCount = 1
        End If
        ' The page range is set on the job's own printer settings.
        Job.PrinterSettings.FromPage = 1
        Job.PrinterSettings.ToPage = Job.PageCount

        processing.mPrinter = Printer
        processing.mJob = Job
        processing.mXPSException = Nothing

        If Tracing Then MyTrace(TraceLevel.Info, "Start printing thread", 0)

        Try
            printThread = New Thread(AddressOf processing.PrintXPS)
            printThread.SetApartmentState(System.Threading.ApartmentState.STA)
            printThread.Start()
            printThread.Join()
            If Tracing Then MyTrace(TraceLevel.Info, "Thread ended", 0)
            ' An exception on the worker thread would not reach this Try, so PrintXPS stores it
            ' and it is rethrown here once the thread has finished.
            If processing.mXPSException IsNot Nothing Then
                Throw processing.mXPSException
            End If
            If Tracing Then MyTrace(TraceLevel.Info, "Done printing: " & Job.PageCount.ToString & " pages in " & DateDiff(DateInterval.Second, starttime, Now).ToString & "s", 0)
        Catch ex As Exception
            ' Every failure reaches the caller as an Exception with an empty message and the real
            ' error as its InnerException.
            Throw New Exception("", ex)
        Finally
            processing = Nothing
            printThread = Nothing
            GC.Collect()
        End Try

    End Sub

    ''' <summary>
    ''' Runs on the worker thread and lets no exception escape; a failure goes to mXPSException for
    ''' PrintXPSPagesToPrinter. When the job's owner differs from this service's account, the robot
    ''' user under OAuth2 or the login email otherwise, the owner is added to the title: "Report"
    ''' owned by "owner" becomes "Report (owner)", or "(owner) Report" with InvertJobTitle. The
    ''' comparison ignores case under Option Compare Text.
    ''' </summary>
    Private Sub PrintXPS()

        Dim server As New LocalPrintServer
        Dim queue As PrintQueue
        Dim result As ValidationResult
        Dim jobInfo As PrintSystemJobInfo
        Dim newtitle As String
        Dim username As String

        If Tracing Then MyTrace(TraceLevel.Info, mPrinter.Name & ";" & mJob.Title & ";" & mJob.FilePath, 0)

        If GCP.OAuth2Authentication Then
            username = GCP.RobotUser
        Else
            username = LoginEmail
        End If
        If Not username = mJob.OwnerId Then
            If InvertJobTitle Then
                newtitle = "(" & mJob.OwnerId & ") " & mJob.Title
            Else
                newtitle = mJob.Title & " (" & mJob.OwnerId & ")"
            End If
        Else
            newtitle = mJob.Title
        End If

        Try
            queue = server.GetPrintQueue(mPrinter.Name)
            ' The job's ticket is merged over the queue's current user ticket and validated for
            ' the device, and Commit saves the validated ticket to the queue as its user default
            ' before the job is added.
            result = queue.MergeAndValidatePrintTicket(queue.UserPrintTicket, mJob.JobTicket)
            If Tracing Then MyTrace(TraceLevel.Info, "  ticket validation=" & result.ConflictStatus.ToString, 0)
            queue.UserPrintTicket = result.ValidatedPrintTicket
            queue.Commit()
            ' The whole file is added as one job, and all three page counts take the number of
            ' pages the queue reports for it.
            jobInfo = queue.AddJob(newtitle, mJob.FilePath, False)
            mJob.PageCount = jobInfo.NumberOfPages
            mJob.PhysicalPagesPrinted = jobInfo.NumberOfPages
            mJob.LogicalPagesPrinted = jobInfo.NumberOfPages
        Catch ex As Exception
            ' Failures are traced even with tracing off and also written to the event log.
            MyTrace(TraceLevel.Error, ex.ToString, 0)
            WriteEventLog("PrintXPS function failed:" & vbCrLf & ExDesc(ex, True, True, False), Diagnostics.EventLogEntryType.Error)
            mXPSException = ex
        Finally
            jobInfo = Nothing
            queue = Nothing
            GC.Collect()
        End Try

    End Sub

    ''' <summary>
    ''' Sends the file's bytes unchanged to the printer. The helper's status is read as a Boolean,
    ''' so any nonzero value is failure and 0 is success; the PrintingException raised then is
    ''' caught below and, like any other error, reaches the caller as the InnerException of an
    ''' Exception with an empty message.
    ''' </summary>
    Public Shared Sub PrintRAWFileToPrinter(ByVal Printer As WindowsPrinter, ByVal Job As Job)

        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        Dim status As Integer

        Try
            status = RawPrinterHelper.SendFileToPrinter(Printer.WindowsName, Job.Title, Job.FilePath)
            If status Then
                Throw New PrintingException("RAW print to " & Printer.WindowsName & " failed (" & status.ToString & ")")
            End If
        Catch ex As Exception
            Throw New Exception("", ex)
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' Emails the job file as an attachment instead of printing it. SMTP must be enabled, the HTML
    ''' template file is read from the application folder and its placeholders filled, recipients
    ''' come from the job or else the printer, and for PDF files the page count is read after the
    ''' message has been sent. Any failure reaches the caller as the InnerException of an Exception
    ''' with an empty message.
    ''' </summary>
    Public Shared Sub PrintToEmail(ByVal Printer As WindowsPrinter, ByVal Job As Job)

        Dim msg As MailMessage = New MailMessage
        Dim mailattachment As Attachment
        Dim emailtemplate As String
        Dim recipients As String
        Dim pdfreader As Sorax
        If Tracing Then MyTrace(TraceLevel.Info, Printer.Name & ";job=" & Job.Id, 0)

        Try

            If Not Main.SmtpEnabled Then
                Throw New PrintingException("SMTP is Not Enabled.")
            End If

            msg.Sender = New System.Net.Mail.MailAddress(Main.SmtpSender)
            msg.From = New System.Net.Mail.MailAddress(Main.SmtpFrom)
            msg.Subject = Main.SmtpSubject

            ' A missing template file throws here, before anything is sent.
            emailtemplate = My.Computer.FileSystem.ReadAllText(My.Application.Info.DirectoryPath & "\" & Main.EmailTemplateFile)
            ' Job-supplied values are HTML-encoded because the body is HTML, while the assembly
            ' details and SMTP addresses go in as they are. Replace is case-sensitive, so the
            ' template's placeholders must be upper-case exactly as written here.
            emailtemplate = emailtemplate.Replace("[TITLE]", System.Net.WebUtility.HtmlEncode(Job.Title))
            emailtemplate = emailtemplate.Replace("[FROM]", System.Net.WebUtility.HtmlEncode(Job.OwnerId))
            emailtemplate = emailtemplate.Replace("[CONTENTTYPE]", System.Net.WebUtility.HtmlEncode(Job.ContentType))
            emailtemplate = emailtemplate.Replace("[VERSION]", AssemblyInfoVersion())
            emailtemplate = emailtemplate.Replace("[COPYRIGHT]", AssemblyCopyRight())
            emailtemplate = emailtemplate.Replace("[PRODUCT]", AssemblyProduct(False))
            emailtemplate = emailtemplate.Replace("[JOBID]", System.Net.WebUtility.HtmlEncode(Job.Id))
            emailtemplate = emailtemplate.Replace("[EMAILFROM]", SmtpFrom)
            emailtemplate = emailtemplate.Replace("[SENDER]", SmtpSender)
            msg.IsBodyHtml = True
            msg.Body = emailtemplate

            ' Recipients on the job take precedence over the printer's list.
            If String.IsNullOrEmpty(Job.EmailRecipients) Then
                If Tracing Then MyTrace(TraceLevel.Info, "pto=" & Printer.Recipients, 0)
                recipients = Printer.Recipients
            Else
                If Tracing Then MyTrace(TraceLevel.Info, "jto=" & Job.EmailRecipients, 0)
                recipients = Job.EmailRecipients
            End If

            If String.IsNullOrEmpty(recipients) Then
                Throw New PrintingException("No Email Recipient Defined.")
            End If

            ' MailAddressCollection.Add accepts several addresses separated by commas, so the
            ' string can hold a whole list.
            msg.To.Add(recipients)
            ' Records on the job which recipients were actually used.
            Job.EmailRecipients = recipients

            mailattachment = New Attachment(Job.FilePath)
            msg.Attachments.Add(mailattachment)

            SendMail(SmtpServer, SmtpPort, SmtpSSL, SmtpLogin, SmtpPassword, msg)

            ' Only PDF attachments have their pages counted; other files leave
            ' PhysicalPagesPrinted as it was.
            If Path.GetExtension(Job.FilePath).ToLower = ".pdf" Then
                pdfreader = New Sorax
                pdfreader.OpenPDF(Job.FilePath, Nothing, Nothing)
                Job.PhysicalPagesPrinted = pdfreader.PageCount
                pdfreader.ClosePDF()
            End If
        Catch ex As Exception
            Throw New Exception("", ex)
        Finally
        End Try

    End Sub
    ''' <summary>
    ''' Converts a Windows spool file into the job file the rest of the service prints and fills
    ''' Parms from the job's DEVMODE. After loading it checks license and print processor, picks
    ''' DocType from the driver and data type, then either plays each EMF page into a PDF saved as
    ''' .pdx, or writes the raw spool data unchanged as .xpx for the cloud printer driver or as .pdx
    ''' otherwise. Parms.JobFilePath ends up naming the new file, and the spool file is deleted
    ''' unless verbose tracing keeps it on the EMF path.
    ''' </summary>
    Friend Shared Sub SPL2PDFTXT(ByVal Parms As JobParms)

        Dim spl As New EMFSpoolfileReader
        Dim pagenum As Integer
        Dim spoolpage As EMFPage = Nothing
        Dim firstpage As Boolean = True
        Dim hdc As System.IntPtr
        Dim versionid As Util.OSTypes
        Dim pdfdoc As PDFDocument4
        Dim resolutionscale As Double
        Dim xhardmargin, yhardmargin As Double
        Dim pdfleftmargin, pdftopmargin As Double
        Dim win32error As Integer
        Dim Extension As String
        Dim rawFileName As String

        If Tracing Then MyTrace(TraceLevel.Info, Parms.JobFilePath, 0)

        spl.TraceFlag = TraceFlag
        OSVersionString(versionid)
        spl.LoadPages(Parms.JobFilePath, versionid, False)

        If Tracing Then MyTrace(TraceLevel.Info, "       document=" & spl.PrintJobName, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "       username=" & spl.PrintJobUser, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "         system=" & spl.PrintJobSystem, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "         driver=" & spl.PrintJobDriver, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "      processor=" & spl.PrintJobProcessor, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "       datatype=" & spl.PrintJobDataType, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "      attrvalid=" & spl.PrintJobAttributesValid.ToString, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "        booklet=" & spl.PrintJobBooklet.ToString, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "      nupborder=" & spl.PrintJobNupBorder.ToString, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "   nupdirection=" & spl.PrintJobNupDirection.ToString, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "      pageorder=" & spl.PrintJobPageOrder.ToString, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "   pagesperside=" & spl.PrintJobPagesPerSide.ToString, 0)

        ' Licenses other than Pro, Ent and Free reject spool files whose source system is neither
        ' this machine's name nor its IP address; an empty system name always passes, and the
        ' comparisons ignore case.
        If Not License = LicenseCode.Pro And Not License = LicenseCode.Ent And Not License = LicenseCode.Free And Not spl.PrintJobSystem = "" Then
            If Not spl.PrintJobSystem = Environment.MachineName And Not spl.PrintJobSystem = GetMyIpAddress(False) Then
                Throw New Exception("Shared Virtual Printer only allowed with Pro/Ent license.")
            End If
        End If

        Parms.FromSPL = True
        Parms.JobTitle = spl.PrintJobName

        ' Jobs from the cloud printer driver skip the processor check. On Windows versions other
        ' than 8, 8.1 and 10 the job must come through cpwPrint; on those three, winPrint with
        ' XPS2GDI data is also accepted.
        If Not spl.PrintJobDriver = "Google Cloud Printer" Then
            If Not versionid = Util.OSTypes.Windows8 And Not versionid = Util.OSTypes.Windows81 And Not versionid = Util.OSTypes.Windows10 AndAlso Not spl.PrintJobProcessor = "cpwPrint" Then
                Throw New Exception("Print job not created with cpwPrint processor.")
            End If
            If versionid = Util.OSTypes.Windows8 Or versionid = Util.OSTypes.Windows81 Or versionid = Util.OSTypes.Windows10 Then
                If spl.PrintJobProcessor = "winPrint" And spl.PrintJobDataType = "XPS2GDI" Then
                    ' expected
                ElseIf Not spl.PrintJobProcessor = "cpwPrint" Then
                    Throw New Exception("Print job not created with cpwPrint processor.")
                End If
            End If
        End If

        ' The driver name decides first, then the data type; Contains is case-sensitive even
        ' though = is not. XPS2GDI is handled like EMF, and any other unknown type stops the
        ' conversion.
        If spl.PrintJobDriver = "Google Cloud Printer" Then
            Parms.DocType = "XPS"
        ElseIf spl.PrintJobDataType.Contains("EMF") Or spl.PrintJobDataType.Contains("XPS2GDI") Then
            Parms.DocType = "PDF"
        ElseIf spl.PrintJobDataType.Contains("RAW") Then
            Parms.DocType = "RAW"
        Else
            Throw New Exception("Print job not created with EMF or RAW format (" & spl.PrintJobDataType & ").")
        End If

        ' DEVMODE settings are copied whatever the document type turns out to be.
        Parms.Copies = spl.DevMode.Copies.ToString
        Parms.Zoom = Integer.Parse(spl.DevMode.Scale.ToString)
        Parms.Source = spl.DevMode.Source
        Parms.PaperName = spl.DevMode.FormName
        Parms.PaperSchemaName = spl.DevMode.PaperSizeSchemaName
        Parms.PaperSizeHeightMicrons = spl.DevMode.PaperHeightMicrons
        Parms.PaperSizeWidthMicrons = spl.DevMode.PaperWidthMicrons
        Parms.Collate = spl.DevMode.Collate
        Parms.Color = spl.DevMode.Color
        Parms.Duplex = spl.DevMode.Duplex
        Parms.Nup = spl.DevMode.Nup
        Parms.TToption = spl.DevMode.TTOption
        Parms.NupDirection = spl.PrintJobNupDirection
        Parms.PageOrder = spl.PrintJobPageOrder
        Parms.PagesPerSide = spl.PrintJobPagesPerSide
        Parms.Booklet = spl.PrintJobBooklet
        Parms.Border = spl.PrintJobNupBorder
        Parms.Resolution = spl.DevMode.Resolution

        ' Only landscape is set here; the EMF loop below sets the orientation again for every
        ' page.
        If spl.DevMode.Orientation = SpoolfileReader.DevMode.DM_ORIENTATION.LANDSCAPE Then
            Parms.Orientation = Main.PageOrientation.Landscape
        End If

        If Parms.DocType = "PDF" Then

            If Tracing Then MyTrace(TraceLevel.Info, "  processing as EMF->PDF", 0)

            pdfdoc = New PDFDocument4Class()

            ' The PDF library logs whenever tracing is on at any level.
            If Not TraceFlag.Level = TraceLevel.Off Then
                pdfdoc.UseLogging = True
            End If

            pdfdoc.SetLicenseData("Example Licensee", "YOUR-LICENSE-KEY")
            pdfdoc.ProducePDFA = True
            pdfdoc.SetSubject("Cloud Print for Windows", 0)
            pdfdoc.SetTitle(spl.PrintJobName, 0)
            pdfdoc.SetAuthor(spl.PrintJobUser & " on " & spl.PrintJobSystem, 0)
            ' Text-only driver output gets PCPDefaultFont as its default font face; the driver
            ' name comparison ignores case.
            If spl.PrintJobDriver = "Generic / Text Only" Then
                pdfdoc.DefaultFontFace = PCPDefaultFont
            End If

            ' Pages come one per pass into spoolpage until GetNextPage returns False.
            Do While spl.GetNextPage(spoolpage)

                pagenum += 1

                ' The new document already provides the first page, so NewPage runs only from the
                ' second pass on.
                If Not firstpage Then
                    pdfdoc.NewPage()
                End If

                If Tracing Then MyTrace(TraceLevel.Info, "", 0)
                If Tracing Then MyTrace(TraceLevel.Info, "        emfpage=" & pagenum.ToString, 0)
                firstpage = False
                pdfdoc.PageResolution = MaxResolution

                Dim emfresolution As Integer
                ' EMF resolution is the larger of its two axes, truncated; resolutionscale maps
                ' EMF pixels to MaxResolution pixels, so a 300 dpi page with MaxResolution 600
                ' gets 2.
                If spoolpage.MetaFile.HorizontalResolution > spoolpage.MetaFile.VerticalResolution Then
                    emfresolution = Int(spoolpage.MetaFile.HorizontalResolution)
                Else
                    emfresolution = Int(spoolpage.MetaFile.VerticalResolution)
                End If
                resolutionscale = MaxResolution / emfresolution
                If Tracing Then MyTrace(TraceLevel.Info, "        pageres=" & emfresolution.ToString & ";maxres=" & MaxResolution.ToString & ";scalefactor=" & resolutionscale.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, "    emfpagehres=" & spoolpage.MetaFile.HorizontalResolution.ToString & ";emfpagevres=" & spoolpage.MetaFile.VerticalResolution.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, "     emfhdrdpiw=" & spoolpage.Header.DPIX().ToString & ";emfhdrdpih=" & spoolpage.Header.DPIY().ToString & ";emfhdrwpx=" & spoolpage.Header.WidthPx().ToString & ";emfhdrhpx=" & spoolpage.Header.HeightPx.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, " emfpagewidthpx=" & spoolpage.MetaFile.Width.ToString & ";emfpageheightpx=" & spoolpage.MetaFile.Height.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, "splpaperwidthpx=" & spl.DevMode.PaperWidthPixels().ToString & ";splpaperheightpx=" & spl.DevMode.PaperHeightPixels().ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, "splpaperwidthin=" & Double.Parse(spl.DevMode.PaperWidthMicrons / 25400).ToString & ";splpaperheightin=" & Double.Parse(spl.DevMode.PaperHeightMicrons / 25400).ToString, 0)

                ' Page size is the paper's device pixels times resolutionscale, with width and
                ' height swapped for landscape; for example, 2550 by 3300 paper pixels at scale 2
                ' give a 5100 by 6600 portrait page.
                If spl.DevMode.Orientation = SpoolfileReader.DevMode.DM_ORIENTATION.PORTRAIT Then
                    Parms.Orientation = Main.PageOrientation.Portrait
                    pdfdoc.PageWidth = spl.DevMode.PaperWidthPixels() * resolutionscale
                    pdfdoc.PageHeight = spl.DevMode.PaperHeightPixels() * resolutionscale
                Else
                    Parms.Orientation = Main.PageOrientation.Landscape
                    pdfdoc.PageWidth = spl.DevMode.PaperHeightPixels() * resolutionscale
                    pdfdoc.PageHeight = spl.DevMode.PaperWidthPixels() * resolutionscale
                End If

                If Tracing Then MyTrace(TraceLevel.Info, " pdfpagewidthpx=" & pdfdoc.PageWidth.ToString & ";pdfpageheightpx=" & pdfdoc.PageHeight.ToString & ";pdforientation=" & Parms.Orientation.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, " pdfpagewidthin=" & Double.Parse(pdfdoc.PageWidth / MaxResolution).ToString & ";pdfpageheightin=" & Double.Parse(pdfdoc.PageHeight / MaxResolution).ToString, 0)


                ' Each hard margin is half the paper left over around the EMF frame, converted
                ' from device pixels to inches and then to MaxResolution pixels. For example,
                ' paper 2550 pixels wide, a frame 2400 wide, 300 dpi and MaxResolution 600 give
                ' (150 / 300 / 2) * 600 = 150. Landscape compares the frame's height with the
                ' paper width, and a frame larger than the paper is clamped to a zero margin.
                If spl.DevMode.Orientation = SpoolfileReader.DevMode.DM_ORIENTATION.PORTRAIT Then
                    xhardmargin = ((spl.DevMode.PaperWidthPixels() - spoolpage.Header.WidthPx()) / emfresolution / 2) * MaxResolution
                    yhardmargin = ((spl.DevMode.PaperHeightPixels() - spoolpage.Header.HeightPx()) / emfresolution / 2) * MaxResolution
                Else
                    xhardmargin = ((spl.DevMode.PaperWidthPixels() - spoolpage.Header.HeightPx()) / emfresolution / 2) * MaxResolution
                    yhardmargin = ((spl.DevMode.PaperHeightPixels() - spoolpage.Header.WidthPx()) / emfresolution / 2) * MaxResolution
                End If
                If xhardmargin < 0 Then
                    xhardmargin = 0
                End If
                If yhardmargin < 0 Then
                    yhardmargin = 0
                End If
                If Tracing Then MyTrace(TraceLevel.Info, " lefthardmargin=" & xhardmargin.ToString & ";tophardmargin=" & yhardmargin.ToString & " (dpi) apply=" & ApplyHardMargins.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, " lefthardmargin=" & (xhardmargin / MaxResolution).ToString & ";tophardmargin=" & (yhardmargin / MaxResolution).ToString & " (inches)", 0)
                If Tracing Then MyTrace(TraceLevel.Info, "  pdfleftoffset=" & PdfLeftOffset.ToString & ";pdftopoffset=" & PdfTopOffset.ToString, 0)

                ' PdfLeftOffset and PdfTopOffset always apply; the hard margins are added only
                ' when ApplyHardMargins is set.
                pdfleftmargin = PdfLeftOffset
                pdftopmargin = PdfTopOffset
                If ApplyHardMargins Then
                    pdfleftmargin += xhardmargin
                    pdftopmargin += yhardmargin
                End If

                If Tracing Then MyTrace(TraceLevel.Info, "  pdfleftmargin=" & pdfleftmargin.ToString & ";pdftopmargin=" & pdftopmargin.ToString, 0)

                ' Verbose tracing writes three diagnostic files per page beside the spool file; a
                ' failure to write them is only traced and never stops the conversion.
                If TraceFlag.Level = TraceLevel.Verbose Then
                    MyTrace(TraceLevel.Info, "EMFpage.EMFBytes.length=" & spoolpage.EMFBytes.Length.ToString, 0)
                    Try
                        spoolpage.SaveEMFToFile(Parms.JobFilePath & ".emffile" & pagenum.ToString & ".emf")
                        spoolpage.MetaFile.Save(Parms.JobFilePath & ".metafile" & pagenum.ToString & ".png", Imaging.ImageFormat.Png)
                        spoolpage.GetImage.Save(Parms.JobFilePath & ".pageimage" & pagenum.ToString & ".png", Imaging.ImageFormat.Png)
                    Catch ex As Exception
                        MyTrace(TraceLevel.Info, "error saving EMP page image to disk:" & ex.Message, 0)
                    End Try
                End If

                Try
                    ' The EMF bytes are passed as an Object for the COM call and played at the
                    ' margin offset, scaled by resolutionscale on both axes.
                    Dim hdrpointer As Object = spoolpage.EMFBytes
                    pdfdoc.PlayMetaFileFromBuffer(hdrpointer, spoolpage.EMFBytes.Length, pdfleftmargin, pdftopmargin, resolutionscale, resolutionscale)
                Catch ex As System.AccessViolationException
                    Throw New PrintingException("Likely cause is VGA font in document.")
                End Try

                ' The last Win32 error is read only for the trace.
                win32error = Runtime.InteropServices.Marshal.GetLastWin32Error()
                If Tracing Then MyTrace(TraceLevel.Info, "     playresult=" & pdfdoc.PlayMetafileMethodResult.ToString & ";handle=" & hdc.ToString & ";handle64=" & hdc.ToInt64.ToString & ";intptrsize=" & IntPtr.Size.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, "     win32error=" & win32error.ToString & " (" & Hex(win32error) & ");pdferror=" & pdfdoc.GetLastError, 0)

                ' A nonzero PrintLoopDelay paces the conversion by pausing after each page.
                If Not PrintLoopDelay = 0 Then Thread.Sleep(PrintLoopDelay)

            Loop

            ' The reader is closed before the spool file is deleted below.
            spl.Close()

            Parms.PageCount = pagenum

            ' Under verbose tracing the spool file is kept for diagnosis; otherwise a failed
            ' delete is traced and does not stop the job.
            If Not TraceFlag.Level = TraceLevel.Verbose Then
                Try
                    My.Computer.FileSystem.DeleteFile(Parms.JobFilePath)
                Catch ex As Exception
                    MyTrace(TraceLevel.Error, ex.ToString, 0)
                End Try
            End If

            ' The job path now names the .pdx that SaveToFile writes.
            Extension = Path.GetExtension(Parms.JobFilePath)
            Parms.JobFilePath = Parms.JobFilePath.Replace(Extension, ".pdx")

            If Tracing Then MyTrace(TraceLevel.Info, "     SaveTofile=" & Parms.JobFilePath, 0)
            pdfdoc.SaveToFile(Parms.JobFilePath, False)

        ElseIf Parms.DocType = "XPS" Then

            ' The cloud printer driver's data is written out unchanged as .xpx, and the spool file
            ' is deleted whatever the trace level.
            If Tracing Then MyTrace(TraceLevel.Info, "  processing as RAW->XPS", 0)

            Extension = Path.GetExtension(Parms.JobFilePath)
            rawFileName = Parms.JobFilePath.Replace(Extension, ".xpx")

            ' ByteCount records the size of the raw data written.
            Parms.ByteCount = spl.RawData.Length
            My.Computer.FileSystem.WriteAllBytes(rawFileName, spl.RawData, False)

            Try
                My.Computer.FileSystem.DeleteFile(Parms.JobFilePath)
            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString, 0)
            End Try

            Parms.JobFilePath = rawFileName
            If Tracing Then MyTrace(TraceLevel.Info, "     SaveTofile=" & Parms.JobFilePath, 0)

        Else

            ' RAW data is always written unchanged; ForceRawToTxt only relabels the job as TXT at
            ' the end.
            If ForceRawToTxt Then
                If Tracing Then MyTrace(TraceLevel.Info, "  processing as RAW->TXT", 0)
            Else
                If Tracing Then MyTrace(TraceLevel.Info, "  processing as RAW->RAW", 0)
            End If

            Extension = Path.GetExtension(Parms.JobFilePath)
            ' Raw output from this routine takes the .pdx extension, while SPL2XPSTXT writes .xpx.
            rawFileName = Parms.JobFilePath.Replace(Extension, ".pdx")

            Parms.ByteCount = spl.RawData.Length
            My.Computer.FileSystem.WriteAllBytes(rawFileName, spl.RawData, False)

            Try
                My.Computer.FileSystem.DeleteFile(Parms.JobFilePath)
            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString, 0)
            End Try

            Parms.JobFilePath = rawFileName
            If ForceRawToTxt Then
                Parms.DocType = "TXT"
            End If
            If Tracing Then MyTrace(TraceLevel.Info, "     SaveTofile=" & Parms.JobFilePath, 0)

        End If

    End Sub

    ''' <summary>
    ''' Converts a Windows spool file as SPL2PDFTXT does, but each EMF page is rasterized and placed
    ''' as a PNG image filling one page of an XPS document written as .xpx. Raw data is written
    ''' unchanged as .xpx and relabelled TXT under ForceRawToTxt. There is no exception for the
    ''' cloud printer driver, so the processor check always applies, and the spool file is deleted
    ''' on both paths.
    ''' </summary>
    Friend Shared Sub SPL2XPSTXT(ByVal Parms As JobParms)

        Dim pagenum As Integer
        Dim spl As New EMFSpoolfileReader
        Dim spoolpage As EMFPage = Nothing
        Dim firstPage As Boolean = True
        Dim versionid As Util.OSTypes
        ' A Dim upper bound of 16384 gives 16385 bytes; the buffer copies each PNG into its XPS
        ' part in chunks.
        Dim RawBuffer(16384) As Byte
        Dim ReadBytes As Integer
        Dim Pagewidth, pageheight As Integer
        Dim resolutionscale As Double
        Dim Extension As String
        Dim rawFileName As String
        Dim ImagePart As XpsResource = Nothing

        If Tracing Then MyTrace(TraceLevel.Info, Parms.JobFilePath, 0)

        spl.TraceFlag = TraceFlag
        OSVersionString(versionid)
        spl.LoadPages(Parms.JobFilePath, versionid, False)

        If Tracing Then MyTrace(TraceLevel.Info, "       document=" & spl.PrintJobName, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "       username=" & spl.PrintJobUser, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "         system=" & spl.PrintJobSystem, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "         driver=" & spl.PrintJobDriver, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "      processor=" & spl.PrintJobProcessor, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "       datatype=" & spl.PrintJobDataType, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "      attrvalid=" & spl.PrintJobAttributesValid.ToString, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "        booklet=" & spl.PrintJobBooklet.ToString, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "      nupborder=" & spl.PrintJobNupBorder.ToString, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "   nupdirection=" & spl.PrintJobNupDirection.ToString, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "      pageorder=" & spl.PrintJobPageOrder.ToString, 0)
        If Tracing Then MyTrace(TraceLevel.Info, "   pagesperside=" & spl.PrintJobPagesPerSide.ToString, 0)

        ' Same license rule as SPL2PDFTXT: licenses other than Pro, Ent and Free accept only spool
        ' files from this machine or with no system name.
        If Not License = LicenseCode.Pro And Not License = LicenseCode.Ent And Not License = LicenseCode.Free And Not spl.PrintJobSystem = "" Then
            If Not spl.PrintJobSystem = Environment.MachineName And Not spl.PrintJobSystem = GetMyIpAddress(False) Then
                Throw New Exception("Shared Virtual Printer only allowed with Pro/Ent license.")
            End If
        End If

        Parms.FromSPL = True
        Parms.JobTitle = spl.PrintJobName

        OSVersionString(versionid)
        If Not versionid = Util.OSTypes.Windows8 And Not versionid = Util.OSTypes.Windows81 And Not versionid = Util.OSTypes.Windows10 AndAlso Not spl.PrintJobProcessor = "cpwPrint" Then
            Throw New Exception("Print job not created with cpwPrint processor.")
        End If
        If versionid = Util.OSTypes.Windows8 Or versionid = Util.OSTypes.Windows81 Or versionid = Util.OSTypes.Windows10 Then
            If spl.PrintJobProcessor = "winPrint" And spl.PrintJobDataType = "XPS2GDI" Then
                ' expected
            ElseIf Not spl.PrintJobProcessor = "cpwPrint" Then
                Throw New Exception("Print job not created with cpwPrint processor.")
            End If
        End If
        ' EMF and XPS2GDI data become XPS pages, RAW stays raw, and anything else stops the
        ' conversion.
        If spl.PrintJobDataType.Contains("EMF") Or spl.PrintJobDataType.Contains("XPS2GDI") Then
            Parms.DocType = "XPS"
        Else
            If spl.PrintJobDataType.Contains("RAW") Then
                Parms.DocType = "RAW"
            Else
                Throw New Exception("Print job not created with EMF or RAW format (" & spl.PrintJobDataType & ").")
            End If
        End If

        Parms.Copies = spl.DevMode.Copies.ToString
        Parms.Zoom = Integer.Parse(spl.DevMode.Scale.ToString)
        Parms.Source = spl.DevMode.Source
        Parms.PaperName = spl.DevMode.FormName
        Parms.PaperSchemaName = spl.DevMode.PaperSizeSchemaName
        Parms.PaperSizeHeightMicrons = spl.DevMode.PaperHeightMicrons
        Parms.PaperSizeWidthMicrons = spl.DevMode.PaperWidthMicrons
        Parms.Collate = spl.DevMode.Collate
        Parms.Color = spl.DevMode.Color
        Parms.Duplex = spl.DevMode.Duplex
        Parms.Nup = spl.DevMode.Nup
        Parms.TToption = spl.DevMode.TTOption
        Parms.NupDirection = spl.PrintJobNupDirection
        Parms.PageOrder = spl.PrintJobPageOrder
        Parms.PagesPerSide = spl.PrintJobPagesPerSide
        Parms.Booklet = spl.PrintJobBooklet
        Parms.Border = spl.PrintJobNupBorder
        Parms.Resolution = spl.DevMode.Resolution

        If spl.DevMode.Orientation = SpoolfileReader.DevMode.DM_ORIENTATION.LANDSCAPE Then
            Parms.Orientation = Main.PageOrientation.Landscape
        End If

        If Parms.DocType = "XPS" Then

            If Tracing Then MyTrace(TraceLevel.Info, "  processing as EMF->XPS", 0)

            Extension = Path.GetExtension(Parms.JobFilePath)
            ' Parts nest as sequence, document and page; each page and its image are committed
            ' before the next page, the document and sequence after the last, and Close finishes
            ' the package.
            Dim xpsdoc As New XpsDocument(Parms.JobFilePath.Replace(Extension, ".xpx"), FileAccess.Write)
            Dim fixedDocSeq As IXpsFixedDocumentSequenceWriter = xpsdoc.AddFixedDocumentSequence()
            Dim fixedDoc As IXpsFixedDocumentWriter = fixedDocSeq.AddFixedDocument()

            Do While spl.GetNextPage(spoolpage)

                pagenum += 1

                If Tracing Then MyTrace(TraceLevel.Info, "", 0)
                If Tracing Then MyTrace(TraceLevel.Info, "        emfpage=" & pagenum.ToString, 0)
                firstPage = False
                Dim page As IXpsFixedPageWriter = fixedDoc.AddFixedPage()

                Dim emfresolution As Integer
                If spoolpage.MetaFile.HorizontalResolution > spoolpage.MetaFile.VerticalResolution Then
                    emfresolution = Int(spoolpage.MetaFile.HorizontalResolution)
                Else
                    emfresolution = Int(spoolpage.MetaFile.VerticalResolution)
                End If
                resolutionscale = MaxResolution / emfresolution

                If Tracing Then MyTrace(TraceLevel.Info, "    emfpagehres=" & spoolpage.MetaFile.HorizontalResolution.ToString & ";emfpagevres=" & spoolpage.MetaFile.VerticalResolution.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, "        pageres=" & emfresolution.ToString & ";maxres=" & MaxResolution.ToString & ";scalefactor=" & resolutionscale.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, " emfpagewidthpx=" & spoolpage.MetaFile.Width.ToString & ";emfpageheightpx=" & spoolpage.MetaFile.Height.ToString, 0)

                ' Page size follows the same rule as the PDF path, in MaxResolution pixels with
                ' sides swapped for landscape, before the conversion to 1/96 inch below.
                If spl.DevMode.Orientation = SpoolfileReader.DevMode.DM_ORIENTATION.PORTRAIT Then
                    Parms.Orientation = Main.PageOrientation.Portrait
                    Pagewidth = spl.DevMode.PaperWidthPixels() * resolutionscale
                    pageheight = spl.DevMode.PaperHeightPixels() * resolutionscale
                Else
                    Parms.Orientation = Main.PageOrientation.Landscape
                    Pagewidth = spl.DevMode.PaperHeightPixels() * resolutionscale
                    pageheight = spl.DevMode.PaperWidthPixels() * resolutionscale
                End If

                If Tracing Then MyTrace(TraceLevel.Info, " devpagewidthpx=" & Pagewidth.ToString & ";devpageheightpx=" & pageheight.ToString & ";orientation=" & Parms.Orientation.ToString, 0)
                If Tracing Then MyTrace(TraceLevel.Info, "   paperwidthin=" & Double.Parse(spl.DevMode.PaperWidthMicrons / 25400).ToString & ";paperheightin=" & Double.Parse(spl.DevMode.PaperHeightMicrons / 25400).ToString, 0)

                ' Converts MaxResolution pixels to XPS units of 1/96 inch. For example, 2550 at 300
                ' gives 816. The Integer variables round the result.
                pageheight = Double.Parse(pageheight / MaxResolution) * 96
                Pagewidth = Double.Parse(Pagewidth / MaxResolution) * 96

                If Tracing Then MyTrace(TraceLevel.Info, "    pagewidthpx=" & Pagewidth.ToString & ";pageheightpx=" & pageheight.ToString, 0)

                ' The rasterized page; it is disposed once copied into the XPS image part.
                Dim sysimage As System.Drawing.Image = spoolpage.GetImage

                If TraceFlag.Level = TraceLevel.Verbose Then
                    Try
                        sysimage.Save(Parms.JobFilePath & ".pageimage" & pagenum.ToString & ".png", Imaging.ImageFormat.Png)
                        spoolpage.MetaFile.Save(Parms.JobFilePath & ".metafile" & pagenum.ToString & ".png", Imaging.ImageFormat.Png)
                        spoolpage.SaveEMFToFile(Parms.JobFilePath & ".emffile" & pagenum.ToString & ".emf")
                    Catch ex As Exception
                        MyTrace(TraceLevel.Info, "  error saving EMF page image to disk: " & ex.Message, 0)
                    End Try
                End If

                ' The PNG is encoded into a MemoryStream and copied into the image part's stream
                ' chunk by chunk; both streams are closed before the part is committed.
                ImagePart = page.AddImage(XpsImageType.PngImageType)
                Dim myStream As Stream = ImagePart.GetStream()
                Dim myStream2 As MemoryStream = New MemoryStream
                sysimage.Save(myStream2, Imaging.ImageFormat.Png)
                myStream2.Seek(0, SeekOrigin.Begin)
                ReadBytes = myStream2.Read(RawBuffer, 0, RawBuffer.Length)
                Do While ReadBytes > 0
                    myStream.Write(RawBuffer, 0, ReadBytes)
                    ReadBytes = myStream2.Read(RawBuffer, 0, RawBuffer.Length)
                Loop
                myStream2.Close()
                myStream.Close()
                sysimage.Dispose()
                sysimage = Nothing

                ' Page markup: a FixedPage of the computed size holding one Canvas with a Path
                ' that outlines the page and is filled by an ImageBrush of the PNG. For an 816 by
                ' 1056 page the Data reads M 0,0L 816,0 816,1056 0,1056Z, and Viewbox and Viewport
                ' both span 0,0 to 816,1056 in absolute units.
                page.XmlWriter.WriteStartElement("FixedPage")
                page.XmlWriter.WriteAttributeString("xmlns", "http://schemas.microsoft.com/xps/2005/06")
                page.XmlWriter.WriteAttributeString("Width", Pagewidth.ToString)
                page.XmlWriter.WriteAttributeString("Height", pageheight.ToString)
                page.XmlWriter.WriteAttributeString("xml:lang", "en-US")
                page.XmlWriter.WriteStartElement("Canvas")

                page.XmlWriter.WriteStartElement("Path")
                page.XmlWriter.WriteAttributeString("Data", "M 0,0L " & Pagewidth.ToString & ",0 " & Pagewidth.ToString & "," & pageheight.ToString & " 0," & pageheight.ToString & "Z")
                page.XmlWriter.WriteStartElement("Path.Fill")
                page.XmlWriter.WriteStartElement("ImageBrush")
                page.XmlWriter.WriteAttributeString("ImageSource", ImagePart.Uri.ToString)
                page.XmlWriter.WriteAttributeString("Viewbox", "0,0," & Pagewidth.ToString & "," & pageheight.ToString)
                page.XmlWriter.WriteAttributeString("ViewboxUnits", "Absolute")
                page.XmlWriter.WriteAttributeString("Viewport", "0,0," & Pagewidth.ToString & "," & pageheight.ToString)
                page.XmlWriter.WriteAttributeString("ViewportUnits", "Absolute")
                ' These five calls close ImageBrush, Path.Fill, Path, Canvas and FixedPage, in
                ' that order.
                page.XmlWriter.WriteEndElement()
                page.XmlWriter.WriteEndElement()
                page.XmlWriter.WriteEndElement()
                page.XmlWriter.WriteEndElement()
                page.XmlWriter.WriteEndElement()


                ' The image part is committed before the page that refers to it.
                ImagePart.Commit()
                page.Commit()

                If Not PrintLoopDelay = 0 Then Thread.Sleep(PrintLoopDelay)

            Loop

            ' The document and sequence are committed after the last page and Close writes the
            ' package; the spool reader is closed after that.
            fixedDoc.Commit()
            fixedDocSeq.Commit()
            xpsdoc.Close()
            spl.Close()

            ' PageCount is the number of EMF pages converted.
            Parms.PageCount = pagenum

            Try
                My.Computer.FileSystem.DeleteFile(Parms.JobFilePath)
            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString, 0)
            End Try

            Extension = Path.GetExtension(Parms.JobFilePath)
            ' The job path now names the .xpx written by the XpsDocument above.
            Parms.JobFilePath = Parms.JobFilePath.Replace(Extension, ".xpx")
            If Tracing Then MyTrace(TraceLevel.Info, "     SaveTofile=" & Parms.JobFilePath, 0)

        Else

            If ForceRawToTxt Then
                If Tracing Then MyTrace(TraceLevel.Info, "  processing as RAW->TXT", 0)
            Else
                If Tracing Then MyTrace(TraceLevel.Info, "  processing as RAW->RAW", 0)
            End If

            Extension = Path.GetExtension(Parms.JobFilePath)
            ' Raw output here uses .xpx, the extension SPL2PDFTXT gives only to the cloud printer
            ' driver's data.
            rawFileName = Parms.JobFilePath.Replace(Extension, ".xpx")

            Parms.ByteCount = spl.RawData.Length
            My.Computer.FileSystem.WriteAllBytes(rawFileName, spl.RawData, False)

            Try
                My.Computer.FileSystem.DeleteFile(Parms.JobFilePath)
            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString, 0)
            End Try

            Parms.JobFilePath = rawFileName

            If ForceRawToTxt Then
                Parms.DocType = "TXT"
            End If

            If Tracing Then MyTrace(TraceLevel.Info, "     SaveTofile=" & Parms.JobFilePath, 0)

        End If

        GC.Collect()

    End Sub

    ''' <summary>
    ''' Fax server connection opened by FaxInitialize and closed by FaxFinish, or by FaxInitialize
    ''' itself when the contact is not found.
    ''' </summary>
    Private mFaxServer As FAXCOMEXLib.FaxServer
    ''' <summary>
    ''' Fax built by FaxInitialize with recipient and cover page; FaxFinish adds the page files and
    ''' submits it.
    ''' </summary>
    Private mFaxDocument As FAXCOMEXLib.FaxDocument
    ''' <summary>
    ''' VB Collection of TIFF paths that PrintPDFPage appends in print order and FaxFinish copies
    ''' into the fax bodies.
    ''' </summary>
    Private mFaxPageFiles As New Collection
    ''' <summary>
    ''' Fax number or contact name; FindContact replaces a name with the contact's fax number, or
    ''' with an empty string when none matches.
    ''' </summary>
    Private mTarget As String = ""

    ''' <summary>
    ''' Prepares the fax before any page is rendered. It connects to the fax server, takes the
    ''' target from the job's FaxTarget or from angle brackets in the title, resolves a target that
    ''' is not a number through FindContact, and builds mFaxDocument with title, cover page, default
    ''' sender and one recipient. A name that matches no contact disconnects the server and throws.
    ''' </summary>
    Public Sub FaxInitialize()

        Dim number As Long
        Dim startpos, endpos As Integer
        Dim target As String = ""
        Dim contactThread As Thread

        If Tracing Then MyTrace(TraceLevel.Info, Main.FaxServer, 0)

        mFaxServer = New FAXCOMEXLib.FaxServer
        mFaxServer.Connect(Main.FaxServer)
        If Tracing Then MyTrace(TraceLevel.Info, " version=" & mFaxServer.MajorVersion.ToString & "." & mFaxServer.MinorVersion.ToString & ";apiver=" & mFaxServer.APIVersion.ToString, 0)
        If Tracing Then MyTrace(TraceLevel.Info, " account=" & mFaxServer.CurrentAccount.AccountName, 0)
        If Tracing Then MyTrace(TraceLevel.Info, " coverpg=" & FaxCoverPage, 0)

        If Not mJob.FaxTarget.Length = 0 Then
            mTarget = mJob.FaxTarget
        Else
            ' A title such as <Sales>Quarterly report gives the target Sales and leaves Quarterly
            ' report as the title, since the text after the closing bracket becomes the new title.
            startpos = mJob.Title.IndexOf("<")
            If Not startpos = -1 Then
                endpos = mJob.Title.IndexOf(">")
                If Not endpos = -1 Then
                    mTarget = mJob.Title.Substring(startpos + 1, endpos - startpos - 1)
                    Try
                        mJob.Title = mJob.Title.Substring(endpos + 1)
                    Catch ex As Exception
                        mJob.Title = mJob.FilePath ' this is only to ensure there is a print job title
                    End Try
                End If
            End If
        End If
        ' With dashes removed, a target that parses to a nonzero Long is used as the fax number,
        ' so a ten-digit number with its area code is one too. Anything else is treated as a
        ' contact name.
        Try
            number = Long.Parse(mTarget.Replace("-", ""))
        Catch ex As Exception
            number = 0
        End Try
        If number = 0 Then

            If Tracing Then MyTrace(TraceLevel.Info, "  target=" & mTarget, 0)

            ' Keeps the name the job gave, because FindContact overwrites mTarget; it becomes the
            ' recipient's display name and appears in the not-found error. A numeric target leaves
            ' it empty.
            target = mTarget

            Try
                If Tracing Then MyTrace(TraceLevel.Info, "start contact thread", 0)
                ' The contact lookup runs on its own single-threaded-apartment thread and Join
                ' waits for it, so mTarget holds its result after this block.
                contactThread = New Thread(AddressOf FindContact)
                contactThread.SetApartmentState(System.Threading.ApartmentState.STA)
                contactThread.Start()
                contactThread.Join()
                If Tracing Then MyTrace(TraceLevel.Info, "thread ended", 0)
                ' A failure left in mXPSException is rethrown and, like any error here, leaves as
                ' the InnerException of an Exception with an empty message.
                If mXPSException IsNot Nothing Then
                    Throw mXPSException
                End If
            Catch ex As Exception
                Throw New Exception("", ex)
            Finally
                contactThread = Nothing
                GC.Collect()
            End Try
            ' An empty mTarget after the lookup means no contact with a fax number matched the
            ' name.
            If mTarget.Length = 0 Then
                mFaxServer.Disconnect()
                Throw New PrintingException("Fax Contact '" & target & "' not found.")
            End If

        End If

        If Tracing Then MyTrace(TraceLevel.Info, "  target=" & mTarget, 0)

        mFaxDocument = New FAXCOMEXLib.FaxDocument
        ' The job title, already stripped of any bracketed target, names the fax and gives its
        ' subject.
        mFaxDocument.DocumentName = mJob.Title
        mFaxDocument.Subject = mJob.Title
        mFaxDocument.Note = "Sent via Cloud Print for Windows from Google Cloud Print account " & mJob.OwnerId & "."
        mFaxDocument.CoverPage = FaxCoverPage
        ' An empty FaxCoverPage sends no cover page; otherwise it names a cover page on the
        ' server.
        If FaxCoverPage.Length = 0 Then
            mFaxDocument.CoverPageType = FAXCOMEXLib.FAX_COVERPAGE_TYPE_ENUM.fcptNONE
        Else
            mFaxDocument.CoverPageType = FAXCOMEXLib.FAX_COVERPAGE_TYPE_ENUM.fcptSERVER
        End If
        mFaxDocument.Sender.LoadDefaultSender()
        ' The fax number goes first and the display name second; for a numeric target the name is
        ' empty.
        mFaxDocument.Recipients.Add(mTarget, target)

    End Sub

    ''' <summary>
    ''' Submits every collected TIFF as one fax in print order. The server is disconnected after
    ''' the submit, whether it succeeded or not. Page files are deleted only when tracing is off,
    ''' and deletion stops at the first file that fails.
    ''' </summary>
    Public Sub FaxFinish()

        Dim submitresult As Integer
        Dim jobids As Object = Nothing
        ' Sized from the collection, so with no collected pages the array is empty.
        Dim bodies(mFaxPageFiles.Count - 1) As String
        Dim index As Integer
        Dim item As String

        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        Try
            ' The Collection is copied in order into a zero-based string array, the form in which
            ' Bodies is given the files.
            For Each item In mFaxPageFiles
                bodies(index) = item
                If Tracing Then MyTrace(TraceLevel.Info, "  " & bodies(index), 0)
                index += 1
            Next
            mFaxDocument.Bodies = bodies
            ' Submits through the server connected in FaxInitialize; jobids receives the job IDs
            ' the server returns.
            submitresult = mFaxDocument.ConnectedSubmit2(mFaxServer, jobids)
            If Tracing Then MyTrace(TraceLevel.Info, "  result=" & submitresult.ToString, 0)
        Catch ex As System.Runtime.InteropServices.COMException
            MyTrace(TraceLevel.Error, ex.ToString, 0)
            Throw New PrintingException("Fax Submission Failed: " & ex.Message & " (" & Hex(ex.ErrorCode) & ")")
        Catch ex As System.IO.FileNotFoundException
            MyTrace(TraceLevel.Error, ex.ToString, 0)
            Throw New PrintingException("Fax Submission Failed: File Not Found")
        Finally
            mFaxServer.Disconnect()
        End Try

        If TraceFlag.Level = TraceLevel.Off Then
            Try
                For Each item In bodies
                    My.Computer.FileSystem.DeleteFile(item)
                Next
            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString, 0)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Runs on the contact thread started by FaxInitialize and answers through mTarget: the name is
    ''' saved and mTarget emptied, so it stays empty unless a contact's formatted name matches,
    ''' ignoring case. A match takes the business fax number, or the personal one when that is
    ''' empty. Errors are traced and swallowed, leaving mTarget as it stood.
    ''' </summary>
    Public Sub FindContact()
        Dim manager As New ContactManager
        Dim allContacts As ContactCollection
        Dim currentContact As Contact
        Dim contactName As Name
        Dim bizfax, persfax As String
        Dim targetorg As String
        Dim phone As PhoneNumber

        If Tracing Then MyTrace(TraceLevel.Info, mTarget, 0)

        targetorg = mTarget
        mTarget = ""

        Try
            allContacts = manager.GetContactCollection()
            For Each currentContact In allContacts
                For Each contactName In currentContact.Names
                    If Tracing Then MyTrace(TraceLevel.Info, "  " & contactName.FormattedName, 0)
                    ' Exit For leaves only the loop over this contact's names; the loop over
                    ' contacts goes on.
                    If String.Compare(contactName.FormattedName, targetorg, True) = 0 Then
                        phone = currentContact.PhoneNumbers("Business", "Fax")
                        bizfax = phone.Number
                        phone = currentContact.PhoneNumbers("Personal", "Fax")
                        persfax = phone.Number
                        If Tracing Then MyTrace(TraceLevel.Info, "    contact matched, biz=" & bizfax & ";pers=" & persfax, 0)
                        mTarget = bizfax
                        If mTarget.Length = 0 Then
                            mTarget = persfax
                        End If
                        Exit For
                    End If
                Next
            Next
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString, 0)
        End Try

        If Tracing Then MyTrace(TraceLevel.Info, "  target=" & mTarget, 0)

    End Sub

    ''' <summary>
    ''' Copies the names from PrinterSettings.InstalledPrinters into a new list, in the order the
    ''' collection gives them.
    ''' </summary>
    Public Shared Function ListAllInstalledPrinters() As Generic.List(Of String)

        Dim printers As New Generic.List(Of String)
        Dim printername As String

        For Each printername In PrinterSettings.InstalledPrinters
            printers.Add(printername)
        Next

        Return printers

    End Function

    ''' <summary>
    ''' Registers a Local Port whose name is a .prn file path in the temp folder, made distinct by a
    ''' timestamp down to milliseconds, and returns that path.
    ''' </summary>
    Public Shared Function CreateCustomPrintToFilePort() As String

        Dim port As String = Format(Now, "yyyyMMddhhmmssfff")
        Dim pi1 As PrinterInterOp.PORT_INFO_1

        pi1.pPortName = System.IO.Path.GetTempPath & "\" & port & ".prn"
        CreateCustomPrintToFilePort = pi1.pPortName
        PrinterInterOp.AddPortEx(Nothing, 1, pi1, "Local Port")

    End Function

    ''' <summary>
    ''' Adds a printer on the given port and driver with the WinPrint processor and returns
    ''' AddPrinter's result as an Integer.
    ''' </summary>
    Public Shared Function CreateNewTempPrinter(ByVal PrinterName As String, ByVal PortName As String, ByVal PrintDriverName As String) As Integer

        Return CInt(PrinterInterOp.AddPrinter(PrinterName, PortName, PrintDriverName, "WinPrint"))

    End Function

    ''' <summary>
    ''' Passes the arguments straight to RawPrinterHelper.SendFileToPrinter, without the status
    ''' handling that PrintRAWFileToPrinter adds.
    ''' </summary>
    Public Shared Sub SendFileToPrinter(ByVal PrinterName As String, ByVal Title As String, ByVal FileName As String)

        RawPrinterHelper.SendFileToPrinter(PrinterName, Title, FileName)

    End Sub
    ''' <summary>
    ''' Returns a new bitmap holding Original_Bitmap rotated by Angle degrees about its center,
    ''' sized to the rotated corners' bounding box so nothing is clipped. For example, 100 by 50 at
    ''' 90 degrees gives a 50 by 100 bitmap, with margins of -25 and 25 placing the original so its
    ''' center meets the new center. The caller owns the result; neither argument is reassigned.
    ''' </summary>
    Private Shared Function RotateAndResize(ByRef Original_Bitmap As Bitmap, ByRef Angle As Double) As Bitmap

        Dim corners(3) As System.Drawing.Point
        corners(0) = New System.Drawing.Point(0, 0)                     ' top left
        corners(1) = New System.Drawing.Point(Original_Bitmap.Width, 0)         ' top right
        corners(2) = New System.Drawing.Point(Original_Bitmap.Width, Original_Bitmap.Height)   ' bottom right
        corners(3) = New System.Drawing.Point(0, Original_Bitmap.Height)             ' bottom left

        Dim myMatrix As New Drawing2D.Matrix()
        myMatrix.RotateAt(Angle, New PointF(Original_Bitmap.Width / 2, Original_Bitmap.Height / 2)) ' Rotation from center
        ' TransformPoints rewrites the corners in place, held as whole-number Points.
        myMatrix.TransformPoints(corners)
        'New position
        'corners(0) = top left
        'corners(1) = top right
        'corners(2) = bottom right
        'corners(3) = bottom left

        Dim x_min As Integer = Integer.MaxValue
        Dim x_max As Integer = Integer.MinValue
        Dim y_min As Integer = Integer.MaxValue
        Dim y_max As Integer = Integer.MinValue
        Dim i As Integer

        ' The bounding box of the rotated corners gives the new bitmap's size.
        For i = 0 To UBound(corners)
            If corners(i).X < x_min Then x_min = corners(i).X
            If corners(i).X > x_max Then x_max = corners(i).X
            If corners(i).Y < y_min Then y_min = corners(i).Y
            If corners(i).Y > y_max Then y_max = corners(i).Y
        Next

        Dim rotated As Bitmap = New Bitmap(x_max - x_min, y_max - y_min)
        ' The margins center the original in the new bitmap; they are negative along a side that
        ' shrinks.
        Dim x_margin As Integer = (rotated.Width - Original_Bitmap.Width) / 2
        Dim y_margin As Integer = (rotated.Height - Original_Bitmap.Height) / 2

        Dim Graphics_Object As Graphics = Graphics.FromImage(rotated)
        ' The rotation is rebuilt about the new bitmap's center, so drawing the centered original
        ' turns it in place.
        myMatrix.Reset()
        myMatrix.RotateAt(Angle, New PointF(rotated.Width / 2, rotated.Height / 2))     'Rotation from center
        Graphics_Object.Transform = myMatrix
        Graphics_Object.DrawImage(Original_Bitmap, New Rectangle(x_margin, y_margin, Original_Bitmap.Width, Original_Bitmap.Height))
        'Cleaning resources
        myMatrix.Dispose()
        Graphics_Object.Dispose()

        Return rotated

    End Function

    ''' <summary>
    ''' Base area for every page in PrintPDFPage, in the Graphics page units the traces label as
    ''' hundredths of an inch; each page works on its own copy.
    ''' </summary>
    Private mPrintArea As Rectangle
    ''' <summary>
    ''' Image attributes PrintPDFPage draws through when a color printer gets page settings that ask
    ''' for no color.
    ''' </summary>
    Private mImageAttr As ImageAttributes
    ''' <summary>
    ''' Grayscale color matrix: its rows are the red, green and blue inputs, so every output channel
    ''' becomes 0.3R + 0.59G + 0.11B, while alpha passes through and nothing is added. Pure red, for
    ''' example, becomes a gray of 0.3.
    ''' </summary>
    Private GrayScaleMatrix As New ColorMatrix(New Single()() _
            {New Single() {0.3, 0.3, 0.3, 0, 0}, _
             New Single() {0.59, 0.59, 0.59, 0, 0}, _
             New Single() {0.11, 0.11, 0.11, 0, 0}, _
             New Single() {0, 0, 0, 1, 0}, _
             New Single() {0, 0, 0, 0, 1}})
End Class
