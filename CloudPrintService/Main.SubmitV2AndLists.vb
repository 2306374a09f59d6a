' Turns parsed job settings into a cloud print ticket and submits the job, and answers client
' requests for printer, job and share lists. SubmitJobV2 maps each JobParms value onto a fresh
' CloudJobTicket. It adds vendor ticket items only when the printer's proxy name is "CPfW". After
' a successful submit it updates counters that are persisted in the registry. The list requests
' check their input on the calling thread and then queue a thread-pool worker, which streams
' results back through SendStatus as a header, then items, then an "...end" message; on failure it
' sends "...close" and "joberror" instead. Option Compare Text makes every string comparison with
' = case-insensitive, but String methods such as EndsWith keep their own case-sensitive rules.
Option Compare Text

Imports System
Imports System.Collections.Generic
Imports System.Configuration.Install
Imports System.Drawing
Imports System.Printing
Imports System.ServiceProcess
Imports System.Security.Cryptography.X509Certificates
Imports Newtonsoft.Json

Imports CloudPrintService.GoogleCloudPrint
Imports System.Threading


Partial Module Main

    Public Sub SubmitJobV2(ByVal Printer As GoogleCloudPrint.GCPPrinter, ByVal Job As GoogleCloudPrint.Job, ByVal Parms As JobParms)
        Dim pname As String = ""
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        Try
            ' pname is captured first so the failure message can name the printer even when a
            ' later step throws; if DisplayName itself throws, the message shows an empty name.
            pname = Printer.DisplayName
            Job.PrinterId = Printer.Id
            ' A new ticket is built on every call, so settings from an earlier submission of the
            ' same Job object never carry over.
            Job.CloudTicket = New GoogleCloudPrint.DeviceDescription.CloudJobTicket
            Printer.GetCustomJobTicket()
            ' Loading the custom vendor items here comes before the check near the end that reads
            ' Printer.CustomVendorTicketItems.
            Printer.GetCustomVendorTicketItems()

            Job.CloudTicket.print.SetCopies(Parms.Copies)

            ' Any other orientation value leaves orientation unset in the ticket.
            Select Case Parms.Orientation
                Case PageOrientation.portrait
                    Job.CloudTicket.print.SetOrientation(DeviceDescription.OrientationOption.OrientationType.PORTRAIT)
                Case PageOrientation.landscape
                    Job.CloudTicket.print.SetOrientation(DeviceDescription.OrientationOption.OrientationType.LANDSCAPE)
            End Select
            ' Resolution is treated as a Boolean, so it is applied only to spool-file jobs and
            ' only when nonzero; the one value sets both axes, e.g. 600 gives 600 x 600 dpi.
            If Parms.FromSPL AndAlso Parms.Resolution Then
                Job.CloudTicket.print.SetDpi(Parms.Resolution, Parms.Resolution)
            End If

            If Tracing Then MyTrace(TraceLevel.Info, "parms.papername=" & Parms.PaperName & ";parms.paperschemaname=" & Parms.PaperSchemaName & ";fromspl=" & Parms.FromSPL.ToString, 0)
            Dim Found As Boolean
            For Each x As DeviceDescription.MediaOption In Printer.CapabilitiesCDD.printer.GetMediaTypesCollection
                ' Lowercasing both sides makes the match case-insensitive, and the first media
                ' entry that matches wins because the loop exits right away.
                If Parms.PaperName.ToLower = x.GetDisplayName.ToLower Then
                    Found = True
                End If
                If Found Then
                    If Tracing Then MyTrace(TraceLevel.Info, "  paper name matched=" & x.name & "(" & NS(x.custom_display_name) & ") w=" & x.width_microns.ToString & " h=" & x.height_microns.ToString & " vid=" & x.vendor_id, 0)
                    Job.CloudTicket.print.SetMediaSize(x.width_microns, x.height_microns, x.vendor_id)
                    Exit For
                End If
            Next
            ' A custom size is used only when no named media matched and the width is nonzero. For
            ' CPfW the paper name becomes the vendor id; other proxies get Nothing.
            If Not Found AndAlso Parms.PaperSizeWidthMicrons Then
                If Tracing Then MyTrace(TraceLevel.Info, "  setting custom paper size w=" & Parms.PaperSizeWidthMicrons.ToString & " h=" & Parms.PaperSizeHeightMicrons.ToString, 0)
                If Printer.ProxyName = "CPfW" Then
                    Job.CloudTicket.print.SetMediaSize(Parms.PaperSizeWidthMicrons, Parms.PaperSizeHeightMicrons, Parms.PaperName)
                Else
                    Job.CloudTicket.print.SetMediaSize(Parms.PaperSizeWidthMicrons, Parms.PaperSizeHeightMicrons, Nothing)
                End If
            End If

            ' This is the only other path when no media matched, so exactly one media size is
            ' always set. 215900 x 279400 microns is 8.5 x 11 inches, since 8.5 x 25400 = 215900.
            If Not Found AndAlso Parms.PaperSizeWidthMicrons = 0 Then
                If Tracing Then MyTrace(TraceLevel.Info, "  setting default letter w=" & "215900 h=279400", 0)
                If Printer.ProxyName = "CPfW" Then
                    Job.CloudTicket.print.SetMediaSize(215900, 279400, "Letter")
                Else
                    Job.CloudTicket.print.SetMediaSize(215900, 279400, Nothing)
                End If
            End If

            ' Only DM_COLLATE.TRUE turns collation on; every other value, including unknown ones,
            ' turns it off.
            If Parms.Collate = SpoolfileReader.DevMode.DM_COLLATE.[TRUE] Then
                Job.CloudTicket.print.SetCollate(True)
            Else
                Job.CloudTicket.print.SetCollate(False)
            End If

            ' SIMPLEX maps to no duplex and HORIZONTAL to short edge; any other value, including
            ' vertical or unrecognised ones, falls through to long edge.
            If Parms.Duplex = SpoolfileReader.DevMode.DM_DUPLEX.SIMPLEX Then
                Job.CloudTicket.print.SetDuplex(DeviceDescription.DuplexOption.DuplexType.NO_DUPLEX)

            ElseIf Parms.Duplex = SpoolfileReader.DevMode.DM_DUPLEX.HORIZONTAL Then
                Job.CloudTicket.print.SetDuplex(DeviceDescription.DuplexOption.DuplexType.SHORT_EDGE)

            Else
                Job.CloudTicket.print.SetDuplex(DeviceDescription.DuplexOption.DuplexType.LONG_EDGE)
            End If

            ' These defaults are replaced by the vendor ids from the printer's color capabilities.
            ' If several entries share a type, the last one in the collection wins.
            Dim MonoVID As String = "psk:Monochrome"
            Dim ColorVID As String = "psk:Color"
            For Each x As DeviceDescription.ColorOption In Printer.CapabilitiesCDD.printer.GetColorCollection
                If x.type = DeviceDescription.ColorOption.ColorType.STANDARD_MONOCHROME.ToString Then
                    MonoVID = x.vendor_id
                End If
                If x.type = DeviceDescription.ColorOption.ColorType.STANDARD_COLOR.ToString Then
                    ColorVID = x.vendor_id
                End If
            Next
            ' Color values other than monochrome and color leave the color option unset.
            Select Case Parms.Color
                Case SpoolfileReader.DevMode.DM_COLOR.MONOCHROME
                    Job.CloudTicket.print.SetColor(DeviceDescription.ColorOption.ColorType.STANDARD_MONOCHROME, MonoVID)

                Case SpoolfileReader.DevMode.DM_COLOR.COLOR
                    Job.CloudTicket.print.SetColor(DeviceDescription.ColorOption.ColorType.STANDARD_COLOR, ColorVID)
            End Select

            ' Only normal and reverse order set the reverse flag; booklet order leaves it unset
            ' here and is handled below for CPfW printers.
            If Parms.PageOrder = SpoolfileReader.EMFSpoolfileReader.PageOrderFlags.NORMAL_PRINT Then
                Job.CloudTicket.print.SetReverse(False)
            End If
            If Parms.PageOrder = SpoolfileReader.EMFSpoolfileReader.PageOrderFlags.REVERSE_PRINT Then
                Job.CloudTicket.print.SetReverse(True)
            End If

            ' The vendor ticket items below use print schema keywords and are added only for CPfW
            ' printers.
            If Printer.ProxyName = "CPfW" Then

                ' LOW maps to "psk:Default", the same value used for any unrecognised quality.
                Select Case Parms.Quality
                    Case SpoolfileReader.DevMode.DM_QUALITY.DRAFT
                        Job.CloudTicket.print.AddVendorTicketItem("psk:PageOutputQuality", "psk:Draft")

                    Case SpoolfileReader.DevMode.DM_QUALITY.HIGH
                        Job.CloudTicket.print.AddVendorTicketItem("psk:PageOutputQuality", "psk:High")

                    Case SpoolfileReader.DevMode.DM_QUALITY.LOW
                        Job.CloudTicket.print.AddVendorTicketItem("psk:PageOutputQuality", "psk:Default")

                    Case SpoolfileReader.DevMode.DM_QUALITY.MEDIUM
                        Job.CloudTicket.print.AddVendorTicketItem("psk:PageOutputQuality", "psk:Normal")

                    Case Else
                        Job.CloudTicket.print.AddVendorTicketItem("psk:PageOutputQuality", "psk:Default")

                End Select

                ' N-up items are added only above one page per side, e.g. 4 adds PagesPerSheet
                ' "4". An unrecognised direction adds no direction item, and borders are only ever
                ' requested together with N-up.
                If Parms.PagesPerSide > 1 Then
                    Job.CloudTicket.print.AddVendorTicketItem("psk:PagesPerSheet", Parms.PagesPerSide.ToString)
                    Select Case Parms.NupDirection
                        Case SpoolfileReader.EMFSpoolfileReader.NupDirection.DOWN_THEN_LEFT
                            Job.CloudTicket.print.AddVendorTicketItem("psk:PresentationDirection", "BottomLeft")
                        Case SpoolfileReader.EMFSpoolfileReader.NupDirection.DOWN_THEN_RIGHT
                            Job.CloudTicket.print.AddVendorTicketItem("psk:PresentationDirection", "BottomRight")
                        Case SpoolfileReader.EMFSpoolfileReader.NupDirection.LEFT_THEN_DOWN
                            Job.CloudTicket.print.AddVendorTicketItem("psk:PresentationDirection", "LeftBottom")
                        Case SpoolfileReader.EMFSpoolfileReader.NupDirection.RIGHT_THEN_DOWN
                            Job.CloudTicket.print.AddVendorTicketItem("psk:PresentationDirection", "RightBottom")
                    End Select
                    If Parms.Border = SpoolfileReader.EMFSpoolfileReader.BorderFlags.BORDER_PRINT Then
                        Job.CloudTicket.print.AddVendorTicketItem("ns0000:Borders", "ns0000:On")
                    End If
                End If

                If Parms.PageOrder = SpoolfileReader.EMFSpoolfileReader.PageOrderFlags.BOOKLET_PRINT Then
                    Job.CloudTicket.print.AddVendorTicketItem("psk:JobBindAllDocuments", "psk:Booklet")
                End If

                ' SUBDEV adds font substitution here, and it then also falls to Case Else below,
                ' so it gets the "psk:Automatic" TrueType mode as well.
                If Parms.TToption = SpoolfileReader.DevMode.DM_TTOption.SUBDEV Then
                    Job.CloudTicket.print.AddVendorTicketItem("psk:PageDeviceFontSubstitution", "psk:On")
                End If

                Select Case Parms.TToption
                    Case SpoolfileReader.DevMode.DM_TTOption.BITMAP
                        Job.CloudTicket.print.AddVendorTicketItem("psk:PageTrueTypeFontMode", "psk:RenderAsBitmap")
                    Case SpoolfileReader.DevMode.DM_TTOption.DOWNLOAD
                        Job.CloudTicket.print.AddVendorTicketItem("psk:PageTrueTypeFontMode", "psk:DownloadAsNativeTrueTypeFont")
                    Case SpoolfileReader.DevMode.DM_TTOption.OUTLINE
                        Job.CloudTicket.print.AddVendorTicketItem("psk:PageTrueTypeFontMode", "psk:DownloadAsOutlineFont")
                    Case Else
                        Job.CloudTicket.print.AddVendorTicketItem("psk:PageTrueTypeFontMode", "psk:Automatic")
                End Select
                ' Zoom is always sent for CPfW printers, as its plain string form.
                Job.CloudTicket.print.AddVendorTicketItem("psk:PageScalingFactor", Parms.Zoom.ToString)

            End If
            ' Printer-defined custom items are added for every proxy type, not only CPfW.
            If Not String.IsNullOrEmpty(Printer.CustomVendorTicketItems) Then
                Job.AddCustomVendorTicketItems(Printer)
            End If

            ' Each tracked job gets a new random GUID tag before submission.
            If JobTracking Then
                Job.AddTag("guid=" & System.Guid.NewGuid.ToString)
            End If
            ' The counters below change only if SubmitJob returns without throwing; an exception
            ' jumps straight to the error handler.
            Printer.SubmitJob(Job)
            LastSubmissionTime = Now()
            SubmissionCount += 1
            TotalSubmissionCount += 1
            ' Totals are written as QWord registry values so they survive a service restart.
            SystemRegistryKey.SetValue("TotalSubmissions", TotalSubmissionCount, Microsoft.Win32.RegistryValueKind.QWord)
            If Parms.FromSPL Then
                TotalVPSubmissionCount += 1
                SystemRegistryKey.SetValue("TotalVPSubmissions", TotalVPSubmissionCount, Microsoft.Win32.RegistryValueKind.QWord)
            End If
            ' Job files are deleted only when DeleteFile is set and tracing is fully off, so they
            ' stay on disk while any trace level is active. A failed delete is traced but does not
            ' make the submission fail.
            If Parms.DeleteFile And TraceFlag.Level = TraceLevel.Off Then
                Try
                    My.Computer.FileSystem.DeleteFile(Parms.JobFilePath)
                    ' A nonzero length counts as True, so the HTML file is deleted only when a
                    ' path was set.
                    If Job.HtmlFilePath.Length Then
                        My.Computer.FileSystem.DeleteFile(Job.HtmlFilePath)
                    End If
                Catch ex As Exception
                    MyTrace(TraceLevel.Error, ex.ToString, 0)
                End Try
            End If
            ' A job is added to the tracking list only after the submit and the bookkeeping above
            ' have succeeded.
            If JobTracking Then
                SubmittedJobs.Add(Job)
            End If

        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString, 0)
            ' Two messages are built from the same exception: the event log entry also names the
            ' content type, and the one sent to the client is prefixed with "joberror".
            Dim msg As String = String.Format("Submit of job '{0}', type '{1}', for printer {2} failed." & vbCrLf & vbCrLf & "{3}", Parms.JobTitle, Job.ContentType, pname, ExDesc(ex, True, False, False))
            WriteEventLog(msg, EventLogEntryType.Warning)
            msg = String.Format("Submit of job '{0}' for printer {1} failed." & vbCrLf & "{2}", Parms.JobTitle, pname, ExDesc(ex, False, False, False))
            SendStatus("joberror" & CmdSep & msg, 0)
            ' The error count is incremented atomically here and then persisted.
            Threading.Interlocked.Increment(TotalErrorCount)
            SystemRegistryKey.SetValue("TotalErrors", TotalErrorCount, Microsoft.Win32.RegistryValueKind.QWord)
        End Try
    End Sub

    ''' <summary>
    ''' The caller returns as soon as the work is queued; the list arrives later as status messages
    ''' from PrinterListThread.
    ''' </summary>
    Public Sub PrinterList()
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        Try
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf PrinterListThread)
            If Tracing Then ReportThreads()
        Catch ex As Exception
            ' If queuing fails, "printerlistclose" tells the receiver that no list will follow.
            SendStatus("printerlistclose", 0)
            MyTrace(TraceLevel.Error, ex.ToString, 0)
            Dim msg As String = "Printer List Request failed:" & vbCrLf & ExDesc(ex, False, False, False)
            WriteEventLog(msg, EventLogEntryType.Warning)
            SendStatus("joberror" & CmdSep & msg, 0)
        End Try
    End Sub

    Sub PrinterListThread()
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)
        Dim gprinter As GoogleCloudPrint.GCPPrinter = Nothing
        Try
            Dim glist As List(Of GoogleCloudPrint.GCPPrinter)
            ' An empty search string is passed, so every printer the search returns is listed.
            glist = GCP.SearchPrinters("")
            For Each gPrinter In glist
                If FormNameRetrieval Then
                    ' With FormNameRetrieval on, each printer is fetched again using version 2 or
                    ' 1 to match its GcpVersion. Reassigning the loop variable only changes which
                    ' object is reported; glist is still enumerated normally.
                    If gPrinter.GcpVersion = "2.0" Then
                        gPrinter = GCP.GetPrinterInfo(gPrinter.Id, 2)
                    Else
                        gPrinter = GCP.GetPrinterInfo(gPrinter.Id, 1)
                    End If
                End If
                ' For FedEx printers, the last FedEx return code, when one is set, is reported in
                ' place of the location.
                If gPrinter.Type = GoogleCloudPrint.GCPPrinter.PrinterType.FedEx.ToString And Not String.IsNullOrEmpty(LastFedExRetCode) Then
                    gPrinter.Location = LastFedExRetCode
                End If
                ' The fields are positional and separated by CmdSep, so inserting or reordering
                ' one shifts the meaning of every later field for the receiver.
                Dim msg As String = "printerlistitem"
                msg &= CmdSep & gPrinter.Name
                msg &= CmdSep & gPrinter.Id
                msg &= CmdSep & gPrinter.Type
                msg &= CmdSep & gPrinter.Description
                msg &= CmdSep & gPrinter.Location
                msg &= CmdSep & gPrinter.DriverName
                msg &= CmdSep & gPrinter.TagList(False)
                msg &= CmdSep & gPrinter.ConnectionStatus
                msg &= CmdSep & gPrinter.DisplayName
                msg &= CmdSep & gPrinter.PaperNames
                msg &= CmdSep & gPrinter.GetOwner
                msg &= CmdSep & gPrinter.Proxy
                msg &= CmdSep & gPrinter.ProxyName
                msg &= CmdSep & gPrinter.QueuedJobsCount.ToString
                msg &= CmdSep & gPrinter.GetUiStateCaption
                SendStatus(msg, 1)
            Next
            ' "printerlistend" is sent only after every item. On an exception, "printerlistclose"
            ' is sent instead, and items already sent stay sent.
            SendStatus("printerlistend", 0)
        Catch ex As Exception
            SendStatus("printerlistclose", 0)
            MyTrace(TraceLevel.Error, ex.ToString, 0)
            Dim msg As String = "Printer List Request failed:" & vbCrLf & ExDesc(ex, False, False, False)
            WriteEventLog(msg, EventLogEntryType.Warning)
            SendStatus("joberror" & CmdSep & msg, 0)
        End Try
    End Sub

    Public Sub JobList(ByVal PrinterName As String)
        Dim PrinterId As String = ""
        Dim Printer As WindowsPrinter = Nothing
        If Tracing Then MyTrace(TraceLevel.Info, PrinterName, 0)
        Try
            Dim Held As Boolean, ArcDownloaded As Boolean, ArcSubmitted As Boolean, Saved As Boolean

            ' Suffixes select which job list is read. Replace strips every occurrence of the
            ' suffix, not just the trailing one; e.g. "Office+held" becomes "Office" with Held
            ' set.
            If PrinterName.EndsWith("+held") Then
                Held = True
                PrinterName = PrinterName.Replace("+held", "")
            End If
            If PrinterName.EndsWith("+arcdl") Then
                ArcDownloaded = True
                PrinterName = PrinterName.Replace("+arcdl", "")
            End If
            If PrinterName.EndsWith("+arcsub") Then
                ArcSubmitted = True
                PrinterName = PrinterName.Replace("+arcsub", "")
            End If
            If PrinterName.EndsWith("+saved") Then
                Saved = True
                PrinterName = PrinterName.Replace("+saved", "")
            End If
            ' An "id=" prefix skips the local printer lookup and the enabled check and uses the
            ' rest as the id.
            If PrinterName.StartsWith("id=") Then
                PrinterId = PrinterName.Substring(3)
            Else
                ' Names are compared case-insensitively. After the loop, Printer holds the matched
                ' printer whenever PrinterId was set.
                For Each Printer In LocalPrinters
                    If PrinterName = Printer.Name Then
                        PrinterId = Printer.Id
                        Exit For
                    End If
                Next
                If PrinterId.Length = 0 Then
                    Throw New PrintingException("Printer not found or not enabled: " & PrinterName)
                ElseIf Not Printer.Enabled = True Or Not Printer.IsMatched Then
                    Throw New PrintingException("Printer: " & PrinterName & " is not enabled.")
                End If
            End If
            ' The suffixes are appended to the id again because the worker gets only this one
            ' string and parses them back out.
            If Held Then PrinterId &= "+held"
            If ArcDownloaded Then PrinterId &= "+arcdl"
            If ArcSubmitted Then PrinterId &= "+arcsub"
            If Saved Then PrinterId &= "+saved"
            ' The id string is the state object handed to JobListThread.
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf JobListThread, PrinterId)
            If Tracing Then ReportThreads()
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString, 0)
            Dim msg As String = "Printer Job List Request failed:" & vbCrLf & ExDesc(ex, False, False, False)
            WriteEventLog(msg, EventLogEntryType.Warning)
            ' "joblistclose" comes before the error text, so the receiver ends the list before it
            ' sees the reason.
            SendStatus("joblistclose", 0)
            SendStatus("joberror" & CmdSep & msg, 0)
            TotalErrorCount += 1
        End Try
    End Sub

    Public Sub JobListThread(ByVal PrinterId As String)
        If Tracing Then MyTrace(TraceLevel.Info, PrinterId, 0)
        Dim GCPprinter As GoogleCloudPrint.GCPPrinter = Nothing
        Dim LocalPrinter As WindowsPrinter = Nothing
        Try
            Dim Held As Boolean, ArcDownloaded As Boolean, ArcSubmitted As Boolean, Saved As Boolean
            ' The suffixes are parsed in the same order JobList appended them, leaving the bare
            ' printer id.
            If PrinterId.EndsWith("+held") Then
                Held = True
                PrinterId = PrinterId.Replace("+held", "")
            End If
            If PrinterId.EndsWith("+arcdl") Then
                ArcDownloaded = True
                PrinterId = PrinterId.Replace("+arcdl", "")
            End If
            If PrinterId.EndsWith("+arcsub") Then
                ArcSubmitted = True
                PrinterId = PrinterId.Replace("+arcsub", "")
            End If
            If PrinterId.EndsWith("+saved") Then
                Saved = True
                PrinterId = PrinterId.Replace("+saved", "")
            End If
            GCPprinter = GCP.GetPrinterInfo(PrinterId, 1)
            ' The header's last field, the job count, is appended only after the job source below
            ' has been chosen.
            Dim msg As String = "joblistprinter"
            msg &= CmdSep & GCPprinter.Name
            msg &= CmdSep & GCPprinter.Type
            msg &= CmdSep & GCPprinter.Description
            msg &= CmdSep & GCPprinter.Location
            msg &= CmdSep & GCPprinter.DriverName
            msg &= CmdSep & GCPprinter.DisplayName

            ' Held, archived-downloaded and saved jobs come from the local printer whose id
            ' matches. If none matches, the loop leaves LocalPrinter on the last element (or
            ' Nothing when the list is empty), the check fails, and JobList keeps what
            ' GetPrinterInfo returned.
            If Held Then
                For Each LocalPrinter In LocalPrinters
                    If LocalPrinter.Id = PrinterId Then Exit For
                Next
                ' With ?. a Nothing printer yields Nothing, which If treats as False, so an empty
                ' LocalPrinters list cannot throw here.
                If LocalPrinter?.Id = PrinterId Then GCPprinter.JobList = LocalPrinter.GetHeldJobs(False)
            ElseIf ArcDownloaded Then
                For Each LocalPrinter In LocalPrinters
                    If LocalPrinter.Id = PrinterId Then Exit For
                Next
                If LocalPrinter?.Id = PrinterId Then GCPprinter.JobList = LocalPrinter.GetArchivedDownloadedJobs(False)
            ElseIf Saved Then
                For Each LocalPrinter In LocalPrinters
                    If LocalPrinter.Id = PrinterId Then Exit For
                Next
                If LocalPrinter?.Id = PrinterId Then GCPprinter.JobList = LocalPrinter.GetSavedJobs()
            ElseIf ArcSubmitted Then
                ' These two calls go through the cloud printer object; JobList is read right
                ' after, so the count reflects whatever they leave in it.
                GCPprinter.GetArchivedSubmittedJobs(False)
            Else
                GCPprinter.GetAllJobs()
            End If
            ' The item count is sent ahead of the items, so the receiver knows in advance how many
            ' "joblistitem" messages to expect.
            msg &= CmdSep & GCPprinter.JobList.Count.ToString
            SendStatus(msg, 0)

            For Each job In GCPprinter.JobList
                ' The first field joins creation time and job id with ";", e.g. "<time>;<id>".
                msg = "joblistitem" & CmdSep & job.CreateTime & ";" & job.Id
                msg &= CmdSep & job.Title
                msg &= CmdSep & job.Status
                msg &= CmdSep & job.ContentType
                msg &= CmdSep & job.CreateDate.ToString
                msg &= CmdSep & job.UpdateDate.ToString
                ' Lists read from local files report the job's file path in the slot where cloud
                ' jobs report their message.
                If Held Or ArcDownloaded Or ArcSubmitted Or Saved Then
                    msg &= CmdSep & job.FilePath
                Else
                    msg &= CmdSep & job.Message
                End If
                msg &= CmdSep & job.OwnerId
                ' The tags field is appended only when Tags is not Nothing, so a job without tags
                ' has one field fewer. Tags "a" and "b" become "a;b".
                If job.Tags IsNot Nothing Then
                    msg &= CmdSep
                    Dim tags As String = ""
                    For Each tag In job.Tags
                        If tags.Length Then tags &= ";"
                        tags &= tag
                    Next
                    msg &= tags
                End If
                SendStatus(msg, 0)
            Next
            ' "joblistend" follows the last item; on an exception, "joblistclose" is sent instead.
            SendStatus("joblistend", 0)
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString, 0)
            Dim msg As String = "Printer Job List Request failed:" & vbCrLf & ExDesc(ex, False, False, False)
            WriteEventLog(msg, EventLogEntryType.Warning)
            SendStatus("joblistclose", 0)
            SendStatus("joberror" & CmdSep & msg, 0)
            TotalErrorCount += 1
        End Try
    End Sub
    ''' <summary>
    ''' Uses the same name lookup and enabled check as JobList, but takes no suffixes or "id=" form,
    ''' then queues ShareListThread with the id.
    ''' </summary>
    Public Sub ShareList(ByVal PrinterName As String)
        Dim PrinterId As String = ""
        Dim Printer As WindowsPrinter = Nothing
        If Tracing Then MyTrace(TraceLevel.Info, PrinterName, 0)
        Try
            For Each Printer In LocalPrinters
                If PrinterName = Printer.Name Then
                    PrinterId = Printer.Id
                    Exit For
                End If
            Next
            If PrinterId.Length = 0 Then
                Throw New PrintingException("Printer not found or not enabled: " & PrinterName)
            ElseIf Not Printer.Enabled = True Or Not Printer.IsMatched Then
                Throw New PrintingException("Printer: " & PrinterName & " is not enabled.")
            End If

            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf ShareListThread, PrinterId)
            If Tracing Then ReportThreads()
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString, 0)
            Dim msg As String = "Printer Sharing List Request failed:" & vbCrLf & ExDesc(ex, False, False, False)
            WriteEventLog(msg, EventLogEntryType.Warning)
            ' As with the other lists, the close message comes before the error text.
            SendStatus("sharelistclose", 0)
            SendStatus("joberror" & CmdSep & msg, 0)
            TotalErrorCount += 1
        End Try
    End Sub
End Module
