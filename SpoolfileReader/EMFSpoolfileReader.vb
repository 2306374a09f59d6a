Option Compare Text
Option Explicit On

Imports System.IO
Imports System.Linq
Imports System.Text
Imports System.Runtime.InteropServices
Imports SpoolfileReader.Util

''' <summary>
''' Holds the state for reading one spool file. LoadPages opens the file and then either reads every
''' record, or scans for a devmode and leaves the stream open at the first record for repeated
''' GetNextPage calls. The job info accessors are valid only after LoadPages has parsed the job info
''' stanza.
''' </summary>
Public Class EMFSpoolfileReader
#Region "enums"
    ''' <summary>
    ''' Members take the values 0, 1 and 2 in declaration order. PrintJobPageOrder converts the
    ''' parsed integer straight to this type, so a number such as 5 gives an undefined member rather
    ''' than an error.
    ''' </summary>
    Public Enum PageOrderFlags
        NORMAL_PRINT
        REVERSE_PRINT
        BOOKLET_PRINT
    End Enum

    ''' <summary>
    ''' Left edge is 0 and right edge is 1. PrintJobBooklet returns left when job info field 11
    ''' cannot be parsed.
    ''' </summary>
    Public Enum BookletFlags
        BOOKLET_EDGE_LEFT
        BOOKLET_EDGE_RIGHT
    End Enum


    ''' <summary>
    ''' The explicit values are distinct bits that match the numbers in the job info stanza. Unknown
    ''' (0) is what PrintJobNupDirection returns when field 10 is missing or not numeric.
    ''' </summary>
    Public Enum NupDirection
        Unknown = 0
        RIGHT_THEN_DOWN = 1
        DOWN_THEN_RIGHT = 2
        LEFT_THEN_DOWN = 4
        DOWN_THEN_LEFT = 8
    End Enum

    ''' <summary>
    ''' Border print is 0 and no border print is 1. PrintJobNupBorder returns the border value when
    ''' field 9 cannot be parsed.
    ''' </summary>
    Public Enum BorderFlags
        BORDER_PRINT
        NO_BORDER_PRINT
    End Enum

    ''' <summary>
    ''' The explicit values 1 and 2 are separate bits, so both flags can be combined with Or in one
    ''' value.
    ''' </summary>
    Public Enum DuplexFlags
        REVERSE_PAGES_FOR_REVERSE_DUPLEX = 1
        DONT_SEND_EXTRA_PAGES_FOR_DUPLEX = 2
    End Enum

    ''' <summary>
    ''' The caller supplies this value to LoadPages. Only Windows8 and Windows81 change which print
    ''' processors are accepted; every other member takes the same path.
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
    End Enum
#End Region

#Region "structures"
    ''' <summary>
    ''' Filled from an SRT_JOB_INFO record. dwVersion receives the record type itself, and ExtraData
    ''' receives the bytes that follow the two offset words.
    ''' </summary>
    Private Structure SPLFileHeader
        Public dwVersion As Int32
        Public nSize As Int32
        Public dwDocNameOffset As Int32
        Public dwDevNameOffset As Int32
        Public ExtraData As Byte()
    End Structure

    ''' <summary>
    ''' Members without an explicit value number consecutively from zero, so their order must match
    ''' the record type numbers in the file; inserting a member shifts every later value. SRT_EOF
    ''' being zero means a default header already reads as end of file.
    ''' </summary>
    Private Enum SpoolerRecordTypes
        SRT_EOF
        SRT_METAFILE
        SRT_ENGINE_FONTDATA
        SRT_DEVMODE
        SRT_TYPE1_FONT
        SRT_PRESTARTPAGE
        SRT_FONT_DESIGNVECTOR
        SRT_FONT_SUBSET
        SRT_FONT_DELTA
        SRT_FORM_METFAILE
        SRT_BW_METAFILE
        SRT_BW_FORM_METAFILE
        SRT_PAGE
        SRT_EXT_METAFILE
        SRT_EXT_BW_METAFILE
        SRT_EXT_ENGINE_FONT
        SRT_EXT_TYPE1_FONT
        SRT_EXT_DESIGNVECTOR
        SRT_EXT_SUBSET_FONT
        SRT_EXT_DELTA_FONT
        SRT_EXT_PS_JOB_DATA
        STR_EXT_EMBED_FONT
        SRT_JOB_INFO = 65536
    End Enum

    ''' <summary>
    ''' Seek is the stream offset of the record's 8-byte header (type then size). For most record
    ''' types nSize excludes that header, so the next record starts at Seek + 8 + nSize.
    ''' </summary>
    Private Structure EMFMetaRecordHeader
        Dim Seek As Int64
        Dim iType As SpoolerRecordTypes
        Dim nSize As Int32
    End Structure

    ''' <summary>
    ''' GetCommentRecord fills these fields in the order they lie in the stream. FontRecordPosition
    ''' is the offset of the size word, not of the font data.
    ''' </summary>
    Private Structure EMR_COMMENT_EMFSPOOL
        Dim Type As UInt32
        Dim Size As UInt32
        Dim DataSize As UInt32
        Dim CommentIdentifier As UInt32
        Dim EMFSpoolRecordIdentifier As UInt32
        Dim FontRecordType As SpoolerRecordTypes
        Dim FontRecordPosition As Int64
        Dim FontRecordSize As UInt32
    End Structure

    ''' <summary>
    ''' The 64-bit offset arrives as two 32-bit halves, low first; Offset holds the combined value.
    ''' </summary>
    Private Structure EMRI_FONT_OFFSET
        Dim OffsetLow As UInt32
        Dim OffsetHigh As UInt32
        Dim Offset As ULong
    End Structure

    ''' <summary>
    ''' FileSizes is a 1-based Collection of per-file byte counts. FilesPosition is where the
    ''' concatenated font files are taken to begin after the zero padding.
    ''' </summary>
    Private Structure EMRI_ENGINE_FONT
        Dim Type1Id As UInt32
        Dim NumFiles As UInt32
        Dim FileSizes As Collection
        Dim FilesPosition As Int64
    End Structure

    ''' <summary>
    ''' Both this structure and the next hold the two identifier words read ahead of the font bytes,
    ''' plus the stream position just after them.
    ''' </summary>
    Private Structure EMRI_DESIGNVECTOR
        Dim UniversalFontIdChecksum As UInt32
        Dim UniversalFontIdIndex As UInt32
        Dim VectorDataPosition As Int64
    End Structure

    Private Structure EMRI_SUBSET_FONT
        Dim UniversalFontIdChecksum As UInt32
        Dim UniversalFontIdIndex As UInt32
        Dim FontDataPosition As Int64
    End Structure

#End Region

#Region "privates"
    ''' <summary>
    ''' Starts at 1 and changes only when a devmode record is parsed during the scan that LoadPages
    ''' runs when not loading all pages.
    ''' </summary>
    Private _Copies As Integer = 1
    ''' <summary>
    ''' Incremented once for each SRT_PAGE record processed. LoadPages resets it to 0 after the
    ''' devmode scan, so under GetNextPage it counts the pages handed out so far.
    ''' </summary>
    Private _Pages As Integer = 0
    Private _DevMode As DevMode
    ''' <summary>
    ''' Receives pages only when LoadPages is called with LoadAllPages True; GetNextPage never adds
    ''' to it.
    ''' </summary>
    Private _EMFPages As EMFPages = New EMFPages()
    ''' <summary>
    ''' The job info stanza split on semicolons. Each PrintJob accessor reads one fixed index from
    ''' it.
    ''' </summary>
    Private _JobInfoStrings As String()
    Private SplJobInfo As SPLFileHeader
    Private _SplJobRawData As Byte()
    ''' <summary>
    ''' Opened by LoadPages. They are closed by LoadPages after raw data or a full load, by
    ''' GetNextPage when it reaches the end, or by Close.
    ''' </summary>
    Private SpoolFileStream As FileStream
    Private SpoolBinaryReader As BinaryReader

    ''' <summary>
    ''' The page most recently parsed by ProcessPageEMFRecords; GetNextPage hands it to the caller.
    ''' </summary>
    Private CurrentEMFPage As EMFPage
    ''' <summary>
    ''' DevModeFound ends the scan loop in LoadPages. DevModeScan makes ProcessHeader parse devmode
    ''' records, and it is also passed to every EMFPage built while it is set.
    ''' </summary>
    Private DevModeFound As Boolean
    Private DevModeScan As Boolean
    ''' <summary>
    ''' FontCount numbers the font files that ProcessFontRecords writes, giving names ending in 1,
    ''' 2, 3 and so on. LoadPages resets both fields only after the raw-data branch.
    ''' </summary>
    Private FontBuffers As Collection
    Private FontCount As Integer

    ''' <summary>
    ''' Values passed to PostMessage after a font is registered. HWND_BROADCAST addresses every
    ''' top-level window, and WM_FONTCHANGE tells them the font table changed.
    ''' </summary>
    Private Const WM_FONTCHANGE As Integer = &H1D
    Private Const WM_SETTINGSCHANGE As Integer = &H1A
    Private Const HWND_BROADCAST As Integer = &HFFFF

    ''' <summary>
    ''' GDI entry points. ProcessFontRecords uses CreateScalableFontResource to build a .fot file
    ''' that refers to a written .ttf, and AddFontResource to register that .fot.
    ''' </summary>
    <DllImport("gdi32.dll", EntryPoint:="AddFontMemResourceEx", ExactSpelling:=True)>
    Private Shared Function AddFontMemResourceEx(ByVal pbFont() As Byte, ByVal cbFont As Integer, ByVal pdv As IntPtr, ByRef pcFonts As UInteger) As IntPtr
    End Function

    <DllImport("gdi32.dll", EntryPoint:="AddFontResourceEx")>
    Private Shared Function AddFontResourceEx(ByVal lpszFilename As String, ByVal fl As UInteger, ByVal pdv As IntPtr) As Integer
    End Function

    <DllImport("gdi32.dll", EntryPoint:="AddFontResource")>
    Private Shared Function AddFontResource(ByVal lpszFilename As String) As Integer
    End Function

    <DllImport("gdi32.dll", EntryPoint:="CreateScalableFontResource")>
    Private Shared Function CreateScalableFontResource(ByVal fdwHidden As UInteger, ByVal lpszFontRes As String, ByVal lpszFontFile As String, ByVal lpszCurrentPath As String) As Boolean
    End Function

    ''' <summary>
    ''' PostMessage queues the message and returns without waiting for windows to handle it.
    ''' </summary>
    Private Declare Auto Function PostMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal Msg As UInt32, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Boolean
#End Region

    ''' <summary>
    ''' Returns the page count after a full load, the raw byte count for raw jobs, and 0 for
    ''' rejected jobs or after a devmode scan. In that last case the stream stays open at the first
    ''' record so GetNextPage can read pages one at a time.
    ''' </summary>
    Public Function LoadPages(SpoolFilename As String, OSType As OSTypes, Optional LoadAllPages As Boolean = True) As Integer
        MyTrace(TraceLevel.Info, "loadallpages=" & LoadAllPages.ToString)

        ' Whatever extension the caller gives is replaced, so "00012.SHD" opens "00012.SPL"; a
        ' name without an extension gets ".SPL" appended.
        SpoolFilename = System.IO.Path.ChangeExtension(SpoolFilename, ".SPL")

        SpoolFileStream = New FileStream(SpoolFilename, FileMode.Open, FileAccess.Read)
        ' The Unicode encoding affects only character and string reads; ReadInt32 still reads four
        ' little-endian bytes.
        SpoolBinaryReader = New BinaryReader(SpoolFileStream, Encoding.Unicode)

        'read dev mode and advance to the ji stanza
        Dim dmlength As Int32
        ' The file starts with a 4-byte devmode length followed by the devmode itself, then a
        ' 4-byte job info length and the job info bytes, then the spool records.
        dmlength = SpoolBinaryReader.ReadInt32
        MyTrace(TraceLevel.Info, "  dmlength=" & dmlength.ToString)
        ' Rejects a negative length, or one larger than the bytes left after the length word,
        ' before any seek uses it.
        If dmlength < 0 OrElse dmlength > SpoolFileStream.Length - 4 Then
            Throw New InvalidDataException("invalid devmode length " & dmlength.ToString)
        End If
        ' DevMode reads from offset 4. The seek that follows places the stream at the job info
        ' length whatever number of bytes DevMode actually consumed.
        _DevMode = New DevMode(SpoolBinaryReader)
        SpoolBinaryReader.BaseStream.Seek(dmlength + 4, IO.SeekOrigin.Begin)
        MyTrace(TraceLevel.Info, _DevMode.ToString)

        'read job info stanza
        Dim jilength As Int32
        Dim jistanza As Byte()
        jilength = SpoolBinaryReader.ReadInt32
        MyTrace(TraceLevel.Info, "  jilength=" & jilength.ToString)
        ' The bound is checked against the bytes left after the length word, so ReadBytes gets all
        ' jilength bytes of a well-formed file.
        If jilength < 0 OrElse jilength > SpoolFileStream.Length - SpoolFileStream.Position Then
            Throw New InvalidDataException("invalid job info length " & jilength.ToString)
        End If
        jistanza = SpoolBinaryReader.ReadBytes(jilength)
        ' With a devmode length of 220 and a job info length of 400, the job info length sits at
        ' 224, the stanza at 228 to 627, and the first record at 628.
        SpoolBinaryReader.BaseStream.Seek(dmlength + jilength + 8, IO.SeekOrigin.Begin)
        MyTrace(TraceLevel.Info, System.Text.Encoding.Unicode.GetString(jistanza))


        'spoolfile job info;print processor;print data type;driver name;0x2c data...;print server name;attributes-valid(1/0?);pages per side(1/2/4/6/9/16);page order;border-printing;?;n-up direction;?;booklet-format;?;x-scale-pct;?;y-scale-pct;?
        'driver name                    job name         printer name
        '                                                server name
        '												 attributes(1=valid,0=invalid) 
        '												 pages per side(1/2/4/6/9/16)

        ''page order (0=normal print, 1=reverse print, 2=booklet print)
        ''border printing(0=border print, 1=no border print)
        ''?
        ''n-up direction(1=right then down,2=down then right,4=left then down,8=down then left)
        ''?
        ''booklet format(0=left booklet edge,1=right booklet edge)
        ''?
        ''x-scale pct (if 0, render single-page emf to full page
        ''?
        ''y-scale pct (if 0, render single-page emf to full page
        ''?
        ''?	(jobinfostrings(15) = "0") => single page emf printing. default output is using xp hardware imageable area mapping,
        ''									cf. top and left up to 0.25inch margins and page size does not exceed the hardware print area
        _JobInfoStrings = System.Text.Encoding.Unicode.GetString(jistanza).Split(";")

        ' Everything below reads fields 3, 4 and 5, so a stanza with fewer than six fields is
        ' treated as a job not to process.
        If _JobInfoStrings.Length < 6 Then
            MyTrace(TraceLevel.Info, "  job info fields=" & _JobInfoStrings.Length.ToString)
            Return 0
        End If

        ' Option Compare Text makes these = comparisons case-insensitive. For the named driver,
        ' forcing field 5 to "RAW" sends the job down the raw-data branch below.
        Select Case _JobInfoStrings(3)
            Case "Google Cloud Printer"
                _JobInfoStrings(5) = "RAW"
            Case Else
                'things that spoolfilereader won't process
                '  ie,
                '	spoolfile(12)= "cpwprint"
                If ((OSType <> OSTypes.Windows8) And (OSType <> OSTypes.Windows81)) AndAlso (_JobInfoStrings(4) <> "cpwPrint") Then
                    ' On any OS value except Windows8 and Windows81, only the one named print
                    ' processor is accepted. On those two, a winPrint job with data type XPS2GDI
                    ' is also accepted.
                    Return 0
                ElseIf ((OSType = OSTypes.Windows8) Or (OSType = OSTypes.Windows81)) Then
                    'for win8,we expect the raw data to contain a pdl, not an emf
                    'if the job isn't sent to the xps2gdi unit, don't process it
                    If ((_JobInfoStrings(4) = "winPrint") And (_JobInfoStrings(5) = "XPS2GDI")) Then
                    ElseIf (_JobInfoStrings(4) <> "cpwPrint") Then
                        'if the raw data deosn't process with xps2gdi, it also ends up being cpwPrint,
                        'if the job isn't sent to xps2gdi, it could go to a virtual printer w a pdl that 
                        'we don't process
                        Return 0
                    End If
                End If
        End Select

        'don't process this job
        If ((Not _JobInfoStrings(5).Contains("EMF") And (Not _JobInfoStrings(5).Contains("RAW")) And (Not _JobInfoStrings(5).Contains("XPS2GDI")))) Then
            ' String.Contains is case-sensitive and ignores Option Compare Text, so a data type of
            ' "emf" in lower case would be rejected here.
            Return 0
            'read the raw postscript/data stream
        ElseIf _JobInfoStrings(5).Contains("RAW") Then
            'rawoutput occupies the rest of the spl file
            Dim RawDataLength = Me.SpoolFileStream.Length - Me.SpoolFileStream.Position
            MyTrace(TraceLevel.Info, "  rawdatalength=" & RawDataLength.ToString)
            _SplJobRawData = SpoolBinaryReader.ReadBytes(RawDataLength)
            ' Raw jobs end here with the stream closed. The return value is a byte count, not a
            ' page count, and Pages stays empty.
            SpoolBinaryReader.Close()
            SpoolFileStream.Close()
            Return RawDataLength
        End If

        ' These are reset on every load, so font file numbering and the devmode scan flags do not
        ' carry over from an earlier file.
        Me.DevModeScan = False
        Me.DevModeFound = False
        Me.FontBuffers = New Microsoft.VisualBasic.Collection
        Me.FontCount = 0

        Dim EMFRecord As EMFMetaRecordHeader

        If LoadAllPages Then
            ' ProcessHeader returns False only when the header is, or has just been turned into,
            ' SRT_EOF. Because Header is passed ByRef that change reaches EMFRecord, which ends
            ' the loop.
            EMFRecord = NextHeader(SpoolBinaryReader)
            While EMFRecord.iType <> SpoolerRecordTypes.SRT_EOF
                If ProcessHeader(EMFRecord, SpoolBinaryReader) Then EMFRecord = NextHeader(SpoolBinaryReader)
            End While

            ' After a full load the stream is closed, so GetNextPage cannot be used on this
            ' instance.
            SpoolBinaryReader.Close()
            SpoolFileStream.Close()

            MyTrace(TraceLevel.Info, " pages=" & _Pages.ToString)
        Else

            MyTrace(TraceLevel.Info, "  scanning for devmode...")
            ' In this mode ProcessHeader parses devmode records and ProcessPageEMFRecords does not
            ' store pages.
            Me.DevModeScan = True

            EMFRecord = NextHeader(SpoolBinaryReader)
            ' Stops at the first SRT_DEVMODE record or at the end of file. Pages passed before
            ' that record are parsed and counted, then discarded.
            While (EMFRecord.iType <> SpoolerRecordTypes.SRT_EOF) And Me.DevModeFound = False
                If ProcessHeader(EMFRecord, SpoolBinaryReader, False) Then EMFRecord = NextHeader(SpoolBinaryReader)
            End While

            MyTrace(TraceLevel.Info, "  devmode scan complete...")
            ' Rewinds to the first spool record and zeroes the page count, so GetNextPage starts
            ' from the first page.
            SpoolBinaryReader.BaseStream.Seek(dmlength + jilength + 8, IO.SeekOrigin.Begin)
            Me.DevModeScan = False
            _Pages = 0

        End If

        Return _Pages
    End Function

    ''' <summary>
    ''' Closes the reader and the stream; LoadPages with LoadAllPages False must have opened them.
    ''' </summary>
    Public Sub Close()
        MyTrace(TraceLevel.Info, "")
        SpoolBinaryReader.Close()
        SpoolFileStream.Close()

    End Sub

    ''' <summary>
    ''' Reads forward from the current stream position until the next SRT_PAGE and returns that page
    ''' through EMFPage. It expects LoadPages to have been called with LoadAllPages False so the
    ''' stream is open and positioned on a record header.
    ''' </summary>
    Public Function GetNextPage(ByRef EMFPage As Object) As Boolean
        MyTrace(TraceLevel.Info, "")
        GetNextPage = False

        Dim EMFRecord = NextHeader(SpoolBinaryReader)

        While EMFRecord.iType <> SpoolerRecordTypes.SRT_EOF
            ' A False result means the header is now SRT_EOF, so the While condition ends the loop
            ' without reading another header.
            If ProcessHeader(EMFRecord, SpoolBinaryReader, False) Then
                If EMFRecord.iType = SpoolerRecordTypes.SRT_PAGE Then
                    EMFPage = Me.CurrentEMFPage
                    GetNextPage = True
                    Exit While
                End If
                EMFRecord = NextHeader(SpoolBinaryReader)
            End If
        End While

        ' Reaching the end of file with no further page closes the stream; later calls would then
        ' fail on the closed reader.
        If Not GetNextPage Then
            SpoolBinaryReader.Close()
            SpoolFileStream.Close()
        End If

        MyTrace(TraceLevel.Info, "result=" & GetNextPage.ToString & ";pagecount=" & Me._Pages.ToString)
    End Function

#Region "read spool file"

    ''' <summary>
    ''' Keeps the elements at even indices and drops the ones after them. For example {"A", Nul,
    ''' "B", Nul} becomes "AB".
    ''' </summary>
    Private Function WCharArrayToSring(CharArray As Char()) As String
        Dim ReturnString As String = ""
        Dim Skip As Boolean
        Dim WChar As Char

        For Each WChar In CharArray
            If Not Skip Then
                ReturnString = ReturnString + WChar.ToString
                Skip = True
            Else
                Skip = False
            End If
        Next WChar
        Return ReturnString

    End Function

    ''' <summary>
    ''' Records where the header starts before reading it, so later seeks can be computed from Seek.
    ''' </summary>
    Private Function NextHeader(ByRef SpoolBinaryReader As BinaryReader) As EMFMetaRecordHeader
        Dim Record As EMFMetaRecordHeader = New EMFMetaRecordHeader
        MyTrace(TraceLevel.Info, "")

        Record.Seek = SpoolBinaryReader.BaseStream.Position
        Try
            ' On end of stream the function exits without assigning its result. That returns a
            ' default header whose type, zero, is SRT_EOF and whose Seek is 0.
            Record.iType = SpoolBinaryReader.ReadInt32
        Catch ex As System.IO.EndOfStreamException
            MyTrace(TraceLevel.Info, "  end of file, force SRT_EOF")
            Record.iType = SpoolerRecordTypes.SRT_EOF
            Exit Function
        End Try

        Record.nSize = SpoolBinaryReader.ReadInt32
        NextHeader = Record
    End Function

    ''' <summary>
    ''' Dispatches on the record type and always leaves the stream at the start of the next record
    ''' header. It returns False only for end of file, so callers know to stop.
    ''' </summary>
    Private Function ProcessHeader(ByRef Header As EMFMetaRecordHeader, ByRef SpoolBinaryReader As BinaryReader, Optional ByVal LoadAllPages As Boolean = True) As Boolean
        ' A page record with no size cannot be skipped, so it is treated as the end of the spool
        ' data. The change to SRT_EOF reaches the caller through ByRef.
        If Header.nSize <= 0 Then
            If Header.iType = SpoolerRecordTypes.SRT_PAGE Then
                MyTrace(TraceLevel.Info, "force SRT_EOF, srt_page nsize=0")
                Header.iType = SpoolerRecordTypes.SRT_EOF
                Return False
            Else
                ' Any other record with no size is given 8, so the skip below moves at least 16
                ' bytes and the read loop always makes progress.
                Header.nSize = 8
            End If
        End If

        MyTrace(TraceLevel.Info, "type=" & Header.iType.ToString & ";size=" & Header.nSize.ToString)


        If Header.iType = SpoolerRecordTypes.SRT_JOB_INFO Then
            ' The record type, 65536, is stored as the version value.
            SplJobInfo.dwVersion = Header.iType
            SplJobInfo.nSize = Header.nSize
            SplJobInfo.dwDocNameOffset = SpoolBinaryReader.ReadInt32
            SplJobInfo.dwDevNameOffset = SpoolBinaryReader.ReadInt32
            ' The extra bytes start 16 bytes past Seek, after the header and two offset words, and
            ' are capped by what remains in the file. A negative result becomes 0 on the next
            ' line.
            Dim ExtraLength As Long = Math.Min(CLng(Header.nSize) - 16, SpoolBinaryReader.BaseStream.Length - SpoolBinaryReader.BaseStream.Position)
            SplJobInfo.ExtraData = SpoolBinaryReader.ReadBytes(CInt(Math.Max(0L, ExtraLength)))
            MyTrace(TraceLevel.Info, "extradata->" & Encoding.Unicode.GetString(SplJobInfo.ExtraData))
            ' Here nSize is treated as including the header. For example, Seek 5000 with nSize 64
            ' reads extra bytes 5016 to 5063, and the next record starts at 5064.
            SpoolBinaryReader.BaseStream.Seek(Header.Seek + Header.nSize, IO.SeekOrigin.Begin)
        ElseIf Header.iType = SpoolerRecordTypes.SRT_EOF Then
            Return False
        ElseIf Header.iType = SpoolerRecordTypes.SRT_DEVMODE Then
            'in some spl files, the only way to determine the number of copies is 
            ' to scan the devmodes...
            If Me.DevModeScan Then
                _DevMode = New DevMode(SpoolBinaryReader)
                Me._Copies = _DevMode.Copies
                Me.DevModeFound = True
                MyTrace(TraceLevel.Info, "  devmode found during scan:")
                MyTrace(TraceLevel.Info, _DevMode.ToString)
            End If
            ' Skips by the header plus nSize whatever number of bytes DevMode consumed.
            SpoolBinaryReader.BaseStream.Seek(Header.Seek + 8 + Header.nSize, IO.SeekOrigin.Begin)
        ElseIf Header.iType = SpoolerRecordTypes.SRT_PAGE Then
            ' The page handler positions the stream itself, using the size stored in the EMF
            ' rather than nSize.
            ProcessPageEMFRecords(Header, SpoolBinaryReader, LoadAllPages)
        ElseIf Header.iType = SpoolerRecordTypes.SRT_EXT_PS_JOB_DATA Then
            ' This and every remaining branch, font records included, skip to Seek + 8 + nSize
            ' without reading the data.
            SpoolBinaryReader.BaseStream.Seek(Header.Seek + 8 + Header.nSize, IO.SeekOrigin.Begin)
        ElseIf Header.iType = SpoolerRecordTypes.SRT_EXT_METAFILE Or Header.iType = SpoolerRecordTypes.SRT_EXT_BW_METAFILE Then
            SpoolBinaryReader.BaseStream.Seek(Header.Seek + Header.nSize + 8, IO.SeekOrigin.Begin)

#Disable Warning BC42016 ' Conversion from 'Double' to 'Long' may result in truncation.
        ElseIf Header.iType = SpoolerRecordTypes.SRT_ENGINE_FONTDATA Or
            Header.iType = SpoolerRecordTypes.SRT_EXT_DELTA_FONT Or
            Header.iType = SpoolerRecordTypes.SRT_EXT_DESIGNVECTOR Or
            Header.iType = SpoolerRecordTypes.SRT_EXT_ENGINE_FONT Or
            Header.iType = SpoolerRecordTypes.SRT_EXT_SUBSET_FONT Or
            Header.iType = SpoolerRecordTypes.SRT_EXT_TYPE1_FONT Or
            Header.iType = SpoolerRecordTypes.SRT_FONT_DELTA Or
            Header.iType = SpoolerRecordTypes.SRT_FONT_DESIGNVECTOR Or
            Header.iType = SpoolerRecordTypes.SRT_FONT_SUBSET Or
            Header.iType = SpoolerRecordTypes.SRT_TYPE1_FONT Or
            Header.iType = SpoolerRecordTypes.STR_EXT_EMBED_FONT Then
            'I suppose we could do something w this font data
            SpoolBinaryReader.BaseStream.Seek(Header.Seek + Header.nSize + 8, IO.SeekOrigin.Begin)
        Else 'all other records
            SpoolBinaryReader.BaseStream.Seek(Header.Seek + Header.nSize + 8, IO.SeekOrigin.Begin)
        End If
        Return True
    End Function


    ''' <summary>
    ''' The EMF data starts right after the 8-byte spool record header. EMFPage parses it from that
    ''' position, and the next record is located from the EMF header's own file size.
    ''' </summary>
    Private Sub ProcessPageEMFRecords(EMFRecord As EMFMetaRecordHeader, SpoolBinaryReader As BinaryReader, Optional LoadAllPages As Boolean = True)

        _Pages += 1
        MyTrace(TraceLevel.Info, "page=" & Me._Pages.ToString)
        Dim NewPosition As Long = EMFRecord.Seek + 8 ' don't forget to add the record header to the metarecord pointer
        SpoolBinaryReader.BaseStream.Seek(NewPosition, IO.SeekOrigin.Begin)
        ' DevModeScan is passed so the page parser knows whether this pass is only scanning.
        CurrentEMFPage = New EMFPage(SpoolBinaryReader, Me.DevModeScan)

        ' During the devmode scan and under GetNextPage the page is kept only in CurrentEMFPage.
        If LoadAllPages Then Me._EMFPages.Add(Me.CurrentEMFPage)
        'sometimes we have to parse thru the pages to find the devmode
        NewPosition = NewPosition + CurrentEMFPage.Header.FileSize
        ' For example, Seek 700 and an EMF file size of 12,000 put the EMF at 708 and the next
        ' record at 12,708.
        SpoolBinaryReader.BaseStream.Seek(NewPosition, IO.SeekOrigin.Begin)

    End Sub

    ''' <summary>
    ''' Reads a font record at the current stream position. For each font it writes a .ttf file to
    ''' the system fonts folder, builds a .fot file for it, registers it, and broadcasts
    ''' WM_FONTCHANGE. The EXT record types are first resolved to their inner font record through
    ''' GetCommentRecord, then handled recursively.
    ''' </summary>
    Private Sub ProcessFontRecords(ByRef Header As EMFMetaRecordHeader, ByRef SpoolBinaryReader As BinaryReader)
        MyTrace(TraceLevel.Info, Header.iType.ToString)

        Select Case Header.iType
            Case SpoolerRecordTypes.SRT_ENGINE_FONTDATA
                Dim ei As EMRI_ENGINE_FONT
                ei.Type1Id = SpoolBinaryReader.ReadUInt32
                ei.NumFiles = SpoolBinaryReader.ReadUInt32
                MyTrace(TraceLevel.Info, "  type1id=" & ei.Type1Id.ToString & ";numfiles=" & ei.NumFiles.ToString)

                Dim FileSize As Integer
                ei.FileSizes = New Collection

                ' The Collection is 1-based, and the loop runs NumFiles times; zero files means no
                ' sizes are read.
                For FileCount As Integer = 1 To ei.NumFiles
                    FileSize = SpoolBinaryReader.ReadUInt32
                    MyTrace(TraceLevel.Info, "    filesize=" & FileSize.ToString)
                    ei.FileSizes.Add(FileSize)
                Next FileCount

                ' Consumes a run of zero bytes, recording the stream position after each one; the
                ' decrement then steps back one byte before the seek.
                While SpoolBinaryReader.ReadByte = 0
                    ei.FilesPosition = SpoolBinaryReader.BaseStream.Position
                End While
                ei.FilesPosition = ei.FilesPosition - 1
                SpoolBinaryReader.BaseStream.Seek(ei.FilesPosition, IO.SeekOrigin.Begin)

                Dim FontData As Byte()
                FontData = Nothing

                ' The font files are read back to back, each exactly as long as its recorded size.
                For Each FileSize In ei.FileSizes
                    MyTrace(TraceLevel.Info, "  reading font: " & FileSize.ToString)
                    FontData = SpoolBinaryReader.ReadBytes(FileSize)

                    FontCount = FontCount + 1
                    MyTrace(TraceLevel.Info, "  saving font c:\windows\fonts\CpfW-font-" & FontCount.ToString & ".ttf")
                    ' Passing False for append overwrites any existing file with the same
                    ' counter-based name.
                    My.Computer.FileSystem.WriteAllBytes("c:\windows\fonts\CpfW-font-" & FontCount.ToString & ".ttf", FontData, False)

                    Dim rc As Integer
                    ' A hidden flag of 0 makes the .fot font resource visible. The .ttf is named
                    ' relative to the fonts folder passed as the current path.
                    rc = CInt(CreateScalableFontResource(0, "c:\windows\fonts\CpfW-font-" & FontCount.ToString & ".fot", "CpfW-font-" & FontCount.ToString & ".ttf", "c:\windows\fonts"))
                    MyTrace(TraceLevel.Info, "  createfontresource=" & rc.ToString)
                    rc = AddFontResource("c:\windows\fonts\CpfW-font-" & FontCount.ToString & ".fot")
                    MyTrace(TraceLevel.Info, "  addfontresouce=" & rc.ToString)
                    rc = CInt(PostMessage(HWND_BROADCAST, WM_FONTCHANGE, IntPtr.Zero, IntPtr.Zero))
                    MyTrace(TraceLevel.Info, "  postmessage=" & rc.ToString)

                Next FileSize

                Dim filebyte As Byte
                ' 0 To 32 is inclusive, so this traces the first 33 bytes of the last font read.
                For BytesRead = 0 To 32
                    filebyte = FontData.ElementAt(BytesRead)
                    MyTrace(TraceLevel.Info, "  b(" & BytesRead.ToString & ")=" & Chr(filebyte) & "," & filebyte.ToString & "," & Hex(filebyte))
                Next

            ' VB Select Case does not fall through, so an empty Case such as this one does nothing
            ' for its type.
            Case SpoolerRecordTypes.SRT_TYPE1_FONT
            Case SpoolerRecordTypes.SRT_FONT_DESIGNVECTOR

                Dim dv As EMRI_DESIGNVECTOR
                dv.UniversalFontIdChecksum = SpoolBinaryReader.ReadUInt32
                dv.UniversalFontIdIndex = SpoolBinaryReader.ReadUInt32
                ' Records the position just after the two identifier words, where the vector data
                ' begins.
                dv.VectorDataPosition = SpoolBinaryReader.BaseStream.Position
                MyTrace(TraceLevel.Info, "  univfontidcs=" & dv.UniversalFontIdChecksum.ToString & ";univfontididx=" & dv.UniversalFontIdIndex.ToString)

            Case SpoolerRecordTypes.SRT_FONT_SUBSET

                Dim ss As EMRI_SUBSET_FONT
                ss.UniversalFontIdChecksum = SpoolBinaryReader.ReadUInt32
                ss.UniversalFontIdIndex = SpoolBinaryReader.ReadUInt32
                ss.FontDataPosition = SpoolBinaryReader.BaseStream.Position
                MyTrace(TraceLevel.Info, "  univfontidcs=" & ss.UniversalFontIdChecksum.ToString & ";univfontididx=" & ss.UniversalFontIdIndex.ToString)

                ' This seeks to the position just recorded, so reading continues directly after
                ' the two identifier words.
                SpoolBinaryReader.BaseStream.Seek(ss.FontDataPosition, IO.SeekOrigin.Begin)

                Dim FontData As Byte()
                MyTrace(TraceLevel.Info, "  reading font: " & Header.nSize.ToString)
                ' Reads nSize bytes. When called through an EXT record, nSize is the
                ' FontRecordSize taken from the comment record.
                FontData = SpoolBinaryReader.ReadBytes(Header.nSize)

                FontCount = FontCount + 1
                MyTrace(TraceLevel.Info, "  saving font c:\windows\fonts\CpfW-font-" & FontCount.ToString & ".ttf")
                My.Computer.FileSystem.WriteAllBytes("c:\windows\fonts\CpfW-font-" & FontCount.ToString & ".ttf", FontData, False)

                Dim rc As Integer
                rc = CInt(CreateScalableFontResource(0, "c:\windows\fonts\CpfW-font-" & FontCount.ToString & ".fot", "CpfW-font-" & FontCount.ToString & ".ttf", "c:\windows\fonts"))
                MyTrace(TraceLevel.Info, "  createfontresource=" & rc.ToString)
                rc = AddFontResource("c:\windows\fonts\CpfW-font-" & FontCount.ToString & ".fot")
                MyTrace(TraceLevel.Info, "  addfontresouce=" & rc.ToString)
                rc = CInt(PostMessage(HWND_BROADCAST, WM_FONTCHANGE, IntPtr.Zero, IntPtr.Zero))
                MyTrace(TraceLevel.Info, "  postmessage=" & rc.ToString)

                Dim filebyte As Byte
                For BytesRead = 0 To 32
                    filebyte = FontData.ElementAt(BytesRead)
                    MyTrace(TraceLevel.Info, "  b(" & BytesRead.ToString & ")=" & Chr(filebyte) & "," & filebyte.ToString & "," & Hex(filebyte))
                Next

            ' Handled exactly like a subset font: two identifier words, then nSize bytes saved and
            ' registered as a font file.
            Case SpoolerRecordTypes.SRT_FONT_DELTA

                Dim ss As EMRI_SUBSET_FONT
                ss.UniversalFontIdChecksum = SpoolBinaryReader.ReadUInt32
                ss.UniversalFontIdIndex = SpoolBinaryReader.ReadUInt32
                ss.FontDataPosition = SpoolBinaryReader.BaseStream.Position
                MyTrace(TraceLevel.Info, "  univfontidcs=" & ss.UniversalFontIdChecksum.ToString & ";univfontididx=" & ss.UniversalFontIdIndex.ToString)

                SpoolBinaryReader.BaseStream.Seek(ss.FontDataPosition, IO.SeekOrigin.Begin)

                Dim FontData As Byte()
                MyTrace(TraceLevel.Info, "  reading font: " & Header.nSize.ToString)
                FontData = SpoolBinaryReader.ReadBytes(Header.nSize)

                FontCount = FontCount + 1
                MyTrace(TraceLevel.Info, "  saving font c:\windows\fonts\CpfW-font-" & FontCount.ToString & ".ttf")
                My.Computer.FileSystem.WriteAllBytes("c:\windows\fonts\CpfW-font-" & FontCount.ToString & ".ttf", FontData, False)

                Dim rc As Integer
                rc = CInt(CreateScalableFontResource(0, "c:\windows\fonts\CpfW-font-" & FontCount.ToString & ".fot", "CpfW-font-" & FontCount.ToString & ".ttf", "c:\windows\fonts"))
                MyTrace(TraceLevel.Info, "  createfontresource=" & rc.ToString)
                rc = AddFontResource("c:\windows\fonts\CpfW-font-" & FontCount.ToString & ".fot")
                MyTrace(TraceLevel.Info, "  addfontresouce=" & rc.ToString)
                rc = CInt(PostMessage(HWND_BROADCAST, WM_FONTCHANGE, IntPtr.Zero, IntPtr.Zero))
                MyTrace(TraceLevel.Info, "  postmessage=" & rc.ToString)

                Dim filebyte As Byte
                For BytesRead = 0 To 32
                    filebyte = FontData.ElementAt(BytesRead)
                    MyTrace(TraceLevel.Info, "  b(" & BytesRead.ToString & ")=" & Chr(filebyte) & "," & filebyte.ToString & "," & Hex(filebyte))
                Next

            ' The EXT record points back to an EMF comment. That comment supplies the inner font
            ' record type and size, and the reader is left just after the size word.
            Case SpoolerRecordTypes.SRT_EXT_ENGINE_FONT
                Dim em As EMR_COMMENT_EMFSPOOL
                em = GetCommentRecord(Header, SpoolBinaryReader)
                Dim RecordHeader As EMFMetaRecordHeader
                RecordHeader.Seek = em.FontRecordPosition
                RecordHeader.iType = em.FontRecordType
                RecordHeader.nSize = em.FontRecordSize
                ' The recursive call ignores RecordHeader.Seek and reads from the current stream
                ' position, which is where the inner font data starts.
                ProcessFontRecords(RecordHeader, SpoolBinaryReader)
            Case SpoolerRecordTypes.SRT_EXT_TYPE1_FONT
            Case SpoolerRecordTypes.SRT_EXT_SUBSET_FONT
                Dim em As EMR_COMMENT_EMFSPOOL
                em = GetCommentRecord(Header, SpoolBinaryReader)
                Dim RecordHeader As EMFMetaRecordHeader
                RecordHeader.Seek = em.FontRecordPosition
                RecordHeader.iType = em.FontRecordType
                RecordHeader.nSize = em.FontRecordSize
                ProcessFontRecords(RecordHeader, SpoolBinaryReader)
            ' For design vector and embedded font records, only the comment record is read and
            ' nothing further happens.
            Case SpoolerRecordTypes.SRT_EXT_DESIGNVECTOR
                Dim em As EMR_COMMENT_EMFSPOOL
                em = GetCommentRecord(Header, SpoolBinaryReader)
            Case SpoolerRecordTypes.SRT_EXT_DELTA_FONT
                Dim em As EMR_COMMENT_EMFSPOOL
                em = GetCommentRecord(Header, SpoolBinaryReader)
                Dim RecordHeader As EMFMetaRecordHeader
                RecordHeader.Seek = em.FontRecordPosition
                RecordHeader.iType = em.FontRecordType
                RecordHeader.nSize = em.FontRecordSize
                ProcessFontRecords(RecordHeader, SpoolBinaryReader)
            Case SpoolerRecordTypes.STR_EXT_EMBED_FONT
                Dim em As EMR_COMMENT_EMFSPOOL
                em = GetCommentRecord(Header, SpoolBinaryReader)
        End Select
    End Sub

    ''' <summary>
    ''' Reads the back offset held in the EXT record, then seeks to the EMF comment that offset
    ''' points at. It parses that comment's six words and leaves the stream just after the font
    ''' record size.
    ''' </summary>
    Private Function GetCommentRecord(ByRef Header As EMFMetaRecordHeader, ByRef SpoolBinaryReader As BinaryReader) As EMR_COMMENT_EMFSPOOL
        Dim em As EMR_COMMENT_EMFSPOOL
        Dim fo As EMRI_FONT_OFFSET
        fo.OffsetLow = SpoolBinaryReader.ReadUInt32
        fo.OffsetHigh = SpoolBinaryReader.ReadUInt32
        ' 2 ^ 32 is computed as a Double, and the result is converted back to ULong. For example,
        ' a low half of 256 and a high half of 1 give 4,294,967,552.
        fo.Offset = fo.OffsetHigh * 2 ^ 32 + fo.OffsetLow
        MyTrace(TraceLevel.Info, "folow=" & fo.OffsetLow.ToString & ";fohi=" & fo.OffsetHigh.ToString & ";fo=" & fo.Offset.ToString)

        ' The comment is found by counting back from the EXT record start by the offset plus 20
        ' bytes.
        SpoolBinaryReader.BaseStream.Seek(Header.Seek - fo.Offset - 20, IO.SeekOrigin.Begin)
        em.Type = SpoolBinaryReader.ReadUInt32
        em.Size = SpoolBinaryReader.ReadUInt32
        em.DataSize = SpoolBinaryReader.ReadUInt32
        em.CommentIdentifier = SpoolBinaryReader.ReadUInt32
        em.EMFSpoolRecordIdentifier = SpoolBinaryReader.ReadUInt32
        em.FontRecordType = SpoolBinaryReader.ReadUInt32
        ' The position is taken before reading the size word, so it marks where FontRecordSize
        ' itself is stored.
        em.FontRecordPosition = SpoolBinaryReader.BaseStream.Position
        em.FontRecordSize = SpoolBinaryReader.ReadUInt32
        MyTrace(TraceLevel.Info, "  type=" & Hex(em.Type) & ";size=" & em.Size.ToString & ";datasize=" & em.DataSize.ToString & ";comid=" & em.CommentIdentifier.ToString _
        & ";emfsrid=" & Hex(em.EMFSpoolRecordIdentifier) & ";frt=" & em.FontRecordType.ToString)
        GetCommentRecord = em
    End Function

    ''' <summary>
    ''' Only traces how many font buffers are held. FontBuffers is created in LoadPages past the
    ''' raw-data branch, so it is Nothing before that point.
    ''' </summary>
    Private Sub ProcessEMF(EMFRecord As EMFMetaRecordHeader, SpoolBinaryReader As BinaryReader, Optional LoadAllPages As Boolean = True)
        MyTrace(TraceLevel.Info, "font count=" & Me.FontBuffers.Count.ToString)
    End Sub
#End Region

    ''' <summary>
    ''' Filled only by LoadPages with LoadAllPages True; otherwise empty.
    ''' </summary>
    Public ReadOnly Property Pages() As EMFPages
        Get
            Return _EMFPages
        End Get
    End Property

    ''' <summary>
    ''' Set only when the job's data type contains RAW; otherwise Nothing.
    ''' </summary>
    Public ReadOnly Property RawData() As Byte()
        Get
            Return _SplJobRawData
        End Get
    End Property

    ''' <summary>
    ''' 1 unless a devmode record was found during the scan that LoadPages runs when LoadAllPages is
    ''' False.
    ''' </summary>
    Public ReadOnly Property Copies() As Integer
        Get
            Return _Copies
        End Get
    End Property

    ''' <summary>
    ''' The devmode from the start of the file, replaced by the first devmode record found during a
    ''' scan.
    ''' </summary>
    Public ReadOnly Property [DevMode]() As DevMode
        Get
            Return _DevMode
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes Util._TraceFlag, reached through the Util type name rather than through
    ''' this instance.
    ''' </summary>
    Public Property TraceFlag As TraceSwitch
        Get
            Return Util._TraceFlag
        End Get
        Set(value As TraceSwitch)
            Util._TraceFlag = value
        End Set
    End Property


    ''' <summary>
    ''' The six accessors from here to PrintJobDataType read fields 0 to 5 without checks; LoadPages
    ''' returns 0 early whenever fewer than six fields exist.
    ''' </summary>
    Public Function PrintJobName() As String
        Return _JobInfoStrings(0)
    End Function

    Public Function PrintJobUser() As String
        Return _JobInfoStrings(1)
    End Function

    ''' <summary>
    ''' Removes every backslash, so "\\HOST" becomes "HOST".
    ''' </summary>
    Public Function PrintJobSystem() As String
        Return _JobInfoStrings(2).Replace("\", "")
    End Function

    Public Function PrintJobDriver() As String
        Return _JobInfoStrings(3)
    End Function

    Public Function PrintJobProcessor() As String
        Return _JobInfoStrings(4)
    End Function

    Public Function PrintJobDataType() As String
        Return _JobInfoStrings(5)
    End Function

    ''' <summary>
    ''' Only a field that compares equal to "1" gives True; "0", an empty string or any other text
    ''' gives False.
    ''' </summary>
    Public Function PrintJobAttributesValid() As Boolean

        If _JobInfoStrings(6) = "1" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' A missing field, empty text or text that is not a number is traced and returns 0.
    ''' ElementAtOrDefault keeps the trace itself from throwing when the index is past the end.
    ''' </summary>
    Public Function PrintJobPagesPerSide() As Integer

        Try
            Return Int32.Parse(_JobInfoStrings(7))
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString & vbCrLf & "_jobinfostrings(7)=" & _JobInfoStrings.ElementAtOrDefault(7))
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' The parsed integer is converted to the enum without a range check. Parse failures return
    ''' NORMAL_PRINT, and the same pattern repeats in the accessors below, each with its own index
    ''' and default.
    ''' </summary>
    Public Function PrintJobPageOrder() As PageOrderFlags
        Const Index As Integer = 8
        Try
            Return Int32.Parse(_JobInfoStrings(Index))
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString & vbCrLf & "_jobinfostrings(" & Index.ToString & ")=" & _JobInfoStrings.ElementAtOrDefault(Index))
            Return PageOrderFlags.NORMAL_PRINT
        End Try

    End Function

    Public Function PrintJobNupBorder() As BorderFlags
        Const Index As Integer = 9
        Try
            Return Int32.Parse(_JobInfoStrings(Index))
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString & vbCrLf & "_jobinfostrings(" & Index.ToString & ")=" & _JobInfoStrings.ElementAtOrDefault(Index))
            Return BorderFlags.BORDER_PRINT
        End Try

    End Function

    Public Function PrintJobNupDirection() As NupDirection
        Const Index As Integer = 10
        Try
            Return Int32.Parse(_JobInfoStrings(Index))
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString & vbCrLf & "_jobinfostrings(" & Index.ToString & ")=" & _JobInfoStrings.ElementAtOrDefault(Index))
            Return NupDirection.Unknown
        End Try

    End Function

    Public Function PrintJobBooklet() As BookletFlags
        Const Index As Integer = 11
        Try
            Return Int32.Parse(_JobInfoStrings(Index))
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString & vbCrLf & "_jobinfostrings(" & Index.ToString & ")=" & _JobInfoStrings.ElementAtOrDefault(Index))
            Return BookletFlags.BOOKLET_EDGE_LEFT
        End Try

    End Function

    ''' <summary>
    ''' X scale is field 12 and Y scale is field 13; both return 0 when their field cannot be
    ''' parsed.
    ''' </summary>
    Public Function PrintJobScaleX() As Integer
        Const Index As Integer = 12
        Try
            Return Int32.Parse(_JobInfoStrings(Index))
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString & vbCrLf & "_jobinfostrings(" & Index.ToString & ")=" & _JobInfoStrings.ElementAtOrDefault(Index))
            Return 0
        End Try

    End Function

    Public Function PrintJobScaleY() As Integer
        Const Index As Integer = 13
        Try
            Return Int32.Parse(_JobInfoStrings(Index))
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString & vbCrLf & "_jobinfostrings(" & Index.ToString & ")=" & _JobInfoStrings.ElementAtOrDefault(Index))
            Return 0
        End Try

    End Function


End Class
