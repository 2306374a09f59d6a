Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
''' <summary>
''' Cloud Job Ticket: the settings a job is printed with, the counterpart of the printer's
''' CloudDeviceDescription.
''' </summary>
Public Class CloudJobTicket

    Public version As String = "1.0"
    Public print As New PrinterTicketSection

    Public Overrides Function ToString() As String
        Dim S = vbCrLf & "---- Cloud Job Ticket ----------" & vbCrLf
        S &= "   version:" & version & vbCrLf
        S &= "     print>" & print.ToString
        Return S
    End Function

End Class
End Namespace
