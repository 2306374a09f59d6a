' Wraps the Windows spooler (winspool.drv) and GDI escape calls for a print service, with Option
' Compare Text making string = and Like comparisons in this file case-insensitive. PrinterInterOp
' creates and deletes printer queues and queries device capabilities such as duplex, orientation,
' collation, paper ids and names, media types and print rate. Each of those queries strips the
' port's trailing colon, calls DeviceCapabilities and treats -1 as failure. RawPrinterHelper sends
' printer-ready bytes as one RAW document: a file or string is copied into unmanaged memory and
' handed to SendBytesToPrinter, which opens, starts a document and page, writes, then ends and
' closes in reverse order. WriteEscapeToPrinter instead sends a length-prefixed buffer to a device
' context through ExtEscape.
Option Compare Text

Imports System.Runtime.InteropServices
Imports System.ComponentModel
Imports System.Security
Imports System.IO

''' <summary>
''' Groups spooler constants, capability indexes and declarations with shared helpers; the helpers
''' keep no state of their own between calls, only locals and unmanaged buffers freed before they
''' return.
''' </summary>
Public Class PrinterInterOp
#Region "Defines from Winspool.h"
    Public Const PRINTER_ACCESS_ADMINISTER As Integer = &H4
    Public Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000
    Public Const PRINTER_ACCESS_USE As Integer = &H8
    ''' <summary>
    ''' Combines the three rights into one mask: &amp;HF0000 Or &amp;H4 Or &amp;H8 gives
    ''' &amp;HF000C, which RemovePrinter requests so that the handle it opens may delete the queue.
    ''' </summary>
    Public Const PRINTER_ALL_ACCESS As Integer = (STANDARD_RIGHTS_REQUIRED Or _
                                PRINTER_ACCESS_ADMINISTER Or _
                                PRINTER_ACCESS_USE)

#End Region

    ''' <summary>
    ''' Capability indexes passed as DeviceCapabilities' Capability argument; the helpers below use
    ''' Duplex (7), Orientation (17), Collate (22), Papers (2), PaperNames (16), MediaTypeNames (34)
    ''' and PrintRatePpm (31). The enum is Integer while the parameter is Short, so each value is
    ''' narrowed at the call.
    ''' </summary>
    Public Enum DCIndex
        Fields = 1
        Papers = 2
        PaperSize = 3
        MinExtent = 4
        MaxExtent = 5
        Bins = 6
        Duplex = 7
        Size = 8
        Extra = 9
        Version = 10
        Driver = 11
        BinNames = 12
        EnumResolutions = 13
        FileDependencies = 14
        TrueType = 15
        PaperNames = 16
        Orientation = 17
        Copies = 18
        BinAdjust = 19
        EmfCompliant = 20
        DataTypeProduced = 21
        Collate = 22
        Nanufacturer = 23 ' winver >= 0x0400
        Nodel = 24        ' winver >= 0x0400
        Personality = 25        ' winver >= 0x0400
        PrintRate = 26        ' winver >= 0x0400
        PrintRateUnit = 27        ' winver >= 0x0400
        PrinterMemory = 28        ' winver >= 0x0400
        MediaReady = 29        ' winver >= 0x0400
        Staple = 30        ' winver >= 0x0400
        PrintRatePpm = 31        ' winver >= 0x0400
        ColorDevice = 32        ' winver >= 0x0400
        Nup = 33        ' winver >= 0x0400
        MediaTypeNames = 34
        MediaTypes = 35
    End Enum
#Region "  API-declarations "

    ''' <summary>
    ''' Declared Auto, so the name strings marshal in the platform's character set and the matching
    ''' A or W entry point is bound; a VB Declare also sets the last-error flag, so
    ''' Marshal.GetLastWin32Error is meaningful afterwards. With a null lpBuffer it returns how many
    ''' items a capability has, with a buffer it fills it, and -1 signals failure; DevMode
    ''' IntPtr.Zero asks for the driver's defaults.
    ''' </summary>
    Public Declare Auto Function DeviceCapabilities Lib _
                                        "winspool.drv" (ByVal PrinterName As String, _
                                                        ByVal PortName As String, _
                                                        ByVal Capability As Short, _
                                                        ByVal lpBuffer As IntPtr, _
                                                        ByVal DevMode As IntPtr) As Integer

    ''' <summary>
    ''' Managed mirror of the spooler's level-2 printer record. Field order and types must match the
    ''' native layout, because the constructor fills the object straight from unmanaged memory with
    ''' PtrToStructure and AddPrinter passes it to the spooler as a pointer; being a class, it
    ''' marshals by reference without ByRef.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto), SuppressUnmanagedCodeSecurity()> _
    Public Class PRINTER_INFO_2
        <MarshalAs(UnmanagedType.LPTStr)> Public pServerName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public pPrinterName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public pShareName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public pPortName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public pDriverName As String
        <MarshalAs(UnmanagedType.LPTStr)> Public pComment As String
        <MarshalAs(UnmanagedType.LPTStr)> Public pLocation As String
        ''' <summary>
        ''' Kept as raw pointers, not copied into managed memory; they point into the GetPrinter
        ''' buffer that the constructor frees before returning, so they are not for dereferencing
        ''' afterwards.
        ''' </summary>
        <MarshalAs(UnmanagedType.SysUInt)> Public pDevMode As IntPtr
        <MarshalAs(UnmanagedType.LPTStr)> Public pSepFile As String
        <MarshalAs(UnmanagedType.LPTStr)> Public pPrintProcessor As String
        <MarshalAs(UnmanagedType.LPTStr)> Public pDatatype As String
        <MarshalAs(UnmanagedType.LPTStr)> Public pParameters As String
        <MarshalAs(UnmanagedType.SysUInt)> Public pSecurityDescriptor As IntPtr
        Public Attributes As UInteger
        Public Priority As UInteger
        Public DefaultPriority As UInteger
        Public StartTime As UInteger
        Public UntilTime As UInteger
        Public Status As UInteger
        Public cJobs As UInteger
        Public AveragePPM As UInteger

        ''' <summary>
        ''' Reads level 2 for an already open handle with the two-call pattern: a one-byte buffer
        ''' makes GetPrinter fail and report the needed byte count in Size, then a buffer of that
        ''' size is filled and copied into this object. The string fields become managed copies
        ''' before the buffer is freed. A reported size of 0, or a failing second call, throws
        ''' Win32Exception carrying the spooler's error.
        ''' </summary>
        Public Sub New(ByVal hPrinter As IntPtr)
            Dim Size As Integer = 0
            'First get size:
            Dim buffer As IntPtr = Marshal.AllocHGlobal(1)
            If Not GetPrinter(hPrinter, 2, buffer, 1, Size) Then
                If Size > 0 Then
                    Marshal.FreeHGlobal(buffer)
                    buffer = Marshal.AllocHGlobal(Size)
                    If GetPrinter(hPrinter, 2, buffer, Size, Size) Then
                        Marshal.PtrToStructure(buffer, Me)
                        ' A null server name is replaced by an empty string so callers can use the
                        ' field without a Nothing check.
                        If pServerName Is Nothing Then
                            pServerName = ""
                        End If
                    Else
                        ' The error is taken before the buffer is freed, so neither is lost.
                        Dim ex As New Win32Exception
                        Marshal.FreeHGlobal(buffer)
                        Throw ex
                    End If
                    Marshal.FreeHGlobal(buffer)
                Else
                    Dim ex As New Win32Exception
                    Marshal.FreeHGlobal(buffer)
                    Throw ex
                End If
            Else
                Throw New Win32Exception
            End If
        End Sub

        ''' <summary>
        ''' Leaves every field at its default so AddPrinter can set only the four it needs; the
        ''' strings it leaves unset marshal as null pointers.
        ''' </summary>
        Public Sub New()

        End Sub
    End Class
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure PORT_INFO_1
        Public pPortName As String
    End Structure

    ''' <summary>
    ''' Passed to OpenPrinter and ResetPrinter; a null pDataType and a zero pDevMode leave those to
    ''' the printer's defaults, so RemovePrinter sets only permissions.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)> _
    Public Structure PrinterDefaults
        Public pDataType As String
        Public pDevMode As IntPtr
        Public permissions As Integer
    End Structure

    Public Declare Auto Function AddPortEx Lib "winspool.drv" (ByVal pName As String, ByVal pLevel As Integer, ByRef lpBuffer As PORT_INFO_1, ByVal pMonitorName As String) As Integer
    Public Declare Auto Function DeletePort Lib "winspool.drv" (ByVal pName As String, ByVal pLevel As Integer, ByVal pMonitorName As String) As Integer
    Public Declare Auto Function OpenPrinter Lib "winspool.drv" (ByVal pPrinterName As String, ByRef phPrinter As IntPtr, ByRef pDefault As PrinterDefaults) As Integer
    Public Declare Auto Function ResetPrinter Lib "winspool.drv" (ByVal phPrinter As IntPtr, ByRef pDefault As PrinterDefaults) As Integer

    Public Declare Function DeletePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Integer
    Public Declare Function ClosePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Integer
    ''' <summary>
    ''' Private so outside callers reach the spooler only through the shared AddPrinter below, which
    ''' overloads this name; a nonzero return is the new printer's handle and 0 means failure.
    ''' </summary>
    Private Declare Auto Function AddPrinter Lib "winspool.drv" (ByVal pServerName As String, ByVal Level As Integer, ByVal pPrinter As PRINTER_INFO_2) As Integer
    Public Declare Auto Function GetPrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr, ByVal Level As Integer, ByVal pPrinter As IntPtr, ByVal cbBuf As Integer, ByRef pcbNeeded As Integer) As Integer

#End Region

    ''' <summary>
    ''' Fills a level-2 record with name, port, driver and print processor, asks the spooler to
    ''' create the queue and reports the outcome in a message box. On failure the last Win32 error
    ''' is mapped by its offset from 1796: for example 1797 gives case 1, an unknown driver, and
    ''' 1802 gives case 6, a name that already exists; any other code is shown as a number.
    ''' </summary>
    Public Shared Function AddPrinter(ByVal psPrinterName As String, ByVal psPortName As String, ByVal psDriverName As String, ByVal psPrintProcessor As String) As IntPtr
        Dim aPrinter As New PRINTER_INFO_2
        Dim r As Integer, hprinter As Integer
        'Create Structure that will contain the Info about the Printerdriver:
        With aPrinter
            .pPrinterName = psPrinterName
            .pPortName = psPortName
            .pDriverName = psDriverName
            .pPrintProcessor = psPrintProcessor
        End With
        ' Resolves to the private Declare because the arguments match its (String, Integer,
        ' PRINTER_INFO_2) signature rather than this function's four strings.
        hprinter = PrinterInterOp.AddPrinter("", 2, aPrinter)
        If hprinter = 0 Then
            r = System.Runtime.InteropServices.Marshal.GetLastWin32Error
            Select Case r - 1796
                Case 0
                    MsgBox("The specified port is unknown")
                Case 1
                    MsgBox("Printer driver is unknown or not loaded")
                Case 2
                    MsgBox("The print processor is unknown")
                Case 5
                    MsgBox("Printer name is invalid")
                Case 6
                    MsgBox("Printer name already exists")
                Case Else
                    MsgBox("An error occured. Errorcode: " & r)
            End Select
        Else
            MsgBox("Printer was created successfully")
        End If
        PrinterInterOp.ClosePrinter(hprinter)
        Return hprinter
    End Function
    ''' <summary>
    ''' Opens the queue with full access and deletes it, returning 0 on success and otherwise the
    ''' Win32 error read through Err.LastDllError, which holds a value because Declare sets the last
    ''' error. The handle is closed whether or not the delete worked.
    ''' </summary>
    Public Shared Function RemovePrinter(ByVal PrinterName As String) As Integer
        Dim h As IntPtr
        Dim dr As Integer
        Dim proptr As PrinterDefaults = Nothing
        proptr.permissions = PrinterInterOp.PRINTER_ALL_ACCESS

        If PrinterInterOp.OpenPrinter(PrinterName, h, proptr) Then
            'Remove the printer:
            If h <> 0 Then
                If PrinterInterOp.DeletePrinter(h) Then
                    dr = 0
                Else
                    If Tracing Then
                        MyTrace(TraceLevel.Info, "deletefailed", 0)
                    End If
                    dr = Err.LastDllError
                End If
            End If
            'Close this handle afterwards:
            PrinterInterOp.ClosePrinter(h)
        Else
            If Tracing Then
                MyTrace(TraceLevel.Info, "openfailed", 0)
            End If
            dr = Err.LastDllError
        End If
        RemovePrinter = dr
    End Function
    ''' <summary>
    ''' Asks the driver whether the printer prints on both sides. The Boolean result says whether
    ''' the query itself worked and Duplex carries the answer: -1 gives False and False, 0 gives
    ''' True with Duplex False, and any other value gives True with Duplex True.
    ''' </summary>
    Public Shared Function GetDCDuplex(ByVal PrinterName As String, ByVal PortName As String, ByRef Duplex As Boolean) As Boolean
        Dim nDuplex As Integer

        If Tracing Then
            MyTrace(TraceLevel.Info, PrinterName & "/" & PortName, 0)
        End If
        ' A port such as "LPT1:" becomes "LPT1" before the query; only one trailing colon is
        ' removed, and PortName must not be Nothing or EndsWith throws.
        If PortName.EndsWith(":") Then
            PortName = PortName.Remove(PortName.Length - 1, 1)
        End If

        nDuplex = DeviceCapabilities(PrinterName, PortName, DCIndex.Duplex, IntPtr.Zero, IntPtr.Zero)

        If nDuplex = -1 Then
            If Tracing Then
                MyTrace(TraceLevel.Info, "  result=" & nDuplex.ToString & ";" & Util.Win32ErrorText(Marshal.GetLastWin32Error), 0)
            End If
            Duplex = False
            GetDCDuplex = False
        Else
            If nDuplex = 0 Then
                Duplex = False
            Else
                Duplex = True
            End If

            GetDCDuplex = True
        End If

    End Function
    ''' <summary>
    ''' Same pattern as GetDCDuplex with the orientation index: DeviceCapabilities returns 0 when
    ''' landscape is not supported and a rotation angle otherwise, so any nonzero result sets
    ''' LandscapeAvailable.
    ''' </summary>
    Public Shared Function GetDCOrientation(ByVal PrinterName As String, ByVal PortName As String, ByRef LandscapeAvailable As Boolean) As Boolean
        Dim nOrientation As Integer

        If Tracing Then
            MyTrace(TraceLevel.Info, PrinterName & "/" & PortName, 0)
        End If
        If PortName.EndsWith(":") Then
            PortName = PortName.Remove(PortName.Length - 1, 1)
        End If

        nOrientation = DeviceCapabilities(PrinterName, PortName, DCIndex.Orientation, IntPtr.Zero, IntPtr.Zero)

        If nOrientation = -1 Then
            If Tracing Then
                MyTrace(TraceLevel.Info, "  result=" & nOrientation.ToString & ";" & Util.Win32ErrorText(Marshal.GetLastWin32Error), 0)
            End If
            LandscapeAvailable = False
            GetDCOrientation = False
        Else
            If nOrientation = 0 Then
                LandscapeAvailable = False
            Else
                LandscapeAvailable = True
            End If

            GetDCOrientation = True
        End If

    End Function
    ''' <summary>
    ''' Same pattern for collation: a nonzero result means the device can collate copies, and a -1
    ''' failure also leaves CollationAvailable False.
    ''' </summary>
    Public Shared Function GetDCCollation(ByVal PrinterName As String, ByVal PortName As String, ByRef CollationAvailable As Boolean) As Boolean
        Dim nCollate As Integer

        If Tracing Then
            MyTrace(TraceLevel.Info, PrinterName & "/" & PortName, 0)
        End If
        If PortName.EndsWith(":") Then
            PortName = PortName.Remove(PortName.Length - 1, 1)
        End If

        nCollate = DeviceCapabilities(PrinterName, PortName, DCIndex.Collate, IntPtr.Zero, IntPtr.Zero)

        If nCollate = -1 Then
            If Tracing Then
                MyTrace(TraceLevel.Info, "  result=" & nCollate.ToString & ";" & Util.Win32ErrorText(Marshal.GetLastWin32Error), 0)
            End If
            CollationAvailable = False
            GetDCCollation = False
        Else
            If nCollate = 0 Then
                CollationAvailable = False
            Else
                CollationAvailable = True
            End If

            GetDCCollation = True
        End If

    End Function
    ''' <summary>
    ''' Two calls: with a null buffer DeviceCapabilities returns the number of paper ids, then a
    ''' buffer of two bytes per id is filled and each 16-bit id is read at offset i*2. For example 5
    ''' papers give a 10-byte buffer read at offsets 0, 2, 4, 6 and 8. A count of 0 yields an empty
    ''' array; on failure PaperIds is left untouched and False is returned.
    ''' </summary>
    Public Shared Function GetDCPaperIds(ByVal PrinterName As String, ByVal PortName As String, ByRef PaperIds() As Short) As Boolean
        Dim nPapers As Integer, i As Integer, nResult As Integer
        Dim lp As IntPtr = New IntPtr(0)

        If Tracing Then
            MyTrace(TraceLevel.Info, PrinterName & "/" & PortName, 0)
        End If

        If PortName.EndsWith(":") Then
            PortName = PortName.Remove(PortName.Length - 1, 1)
        End If
        'Get the buffersize:
        nResult = DeviceCapabilities(PrinterName, PortName, DCIndex.Papers, lp, IntPtr.Zero)
        If nResult = -1 Then
            If Tracing Then
                MyTrace(TraceLevel.Info, "  size result=" + nResult.ToString + ";" + Util.Win32ErrorText(Marshal.GetLastWin32Error), 0)
            End If
            GetDCPaperIds = False
            Exit Function
        Else
            nPapers = nResult
            ' working with Type short from 16 bit
            lp = Marshal.AllocCoTaskMem(nPapers * 2)
            nResult = DeviceCapabilities(PrinterName, PortName, DCIndex.Papers, lp, IntPtr.Zero)
            If nResult = -1 Then
                If Tracing Then
                    MyTrace(TraceLevel.Info, "  result=" + nResult.ToString + ";" + Util.Win32ErrorText(Marshal.GetLastWin32Error), 0)
                End If
                Marshal.FreeCoTaskMem(lp)
                GetDCPaperIds = False
                Exit Function
            End If

            ReDim PaperIds(nPapers - 1)

            ' Visual Basic .NET can't use Marshal.PtrToStructure in 
            ' this way so need to read bytes from unmanaged array.

            For i = 0 To nPapers - 1

                PaperIds(i) = Marshal.ReadInt16(lp, i * 2)
            Next i
            Marshal.FreeCoTaskMem(lp)
        End If

        Return True
    End Function
    ''' <summary>
    ''' Takes one paper size from the DEVMODE that Util.GetWindowsPrinterDevMode returns rather than
    ''' from DeviceCapabilities, so no port name is needed and the result is a single id, not a
    ''' list.
    ''' </summary>
    Public Shared Function GetDCDefaultPaperId(ByVal PrinterName As String) As Short
        If Tracing Then
            MyTrace(TraceLevel.Info, PrinterName, 0)
        End If

        Return Util.GetWindowsPrinterDevMode(PrinterName).dmPaperSize

    End Function
    ''' <summary>
    ''' Paper names come back in fixed slots of 64 two-byte characters, so the buffer is count*128
    ''' bytes and name i starts at byte i*128; PtrToStringUni stops at each name's terminating null.
    ''' Reading them as UTF-16 relies on the Auto declaration binding the wide entry point.
    ''' </summary>
    Public Shared Function GetDCPaperNames(ByVal PrinterName As String, ByVal PortName As String, ByRef PaperNames() As String) As Boolean
        Dim nPapers As Integer, i As Integer, ptr As IntPtr, lp As IntPtr = New IntPtr(0)
        Dim nResult As Integer

        If Tracing Then
            MyTrace(TraceLevel.Info, PrinterName & "/" & PortName, 0)
        End If


        If PortName.EndsWith(":") Then
            PortName = PortName.Remove(PortName.Length - 1, 1)
        End If
        'Get the buffersize:
        nResult = DeviceCapabilities(PrinterName, PortName, DCIndex.PaperNames, lp, IntPtr.Zero)
        If nResult = -1 Then
            If Tracing Then
                MyTrace(TraceLevel.Info, "  size result=" + nResult.ToString + ";" + Util.Win32ErrorText(Marshal.GetLastWin32Error), 0)
            End If
            Return False
        Else
            nPapers = nResult
            lp = Marshal.AllocCoTaskMem(nPapers * 128)
            nResult = DeviceCapabilities(PrinterName, PortName, DCIndex.PaperNames, lp, IntPtr.Zero)
            If nResult = -1 Then
                If Tracing Then
                    MyTrace(TraceLevel.Info, "  result=" + nResult.ToString + ";" + Util.Win32ErrorText(Marshal.GetLastWin32Error), 0)
                End If
                Marshal.FreeCoTaskMem(lp)
                Return False
            End If
            ReDim PaperNames(nPapers - 1)
            ptr = lp

            ' Visual Basic .NET can't use Marshal.PtrToStructure in 
            ' this way so need to read bytes from unmanaged array.

            For i = 0 To nPapers - 1

                ' ToInt64 keeps the address arithmetic correct in 64-bit processes, where a
                ' pointer does not fit an Integer.
                PaperNames(i) = Marshal.PtrToStringUni(New IntPtr(ptr.ToInt64 + (i * 128)))
            Next i
            Marshal.FreeCoTaskMem(lp)
            Return True

        End If

    End Function
    ''' <summary>
    ''' Same two-call, 128-byte-slot reading as GetDCPaperNames but for media type names; names land
    ''' in MediaNames in the driver's order, and a failure of either call returns False with the
    ''' array untouched.
    ''' </summary>
    Public Shared Function GetDCMediaTypeNames(ByVal PrinterName As String, ByVal PortName As String, ByRef MediaNames() As String) As Boolean
        Dim nPapers As Integer, i As Integer, ptr As IntPtr, lp As IntPtr = New IntPtr(0)
        Dim nResult As Integer

        If Tracing Then
            MyTrace(TraceLevel.Info, PrinterName & "/" & PortName, 0)
        End If

        If PortName.EndsWith(":") Then
            PortName = PortName.Remove(PortName.Length - 1, 1)
        End If

        'Get the buffersize:
        nResult = DeviceCapabilities(PrinterName, PortName, DCIndex.MediaTypeNames, lp, IntPtr.Zero)

        If (nResult = -1) Then
            If Tracing Then
                MyTrace(TraceLevel.Info, "  size result=" + nResult.ToString + ";" + Util.Win32ErrorText(Marshal.GetLastWin32Error), 0)
            End If
            Return False
        Else
            nPapers = nResult
            ' nPapers * 128 ?? Don't know if that's the correct buffersize, but it works
            lp = Marshal.AllocCoTaskMem(nPapers * 128)

            nResult = DeviceCapabilities(PrinterName, PortName, DCIndex.MediaTypeNames, lp, IntPtr.Zero)
            If nResult = -1 Then
                If Tracing Then
                    MyTrace(TraceLevel.Info, "  result=" + nResult.ToString + ";" + Util.Win32ErrorText(Marshal.GetLastWin32Error), 0)
                End If
                Marshal.FreeCoTaskMem(lp)
                Return False
            End If

            ReDim MediaNames(nPapers - 1)

            ptr = lp

            ' Visual Basic .NET can't use Marshal.PtrToStructure in 
            ' this way so need to read bytes from unmanaged array.

            For i = 0 To nPapers - 1

                MediaNames(i) = Marshal.PtrToStringUni(New IntPtr(ptr.ToInt64 + (i * 128)))
            Next i
            Marshal.FreeCoTaskMem(lp)
            Return True

        End If

    End Function
    ''' <summary>
    ''' Returns the pages-per-minute rate through PPM; unlike the Boolean capability queries, PPM
    ''' keeps its incoming value when the call fails.
    ''' </summary>
    Public Shared Function GetDCPrintRatePPM(ByVal PrinterName As String, ByVal PortName As String, ByRef PPM As Integer) As Boolean
        Dim value As Integer

        If Tracing Then
            MyTrace(TraceLevel.Info, PrinterName & "/" & PortName, 0)
        End If

        If PortName.EndsWith(":") Then
            PortName = PortName.Remove(PortName.Length - 1, 1)
        End If

        value = PrinterInterOp.DeviceCapabilities(PrinterName, PortName, DCIndex.PrintRatePpm, IntPtr.Zero, IntPtr.Zero)

        If value = -1 Then
            If Tracing Then
                MyTrace(TraceLevel.Info, "  result=" + value.ToString + ";" + Util.Win32ErrorText(Marshal.GetLastWin32Error), 0)
            End If
            Return False
        Else
            PPM = value
        End If
        Return True
    End Function
End Class

''' <summary>
''' Sends printer-ready data straight to a queue without rendering; the ANSI spooler entry points
''' are bound by exact name, so the document record below uses single-byte strings.
''' </summary>
Friend Class RawPrinterHelper
    ' Structure and API declarions:
    <StructLayout(LayoutKind.Sequential)> _
    Public Class DOCINFOA
        ''' <summary>
        ''' Fields must stay in this order to match the native record StartDocPrinter reads at level
        ''' 1; pOutputFile is left Nothing, which sends the job to the printer rather than to a
        ''' file.
        ''' </summary>
        <MarshalAs(UnmanagedType.LPStr)> Public pDocName As String
        <MarshalAs(UnmanagedType.LPStr)> Public pOutputFile As String
        <MarshalAs(UnmanagedType.LPStr)> Public pDataType As String
    End Class
    ''' <summary>
    ''' Binds OpenPrinterA directly, so the printer name is converted to the ANSI code page; callers
    ''' here pass pd as IntPtr.Zero, which opens with default settings.
    ''' </summary>
    <DllImport("winspool.Drv", EntryPoint:="OpenPrinterA", _
    SetLastError:=True, CharSet:=CharSet.Ansi, _
    ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
        Public Shared Function OpenPrinter(<MarshalAs(UnmanagedType.LPStr)> ByVal szPrinter As String, _
    ByRef hPrinter As IntPtr, ByVal pd As IntPtr) As Boolean
    End Function
    <DllImport("winspool.Drv", EntryPoint:="ClosePrinter", _
    SetLastError:=True, _
    ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function ClosePrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function


    ''' <summary>
    ''' LPStruct with In passes the DOCINFOA by pointer as one-way input; level 1 is the only level
    ''' used here.
    ''' </summary>
    <DllImport("winspool.Drv", EntryPoint:="StartDocPrinterA", _
    SetLastError:=True, CharSet:=CharSet.Ansi, _
    ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function StartDocPrinter(ByVal hPrinter As IntPtr, _
    ByVal level As Int32, <[In](), MarshalAs(UnmanagedType.LPStruct)> _
    ByVal di As DOCINFOA) As Boolean
    End Function
    <DllImport("winspool.Drv", EntryPoint:="EndDocPrinter", _
    SetLastError:=True, _
    ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function EndDocPrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function
    <DllImport("winspool.Drv", EntryPoint:="StartPagePrinter", _
    SetLastError:=True, _
    ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function StartPagePrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function
    <DllImport("winspool.Drv", EntryPoint:="EndPagePrinter", _
    SetLastError:=True, _
    ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function EndPagePrinter(ByVal hPrinter As IntPtr) As Boolean
    End Function
    ''' <summary>
    ''' SendBytesToPrinter checks the Boolean result; dwWritten reports how many bytes the spooler
    ''' accepted.
    ''' </summary>
    <DllImport("winspool.Drv", EntryPoint:="WritePrinter", _
    SetLastError:=True, _
    ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function WritePrinter(ByVal hPrinter As IntPtr, _
    ByVal pBytes As IntPtr, ByVal dwCount As Int32, _
    ByRef dwWritten As Int32) _
    As Boolean
    End Function
    <DllImport("gdi32.Dll", EntryPoint:="Escape", _
    SetLastError:=True, _
    ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function Escape(ByVal hPrinterDC As IntPtr, ByVal dwEscape As Integer, ByVal dwCount As Integer, _
                                  ByVal pInBytes As IntPtr, ByRef pOutBytes As IntPtr) As Integer
    End Function
    ''' <summary>
    ''' Sends driver-specific data to a device context; WriteEscapeToPrinter passes an output count
    ''' of 0 and treats a result above zero as success.
    ''' </summary>
    <DllImport("gdi32.Dll", EntryPoint:="ExtEscape", _
    SetLastError:=True, _
    ExactSpelling:=True, _
    CallingConvention:=CallingConvention.StdCall)> _
    Public Shared Function ExtEscape(ByVal hPrinterDC As IntPtr, ByVal dwEscape As Integer, ByVal dwInCount As Integer, _
                                     ByVal pInBytes As IntPtr, ByVal dwOutCount As Integer, ByRef pOutBytes As IntPtr) As Integer
    End Function
    ' SendBytesToPrinter()
    ' When the function is given a printer name and an unmanaged array of 
    ' bytes, the function sends those bytes to the print queue.
    Public Shared Function SendBytesToPrinter(ByVal szPrinterName As String, ByVal szDocName As String, ByVal pBytes As IntPtr, ByVal dwCount As Int32) As Int32
        ' Returns 0 when the write went through and otherwise a Win32 error code. Steps nest so
        ' each opened stage is closed in reverse order: a page is ended only if it was started,
        ' the document only if it was started, and the handle only if the open succeeded.
        Dim hPrinter As IntPtr = New IntPtr(0), _
            di As New DOCINFOA(), dwError As Integer = 0, dwWritten As Int32 = 0
        Dim ok As Boolean = False
        ' Open the printer.
        di.pDocName = szDocName
        ' RAW tells the spooler the bytes are already in the printer's own language, so they are
        ' passed through unchanged.
        di.pDataType = "RAW"
        If Tracing Then
            MyTrace(TraceLevel.Info, dwCount.ToString, 0)
        End If
        ' Normalize applies Unicode form C before the ANSI conversion, so composed and decomposed
        ' spellings of an accented name reach the spooler the same way.
        If OpenPrinter(szPrinterName.Normalize(), hPrinter, IntPtr.Zero) Then
            ' Start a document.
            If StartDocPrinter(hPrinter, 1, di) Then
                ' Start a page.
                If StartPagePrinter(hPrinter) Then
                    ' Write your printer-specific bytes to the printer.
                    ok = WritePrinter(hPrinter, pBytes, dwCount, dwWritten)
                    ' A failure's error is read at once, before the calls below overwrite it.
                    If Not ok Then dwError = Marshal.GetLastWin32Error()
                    EndPagePrinter(hPrinter)
                Else
                    dwError = Marshal.GetLastWin32Error()
                End If
                EndDocPrinter(hPrinter)
            Else
                dwError = Marshal.GetLastWin32Error()
            End If
            ClosePrinter(hPrinter)
        End If
        ' If you did not succeed, GetLastError may give more information
        ' about why not. Only the open is left to read here: the later steps read theirs above.
        If Not ok And dwError = 0 Then
            dwError = Marshal.GetLastWin32Error()
        End If
        If Tracing Then
            MyTrace(TraceLevel.Info, "status=" & dwError.ToString, 0)
        End If
        Return dwError

    End Function ' SendBytesToPrinter()

    ' SendFileToPrinter()
    ' When the function is given a file name and a printer name, 
    ' the function reads the contents of the file and sends the
    ' contents to the printer.
    ' Presumes that the file contains printer-ready data.
    ' Shows how to use the SendBytesToPrinter function.
    Public Shared Function SendFileToPrinter(ByVal szPrinterName As String, ByVal szDocName As String, ByVal szFileName As String) As Int32
        ' Open the file.
        Dim fs As New FileStream(szFileName, FileMode.Open, FileAccess.Read)
        ' Create a BinaryReader on the file.
        Dim br As New BinaryReader(fs)
        ' Dim an array of bytes large enough to hold the file's contents.
        Dim bytes(fs.Length - 1) As Byte
        ' Holds SendBytesToPrinter's Win32 code despite its name: 0 means the file's bytes were
        ' written.
        Dim bSuccess As Integer
        Dim lpData As IntPtr = New IntPtr(0)

        ' Your unmanaged pointer.
        ' Read the contents of the file into the array.
        If Tracing Then
            MyTrace(TraceLevel.Info, szPrinterName & ";" & szDocName & ";" & szFileName, 0)

        End If

        ' Convert.ToInt32 throws OverflowException for files longer than Int32.MaxValue bytes,
        ' before any unmanaged memory is taken; smaller files are read whole into memory.
        Dim nLength As Integer = System.Convert.ToInt32(fs.Length)
        ' Read the contents of the file into the array bytes
        bytes = br.ReadBytes(nLength)

        ' The file is copied once more into unmanaged memory because WritePrinter takes a pointer;
        ' it is freed right after the send returns.
        lpData = Marshal.AllocCoTaskMem(nLength)

        ' Copy the managed byte array into the unmanaged array.
        Marshal.Copy(bytes, 0, lpData, nLength)

        ' Send the unmanaged bytes to the printer.
        bSuccess = SendBytesToPrinter(szPrinterName, szDocName, lpData, nLength)
        ' Free the unmanaged memory that you allocated earlier.
        Marshal.FreeCoTaskMem(lpData)
        fs.Close()
        br.Close()
        Return bSuccess
    End Function ' SendFileToPrinter()
  
    ' When the function is given a string and a printer name,
    ' the function sends the string to the printer as raw bytes.
    Public Shared Function SendStringToPrinter(ByVal szPrinterName As String, ByVal szDocname As String, ByVal szString As String) As Boolean
        Dim pBytes As IntPtr
        ' The count leaves out the terminating null that StringToCoTaskMemAnsi appends, so only
        ' the text's own bytes reach the printer.
        Dim dwCount As Int32
        ' How many bytes does the string take in the ANSI code page that the copy below uses?
        dwCount = System.Text.Encoding.Default.GetByteCount(szString)
        ' Assume that the printer is expecting ANSI text, and then convert
        ' the string to ANSI text.
        pBytes = Marshal.StringToCoTaskMemAnsi(szString)
        ' Send the converted ANSI string to the printer.
        Dim dwError As Int32 = SendBytesToPrinter(szPrinterName, szDocname, pBytes, dwCount)
        Marshal.FreeCoTaskMem(pBytes)

        ' True only when SendBytesToPrinter reports 0, that is, the data was written.
        Return dwError = 0
    End Function 'SendStringToPrinter

    ''' <summary>
    ''' Sends Data to a device context in one ExtEscape call with escape code 19. The buffer is a
    ''' two-byte length, the ASCII bytes and one spare zero: for "AB" it is {2, 0, 65, 66, 0} and
    ''' iLen is 5. Characters outside ASCII become '?', so each still takes one byte and the prefix
    ''' matches the text.
    ''' </summary>
    Public Shared Function WriteEscapeToPrinter(ByVal PrinterHDC As IntPtr, ByVal Data As String) As Boolean

        ' An upper bound of Length + 2 gives Length + 3 bytes, because Visual Basic array bounds
        ' are inclusive.
        Dim bytData As Byte() = New Byte(Data.Length + 2) {}

        Dim iLen As Integer, bytFormatted() As Byte
        Dim lpData As IntPtr = New IntPtr(0)
        Dim lReturn As Integer, lpPrev As IntPtr
        Dim strBits() As String
        If Tracing Then
            MyTrace(TraceLevel.Info, Data, 0)
        End If
        'Get the data to the correct format:
        ' The length prefix is a little-endian WORD: low byte first, then high byte.
        bytData(0) = CByte(Data.Length And &HFF)
        ' For a length of 300 the prefix bytes are &H2C then &H01.
        bytData(1) = CByte((Data.Length >> 8) And &HFF)
        bytFormatted = System.Text.Encoding.ASCII.GetBytes(Data)
        bytFormatted.CopyTo(bytData, 2)

        iLen = bytData.Length
        ' Your unmanaged pointer.
        lpData = Marshal.AllocCoTaskMem(iLen)
        Marshal.Copy(bytData, 0, lpData, iLen)


        lpPrev = IntPtr.Zero
        ' With an output count of 0 nothing is written back; lpPrev is passed ByRef only to fit
        ' the declaration.
        lReturn = ExtEscape(PrinterHDC, 19, iLen, lpData, 0, lpPrev)
        ReDim strBits(0 To 4)
        strBits(0) = "WriteEscapeToPrinter result="
        strBits(1) = lReturn.ToString
        strBits(2) = "("
        strBits(3) = Hex(lReturn)
        strBits(4) = ")"
        ' Logged at Error level whether or not Tracing is on, so every escape result is recorded.
        MyTrace(TraceLevel.Error, String.Concat(strBits), 0)
        Marshal.FreeCoTaskMem(lpData)
        ' ExtEscape returns a positive value on success, 0 when the escape is not supported and a
        ' negative value on error, so only results above zero count as success.
        If lReturn > 0 Then
            Return True
        End If
        Return False

    End Function

End Class
