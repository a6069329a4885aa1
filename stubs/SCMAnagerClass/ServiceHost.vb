' Stand-in for the Windows service manager's side of a service's process (the service control
' dispatcher behind ServiceBase.Run), which Mono does not have. SCClass.Start runs this program
' with the service program's path. It runs that program's entry point with ServiceBase.Run routed
' here, starts the first service, and stops it when the service stops itself (ServiceBase.Stop
' sets the stop event given here) or when SCClass.Stop signals the process. The process then
' ends with the service's ExitCode.
Module ServiceHost
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static

    Function Main(ByVal args() As String) As Integer
        Dim hook As FieldInfo = GetType(ServiceBase).GetField("RunService", Hidden)
        hook.SetValue(Nothing, [Delegate].CreateDelegate(hook.FieldType, GetType(ServiceHost).GetMethod("Run", Hidden)))
        Return AppDomain.CurrentDomain.ExecuteAssembly(args(0))
    End Function

    Private Sub Run(ByVal services() As ServiceBase)
        Dim service As ServiceBase = services(0)
        Dim stopped As New Threading.ManualResetEvent(False)
        Dim term As New UnixSignal(Signum.SIGTERM)
        GetType(ServiceBase).GetField("stop_event", Hidden).SetValue(service, stopped)
        GetType(ServiceBase).GetMethod("OnStart", Hidden).Invoke(service, New Object() {New String() {}})
        Do Until stopped.WaitOne(100) OrElse term.IsSet
        Loop
        GetType(ServiceBase).GetMethod("OnStop", Hidden).Invoke(service, Nothing)
        Environment.Exit(service.ExitCode)
    End Sub
End Module
