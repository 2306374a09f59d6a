Option Compare Text

Imports System.Drawing.Printing
Imports System.IO
Imports Microsoft.Win32
Imports Newtonsoft.Json.Linq
Imports CloudPrintService.GoogleCloudPrint

Partial Module Main

    ''' <summary>
    ''' Printers registered in this pass; UpdateGCPPrinters leaves them out.
    ''' </summary>
    Private AddedPrinters As New List(Of WindowsPrinter)

    ''' <summary>
    ''' Lists the spooler's printers, less the excluded kinds (as the controller lists them), and
    ''' the Email and Disk printers of the registry. Each takes its settings from
    ''' Printers\&lt;name&gt;; the enabled ones get their capabilities read.
    ''' </summary>
    Public Sub GetLocalPrinters(ByRef Printers As List(Of WindowsPrinter))
        If Tracing() Then MyTrace(TraceLevel.Info, "", 0)
        Printers = New List(Of WindowsPrinter)
        Dim EnabledCount As Integer

        For Each PrinterName As String In PrinterSettings.InstalledPrinters
            If IgnoreRemotePrinters AndAlso PrinterName.StartsWith("\\") Then Continue For
            Dim Info As PrinterInterOp.PRINTER_INFO_2
            Dim hPrinter As IntPtr = IntPtr.Zero
            Try
                If PrinterInterOp.OpenPrinter(PrinterName, hPrinter, New PrinterInterOp.PrinterDefaults) = 0 Then Throw New ComponentModel.Win32Exception
                Info = New PrinterInterOp.PRINTER_INFO_2(hPrinter)
            Catch ex As Exception
                MyTrace(TraceLevel.Error, PrinterName & ": " & ex.Message, 0)
                Continue For
            Finally
                If hPrinter <> IntPtr.Zero Then PrinterInterOp.ClosePrinter(hPrinter)
            End Try
            If Tracing() Then MyTrace(TraceLevel.Verbose, PrinterName & ";port=" & Info.pPortName & ";driver=" & Info.pDriverName & ";processor=" & Info.pPrintProcessor, 0)

            If IsExcludedPort(Info.pPortName) OrElse Info.pPrintProcessor = "cpwPrint" OrElse Info.pDriverName = "Google Cloud Printer" _
                OrElse (Info.pPortName = "SHRFAX:" AndAlso PrinterName.StartsWith("\\")) Then
                If Tracing() Then MyTrace(TraceLevel.Info, PrinterName & " excluded", 0)
                Continue For
            End If

            Dim GcpName As String = CreatePrinterGCPName(PrinterName, Info)
            Dim Key As RegistryKey = PrintersRegistryKey.OpenSubKey(GcpName, True)
            If Key Is Nothing Then Key = PrintersRegistryKey.CreateSubKey(GcpName, RegistryKeyPermissionCheck.ReadWriteSubTree)
            Dim wp As New WindowsPrinter(GcpName, PrinterName, Key)
            Key.Close()
            wp.Type = WindowsPrinter.PrinterType.Windows.ToString
            wp.DriverName = Info.pDriverName
            wp.PortName = Info.pPortName
            If wp.Location.Length = 0 Then wp.Location = Info.pLocation
            If wp.Description.Length = 0 Then wp.Description = Info.pComment
            Printers.Add(wp)
        Next

        For Each SubKey As String In PrintersRegistryKey.GetSubKeyNames()
            Dim Key As RegistryKey = PrintersRegistryKey.OpenSubKey(SubKey)
            Dim TypeName As String = Key.GetValue("Type", WindowsPrinter.PrinterType.Windows.ToString)
            If TypeName = WindowsPrinter.PrinterType.Email.ToString OrElse TypeName = WindowsPrinter.PrinterType.Disk.ToString Then
                Printers.Add(New WindowsPrinter(SubKey, "", Key))
            End If
            Key.Close()
        Next

        For Each wp As WindowsPrinter In Printers
            If Not wp.Enabled Then Continue For
            ' MaxPrinters comes with the licence; 0 sets no limit.
            If MaxPrinters > 0 AndAlso EnabledCount >= MaxPrinters Then
                WriteEventLog("Printer " & wp.Name & " not exported: the licence allows " & MaxPrinters.ToString & " printers.", EventLogEntryType.Warning)
                wp.Enabled = False
                Continue For
            End If
            Try
                wp.InitializeCapabilities()
                EnabledCount += 1
            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString, 0)
                WriteEventLog("Printer " & wp.Name & " could not be read:" & vbCrLf & ExDesc(ex), EventLogEntryType.Warning)
            End Try
        Next
        If Tracing() Then MyTrace(TraceLevel.Info, Printers.Count.ToString & " printers, " & EnabledCount.ToString & " enabled", 0)
    End Sub

    ''' <summary>
    ''' Pairs each enabled local printer with its cloud registration, by id, or by name when it
    ''' has none yet. Matched cloud printers are taken out of GcpPrinters, so what is left there is
    ''' not wanted any more.
    ''' </summary>
    Public Sub MatchPrinters(ByVal LocalPrinters As List(Of WindowsPrinter), ByVal GcpPrinters As List(Of GCPPrinter))
        If Tracing() Then MyTrace(TraceLevel.Info, "local=" & LocalPrinters.Count.ToString & ";gcp=" & GcpPrinters.Count.ToString, 0)
        For Each wp As WindowsPrinter In LocalPrinters
            wp.IsMatched = False
            If Not wp.Enabled OrElse Not wp.IsInitialized Then Continue For
            Dim match As GCPPrinter = GcpPrinters.FirstOrDefault(Function(gp) wp.Id.Length > 0 AndAlso gp.Id = wp.Id)
            If match Is Nothing AndAlso wp.Id.Length = 0 Then match = GcpPrinters.FirstOrDefault(Function(gp) gp.Name = wp.Name)
            If match Is Nothing Then Continue For
            wp.Id = match.Id
            wp.IsMatched = True
            GcpPrinters.Remove(match)
            If Tracing() Then MyTrace(TraceLevel.Info, "  matched " & wp.Name & "=" & wp.Id, 0)
        Next
    End Sub

    ''' <summary>
    ''' Registers the enabled local printers the cloud does not know yet and stores their ids.
    ''' </summary>
    Public Sub AddGCPPrinters(ByVal Printers As List(Of WindowsPrinter))
        AddedPrinters.Clear()
        For Each wp As WindowsPrinter In Printers
            If Not wp.Enabled OrElse Not wp.IsInitialized OrElse wp.IsMatched Then Continue For
            If Tracing() Then MyTrace(TraceLevel.Info, wp.Name, 0)
            Try
                wp.Id = GCP.RegisterPrinter(wp)
                wp.IsMatched = True
                AddedPrinters.Add(wp)
                SaveId(wp)
                If LogToWindowsEL Then WriteEventLog("Printer " & wp.Name & " registered with Google Cloud Print.")
            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString, 0)
                WriteEventLog("Printer " & wp.Name & " could not be registered:" & vbCrLf & ExDesc(ex), EventLogEntryType.Error)
                SendStatus("joberror" & CmdSep & "Printer " & wp.Name & " could not be registered." & vbCrLf & ExDesc(ex), 0)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Sends the current name, description, location and capabilities of the printers that were
    ''' already registered.
    ''' </summary>
    Public Sub UpdateGCPPrinters(ByVal Printers As List(Of WindowsPrinter))
        For Each wp As WindowsPrinter In Printers
            If Not wp.Enabled OrElse Not wp.IsMatched OrElse AddedPrinters.Contains(wp) Then Continue For
            If Tracing() Then MyTrace(TraceLevel.Info, wp.Name, 0)
            Try
                GCP.UpdatePrinter(wp)
                SaveId(wp)
            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString, 0)
                WriteEventLog("Printer " & wp.Name & " could not be updated:" & vbCrLf & ExDesc(ex), EventLogEntryType.Warning)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Deletes the cloud printers of this proxy that no enabled local printer claims.
    ''' </summary>
    Public Sub DeleteGCPPrinters(ByVal Printers As List(Of GCPPrinter))
        For Each gp As GCPPrinter In Printers
            If Tracing() Then MyTrace(TraceLevel.Info, gp.Name & "=" & gp.Id, 0)
            Try
                GCP.DeletePrinter(gp.Id)
            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString, 0)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Drops the registry keys of printers that are gone and the ids of disabled printers.
    ''' </summary>
    Public Sub CleanUpRegistry(ByVal Printers As List(Of WindowsPrinter))
        For Each SubKey As String In PrintersRegistryKey.GetSubKeyNames()
            Dim wp As WindowsPrinter = Printers.FirstOrDefault(Function(p) p.Name = SubKey)
            Try
                If wp Is Nothing Then
                    If Tracing() Then MyTrace(TraceLevel.Info, "delete " & SubKey, 0)
                    PrintersRegistryKey.DeleteSubKeyTree(SubKey)
                ElseIf Not wp.Enabled Then
                    wp.Id = ""
                    SaveId(wp)
                End If
            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString, 0)
            End Try
        Next
    End Sub

    Private Sub SaveId(ByVal wp As WindowsPrinter)
        Dim Key As RegistryKey = PrintersRegistryKey.OpenSubKey(wp.Name, True)
        If Key Is Nothing Then Return
        Key.SetValue("Id", wp.Id)
        Key.Close()
    End Sub

    ''' <summary>
    ''' Virtual printers (print processor cpwPrint) write spool files into the submission folders
    ''' through their port; a port outside SubmissionDirectoryPath, or one whose folder is gone,
    ''' is reported.
    ''' </summary>
    Public Sub ValidateVPPorts()
        If Tracing() Then MyTrace(TraceLevel.Info, "", 0)
        For Each PrinterName As String In PrinterSettings.InstalledPrinters
            Dim hPrinter As IntPtr = IntPtr.Zero
            Try
                If PrinterInterOp.OpenPrinter(PrinterName, hPrinter, New PrinterInterOp.PrinterDefaults) = 0 Then Continue For
                Dim Info As New PrinterInterOp.PRINTER_INFO_2(hPrinter)
                If Info.pPrintProcessor <> "cpwPrint" Then Continue For
                Dim Folder As String = Path.GetDirectoryName(Info.pPortName)
                If Not Info.pPortName.StartsWith(SubmissionDirectoryPath) OrElse Not Directory.Exists(Folder) Then
                    WriteEventLog("Virtual printer " & PrinterName & " writes to " & Info.pPortName & ", which is not a submission folder.", EventLogEntryType.Warning)
                End If
            Catch ex As Exception
                MyTrace(TraceLevel.Error, PrinterName & ": " & ex.Message, 0)
            Finally
                If hPrinter <> IntPtr.Zero Then PrinterInterOp.ClosePrinter(hPrinter)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Start-up clean-up: closes an XMPP channel left from before and removes the temporary
    ''' print-to-file ports (and their .prn files) that CreateCustomPrintToFilePort made.
    ''' </summary>
    Public Sub CleanUpJabberAndPorts(ByVal State As Object)
        If Tracing() Then MyTrace(TraceLevel.Info, "", 0)
        Try
            If Jabber IsNot Nothing AndAlso Jabber.Connected Then Jabber.Close()
            For Each PortFile As String In Directory.GetFiles(Path.GetTempPath, "*.prn")
                If Not Text.RegularExpressions.Regex.IsMatch(Path.GetFileNameWithoutExtension(PortFile), "^\d{17}$") Then Continue For
                Try
                    PrinterInterOp.DeletePort(Nothing, 0, PortFile)
                Catch ex As Exception
                    If Tracing() Then MyTrace(TraceLevel.Verbose, ex.Message, 0)
                End Try
                File.Delete(PortFile)
            Next
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString, 0)
        End Try
    End Sub

    Public Function IsExcludedExtension(ByVal Extension As String) As Boolean
        For Each Excluded As String In ExcludedExtensions
            If Excluded.Trim.Length > 0 AndAlso String.Compare(Excluded.Trim, Extension, True) = 0 Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' A Google Drive .gdoc file is a small JSON text whose "url" opens the document.
    ''' </summary>
    Public Function GetGDOCUrl(ByVal Job As Job) As String
        Return JObject.Parse(File.ReadAllText(Job.FilePath)).Value(Of String)("url")
    End Function

    Public Function GetGSHEETUrl(ByVal Job As Job) As String
        Return JObject.Parse(File.ReadAllText(Job.FilePath)).Value(Of String)("url")
    End Function

    ''' <summary>
    ''' A stored job's Windows print ticket cannot be read back; it is dropped from the JSON and
    ''' built again from the cloud ticket when the job prints.
    ''' </summary>
    Public Function DeleteJobTicketJson(ByVal Json As String) As String
        Dim Stored As JObject = JObject.Parse(Json)
        Stored.Remove("JobTicket")
        Return Stored.ToString(Newtonsoft.Json.Formatting.None)
    End Function

End Module
