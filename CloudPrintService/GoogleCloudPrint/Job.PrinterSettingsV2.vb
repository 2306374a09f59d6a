' Converts a cloud job ticket, read from disk, into two matching Windows print configurations for
' the partial Job class: a System.Drawing PrinterSettings and a System.Printing PrintTicket. It
' also fills job-level fields such as resolution, page ranges, margins, rotation, n-up borders,
' scaling and fax or email targets. Email printers go to a separate method, disk printers get
' nothing here, and all other printers go through the full mapping. Vendor ticket items then add
' to or override ticket values, and finally every nullable ticket property still unset gets a
' fixed default. Option Compare Text makes the = and Select Case string tests below
' case-insensitive, but String.Contains stays case-sensitive.
Option Compare Text

#Region "Imports"

Imports Newtonsoft.Json
Imports System.Web
Imports jabber.protocol.client
Imports System.Printing
Imports System.Drawing

#End Region

Namespace GoogleCloudPrint

    Partial Public Class Job

#Region "Printing Methods"

        ''' <summary>
        ''' Requires TicketPath to name a readable ticket file. The method writes to shared Job
        ''' fields (PrinterSettings, CloudTicket, JobTicket, PageResolutionX/Y, PageRanges, Margins,
        ''' ScalingFactor, Rotation, NupBorders, FaxTarget, EmailRecipients) that other Job members
        ''' read later. The trace call runs before the Try, so it is not wrapped; every failure
        ''' after it is rethrown at the end.
        ''' </summary>
        Private Sub CreatePrinterSettingsV2(ByVal Printer As WindowsPrinter)
            If Tracing Then MyTrace(TraceLevel.Info, Printer.Name & ";win=" & Printer.WindowsName & ";type=" & Printer.Type, 0)

            Try

                ' Printer.Type is a string compared with the enum member's name, and the
                ' comparison ignores case under Option Compare Text. The empty Disk branch leaves
                ' PrinterSettings and JobTicket untouched.
                If Printer.Type = WindowsPrinter.PrinterType.Email.ToString Then

                    CreateEmailPrinterSettingsV2(Printer)

                ElseIf Printer.Type = WindowsPrinter.PrinterType.Disk.ToString Then

                Else

                    PrinterSettings = New System.Drawing.Printing.PrinterSettings

                    ' A missing or malformed ticket file throws here and reaches the caller
                    ' wrapped by the outer Catch.
                    CloudTicket = Main.GCP.DeserailizeCJT(My.Computer.FileSystem.ReadAllText(TicketPath))

                    ' The queue name must be set before MaximumCopies, SupportsColor and
                    ' PaperSizes are read below, because those values come from the named
                    ' printer's driver.
                    PrinterSettings.PrinterName = Printer.WindowsName

                    If Tracing Then MyTrace(TraceLevel.Info, "   printersettingsvalid=" & PrinterSettings.IsValid.ToString(), 0)

                    JobTicket = New System.Printing.PrintTicket()

                    If Tracing Then MyTrace(TraceLevel.Info, "    cticket.orientation=" & CloudTicket.print.GetOrientation.ToString, 0)
                    ' Only LANDSCAPE gives landscape; every other orientation value, including an
                    ' automatic one, is treated as portrait.
                    If CloudTicket.print.GetOrientation = DeviceDescription.OrientationOption.OrientationType.LANDSCAPE Then
                        PrinterSettings.DefaultPageSettings.Landscape = True
                        JobTicket.PageOrientation = System.Printing.PageOrientation.Landscape
                    Else
                        PrinterSettings.DefaultPageSettings.Landscape = False
                        JobTicket.PageOrientation = System.Printing.PageOrientation.Portrait
                    End If

                    ' Copies are capped at the driver's maximum, when the driver gives one (Mono
                    ' reports 0 for CUPS queues). The capped value is written back into the cloud
                    ' ticket, so every later GetCopies call returns the capped number.
                    If CloudTicket.print.GetCopies > PrinterSettings.MaximumCopies AndAlso PrinterSettings.MaximumCopies > 0 Then CloudTicket.print.SetCopies(PrinterSettings.MaximumCopies)
                    If Tracing Then MyTrace(TraceLevel.Info, "         cticket.copies=" & CloudTicket.print.GetCopies.ToString, 0)
                    ' Both configurations receive the same count. With a driver maximum of 10, a
                    ' request for 25 copies becomes 10 in both.
                    PrinterSettings.Copies = CloudTicket.print.GetCopies
                    JobTicket.CopyCount = CloudTicket.print.GetCopies

                    If Tracing Then MyTrace(TraceLevel.Info, "      cticket.duplexing=" & CloudTicket.print.GetDuplex.ToString, 0)
                    ' A duplex value that matches none of the three cases leaves
                    ' PrinterSettings.Duplex at the driver default and JobTicket.Duplexing unset.
                    ' The defaults block further down does not fill Duplexing.
                    Select Case CloudTicket.print.GetDuplex
                        Case DeviceDescription.DuplexOption.DuplexType.NO_DUPLEX
                            PrinterSettings.Duplex = Drawing.Printing.Duplex.Simplex
                            JobTicket.Duplexing = System.Printing.Duplexing.OneSided
                        Case DeviceDescription.DuplexOption.DuplexType.LONG_EDGE
                            PrinterSettings.Duplex = Drawing.Printing.Duplex.Vertical
                            JobTicket.Duplexing = System.Printing.Duplexing.TwoSidedLongEdge
                        Case DeviceDescription.DuplexOption.DuplexType.SHORT_EDGE
                            PrinterSettings.Duplex = Drawing.Printing.Duplex.Horizontal
                            JobTicket.Duplexing = System.Printing.Duplexing.TwoSidedShortEdge
                    End Select

                    If Tracing Then MyTrace(TraceLevel.Info, "      cticket.collation=" & CloudTicket.print.GetCollation.ToString, 0)
                    If CloudTicket.print.GetCollation Then
                        PrinterSettings.Collate = True
                        JobTicket.Collation = System.Printing.Collation.Collated
                    Else
                        PrinterSettings.Collate = False
                        JobTicket.Collation = System.Printing.Collation.Uncollated
                    End If

                    ' The display name is used only for the trace and as the PaperSize name, and
                    ' the lookup runs only when tracing. Without tracing the custom size is always
                    ' named "Custom". The first media option whose vendor_id matches wins, and
                    ' lookup errors are only logged.
                    Dim pname As String = "Custom"
                    If Tracing Then
                        Try
                            For Each m As DeviceDescription.MediaOption In Printer.PrinterCapabilitiesCDD.printer.GetMediaTypesCollection
                                If CloudTicket.print.GetMediaSize.vendor_id = m.vendor_id Then
                                    pname = m.GetDisplayName
                                    Exit For
                                End If
                            Next
                        Catch ex As Exception
                            MyTrace(TraceLevel.Error, ex.ToString, 0)
                        End Try
                        MyTrace(TraceLevel.Info, "          cticket.paper=" & pname & " (w=" & CloudTicket.print.GetMediaSize.width_microns.ToString & " h=" & CloudTicket.print.GetMediaSize.height_microns.ToString & " microns", 0)
                    End If

                    ' PaperSize takes hundredths of an inch and PageMediaSize takes 1/96-inch
                    ' units, so the same width and height are converted twice. If MicronsToInches
                    ' returns 8.27 for A4's 210000 microns, the width becomes about 827 hundredths
                    ' and 794 ninety-sixths.
                    Dim w_1_100_inch As Integer = MicronsToInches(CloudTicket.print.GetMediaSize.width_microns) * 100
                    Dim h_1_100_inch As Integer = MicronsToInches(CloudTicket.print.GetMediaSize.height_microns) * 100
                    If Tracing Then MyTrace(TraceLevel.Info, "          w(1/100 inch)=" & w_1_100_inch.ToString & ";h=" & h_1_100_inch.ToString, 0)

                    Dim w_1_96_inch As Integer = MicronsToInches(CloudTicket.print.GetMediaSize.width_microns) * 96
                    Dim h_1_96_inch As Integer = MicronsToInches(CloudTicket.print.GetMediaSize.height_microns) * 96
                    ' A ForcePaperSize of zero means the ticket's own width and height are used.
                    ' Any other value replaces them: it is the PaperSize RawKind, and the print
                    ' ticket gets the size of the printer's paper of that kind (the raw kinds are
                    ' numbered unlike PageMediaSizeName).
                    If Main.ForcePaperSize = 0 Then

                        PrinterSettings.DefaultPageSettings.PaperSize = New Printing.PaperSize(pname, w_1_100_inch, h_1_100_inch)
                        JobTicket.PageMediaSize = New System.Printing.PageMediaSize(w_1_96_inch, h_1_96_inch)

                    Else
                        If Tracing Then MyTrace(TraceLevel.Info, "         forcepapersize=" & Main.ForcePaperSize.ToString, 0)
                        ' The new PaperSize carries only the forced RawKind; its width and height
                        ' are not copied from the printer's matching paper.
                        PrinterSettings.DefaultPageSettings.PaperSize = New Drawing.Printing.PaperSize
                        PrinterSettings.DefaultPageSettings.PaperSize.RawKind = Main.ForcePaperSize
                        ' If several printer papers share the RawKind, the last one sets the media
                        ' size. If none match, JobTicket.PageMediaSize stays unset. VB's / divides
                        ' in floating point, so a Letter size of 850x1100 hundredths becomes
                        ' 816x1056.
                        For Each ps As Drawing.Printing.PaperSize In PrinterSettings.PaperSizes
                            If ps.RawKind = Main.ForcePaperSize Then JobTicket.PageMediaSize = New System.Printing.PageMediaSize(ps.Width * 96 / 100, ps.Height * 96 / 100)
                        Next
                    End If

                    If Tracing Then MyTrace(TraceLevel.Info, "      cticket.pageorder=" & CloudTicket.print.GetReverse.ToString, 0)
                    If CloudTicket.print.GetReverse Then
                        JobTicket.PageOrder = PageOrder.Reverse
                    Else
                        JobTicket.PageOrder = PageOrder.Standard
                    End If

                    If Tracing Then MyTrace(TraceLevel.Info, "cticket.pageresolutionX=" & CloudTicket.print.GetDpiHorizontal.ToString & ";Y=" & CloudTicket.print.GetDpiVertical.ToString, 0)
                    ' A horizontal DPI above the maximum sets both axes to it; otherwise only the
                    ' vertical DPI is capped. With a maximum of 600, a 1200x600 request becomes
                    ' 600x600, and a 300x1200 request 300x600.
                    If Main.MaxResolution < CloudTicket.print.GetDpiHorizontal Then
                        ' Any positive maximum lower than the horizontal DPI collapses both axes
                        ' to that maximum. No lower bound is applied, so a zero DPI in the ticket
                        ' passes through unchanged.
                        PageResolutionX = Main.MaxResolution
                        PageResolutionY = Main.MaxResolution
                    Else
                        PageResolutionX = CloudTicket.print.GetDpiHorizontal
                        PageResolutionY = Math.Min(CloudTicket.print.GetDpiVertical, Main.MaxResolution)
                    End If

                    If Tracing Then MyTrace(TraceLevel.Info, "    cticket.outputcolor=" & CloudTicket.print.GetColor.type & " id=" & CloudTicket.print.GetColor.vendor_id, 0)
                    Try
                        ' SupportsColor asks the driver and can throw. The Catch below then forces
                        ' Color off but leaves JobTicket.OutputColor unset, so it later becomes
                        ' Unknown.
                        If PrinterSettings.SupportsColor Then
                            Select Case CloudTicket.print.GetColor.type
                                Case DeviceDescription.ColorOption.ColorType.STANDARD_MONOCHROME.ToString, DeviceDescription.ColorOption.ColorType.CUSTOM_MONOCHROME.ToString
                                    PrinterSettings.DefaultPageSettings.Color = False
                                    ' A monochrome type is sent as grayscale only when its
                                    ' lowercased vendor_id contains "grayscale" or "grey_". Any
                                    ' other monochrome option is printed as pure monochrome.
                                    If CloudTicket.print.GetColor.vendor_id.ToLower.Contains("grayscale") OrElse CloudTicket.print.GetColor.vendor_id.ToLower.Contains("grey_") Then
                                        JobTicket.OutputColor = OutputColor.Grayscale
                                    Else
                                        JobTicket.OutputColor = OutputColor.Monochrome
                                    End If
                                Case DeviceDescription.ColorOption.ColorType.STANDARD_COLOR.ToString, DeviceDescription.ColorOption.ColorType.CUSTOM_COLOR.ToString, DeviceDescription.ColorOption.ColorType.AUTO.ToString
                                    PrinterSettings.DefaultPageSettings.Color = True
                                    JobTicket.OutputColor = OutputColor.Color
                                ' Unrecognized color type strings fall back to monochrome in both
                                ' configurations.
                                Case Else
                                    PrinterSettings.DefaultPageSettings.Color = False
                                    JobTicket.OutputColor = OutputColor.Monochrome
                            End Select
                        Else
                            PrinterSettings.DefaultPageSettings.Color = False
                            JobTicket.OutputColor = OutputColor.Monochrome
                        End If
                    Catch ex As Exception
                        If Tracing Then MyTrace(TraceLevel.Info, ex.ToString, 0)
                        PrinterSettings.DefaultPageSettings.Color = False
                    End Try

                    ' The ranges are kept for later use and only logged here. The If relies on VB
                    ' converting a nonzero Count to True, so an empty list skips the trace.
                    PageRanges = CloudTicket.print.GetPageRanges
                    If PageRanges.Count Then
                        If Tracing Then MyTrace(TraceLevel.Info, "     cticket.pageranges:", 0)
                        For Each r As DeviceDescription.PageRangeInterval In PageRanges
                            If Tracing Then MyTrace(TraceLevel.Info, "          " & r.ToString, 0)
                        Next
                    End If

                    ' Margins stays Nothing when the ticket carries none, which is why the trace
                    ' is guarded.
                    Margins = CloudTicket.print.GetMargins()
                    If Not (Margins Is Nothing) Then
                        If Tracing Then MyTrace(TraceLevel.Info, "        cticket.margins: t=" & Margins.top_microns.ToString & ";l=" & Margins.left_microns.ToString & ";b=" & Margins.bottom_microns.ToString & ";r=" & Margins.right_microns.ToString, 0)
                    End If

                    ' Stripping the two namespace prefixes changes each item in place, so
                    ' CloudTicket keeps the stripped ids and values; "psk:JobInputBin" becomes
                    ' "JobInputBin". Items are applied in order, so a later item with the same id
                    ' overrides an earlier one.
                    For Each v As DeviceDescription.VendorTicketItem In CloudTicket.print.GetVendorTicketItems()

                        v.id = v.id.Replace("psk:", "").Replace("ns0000:", "")
                        v.value = v.value.Replace("psk:", "").Replace("ns0000:", "")

                        If Tracing Then MyTrace(TraceLevel.Info, "     cticket.vendoritem: " & v.id & "=" & v.value, 0)

                        ' Ids and values in these Select Case tests match regardless of case
                        ' because of Option Compare Text. Ids not listed here are ignored.
                        Select Case v.id
                            Case "PageTrueTypeFontMode"
                                Select Case v.value
                                    Case "RenderAsBitmap"
                                        JobTicket.TrueTypeFontMode = TrueTypeFontMode.RenderAsBitmap
                                    Case "DownloadAsNativeTrueTypeFont"
                                        JobTicket.TrueTypeFontMode = TrueTypeFontMode.DownloadAsNativeTrueTypeFont
                                    Case "DownloadAsOutlineFont"
                                        JobTicket.TrueTypeFontMode = TrueTypeFontMode.DownloadAsOutlineFont
                                    Case "DownloadAsRasterFont"
                                        JobTicket.TrueTypeFontMode = TrueTypeFontMode.DownloadAsRasterFont
                                    Case Else ' automatic
                                        JobTicket.TrueTypeFontMode = TrueTypeFontMode.Automatic
                                End Select

                            Case "PageDeviceFontSubstitution"
                                ' Both checks run in turn, so a value containing "Off" ends as Off
                                ' even if it also contains "On". A lowercase "on" matches neither,
                                ' because Contains is case-sensitive.
                                If v.value.Contains("On") Then JobTicket.DeviceFontSubstitution = DeviceFontSubstitution.On
                                If v.value.Contains("Off") Then JobTicket.DeviceFontSubstitution = DeviceFontSubstitution.Off
                            Case "JobBindAllDocuments"
                                '?? no specified printer job ticket
                            Case "Borders"
                                ' NupBorders is only ever set to True here. A value with neither
                                ' "On" nor "true" leaves the current value as it is.
                                If v.value.Contains("On") Then NupBorders = True
                                If v.value.Contains("true") Then NupBorders = True
                            Case "JobHPBorderless"
                                ' Only a value containing "_1" sets borderless; any other value
                                ' leaves PageBorderless unset.
                                If v.value.Contains("_1") Then JobTicket.PageBorderless = PageBorderless.Borderless
                            Case "PresentationDirection"
                                ' Unmatched directions leave the property unset; the defaults
                                ' block then makes it RightBottom.
                                Select Case v.value
                                    Case "BottomLeft"
                                        JobTicket.PagesPerSheetDirection = PagesPerSheetDirection.BottomLeft
                                    Case "BottomRight"
                                        JobTicket.PagesPerSheetDirection = PagesPerSheetDirection.BottomRight
                                    Case "LeftBottom"
                                        JobTicket.PagesPerSheetDirection = PagesPerSheetDirection.LeftBottom
                                    Case "RightBottom"
                                        JobTicket.PagesPerSheetDirection = PagesPerSheetDirection.RightBottom
                                End Select
                            Case "PagesPerSheet", "DocumentNUp", "JobNUpAllDocumentsContiguously"
                                ' All three ids map to the same property, and the last one
                                ' processed wins. Integer.Parse throws on a non-numeric value,
                                ' which aborts the whole method through the outer Catch.
                                JobTicket.PagesPerSheet = Integer.Parse(v.value)
                            Case "PageScalingFactor", "PageScalingScale" ' google cloud print uses PageScalingScale (and Main.Ticket.PageScaling), but others (like HP) use PageScalingFactor
                                ' The parsed value also becomes ScalingFactor after the defaults
                                ' block. A non-numeric value throws, just as with the
                                ' pages-per-sheet ids.
                                JobTicket.PageScalingFactor = Integer.Parse(v.value)
                            Case "PageRotation"
                                ' Rotation is only stored here and traced at the end;
                                ' PrinterSettings and JobTicket are not rotated.
                                Rotation = Integer.Parse(v.value)
                            Case "FaxTarget"
                                FaxTarget = v.value
                            Case "EmailRecipients"
                                EmailRecipients = v.value
                            Case "PageOutputQuality"
                                Select Case v.value
                                    Case "Draft"
                                        JobTicket.OutputQuality = OutputQuality.Draft
                                    Case "High"
                                        JobTicket.OutputQuality = OutputQuality.High
                                    Case "Default"
                                        ' "Default" and "Normal" both map to Normal. Other values
                                        ' leave OutputQuality unset, which the defaults block also
                                        ' makes Normal.
                                        JobTicket.OutputQuality = OutputQuality.Normal
                                    Case "Normal"
                                        JobTicket.OutputQuality = OutputQuality.Normal
                                End Select
                            Case "JobInputBin", "PageInputBin"
                                ' SetPaperSource receives JobTicket as well as the bin name, and
                                ' its return value becomes the PaperSource. If the ticket's
                                ' InputBin is still unset afterward, the next step selects
                                ' AutoSelect.
                                PrinterSettings.DefaultPageSettings.PaperSource = SetPaperSource(v.value, JobTicket)
                        End Select

                    Next

                    ' From here on, each nullable ticket property that the mapping did not set
                    ' gets a fixed default, so the ticket carries a concrete value. Collation,
                    ' Duplexing, PageBorderless and PageMediaSize are not filled here.
                    If Not JobTicket.InputBin.HasValue Then JobTicket.InputBin = InputBin.AutoSelect
                    If Tracing Then MyTrace(TraceLevel.Info, "   jticket.inputbinname=" & JobTicket.InputBin.ToString, 0)

                    If Not JobTicket.OutputColor.HasValue Then JobTicket.OutputColor = OutputColor.Unknown
                    If Tracing Then MyTrace(TraceLevel.Info, "    jticket.outputcolor=" & JobTicket.OutputColor.ToString, 0)

                    If Not JobTicket.OutputQuality.HasValue Then JobTicket.OutputQuality = OutputQuality.Normal
                    If Tracing Then MyTrace(TraceLevel.Info, "  jticket.outputquality=" & JobTicket.OutputQuality.ToString, 0)

                    If Not JobTicket.TrueTypeFontMode.HasValue Then JobTicket.TrueTypeFontMode = TrueTypeFontMode.Automatic
                    If Tracing Then MyTrace(TraceLevel.Info, "     jticket.ttfontmode=" & JobTicket.TrueTypeFontMode.ToString, 0)

                    If Not JobTicket.PageOrder.HasValue Then JobTicket.PageOrder = PageOrder.Standard
                    If Tracing Then MyTrace(TraceLevel.Info, "      jticket.pageorder=" & JobTicket.PageOrder.ToString, 0)

                    If Not JobTicket.PageScalingFactor.HasValue Then JobTicket.PageScalingFactor = 100
                    ' ScalingFactor is copied after the default is applied, so it is 100 when the
                    ' ticket gave no scaling item.
                    ScalingFactor = JobTicket.PageScalingFactor
                    If Tracing Then MyTrace(TraceLevel.Info, "    jticket.scalingfact=" & JobTicket.PageScalingFactor.ToString, 0)

                    If Not JobTicket.PagesPerSheetDirection.HasValue Then JobTicket.PagesPerSheetDirection = PagesPerSheetDirection.RightBottom
                    If Tracing Then MyTrace(TraceLevel.Info, "    jticket.sheetdirect=" & JobTicket.PagesPerSheetDirection.ToString, 0)

                    If Not JobTicket.PagesPerSheet.HasValue Then JobTicket.PagesPerSheet = 1
                    If Tracing Then MyTrace(TraceLevel.Info, "    jticket.pages/sheet=" & JobTicket.PagesPerSheet.ToString, 0)

                    If Not JobTicket.DeviceFontSubstitution.HasValue Then JobTicket.DeviceFontSubstitution = DeviceFontSubstitution.On
                    If Tracing Then MyTrace(TraceLevel.Info, "    jticket.fontsubstit=" & JobTicket.DeviceFontSubstitution.ToString, 0)

                    If Tracing Then MyTrace(TraceLevel.Info, "      jticket.collation=" & JobTicket.Collation.ToString, 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "         jticket.copies=" & JobTicket.CopyCount.ToString, 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "      jticket.duplexing=" & JobTicket.Duplexing.ToString, 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "     jticket.broderless=" & JobTicket.PageBorderless.ToString, 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "  jticket.pagemediasize=" & JobTicket.PageMediaSize.ToString & " (1/96 inch)", 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "  jticket.pagemediatype=" & JobTicket.PageMediaType.ToString, 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "    jticket.orientation=" & JobTicket.PageOrientation.ToString, 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "  jticket.scalingfactor=" & JobTicket.PageScalingFactor.ToString, 0)

                    If Tracing And Not (JobTicket.PageResolution Is Nothing) Then MyTrace(TraceLevel.Info, "     jticket.resolution=" & JobTicket.PageResolution.ToString, 0)

                    If Tracing Then MyTrace(TraceLevel.Info, "", 0)

                    If Tracing Then MyTrace(TraceLevel.Info, "      rotation=" & Rotation.ToString, 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "    landscape=" & PrinterSettings.DefaultPageSettings.Landscape.ToString & ";deg=" & PrinterSettings.LandscapeAngle.ToString, 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "       copies=" & PrinterSettings.Copies.ToString, 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "       duplex=" & PrinterSettings.Duplex.ToString, 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "      collate=" & PrinterSettings.Collate.ToString, 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "        color=" & PrinterSettings.DefaultPageSettings.Color.ToString, 0)
                    Try
                        ' Reading Bounds can throw for a printer the driver cannot resolve, so it
                        ' has its own Try and the error is only logged as a warning.
                        If Tracing Then MyTrace(TraceLevel.Info, "       bounds=" & PrinterSettings.DefaultPageSettings.Bounds.ToString & " (1/100 inch)", 0)
                    Catch ex As Exception
                        If Tracing Then MyTrace(TraceLevel.Warning, ex.ToString, 0)
                    End Try
                    If Tracing Then MyTrace(TraceLevel.Info, "  hardmarginX=" & PrinterSettings.DefaultPageSettings.HardMarginX.ToString & " Y=" & PrinterSettings.DefaultPageSettings.HardMarginY.ToString & " (1/100 inch)", 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "      margins=" & PrinterSettings.DefaultPageSettings.Margins.ToString, 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "    papersize=" & PrinterSettings.DefaultPageSettings.PaperSize.ToString, 0)
                    Try
                        ' The read of PaperSource happens only inside the trace call. The RawKind
                        ' 7 (AutomaticFeed) fallback below therefore applies only when tracing is
                        ' on and reading the source throws.
                        If Tracing Then MyTrace(TraceLevel.Info, "  papersource=" & PrinterSettings.DefaultPageSettings.PaperSource.ToString, 0)
                    Catch ex As Exception
                        If Tracing Then MyTrace(TraceLevel.Warning, ex.ToString & vbCrLf & "default to autofeed", 0)
                        PrinterSettings.DefaultPageSettings.PaperSource = New Printing.PaperSource With {.RawKind = &H7}
                    End Try
                    If Tracing Then MyTrace(TraceLevel.Info, "printablearea=" & PrinterSettings.DefaultPageSettings.PrintableArea.ToString, 0)
                    If Tracing Then MyTrace(TraceLevel.Info, " psresolution=" & PrinterSettings.DefaultPageSettings.PrinterResolution.ToString, 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "  resolutionX=" & PageResolutionX.ToString & ";Y=" & PageResolutionY.ToString, 0)
                    If Tracing Then MyTrace(TraceLevel.Info, "settingsvalid=" & PrinterSettings.IsValid.ToString, 0)
                End If
            Catch ex As Exception
                ' Every failure is rethrown with an empty message, so callers must read
                ' InnerException for the actual cause.
                Throw New Exception("", ex)

            End Try
        End Sub

#End Region

    End Class

End Namespace
