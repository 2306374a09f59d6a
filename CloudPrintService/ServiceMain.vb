Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.ServiceProcess
Imports System.Threading

''' <summary>
''' The Windows service "Cloud Print Service". OnStart runs StateMachine on a pool thread and
''' BusyMonitor on a thread of its own, and returns at once. Stop, pause and continue are passed
''' to the state machine through ProgramState, and EWH cuts its current wait short.
''' </summary>
Public Class ServiceMain
    Inherits ServiceBase

    Public Const MyServiceName As String = "Cloud Print Service"

    Public Sub New()
        ServiceName = MyServiceName
        CanStop = True
        CanPauseAndContinue = True
        CanShutdown = True
        CanHandlePowerEvent = True
        AutoLog = False
    End Sub

    Public Shared Sub Main()
        ServiceBase.Run(New ServiceMain)
    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' The controller writes the trace level (0 off .. 4 verbose) beside the other settings.
        Try
            Dim key As Microsoft.Win32.RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & Util.AssemblyCompany() & "\" & Util.AssemblyTitle(False))
            If key IsNot Nothing Then
                TraceFlag.Level = CType(CInt(key.GetValue("Trace", 0)), TraceLevel)
                Tracing = TraceFlag.Level <> TraceLevel.Off
                key.Close()
            End If
        Catch ex As Exception
            WriteEventLog("Trace level not read: " & ex.Message, EventLogEntryType.Warning)
        End Try
        If Tracing Then MyTrace(TraceLevel.Info, "", 0)

        ' BusyMonitor and StopThreads take the pool as idle when exactly one worker is busy: the
        ' one running StateMachine.
        ThreadPool.GetMaxThreads(MaxWorker, MaxIO)
        ThreadPool.QueueUserWorkItem(AddressOf StateMachine, Me)
        Dim monitor As New Thread(AddressOf BusyMonitor)
        monitor.IsBackground = True
        monitor.Start()
    End Sub

    ''' <summary>
    ''' StateMachine ends the process with End once it reaches ShutdownComplete, so OnStop only
    ''' has to wait for that; the wait is bounded in case the state machine has already ended.
    ''' (Mono's ServiceBase has no RequestAdditionalTime.)
    ''' </summary>
    Protected Overrides Sub OnStop()
        If Tracing Then MyTrace(TraceLevel.Info, ProgramState.ToString, 0)
        ProgramState = ProgramStates.StartShutdown
        EWH.Set()
        Dim waited As Integer
        While ProgramState <> ProgramStates.ShutdownComplete AndAlso ProgramState <> ProgramStates.Abort AndAlso waited < ThreadShutdownWait + 30
            Thread.Sleep(1000)
            waited += 1
        End While
    End Sub

    Protected Overrides Sub OnShutdown()
        OnStop()
    End Sub

    Protected Overrides Sub OnPause()
        If Tracing Then MyTrace(TraceLevel.Info, ProgramState.ToString, 0)
        ProgramState = ProgramStates.Paused
        EWH.Set()
    End Sub

    Protected Overrides Sub OnContinue()
        If Tracing Then MyTrace(TraceLevel.Info, ProgramState.ToString, 0)
        ProgramState = ProgramStates.ProcessJobs
        EWH.Set()
    End Sub

    ''' <summary>
    ''' While suspended BusyMonitor idles and XMPP errors are only traced. After a resume the
    ''' XMPP restart is held for ResumeDelay so the network can come back first.
    ''' </summary>
    Protected Overrides Function OnPowerEvent(ByVal powerStatus As PowerBroadcastStatus) As Boolean
        If Tracing Then MyTrace(TraceLevel.Info, powerStatus.ToString, 0)
        LastPowerChange = Now
        Select Case powerStatus
            Case PowerBroadcastStatus.Suspend
                IsSuspended = True
                HoldJabberRestart = True
            Case PowerBroadcastStatus.ResumeSuspend, PowerBroadcastStatus.ResumeAutomatic, PowerBroadcastStatus.ResumeCritical
                ThreadPool.QueueUserWorkItem(AddressOf ResumeThread)
        End Select
        Return True
    End Function

    Private Sub ResumeThread(ByVal State As Object)
        Thread.Sleep(ResumeDelay)
        IsSuspended = False
        HoldJabberRestart = False
        EWH.Set()
    End Sub

End Class

''' <summary>
''' Installs the service (installutil CloudPrintService.exe) and, on uninstall (installutil /u),
''' asks the user why and posts the answer to the vendor's web services.
''' </summary>
<RunInstaller(True)>
Public Class ProjectInstaller
    Inherits Installer

    Public Sub New()
        ' installutil runs without this program's binding redirects, so the reader of the forms'
        ' resources is the one beside the program, whatever version they name.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, Function(s, e) If(e.Name.StartsWith("System.Resources.Extensions,"), Reflection.Assembly.LoadFrom(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(ProjectInstaller).Assembly.Location), "System.Resources.Extensions.dll")), Nothing)
        Dim process As New ServiceProcessInstaller With {.Account = ServiceAccount.LocalSystem}
        Dim service As New ServiceInstaller With {.ServiceName = ServiceMain.MyServiceName, .DisplayName = ServiceMain.MyServiceName, .StartType = ServiceStartMode.Automatic}
        Installers.Add(process)
        Installers.Add(service)
    End Sub

    Protected Overrides Sub OnBeforeUninstall(ByVal savedState As IDictionary)
        Try
            Dim form As New UninstallReasonForm
            If form.ShowDialog() = DialogResult.OK Then
                PostUninstallReasons(form.GetReasons())
            End If
        Catch ex As Exception
            MyTrace(TraceLevel.Error, ex.ToString, 0)
        End Try
        MyBase.OnBeforeUninstall(savedState)
    End Sub

    ''' <summary>
    ''' The service is not running during an uninstall, so the web services URLs are read from
    ''' the registry here.
    ''' </summary>
    Private Sub PostUninstallReasons(ByVal Reasons As String)
        SystemRegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\" & Util.AssemblyCompany() & "\" & Util.AssemblyTitle(False))
        If SystemRegistryKey IsNot Nothing Then
            WebServicesUrl1 = SystemRegistryKey.GetValue("WebServicesURL1", "")
            WebServicesUrl2 = SystemRegistryKey.GetValue("WebServicesURL2", "")
        End If
        Dim Fields As Specialized.NameValueCollection = WebServiceFields()
        Fields.Add("reasons", Reasons)
        WebServiceRequest("UninstallReasons", Fields)
    End Sub

End Class
