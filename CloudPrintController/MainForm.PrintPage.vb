Option Explicit On
Option Strict On
Option Infer Off


Imports System
Imports System.IO
Imports System.Data.OleDb
Imports System.ServiceProcess
Imports System.Web.HttpUtility
Imports System.Drawing.Printing
Imports MapiMail


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Declarations "

    'Public Declarations
    Public Delegate Sub _AlarmCancel()
    Public Delegate Sub _AlarmStart()
    Public Delegate Sub _MainFormVisibleChanged()
    Public Delegate Sub _SetStatusmessage(ByVal MessageType As StatusMessageType, ByVal Message As String, ByVal Control As Control)
    Public Enum StatusMessageType
        Clear
        Ok
        Info
        Warning
        [Error]
        Processing
    End Enum

    ' System Printer members

#End Region

#Region " Print Job Stuff (Partial code in Main Form File, Rest in PrintJobs File) "

#Region " Core Print Code "

#Region " PrintPage "

    ' The PrintPage event is raised for each page to be printed.
    Private Sub PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        'Set the graph tools
        Dim VCGraphics As Graphics = e.Graphics
        'This object is about to make a virtual printer, but 
        'I can't help thinking there is a better way.
        Dim bt As New Drawing.Bitmap(e.PageBounds.Width, e.PageBounds.Height)
        ' One bitmap pixel per page unit, a hundredth of an inch: a portrait Letter page gives an
        ' 850 by 1100 bitmap, with its origin at the paper corner.
        Dim VG As Graphics = Graphics.FromImage(bt)
        'draw a border around the image
        VG.DrawRectangle(Pens.Black, New Rectangle(0, 0, e.PageBounds.Width - 1, e.PageBounds.Height - 1))
        'get relevent information on where the page can write
        Dim IAP As RectangleF = e.MarginBounds
        ' On a printer the origin starts at the hard margin, but in preview it starts at the paper
        ' corner, so preview is shifted by the hard-margin offset to match.
        Dim AP As RectangleF = e.PageSettings.PrintableArea
        'if it is going to a screen device, set to see what happens 
        'when the image moves beyond the print dimensions
        If (PrintAction = PrintAction.PrintToPreview) Then VCGraphics.TranslateTransform(AP.X, AP.Y)
        Dim printHeight As Integer
        Dim printWidth As Integer
        'set the print width and height for the current printer environment.

        printWidth = CInt(Math.Floor(If(PrintDocument.OriginAtMargins, IAP.Width, If(e.PageSettings.Landscape, AP.Height, AP.Width))))
        ' PrintableArea is reported in portrait orientation, hence the swap in landscape. With
        ' one-inch margins on Letter, MarginBounds gives 650 by 900.
        printHeight = CInt(Math.Floor(If(PrintDocument.OriginAtMargins, IAP.Height, If(e.PageSettings.Landscape, AP.Width, AP.Height))))
        ' The print width and height change depending on Landscape or Portrait mode.
        'draw a border to show where the sample document would print if the printing was done in portrait mode.
        Dim RF As RectangleF
        ' The printer graphics already has its origin at the chosen margin, so its box starts at
        ' 0,0, while the bitmap origin is the paper corner, so its box is offset. The -1 keeps the
        ' right and bottom edges inside the area.
        If PrintDocument.OriginAtMargins Then
            VCGraphics.DrawRectangle(Pens.Red, 0, 0, printWidth - 1, printHeight - 1)
            VG.DrawRectangle(Pens.Red, IAP.X, IAP.Y, printWidth - 1, printHeight - 1)
            RF = New RectangleF(IAP.X, IAP.Y, printWidth, printHeight)
        Else
            VCGraphics.DrawRectangle(Pens.Red, 0, 0, printWidth - 1, printHeight - 1)
            VG.DrawRectangle(Pens.Red, AP.X, AP.Y, printWidth - 1, printHeight - 1)
            RF = New RectangleF(AP.X, AP.Y, printWidth, printHeight)
        End If
        'let's draw it on the image, no actually we are 
        'copying the page to draw a virtual printer
        Dim IPA As New RectangleF(0, 0, printWidth, printHeight)
        Dim ImageTextLocation As RectangleF
        If PrintDocument.OriginAtMargins Then
            'Print string in the image so I can visually verify what has printed.
            ImageTextLocation = New RectangleF(IAP.X / 100, IAP.Y / 100, CSng(printWidth / 100), CSng(printHeight / 100))
            ' Dividing by 100 shows inches, so a print area of 100,100,650,900 reads as 1,1,6.5,9.
            PrintData(TempPrintSample & "" & vbCrLf & "" & vbCrLf & "This sample prints within the margins set on the Page Settings dialog." & vbCrLf & "Print area=" & ImageTextLocation.ToString, VCGraphics, VG, IPA, RF)
            ' Only preview saves, and each preview replaces the file from the previous one.
            If PrintAction = PrintAction.PrintToPreview Then bt.Save(My.Application.Info.DirectoryPath & "\Printer Sample Page 1.bmp")
            'Set the document to print the entire next page and send the page.
            PrintDocument.OriginAtMargins = False
            ' OriginAtMargins is now False, so the next PrintPage call takes the hard-margin
            ' branch. It stays False after printing, so page one uses the page-setup margins only
            ' if it is set to True before each print.
            e.HasMorePages = True
        Else
            'Print string in the image so I can visually verify what has printed.
            ImageTextLocation = New RectangleF(AP.X / 100, AP.Y / 100, CSng(printWidth / 100), CSng(printHeight / 100))
            PrintData(TempPrintSample & "" & vbCrLf & "" & vbCrLf & "This sample prints within the hard margins set by the printer driver:" & vbCrLf & "Print area=" & ImageTextLocation.ToString, VCGraphics, VG, IPA, RF)
            If PrintAction = PrintAction.PrintToPreview Then bt.Save(My.Application.Info.DirectoryPath & "\Printer Sample Page 2.bmp")
            e.HasMorePages = False
        End If
        VG.Dispose()
        bt.Dispose()

    End Sub

#End Region

#Region " PrintData "

    ' The index of the first character to print on the next page.
    Private b As Integer
    'This draws the actual data and should be called for each page
    'No checking on length of string and data are printed in a straight line 
    ' (no word wrap etc)
    Private Sub PrintData(ByVal StrText As String, ByVal Graphics As Graphics, ByVal ImageGraphics As Graphics, ByVal PrintArea As RectangleF, ByVal ImagePrintArea As RectangleF)

        ' Make the font for printing.
        Dim PrintFont As New Font("Arial", 12)

        'set the meter instance.
        'Ask the meter gr33n monkey if he knows.  We are going to measure the
        'text I am printing and decide if it will fit on a page.
        Dim linesPerPage As Integer = CInt(PrintArea.Height / PrintFont.Height)


        ' Measured from position b; the second page continues where the first stopped unless all
        ' text fit, which resets b to 0.
        Dim charsFitted As Integer
        Dim LinesFilled As Integer
        ' Figure out how much text will fit in the PrintArea
        Dim Formatter As New StringFormat(StringFormatFlags.LineLimit)
        'measureString(text, font, size, format, charsfit, linesfit) 
        Graphics.MeasureString(Mid(StrText, UpgradeZeros(b)), PrintFont, New SizeF(PrintArea.Width, PrintArea.Height), Formatter, charsFitted, LinesFilled)
        ' This call overwrites charsFitted, so the image area, not the printer area, decides how
        ' far b advances.
        ImageGraphics.MeasureString(Mid(StrText, UpgradeZeros(b)), PrintFont, New SizeF(ImagePrintArea.Width, ImagePrintArea.Height), Formatter, charsFitted, LinesFilled)
        'Draw the string on the page.
        Graphics.DrawString(Mid(StrText, UpgradeZeros(b)), PrintFont, Brushes.Black, PrintArea, Formatter)
        'Draw the string on the graphic
        ImageGraphics.DrawString(Mid(StrText, UpgradeZeros(b)), PrintFont, Brushes.Black, ImagePrintArea, Formatter)
        PrintFont.Dispose()
        Formatter.Dispose()
        'Use charsfitted to update the index for the next loop iteration

        b += charsFitted
        ' Test whether all the text has been printed when the print document
        ' decides how many pages print, not the entire string.
        If b < StrText.Length Then
            'when used like this, use it to determin if the printing process is done. 
            'there is less code. The idea is this runs like a loop
        Else
            'return the index to zero so it does not retain page position
            b = 0
        End If
    End Sub

    ''' <summary>
    ''' Mid counts from 1 and rejects a start of 0, so the 0-based index b maps to the Mid start
    ''' one past it: the unset index 0 to the first character, and the count printed so far to
    ''' the first character not yet printed.
    ''' </summary>
    Function UpgradeZeros(ByVal Input As Integer) As Integer
        If Input = 0 Then Return 1
        Return Input + 1
    End Function


#End Region

#End Region

#End Region


End Class
