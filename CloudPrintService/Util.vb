Option Compare Text

Imports System.IO
Imports System.Net
Imports System.Net.NetworkInformation
Imports System.Net.Security
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading

''' <summary>
''' The routines both programs use. This one file is compiled into the service and, linked from
''' its project, into the controller, so both encrypt with the same key (Main._s), write their
''' trace files the same way and talk to the same web services. Each program keeps the rest of the
''' module in its own Partial Module Util. Members here use only what both Main modules declare
''' (_s, LicenseCode, SystemRegistryKey, WebServicesUrl1/2, UserAgent, UpdateSeq, ErrorReporting,
''' DisableErrorReporting, StartUpTime, LastErrorReportTime, FileDirectory, LogErrorsToDisk,
''' LogHeader, LogDelimiter); the controller also compiles the service's PrinterInterOp.vb, hence
''' Win32ErrorText and GetWindowsPrinterDevMode here.
''' </summary>
Partial Module Util

    Public TraceFlag As New TraceSwitch("TraceFlag", "", 0)
    Private _Tracing As Boolean
    Private TraceListener As TextWriterTraceListener
    Private ReadOnly TraceLock As New Object
    Public MyAssembly As Reflection.Assembly = Reflection.Assembly.GetExecutingAssembly()

    ''' <summary>
    ''' Tested before each Info trace call; the controller sets it, the service reads it.
    ''' </summary>
    Public Property Tracing() As Boolean
        Get
            Return _Tracing
        End Get
        Set(value As Boolean)
            _Tracing = value
        End Set
    End Property

    ''' <summary>
    ''' Writes "time thread method: message" to the trace file &lt;exe&gt;.tra beside the exe when
    ''' Level is within TraceFlag.Level. Depth names a caller further up the stack.
    ''' </summary>
    Public Sub MyTrace(Optional ByVal Level As TraceLevel = TraceLevel.Info, Optional ByVal Message As String = "", Optional ByVal Depth As Integer = 0)
        If Level = TraceLevel.Error AndAlso LogErrorsToDisk Then LogErrorToDisk(Message)
        If Level = TraceLevel.Off OrElse Level > TraceFlag.Level Then Exit Sub
        Try
            Dim Method As Reflection.MethodBase = New StackTrace(1 + Depth).GetFrame(0).GetMethod
            Dim Line As String = Format(Now, "yyyy-MM-dd HH:mm:ss.fff") & " <" & Thread.CurrentThread.ManagedThreadId.ToString & "> " & Level.ToString & " " & Method.DeclaringType.Name & "." & Method.Name
            If Not String.IsNullOrEmpty(Message) Then Line &= ": " & Message
            SyncLock TraceLock
                If TraceListener Is Nothing Then
                    TraceListener = New TextWriterTraceListener(Path.Combine(Path.GetDirectoryName(MyAssembly.Location), Path.GetFileName(MyAssembly.Location).ToLower & ".tra"))
                    Trace.Listeners.Add(TraceListener)
                End If
                Trace.WriteLine(Line)
                Trace.Flush()
            End SyncLock
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' With "Log Errors to Disk File" set, each error also goes to error-yyyyMM.log in
    ''' &lt;FileDirectory&gt;Log Files, delimited and headed as the job logs there.
    ''' </summary>
    Private Sub LogErrorToDisk(ByVal Message As String)
        Try
            Dim Folder As String = FileDirectory & "Log Files\"
            Directory.CreateDirectory(Folder)
            Dim LogFile As String = Folder & "error-" & Now.ToString("yyyyMM") & ".log"
            Dim Line As String = ""
            If LogHeader AndAlso Not File.Exists(LogFile) Then Line = String.Join(LogDelimiter, {"date", "time", "program", "message"}) & vbCrLf
            File.AppendAllText(LogFile, Line & String.Join(LogDelimiter, {Now.ToString("yyyy-MM-dd"), Now.ToString("HH:mm:ss"), AssemblyName(), Message}) & vbCrLf)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub MyTrace(ByVal Message As String)
        MyTrace(TraceLevel.Info, Message, 1)
    End Sub

    ''' <summary>
    ''' Closes the trace file so it can be renamed or uploaded; the next MyTrace opens it again.
    ''' </summary>
    Public Sub CloseTrace()
        SyncLock TraceLock
            If TraceListener IsNot Nothing Then
                Trace.Listeners.Remove(TraceListener)
                TraceListener.Close()
                TraceListener = Nothing
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Describes an exception: its message, with the exception type, the inner exceptions and a
    ''' user-facing layout (one line per exception) as asked.
    ''' </summary>
    Public Function ExDesc(ByVal ex As Exception, Optional ByVal WithType As Boolean = False, Optional ByVal WithInner As Boolean = False, Optional ByVal ForUser As Boolean = False) As String
        Dim Desc As String = ""
        Dim e As Exception = ex
        While e IsNot Nothing
            ' A wrapper with no message of its own (Throw New Exception("", ex)) gives its cause's.
            If e.Message.Length = 0 AndAlso e.InnerException IsNot Nothing Then e = e.InnerException : Continue While
            If Desc.Length Then Desc &= If(ForUser, vbNewLine, " | ")
            If WithType Then Desc &= e.GetType.Name & ": "
            Desc &= e.Message
            If Not WithInner Then Exit While
            e = e.InnerException
        End While
        Return Desc
    End Function

    Private Function AssemblyAttribute(Of T As Attribute)() As T
        Dim Attributes() As Object = MyAssembly.GetCustomAttributes(GetType(T), False)
        If Attributes.Length = 0 Then Return Nothing
        Return Attributes(0)
    End Function

    ''' <summary>
    ''' The title; Compact removes the spaces, giving a name fit for ids and log-in sources.
    ''' </summary>
    Public Function AssemblyTitle(Optional ByVal Compact As Boolean = False) As String
        Dim Title As String = AssemblyAttribute(Of Reflection.AssemblyTitleAttribute)()?.Title
        If String.IsNullOrEmpty(Title) Then Title = AssemblyName()
        Return If(Compact, Title.Replace(" ", ""), Title)
    End Function

    Public Function AssemblyProduct(Optional ByVal Compact As Boolean = False) As String
        Dim Product As String = AssemblyAttribute(Of Reflection.AssemblyProductAttribute)()?.Product
        If String.IsNullOrEmpty(Product) Then Product = AssemblyName()
        Return If(Compact, Product.Replace(" ", ""), Product)
    End Function

    Public Function AssemblyCompany() As String
        Return AssemblyAttribute(Of Reflection.AssemblyCompanyAttribute)()?.Company
    End Function

    Public Function AssemblyName() As String
        Return MyAssembly.GetName.Name
    End Function

    Public Function AssemblyInfoVersion() As String
        Dim Version As String = AssemblyAttribute(Of Reflection.AssemblyInformationalVersionAttribute)()?.InformationalVersion
        If String.IsNullOrEmpty(Version) Then Version = MyAssembly.GetName.Version.ToString
        Return Version
    End Function

    ''' <summary>
    ''' The version as one number, major*10000 + minor*100 + build: 1.6.0 gives 10600.
    ''' </summary>
    Public Function GetUpdateSeq() As Integer
        Dim v As Version = MyAssembly.GetName.Version
        Return v.Major * 10000 + v.Minor * 100 + Math.Max(v.Build, 0)
    End Function

    ''' <summary>
    ''' Accepts a certificate without errors, or any when the IgnoreCertErrors setting is on.
    ''' </summary>
    Public Function CertificateValidationCallback(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal sslPolicyErrors As SslPolicyErrors) As Boolean
        If sslPolicyErrors = SslPolicyErrors.None Then Return True
        MyTrace(TraceLevel.Warning, "certificate error=" & sslPolicyErrors.ToString)
        Return SystemRegistryKey IsNot Nothing AndAlso SystemRegistryKey.GetValue("IgnoreCertErrors", False)
    End Function

    Private Function CryptoKey() As Byte()
        Using sha As SHA256 = SHA256.Create
            Return sha.ComputeHash(_s)
        End Using
    End Function

    ''' <summary>
    ''' AES with a key made from _s and a random IV put in front; the result is Base64.
    ''' </summary>
    Public Function EncryptString(ByVal s As String) As String
        If String.IsNullOrEmpty(s) Then Return ""
        Using aes As Aes = Aes.Create
            aes.Key = CryptoKey()
            aes.GenerateIV()
            Using enc As ICryptoTransform = aes.CreateEncryptor
                Dim Data() As Byte = Encoding.UTF8.GetBytes(s)
                Dim Cipher() As Byte = enc.TransformFinalBlock(Data, 0, Data.Length)
                Return Convert.ToBase64String(aes.IV.Concat(Cipher).ToArray)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Reverses EncryptString. Text that is not such a cipher ("", a marker such as "update") is
    ''' handed back unchanged.
    ''' </summary>
    Public Function DecryptString(ByVal s As String) As String
        If String.IsNullOrEmpty(s) Then Return ""
        Try
            Dim Data() As Byte = Convert.FromBase64String(s)
            If Data.Length < 32 OrElse Data.Length Mod 16 <> 0 Then Return s
            Using aes As Aes = Aes.Create
                aes.Key = CryptoKey()
                aes.IV = Data.Take(16).ToArray
                Using dec As ICryptoTransform = aes.CreateDecryptor
                    Return Encoding.UTF8.GetString(dec.TransformFinalBlock(Data, 16, Data.Length - 16))
                End Using
            End Using
        Catch ex As Exception
            Return s
        End Try
    End Function

    ''' <summary>
    ''' Posts form fields to the vendor's web service &lt;WebServicesUrl1&gt;&lt;Method&gt;, falling back to
    ''' WebServicesUrl2, and returns the reply text. Throws when neither answers.
    ''' </summary>
    Public Function WebServiceRequest(ByVal Method As String, ByVal Fields As Specialized.NameValueCollection) As String
        Dim LastError As Exception = Nothing
        For Each BaseUrl As String In {WebServicesUrl1, WebServicesUrl2}
            If String.IsNullOrEmpty(BaseUrl) Then Continue For
            Try
                Using wc As New WebClient
                    wc.Headers.Add(HttpRequestHeader.UserAgent, UserAgent)
                    Return Encoding.UTF8.GetString(wc.UploadValues(BaseUrl & Method, Fields))
                End Using
            Catch ex As WebException
                If Tracing Then MyTrace(TraceLevel.Warning, BaseUrl & Method & ": " & ex.Message)
                LastError = ex
            End Try
        Next
        Throw New WebException("Web service " & Method & " not reached.", LastError)
    End Function

    ''' <summary>
    ''' The fields every web-service request carries.
    ''' </summary>
    Public Function WebServiceFields() As Specialized.NameValueCollection
        Dim Fields As New Specialized.NameValueCollection
        Fields.Add("product", AssemblyProduct(True))
        Fields.Add("program", AssemblyName)
        Fields.Add("version", AssemblyInfoVersion)
        Fields.Add("updateseq", UpdateSeq.ToString)
        Fields.Add("proxyid", If(SystemRegistryKey Is Nothing, "", SystemRegistryKey.GetValue("ProxyId", "")))
        Return Fields
    End Function

    ''' <summary>
    ''' Sends an error report in the background, unless reporting is off; at most one a minute.
    ''' </summary>
    Public Sub ReportErrorNoWait(ByVal Message As String)
        If Not ErrorReporting OrElse DisableErrorReporting Then Exit Sub
        If DateDiff(DateInterval.Second, LastErrorReportTime, Now) < 60 AndAlso LastErrorReportTime <> StartUpTime Then Exit Sub
        LastErrorReportTime = Now
        Dim Fields As Specialized.NameValueCollection = WebServiceFields()
        Fields.Add("message", Message)
        ThreadPool.QueueUserWorkItem(Sub()
                                         Try
                                             WebServiceRequest("ReportError", Fields)
                                         Catch ex As Exception
                                             MyTrace(TraceLevel.Warning, ExDesc(ex, True, True))
                                         End Try
                                     End Sub)
    End Sub

    ''' <summary>
    ''' An empty key is the Free edition. Any other key counts only as far as the licence server
    ''' confirms it (reply "OK;&lt;edition number&gt;"); a refused or unreachable check gives Free.
    ''' </summary>
    Public Function CheckLicense(ByVal Key As String) As LicenseCode
        If String.IsNullOrEmpty(Key) Then Return LicenseCode.Free
        Try
            Dim Fields As Specialized.NameValueCollection = WebServiceFields()
            Fields.Add("licensekey", Key)
            Fields.Add("hardware", GetMyHardwareAddress())
            Dim Reply() As String = WebServiceRequest("CheckLicense", Fields).Split(";")
            If Reply.Length > 1 AndAlso Reply(0) = "OK" AndAlso [Enum].IsDefined(GetType(LicenseCode), CInt(Val(Reply(1)))) Then
                Return CInt(Val(Reply(1)))
            End If
            If Tracing Then MyTrace(TraceLevel.Warning, "license refused: " & String.Join(";", Reply))
        Catch ex As Exception
            MyTrace(TraceLevel.Warning, ExDesc(ex, True, True))
        End Try
        Return LicenseCode.Free
    End Function

    Private Function UpInterfaces() As IEnumerable(Of NetworkInterface)
        Return NetworkInterface.GetAllNetworkInterfaces.Where(Function(n) n.OperationalStatus = OperationalStatus.Up AndAlso n.NetworkInterfaceType <> NetworkInterfaceType.Loopback)
    End Function

    ''' <summary>
    ''' This machine's IPv4 address, or all of them joined by ",".
    ''' </summary>
    Public Function GetMyIpAddress(Optional ByVal All As Boolean = False) As String
        Dim Addresses = UpInterfaces.SelectMany(Function(n) n.GetIPProperties.UnicastAddresses).Where(Function(a) a.Address.AddressFamily = Sockets.AddressFamily.InterNetwork).Select(Function(a) a.Address.ToString)
        If All Then Return String.Join(",", Addresses)
        Return If(Addresses.FirstOrDefault, "127.0.0.1")
    End Function

    ''' <summary>
    ''' This machine's MAC address as 12 hex digits, or all of them joined by ",".
    ''' </summary>
    Public Function GetMyHardwareAddress(Optional ByVal All As Boolean = False) As String
        Dim Addresses = UpInterfaces.Select(Function(n) n.GetPhysicalAddress.ToString).Where(Function(a) a.Length > 0)
        If All Then Return String.Join(",", Addresses)
        Return If(Addresses.FirstOrDefault, "")
    End Function

    ''' <summary>
    ''' A location can be added to a printer, port or folder name when it holds no character a
    ''' file name or printer name refuses.
    ''' </summary>
    Public Function PrinterLocationValid(ByVal Location As String) As Boolean
        If Location.Trim.Length = 0 Then Return False
        Return Location.IndexOfAny(Path.GetInvalidFileNameChars.Concat({"\"c, "/"c, ","c, "!"c}).ToArray) < 0
    End Function

    Public Function Win32ErrorText(ByVal ErrorCode As Integer) As String
        Return ErrorCode.ToString & " " & New ComponentModel.Win32Exception(ErrorCode).Message
    End Function

    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
    Public Structure PRINTER_DEVMODE
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public dmDeviceName As String
        Public dmSpecVersion As Short
        Public dmDriverVersion As Short
        Public dmSize As Short
        Public dmDriverExtra As Short
        Public dmFields As Integer
        Public dmOrientation As Short
        Public dmPaperSize As Short
        Public dmPaperLength As Short
        Public dmPaperWidth As Short
        Public dmScale As Short
        Public dmCopies As Short
        Public dmDefaultSource As Short
        Public dmPrintQuality As Short
        Public dmColor As Short
        Public dmDuplex As Short
        Public dmYResolution As Short
        Public dmTTOption As Short
        Public dmCollate As Short
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public dmFormName As String
    End Structure

    ''' <summary>
    ''' The printer's default DEVMODE, read from its level 2 information.
    ''' </summary>
    Public Function GetWindowsPrinterDevMode(ByVal PrinterName As String) As PRINTER_DEVMODE
        Dim hPrinter As IntPtr
        If PrinterInterOp.OpenPrinter(PrinterName, hPrinter, New PrinterInterOp.PrinterDefaults) = 0 Then Throw New ComponentModel.Win32Exception
        Try
            Dim Size As Integer
            PrinterInterOp.GetPrinter(hPrinter, 2, IntPtr.Zero, 0, Size)
            If Size = 0 Then Throw New ComponentModel.Win32Exception
            Dim buffer As IntPtr = Marshal.AllocHGlobal(Size)
            Try
                If PrinterInterOp.GetPrinter(hPrinter, 2, buffer, Size, Size) = 0 Then Throw New ComponentModel.Win32Exception
                Dim Info As New PrinterInterOp.PRINTER_INFO_2
                Marshal.PtrToStructure(buffer, Info)
                If Info.pDevMode = IntPtr.Zero Then Throw New ComponentModel.Win32Exception(1801)
                Return Marshal.PtrToStructure(Info.pDevMode, GetType(PRINTER_DEVMODE))
            Finally
                Marshal.FreeHGlobal(buffer)
            End Try
        Finally
            PrinterInterOp.ClosePrinter(hPrinter)
        End Try
    End Function

    ''' <summary>
    ''' A port is excluded when it matches an ExcludedPorts entry, which may hold wildcards
    ''' ("*.PDF") or be the start of the port name ("FOXIT").
    ''' </summary>
    Public Function IsExcludedPort(ByVal PortName As String) As Boolean
        If ExcludedPrinterPorts Is Nothing OrElse PortName Is Nothing Then Return False
        For Each Port As String In ExcludedPrinterPorts
            If Port.Length = 0 Then Continue For
            If PortName Like Port OrElse PortName.StartsWith(Port) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' The registry and cloud name of a spooler printer, the same in both programs: its own
    ''' name, or "name on server" for a network printer "\\server\name" (a registry key name
    ''' cannot hold "\").
    ''' </summary>
    Public Function CreatePrinterGCPName(ByVal PrinterName As String, ByVal Info As PrinterInterOp.PRINTER_INFO_2) As String
        If PrinterName.StartsWith("\\") Then
            Dim Parts() As String = PrinterName.TrimStart("\"c).Split("\"c)
            If Parts.Length > 1 Then Return Parts(Parts.Length - 1) & " on " & Parts(0)
        End If
        Return PrinterName
    End Function

End Module
