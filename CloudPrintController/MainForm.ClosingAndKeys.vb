Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The check keeps the trace string from being built when tracing is off.
        If Util.Tracing Then
            Util.MyTrace(TraceLevel.Info, "printerloadinprogress=" + PrinterLoadInProgress.ToString, 0)
        End If

        ' Closing is refused while printers are still loading; the queue is stopped only when the
        ' close goes ahead, and the columns are saved either way.
        If PrinterLoadInProgress Then
            e.Cancel = True
        Else
            MessageQueue.Stop()
        End If

        Util.SaveColumns("MainForm", PrinterList)
    End Sub

    Private Sub MainForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' KeyData includes modifier keys, so only a bare F1, F11 or F12 matches here; Shift+F1 and
        ' similar combinations fall through untouched.
        If e.KeyData = Keys.F1 Then
            ' The help file is looked up in the folder the program runs from and opens at topic id
            ' "50".
            Help.ShowHelp(Me, My.Application.Info.DirectoryPath + "\Help.chm", HelpNavigator.TopicId, "50")
            e.Handled = True
        End If
        If e.KeyData = Keys.F11 Then
            ' F11 and F12 both produce test errors: F11 through the local error report, F12 by
            ' sending the testerror command.
            Util.ReportErrorNoWait("Test Controller Error")
            e.Handled = True
        End If
        If e.KeyData = Keys.F12 Then
            SendCommand("testerror")
            e.Handled = True
        End If
    End Sub

End Class
