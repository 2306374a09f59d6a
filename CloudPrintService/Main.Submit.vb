' Accepts Google Cloud Print jobs in two stages. SubmitJob runs on the caller's thread: it applies
' the free-license daily limit, then queues the JobParms to SubmitJobThread on the thread pool.
' SubmitJobThread looks up the printer and fills a GoogleCloudPrint.Job from the parameters,
' turning text files into HTML through a template and possibly forcing landscape. When GcpVersion
' is 2 it passes the job to SubmitJobV2; otherwise it builds print-schema capabilities from the
' DEVMODE-style settings and submits them itself. Both methods share module-level counters, the
' license and a registry key, and report failures to the trace, the event log and the status
' channel.
Option Compare Text

Imports System.IO
Imports Microsoft.Win32

Imports SpoolfileReader.EMFSpoolfileReader

Imports Newtonsoft
Imports Newtonsoft.Json

Partial Module Main

    ''' <summary>
    ''' Only applies the daily limit and queues the work, so it returns before the job is actually
    ''' sent. The Catch below therefore sees only the limit exception or a failure to queue.
    ''' </summary>
    Public Sub SubmitJob(ByVal Parms As JobParms)
        Dim errdesc As String

        If Tracing Then MyTrace(TraceLevel.Info, Parms.JobFilePath)

        Try
            If License = LicenseCode.Free Then
                ' Compares dates only. If LastSubmissionTime is today and SubmissionCount is 3,
                ' the job is refused. If the count is 2, the job is queued. If the last submission
                ' was on an earlier day, the count is reset to 0 and the job is queued.
                If LastSubmissionTime.Date = Now.Date Then
                    If SubmissionCount > 2 Then
                        ' The refused job's file is removed when DeleteFile is set. A failed
                        ' delete is only traced, so the limit exception below is still thrown.
                        If Parms.DeleteFile Then
                            Try
                                My.Computer.FileSystem.DeleteFile(Parms.JobFilePath)
                            Catch ex2 As Exception
                                If Tracing Then MyTrace(TraceLevel.Info, ex2.ToString)
                            End Try
                        End If
                        Throw New PrintingException("Daily Submission Limit Reached")
                    End If
                Else
                    SubmissionCount = 0
                End If
            End If

            ' Parms is handed to the pool as the callback's state object and becomes
            ' SubmitJobThread's argument. Any failure after this point is reported by
            ' SubmitJobThread's own handler, not by the Catch here.
            System.Threading.ThreadPool.QueueUserWorkItem(AddressOf SubmitJobThread, Parms)
            If Tracing Then ReportThreads()
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString)

            ' With no title, the file name is used in both messages, e.g. "C:\spool\a.pdf" gives
            ' 'a.pdf'.
            If Parms.JobTitle.Length = 0 Then Parms.JobTitle = IO.Path.GetFileName(Parms.JobFilePath)
            ' The event-log text passes True to ExDesc and adds a blank line. The status text sent
            ' as "joberror" plus CmdSep uses the plain ExDesc form.
            errdesc = String.Format("Submit of job '{0}' failed.{1}{1}{2}", Parms.JobTitle, vbCrLf, ExDesc(ex, True))
            WriteEventLog(errdesc, EventLogEntryType.Warning)

            errdesc = String.Format("Submit of job '{0}' failed.{1}{2}", Parms.JobTitle, vbCrLf, ExDesc(ex))
            SendStatus("joberror" & CmdSep & errdesc)
            TotalErrorCount += 1
            ' The running error total is stored as a 64-bit registry value, so it survives
            ' restarts.
            SystemRegistryKey.SetValue("TotalErrors", TotalErrorCount, RegistryValueKind.QWord)
        End Try
    End Sub
    ''' <summary>
    ''' Runs on a thread-pool thread. Its outer Catch handles every exception, so nothing propagates
    ''' to the pool. Failures are reported the same way as in SubmitJob, with the printer's display
    ''' name added.
    ''' </summary>
    Public Sub SubmitJobThread(ByVal Parms As JobParms)
        Dim errdesc As String
        Dim Found As Boolean
        Dim Job As New GoogleCloudPrint.Job()
        Dim GCPprinter As GoogleCloudPrint.GCPPrinter = Nothing
        Dim PrinterOwner As String = ""
        Dim html As String = ""
        ' Starts as grayscale. The PageOutputColor scan further down may switch it to monochrome
        ' before it is used for monochrome jobs.
        Dim ccolor As String = "psk:Grayscale"

        If Tracing Then MyTrace(TraceLevel.Info, "")

        Try
            ' Lowers priority only when both MultiThread and SubmitLowPriority are set. Other pool
            ' threads keep their normal priority.
            If MultiThread AndAlso SubmitLowPriority Then
                System.Threading.Thread.CurrentThread.Priority = System.Threading.ThreadPriority.BelowNormal
            End If

            Try
                GCPprinter = GCP.GetPrinterInfo(Parms.PrinterId, 2)
            Catch ex As GCPException
                ' Error code 111 from the printer lookup is reported as an unknown printer id. Any
                ' other GCPException is wrapped with an empty message and the original kept as
                ' InnerException.
                If ex.ErrorCode = 111 Then
                    Throw New Exception("GCP Printer Id not found (" & Parms.PrinterId & "). Recommend restart of service.")
                Else
                    Throw New Exception("", ex)
                End If
            End Try
            Job.GcpVersion = 2

            ' PrinterOwner stays "" if the lookup failed, so error messages then show an empty
            ' printer name.
            PrinterOwner = GCPprinter.DisplayName
            Job.Printer = GCPprinter

            Job.Title = Parms.JobTitle
            Job.FilePath = Parms.JobFilePath
            Job.SetDocType(Parms.DocType)
            ' For URL jobs the path holds the address. It moves to FileUrl and FilePath is
            ' cleared.
            If Job.DocType = GoogleCloudPrint.Job.DocumentTypes.URL _
                    Then
                Job.FileUrl = Job.FilePath
                Job.FilePath = ""
            End If

            If Job.DocType = GoogleCloudPrint.Job.DocumentTypes.GDOC Then Job.FileUrl = GetGDOCUrl(Job)
            If Job.DocType = GoogleCloudPrint.Job.DocumentTypes.GSHEET Then Job.FileUrl = GetGSHEETUrl(Job)
            ' Text jobs are rendered into a temporary HTML file built from Template.txt in the
            ' application folder.
            If Job.DocType = GoogleCloudPrint.Job.DocumentTypes.TXT Then
                Try
                    Dim template As String

                    template = My.Computer.FileSystem.ReadAllText(My.Application.Info.DirectoryPath & "\Template.txt")

                    Job.HtmlFilePath = My.Computer.FileSystem.GetTempFileName
                    If Tracing Then MyTrace(TraceLevel.Info, "  template=" & template & ";tempfile=" & Job.HtmlFilePath)

                    ' If the template has both markers, the [FILEBR] branch below starts again
                    ' from the template and replaces this result. If it has neither, html stays ""
                    ' and an empty file is written.
                    If template.Contains("[FILE]") Then html = template.Replace("[FILE]", My.Computer.FileSystem.ReadAllText(Job.FilePath))
                    If template.Contains("[FILEBR]") Then
                        html = template.Replace("[FILEBR]", My.Computer.FileSystem.ReadAllText(Job.FilePath))
                        ' In the [FILEBR] form each CRLF becomes "<br>" plus CRLF, so the line
                        ' breaks survive HTML rendering.
                        html = html.Replace(vbCrLf, "<br>" & vbCrLf)
                    End If

                    My.Computer.FileSystem.WriteAllText(Job.HtmlFilePath, html, False)

                    ' Reached only when the HTML file was written. If the template or source is
                    ' missing, the FileNotFoundException is swallowed silently and the job keeps
                    ' its TXT type. Any other error is traced.
                    Job.SetDocType("HTML")
                Catch ex As FileNotFoundException
                Catch ex As Exception
                    MyTrace(TraceLevel.Error, ex.ToString)
                End Try
            End If

            ' Tags are semicolon separated: "a;b" adds two tags, and an empty Tags string passes
            ' one empty tag.
            For Each tag As String In Parms.Tags.Split(";")
                Job.AddTag(tag)
            Next tag

            'check if forcing autolandscape and pdf is landscape
            If AutoLandscape AndAlso Not Parms.FromSPL AndAlso Parms.Orientation = PageOrientation.Portrait Then
                ' Applies only with AutoLandscape, to jobs not from a spool file that are still
                ' portrait. A path containing "landscape" in any case, e.g.
                ' "report_Landscape.pdf", is forced to landscape without opening the file.
                If Parms.JobFilePath.IndexOf("landscape", StringComparison.CurrentCultureIgnoreCase) <> -1 Then
                    Parms.Orientation = PageOrientation.Landscape

                    If Tracing Then MyTrace(TraceLevel.Info, "  forceorient=" & Parms.Orientation.ToString)
                ElseIf Parms.JobFilePath.EndsWith(".pdf", StringComparison.CurrentCultureIgnoreCase) Then
                    ' Any other .pdf is opened through Sorax to see whether its pages are
                    ' landscape.
                    Dim Sorax As Sorax = New Sorax

                    If Sorax.IsPDFLandscape(Parms.JobFilePath) Then
                        Parms.Orientation = PageOrientation.Landscape

                        If Tracing Then MyTrace(TraceLevel.Info, "  forceorient=" & Parms.Orientation.ToString)
                    End If
                End If
            End If

            ' Exit Sub skips everything below in this method, including the submission counters,
            ' the registry totals and file deletion.
            If Job.GcpVersion = 2 Then
                SubmitJobV2(GCPprinter, Job, Parms)
                Exit Sub
            End If

            ' The rest builds print-schema features one at a time. Each AddCapability returns the
            ' feature so options can be attached to it.
            Job.Capabilities = New GoogleCloudPrint.Capabilities.SubmitCapabilities

            ' Copies go under the printer's own "hpcopies" parameter when the printer advertises
            ' it, and under the standard psk name otherwise.
            If GCPprinter.GetCapability("hpcopies") IsNot Nothing Then
                Job.Capabilities.AddCapability("hpcopies", "ParameterDef", Parms.Copies)
            Else
                Job.Capabilities.AddCapability("psk:JobCopiesAllDocuments", "ParameterDef", Parms.Copies)
            End If

            Dim SC As GoogleCloudPrint.Capabilities.SubmitCapabilities.SubmitCapability = Job.Capabilities.AddCapability("psk:PageOrientation", "Feature")
            Dim SO As GoogleCloudPrint.Capabilities.SubmitCapabilities.SubmitOption
            ' The option name is built from the enum name, giving "psk:Portrait" or
            ' "psk:Landscape".
            SC.AddOption("psk:" & Parms.Orientation.ToString)

            Try
                ' Option Compare Text makes the = capability-name test case-insensitive.
                ' Spool-file jobs match on the schema name and other jobs on the display name,
                ' e.g. PaperName "letter" matches the display name "Letter".
                For Each Printercc As GoogleCloudPrint.Capabilities.PrinterCapability In GCPprinter.Capabilities
                    If Printercc.Name = "PageMediaSize" Then

                        For Each Printerco As GoogleCloudPrint.Capabilities.PrinterOption In Printercc.Options
                            If Parms.FromSPL Then
                                If Printerco.Name.ToLower = Parms.PaperSchemaName.ToLower Then Found = True
                            Else
                                If Printerco.DisplayName.ToLower = Parms.PaperName.ToLower Then Found = True
                            End If

                            If Found Then
                                SC = Job.Capabilities.AddCapability("psk:PageMediaSize", "Feature")
                                SO = SC.AddOption("psk:" & Printerco.Name)

                                If Tracing Then MyTrace(TraceLevel.Info, "  paper name matched=" & Printerco.Name & "(" & Printerco.DisplayName & ")")

                                Found = True
                                Exit For
                            End If
                        Next

                        ' Only the first PageMediaSize capability is searched, whether or not a
                        ' paper option matched.
                        Exit For
                    End If
                Next
            Catch ex As Exception
                ' A failure while matching paper is only traced. The job continues and can still
                ' use the custom size below.
                MyTrace(TraceLevel.Error, ex.ToString)
            End Try

            'no match from vp or print dialog, try sending width/height
            If Not Found AndAlso Parms.PaperSizeWidthMicrons <> 0 Then
                ' Used only when no named paper matched and a width is given. The height is not
                ' checked. The option names the two ParameterDefs so the printer reads the size
                ' from them.
                If Tracing Then MyTrace(TraceLevel.Info, "  setting custom paper size h=" & Parms.PaperSizeHeightMicrons.ToString & ";w=" & Parms.PaperSizeWidthMicrons.ToString)
                SC = Job.Capabilities.AddCapability("psk:PageMediaSizeMediaSizeHeight", "ParameterDef", Parms.PaperSizeHeightMicrons.ToString)
                SC = Job.Capabilities.AddCapability("psk:PageMediaSizeMediaSizeWidth", "ParameterDef", Parms.PaperSizeWidthMicrons.ToString)
                SC = Job.Capabilities.AddCapability("psk:PageMediaSize", "Feature")
                SO = SC.AddOption("psk:CustomMediaSize")
                SO.AddPlainProperty("psk:MediaSizeWidth", "psk:PageMediaSizeMediaSizeWidth")
                SO.AddPlainProperty("psk:MediaSizeHeight", "psk:PageMediaSizeMediaSizeHeight")
            End If

            SC = Job.Capabilities.AddCapability("psk:DocumentCollate", "Feature")
            ' Any collate value other than TRUE is sent as uncollated.
            If Parms.Collate = SpoolfileReader.DevMode.DM_COLLATE.[TRUE] Then
                SC.AddOption("psk:Collated")
            Else
                SC.AddOption("psk:Uncollated")
            End If

            SC = Job.Capabilities.AddCapability("psk:JobDuplexAllDocumentsContiguously", "Feature")
            ' SIMPLEX is one-sided and HORIZONTAL is short-edge. Every other duplex value, e.g.
            ' VERTICAL, falls through to long-edge.
            If Parms.Duplex = SpoolfileReader.DevMode.DM_DUPLEX.SIMPLEX Then
                SC.AddOption("psk:OneSided")
            ElseIf Parms.Duplex = SpoolfileReader.DevMode.DM_DUPLEX.HORIZONTAL Then
                SC.AddOption("psk:TwoSidedShortEdge")
            Else
                SC.AddOption("psk:TwoSidedLongEdge")
            End If

            SC = Job.Capabilities.AddCapability("psk:JobInputBin", "Feature")
            Select Case Parms.Source
                Case SpoolfileReader.DevMode.DM_SOURCE.AUTO, SpoolfileReader.DevMode.DM_SOURCE.FORMSOURCE 'dmbinAUTO / dmbinFORMSOURCE - Automatically Select
                    SC.AddOption("psk:AutoSelect")

                Case SpoolfileReader.DevMode.DM_SOURCE.TRACTOR 'dmbinTRACTOR
                    SC.AddOption("psk:Tractor")

                Case SpoolfileReader.DevMode.DM_SOURCE.MANUAL 'dmbinMANUAL
                    SC.AddOption("psk:Manual")

                Case SpoolfileReader.DevMode.DM_SOURCE.CASSETTE 'dmbinCASSETTE
                    SC.AddOption("psk:Cassette")

                Case Else
                    ' Bins without a psk keyword are sent under the "ns0000" prefix with the
                    ' enum's ToString. A value with no enum name yields its number, e.g.
                    ' "ns0000:260".
                    SC.AddOption("ns0000:" & Parms.Source.ToString)
            End Select

            Try
                ' Scans the printer's PageOutputColor options. "grayscale" wins and ends the scan,
                ' while "monochrome" is only kept if grayscale never appears. For options
                ' [monochrome, grayscale] the result is psk:Grayscale.
                For Each Printercc As GoogleCloudPrint.Capabilities.PrinterCapability In GCPprinter.Capabilities
                    If Printercc.Name = "PageOutputColor" Then

                        For Each Printerco As GoogleCloudPrint.Capabilities.PrinterOption In Printercc.Options
                            If Printerco.Name.ToLower = "grayscale" Then
                                ccolor = "psk:Grayscale"
                                Exit For
                            ElseIf Printerco.Name.ToLower = "monochrome" Then
                                ccolor = "psk:Monochrome"
                            End If
                        Next

                        Exit For
                    End If
                Next
            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString)
            End Try

            SC = Job.Capabilities.AddCapability("psk:PageOutputColor", "Feature")
            ' Monochrome jobs use the option chosen above and colour jobs use psk:Color. Any other
            ' value sends psk:Unknown with no bit-depth properties.
            Select Case Parms.Color
                Case SpoolfileReader.DevMode.DM_COLOR.MONOCHROME
                    SO = SC.AddOption(ccolor)
                    SO.AddPlainProperty("psk:DeviceBitsPerPixel", "24")
                    SO.AddPlainProperty("psk:DriverBitsPerPixel", "24")
                Case SpoolfileReader.DevMode.DM_COLOR.COLOR
                    SO = SC.AddOption("psk:Color")
                    SO.AddPlainProperty("psk:DeviceBitsPerPixel", "24")
                    SO.AddPlainProperty("psk:DriverBitsPerPixel", "24")
                Case Else
                    SC.AddOption("psk:Unknown")
            End Select

            Try
                For Each Printercc As GoogleCloudPrint.Capabilities.PrinterCapability In GCPprinter.Capabilities
                    ' Printers exposing "ns1:Colors" also get that feature set. For a Color value
                    ' other than MONOCHROME or COLOR, the feature is added with no option.
                    If Printercc.Name = "ns1:Colors" Then
                        SC = Job.Capabilities.AddCapability(Printercc.Name, "Feature")
                        Select Case Parms.Color
                            Case SpoolfileReader.DevMode.DM_COLOR.MONOCHROME 'monochrome
                                SO = SC.AddOption("Grey_CMY")
                            Case SpoolfileReader.DevMode.DM_COLOR.COLOR 'color
                                SO = SC.AddOption("Color")
                        End Select

                        Exit For
                    End If
                Next
            Catch ex As Exception
                MyTrace(TraceLevel.Error, ex.ToString)
            End Try

            SC = Job.Capabilities.AddCapability("psk:PageOutputQuality", "Feature")
            ' LOW and any unlisted quality both map to psk:Default.
            Select Case Parms.Quality
                Case SpoolfileReader.DevMode.DM_QUALITY.DRAFT 'dmresDRAFT
                    SC.AddOption("psk:Draft")
                Case SpoolfileReader.DevMode.DM_QUALITY.HIGH 'dmresHIGH
                    SC.AddOption("psk:High")
                Case SpoolfileReader.DevMode.DM_QUALITY.LOW 'dmresLOW
                    SC.AddOption("psk:Default")
                Case SpoolfileReader.DevMode.DM_QUALITY.MEDIUM 'dmresMEDIUM
                    SC.AddOption("psk:Normal")
                Case Else
                    SC.AddOption("psk:Default")
            End Select

            ' SUBDEV turns on device font substitution. It then falls to psk:Automatic in the
            ' TrueType mode below.
            If Parms.TToption = SpoolfileReader.DevMode.DM_TTOption.SUBDEV Then 'dmttSUBDEV
                SC = Job.Capabilities.AddCapability("psk:PageDeviceFontSubstitution", "Feature")
                SC.AddOption("psk:On")
            End If

            SC = Job.Capabilities.AddCapability("psk:PageTrueTypeFontMode", "Feature")
            Select Case Parms.TToption
                Case SpoolfileReader.DevMode.DM_TTOption.BITMAP 'dmttBITMAP
                    SC.AddOption("psk:RenderAsBitmap")
                Case SpoolfileReader.DevMode.DM_TTOption.DOWNLOAD 'dmttDOWNLOAD
                    SC.AddOption("psk:DownloadAsNativeTrueTypeFont")
                Case SpoolfileReader.DevMode.DM_TTOption.OUTLINE 'dmttDOWNLOAD_OUTLINE
                    SC.AddOption("psk:DownloadAsOutlineFont")
                Case Else
                    SC.AddOption("psk:Automatic")
            End Select

            ' N-up is only requested for more than one page per side. The option is unnamed and
            ' carries scored properties.
            If Parms.PagesPerSide > 1 Then 'https://developers.google.com/cloud-print/docs/cdd?hl=ja#nup-psk
                SC = Job.Capabilities.AddCapability("psk:JobNUpAllDocumentsContiguously", "Feature")
                SO = SC.AddOption("")

                SO.AddScoredProperty("psk:PagesPerSheet", Parms.PagesPerSide.ToString)
                ' An unlisted direction adds no PresentationDirection, so the printer's default
                ' applies.
                Select Case Parms.NupDirection
                    Case NupDirection.DOWN_THEN_LEFT
                        SO.AddScoredProperty("psk:PresentationDirection", "BottomLeft")
                    Case NupDirection.DOWN_THEN_RIGHT
                        SO.AddScoredProperty("psk:PresentationDirection", "BottomRight")
                    Case NupDirection.LEFT_THEN_DOWN
                        SO.AddScoredProperty("psk:PresentationDirection", "LeftBottom")
                    Case NupDirection.RIGHT_THEN_DOWN
                        SO.AddScoredProperty("psk:PresentationDirection", "RightBottom")
                End Select

                If Parms.Border = BorderFlags.BORDER_PRINT Then
                    SO.AddScoredProperty("ns0000:Borders", "ns0000:On")
                End If
            End If

            ' Page order flags outside these three add no JobPageOrder feature.
            Select Case Parms.PageOrder
                Case PageOrderFlags.NORMAL_PRINT 'normal page order
                    SC = Job.Capabilities.AddCapability("psk:JobPageOrder", "Feature")
                    SO = SC.AddOption("psk:Normal")
                Case PageOrderFlags.REVERSE_PRINT 'reverse page order
                    SC = Job.Capabilities.AddCapability("psk:JobPageOrder", "Feature")
                    SO = SC.AddOption("psk:Reverse")
                Case PageOrderFlags.BOOKLET_PRINT 'booklet
                    SC = Job.Capabilities.AddCapability("psk:JobPageOrder", "Feature")
                    SO = SC.AddOption("psk:Booklet")
            End Select

            ' The counters below change only after SubmitJob on the printer returns without
            ' throwing, so failed jobs are not counted.
            GCPprinter.SubmitJob(Job)

            LastSubmissionTime = Now
            SubmissionCount += 1
            TotalSubmissionCount += 1
            SystemRegistryKey.SetValue("TotalSubmissions", TotalSubmissionCount, RegistryValueKind.QWord)

            ' Spool-file jobs are also counted in a separate registry total.
            If Parms.FromSPL Then
                TotalVPSubmissionCount += 1
                SystemRegistryKey.SetValue("TotalVPSubmissions", TotalVPSubmissionCount, RegistryValueKind.QWord)
            End If

            ' Files are deleted only when tracing is Off, so they stay on disk for inspection
            ' while tracing. A failed delete is only traced.
            If Parms.DeleteFile And TraceFlag.Level = TraceLevel.Off Then
                Try
                    My.Computer.FileSystem.DeleteFile(Parms.JobFilePath)

                    If Job.HtmlFilePath.Length <> 0 Then
                        My.Computer.FileSystem.DeleteFile(Job.HtmlFilePath)
                    End If

                Catch ex4 As Exception
                    MyTrace(TraceLevel.Error, ex4.ToString)
                End Try
            End If
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString)

            ' The event-log text also names the job's ContentType, which the status text leaves
            ' out.
            errdesc = String.Format("Submit of job '{0}', type '{1}', for printer {2} failed.{3}{3}{4}", Parms.JobTitle, Job.ContentType, PrinterOwner, vbCrLf, ExDesc(ex, True))
            WriteEventLog(errdesc, EventLogEntryType.Warning)
            errdesc = String.Format("Submit of job '{0}', for printer {1} failed.{2}{3}", Parms.JobTitle, PrinterOwner, vbCrLf, ExDesc(ex))
            SendStatus("joberror" & CmdSep & errdesc)
            ' The increment is atomic because several pool threads may fail at the same time.
            Threading.Interlocked.Increment(TotalErrorCount)
            SystemRegistryKey.SetValue("TotalErrors", TotalErrorCount, RegistryValueKind.QWord)
        End Try
    End Sub
End Module
