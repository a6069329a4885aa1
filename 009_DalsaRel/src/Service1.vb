' Runs as a Windows service that checks a license key on start, then builds a dispatch object from
' a config file beside the executable and copies the string alerts it queues into the Windows
' event log. The constructor prepares the licensor in service mode. OnStart validates the key and
' either stops the service or creates NotifyTh. NotifyTh raises MsgEvent, which RemoteMsg answers
' by draining its OutMsgQue. OnStop calls StopIt on the same object.
Option Explicit On 

Imports System.ServiceProcess
Public Class Service1
    Inherits System.ServiceProcess.ServiceBase
    ''' <summary>
    ''' Stays Nothing until OnStart passes the license check, so every user of it must allow for
    ''' that. WithEvents is what binds its MsgEvent to RemoteMsg.
    ''' </summary>
    Public WithEvents NotifyTh As EVRELIO.AlertServerClass.DispatchThreadClass
    Private m_Lic As Licensor.Licensor

#Region " Component Designer generated code "
    Public Sub New()
        MyBase.New()
        'no need for autologging the event is useless
        AutoLog = False

        'This call is required by the Component Designer.
        InitializeComponent()

        'put service name in Windows Services Manager 
        ServiceName = "DalsaRel"
        CanShutdown = True
        CanStop = True
        ' Created here rather than in OnStart, so the licensor exists before any start request
        ' arrives.
        m_Lic = New Licensor.Licensor
        m_Lic.ServiceMode = True
    End Sub

    'Service overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)


    End Sub


    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer. 
    ' Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
    End Sub

#End Region
#Region " Service Event Handlers "
    Protected Overrides Sub OnStart(ByVal args() As String)
        Dim ReturnCode As Integer
        Dim ConfigPath As String
        ' The return code picks the path. Zero or below stops the service. 1 and 2 log an error, 3
        ' to 6 log a warning, and 7 to 998 log information, and start continues in all three
        ' cases. 999 and above logs nothing. For example, 5 writes a warning and the service still
        ' starts.
        ReturnCode = m_Lic.ValidateKey("OIM")
        If ReturnCode <= 0 Then
            Dim Err As String
            Err = m_Lic.ErrorMsg
            EventLog.WriteEntry(Err, EventLogEntryType.Error)
            Err = m_Lic.licensepath
            EventLog.WriteEntry("Searching for license at:" + Err, EventLogEntryType.Error)
            ' ExitCode is set before Stop so the service reports the license code as its exit
            ' status. The Return keeps NotifyTh from being created.
            ExitCode = ReturnCode
            Me.Stop()
            Return

        End If
        If ReturnCode > 0 And ReturnCode < 999 Then
            If ReturnCode < 3 Then
                EventLog.WriteEntry(m_Lic.ErrorMsg, EventLogEntryType.Error)
            ElseIf ReturnCode < 7 Then
                EventLog.WriteEntry(m_Lic.ErrorMsg, EventLogEntryType.Warning)
            Else
                EventLog.WriteEntry(m_Lic.ErrorMsg, EventLogEntryType.Information)
            End If
        End If

        EventLog.WriteEntry("ON START Office Messenger", EventLogEntryType.Information)
        ' For a directory C:\Svc and assembly DalsaRel, this gives C:\Svc\DalsaRel.Config.
        ConfigPath = My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".Config"
        EventLog.WriteEntry("Starting Office Messenger Service with config file " + ConfigPath, EventLogEntryType.Information)
        NotifyTh = New EVRELIO.AlertServerClass.DispatchThreadClass(ConfigPath)
    End Sub
    Protected Overrides Sub OnStop()
        EventLog.WriteEntry("Stopping Office Messenger Service", EventLogEntryType.Information)
        ' The check is needed because a failed license check in OnStart leaves NotifyTh unset.
        If NotifyTh IsNot Nothing Then
            NotifyTh.StopIt()
        End If
    End Sub
    Protected Overrides Sub OnPause()

        EventLog.WriteEntry("Pausing Office Messenger Service", EventLogEntryType.Information)
    End Sub
    Protected Overrides Sub OnContinue()
        EventLog.WriteEntry("Continue Office Messenger Service", EventLogEntryType.Information)
    End Sub
#End Region
    ''' <summary>
    ''' Each event empties the whole queue. Dequeued messages whose Parm1 is neither ErrorLevel nor
    ''' INFORMATION are discarded without logging.
    ''' </summary>
    Private Sub RemoteMsg() Handles NotifyTh.MsgEvent
        Dim AMsg As EVRELIO.Strucks.Strucks.ALERT_MSG
        Dim srcText As String
        Dim typeText As String = ""
        Dim varText As String = ""


        While NotifyTh.OutMsgQue.Count > 0
            AMsg = CType(NotifyTh.OutMsgQue.Dequeue, EVRELIO.Strucks.Strucks.ALERT_MSG)
            If AMsg.Parm1 = EVRELIO.Strucks.Strucks.ALERT_LEVEL.ErrorLevel Or AMsg.Parm1 = EVRELIO.Strucks.Strucks.ALERT_LEVEL.INFORMATION Then

                ' The source labels are concatenated directly with the type and variant text.
                ' Because "G_Email" has no trailing space, it runs into the next word.
                Select Case AMsg.Src_ID
                    Case EVRELIO.Strucks.Strucks.HDR_ID.IS_EMAIL
                        srcText = "G_Email"
                    Case EVRELIO.Strucks.Strucks.HDR_ID.IS_DISPATCH
                        srcText = "G_Dispatch "
                    Case EVRELIO.Strucks.Strucks.HDR_ID.IS_REMOTTING
                        srcText = "g_Remoting "
                    Case EVRELIO.Strucks.Strucks.HDR_ID.IS_SOCKET
                        srcText = "G_Socket "

                    Case Else
                        srcText = " G_Main "

                End Select
                ' Types and variants without a fixed label fall back to their enum name, which has
                ' no trailing space.
                Select Case AMsg.Msg_Type
                    Case EVRELIO.Strucks.Strucks.HDR_TP.TP_NONE
                        typeText = ""
                    Case EVRELIO.Strucks.Strucks.HDR_TP.SESSION_TP
                        typeText = "SessionTP "
                    Case Else
                        typeText = AMsg.Msg_Type.ToString
                End Select
                Select Case AMsg.Msg_Var
                    Case EVRELIO.Strucks.Strucks.HDR_VAR.NONE
                        varText = ""
                    Case EVRELIO.Strucks.Strucks.HDR_VAR.ACK_VAR
                        varText = "AckVar "

                    Case EVRELIO.Strucks.Strucks.HDR_VAR.CONNECT_VAR
                        varText = "ConnectVar "
                    Case EVRELIO.Strucks.Strucks.HDR_VAR.FILEALERTMSG_VAR
                        varText = "AlertFileMsgVar "
                    Case EVRELIO.Strucks.Strucks.HDR_VAR.SYSTEMALERTMSG_VAR
                        varText = "AlertSystemMsgVar "

                    Case Else
                        varText = AMsg.Msg_Var.ToString
                End Select
                ' Only string payloads are written, and always as Information, even for ErrorLevel
                ' messages. Payloads of other types are dropped after being dequeued.
                If GetType(String) Is AMsg.DataObj.GetType Then
                    EventLog.WriteEntry(srcText + typeText + varText + CType(AMsg.DataObj, String), EventLogEntryType.Information)

                End If
            End If
        End While
    End Sub

End Class
