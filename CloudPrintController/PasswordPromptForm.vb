' Asks for the current Windows user's password and stores the typed text in the public Password
' field, either when the accept button is clicked or when Enter is pressed; only the Enter path
' also sets an OK result and closes the form.
Option Compare Text
Option Strict On
Option Explicit On
Option Infer Off


Public Class PasswordPromptForm

    Public Password As String

    Private Sub AcceptButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AcceptButtn.Click
        Password = PasswordBox.Text
    End Sub

    Private Sub PasswordPrompt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Enter arrives as a carriage return character, so any other key leaves Password
        ' unchanged.
        If e.KeyChar = vbCr Then
            'Set some data first
            Password = PasswordBox.Text
            'then tell the form to finish up? or do something
            DialogResult = System.Windows.Forms.DialogResult.OK
            Close()
        End If
    End Sub

    Private Sub PasswordPrompt_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Text = Util.AssemblyTitle(True)
        LabelBox.Text = "Please enter your Windows user (" & System.Environment.UserName & ") password:"
    End Sub
End Class
