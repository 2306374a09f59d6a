Option Compare Text

Imports System.IO
Imports System.Net
Imports System.Runtime.InteropServices
Imports System.Security.Principal
Imports System.Threading
Imports Microsoft.Win32

''' <summary>
''' The controller's own part of Module Util; the part both programs use is
''' CloudPrintService\Util.vb, linked into this project.
''' </summary>
Partial Module Util

    ''' <summary>
    ''' The spooler's level 2 printer information (PrinterInterOp.PRINTER_INFO_2 of the service's
    ''' PrinterInterOp.vb), under the name the controller uses.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Auto)>
    Public Class PRINTER_INFO_2
        Inherits PrinterInterOp.PRINTER_INFO_2
        Public Sub New(ByVal hPrinter As IntPtr)
            MyBase.New(hPrinter)
        End Sub
    End Class

    Public Declare Auto Function PostMessage Lib "user32.dll" (ByVal hWnd As Integer, ByVal Msg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As Integer

    Public Function GetPrinterInfo(ByVal PrinterName As String) As PRINTER_INFO_2
        Dim hPrinter As IntPtr
        If PrinterInterOp.OpenPrinter(PrinterName, hPrinter, New PrinterInterOp.PrinterDefaults) = 0 Then
            Throw New ComponentModel.Win32Exception(Marshal.GetLastWin32Error, "Unable to open printer " & PrinterName & ": " & Win32ErrorText(Marshal.GetLastWin32Error))
        End If
        Try
            Return New PRINTER_INFO_2(hPrinter)
        Finally
            PrinterInterOp.ClosePrinter(hPrinter)
        End Try
    End Function

    ''' <summary>
    ''' Asks whether the settings are valid without hanging on a printer that does not answer:
    ''' one that has not answered within NetworkTimeout counts as invalid.
    ''' </summary>
    Public Function ValidatePrinterSettingsNoWait(ByVal Settings As Drawing.Printing.PrinterSettings) As Boolean
        Dim Check As Task(Of Boolean) = Task.Run(Function() Settings.IsValid)
        Try
            Return Check.Wait(NetworkTimeout * 1000) AndAlso Check.Result
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ExDesc(ex, True, True))
            Return False
        End Try
    End Function

    Public Function EditDisplayName(ByVal Name As String) As Boolean
        Return Name.Trim.Length > 0 AndAlso Name.IndexOfAny("\/:*?""<>|,!".ToCharArray) < 0
    End Function

    Public Function IsRunningAsAdmin() As Boolean
        Dim Admin As Boolean = New WindowsPrincipal(WindowsIdentity.GetCurrent).IsInRole(WindowsBuiltInRole.Administrator)
        If Tracing Then MyTrace(TraceLevel.Info, "admin=" & Admin.ToString)
        Return Admin
    End Function

    Public Function Is64BitOperatingSystem() As Boolean
        Return Environment.Is64BitOperatingSystem
    End Function

    ''' <summary>
    ''' Places a form where it was last left: &lt;Name&gt;Top, Left, Height, Width and Screen, as the
    ''' forms' Move and Resize handlers store them. A place off every screen is not used.
    ''' </summary>
    Public Sub LocateScreen(ByVal Name As String, ByVal Form As Form)
        Dim Top As Integer = SystemRegistryKey.GetValue(Name & "Top", -1)
        Dim Left As Integer = SystemRegistryKey.GetValue(Name & "Left", -1)
        Dim Height As Integer = SystemRegistryKey.GetValue(Name & "Height", Form.Height)
        Dim Width As Integer = SystemRegistryKey.GetValue(Name & "Width", Form.Width)
        Dim ScreenIndex As Integer = SystemRegistryKey.GetValue(Name & "Screen", 0)
        If ScreenIndex < 0 OrElse ScreenIndex >= Screen.AllScreens.Length Then ScreenIndex = 0
        If Form.FormBorderStyle = FormBorderStyle.Sizable OrElse Form.FormBorderStyle = FormBorderStyle.SizableToolWindow Then
            Form.Size = New Size(Width, Height)
        End If
        If Top >= 0 AndAlso Left >= 0 AndAlso Screen.AllScreens(ScreenIndex).WorkingArea.Contains(Left, Top) Then
            Form.StartPosition = FormStartPosition.Manual
            Form.Location = New Point(Left, Top)
        End If
    End Sub

    ''' <summary>
    ''' Turns auto-sized column widths (-1, -2) into fixed ones, so they can be stored.
    ''' </summary>
    Public Sub FixColumns(ByVal List As ListView)
        For Each Column As ColumnHeader In List.Columns
            If Column.Width < 0 Then Column.Width = TextRenderer.MeasureText(Column.Text, List.Font).Width + 20
        Next
    End Sub

    ''' <summary>
    ''' Restores the column widths and order stored by SaveColumns as &lt;Name&gt;Columns,
    ''' "width,displayindex;..." in column order.
    ''' </summary>
    Public Sub SetColumns(ByVal Name As String, ByVal List As ListView)
        Dim Columns() As String = SystemRegistryKey.GetValue(Name & "Columns", "").Split(";")
        If Columns.Length <> List.Columns.Count Then Exit Sub
        Try
            For i As Integer = 0 To Columns.Length - 1
                Dim Parts() As String = Columns(i).Split(",")
                List.Columns(i).Width = Integer.Parse(Parts(0))
                List.Columns(i).DisplayIndex = Integer.Parse(Parts(1))
            Next
        Catch ex As Exception
            MyTrace(TraceLevel.Warning, Name & ": " & ExDesc(ex))
        End Try
    End Sub

    Public Sub SaveColumns(ByVal Name As String, ByVal List As ListView)
        Dim Columns As New List(Of String)
        For Each Column As ColumnHeader In List.Columns
            Columns.Add(Column.Width.ToString & "," & Column.DisplayIndex.ToString)
        Next
        SystemRegistryKey.SetValue(Name & "Columns", String.Join(";", Columns))
    End Sub

    ''' <summary>
    ''' The image key for a file type: the type's associated icon, added to the list's image lists
    ''' on first use, or "listformat" when the system has none.
    ''' </summary>
    Public Function SetFileIcon(ByVal Type As String, ByVal List As ListView) As String
        Dim Key As String = "." & Type.ToLower
        If List.SmallImageList IsNot Nothing AndAlso List.SmallImageList.Images.ContainsKey(Key) Then Return Key
        Dim TempFile As String = Path.Combine(Path.GetTempPath, "icon" & Key)
        Try
            File.WriteAllBytes(TempFile, New Byte() {})
            Using FileIcon As Icon = Icon.ExtractAssociatedIcon(TempFile)
                If List.SmallImageList IsNot Nothing Then List.SmallImageList.Images.Add(Key, FileIcon)
                If List.LargeImageList IsNot Nothing Then List.LargeImageList.Images.Add(Key, FileIcon)
            End Using
            Return Key
        Catch ex As Exception
            If Tracing Then MyTrace(TraceLevel.Warning, Key & ": " & ex.Message)
            Return "listformat"
        Finally
            Try
                File.Delete(TempFile)
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Shortens Text from the left until it fits Width pixels, with "..." in front when Ellipsis.
    ''' </summary>
    Public Function TruncateLeft(ByVal Text As String, ByVal Font As Font, ByVal Width As Integer, ByVal Ellipsis As Boolean) As String
        If Text Is Nothing OrElse TextRenderer.MeasureText(Text, Font).Width <= Width Then Return Text
        Dim Prefix As String = If(Ellipsis, "...", "")
        For i As Integer = 1 To Text.Length
            If TextRenderer.MeasureText(Prefix & Text.Substring(i), Font).Width <= Width Then Return Prefix & Text.Substring(i)
        Next
        Return Prefix
    End Function

    ''' <summary>
    ''' Stops and starts the print spooler service, so it reads newly created ports.
    ''' </summary>
    Public Sub RestartSpooler()
        Using Spooler As New ServiceProcess.ServiceController With {.ServiceName = "Spooler"}
            If Spooler.Status <> ServiceProcess.ServiceControllerStatus.Stopped Then
                Spooler.Stop()
                Spooler.WaitForStatus(ServiceProcess.ServiceControllerStatus.Stopped, New TimeSpan(0, 1, 0))
            End If
            Spooler.Start()
            Spooler.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, New TimeSpan(0, 1, 0))
        End Using
    End Sub

    ''' <summary>
    ''' Asks the web service for the newest version, in the background and only when
    ''' CheckForUpdates is on. The reply "updateseq;download url;message" sets DownloadURL and
    ''' NewVersionMessage when its sequence is newer than this one.
    ''' </summary>
    Public Sub CheckVersionNoWait()
        If Not CheckForUpdates OrElse VersionCheckInProgress Then Exit Sub
        VersionCheckInProgress = True
        LastVersionCheck = Now
        Dim Fields As Specialized.NameValueCollection = WebServiceFields()
        ThreadPool.QueueUserWorkItem(Sub()
                                         Try
                                             Dim Reply() As String = WebServiceRequest("CheckVersion", Fields).Split({";"c}, 3)
                                             If Tracing Then MyTrace(TraceLevel.Info, "version=" & String.Join(";", Reply))
                                             If Reply.Length = 3 AndAlso Val(Reply(0)) > UpdateSeq Then
                                                 NewVersionMessage = Reply(2)
                                                 DownloadURL = Reply(1)
                                             End If
                                         Catch ex As Exception
                                             MyTrace(TraceLevel.Warning, ExDesc(ex, True, True))
                                         Finally
                                             VersionCheckInProgress = False
                                         End Try
                                     End Sub)
    End Sub

    ''' <summary>
    ''' Uploads a trace file to the web service (UploadFile), trying both addresses.
    ''' </summary>
    Public Sub UploadFile(ByVal FileName As String)
        For Each BaseUrl As String In {WebServicesUrl1, WebServicesUrl2}
            Try
                Using wc As New WebClient
                    wc.Headers.Add(HttpRequestHeader.UserAgent, UserAgent)
                    wc.UploadFile(BaseUrl & "UploadFile?proxyid=" & Uri.EscapeDataString(ProxyId), FileName)
                End Using
                Exit Sub
            Catch ex As WebException
                MyTrace(TraceLevel.Warning, BaseUrl & ": " & ex.Message)
            End Try
        Next
        Throw New WebException("Unable to upload " & FileName)
    End Sub

    ''' <summary>
    ''' Asks the licence server to move the licence from one proxy id to another. It answers
    ''' "OK;message" when it does; anything else is a refusal, whose text is handed back.
    ''' </summary>
    Public Function RequestLicenseTransfer(ByVal Source As String, ByVal Target As String, ByRef Message As String) As Boolean
        Try
            Dim Fields As Specialized.NameValueCollection = WebServiceFields()
            Fields.Add("source", Source)
            Fields.Add("target", Target)
            Dim Reply() As String = WebServiceRequest("TransferLicense", Fields).Split({";"c}, 2)
            Message = If(Reply.Length > 1, Reply(1), Reply(0))
            Return Reply(0) = "OK"
        Catch ex As Exception
            Message = ExDesc(ex)
            Return False
        End Try
    End Function

End Module
