Imports System.Net.Sockets
Imports System.Threading
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Remoting


Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Remoting.Messaging

Imports EVRELIO.Strucks.Strucks
Imports EVRELIO.DataBase

Imports System.ServiceProcess

Public Class RemottingThreadClass
    'Version string
    Dim c_Version As String = "0.0.0.1"
    'channel for remote connects
    Dim serverChannel As TcpChannel
    'Thread
    Dim RemotingThread As System.Threading.Thread
    'if true Kill rthe thread
    Public m_Run As Boolean = False
    Private m_Thread As System.Threading.Thread
    'Input queue
    Dim InMsgQue As Queue
    'output queue
    Public OutMsgQue As Queue

    Event MsgEvent(ByVal str As String)
    'tracing level
    Private m_Tracing As Integer
    'Set to kill the thread
    Public m_Kill As New System.Threading.ManualResetEvent(False)
    'Set to start comms between threads
    Public m_Done As New System.Threading.ManualResetEvent(False)

    Public m_Start As New System.Threading.ManualResetEvent(False)
    'remoting port
    Public m_RemotePort As Integer

    Sub New(ByVal Port As Integer)

        'remoting port
        m_RemotePort = Port

        Try
            'create thread
            m_Thread = New Thread(AddressOf RemotingThr)
            m_Thread.Start()
        Catch e As System.Exception
            WriteToLog(ALERT_LEVEL.ErrorLevel, e.ToString)
        End Try

        'wait untill threads are up
        m_Start.WaitOne()

    End Sub
    Private Sub WriteToLog(ByVal errorlevel As ALERT_LEVEL, ByVal str As String)
        Dim amLog As ALERT_MSG = New ALERT_MSG
        If m_Run = False Then
            amLog.Src_ID = HDR_ID.IS_REMOTTING
            amLog.Dest_ID = HDR_ID.IS_DISPATCH
            amLog.Msg_Type = HDR_TP.MESSAGE_TP
            amLog.Msg_Var = HDR_VAR.WRITETOLOG_VAR
            'format data to ship
            amLog.DataObj = str
            amLog.Parm1 = errorlevel
            'set message to send
            OutMsgQue.Enqueue(amLog)
        End If
    End Sub
    Public Sub StopIt()
        m_Run = True
        m_Done.Set()
        m_Kill.WaitOne()
    End Sub
    Private Sub RemotingThr()

        Try
            'flag 2 keep running
            m_Run = False
            'incomming que
            InMsgQue = New Queue
            OutMsgQue = New Queue
            Dim str As String = "Started " & c_Version & vbCrLf
            str += "Port = " & m_RemotePort
            WriteToLog(ALERT_LEVEL.INFORMATION, str)
            'set up channels
            serverChannel = New TcpChannel(m_RemotePort)
            'register channel
            ChannelServices.RegisterChannel(serverChannel, False)
            ' Register this service type.
            RemotingConfiguration.RegisterWellKnownServiceType(GetType(AlertDBRemote), "BlueSmokeDBaseClass", WellKnownObjectMode.Singleton)

            'flag to init thread
            m_Start.Set()


            While m_Run = False
                'if there are events in the que and send the messages back to the appropriate
                ' client
                If Not (InMsgQue Is Nothing) Then
                    If (InMsgQue.Count > 0) Then
                        'unload job and process
                        Dim at As ALERT_MSG = InMsgQue.Dequeue
                        Select Case at.Msg_Type
                            Case HDR_TP.OPTIONS_TP
                                'get new port num
                                If at.Msg_Var = HDR_VAR.MOD_VAR Then
                                    If (at.DataObj.GetType Is GetType(SYSTEM_OPTIONS)) Then
                                        'get srcuct
                                        Dim alertOption As SYSTEM_OPTIONS = at.DataObj

                                        'change remote port
                                        If (alertOption.RemotePort <> m_RemotePort) Then
                                            WriteToLog(ALERT_LEVEL.WarnLevel, "Closing Old Port = " & m_RemotePort)
                                            'close
                                            ChannelServices.UnregisterChannel(serverChannel)
                                            'drop object
                                            serverChannel = Nothing
                                            WriteToLog(ALERT_LEVEL.WarnLevel, "Opening New Port = " & alertOption.RemotePort)
                                            'set new port
                                            m_RemotePort = alertOption.RemotePort
                                            'start up again
                                            serverChannel = New TcpChannel(m_RemotePort)
                                            'register channel
                                            ChannelServices.RegisterChannel(serverChannel, False)

                                        End If
                                    End If
                                End If
                            Case HDR_TP.TRACING_TP
                                'tracing level for all objects
                                m_Tracing = at.Msg_Var
                        End Select
                    Else
                        'wait for msg
                        If (m_Done.WaitOne(3000, True) = True) Then
                            Exit While
                        End If
                    End If
                End If
            End While
        Catch e As System.Exception
            WriteToLog(ALERT_LEVEL.ErrorLevel, "Exception" & e.ToString)
            'a port in use: the constructor is still released
            m_Start.Set()
        Finally
            If (serverChannel IsNot Nothing) Then

                ChannelServices.UnregisterChannel(serverChannel)
                serverChannel = Nothing
            End If
        End Try
        'flag thread is done
        m_Kill.Set()
    End Sub

 
End Class
