' Stand-in for the Windows Fax COM library (FAXCOMEXLib, fxscomex.dll), which Linux lacks. There
' is no fax modem: a fax is "sent" by storing it in a folder of its own under the outbox folder,
' which is the FAX_FOLDER environment variable if set, else <CommonApplicationData>/Fax/Outbox
' (/usr/share/Fax/Outbox under Mono on Linux). The folder gets a copy of each body file and a
' fax.txt naming the server, recipients, document name, subject, note and cover page.
Imports System.Collections.Generic
Imports System.IO

Public Enum FAX_COVERPAGE_TYPE_ENUM
    fcptNONE = 0
    fcptSERVER = 2
End Enum

Public Class FaxAccount

    Public ReadOnly Property AccountName As String = Environment.UserName

End Class

''' <summary>
''' The fax server named by Connect ("" is this machine).
''' </summary>
Public Class FaxServer

    Public ReadOnly Property MajorVersion As Integer = 6
    Public ReadOnly Property MinorVersion As Integer = 1
    Public ReadOnly Property APIVersion As Integer = &H30000
    Public ReadOnly Property CurrentAccount As New FaxAccount
    Friend Property ServerName As String

    Public Sub Connect(ByVal bstrServerName As String)
        ServerName = If(bstrServerName = "", Environment.MachineName, bstrServerName)
    End Sub

    Public Sub Disconnect()
        ServerName = Nothing
    End Sub

End Class

Public Class FaxSender

    Public Property Name As String = ""

    ''' <summary>
    ''' The default sender is the account the program runs as.
    ''' </summary>
    Public Sub LoadDefaultSender()
        Name = Environment.UserName
    End Sub

End Class

Public Class FaxRecipient

    Public Property FaxNumber As String
    Public Property Name As String

End Class

Public Class FaxRecipients
    Implements IEnumerable(Of FaxRecipient)

    Private ReadOnly mRecipients As New List(Of FaxRecipient)

    Public Function Add(ByVal bstrFaxNumber As String, Optional ByVal bstrRecipientName As String = "") As FaxRecipient
        Dim recipient As New FaxRecipient With {.FaxNumber = bstrFaxNumber, .Name = bstrRecipientName}
        mRecipients.Add(recipient)
        Return recipient
    End Function

    Public Function GetEnumerator() As IEnumerator(Of FaxRecipient) Implements IEnumerable(Of FaxRecipient).GetEnumerator
        Return mRecipients.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

End Class

Public Class FaxDocument

    Public Property DocumentName As String = ""
    Public Property Subject As String = ""
    Public Property Note As String = ""
    Public Property CoverPage As String = ""
    Public Property CoverPageType As FAX_COVERPAGE_TYPE_ENUM = FAX_COVERPAGE_TYPE_ENUM.fcptNONE
    ''' <summary>
    ''' The paths of the files to send, as a String array.
    ''' </summary>
    Public Property Bodies As Object
    Public ReadOnly Property Sender As New FaxSender
    Public ReadOnly Property Recipients As New FaxRecipients

    ''' <summary>
    ''' Stores the fax in a new outbox folder and returns its name as the one job id. Returns 0.
    ''' A missing body file throws FileNotFoundException; a server that is not connected throws
    ''' COMException.
    ''' </summary>
    Public Function ConnectedSubmit2(ByVal pFaxServer As FaxServer, ByRef pvFaxOutgoingJobIDs As Object) As Integer
        If pFaxServer Is Nothing OrElse pFaxServer.ServerName Is Nothing Then
            Throw New Runtime.InteropServices.COMException("The fax server is not connected.", &H80070490)
        End If
        Dim files As String() = If(TryCast(Bodies, String()), New String() {})
        For Each file As String In files
            If Not IO.File.Exists(file) Then Throw New FileNotFoundException("Fax body not found.", file)
        Next

        Dim outbox As String = Environment.GetEnvironmentVariable("FAX_FOLDER")
        If String.IsNullOrEmpty(outbox) Then
            outbox = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Fax", "Outbox")
        End If
        Dim jobId As String = Now.ToString("yyyyMMddHHmmssfff") & "-" & Guid.NewGuid.ToString("N").Substring(0, 8)
        Dim folder As String = Directory.CreateDirectory(Path.Combine(outbox, jobId)).FullName
        For i As Integer = 0 To files.Length - 1
            IO.File.Copy(files(i), Path.Combine(folder, (i + 1).ToString("000") & "-" & Path.GetFileName(files(i))))
        Next

        Dim text As New Text.StringBuilder
        text.AppendLine("Server: " & pFaxServer.ServerName)
        text.AppendLine("Sender: " & Sender.Name)
        For Each recipient As FaxRecipient In Recipients
            text.AppendLine("To: " & recipient.FaxNumber & If(recipient.Name = "", "", " (" & recipient.Name & ")"))
        Next
        text.AppendLine("Document: " & DocumentName)
        text.AppendLine("Subject: " & Subject)
        text.AppendLine("Note: " & Note)
        text.AppendLine("CoverPage: " & If(CoverPageType = FAX_COVERPAGE_TYPE_ENUM.fcptNONE, "", CoverPage))
        IO.File.WriteAllText(Path.Combine(folder, "fax.txt"), text.ToString)

        pvFaxOutgoingJobIDs = New String() {jobId}
        Return 0
    End Function

End Class
