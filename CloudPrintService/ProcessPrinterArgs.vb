Imports CloudPrintService.GoogleCloudPrint

''' <summary>
''' Carries the printer to a pool thread that prints its released held jobs (ProcessThread) or
''' its archived jobs marked for reprint (ReprintThread). The caller has set PrintProcessRunning;
''' EndRun clears it.
''' </summary>
Public Class ProcessPrinterArgs
    Public wp As WindowsPrinter

    Public Sub ProcessThread(ByVal State As Object)
        Try
            wp.PrintStoredJobs(wp.GetHeldJobs(True), False)
        Finally
            wp.EndRun()
        End Try
    End Sub

    Public Sub ReprintThread(ByVal State As Object)
        Try
            wp.PrintStoredJobs(wp.GetArchivedDownloadedJobs(True), True)
        Finally
            wp.EndRun()
        End Try
    End Sub
End Class
