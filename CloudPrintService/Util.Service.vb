Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports System.Text
Imports System.Threading

''' <summary>
''' The service's own members of module Util; the members both programs use are in Util.vb.
''' </summary>
Partial Module Util

    ''' <summary>
    ''' Same numbers as SpoolfileReader's EMFSpoolfileReader.OSTypes, because OSVersionString's
    ''' result is handed to EMFSpoolfileReader.LoadPages as it is. Windows10 follows the last of
    ''' them.
    ''' </summary>
    Public Enum OSTypes
        WindowsNT = 0
        Windows2000 = 1
        WindowsXP = 2
        WindowsVista = 3
        Windows2003 = 4
        Windows2008 = 5
        Windows7 = 6
        Windows8 = 7
        Windows81 = 8
        Windows2012 = 9
        Windows2012R2 = 10
        Windows10 = 11
    End Enum

    Private ReadOnly SendLock As New Object

    ''' <summary>
    ''' Sends one status message to the controller (UDP to StatusPort on loopback). Messages are
    ''' spaced UdpMessageDelay ms apart so that the controller reads them in order.
    ''' </summary>
    Public Sub SendStatus(ByVal Message As String, Optional ByVal Depth As Integer = 0)
        If Tracing() Then MyTrace(TraceLevel.Verbose, Message, Depth + 1)
        ' Nothing can be sent before ReadConfiguration has set the controller's port.
        If IPSendPoint.Port = 0 Then Return
        Try
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(Message)
            SyncLock SendLock
                UDPSender.Send(bytes, bytes.Length, IPSendPoint)
                If UdpMessageDelay > 0 Then Thread.Sleep(UdpMessageDelay)
            End SyncLock
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString, Depth + 1)
        End Try
    End Sub

    ''' <summary>
    ''' Writes to the Application event log under the service's title; the message also goes to
    ''' the trace. A failing event log is only traced.
    ''' </summary>
    Public Sub WriteEventLog(ByVal Message As String, Optional ByVal EntryType As EventLogEntryType = EventLogEntryType.Information)
        If EntryType = EventLogEntryType.Error Then
            MyTrace(TraceLevel.Error, Message, 1)
        ElseIf Tracing() Then
            MyTrace(TraceLevel.Info, Message, 1)
        End If
        Try
            EventLog.WriteEntry(AssemblyTitle(False), Message, EntryType)
        Catch ex As Exception
            MyTrace(TraceLevel.Warning, "event log: " & ex.Message, 1)
        End Try
    End Sub

    ''' <summary>
    ''' Asks the web service for the newest version in the background (the controller does it
    ''' when it starts with Windows). The reply is "updateseq;download url;message"; a newer
    ''' version is told in the event log.
    ''' </summary>
    Public Sub CheckVersionNoWait()
        Dim Fields As Specialized.NameValueCollection = WebServiceFields()
        ThreadPool.QueueUserWorkItem(Sub()
                                         Try
                                             Dim Reply() As String = WebServiceRequest("CheckVersion", Fields).Split({";"c}, 3)
                                             If Tracing() Then MyTrace(TraceLevel.Info, "version=" & String.Join(";", Reply))
                                             If Reply.Length = 3 AndAlso Val(Reply(0)) > UpdateSeq Then
                                                 WriteEventLog(Reply(2) & vbCrLf & Reply(1), EventLogEntryType.Information)
                                             End If
                                         Catch ex As Exception
                                             MyTrace(TraceLevel.Warning, ExDesc(ex, True, True))
                                         End Try
                                     End Sub)
    End Sub

    Public Sub ReportThreads()
        Dim worker, io As Integer
        ThreadPool.GetAvailableThreads(worker, io)
        MyTrace(TraceLevel.Verbose, "maxworker=" & MaxWorker.ToString & ";availworker=" & worker.ToString & ";maxio=" & MaxIO.ToString & ";availio=" & io.ToString, 1)
    End Sub

    ''' <summary>
    ''' Returns the system's name and version and sets OS to the matching OSTypes value. A system
    ''' other than Windows counts as Windows10, the newest client kind.
    ''' </summary>
    Public Function OSVersionString(ByRef OS As OSTypes) As String
        Dim v As Version = Environment.OSVersion.Version
        Dim server As Boolean
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then
            OS = OSTypes.Windows10
            Return Environment.OSVersion.VersionString
        End If
        Try
            Dim key As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion")
            If key IsNot Nothing Then server = key.GetValue("InstallationType", "").ToString = "Server"
        Catch ex As Exception
        End Try
        Select Case v.Major * 10 + v.Minor
            Case Is < 50 : OS = OSTypes.WindowsNT
            Case 50 : OS = OSTypes.Windows2000
            Case 51 : OS = OSTypes.WindowsXP
            Case 52 : OS = OSTypes.Windows2003
            Case 60 : OS = If(server, OSTypes.Windows2008, OSTypes.WindowsVista)
            Case 61 : OS = If(server, OSTypes.Windows2008, OSTypes.Windows7)
            Case 62 : OS = If(server, OSTypes.Windows2012, OSTypes.Windows8)
            Case 63 : OS = If(server, OSTypes.Windows2012R2, OSTypes.Windows81)
            Case Else : OS = If(server, OSTypes.Windows2012R2, OSTypes.Windows10)
        End Select
        Return Environment.OSVersion.VersionString & " (" & OS.ToString & ")"
    End Function

    ''' <summary>
    ''' Cloud print timestamps are milliseconds since 1 Jan 1970 UTC; the result is local time.
    ''' </summary>
    Public Function ConvertTimestamp(ByVal Timestamp As String) As Date
        Return DateTimeOffset.FromUnixTimeMilliseconds(CLng(Timestamp)).LocalDateTime
    End Function

    ''' <summary>
    ''' The member of Current's enum named Value (any case), or Current when there is none.
    ''' </summary>
    Public Function GetEnumValue(Of T)(ByVal Current As T, ByVal Value As String) As T
        If Not String.IsNullOrEmpty(Value) Then
            For Each name As String In [Enum].GetNames(GetType(T))
                If String.Compare(name, Value, True) = 0 Then Return CType([Enum].Parse(GetType(T), name), T)
            Next
        End If
        Return Current
    End Function

    ''' <summary>
    ''' A size as number and unit prefix with a trailing space, e.g. "12.3 K"; with ShowBytes the
    ''' word "bytes" follows.
    ''' </summary>
    Public Function FormatFileSize(ByVal Size As Long, Optional ByVal ShowBytes As Boolean = False) As String
        Dim units() As String = {"", "K", "M", "G", "T"}
        Dim value As Double = Size
        Dim unit As Integer
        While value >= 1024 AndAlso unit < units.Length - 1
            value /= 1024
            unit += 1
        End While
        Dim text As String = If(unit = 0, Size.ToString, value.ToString("0.#", English)) & " " & units(unit)
        If ShowBytes Then text &= "bytes"
        Return text
    End Function

    ''' <summary>
    ''' Null-safe string: Nothing becomes "".
    ''' </summary>
    Public Function NS(ByVal s As String) As String
        If s Is Nothing Then Return ""
        Return s
    End Function

    Public Sub SendMail(ByVal Server As String, ByVal Port As Integer, ByVal SSL As Boolean, ByVal Login As String, ByVal Password As String, ByVal Message As MailMessage)
        If Tracing() Then MyTrace(TraceLevel.Info, Server & ":" & Port.ToString & ";ssl=" & SSL.ToString & ";to=" & Message.To.ToString, 1)
        Using client As New SmtpClient(Server, Port)
            client.EnableSsl = SSL
            If Not String.IsNullOrEmpty(Login) Then client.Credentials = New NetworkCredential(Login, Password)
            client.Send(Message)
        End Using
    End Sub

    Public Function AssemblyCopyRight() As String
        Dim attr As Reflection.AssemblyCopyrightAttribute = Attribute.GetCustomAttribute(MyAssembly, GetType(Reflection.AssemblyCopyrightAttribute))
        If attr Is Nothing Then Return ""
        Return attr.Copyright
    End Function

End Module
