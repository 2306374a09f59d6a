Option Compare Text

''' <summary>
''' The out-of-band OAuth2 sign-in: the user opens AuthorizationURI in the browser, signs in and
''' pastes what the browser then shows (the code, its page title "Success code=..." or the address
''' with "?code=..."). BrowserResponse is the pasted text and AuthorizationCode the code found in
''' it, empty when the browser reported an error ("?error=access_denied").
''' </summary>
Public Class AuthorizationForm
    Public AuthorizationURI As String
    Public AuthorizationCode As String = ""
    Public BrowserResponse As String = ""

    Private Sub AuthorizationForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Tracing Then MyTrace(TraceLevel.Info)
        Icon = ProductIcon
        Text = AssemblyTitle(True) & " - Google Authorization"
        URIBox.Text = AuthorizationURI
    End Sub

    Private Sub OpenBrowserButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenBrowserButton.Click
        Try
            Process.Start(AuthorizationURI)
        Catch ex As Exception
            MyTrace(TraceLevel.Warning, ExDesc(ex))
            MsgBox("Please open the address shown in a browser." & vbNewLine & ExDesc(ex), MsgBoxStyle.Exclamation, Text)
        End Try
    End Sub

    Private Sub AcceptButtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AcceptButtn.Click
        BrowserResponse = CodeBox.Text.Trim
        If BrowserResponse.Length = 0 Then Return
        Dim Pos As Integer = BrowserResponse.IndexOf("code=")
        If Pos >= 0 Then
            AuthorizationCode = BrowserResponse.Substring(Pos + 5).Split("&"c, " "c)(0)
        ElseIf BrowserResponse.Contains("error=") Then
            AuthorizationCode = ""
        Else
            AuthorizationCode = BrowserResponse
            BrowserResponse = "?code=" & BrowserResponse
        End If
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

End Class
