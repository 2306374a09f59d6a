' Dialog for proxy credentials: the caller fills the public fields before showing it, Load copies
' them into the text boxes, and the Accept button or the Enter key copies the user name and
' password back, while the server fields are shown but never read back.
Option Compare Text

Imports System.Windows.Forms
Imports System.Reflection

Public Class ProxyPromptForm
    Public Password As String
    Public HttpServer As String
    Public HttpsServer As String
    Public UserName As String
    ' ******************************************************************
    Private Sub AcceptButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AcceptButtn.Click
        UserName = UserNameBox.Text
        Password = PasswordBox.Text
    End Sub

    ' ******************************************************************
    Private Sub PasswordPrompt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Any key other than a carriage return is ignored, so only Enter accepts the dialog here.
        If CStr(e.KeyChar) <> vbCr Then Return
        UserName = UserNameBox.Text
        Password = PasswordBox.Text
        ' Setting DialogResult to OK lets a ShowDialog caller tell acceptance from cancellation.
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    ' ******************************************************************
    Private Sub PasswordPrompt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Text = Util.AssemblyTitle(True)
        HttpServerBox.Text = HttpServer
        HttpsServerBox.Text = HttpsServer
        UserNameBox.Text = UserName
        PasswordBox.Text = Password
    End Sub
End Class
