Imports System.IO
Imports System.Reflection
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks
Imports Xunit

' The service monitor's jobs through its Form1, with the SCManager stand-in (its list of services
' in the test folder) and an in-process dispatcher.
Public Class MonitorTests
    Implements IDisposable

    ''' <summary>
    ''' Folder of the test binaries. The constructor clears the services list kept here,
    ''' `RunningService` writes the lock file here, and `Install` makes it the current folder so the
    ''' form installs the `DalsaRel.exe` found beside the tests.
    ''' </summary>
    Private ReadOnly m_Bin As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' Tests move the current folder to the server's folder or to a temporary one, and `Dispose`
    ''' puts it back so the next test starts from the same place.
    ''' </summary>
    Private ReadOnly m_OldDir As String = Directory.GetCurrentDirectory()
    ''' <summary>
    ''' Set only by `ShowForm`, so `Dispose` disconnects and disposes a form only in tests that
    ''' showed one.
    ''' </summary>
    Private m_Form As OfficeServiceMonitor.Form1
    Private m_Server As TestServer

    Public Sub New()
        ' xUnit builds a new instance for each test, so every test starts with an empty services
        ' list and the form sees no installed service. `File.Delete` does nothing if the file is
        ' already gone.
        File.Delete(Path.Combine(m_Bin, "SCManager.services"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is disconnected before the server it may be connected to is disposed at the
        ' end.
        If m_Form IsNot Nothing Then
            m_Form.DisconnectFromService()
            m_Form.Dispose()
        End If
        ' Stopped and uninstalled whether or not the test installed it, so a failed assertion
        ' cannot leave DalsaRel registered for the next test.
        Dim svc As New SCMAnagerClass.SCClass("DalsaRel")
        svc.Stop()
        svc.Uninstall()
        Directory.SetCurrentDirectory(m_OldDir)
        If m_Server IsNot Nothing Then m_Server.Dispose()
    End Sub

    ''' <summary>An in-process server; its folder, which holds its DalsaRel.Config.XML, becomes the
    ''' current folder, where the monitor reads the service's port.</summary>
    Private Sub StartServer()
        m_Server = New TestServer()
        Directory.SetCurrentDirectory(m_Server.Folder)
    End Sub

    Private Function ShowForm() As OfficeServiceMonitor.Form1
        m_Form = New OfficeServiceMonitor.Form1()
        ' `Show` runs the form's load handling, and `DoEvents` lets pending messages run, so the
        ' tabs, buttons and log show the form's starting state before any assertion.
        m_Form.Show()
        Application.DoEvents()
        Return m_Form
    End Function

    Private Function Ctl(Of T As Control)(name As String) As T
        ' Searches nested controls too and takes the first match. A missing name throws on the
        ' empty array rather than returning `Nothing`.
        Return CType(m_Form.Controls.Find(name, True)(0), T)
    End Function

    Private Function Tabs() As String()
        ' Tab titles in display order. Tests compare whole arrays, so both the order and the count
        ' of tabs are checked.
        Return Ctl(Of TabControl)("TabControl1").TabPages.Cast(Of TabPage)().Select(Function(p) p.Text).ToArray()
    End Function

    ''' <summary>What Timer1 does every 5 seconds.</summary>
    Private Sub UpdateStatus()
        ' The method is non-public, so it is called through reflection. Calling it directly
        ' replaces the five-second timer wait and makes each status check happen at a known point.
        GetType(OfficeServiceMonitor.Form1).GetMethod("UpdateServiceStatus", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(m_Form, Nothing)
    End Sub

    Private Shared Sub AnswerYes()
        ' The button text is compared with the `&` mnemonic marker removed. Callers register this
        ' before the click that raises the question box.
        Answer(Of Form)(Sub(box) box.Controls.OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = "Yes").PerformClick())
    End Sub

    Private Sub Install()
        ' The current folder must hold `DalsaRel.exe` when the button is clicked. `UpdateStatus`
        ' then refreshes the tabs and buttons the way the timer would.
        Directory.SetCurrentDirectory(m_Bin)
        Ctl(Of Button)("BtnInstall").PerformClick()
        UpdateStatus()
    End Sub

    <Fact>
    Public Sub NotInstalledOffersInstallAndStandaloneServerAndWarnsOfSqlExpress()
        ShowForm()
        ' With no service installed and no server started, the form offers only installing or
        ' connecting to a standalone server, and shows the Status tab alone.
        Assert.Equal("Install", Ctl(Of Button)("BtnInstall").Text)
        Assert.True(Ctl(Of Button)("BtnRemote").Visible)
        Assert.False(Ctl(Of Button)("btnState").Visible)
        Assert.Equal("Service Not installed", Ctl(Of StatusBar)("StatusBar1").Text)
        Assert.StartsWith("SQL Express is not installed.", Ctl(Of TextBox)("LogText").Text)
        Assert.Equal({"Status"}, Tabs())
    End Sub

    <Fact>
    Public Sub InstallAddsServiceInfoAndUninstallRemovesIt()
        ShowForm()
        Install()
        Assert.Equal({"Status", "Service Info"}, Tabs())
        Assert.EndsWith("DalsaRel.exe", Ctl(Of Label)("g_FileName").Text)
        Assert.Equal("Uninstall", Ctl(Of Button)("BtnInstall").Text)
        Assert.True(Ctl(Of Button)("btnState").Visible)
        Assert.False(Ctl(Of Button)("BtnRemote").Visible)
        ' Installing does not start the service: the status reads stopped until `btnState` is
        ' used.
        Assert.Equal("Service Status: SERVICE_STOPPED", Ctl(Of StatusBar)("StatusBar1").Text)

        ' The same button, now labelled "Uninstall", removes the service. `UpdateStatus` drops the
        ' Service Info tab again.
        Ctl(Of Button)("BtnInstall").PerformClick()
        UpdateStatus()
        Assert.Equal({"Status"}, Tabs())
        Assert.Equal("Install", Ctl(Of Button)("BtnInstall").Text)
        ' A fresh `SCClass` reads the services list itself, so this checks the stored list and not
        ' just the form's labels.
        Assert.False(New SCMAnagerClass.SCClass("DalsaRel").IsInstalled)
    End Sub

    ''' <summary>A service that keeps running until it is stopped: a process whose id the stand-in's
    ''' lock file holds (DalsaRel itself stops on its licence refusal).</summary>
    Private Function RunningService() As Process
        ' The process ends on its own only after 60 seconds. A test that uses it stops the
        ' service, which ends the process whose id the lock file holds.
        Dim p As Process = Process.Start("sleep", "60")
        File.WriteAllText(Path.Combine(m_Bin, "DalsaRel.lock"), CStr(p.Id))
        Return p
    End Function

    <Fact>
    Public Sub StartedServiceStopsOnItsLicenceRefusalAndStopEndsARunningOne()
        ' A unique folder name, 32 hex digits from the GUID, keeps event files of separate runs
        ' apart.
        Dim events As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "events" & Guid.NewGuid().ToString("N"))).FullName
        ShowForm()
        Install()
        ' Registered before the click so the confirmation shown when starting is answered.
        AnswerYes()
        ' The service's process writes its event log as files there.
        Dim eventLogType As String = Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE")
        ' Mono's `local:` event log type writes entries as files under the given folder. The
        ' variable is set only around the click so that only the process started then inherits it.
        ' The old value is put back afterwards; if it was `Nothing`, the variable is removed.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & events)
        Ctl(Of Button)("btnState").PerformClick()
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", eventLogType)
        ' Re-reads every `.log` file in all subfolders on each call, so lines written after an
        ' earlier call are seen.
        Dim log As Func(Of String) = Function() String.Concat(Directory.GetFiles(events, "*.log", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)))
        PumpUntil(Function() log().Contains("Stopping Office Messenger Service"), 15)
        ' The service stops itself, so the status is polled until the button offers Start again.
        PumpUntil(Function()
                      UpdateStatus()
                      Return Ctl(Of Button)("btnState").Text = "Start"
                  End Function, 15)
        Assert.Equal("Service Status: SERVICE_STOPPED", Ctl(Of StatusBar)("StatusBar1").Text)
        ' Install is enabled again once the service has stopped; it is disabled while it runs, as
        ' the second half checks.
        Assert.True(Ctl(Of Button)("BtnInstall").Enabled)
        Assert.Contains("No licence for OIM", log())
        Assert.Contains("Stopping Office Messenger Service", log())
        Directory.Delete(events, True)

        ' The sleeping process makes the service read as running without a licence, so the Stop
        ' path can be tested.
        Dim service As Process = RunningService()
        UpdateStatus()
        Assert.Equal("Stop", Ctl(Of Button)("btnState").Text)
        Assert.False(Ctl(Of Button)("BtnInstall").Enabled)
        Assert.Equal("Service Status: SERVICE_RUNNING", Ctl(Of StatusBar)("StatusBar1").Text)
        AnswerYes()
        Ctl(Of Button)("btnState").PerformClick()
        Assert.Equal("Start", Ctl(Of Button)("btnState").Text)
        Assert.Contains("Stopping the service", Ctl(Of TextBox)("LogText").Text)
        ' The process is ended by the stop itself, within 5000 ms.
        Assert.True(service.WaitForExit(5000))
    End Sub

    <Fact>
    Public Sub ConnectsToStandaloneServerAndDisconnects()
        ' The server's folder must be current before the form is shown, since the form reads the
        ' service's port from the configuration there.
        StartServer()
        ShowForm()
        Ctl(Of Button)("BtnRemote").PerformClick()
        Assert.Equal({"Status", "Manager", "Trace Log"}, Tabs())
        Assert.True(Ctl(Of Button)("BtnTrace").Visible)
        ' The form's remoting client and its database slot are private, so both are read through
        ' reflection.
        Dim remote = CType(GetType(OfficeServiceMonitor.Form1).GetProperty("m_Remote", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m_Form), EVRELIO.ClientIntf.AlertRemoteClass)
        Dim slot As Integer = remote.m_DBIndex
        ' Reading `WantAck` for the slot succeeds while the slot is held. After disconnecting, the
        ' same read throws, which shows the slot was released.
        Assert.True(m_Server.Remote.WantAck(slot))

        m_Form.DisconnectFromService()
        Assert.Equal({"Status"}, Tabs())
        Assert.False(Ctl(Of Button)("BtnTrace").Visible)
        Assert.ThrowsAny(Of Exception)(Function() m_Server.Remote.WantAck(slot))
    End Sub

    <Fact>
    Public Sub TracingShowsLogLinesInTheStatusLogAndTracedMessagesInTheTraceLog()
        StartServer()
        ShowForm()
        Ctl(Of Button)("BtnRemote").PerformClick()
        ' The third tab page is Trace Log after connecting. Its first control holds the list of
        ' traced messages.
        Dim trace As ListView = Ctl(Of TabControl)("TabControl1").TabPages(2).Controls(0).Controls.OfType(Of ListView)().First()
        Dim log As TextBox = Ctl(Of TextBox)("LogText")
        Ctl(Of Button)("BtnTrace").PerformClick()
        Assert.Equal("Tracing", Ctl(Of Button)("BtnTrace").Text)
        ' The dispatcher logs the change, and the command is routed on while tracing is on.
        PumpUntil(Function() log.Text.Contains("Tracing ") AndAlso trace.Items.Count > 0, 15)
        UpdateStatus()
        Assert.Contains("Tracing ", log.Text)
        ' The fourth column holds the message variable's enum name, parsed back to `HDR_VAR`.
        ' Finding `ON_VAR` shows the tracing command itself was traced.
        Assert.Contains(HDR_VAR.ON_VAR, trace.Items.Cast(Of ListViewItem)().Select(Function(i) CType([Enum].Parse(GetType(HDR_VAR), i.SubItems(3).Text), HDR_VAR)))

        Ctl(Of Button)("BtnTrace").PerformClick()
        Assert.Equal("Trace", Ctl(Of Button)("BtnTrace").Text)
        ' The log line carries the enum name, for example "Tracing OFF_VAR".
        PumpUntil(Function() log.Text.Contains("Tracing " & HDR_VAR.OFF_VAR.ToString()), 15)
        Assert.Contains("Tracing " & HDR_VAR.OFF_VAR.ToString(), log.Text)
    End Sub

    <Fact>
    Public Sub OptionsOpenOnTheConnectionOrElseOnTheInstalledServicesConfigurationFile()
        StartServer()
        ShowForm()
        Ctl(Of Button)("BtnRemote").PerformClick()
        Dim options As SYSTEM_OPTIONS = Nothing
        ' Registered before the click. It keeps the options the dialog was opened with and closes
        ' it, so the click returns.
        Answer(Of EVRELIO.ClientIntf.Dlg_AlertOptions)(Sub(dlg)
                                                          options = dlg.m_Options
                                                          dlg.Close()
                                                      End Sub)
        Ctl(Of Button)("BtnOption").PerformClick()
        ' While connected, the options come from the server over the connection, so its remoting
        ' port appears.
        Assert.Equal(m_Server.RemotePort, options.RemotePort)
        ' Once disconnected, the next opening must fall back to the installed service's
        ' configuration file.
        m_Form.DisconnectFromService()

        ' Installed from a folder whose path has no other dot, as the file name split needs.
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "monitor" & Guid.NewGuid().ToString("N"))).FullName
        File.Copy(Path.Combine(m_Bin, "DalsaRel.exe"), Path.Combine(folder, "DalsaRel.exe"))
        Dim config As New MySettings()
        ' A port no test server uses, so finding it proves this file was read.
        config.ListenPort = 4321
        config.save(Path.Combine(folder, "DalsaRel.Config"))
        Directory.SetCurrentDirectory(folder)
        Ctl(Of Button)("BtnInstall").PerformClick()
        UpdateStatus()
        Answer(Of EVRELIO.ClientIntf.Dlg_AlertOptions)(Sub(dlg)
                                                          options = dlg.m_Options
                                                          dlg.Close()
                                                      End Sub)
        Ctl(Of Button)("BtnOption").PerformClick()
        ' Clean-up runs before the assertion so a failure cannot leave the temporary folder
        ' behind.
        Directory.SetCurrentDirectory(m_OldDir)
        Directory.Delete(folder, True)
        Assert.Equal(4321, options.ListenPort)
    End Sub

    <Fact>
    Public Sub RunningServiceIsConnectedAndClosingHidesToTheTrayUntilTheMenuBringsItBack()
        StartServer()
        Dim svc As New SCMAnagerClass.SCClass("DalsaRel")
        ' The path is quoted and installed directly, before the form exists, so the form finds the
        ' service installed and running when it starts.
        svc.FilePath = """" & Path.Combine(m_Bin, "DalsaRel.exe") & """"
        svc.Install()
        RunningService()
        ShowForm()
        ' An installed, running service is connected at startup, which adds the Manager and Trace
        ' Log tabs to Service Info.
        Assert.Equal({"Status", "Service Info", "Manager", "Trace Log"}, Tabs())
        Assert.Equal("Stop", Ctl(Of Button)("btnState").Text)
        Assert.DoesNotContain("Service is Stopped", Ctl(Of TextBox)("LogText").Text)

        ' Closing only hides the form. `DoEvents` lets the close handling run before visibility is
        ' checked.
        m_Form.Close()
        Application.DoEvents()
        Assert.False(m_Form.Visible)
        ' The tray icon is a non-public property, read through reflection.
        Dim sysIcon = CType(GetType(OfficeServiceMonitor.Form1).GetProperty("SysIcon", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(m_Form), NotifyIcon)
        Assert.True(sysIcon.Visible)
        ' The first item of the tray menu brings the form back.
        sysIcon.ContextMenu.MenuItems(0).PerformClick()
        Assert.True(m_Form.Visible)

        ' Stopping ends the sleeping process. The next status update drops the connection tabs and
        ' offers Start.
        svc.Stop()
        UpdateStatus()
        Assert.Equal({"Status", "Service Info"}, Tabs())
        Assert.Equal("Start", Ctl(Of Button)("btnState").Text)
    End Sub
End Class
