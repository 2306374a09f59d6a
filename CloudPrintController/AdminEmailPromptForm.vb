Option Compare Text
Imports System.Text.RegularExpressions

''' <summary>
''' Asks for the administrator's email address. AdminEmail is the address shown on opening and,
''' after Accept, the one entered; Cancel leaves it as it was.
''' </summary>
Public Class AdminEmailPromptForm
    Public AdminEmail As String

    Private Sub AdminEmailPromptForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Icon = ProductIcon
        Text = AssemblyTitle(True)
        AdminEmailBox.Text = AdminEmail
    End Sub

    Private Sub AcceptButtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AcceptButtn.Click
        ' The same pattern as the Settings form's email boxes; empty clears the address.
        If AdminEmailBox.Text.Length > 0 AndAlso Not Regex.IsMatch(AdminEmailBox.Text, "^[^@\s]+@[^@\s]+\.[^@\s]+$") Then
            ErrorLabel.Text = "Invalid email address."
            Return
        End If
        AdminEmail = AdminEmailBox.Text
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

End Class
