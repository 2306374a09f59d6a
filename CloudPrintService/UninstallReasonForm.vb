''' <summary>
''' Dialog that asks why the user is uninstalling, using a set of checkboxes and a free-text
''' feedback box. The OK button closes it with DialogResult.OK. GetReasons reads the controls'
''' current state and packs it into one string.
''' </summary>
Public Class UninstallReasonForm

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Each checked box appends its fixed tag and a semicolon, in the order below. With Cost and
    ''' Other checked and feedback "slow", the result is "Cost;Other;Feedback=slow".
    ''' </summary>
    Public Function GetReasons() As String
        'First test whether to include a reason
        Dim message As String
        message = ""

        If Me.UpdateBox.Checked Then
            message = message & "Updating;"
        End If

        If Me.FeaturesBox.Checked Then
            message = message & "Features;"
        End If

        If Me.DidNotWorkBox.Checked Then
            message = message & "DidNotWork;"
        End If

        If Me.CostBox.Checked Then
            message = message & "Cost;"
        End If

        If Me.TroubleUsingBox.Checked Then
            message = message & "TroubleUsing;"
        End If

        If Me.JustLookingBox.Checked Then
            message = message & "JustLooking;"
        End If

        If Me.OtherBox.Checked Then
            message = message & "Other;"
        End If

        ' Appended even when nothing is checked and the text is empty, giving just "Feedback=", so
        ' the feedback field always comes last.
        message = message & "Feedback=" & Me.FeedbackBox.Text

        Return message
    End Function

End Class
