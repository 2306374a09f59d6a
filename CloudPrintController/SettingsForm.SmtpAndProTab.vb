' Validates the SMTP sender address, SMTP port and notification sound file fields, and edits
' quiet-period and blocked-user settings through a separate dialog. Each Validating handler checks
' its field only when the feature's checkbox is ticked. On failure it switches to the field's tab,
' sets an error on the control and cancels validation. The matching Validated handler clears that
' error once the value passes.
Option Compare Text

Imports System.ComponentModel
Imports System.Text.RegularExpressions

Partial Public Class SettingsForm
    Inherits System.Windows.Forms.Form

    Private Sub SmtpFromBox_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles SmtpFromBox.Validated
        ClearError(sender)
    End Sub

    Private Sub SmtpFromBox_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles SmtpFromBox.Validating
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, sender.text, 0)
        ' With SMTP disabled, any sender text is accepted.
        If Not SmtpEnableBox.Checked Then Return
        Dim regex As New Regex("^([a-zA-Z0-9_\-\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,4}|[0-9]{1,3})(\]?)$")
        If Not regex.IsMatch(sender.Text) Then
            TabControl.SelectTab(SMTPTab)
            SetError(sender, "Invalid Email Address.")
            e.Cancel = True
        End If
    End Sub

    Private Sub SmtpPortBox_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles SmtpPortBox.Validating
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, sender.text, 0)
        If Not SmtpEnableBox.Checked Then Return
        Dim port As Integer
        ' "25" passes, while "5", "70000" or non-numeric text fail.
        If Int32.TryParse(sender.Text, port) AndAlso (port >= 10 And port <= 65535) Then
            ' passed
        Else
            TabControl.SelectTab(SMTPTab)
            SetError(sender, "Invalid Port, must be 10-65535.")
            ' Cancelling keeps focus in the box until the value is corrected.
            e.Cancel = True
        End If
    End Sub

    Private Sub QuietTimesButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles QuietTimesButton.Click
        Dim quietTimes As New QuietTimes()
        quietTimes.QuietPeriods = LocalQuietPeriods
        quietTimes.QuietPeriodAction = LocalQuietPeriodAction
        quietTimes.BlackListedUsersAction = LocalBlackListedUsersAction
        quietTimes.BlackListedUsers = LocalBlackListedUsers
        ' Cancelling the dialog leaves all four Local settings unchanged.
        If quietTimes.ShowDialog() = DialogResult.OK Then
            LocalQuietPeriods = quietTimes.QuietPeriods
            LocalQuietPeriodAction = quietTimes.QuietPeriodAction
            LocalBlackListedUsersAction = quietTimes.BlackListedUsersAction
            LocalBlackListedUsers = quietTimes.BlackListedUsers
        End If
        ' A form shown with ShowDialog is not disposed when it closes, so it is released here.
        quietTimes.Dispose()
    End Sub

    Private Sub SoundfileBrowseButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles SoundfileBrowseButton.Click
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, "", 0)
        OpenFileDialog.Title = "Select Notification Sound File"
        OpenFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
        If (OpenFileDialog.ShowDialog() = DialogResult.OK) Then
            SoundFileBox.Text = OpenFileDialog.FileName
        End If
    End Sub

    Private Sub SoundFileBox_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles SoundFileBox.Validated
        ClearError(sender)
    End Sub

    Private Sub SoundFileBox_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles SoundFileBox.Validating
        If Util.Tracing Then Util.MyTrace(TraceLevel.Info, sender.text, 0)
        ' Because And does not short-circuit, FileExists runs even when audio notification is off,
        ' but only fails validation when it is on.
        If AudioNotificationBox.Checked And Not My.Computer.FileSystem.FileExists(sender.text) Then
            TabControl.SelectedTab = ProTab
            SetError(sender, "File Not Found.")
            e.Cancel = True
        End If
    End Sub

End Class
