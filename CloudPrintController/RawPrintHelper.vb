''' <summary>
''' Sends a file's bytes to a printer as a RAW document, through the service's
''' RawPrinterHelper (PrinterInterOp.vb, linked into this project).
''' </summary>
Public Class RawPrintHelper

    Public Sub SendFileToPrinter(ByVal PrinterName As String, ByVal FileName As String)
        If Tracing Then MyTrace(TraceLevel.Info, PrinterName & ";" & FileName)
        If RawPrinterHelper.SendFileToPrinter(PrinterName, IO.Path.GetFileName(FileName), FileName) = 0 Then
            Throw New ComponentModel.Win32Exception(Runtime.InteropServices.Marshal.GetLastWin32Error)
        End If
    End Sub

End Class
