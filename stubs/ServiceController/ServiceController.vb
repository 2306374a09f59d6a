' Stand-in for System.ServiceProcess.ServiceController (the Windows service control manager),
' with only the members the Controller calls. Mono's own ServiceController throws
' NotImplementedException on Linux. This one controls the service as mono-service runs it:
' Start launches "mono-service -l:<lock file> <service exe>", Stop, Pause and Continue send
' SIGTERM, SIGUSR1 and SIGUSR2 to the process whose id mono-service wrote into the lock file, and
' Status is read from that lock file (a live process: Running, or Paused after a Pause).
' As the service control manager does, it finds the service's program in the registry value
' HKLM\SYSTEM\CurrentControlSet\Services\<ServiceName>\ImagePath; without it, the exe named
' after the service without spaces ("Cloud Print Service" -> CloudPrintService.exe) beside the
' calling program.
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices

Namespace System.ServiceProcess

    Public Enum ServiceControllerStatus
        Stopped = 1
        StartPending = 2
        StopPending = 3
        Running = 4
        ContinuePending = 5
        PausePending = 6
        Paused = 7
    End Enum

    Public Class ServiceController
        Inherits Component

        Private Const SIGTERM As Integer = 15
        Private Const SIGUSR1 As Integer = 10
        Private Const SIGUSR2 As Integer = 12
        Private Const EPERM As Integer = 1

        <DllImport("libc", SetLastError:=True)>
        Private Shared Function kill(ByVal pid As Integer, ByVal sig As Integer) As Integer
        End Function

        Private _Status As ServiceControllerStatus = ServiceControllerStatus.Stopped
        Private _Pending As ServiceControllerStatus = 0
        Private _PendingSince As Date

        Public Property ServiceName As String = ""

        Public ReadOnly Property Status As ServiceControllerStatus
            Get
                Return _Status
            End Get
        End Property

        Public Sub New()
            Refresh()
        End Sub

        Private Function ServiceExe() As String
            Dim Key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SYSTEM\CurrentControlSet\Services\" & ServiceName, False)
            If Key IsNot Nothing Then
                Dim ImagePath As String = Key.GetValue("ImagePath", "")
                Key.Close()
                If ImagePath.Length Then Return ImagePath.Trim(""""c)
            End If
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, ServiceName.Replace(" ", "") & ".exe")
        End Function

        Private Function LockFile() As String
            ' mono-service's own default, so a service started by hand is seen too.
            Return "/tmp/" & Path.GetFileName(ServiceExe) & ".lock"
        End Function

        ''' <summary>The service's process id from the lock file, or 0 when it is not running.</summary>
        Private Function ServicePid() As Integer
            Try
                Dim Pid As Integer = CInt(Val(File.ReadAllText(LockFile)))
                If Pid > 0 AndAlso Directory.Exists("/proc/" & Pid.ToString) Then Return Pid
            Catch ex As IOException
            Catch ex As UnauthorizedAccessException
            End Try
            Return 0
        End Function

        Private Function PausedFile() As String
            Return LockFile() & ".paused"
        End Function

        Public Sub Refresh()
            If ServiceName.Length = 0 Then Exit Sub
            Dim Actual As ServiceControllerStatus
            If ServicePid() = 0 Then
                Actual = ServiceControllerStatus.Stopped
            ElseIf File.Exists(PausedFile) Then
                Actual = ServiceControllerStatus.Paused
            Else
                Actual = ServiceControllerStatus.Running
            End If
            ' A control just sent shows as pending until the service gets there, or 30 s pass.
            If _Pending <> 0 AndAlso DateDiff(DateInterval.Second, _PendingSince, Now) < 30 Then
                Dim Target As ServiceControllerStatus = Actual
                Select Case _Pending
                    Case ServiceControllerStatus.StartPending, ServiceControllerStatus.ContinuePending : Target = ServiceControllerStatus.Running
                    Case ServiceControllerStatus.StopPending : Target = ServiceControllerStatus.Stopped
                    Case ServiceControllerStatus.PausePending : Target = ServiceControllerStatus.Paused
                End Select
                If Actual <> Target Then
                    _Status = _Pending
                    Exit Sub
                End If
            End If
            _Pending = 0
            _Status = Actual
        End Sub

        Private Sub Fail(ByVal Action As String, ByVal ErrorCode As Integer)
            Throw New InvalidOperationException("Cannot " & Action & " " & ServiceName & " service on computer '.'.", New Win32Exception(ErrorCode))
        End Sub

        Private Sub Signal(ByVal Action As String, ByVal Sig As Integer, ByVal Pending As ServiceControllerStatus)
            Dim Pid As Integer = ServicePid()
            ' 1062: the service has not been started.
            If Pid = 0 Then Fail(Action, 1062)
            If kill(Pid, Sig) <> 0 Then Fail(Action, If(Marshal.GetLastWin32Error = EPERM, 5, 1062))
            _Pending = Pending
            _PendingSince = Now
            Refresh()
        End Sub

        Public Sub Start()
            ' 1056: an instance of the service is already running.
            If ServicePid() <> 0 Then Fail("start", 1056)
            Dim Exe As String = ServiceExe()
            ' 1060: the specified service does not exist as an installed service.
            If Not File.Exists(Exe) Then Fail("start", 1060)
            If File.Exists(PausedFile) Then File.Delete(PausedFile)
            ' A lock file left by a service that died would make mono-service refuse to start.
            If File.Exists(LockFile) Then File.Delete(LockFile)
            Dim psi As New ProcessStartInfo("mono-service", "-l:""" & LockFile() & """ -d:""" & Path.GetDirectoryName(Exe) & """ """ & Exe & """")
            psi.UseShellExecute = False
            Process.Start(psi).WaitForExit()
            _Pending = ServiceControllerStatus.StartPending
            _PendingSince = Now
            Refresh()
        End Sub

        Public Sub [Stop]()
            Signal("stop", SIGTERM, ServiceControllerStatus.StopPending)
            If File.Exists(PausedFile) Then File.Delete(PausedFile)
        End Sub

        Public Sub Pause()
            Signal("pause", SIGUSR1, ServiceControllerStatus.PausePending)
            File.WriteAllText(PausedFile, "")
            Refresh()
        End Sub

        Public Sub [Continue]()
            Signal("continue", SIGUSR2, ServiceControllerStatus.ContinuePending)
            If File.Exists(PausedFile) Then File.Delete(PausedFile)
            Refresh()
        End Sub

        Public Sub WaitForStatus(ByVal desiredStatus As ServiceControllerStatus, ByVal timeout As TimeSpan)
            Dim Until As Date = Now.Add(timeout)
            Refresh()
            While _Status <> desiredStatus
                If Now > Until Then Throw New TimeoutException("Time out has expired and the operation has not been completed.")
                Threading.Thread.Sleep(250)
                Refresh()
            End While
        End Sub

    End Class

End Namespace
