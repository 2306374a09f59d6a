Option Explicit On
Imports System.IO
''' <summary>
''' Reads the fixed public part of a DEVMODEW record from a spool file and exposes it as typed
''' values. The raw fields are kept exactly as read. Properties only cast or convert them, except
''' Copies, which writes back to its field. Values are returned whether or not the driver set the
''' matching dmFields bit.
''' </summary>
Public Class DevMode

    ' dmDeviceName As String * 32 ' Name of the printer to which the DEVMODE structure belongs (usually
    ' the same as the value of the szDeviceName member of the PRINTER_INFO_2 structure for the intended
    ' printer).
    Dim dmDeviceName(64) As Char
    ' dmSpecVersion As Integer ' Version number of the initialization data specification on which the
    ' structure is based. To ensure the correct version is used for any operating system, use the
    ' DM_SPECVERSION constant.
    Dim dmSpecVersion As Short
    ' dmDriverVersion As Integer ' Printer driver version number assigned by the printer driver developer.
    Dim dmDriverVersion As Short
    ' dmSize As Integer ' Size, in bytes, of the DEVMODE structure.
    Dim dmSize As Short
    ' dmDriverExtra As Integer ' Size, in bytes, of the private driver-data that follows this structure.
    Dim dmDriverExtra As Short
    ' dmFields As Integer ' Fields in the structure. Some fields are supported by some printer drivers
    ' and not by others. A driver sets a bit in dmFields when it supports the corresponding member of
    ' the structure.
    Dim dmFields As Integer
    ' dmOrientation As Short ' Orientation of the printed page: portrait or landscape.
    Dim dmOrientation As Short
    ' dmPaperSize As Short ' Predefined size of the paper on which the document will be printed. A
    ' driver can support any combination of the standard paper sizes defined by the system or support
    ' forms defined by the user. In either case, the driver handles the mapping between the dmPaperSize
    ' values defined by the system and the names defined by the driver. Drivers use the
    ' EnumForms/::EnumForms and AddForm functions to manage forms.
    '
    ' If a printer driver supports both standard system-defined paper sizes and printer-supplied forms,
    ' and if the driver provides setup information through an installation .inf file, the .inf file
    ' should not list forms with the same names as any of the standard system-defined paper sizes.
    '
    ' A printer driver should validate the dmPaperSize value against the Supported Media list. If the
    ' value is unsupported, the driver should set it to a supported value before using the DEVMODE.
    Dim dmPaperSize As Short
    ' dmPaperLength As Short 'If the dmPaperSize member is DMPAPER_USER, set the dmPaperLength member
    ' to the paper length, in tenths of a millimeter. Otherwise, don't set it because the printer
    ' driver sets it.
    Dim dmPaperLength As Short
    ' dmPaperWidth As Short 'If the dmPaperSize member is DMPAPER_USER, set the dmPaperWidth member to
    ' the paper width, in tenths of a millimeter. Otherwise, don't set it because the printer driver
    ' sets it.
    Dim dmPaperWidth As Short
    ' dmScale As Short 'Factor by which the printed output is to be scaled. The apparent page size is
    ' scaled from the physical page size by a factor of dmScale / 100. For example, a letter-sized page
    ' with a dmScale value of 50 would contain as much data as a page of size 17 by 22 inches because
    ' the output text and graphics would be half their original height and width.
    '
    ' If dmFields specifies that dmScale is supported, a driver uses the value supplied by the
    ' application to set the scaling factor prior to rendering the document. If an application does not
    ' change this value but does have dmFields set to indicate that dmScale is supported, the driver
    ' should use the value specified in the [Default Values] section of the driver's .inf file when
    ' rendering. If [Default Values] specifies no value, the driver should use 100, which requests
    ' unscaled output. Do not store code in the Control section of the .inf file that modifies the
    ' dmScale value.
    '
    ' If dmFields specifies that dmScale is not supported, the driver ignores the dmScale value when
    ' rendering the document.
    Dim dmScale As Short
    ' dmCopies As Short 'Number of copies printed if the device supports multiple-page copies. This
    ' value overrides any value passed to the driver in the lpdm parameter of the DocumentProperties
    ' function.
    Dim dmCopies As Short
    ' dmDefaultSource As Short 'Paper bin from which the paper is fed. Both the printer driver minidriver and the
    ' device minidriver or rendering plug-in can modify this value to override the paper source. For example, a
    ' printer driver can update this field to override the paper source specified by the application.
    Dim dmDefaultSource As Short
    ' dmPrintQuality As Short 'Setting for the printer resolution. You can set the dmPrintQuality value
    ' to one of the four predefined values: DMRES_DRAFT, DMRES_LOW, DMRES_MEDIUM, or DMRES_HIGH. If the
    ' value of dmPrintQuality is greater than 0, it is interpreted as a specific printer resolution,
    ' and corresponds to the number of dots per inch that the printer provides.
    '
    ' Use dmPrintQuality only if it is used to describe capability that is not covered by the resolution
    ' member of the environment. For example, a non-print driver may provide modes of encoding quality
    ' (DMRES_HIGH indicates high quality, low compression; DMRES_LOW indicates low quality, high
    ' compression) used to control the size of the encoded image. The actual resolution of the printed
    ' image is expressed in DPI and appears in dmYResolution. In such a case, you should set the
    ' dmYResolution member to DMRES_MEDIUM. Non-print drivers which do not need to specify a polarity
    ' may simply define symbols to describe different quality levels and always set the print quality to
    ' one of those symbols.
    Dim dmPrintQuality As Short
    ' dmColor As Short 'Printer color as one of the following values: DMCOLOR_COLOR indicates
    ' color; DMCOLOR_MONOCHROME indicates a monochrome device or, in a color printer, color on
    ' a monochrome page. Must not be used in a non-print driver.
    Dim dmColor As Short
    ' dmDuplex As Short 'Printer's duplex state. A printer can support one, two, or all three of the following duplex states:
    Dim dmDuplex As Short
    ' dmYResolution As Short 'Only valid when print quality is explicitly specified, that is, containing a value greater than zero.
    Dim dmYResolution As Short
    ' dmTTOption As Short 'How a printer driver handles drawing the text in a document. Must be one of
    ' the following: DMTT_BITMAP would have the printer text exactly like how it's displayed on the
    ' screen. DMTT_DOWNLOAD will download a printer font if available. If not it will use BITMAP
    ' behavior. DMTT_SUBDEV would use the printer's internal font to render the text. If none are
    ' available it defaults to BITMAP.
    Dim dmTTOption As Short
    ' dmCollate As Short ' determines whether multiple copies of a document are collated as the copies
    ' are printed. For multiple copies, if the printer includes collation capabilities, a printer driver
    ' sets the dmCollate member to DMCOLLATE_TRUE to enable the printer's collation feature or to
    ' DMCOLLATE_FALSE to disable the collation feature. This member will be ignored if the printer does
    ' not support printer-based collation.
    Dim dmCollate As Short
    ' dmFormName As String * 32 ' Name of the form (that is, DMPAPER_LETTER, DMPAPER_LEGAL, or
    ' DMPAPER_USER) to use.
    Dim dmFormName(64) As Char
    ' dmLogPixels As Short 'Number of pixels per logical inch. Printer drivers do not use this member.
    ' Only display drivers use it.
    Dim dmLogPixels As Short
    ' dmBitsPerPel As Integer 'Color resolution, in bits per pixel, of the display device (for example:
    ' 4 bits for 16 colors, 8 bits for 256 colors, or 16 bits for 65,536 colors). Display drivers use
    ' this member. It is ignored by printer drivers.
    Dim dmBitsPerPel As Integer
    ' dmPelsWidth As Integer 'Width, in pixels, of the visible device surface. Display drivers use this
    ' member.  It is ignored by printer drivers.
    Dim dmPelsWidth As Integer
    ' dmPelsHeight As Integer 'Height, in pixels, of the visible device surface. It is used by display
    ' drivers.
    Dim dmPelsHeight As Integer
    ' dmNup As Integer 'Placement and rendering mode for printing n-up pages. Can be set to one
    ' of the following constants:
    Dim dmNupDisplayFlags As Integer
    ' dmDisplayFrequency As Integer 'Frequency, in hertz (cycles per second), of the display device in a
    ' particular mode.
    Dim dmDisplayFrequency As Integer
    ' dmICMMethod As Integer 'Specifies which device performs ICM, if ICM is enabled. This member can
    ' be one of the following predefined values: DMICMMETHOD_NONE indicates that ICM is disabled.
    ' DMICMMETHOD_SYSTEM indicates that ICM is handled by Windows. DMICMMETHOD_DRIVER indicates that ICM
    ' is handled by the destination printer or print driver. DMICMMETHOD_DEVICE indicates that ICM is
    ' handled by the destination print device. This member can be one of the previous predefined values
    ' to specify built-in support for ICM or it can be a driver-defined value to specify support for
    ' ICM that is implemented by using an ICM minidriver.
    Dim dmICMMethod As Integer
    ' dmICMIntent As Integer 'This member specifies which of the three possible color matching methods,
    ' or rendering intents, should be used by default. Applications can override this member. This
    ' member can be one of the following predefined values: DMICM_SATURATE is intended for
    ' business charts and other situations in which dithering is not desired. DMICM_CONTRAST is intended
    ' for scanned photographs in which dithering is desired. DMICM_COLORMETRIC is intended for use in the
    ' translation of icon, logo, and other graphic image color spaces. This member can be one of the
    ' previous predefined values to specify built-in support for ICM or it can be a driver-defined value
    ' to specify support for ICM that is implemented as an ICM minidriver.
    Dim dmICMIntent As Integer
    ' dmMediaType As Integer 'One of the standard values specifying the type media used in the printing
    ' process or one driver-defined value greater than or equal to DMMEDIA_USER.
    Dim dmMediaType As Integer
    ' dmDitherType As Integer 'One of the standard values that specify the dithering, or halftoning,
    ' used by a particular printer or one driver-defined value greater than or equal to DMDITHER_USER.
    Dim dmDitherType As Integer
    ' dmReserved1 As Integer 'Reserved; must be zero.
    Dim dmReserved1 As Integer
    ' dmReserved2 As Integer 'Reserved; must be zero.
    Dim dmReserved2 As Integer
    ' dmPanningWidth As Integer 'Specifies the width (x direction), in pixels, of the physical page
    ' currently being viewed by a display. This can be used to display only a portion of a large
    ' physical page when the screen resolution is smaller than the physical page. Windows NT/2000/XP:
    ' This member is supported under Windows 2000 and Windows XP.
    Dim dmPanningWidth As Integer
    ' dmPanningHeight As Integer 'Specifies the height (y direction), in pixels, of the physical page
    ' currently being viewed by a display. This can be used to display only a portion of a large
    ' physical page when the screen resolution is smaller than the physical page. Windows NT/2000/XP:
    ' This member is supported under Windows 2000 and Windows XP.
    Dim dmPanningHeight As Integer

    ''' <summary>
    ''' Counts below 1, including 0 and negative values, are reported as 1. The clamped value is
    ''' stored back into dmCopies, so reading this property changes what ToString prints afterwards.
    ''' </summary>
    Public ReadOnly Property Copies() As Short
        Get
            If dmCopies < 1 Then
                dmCopies = 1
            End If
            Return dmCopies
        End Get
    End Property
    ''' <summary>
    ''' Casting to an enum does not check the value. A number with no matching member passes through
    ''' unchanged, and its ToString shows the digits instead of a name.
    ''' </summary>
    Public ReadOnly Property Collate() As DM_COLLATE
        Get
            Return CType(dmCollate, DM_COLLATE)
        End Get
    End Property
    Public ReadOnly Property Orientation() As DM_ORIENTATION
        Get
            Return CType(dmOrientation, DM_ORIENTATION)
        End Get
    End Property
    ''' <summary>
    ''' Number of driver-private bytes that follow the 220-byte public block. The constructor does
    ''' not read them, so the caller has to skip this many bytes to reach the next record.
    ''' </summary>
    Public ReadOnly Property DriverExtra() As Integer
        Get
            Return dmDriverExtra
        End Get
    End Property
    Public ReadOnly Property PaperSize() As DM_PAPERSIZE
        Get
            Return CType(dmPaperSize, DM_PAPERSIZE)
        End Get
    End Property
    ''' <summary>
    ''' Builds a display name from the enum member name. For example, Envelope__10 becomes "Envelope
    ''' #10", CUSTOM_10X14 becomes "10X14" and A4_SMALL becomes "A4 SMALL". A value with no member,
    ''' such as 300, comes out as "300".
    ''' </summary>
    Public ReadOnly Property PaperSizeName() As String
        Get
            ' The "__" replacement must run before the "_" replacement. If the order were swapped,
            ' a double underscore would become two spaces and the "#" would never appear. Removing
            ' "CUSTOM" leaves a leading space, and the Trim takes it off.
            Return PaperSize.ToString.Replace("__", " #").Replace("_", " ").Replace("CUSTOM", "").Trim(New Char() {" "c})
        End Get
    End Property
    ''' <summary>
    ''' Each of the three paper-size properties builds a new PaperProperties from the current field
    ''' values on every call. Sizes with no case in GetPaperProperties fall back to dmPaperWidth and
    ''' dmPaperLength.
    ''' </summary>
    Public ReadOnly Property PaperSizeSchemaName() As String
        Get
            Return GetPaperProperties(CType(dmPaperSize, DM_PAPERSIZE), dmPaperWidth, dmPaperLength).SchemaName
        End Get
    End Property
    Public ReadOnly Property PaperHeightMicrons() As Integer
        Get
            Return GetPaperProperties(CType(dmPaperSize, DM_PAPERSIZE), dmPaperWidth, dmPaperLength).HeightMicrons
        End Get
    End Property
    Public ReadOnly Property PaperWidthMicrons() As Integer
        Get
            Return GetPaperProperties(CType(dmPaperSize, DM_PAPERSIZE), dmPaperWidth, dmPaperLength).WidthMicrons
        End Get
    End Property
    Public ReadOnly Property Scale() As Integer
        Get
            Return dmScale
        End Get
    End Property
    Public ReadOnly Property Resolution() As Integer
        Get
            Return dmYResolution
        End Get
    End Property
    ''' <summary>
    ''' dmScale is a percentage. A value of 50 gives 0.5, 100 gives 1.0 and 0 gives 0.0. The
    ''' division happens in Double and is then narrowed to Single.
    ''' </summary>
    Public ReadOnly Property ScaleFactor() As Single
        Get
            Return CSng(dmScale / 100.0)
        End Get
    End Property
    ''' <summary>
    ''' Only the four negative values have names. A positive dmPrintQuality is a dots-per-inch
    ''' figure and shows as its number, for example "600".
    ''' </summary>
    Public ReadOnly Property PrintQuality() As DM_QUALITY
        Get
            Return CType(dmPrintQuality, DM_QUALITY)
        End Get
    End Property
    Public ReadOnly Property Color() As DM_COLOR
        Get
            Return CType(dmColor, DM_COLOR)
        End Get
    End Property
    Public ReadOnly Property Duplex() As DM_DUPLEX
        Get
            Return CType(dmDuplex, DM_DUPLEX)
        End Get
    End Property
    ''' <summary>
    ''' Bins from 12 to 13 and from 16 to 255, and driver-defined bins above 256, have no member.
    ''' They show as digits.
    ''' </summary>
    Public ReadOnly Property Source() As DM_SOURCE
        Get
            Return CType(dmDefaultSource, DM_SOURCE)
        End Get
    End Property
    Public ReadOnly Property TTOption() As DM_TTOption
        Get
            Return CType(dmTTOption, DM_TTOption)
        End Get
    End Property
    ''' <summary>
    ''' Reads the Int32 field that DEVMODE shares between the n-up setting and the display flags.
    ''' Only 0, 1 and 2 have names here.
    ''' </summary>
    Public ReadOnly Property Nup() As DM_NUP
        Get
            Return CType(dmNupDisplayFlags, DM_NUP)
        End Get
    End Property
    ''' <summary>
    ''' The 32-character field is padded with NUL characters. String.Trim() treats NUL as a normal
    ''' character, so the NULs are trimmed off explicitly after the white space.
    ''' </summary>
    Public Function FormName() As String
        ' With the parameterless constructor, the array holds only NULs, so this returns an empty
        ' string.
        Return New String(dmFormName).Trim.Trim(New Char() {ChrW(&H0)})
    End Function
    ''' <summary>
    ''' Only white space is trimmed here, unlike FormName.
    ''' </summary>
    Public Function DeviceName() As String
        Return New String(dmDeviceName).Trim
    End Function
    ''' <summary>
    ''' Converts microns to inches, then multiplies by dots per inch. For example, A4 at 600 gives
    ''' 210000 / 25400 * 600 = 4960.6, which rounds to 4961. The Y resolution is used for both axes.
    ''' A resolution of 0 gives 0.
    ''' </summary>
    Public Function PaperWidthPixels() As Integer
        Return CInt(PaperWidthMicrons / 25400 * dmYResolution)
    End Function
    ''' <summary>
    ''' A4 height at 600 gives 297000 / 25400 * 600 = 7015.7, which rounds to 7016.
    ''' </summary>
    Public Function PaperHeightPixels() As Integer
        Return CInt(PaperHeightMicrons / 25400 * dmYResolution)
    End Function
    ''' <summary>
    ''' Multi-line text dump for diagnostics. Each line is CR LF terminated, and the labels are
    ''' right-aligned to a common column.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim str As String = "  DevMode:" & ControlChars.CrLf
        str &= "       dmdevice=" & DeviceName() & ControlChars.CrLf
        str &= "         dmsize=" & dmSize.ToString & ControlChars.CrLf
        str &= "        dmextra=" & DriverExtra.ToString & ControlChars.CrLf
        str &= "       dmfields=" & dmFields.ToString & ControlChars.CrLf
        ' This prints the raw dmCopies field, so a value below 1 appears as read unless the Copies
        ' property has already clamped it.
        str &= "       dmcopies=" & dmCopies.ToString & ControlChars.CrLf
        str &= "       dmorient=" & Orientation.ToString & ControlChars.CrLf
        str &= "      dmcollate=" & Collate.ToString & ControlChars.CrLf
        str &= "        dmcolor=" & Color.ToString & ControlChars.CrLf
        str &= "       dmsource=" & Source.ToString & ControlChars.CrLf
        str &= "       dmduplex=" & Duplex.ToString & ControlChars.CrLf
        str &= "     dmttoption=" & TTOption.ToString & ControlChars.CrLf
        str &= "          dmnup=" & Nup.ToString & ControlChars.CrLf
        str &= "     dmformname=" & FormName() & ControlChars.CrLf
        ' Shows the raw number, the enum name, the cleaned-up display name and the schema name
        ' together. This makes it easy to see when a value has no enum member or falls to the
        ' custom case.
        str &= "    dmpapersize=(" & dmPaperSize.ToString & ") " & PaperSize.ToString & " (" & PaperSizeName & "  schema:" & PaperSizeSchemaName & ")" & ControlChars.CrLf
        str &= "   dmpaperwidth=" & dmPaperWidth.ToString & " (10ths mm)" & ControlChars.CrLf
        ' The label repeats on purpose. The line above shows the raw field in tenths of a
        ' millimetre, and this line shows microns from the size table. The two can differ for
        ' standard sizes, because the table does not use the raw field for those.
        str &= "   dmpaperwidth=" & PaperWidthMicrons.ToString & " (microns)" & ControlChars.CrLf
        str &= "   paperwidthpx=" & PaperWidthPixels().ToString & ControlChars.CrLf
        str &= "  dmpaperheight=" & dmPaperLength.ToString & " (10ths mm)" & ControlChars.CrLf
        str &= "  dmpaperheight=" & PaperHeightMicrons.ToString & " (microns)" & ControlChars.CrLf
        str &= "  paperheightpx=" & PaperHeightPixels().ToString & ControlChars.CrLf
        str &= "  dmYresolution=" & dmYResolution.ToString & ControlChars.CrLf
        str &= "      dmquality=" & PrintQuality.ToString & ControlChars.CrLf
        str &= "        dmscale=" & dmScale.ToString & ControlChars.CrLf
        str &= "    scalefactor=" & ScaleFactor.ToString & ControlChars.CrLf
        Return str
    End Function

#Region "Enums"
    ''' <summary>
    ''' The values follow the Windows DMPAPER numbering. Most members take the next value
    ''' implicitly, so inserting or removing a member shifts every later value up to the next
    ''' explicit "=". The explicit values at 50, 66, 75 and 256 act as checkpoints. A double
    ''' underscore in a member name is shown as " #" by PaperSizeName, and a CUSTOM prefix is
    ''' dropped.
    ''' </summary>
    Enum DM_PAPERSIZE
        LETTER = 1  ' = Letter, 8 1/2 x 11 in.
        LETTERSMALL  ' = Letter Small, 8 1/2 x 11 in. 
        TABLOID  ' = Tabloid, 11 x 17 in.
        LEDGER  ' = Ledger, 17 x 11 in.
        LEGAL  ' = Legal, 8 1/2 x 14 in.
        STATEMENT  ' = Statement, 5 1/2 x 8 1/2 in.
        EXECUTIVE  ' = Executive, 7 1/4 x 10 1/2 in.
        A3  ' = A3, 297 x 420 mm
        A4  ' = A4, 210 x 297 mm
        A4_SMALL  ' = A4 Small, 210 x 297 mm
        A5  ' = A5, 148 x 210 mm
        B4  ' = B4, 250 x 354
        B5  ' = B5, 182 x 257 mm
        FOLIO  '  = Folio, 8 1/2 x 13 in.
        QUARTO  ' = Quarto, 215 x 275 mm
        CUSTOM_10X14  ' = 10 x 14 in.
        CUSTOM_11X17  ' = 11 x 17 in.
        NOTE  ' = Note, 8 1/2 x 11 in.
        Envelope__9  ' = #9 Envelope, 3 7/8 x 8 7/8 in.
        Envelope__10  ' = #10 Envelope, 4 1/8 x 9 1/2 in.
        Envelope__11  ' = #11 Envelope, 4 1/2 x 10 3/8 in.
        Envelope__12  ' = #12 Envelope, 4 3/4 x 11 in.
        Envelope__14  ' = #14 Envelope, 5 x 11 1/2 in.
        C_SIZE_SHEET '  = C size sheet
        D_SIZE_SHEET '  = D size sheet
        E_SIZE_SHEET '  = E size sheet
        Envelope_DL '  = Envelope DL 110 x 220mm
        Envelope_C5 '  = Envelope C5 162 x 229 mm
        Envelope_C3 '  = Envelope C3  324 x 458 mm
        Envelope_C4 '  = Envelope C4  229 x 324 mm
        Envelope_C6 '  = Envelope C6  114 x 162 mm
        Envelope_C65 '  = Envelope C65 114 x 229 mm
        Envelope_B4 '  = Envelope B4  250 x 353 mm
        Envelope_B5 '  = Envelope B5  176 x 250 mm
        Envelope_B6 '  = Envelope B6  176 x 125 mm
        Envelope_ITALY '  = Envelope 110 x 230 mm
        Envelope_MONARCH '  = Envelope Monarch 3.875 x 7.5 in.
        Envelope_PERSONAL '  = 6 3/4 Envelope 3 5/8 x 6 1/2 in.
        US_STD_FANFOLD '  = US Std Fanfold 14 7/8 x 11 in.
        GERMAN_STD_FANFOLD '  = German Std Fanfold 8 1/2 x 12 in.
        GERMAN_LEGAL_FANFOLD '  = German Legal Fanfold 8 1/2 x 13 in.
        B4_ISO '  = B4 (ISO) 250 x 353 mm
        JAPANESE_POSTCARD '  = Japanese Postcard 100 x 148 mm
        CUSTOM_9X11 '  = 9 x 11 in.
        CUSTOM_10X11 '  = 10 x 11 in.
        CUSTOM_15X11 '  = 15 x 11 in.
        Envelope_INVITE '  = Envelope Invite 220 x 220 mm
        ''' <summary>
        ''' These placeholders only keep 48 and 49 occupied, so the implicit numbering stays in
        ''' step. They have no entry in GetPaperProperties.
        ''' </summary>
        RESERVED_48 '  = RESERVED--DO NOT USE
        RESERVED_49 '  = RESERVED--DO NOT USE
        ''' <summary>
        ''' Pinned to 50, so the placeholders above cannot shift the rest of the list.
        ''' </summary>
        LETTER_EXTRA = 50  ' = Letter Extra 9 1/2 x 12 in.
        LEGAL_EXTRA  ' = Legal Extra 9 1/2 x 15 in.
        TABLOID_EXTRA  ' = Tabloid Extra 11.69 x 18 in.
        A4_EXTRA  ' = A4 Extra 9.27 x 12.69 in.
        LETTER_TRANSVERSE  ' = Letter Transverse 8 1/2 x 11 in.
        A4_TRANSVERSE  ' = A4 Transverse 210 x 297 mm
        LETTER_EXTRA_TRANSVERSE  ' = Letter Extra Transverse 9 1/2 x 12 in.
        A_PLUS  ' = SuperA/SuperA/A4 227 x 356 mm
        B_PLUS  ' = SuperB/SuperB/A3 305 x 487 mm
        LETTER_PLUS  ' = Letter Plus 8.5 x 12.69 in.
        A4_PLUS  ' = A4 Plus 210 x 330 mm
        A5_TRANSVERSE  ' = A5 Transverse 148 x 210 mm
        B5_TRANSVERSE  ' = B5 (JIS) Transverse 182 x 257 mm
        A3_EXTRA  ' = A3 Extra 322 x 445 mm
        A5_EXTRA  ' = A5 Extra 174 x 235 mm
        B5_EXTRA  ' = B5 (ISO) Extra 201 x 276 mm
        ''' <summary>
        ''' Pinned to 66. B5_EXTRA just above lands on 65 implicitly, so the two agree.
        ''' </summary>
        A2 = 66  ' = A2 420 x 594 mm
        A3_TRANSVERSE  ' = A3 Transverse 297 x 420 mm
        A3_EXTRA_TRANSVERSE  ' = A3 Extra Transverse 322 x 445 mm
        JAPANESE_DOUBLE_POSTCARD  ' = Japanese Double Postcard 200 x 148 mm
        A6  ' = A6 105 x 148 mm
        Japanese_Envelope_KAKU__2  ' = Japanese Envelope Kaku #2
        Japanese_Envelope_KAKU__3  ' = Japanese Envelope Kaku #3
        Japanese_Envelope_CHOU__3  ' = Japanese Envelope Chou #3
        Japanese_Envelope_CHOU__4  ' = Japanese Envelope Chou #4
        ''' <summary>
        ''' Pinned to 75. Japanese_Envelope_CHOU__4 just above is 74 implicitly.
        ''' </summary>
        LETTER_ROTATED = 75  ' = Letter Rotated 11 x 8 1/2 in
        A3_ROTATED  ' = A3 Rotated 420 x 297 mm
        A4_ROTATED  ' = A4 Rotated 297 x 210 mm
        A5_ROTATED  ' = A5 Rotated 210 x 148 mm
        B4_JIS_ROTATED  ' = B4 (JIS) Rotated 364 x 257 mm
        B5_JIS_ROTATED  ' = B5 (JIS) Rotated 257 x 182 mm
        JAPANESE_POSTCARD_ROTATED  ' = Japanese Postcard Rotated 148 x 100 mm
        DOUBLE_JAPANESE_POSTCARD_ROTATED  ' = Double Japanese Postcard Rotated 148 x 200 mm
        A6_ROTATED  ' = A6 Rotated 148 x 105 mm
        Japanese_Envelope_KAKU2_ROTATED  ' = Japanese Envelope Kaku #2 Rotated
        Japanese_Envelope_KAKU3_ROTATED  ' = Japanese Envelope Kaku #3 Rotated
        Japanese_Envelope_CHOU3_ROTATED  ' = Japanese Envelope Chou #3 Rotated
        Japanese_Envelope_CHOU4_ROTATED  ' = Japanese Envelope Chou #4 Rotated
        B6_JIS  ' = B6 (JIS) 128 x 182 mm
        B6_JIS_ROTATED  ' = B6 (JIS) Rotated 182 x 128 mm
        CUSTOM_12X11  ' = 12 x 11 in
        Japanese_Envelope_YOU__4  ' = Japanese Envelope You #4
        Japanese_Envelope_YOU__4_ROTATED  ' = Japanese Envelope You #4 Rotated
        PRC_16K  '= PRC 16K 146 x 215 mm
        PRC_32K  '= PRC 32K 97 x 151 mm
        PRC_32K_BIG  '= PRC 32K(Big) 97 x 151 mm
        PRC_Envelope__1  '= PRC Envelope #1 102 x 165 mm
        PRC_Envelope__2  '= PRC Envelope #2 102 x 176 mm
        PRC_Envelope__3  '= PRC Envelope #3 125 x 176 mm
        PRC_Envelope__4  '= PRC Envelope #4 110 x 208 mm
        PRC_Envelope__5  '= PRC Envelope #5 110 x 220 mm
        PRC_Envelope__6  '= PRC Envelope #6 120 x 230 mm
        PRC_Envelope__7  '= PRC Envelope #7 160 x 230 mm
        PRC_Envelope__8  '= PRC Envelope #8 120 x 309 mm
        PRC_Envelope__9  '= PRC Envelope #9 229 x 324 mm
        PRC_Envelope__10  '= PRC Envelope #10 324 x 458 mm
        PRC_16K_ROTATED  '= PRC 16K Rotated
        PRC_32K_ROTATED  '= PRC 32K Rotated
        PRC_32K_BIG_ROTATED  '= PRC 32K(Big) Rotated
        PRC_Envelope__1_ROTATED  '= PRC Envelope #1 Rotated 165 x 102 mm
        PRC_Envelope__2_ROTATED  '= PRC Envelope #2 Rotated 176 x 102 mm
        PRC_Envelope__3_ROTATED  '= PRC Envelope #3 Rotated 176 x 125 mm
        PRC_Envelope__4_ROTATED  '= PRC Envelope #4 Rotated 208 x 110 mm
        PRC_Envelope__5_ROTATED  '= PRC Envelope #5 Rotated 220 x 110 mm
        PRC_Envelope__6_ROTATED  '= PRC Envelope #6 Rotated 230 x 120 mm
        PRC_Envelope__7_ROTATED  '= PRC Envelope #7 Rotated 230 x 160 mm
        PRC_Envelope__8_ROTATED  '= PRC Envelope #8 Rotated 309 x 120 mm
        PRC_Envelope__9_ROTATED  '= PRC Envelope #9 Rotated 324 x 229 mm
        PRC_Envelope__10_ROTATED  '= PRC Envelope #10 Rotated 458 x 324 mm
        ''' <summary>
        ''' Windows uses 256 and above for driver-defined sizes. GetPaperProperties also returns
        ''' this value for every size it has no case for.
        ''' </summary>
        UserDefined = 256 'User-Defined
    End Enum

    Enum DM_ORIENTATION
        PORTRAIT = 1
        LANDSCAPE
    End Enum

    Enum DM_COLOR
        MONOCHROME = 1
        COLOR
    End Enum

    ''' <summary>
    ''' Negative values are the named quality levels. Positive values are not members, because they
    ''' are a resolution in dots per inch.
    ''' </summary>
    Enum DM_QUALITY
        DRAFT = -1
        LOW = -2
        MEDIUM = -3
        HIGH = -4
    End Enum

    Enum DM_DUPLEX
        SIMPLEX = 1
        VERTICAL
        HORIZONTAL
    End Enum

    Enum DM_COLLATE
        [FALSE] = 0
        [TRUE]
    End Enum

    Enum DM_SOURCE
        UPPER = 1
        LOWER
        MIDDLE
        MANUAL
        ENVELOPE
        ENVMANUAL
        AUTO
        TRACTOR
        SMALLFMT
        LARGEFMT
        LARGECAPACITY
        ''' <summary>
        ''' The values jump from 11 to 14, so 12 and 13 have no name.
        ''' </summary>
        CASSETTE = 14
        FORMSOURCE
        ''' <summary>
        ''' Driver-defined bins start at this value.
        ''' </summary>
        USER = 256
    End Enum

    Enum DM_TTOption
        BITMAP = 1
        DOWNLOAD
        SUBDEV
        OUTLINE
    End Enum

    Enum DM_NUP
        NOTSET = 0 ' DOES NOT USE NUP
        SYSTEM = 1 ' Notify whether the driver supports n-up printing
        ONEUP = 2
    End Enum

    ''' <summary>
    ''' Plain holder for one paper size. It stores the schema name, the width and height in microns,
    ''' and the DEVMODE paper number the size was resolved to.
    ''' </summary>
    Public Class PaperProperties
        Public SchemaName As String
        Public WidthMicrons As Integer
        Public HeightMicrons As Integer
        Public DevModePaperSize As DM_PAPERSIZE

        Public Sub New(ByVal SchemaName As String, ByVal WidthMicrons As Integer, ByVal HeightMicrons As Integer, ByVal DevModePaperSize As DM_PAPERSIZE)
            Me.SchemaName = SchemaName
            Me.WidthMicrons = WidthMicrons
            Me.HeightMicrons = HeightMicrons
            Me.DevModePaperSize = DevModePaperSize
        End Sub
        ''' <summary>
        ''' Produces text such as "ISOA4(210000 x 297000) papersize=(9)A4".
        ''' </summary>
        Public Overrides Function ToString() As String
            Return Me.SchemaName & "(" & Me.WidthMicrons.ToString & " x " & Me.HeightMicrons.ToString & ") papersize=(" & CInt(Me.DevModePaperSize).ToString & ")" & Me.DevModePaperSize.ToString
        End Function

    End Class

    Public Shared PaperPropertiesList As List(Of PaperProperties)


    ''' <summary>
    ''' Maps a DEVMODE paper number to a schema name and its size in microns, with width first and
    ''' height second. Rotated entries swap the two numbers and add "Rotated" to the name.
    ''' PaperWidth and PaperLength are in tenths of a millimetre and are used only by the Case Else
    ''' branch.
    ''' </summary>
    Private Shared Function GetPaperProperties(ByVal PaperSize As DM_PAPERSIZE, ByVal PaperWidth As Integer, ByVal PaperLength As Integer) As PaperProperties
        Select Case (PaperSize)

            '46     15 x 11 in
            Case DM_PAPERSIZE.CUSTOM_15X11
                ' Inch sizes use 25400 microns per inch. For example, 15 * 25400 = 381000. The
                ' largest product in this table is 44 * 25400 = 1117600, which fits easily in
                ' Integer.
                Return New PaperProperties("NorthAmerica15x11", 15 * 25400, 11 * 25400, PaperSize)

            '90     12 x 11 in
            Case DM_PAPERSIZE.CUSTOM_12X11
                Return New PaperProperties("NorthAmerica12x11", 12 * 25400, 11 * 25400, PaperSize)

            '45     10 x 11 in
            Case DM_PAPERSIZE.CUSTOM_10X11
                Return New PaperProperties("NorthAmerica10x11", 10 * 25400, 11 * 25400, PaperSize)

            '16     10 x 14 in
            Case DM_PAPERSIZE.CUSTOM_10X14
                Return New PaperProperties("NorthAmerica10x14", 10 * 25400, 14 * 25400, PaperSize)

            '17     11 x 17 in
            Case DM_PAPERSIZE.CUSTOM_11X17
                Return New PaperProperties("NorthAmerica11x17", 11 * 25400, 17 * 25400, PaperSize)

            '44     9 x 11 in
            Case DM_PAPERSIZE.CUSTOM_9X11
                Return New PaperProperties("NorthAmerica9x11", 9 * 25400, 11 * 25400, PaperSize)

            '57     Super A, Super A/A4 227 x 356 mm
            Case DM_PAPERSIZE.A_PLUS
                ' Metric sizes are worked out as mm / 1000 * 1000000, which is the same as mm *
                ' 1000. For example, 227 mm becomes 227000. The result is a Double. Because Option
                ' Strict is not on, it is converted to Integer by rounding to the nearest whole
                ' number rather than truncating. This means a floating-point result like
                ' 226999.9999 still becomes 227000.
                Return New PaperProperties("NorthAmericaSuperA", 227 / 1000.0 * 1000000, 356 / 1000.0 * 1000000, PaperSize)

            '66     A2  420 x 594 mm
            Case DM_PAPERSIZE.A2
                Return New PaperProperties("ISOA2", 420 / 1000.0 * 1000000, 594 / 1000.0 * 1000000, PaperSize)

            '8      A3 297 x 420 mm
            Case DM_PAPERSIZE.A3
                Return New PaperProperties("ISOA3", 297 / 1000.0 * 1000000, 420 / 1000.0 * 1000000, PaperSize)

            '63     A3 Extra 322 x 445 mm
            Case DM_PAPERSIZE.A3_EXTRA
                Return New PaperProperties("ISOA3Extra", 322 / 1000.0 * 1000000, 445 / 1000.0 * 1000000, PaperSize)

            '76     A3 Rotated  420 x 297 mm
            Case DM_PAPERSIZE.A3_ROTATED
                Return New PaperProperties("ISOA3Rotated", 420 / 1000.0 * 1000000, 297 / 1000.0 * 1000000, PaperSize)

            '9      A4  210 x 297 mm
            Case DM_PAPERSIZE.A4
                Return New PaperProperties("ISOA4", 210 / 1000.0 * 1000000, 297 / 1000.0 * 1000000, PaperSize)

            '53     A4 Extra    a4Extra 235.5 x 322.3 mm (9.27 x 12.69 in)
            Case DM_PAPERSIZE.A4_EXTRA
                ' A fractional millimetre value is kept exactly. 235.5 mm becomes 235500 and 322.3
                ' mm becomes 322300.
                Return New PaperProperties("ISOA4Extra", 235.5 / 1000.0 * 1000000, 322.3 / 1000.0 * 1000000, PaperSize)

            '60     Other A4 Plus 210 x 330 mm
            Case DM_PAPERSIZE.A4_PLUS
                Return New PaperProperties("OtherMetricA4Plus", 210 / 1000.0 * 1000000, 330 / 1000.0 * 1000000, PaperSize)

            '11     A5  148 x 210 mm
            Case DM_PAPERSIZE.A5
                Return New PaperProperties("ISOA5", 148 / 1000.0 * 1000000, 210 / 1000.0 * 1000000, PaperSize)

            '64     A5 Extra    174 x 235 mm
            Case DM_PAPERSIZE.A5_EXTRA
                Return New PaperProperties("ISOA5Extra", 174 / 1000.0 * 1000000, 235 / 1000.0 * 1000000, PaperSize)

            '78     A5 Rotated  210 x 148 mm
            Case DM_PAPERSIZE.A5_ROTATED
                Return New PaperProperties("ISOA5Rotated", 210 / 1000.0 * 1000000, 148 / 1000.0 * 1000000, PaperSize)

            '70     A6  105 x 148 mm
            Case DM_PAPERSIZE.A6
                Return New PaperProperties("ISOA6", 105 / 1000.0 * 1000000, 148 / 1000.0 * 1000000, PaperSize)

            '83     A6 Rotated  148 x 105 mm
            Case DM_PAPERSIZE.A6_ROTATED
                Return New PaperProperties("ISOA6Rotated", 148 / 1000.0 * 1000000, 105 / 1000.0 * 1000000, PaperSize)

            '58     Super B, Super B/A3    305 x 487 mm
            Case DM_PAPERSIZE.B_PLUS
                Return New PaperProperties("NorthAmericaSuperB", 305 / 1000.0 * 1000000, 487 / 1000.0 * 1000000, PaperSize)

            '12     B4 (JIS)    257 x 364 mm
            Case DM_PAPERSIZE.B4
                Return New PaperProperties("JISB4", 257 / 1000.0 * 1000000, 364 / 1000.0 * 1000000, PaperSize)

            '79     B4 (JIS) Rotated    364 x 257 mm
            Case DM_PAPERSIZE.B4_JIS_ROTATED
                Return New PaperProperties("JISB4Rotated", 364 / 1000.0 * 1000000, 257 / 1000.0 * 1000000, PaperSize)

            '13     B5 (JIS)    182 x 257 mm
            Case DM_PAPERSIZE.B5
                Return New PaperProperties("JISB5", 182 / 1000.0 * 1000000, 257 / 1000.0 * 1000000, PaperSize)

            '65     B5(ISO) Extra   201 x 276 mm
            Case DM_PAPERSIZE.B5_EXTRA
                Return New PaperProperties("ISOB5Extra", 201 / 1000.0 * 1000000, 276 / 1000.0 * 1000000, PaperSize)

            '80     B5(JIS) Rotated    257 x 182 mm
            Case DM_PAPERSIZE.B5_JIS_ROTATED
                Return New PaperProperties("JISB5Rotated", 257 / 1000.0 * 1000000, 182 / 1000.0 * 1000000, PaperSize)

            '88     B6 (JIS)    128 x 182 mm
            Case DM_PAPERSIZE.B6_JIS
                Return New PaperProperties("JISB6", 128 / 1000.0 * 1000000, 182 / 1000.0 * 1000000, PaperSize)

            '89     B6 (JIS)    182 x 128 mm
            Case DM_PAPERSIZE.B6_JIS_ROTATED
                Return New PaperProperties("JISB6Rotated", 182 / 1000.0 * 1000000, 128 / 1000.0 * 1000000, PaperSize)

            '24     C Size Sheet    17 x 22 in
            Case DM_PAPERSIZE.C_SIZE_SHEET
                Return New PaperProperties("NorthAmericaCSheet", 17 * 25400, 22 * 25400, PaperSize)

            '69     Japanese Double Postcard    200 x 148 mm
            Case DM_PAPERSIZE.JAPANESE_DOUBLE_POSTCARD
                Return New PaperProperties("JapanDoubleHagakiPostcard", 200 / 1000.0 * 1000000, 148 / 1000.0 * 1000000, PaperSize)

            '82     Japanese Double Postcard Rotated    148 x 200 mm
            Case DM_PAPERSIZE.DOUBLE_JAPANESE_POSTCARD_ROTATED
                Return New PaperProperties("JapanDoubleHagakiPostcardRotated", 148 / 1000.0 * 1000000, 200 / 1000.0 * 1000000, PaperSize)

            '25     D Size Sheet    22 x 34 in 
            Case DM_PAPERSIZE.D_SIZE_SHEET
                Return New PaperProperties("NorthAmericaDSheet", 22 * 25400, 34 * 25400, PaperSize)

            '20     #10 Envelope    41/8 x 91/2 in
            Case DM_PAPERSIZE.Envelope__10
                ' 4.125 * 25400 = 104775 and 9.5 * 25400 = 241300. Both are exact in Double.
                Return New PaperProperties("NorthAmericaNumber10Envelope", 4.125 * 25400, 9.5 * 25400, PaperSize)

            '21     #11 Envelope    41/2 x 103/8 in 
            Case DM_PAPERSIZE.Envelope__11
                Return New PaperProperties("NorthAmericaNumber11Envelope", 4.5 * 25400, 10.375 * 25400, PaperSize)

            '22     #12 Envelope    43/4 x 11 in 
            Case DM_PAPERSIZE.Envelope__12
                Return New PaperProperties("NorthAmericaNumber12Envelope", 4.75 * 25400, 11 * 25400, PaperSize)

            '23     #14 Envelope    5 x 111/2 in 
            Case DM_PAPERSIZE.Envelope__14
                Return New PaperProperties("NorthAmericaNumber14Envelope", 5 * 25400, 11.5 * 25400, PaperSize)

            '19     #9 Envelope 37/8 x 87/8 in 
            Case DM_PAPERSIZE.Envelope__9
                Return New PaperProperties("NorthAmericaNumber9Envelope", 3.875 * 25400, 8.875 * 25400, PaperSize)

            '33     B4 Envelope 250 x 353 mm 
            Case DM_PAPERSIZE.Envelope_B4
                Return New PaperProperties("ISOB4Envelope", 250 / 1000.0 * 1000000, 353 / 1000.0 * 1000000, PaperSize)

            '34     B5 Envelope 176 x 250 mm 
            Case DM_PAPERSIZE.Envelope_B5
                Return New PaperProperties("ISOB5Envelope", 176 / 1000.0 * 1000000, 250 / 1000.0 * 1000000, PaperSize)

            '29     C3 Envelope 324 x 458 mm 
            Case DM_PAPERSIZE.Envelope_C3
                Return New PaperProperties("ISOC3Envelope", 324 / 1000.0 * 1000000, 458 / 1000.0 * 1000000, PaperSize)

            '30     C4 Envelope 229 x 324 mm 
            Case DM_PAPERSIZE.Envelope_C4
                Return New PaperProperties("ISOC4Envelope", 229 / 1000.0 * 1000000, 324 / 1000.0 * 1000000, PaperSize)

            '28     C5 Envelope 162 x 229 mm 
            Case DM_PAPERSIZE.Envelope_C5
                Return New PaperProperties("ISOC5Envelope", 162 / 1000.0 * 1000000, 229 / 1000.0 * 1000000, PaperSize)

            '31     C6 Envelope 114 x 162 mm 
            Case DM_PAPERSIZE.Envelope_C6
                Return New PaperProperties("ISOC6Envelope", 114 / 1000.0 * 1000000, 162 / 1000.0 * 1000000, PaperSize)

            '32     C65 Envelope    114 x 229 mm 
            Case DM_PAPERSIZE.Envelope_C65
                Return New PaperProperties("ISOC6C5Envelope", 114 / 1000.0 * 1000000, 229 / 1000.0 * 1000000, PaperSize)

            '27     DL Envelope 110 x 220 mm 
            Case DM_PAPERSIZE.Envelope_DL
                Return New PaperProperties("ISODLEnvelope", 110 / 1000.0 * 1000000, 220 / 1000.0 * 1000000, PaperSize)

            '47     Envelope Invite 220 x 220 mm 
            Case DM_PAPERSIZE.Envelope_INVITE
                Return New PaperProperties("OtherMetricInviteEnvelope", 220 / 1000.0 * 1000000, 220 / 1000.0 * 1000000, PaperSize)

            '36     Envelope Italy  110 x 230 mm 
            Case DM_PAPERSIZE.Envelope_ITALY
                Return New PaperProperties("OtherMetricItalianEnvelope", 110 / 1000.0 * 1000000, 230 / 1000.0 * 1000000, PaperSize)

            '37     Envelope Monarch    37/8 x 71/2 in 
            Case DM_PAPERSIZE.Envelope_MONARCH
                Return New PaperProperties("NorthAmericaMonarchEnvelope", 3.875 * 25400, 7.5 * 25400, PaperSize)

            '38     6 3/4 Envelope  35/8 x 61/2 
            Case DM_PAPERSIZE.Envelope_PERSONAL
                Return New PaperProperties("NorthAmericaPersonalEnvelope", 3.625 * 25400, 6.5 * 25400, PaperSize)

            '26     E Size Sheet    34 x 44 in 
            Case DM_PAPERSIZE.E_SIZE_SHEET
                Return New PaperProperties("NorthAmericaESheet", 34 * 25400, 44 * 25400, PaperSize)

            '7      Executive   71/4 x 101/2 in 
            Case DM_PAPERSIZE.EXECUTIVE
                ' The width is given in millimetres times 1000, so 184.1 * 1000 = 184100. The
                ' height is given from inches, so 10.5 * 25400 = 266700.
                Return New PaperProperties("NorthAmericaExecutive", 184.1 * 1000, 10.5 * 25400, PaperSize)

            '41     German Legal Fanfold    81/2 x 13 in 
            Case DM_PAPERSIZE.GERMAN_LEGAL_FANFOLD
                Return New PaperProperties("NorthAmericaGermanLegalFanfold", 8.5 * 25400, 13 * 25400, PaperSize)

            '40     German Standard Fanfold 81/2 x 12 in 
            Case DM_PAPERSIZE.GERMAN_STD_FANFOLD
                Return New PaperProperties("NorthAmericaGermanStandardFanfold", 8.5 * 25400, 12 * 25400, PaperSize)

            '14     Folio   81/2 x 13 in (216mm x 330mm) 
            Case DM_PAPERSIZE.FOLIO
                Return New PaperProperties("OtherMetricFolio", 8.5 * 25400, 13 * 25400, PaperSize)

            '42     B4 (ISO)    250 x 353 mm 
            Case DM_PAPERSIZE.B4_ISO
                Return New PaperProperties("ISOB4", 250 / 1000.0 * 1000000, 353 / 1000.0 * 1000000, PaperSize)

            '43     Japanese Postcard  100 x 148 mm 
            Case DM_PAPERSIZE.JAPANESE_POSTCARD
                Return New PaperProperties("JapanHagakiPostcard", 100 / 1000.0 * 1000000, 148 / 1000.0 * 1000000, PaperSize)

            '81     Japanese Postcard Rotated   148 x 100 mm
            Case DM_PAPERSIZE.JAPANESE_POSTCARD_ROTATED
                Return New PaperProperties("JapanHagakiPostcardRotated", 148 / 1000.0 * 1000000, 100 / 1000.0 * 1000000, PaperSize)

            '73     Japanese Envelope Chou #3   120 x 235 mm 
            Case DM_PAPERSIZE.Japanese_Envelope_CHOU__3
                Return New PaperProperties("JapanChou3Envelope", 120 / 1000.0 * 1000000, 235 / 1000.0 * 1000000, PaperSize)

            '86     Japanese Envelope Chou #3 Rotated 235 x 120 mm
            Case DM_PAPERSIZE.Japanese_Envelope_CHOU3_ROTATED
                Return New PaperProperties("JapanChou3EnvelopeRotated", 235 / 1000.0 * 1000000, 120 / 1000.0 * 1000000, PaperSize)

            '74     Japanese Envelope Chou #4   90 x 205 mm
            Case DM_PAPERSIZE.Japanese_Envelope_CHOU__4
                Return New PaperProperties("JapanChou4Envelope", 90 / 1000.0 * 1000000, 205 / 1000.0 * 1000000, PaperSize)

            '87     Japanese Envelope Chou #4 Rotated 205 x 90 mm
            Case DM_PAPERSIZE.Japanese_Envelope_CHOU4_ROTATED
                Return New PaperProperties("JapanChou4EnvelopeRotated", 205 / 1000.0 * 1000000, 90 / 1000.0 * 1000000, PaperSize)

            '71     Japanese Envelope Kaku #2   240 x 332 mm 
            Case DM_PAPERSIZE.Japanese_Envelope_KAKU__2
                Return New PaperProperties("JapanKaku2Envelope", 240 / 1000.0 * 1000000, 332 / 1000.0 * 1000000, PaperSize)

            '84     Japanese Envelope Kaku #2 Rotated   332 x 240 mm 
            Case DM_PAPERSIZE.Japanese_Envelope_KAKU2_ROTATED
                Return New PaperProperties("JapanKaku2EnvelopeRotated", 332 / 1000.0 * 1000000, 240 / 1000.0 * 1000000, PaperSize)

            '72     Japanese Envelope Kaku #3 216 x 277 mm
            Case DM_PAPERSIZE.Japanese_Envelope_KAKU__3
                Return New PaperProperties("JapanKaku3Envelope", 216 / 1000.0 * 1000000, 277 / 1000.0 * 1000000, PaperSize)

            '85     Japanese Envelope Kaku #3 Rotated   277 x 216 mm
            Case DM_PAPERSIZE.Japanese_Envelope_KAKU3_ROTATED
                Return New PaperProperties("JapanKaku3EnvelopeRotated", 277 / 1000.0 * 1000000, 216 / 1000.0 * 1000000, PaperSize)

            '91     Japanese Envelope You #4    105 x 235 mm 
            Case DM_PAPERSIZE.Japanese_Envelope_YOU__4
                Return New PaperProperties("JapanYou4Envelope", 105 / 1000.0 * 1000000, 235 / 1000.0 * 1000000, PaperSize)

            '92     Japanese Envelope You #4 Rotated    235 x 105 mm
            Case DM_PAPERSIZE.Japanese_Envelope_YOU__4_ROTATED
                Return New PaperProperties("JapanYou4EnvelopeRotated", 235 / 1000.0 * 1000000, 105 / 1000.0 * 1000000, PaperSize)

            '5      Legal   81/2 x 14 in
            Case DM_PAPERSIZE.LEGAL
                Return New PaperProperties("NorthAmericaLegal", 8.5 * 25400, 14 * 25400, PaperSize)

            '51     Legal Extra 9 1/2 x 15 in
            Case DM_PAPERSIZE.LEGAL_EXTRA
                Return New PaperProperties("NorthAmericaLegalExtra", 9.5 * 25400, 15 * 25400, PaperSize)

            '1      Letter 8 1/2 x 11 in
            Case DM_PAPERSIZE.LETTER
                Return New PaperProperties("NorthAmericaLetter", 8.5 * 25400, 11 * 25400, PaperSize)

            '50     Letter Extra Letter Extra 9 1/2 x 12 in 
            Case DM_PAPERSIZE.LETTER_EXTRA
                Return New PaperProperties("NorthAmericaLetterExtra", 9.5 * 25400, 12 * 25400, PaperSize)

            '59     Letter Plus Letter Plus 8.5 x 12.69 in
            Case DM_PAPERSIZE.LETTER_PLUS
                ' The height is given in millimetres times 1000, so 322.3 * 1000 = 322300. The
                ' width is given from inches, so 8.5 * 25400 = 215900.
                Return New PaperProperties("NorthAmericaLetterPlus", 8.5 * 25400, 322.3 * 1000, PaperSize)

            '75     Letter Rotated	11 x 8 1/2 in
            Case DM_PAPERSIZE.LETTER_ROTATED
                Return New PaperProperties("NorthAmericaLetterRotated", 11 * 25400, 8.5 * 25400, PaperSize)

            '18     Note    81/2 x 11 in
            Case DM_PAPERSIZE.NOTE
                Return New PaperProperties("NorthAmericaNote", 8.5 * 25400, 11 * 25400, PaperSize)

            '93     PRC 16K 146 x 215 mm
            Case DM_PAPERSIZE.PRC_16K
                Return New PaperProperties("PRC16K", 146 / 1000.0 * 1000000, 215 / 1000.0 * 1000000, PaperSize)

            '106    PRC 16K Rotated
            Case DM_PAPERSIZE.PRC_16K_ROTATED
                Return New PaperProperties("PRC16KRotated", 215 / 1000.0 * 1000000, 146 / 1000.0 * 1000000, PaperSize)

            '94     PRC 32K 97 x 151 mm
            Case DM_PAPERSIZE.PRC_32K
                Return New PaperProperties("PRC32K", 97 / 1000.0 * 1000000, 151 / 1000.0 * 1000000, PaperSize)

            '107    PRC 32K Rotated    
            Case DM_PAPERSIZE.PRC_32K_ROTATED
                Return New PaperProperties("PRC32KRotated", 151 / 1000.0 * 1000000, 97 / 1000.0 * 1000000, PaperSize)

            '95     PRC 32K(Big) 97 x 151 mm
            Case DM_PAPERSIZE.PRC_32K_BIG
                Return New PaperProperties("PRC32KBig", 97 / 1000.0 * 1000000, 151 / 1000.0 * 1000000, PaperSize)

            '96     PRC Envelope #1 102 x 165 mm
            Case DM_PAPERSIZE.PRC_Envelope__1
                Return New PaperProperties("PRC1Envelope", 102 / 1000.0 * 1000000, 165 / 1000.0 * 1000000, PaperSize)

            '109    PRC Envelope #1 Rotated 165 x 102 mm
            Case DM_PAPERSIZE.PRC_Envelope__1_ROTATED
                Return New PaperProperties("PRC1EnvelopeRotated", 165 / 1000.0 * 1000000, 102 / 1000.0 * 1000000, PaperSize)

            '105    PRC Envelope #10 324 x 458 mm
            Case DM_PAPERSIZE.PRC_Envelope__10
                Return New PaperProperties("PRC10Envelope", 324 / 1000.0 * 1000000, 458 / 1000.0 * 1000000, PaperSize)

            '118    PRC Envelope #10 Rotated 458 x 324 mm
            Case DM_PAPERSIZE.PRC_Envelope__10_ROTATED
                Return New PaperProperties("PRC10EnvelopeRotated", 458 / 1000.0 * 1000000, 324 / 1000.0 * 1000000, PaperSize)

            '97     PRC Envelope #2 102 x 176 mm
            Case DM_PAPERSIZE.PRC_Envelope__2
                Return New PaperProperties("PRC2Envelope", 102 / 1000.0 * 1000000, 176 / 1000.0 * 1000000, PaperSize)

            '110    PRC Envelope #2 Rotated 176 x 102 mm
            Case DM_PAPERSIZE.PRC_Envelope__2_ROTATED
                Return New PaperProperties("PRC2EnvelopeRotated", 176 / 1000.0 * 1000000, 102 / 1000.0 * 1000000, PaperSize)

            '98     PRC Envelope #3 125 x 176 mm
            Case DM_PAPERSIZE.PRC_Envelope__3
                Return New PaperProperties("PRC3Envelope", 125 / 1000.0 * 1000000, 176 / 1000.0 * 1000000, PaperSize)

            '111    PRC Envelope #3 Rotated 176 x 125 mm
            Case DM_PAPERSIZE.PRC_Envelope__3_ROTATED
                Return New PaperProperties("PRC3EnvelopeRotated", 176 / 1000.0 * 1000000, 125 / 1000.0 * 1000000, PaperSize)

            '99     PRC Envelope #4 110 x 208 mm
            Case DM_PAPERSIZE.PRC_Envelope__4
                Return New PaperProperties("PRC4Envelope", 110 / 1000.0 * 1000000, 208 / 1000.0 * 1000000, PaperSize)

            '112    PRC Envelope #4 Rotated 208 x 110 mm
            Case DM_PAPERSIZE.PRC_Envelope__4_ROTATED
                Return New PaperProperties("PRC4EnvelopeRotated", 208 / 1000.0 * 1000000, 110 / 1000.0 * 1000000, PaperSize)

            '100    PRC Envelope #5 110 x 220 mm
            Case DM_PAPERSIZE.PRC_Envelope__5
                Return New PaperProperties("PRC5Envelope", 110 / 1000.0 * 1000000, 220 / 1000.0 * 1000000, PaperSize)

            '113    PRC Envelope #5 Rotated 220 x 110 mm
            Case DM_PAPERSIZE.PRC_Envelope__5_ROTATED
                Return New PaperProperties("PRC5EnvelopeRotated", 220 / 1000.0 * 1000000, 110 / 1000.0 * 1000000, PaperSize)

            '101    PRC Envelope #6 120 x 230 mm
            Case DM_PAPERSIZE.PRC_Envelope__6
                Return New PaperProperties("PRC6Envelope", 120 / 1000.0 * 1000000, 230 / 1000.0 * 1000000, PaperSize)

            '114    PRC Envelope #6 Rotated 230 x 120 mm
            Case DM_PAPERSIZE.PRC_Envelope__6_ROTATED
                Return New PaperProperties("PRC6EnvelopeRotated", 230 / 1000.0 * 1000000, 120 / 1000.0 * 1000000, PaperSize)

            '102    PRC Envelope #7 160 x 230 mm
            Case DM_PAPERSIZE.PRC_Envelope__7
                Return New PaperProperties("PRC7Envelope", 160 / 1000.0 * 1000000, 230 / 1000.0 * 1000000, PaperSize)

            '115    PRC Envelope #7 Rotated 230 x 160 mm
            Case DM_PAPERSIZE.PRC_Envelope__7_ROTATED
                Return New PaperProperties("PRC7EnvelopeRotated", 230 / 1000.0 * 1000000, 160 / 1000.0 * 1000000, PaperSize)

            '103    PRC Envelope #8 120 x 309 mm
            Case DM_PAPERSIZE.PRC_Envelope__8
                Return New PaperProperties("PRC8Envelope", 120 / 1000.0 * 1000000, 309 / 1000.0 * 1000000, PaperSize)

            '116    PRC Envelope #8 Rotated 309 x 120 mm
            Case DM_PAPERSIZE.PRC_Envelope__8_ROTATED
                Return New PaperProperties("PRC8EnvelopeRotated", 309 / 1000.0 * 1000000, 120 / 1000.0 * 1000000, PaperSize)

            '104    PRC Envelope #9 229 x 324 mm
            Case DM_PAPERSIZE.PRC_Envelope__9
                Return New PaperProperties("PRC9Envelope", 229 / 1000.0 * 1000000, 324 / 1000.0 * 1000000, PaperSize)

            '117    PRC Envelope #9 Rotated 324 x 229 mm
            Case DM_PAPERSIZE.PRC_Envelope__9_ROTATED
                Return New PaperProperties("PRC9EnvelopeRotated", 324 / 1000.0 * 1000000, 229 / 1000.0 * 1000000, PaperSize)

            '15     Quarto  215 x 275 mm
            Case DM_PAPERSIZE.QUARTO
                Return New PaperProperties("NorthAmericaQuarto", 215 / 1000.0 * 1000000, 275 / 1000.0 * 1000000, PaperSize)

            '6      Statement   51/2 x 81/2 in
            Case DM_PAPERSIZE.STATEMENT
                ' 139.7 mm and 215.9 mm give 139700 and 215900. These equal 5.5 * 25400 and 8.5 *
                ' 25400.
                Return New PaperProperties("NorthAmericaStatement", 139.7 / 1000.0 * 1000000, 215.9 / 1000.0 * 1000000, PaperSize)

            '3      Tabloid 11 x 17 in
            Case DM_PAPERSIZE.TABLOID
                Return New PaperProperties("NorthAmericaTabloid", 11 * 25400, 17 * 25400, PaperSize)

            '52     Tabloid Extra   11.69 x 18 in
            Case DM_PAPERSIZE.TABLOID_EXTRA
                ' The width is given as 296.9 mm, which is 296900. The height is 18 * 25400 =
                ' 457200.
                Return New PaperProperties("NorthAmericaTabloidExtra", 296.9 * 1000, 18 * 25400, PaperSize)

            ' Every size without a case ends up here. This includes UserDefined, driver-defined
            ' numbers, and listed sizes such as LEDGER, A4_SMALL and the TRANSVERSE entries. The
            ' returned paper number is always UserDefined, not the input.
            Case Else
                ' Converts tenths of a millimetre to microns by multiplying by 100. For example,
                ' 2100 becomes 210000 and 2970 becomes 297000. If both fields are 0, the result is
                ' a 0 x 0 custom size.
                Return New PaperProperties("CustomMediaSize", CInt(PaperWidth / 10.0 * 1000.0), CInt(PaperLength / 10.0 * 1000.0), DM_PAPERSIZE.UserDefined)
        End Select
    End Function

#End Region


    ''' <summary>
    ''' Leaves every numeric field at 0. In that state, Copies reports 1, FormName is empty, and the
    ''' paper size falls to the custom case with 0 x 0 microns.
    ''' </summary>
    Public Sub New()

    End Sub


    ''' <summary>
    ''' Reads the fields in DEVMODEW order, so the sequence of reads must not change. The reads
    ''' consume exactly 220 bytes: two 32-character names, 15 Int16 fields before the form name, 1
    ''' after it, and 14 Int32 fields. dmSize is not used to limit the read, and the dmDriverExtra
    ''' bytes that follow are left in the stream.
    ''' </summary>
    Public Sub New(ByVal FileReader As BinaryReader)
        ' 32 characters fill the 64-byte field only when the reader decodes UTF-16. With any other
        ' encoding, every later field would be read from the wrong offset.
        dmDeviceName = FileReader.ReadChars(32)
        dmSpecVersion = FileReader.ReadInt16
        dmDriverVersion = FileReader.ReadInt16
        dmSize = FileReader.ReadInt16
        dmDriverExtra = FileReader.ReadInt16
        ' The mask of valid fields is kept for ToString but is never used to filter the values the
        ' properties return.
        dmFields = FileReader.ReadInt32
        dmOrientation = FileReader.ReadInt16
        dmPaperSize = FileReader.ReadInt16
        dmPaperLength = FileReader.ReadInt16
        dmPaperWidth = FileReader.ReadInt16
        dmScale = FileReader.ReadInt16
        dmCopies = FileReader.ReadInt16
        dmDefaultSource = FileReader.ReadInt16
        dmPrintQuality = FileReader.ReadInt16
        dmColor = FileReader.ReadInt16
        dmDuplex = FileReader.ReadInt16
        dmYResolution = FileReader.ReadInt16
        dmTTOption = FileReader.ReadInt16
        dmCollate = FileReader.ReadInt16
        ' The same 32-character UTF-16 field as the device name, so the same encoding requirement
        ' applies.
        dmFormName = FileReader.ReadChars(32)
        dmLogPixels = FileReader.ReadInt16
        ' From here to the end, every field is 4 bytes wide.
        dmBitsPerPel = FileReader.ReadInt32
        dmPelsWidth = FileReader.ReadInt32
        dmPelsHeight = FileReader.ReadInt32
        dmNupDisplayFlags = FileReader.ReadInt32
        dmDisplayFrequency = FileReader.ReadInt32
        dmICMMethod = FileReader.ReadInt32
        dmICMIntent = FileReader.ReadInt32
        dmMediaType = FileReader.ReadInt32
        dmDitherType = FileReader.ReadInt32
        dmReserved1 = FileReader.ReadInt32
        dmReserved2 = FileReader.ReadInt32
        dmPanningWidth = FileReader.ReadInt32
        dmPanningHeight = FileReader.ReadInt32
    End Sub

End Class
