Imports System.IO
Imports System.ComponentModel
Imports System.Threading
Imports SCMAnagerClass

''' <summary>
''' Main window. It polls the service through the service manager, manages the live connection to
''' the running service, and adds or removes tabs to match.
''' </summary>
Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created on the first status update and then reused. Later passes only call Retrieve.
    ''' </summary>
    Private scMan As SCMAnagerClass.SCClass
    ''' <summary>
    ''' Checked only while this is Nothing, so the missing database engine is looked up on the
    ''' first update only.
    ''' </summary>
    Private scSQLExpress As SCMAnagerClass.SCClass

    Private WithEvents m_Remote As EVRELIO.ClientIntf.AlertRemoteClass

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Me.Show()
        Me.ShowInTaskbar = True
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        Me.Shutdown()
    End Sub

    Dim ExitNow As Boolean = False

    Protected Sub Shutdown()
        ' The tray icon is hidden before exit so it does not stay in the tray after the process
        ' ends. ExitNow lets the Closing that Application.Exit raises close the form.
        ExitNow = True
        Me.SysIcon.Visible = False
        Me.DisconnectFromService()
        Application.Exit()

    End Sub


    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SysIcon.Visible = False
        Me.ShowInTaskbar = True
        Me.UpdateServiceStatus()
    End Sub

    ''' <summary>
    ''' Brings the buttons, status text and connection into line with the service state. Runs on
    ''' load, every 5 seconds from Timer1, and after each Start or Stop.
    ''' </summary>
    Private Sub UpdateServiceStatus()
        ' Timer1 is off while this runs so a tick cannot start a second pass during a slow service
        ' query or connect. Every exit path turns it back on.
        Me.Timer1.Enabled = False
        If (scSQLExpress Is Nothing) Then
            scSQLExpress = New SCClass("SQL Server (SQLEXPRESS)")
            If Not (scSQLExpress Is Nothing) Then
                If Not scSQLExpress.IsInstalled Then
                    Me.LogText.Text = "SQL Express is not installed. Install SQL Express " + vbNewLine + _
                    " before Starting the DalsaRel" + vbNewLine
                End If
            End If
        End If
        If (scMan Is Nothing) Then
            scMan = New SCClass("DalsaRel")
            If Not (scMan Is Nothing) Then
                If (scMan.IsInstalled) Then
                    ' Retrieve comes first so UpdateDriverInfo reads the current FilePath.
                    scMan.Retrieve()
                    Me.UpdateDriverInfo()
                End If

            End If
        End If
        ' If Service Manager can not be accessed then exit
        If scMan Is Nothing Then
            Me.Timer1.Enabled = True
            Return
        End If
        ' If the Service is installed retrieve info about it
        If scMan.IsInstalled Then
            scMan.Retrieve()
            Me.BtnInstall.Text = "Uninstall"
            ' While disconnected, a stopped service's line is added once. The notes and the
            ' service's log lines above it stay.
            If (m_Remote Is Nothing) AndAlso scMan.Status = SCMAnagerClass.ServiceStatus.SERVICE_STOPPED AndAlso Not Me.LogText.Text.TrimEnd().EndsWith("Service is Stopped. Use the Start Button") Then
                Me.LogText.AppendText("Service is Stopped. Use the Start Button" + vbNewLine)
            End If
            Me.BtnRemote.Hide()
            Me.btnState.Show()

        Else
            Me.BtnInstall.Text = "Install"
            ' As above; a standalone server's log lines are appended while connected.
            If (m_Remote Is Nothing) AndAlso Not Me.LogText.Text.TrimEnd().EndsWith("Use the Install Button to Install the Alert Service") Then
                Me.LogText.AppendText("Use the Install Button to Install the Alert Service " + vbNewLine)
            End If
            Me.StatusBar1.Text = "Service Not installed"
            Me.BtnRemote.Show()
            Me.btnState.Hide()
            Me.btnState.Text = "Start"
            ' If service is not installed then it must
            ' be stopped and cant be managed so disconnect from the server

            If Not m_Remote Is Nothing Then
                If Not m_Remote.m_ConnectOK Then
                    Me.BtnTrace.Hide()
                    Me.BtnOption.Hide()
                End If
            Else
                Me.BtnOption.Hide()
            End If
            Me.Timer1.Enabled = True
            Return
        End If
        ' If the service is installed combine the Service Status and
        ' Connection Status Into information

        If scMan.IsInstalled Then
            Select Case scMan.Status
                Case SCMAnagerClass.ServiceStatus.SERVICE_STOPPED
                    Me.btnState.Enabled = True
                    Me.btnState.Text = "Start"
                    Me.BtnInstall.Enabled = True
                    ' When stopped there is no connection, so the Config File button only works
                    ' through the driver info page's file name.
                    If m_DriverInfo Is Nothing Then
                        Me.BtnOption.Hide()
                    Else
                        Me.BtnOption.Show()
                    End If
                    ' Do not allow a stopped service to be monitored
                    Me.BtnTrace.Hide()
                    Me.StatusBarPanel2.Text = "Use the Start Button to Start the Service"

                    ' Removes the connection tabs, which need a running service.
                    Me.DisconnectFromService()

                Case SCMAnagerClass.ServiceStatus.SERVICE_RUNNING
                    Me.btnState.Enabled = True
                    Me.btnState.Text = "Stop"
                    Me.BtnInstall.Enabled = False
                    Me.BtnOption.Show()
                    ' A Running service can be monitored
                    Me.BtnTrace.Show()
                    Me.StatusBarPanel2.Text = "Use the Stop Button to Stop the Service"

                    ' Does nothing if already connected, so each tick connects once at most. A
                    ' failed attempt leaves m_Remote Nothing and is retried on the next tick.
                    Me.ConnectToService()

                Case SCMAnagerClass.ServiceStatus.SERVICE_PAUSED
                    Me.btnState.Enabled = False
                    Me.btnState.Text = "Paused"
                    Me.BtnInstall.Enabled = False
                    Me.BtnOption.Hide()
                    Me.BtnTrace.Hide()
                    Me.StatusBarPanel2.Text = "Use the Continue Button to Resume the Service"
                Case Else
                    Me.btnState.Enabled = False
                    Me.BtnInstall.Enabled = False
                    Me.BtnOption.Hide()
                    Me.BtnTrace.Hide()

            End Select
            Me.StatusBar1.Text = "Service Status: " + scMan.Status.ToString()
        Else
            Me.btnState.Enabled = False
            Me.btnState.Text = "Start"
            Me.BtnInstall.Enabled = True
            Me.BtnOption.Hide()
            Me.BtnTrace.Hide()
        End If
        Me.Timer1.Enabled = True
    End Sub

    Private Sub BtnInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnInstall.Click
        ' The path comes from the current working directory, not the executable's folder. It is
        ' quoted so a path with spaces is read as one command.
        scMan.FilePath = Chr(34) + Directory.GetCurrentDirectory + "\DalsaRel.exe" + Chr(34)
        Me.Cursor = Cursors.WaitCursor
        Try
            If Me.BtnInstall.Text = "Install" Then
                ' If service is not installed then install it
                scMan.DisplayName = "ZenraNix Office Messenger Server"
                scMan.Description = " Processes Inter Office messages from applications and  sends the message to selected users and computers of the Message. If the service is stopped, then these messages will not be processed. "
                ' Demand start means the service does not run at boot. It is started with the Start
                ' button.
                scMan.StartMode = ServiceStartMode.SERVICE_DEMAND_START
                Me.LogText.AppendText("Installing the service" & vbNewLine)

                scMan.Install()
                ' Refreshes IsInstalled and FilePath before the driver info page is built from them.
                scMan.Retrieve()
                Me.UpdateDriverInfo()
            Else
                ' If service is installed then Uninstall it
                Me.LogText.AppendText("Uninstalling the service" & vbNewLine)
                scMan.Uninstall()
                scMan.Retrieve()
                ' Remove the Service info Tab if it exists
                If Not (Me.m_DriverInfo Is Nothing) Then
                    ' The page describes a service file that is no longer registered.
                    Me.TabControl1.TabPages.Remove(Me.m_DriverTab)
                    Me.m_DriverTab = Nothing
                    Me.m_DriverInfo = Nothing
                End If

            End If
        Catch ex As Exception
            Me.StatusBarPanel2.Text = ex.Message
        End Try
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' The action depends on the current status, not on the button text. Start and stop pending do
    ''' nothing. The status is refreshed in every case.
    ''' </summary>
    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnState.Click
        ' Use the Start Button to start the service or Stop the Service
        ' Use the continue Button to Resume the Service unless already paused
        Try
            Select Case scMan.Status
                Case SCMAnagerClass.ServiceStatus.SERVICE_STOPPED
                    If MsgBox("Start the Alert Service ?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Alert Monitor") = MsgBoxResult.Yes Then
                        Me.Cursor = Cursors.WaitCursor
                        scMan.Start()
                        Me.LogText.AppendText("Starting the service" & vbNewLine)
                        Me.Cursor = Cursors.Default
                    End If
                Case SCMAnagerClass.ServiceStatus.SERVICE_RUNNING
                    If MsgBox("Stop the Alert Service ?", MsgBoxStyle.YesNo + MsgBoxStyle.Question, "Alert Monitor") = MsgBoxResult.Yes Then
                        Me.Cursor = Cursors.WaitCursor
                        scMan.Stop()
                        Me.LogText.AppendText("Stopping the service" & vbNewLine)
                        Me.Cursor = Cursors.Default
                    End If
                Case SCMAnagerClass.ServiceStatus.SERVICE_START_PENDING
                Case SCMAnagerClass.ServiceStatus.SERVICE_STOP_PENDING
            End Select
        Catch ex As Exception
            Me.StatusBarPanel2.Text = ex.Message
            Me.Cursor = Cursors.Default
        End Try

        ' Refresh now rather than waiting up to 5 seconds for Timer1.
        Me.UpdateServiceStatus()

    End Sub

    Private Sub SysIcon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SysIcon.DoubleClick
        Me.SysIcon.Visible = False
        Me.Show()
    End Sub

    Private Sub UpdateDriverInfo()
        If Not scMan Is Nothing Then
            If scMan.IsInstalled Then
                ' Update the driver info
                Dim servicePath As String
                ' FilePath is stored quoted, as set at install. Trimming the quote characters
                ' gives a plain path, e.g. "C:\App\Svc.exe" in quotes becomes C:\App\Svc.exe.
                servicePath = scMan.FilePath.Trim(Chr(34))
                servicePath.Remove(servicePath.Length - 1, 1)
                ' If the driver info page does not exist then create if
                If m_DriverInfo Is Nothing Then
                    m_DriverInfo = New DriverInfoPage(servicePath)
                    m_DriverInfo.Dock = DockStyle.Fill
                    Me.m_DriverTab = New TabPage("Service Info")
                    Me.m_DriverTab.Dock = DockStyle.Fill
                    Me.m_DriverTab.Controls.Add(m_DriverInfo)
                    Me.TabControl1.TabPages.Add(m_DriverTab)
                Else
                    m_DriverInfo.updateInfo(servicePath)
                End If
            ElseIf Not m_DriverInfo Is Nothing Then
                ' If the driver info page exists because it was previously 
                ' installed then remove it
                Me.TabControl1.TabPages.Remove(m_DriverTab)
                Me.m_DriverTab = Nothing
                Me.m_DriverInfo = Nothing
                Me.BtnOption.Hide()
            End If
        End If
    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' If Service is running Minimize the form to the system tray
        If Not ExitNow AndAlso Not scMan Is Nothing AndAlso scMan.IsInstalled Then
            Select Case scMan.Status
                Case SCMAnagerClass.ServiceStatus.SERVICE_RUNNING
                    ' Only the tray icon remains. Double click or the first menu item brings the
                    ' form back. A hidden form has no taskbar button, and changing ShowInTaskbar
                    ' re-creates the window, which Mono leaves on the screen.
                    Me.Hide()
                    Me.SysIcon.Visible = True
                    Me.SysIcon.Text = "Alert Service Monitor"
                    e.Cancel = True
            End Select

        End If
    End Sub

    ''' <summary>
    ''' Handler for readmsg. Messages are ignored until the trace tab exists, and that tab is
    ''' created only after a connection with a working database. Any failure, including a failed
    ''' cast of obj, ends in one log line.
    ''' </summary>
    Private Sub RemoteMessageRecv(ByRef dir As Byte, ByRef obj As Object)
        ' Display the messages that come from the message monitor
        Try

            If Me.m_DebugList Is Nothing Then
                Exit Sub
            End If
            Dim alr As EVRELIO.Strucks.Strucks.ALERT_MSG
            alr = CType(obj, EVRELIO.Strucks.Strucks.ALERT_MSG)

            ' SESSION_TP messages go to the manager tab; the dispatcher's log lines (MESSAGE_TP) and
            ' traced messages, which keep their own types, go through the Msg_Var cases below.
            Select Case alr.Msg_Type
                ' m_UserTab is created together with m_DebugList, so it exists whenever this point
                ' is reached.
                Case EVRELIO.Strucks.Strucks.HDR_TP.SESSION_TP
                    '  This section does the code to handle Clients requesting further
                    ' info about client
                    Me.m_UserTab.UpdateSessionInfo(alr)
                Case Else
                    Select Case alr.Msg_Var
                        Case EVRELIO.Strucks.Strucks.HDR_VAR.ALERT
                            ' If this is a Popup type message then display the popup message
                            ' The runtime type of DataObj decides which fields become the title
                            ' and text. An unrecognised type shows nothing. A Nothing DataObj
                            ' throws and is caught below.
                            If alr.DataObj.GetType Is GetType(String) Then
                                PopupMsg(alr.Str2, CType(alr.DataObj, String))
                            ElseIf alr.DataObj.GetType Is GetType(EVRELIO.Strucks.Strucks.SYSTEM_ALERT_MSG) Then
                                Dim sysMsg As EVRELIO.Strucks.Strucks.SYSTEM_ALERT_MSG
                                sysMsg = CType(alr.DataObj, EVRELIO.Strucks.Strucks.SYSTEM_ALERT_MSG)
                                PopupMsg(sysMsg.Subject, sysMsg.Msg)
                            ElseIf alr.DataObj.GetType Is GetType(EVRELIO.Strucks.Strucks.FILE_ALERT_MSG) Then
                                Dim fileMsg As EVRELIO.Strucks.Strucks.FILE_ALERT_MSG
                                fileMsg = CType(alr.DataObj, EVRELIO.Strucks.Strucks.FILE_ALERT_MSG)
                                PopupMsg(fileMsg.Str1, fileMsg.Msg)
                            End If
                        Case EVRELIO.Strucks.Strucks.HDR_VAR.WRITETOLOG_VAR
                            ' If this is a log message then output it to the log tab
                            If alr.DataObj.GetType Is GetType(String) Then
                                Me.LogText.AppendText(CType(alr.DataObj, String) & vbNewLine)
                            Else
                                Me.LogText.AppendText("Log Message Not string type" & vbNewLine)
                            End If
                        ' Other variants go to the trace tab with their direction byte.
                        Case Else
                            ' Otherwise output the information to the trace tab
                            Me.m_DebugList.AddMsg(dir, alr)
                    End Select
            End Select
        Catch ex As Exception
            Me.LogText.AppendText("Error Displaying Buffer")
        End Try
    End Sub

    Public Sub PopupMsg(ByVal Title As String, ByVal Msg As String)
        ' Modal, so message handling on this thread waits until the box is closed.
        MsgBox(Msg, MsgBoxStyle.Information, Title)
    End Sub

    Dim m_DriverInfo As DriverInfoPage
    Dim m_DriverTab As TabPage
    Dim m_DebugList As DebugMessagesTab
    Dim m_UserTab As EVRELIO.ClientIntf.UserTabPage
    Dim m_ConnTab As TabPage
    Dim m_MsgTab As TabPage
    Dim m_TracingTab As TabPage

    Private Sub BtnRemote_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRemote.Click
        ConnectToService()
    End Sub

    ''' <summary>
    ''' Does nothing while connected. The message handler is attached only when Connect returns OK.
    ''' Tabs and buttons are added only when the database is reachable. Otherwise m_Remote is
    ''' cleared so the next status update tries again.
    ''' </summary>
    Public Sub ConnectToService()

        ' If the Service is not being monitored Connect to the Service Monitor
        If (Me.m_Remote Is Nothing) Then
            Me.m_Remote = New EVRELIO.ClientIntf.AlertRemoteClass
            ' The service listens on the RemotePort of its configuration, beside its program.
            Dim config As New EVRELIO.Strucks.MySettings
            config.load(Directory.GetCurrentDirectory + "\DalsaRel.Config")
            Me.m_Remote.m_Port = config.RemotePort

            Me.LogText.AppendText(vbNewLine & "Connecting to Service" & vbNewLine)
            ' Connect to the service only
            If Me.m_Remote.Connect("localhost", "SERVICEMONITOR", config.MonitorPassword) = EVRELIO.Strucks.Strucks.RETURN_CODE.OK Then
                Me.LogText.AppendText("Connected to Service" & vbNewLine)
                Me.m_Remote.WantAck = True
                AddHandler Me.m_Remote.readmsg, AddressOf Me.RemoteMessageRecv
                If Me.m_Remote.m_DataBaseOK Then
                    Me.LogText.AppendText("Database Connection OK" & vbNewLine)
                    ' This handels Client Requests
                    ' If the Database is OK Then instanciate The User Tab
                    ' This is where the user talks
                    ' This implements the following as stated in the documentation
                    ' Displays the current users 
                    ' To Send a Test message Select a user from the Test Tab and Send a Test Msg from the Odbc Tab
                    ' Displays users Software run
                    ' Displays users computer or connection

                    Me.m_UserTab = New EVRELIO.ClientIntf.UserTabPage(Me.m_Remote.m_DBIndex, Me.m_Remote.DBObj)
                    Me.m_UserTab.Dock = DockStyle.Fill
                    Me.m_ConnTab = New TabPage("Manager")
                    Me.m_ConnTab.Dock = DockStyle.Fill
                    Me.m_ConnTab.Controls.Add(Me.m_UserTab)
                    Me.TabControl1.TabPages.Add(Me.m_ConnTab)
                    ' This is the trace messages from the Other Monitor
                    Me.m_DebugList = New DebugMessagesTab
                    Me.m_DebugList.Dock = DockStyle.Fill
                    Me.m_MsgTab = New TabPage("Trace Log")
                    Me.m_MsgTab.Dock = DockStyle.Fill
                    Me.m_MsgTab.Controls.Add(Me.m_DebugList)
                    Me.TabControl1.TabPages.Add(Me.m_MsgTab)
                    Me.BtnTrace.Show()
                    Me.BtnOption.Show()

                Else
                    Me.LogText.AppendText("Database Connection Failed" & vbNewLine)
                    ' Stopped and dropped so UpdateServiceStatus retries the connection on its next
                    ' tick.
                    Me.m_Remote.Stopit()
                    Me.m_Remote = Nothing
                End If
            Else
                Me.m_Remote = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stops the remote link, then removes the tabs that depend on it. Does nothing when not
    ''' connected.
    ''' </summary>
    Public Sub DisconnectFromService()
        If Not Me.m_Remote Is Nothing Then
            ' If the Service is being monitored Disconnect from the Service Monitor
            Me.m_Remote.Stopit()
            If Not Me.m_MsgTab Is Nothing Then
                Me.TabControl1.TabPages.Remove(Me.m_MsgTab)
                Me.m_MsgTab = Nothing
            End If
            If Not Me.m_ConnTab Is Nothing Then
                Me.TabControl1.TabPages.Remove(Me.m_ConnTab)
                Me.m_ConnTab = Nothing
            End If
            If Not Me.m_TracingTab Is Nothing Then
                Me.TabControl1.TabPages.Remove(Me.m_TracingTab)
                Me.m_TracingTab = Nothing
            End If
            Me.m_Remote = Nothing
            Me.BtnTrace.Hide()
            Me.BtnOption.Hide()
        End If
    End Sub

    Private Sub BtnTrace_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnTrace.Click
        ' Start debugging
        If Not Me.m_Remote Is Nothing Then
            ' If the Service is being debugged
            If Me.BtnTrace.Text = "Tracing" Then
                Me.BtnTrace.Text = "Trace"
                Me.m_Remote.TurnTracingOFF()
            Else
                Me.BtnTrace.Text = "Tracing"
                Me.m_Remote.TurnTracingON()
            End If
        End If
    End Sub

    Private Sub BtnOption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnOption.Click
        ' Show the options dialog
        Me.Timer1.Enabled = False
        If Not m_Remote Is Nothing Then
            Dim dlg As EVRELIO.ClientIntf.Dlg_AlertOptions
            ' When connected, options are edited through the service's database object. Otherwise
            ' the config file named after the service file is used.
            dlg = New EVRELIO.ClientIntf.Dlg_AlertOptions(Me.m_Remote.DBObj)
            dlg.ShowDialog()
        Else
            If Not Me.m_DriverInfo Is Nothing Then
                ' Get the Driver File name
                Dim fileName, nameParts() As String
                Dim Config As String
                fileName = Me.m_DriverInfo.g_FileName.Text
                ' Only a name with exactly one dot is used, e.g. Svc.exe gives Svc.Config. A name
                ' like my.svc.exe splits into three parts and no dialog opens.
                nameParts = fileName.Split("."c)
                ' Only open the config file if the file name can be split
                If nameParts.Length = 2 Then
                    Config = nameParts(0) + ".Config"
                    Dim dlg As EVRELIO.ClientIntf.Dlg_AlertOptions
                    dlg = New EVRELIO.ClientIntf.Dlg_AlertOptions(Config)
                    dlg.ShowDialog()
                End If
            End If
        End If
        Me.Timer1.Enabled = True
    End Sub


    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.UpdateServiceStatus()
    End Sub

    ''' <summary>
    ''' Interval is 60 seconds. The designer leaves this timer disabled.
    ''' </summary>
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Me.UpdateDriverInfo()
    End Sub

    ''' <summary>
    ''' Focus also brings the form back from the tray.
    ''' </summary>
    Private Sub Form1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus
        Me.SysIcon.Visible = False
        Me.Show()
    End Sub

    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer
        i = CInt(Me.m_Remote.DBObj.MyIndex)
    End Sub

End Class
