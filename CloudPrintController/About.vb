Public Class About

    Private Sub About_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Icon = ProductIcon
        Text = "About " & AssemblyProduct()
        ProductLabel.Text = AssemblyProduct()
        TitleLabel.Text = AssemblyTitle() & " v" & AssemblyInfoVersion()
        CopyrightLabel.Text = My.Application.Info.Copyright
        CompanyLabel.Text = AssemblyCompany()
        ' The same edition names the main window's title shows.
        Select Case License
            Case LicenseCode.Disabled
                EditionLabel.Text = "DISABLED"
            Case LicenseCode.Pro
                EditionLabel.Text = "Pro Edition"
            Case LicenseCode.Ent
                EditionLabel.Text = "Enterprise Edition"
            Case LicenseCode.Free
                EditionLabel.Text = "Free Edition"
            Case Else
                EditionLabel.Text = "Standard Edition"
        End Select
    End Sub

    Private Sub OKButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKButton.Click
        Close()
    End Sub

End Class
