' Stand-in for the Windows service manager, which this machine does not have. The installed
' services are kept one a line (name, display name, description, file path, start mode, tab
' separated) in SCManager.services beside this assembly. A service's program runs under this
' assembly's host (ServiceHost.vb) with a lock file holding its process id beside that file; the
' status is whether that process runs.

Public Enum ServiceStatus
    SERVICE_STOPPED = 1
    SERVICE_START_PENDING = 2
    SERVICE_STOP_PENDING = 3
    SERVICE_RUNNING = 4
    SERVICE_PAUSED = 7
End Enum

Public Enum ServiceStartMode
    SERVICE_DEMAND_START = 3
End Enum

Public Class SCClass
    Private Shared ReadOnly Folder As String = AppDomain.CurrentDomain.BaseDirectory
    Private Shared ReadOnly ListFile As String = Path.Combine(Folder, "SCManager.services")

    Private m_Name As String
    Private m_Installed As Boolean
    Public DisplayName As String = ""
    Public Description As String = ""
    Public FilePath As String = ""
    Public StartMode As ServiceStartMode = ServiceStartMode.SERVICE_DEMAND_START

    ''' <summary>The name may be the service's name or its display name.</summary>
    Public Sub New(ByVal name As String)
        m_Name = name
        Retrieve()
    End Sub

    Public ReadOnly Property IsInstalled() As Boolean
        Get
            Return m_Installed
        End Get
    End Property

    ''' <summary>Reads the service's entry again.</summary>
    Public Sub Retrieve()
        m_Installed = False
        For Each f As String() In ReadList()
            If f(0) = m_Name OrElse f(1) = m_Name Then
                m_Name = f(0)
                DisplayName = f(1)
                Description = f(2)
                FilePath = f(3)
                StartMode = CType(CInt(f(4)), ServiceStartMode)
                m_Installed = True
            End If
        Next
    End Sub

    Public Sub Install()
        Dim lines As New List(Of String)
        For Each f As String() In ReadList()
            If f(0) <> m_Name Then lines.Add(String.Join(vbTab, f))
        Next
        lines.Add(String.Join(vbTab, New String() {m_Name, DisplayName, Description, FilePath, CStr(CInt(StartMode))}))
        File.WriteAllLines(ListFile, lines.ToArray())
    End Sub

    Public Sub Uninstall()
        Dim lines As New List(Of String)
        For Each f As String() In ReadList()
            If f(0) <> m_Name Then lines.Add(String.Join(vbTab, f))
        Next
        File.WriteAllLines(ListFile, lines.ToArray())
        m_Installed = False
    End Sub

    Public ReadOnly Property Status() As ServiceStatus
        Get
            If ProcessId() > 0 Then Return ServiceStatus.SERVICE_RUNNING
            Return ServiceStatus.SERVICE_STOPPED
        End Get
    End Property

    ''' <summary>Runs the program under the host in this assembly, in the program's folder.</summary>
    Public Sub Start()
        If Not m_Installed Then Throw New InvalidOperationException("Service " & m_Name & " is not installed")
        If ProcessId() > 0 Then Return
        Dim exe As String = FilePath.Trim(Chr(34)).Replace("\", "/")
        Dim host As New ProcessStartInfo("mono", Chr(34) & GetType(SCClass).Assembly.Location & Chr(34) & " " & Chr(34) & exe & Chr(34))
        host.UseShellExecute = False
        host.WorkingDirectory = Path.GetDirectoryName(exe)
        File.WriteAllText(LockFile(), CStr(Process.Start(host).Id))
    End Sub

    ''' <summary>Sends the program the stop signal and waits up to 5 seconds for it to end.</summary>
    Public Sub [Stop]()
        Dim pid As Integer = ProcessId()
        If pid = 0 Then Return
        Process.Start("kill", CStr(pid)).WaitForExit()
        WaitFor(False)
    End Sub

    Private Sub WaitFor(ByVal running As Boolean)
        For i As Integer = 1 To 50
            If (ProcessId() > 0) = running Then Return
            Threading.Thread.Sleep(100)
        Next
    End Sub

    Private Function LockFile() As String
        Return Path.Combine(Folder, m_Name & ".lock")
    End Function

    ''' <summary>The id of the service's running process, or 0.</summary>
    Private Function ProcessId() As Integer
        Dim pid As Integer
        Dim stat As String = ""
        If Not File.Exists(LockFile()) Then Return 0
        Try
            If Integer.TryParse(File.ReadAllText(LockFile()).Trim(), pid) Then stat = File.ReadAllText("/proc/" & pid & "/stat")
        Catch ex As IOException
            ' The process (or its lock file) went between the check and the read: it has ended.
        End Try
        ' A process that has ended but is not yet reaped is in state Z (its command line is empty,
        ' as it also is for a moment while a process starts).
        If stat = "" OrElse stat.Split(")"c).Last().Trim().StartsWith("Z") Then
            ' The id of an ended process may be given to another one.
            File.Delete(LockFile())
            Return 0
        End If
        Return pid
    End Function

    Private Shared Function ReadList() As List(Of String())
        Dim list As New List(Of String())
        If File.Exists(ListFile) Then
            For Each line As String In File.ReadAllLines(ListFile)
                If line.Length > 0 Then list.Add(line.Split(CChar(vbTab)))
            Next
        End If
        Return list
    End Function
End Class
