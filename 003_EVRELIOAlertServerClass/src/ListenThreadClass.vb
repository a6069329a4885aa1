Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization
Imports System.Runtime.Remoting


Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports System.Runtime.Remoting.Messaging

Imports EVRELIO.Strucks.Strucks
Imports EVRELIO.DataBase
Imports System.ServiceProcess


Public Class ListenThreadClass
    Dim c_Version As String = "0.0.1.0"
    'Listen for clients on this port
    Public m_PortNum As Integer
    'Set to kill the thread
    Public m_Kill As New System.Threading.ManualResetEvent(False)
    'Set to start comms between threads
    Public m_Done As New System.Threading.ManualResetEvent(False)
 
    Public m_Start As New System.Threading.ManualResetEvent(False)
    'Thread
    Private m_Thread As System.Threading.Thread
    'Input queue from the dispatcher
    Dim InMsgQue As Queue
    'output of the clients for the dispatcher to process
    Public m_ToDispatch As Queue
    'Set to wake the dispatcher when a message is queued for it
    Public m_DispatchEvent As Threading.ManualResetEvent
    'Client Listen Socket
    Private ListenSocket As Socket
    'List of all client sockets
    Private SessionSockets() As SessionInfo
    'Max available client socket
    Private maxClientSession As Integer
    'exit threads
    Public m_Run As Boolean = False
    'Alert Tracing Var
    Private m_Tracing As HDR_VAR

    Sub New(ByVal port As Integer, ByRef evt As ManualResetEvent)
        'get handel to dispatch alarm event object
        m_DispatchEvent = evt
        'set listen port
        m_PortNum = port
        maxClientSession = 0

        Try
            'start threads
            m_Thread = New Thread(AddressOf selectThreadMethod)
            m_Thread.Start()
        Catch ex As System.Exception

        End Try
        'wait for threads to init
        m_Start.WaitOne()
    End Sub

    Private Sub WriteToLog(ByVal errorlevel As ALERT_LEVEL, ByVal str As String)
        Dim amLog As ALERT_MSG = New ALERT_MSG
        If m_Run = False Then
            amLog.Src_ID = HDR_ID.IS_SOCKET
            amLog.Dest_ID = HDR_ID.IS_DISPATCH
            amLog.Msg_Type = HDR_TP.MESSAGE_TP
            amLog.Msg_Var = HDR_VAR.WRITETOLOG_VAR
            'format data to ship
            amLog.DataObj = str
            amLog.Parm1 = errorlevel
            'set message to send
            m_ToDispatch.Enqueue(amLog)
            'wake the dispatcher
            m_DispatchEvent.Set()
        End If
    End Sub

    Private Sub WriteConnectVar(ByVal user As String, ByVal pass As String, ByRef index As Integer)
        Dim alertMsg As New ALERT_MSG
        alertMsg.Dest_ID = HDR_ID.IS_DISPATCH
        alertMsg.Src_ID = HDR_ID.IS_SOCKET
        alertMsg.Msg_Type = HDR_TP.SESSION_TP
        alertMsg.Msg_Var = HDR_VAR.CONNECT_VAR
        alertMsg.Src_1 = index
        alertMsg.ToName = user
        alertMsg.DataObj = pass
        m_ToDispatch.Enqueue(alertMsg)
        'wake the dispatcher
        m_DispatchEvent.Set()
    End Sub
    Private Sub WriteDisconnectVar(ByRef index As Integer)
        Dim alertMsg As New ALERT_MSG
        alertMsg.Dest_ID = HDR_ID.IS_DISPATCH
        alertMsg.Src_ID = HDR_ID.IS_SOCKET
        alertMsg.Msg_Type = HDR_TP.SESSION_TP
        alertMsg.Msg_Var = HDR_VAR.DISCONNECT_VAR
        alertMsg.Src_1 = index
        m_ToDispatch.Enqueue(alertMsg)
        'wake the dispatcher
        m_DispatchEvent.Set()
    End Sub
    Public Sub StopIt()
        m_Run = True
        m_Done.Set()
        m_Kill.WaitOne()
    End Sub

    Public Sub MessageQue(ByVal s As ALERT_MSG)
        Dim d As New ALERT_MSG
        ALERT_MSG.Copy(s, d)
        InMsgQue.Enqueue(d)
        m_Done.Set()
    End Sub
    Private Sub selectThreadMethod()
        'List of client sockets that have received bytes
        Dim socketList As ArrayList
        Dim x As Integer
        Dim alert As ALERT_MSG
        Dim sysoption As SYSTEM_OPTIONS

        Try
            'inputQue
            InMsgQue = Queue.Synchronized(New Queue) ' the dispatcher adds to it
            'outputQue
            m_ToDispatch = Queue.Synchronized(New Queue) ' the dispatcher takes from it
            'create listsocket array
            socketList = New ArrayList

            'Create Listen Socket
            ListenSocket = setupServerSocket(m_PortNum)

            If ListenSocket Is Nothing Then
                WriteToLog(ALERT_LEVEL.ErrorLevel, "Error Allocating Listen Socket")
            End If

            'flag to init thread
            m_Start.Set()

            While m_Run = False

                Try
                    'This is to make sure if there are events in the que and
                    'then do not try to allocate time for another.
                    If (InMsgQue.Count = 0) Then
                        'if no message in que set to not redirect proc untill there are in que 
                        'or sockets that have anything to read
                        If m_Done.WaitOne(2000, True) = True Then
                            If m_Run = True Then Exit While
                            m_Done.Reset()
                        End If
                    End If

                    'clear array
                    socketList.Clear()
                    'add in server listen socket
                    If ListenSocket IsNot Nothing Then
                        socketList.Add(ListenSocket)
                    End If
                    'add all active client sockets
                    If Not (SessionSockets Is Nothing) Then
                        For x = 0 To maxClientSession - 1
                            If Not (SessionSockets(x) Is Nothing) Then
                                socketList.Add(SessionSockets(x).socket)
                            End If
                        Next
                    End If
                    ' Call select with our list of sockets that we're interested in receiving on
                    ' If something comes into the server's listenSocket (it's a new connection)
                    ' or into one of the other sockets (incoming stream from connections), the socket will become
                    ' "readable" during the call to Select(), and when it returns, it will have removed all the
                    ' sockets that AREN'T readable frome the list. The other sockets still in the list have something
                    ' to be read.
                    If socketList.Count > 0 Then Socket.Select(socketList, Nothing, Nothing, 250000)

                    'if there is something to read
                    If socketList.Count <> 0 Then
                        ' a stop asked for meanwhile (StopIt) stays asked for
                        If Not checkReadSockets(socketList) Then m_Run = True
                    End If

                    'if there are any events in the que and send the messages back to the appropriate
                    ' client
                    If (InMsgQue IsNot Nothing) Then
                        If (InMsgQue.Count > 0) Then
                            'unload job and process
                            alert = InMsgQue.Dequeue

                            If (alert.Msg_Type = HDR_TP.TRACING_TP) Then
                                m_Tracing = alert.Msg_Var
                            ElseIf (alert.Msg_Type = HDR_TP.OPTIONS_TP) Then

                                If (alert.Msg_Var = HDR_VAR.MOD_VAR) Then
                                    If (TypeOf alert.DataObj Is SYSTEM_OPTIONS) Then
                                        'get srcuct
                                        sysoption = alert.DataObj

                                        'change listen port
                                        If (sysoption.ListenPort <> m_PortNum) Then
                                            WriteToLog(ALERT_LEVEL.ErrorLevel, "Closing Old Port = " & m_PortNum)
                                            'clos socket
                                            If ListenSocket IsNot Nothing Then ListenSocket.Close()
                                            'drop object
                                            ListenSocket = Nothing
                                            WriteToLog(ALERT_LEVEL.ErrorLevel, "Opening New Port = " & sysoption.ListenPort)
                                            'set new port
                                            m_PortNum = sysoption.ListenPort
                                            'start up again
                                            ListenSocket = setupServerSocket(sysoption.ListenPort)
                                        End If
                                    End If
                                End If
                            Else

                                If Not (SessionSockets(alert.Dest_1) Is Nothing) Then
                                    WriteToClient(SessionSockets(alert.Dest_1).socket, alert)
                                End If


                            End If
                        End If
                    End If
                Catch e As System.Exception
                    WriteToLog(ALERT_LEVEL.ErrorLevel, e.ToString)
                End Try
            End While
            If ListenSocket IsNot Nothing Then ListenSocket.Close()
            For x = 0 To maxClientSession - 1
                If Not (SessionSockets(x) Is Nothing) Then
                    SessionSockets(x).socket.Close()
                End If
            Next
        Catch e As System.Exception
            If (m_Run = False) Then WriteToLog(ALERT_LEVEL.ErrorLevel, e.ToString)
        End Try
        'flag to close threads
        m_Kill.Set()
    End Sub
    Private Function setupServerSocket(ByRef port As Integer) As Socket
        Dim serverSock As Socket = Nothing
        Dim statusStr As String = ""
        Try
            If ListenSocket Is Nothing Then statusStr = "Started " & c_Version & vbCrLf Else statusStr = "Restarting " & c_Version & vbCrLf
            statusStr += " Creating Listen Socket on Port " & m_PortNum & vbCrLf
            serverSock = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            Dim endpoint As New IPEndPoint(IPAddress.Any, port)

            statusStr += " Binding Socket" & vbCrLf
            serverSock.Bind(endpoint)

            statusStr += " Start Listening " & vbCrLf
            serverSock.Listen(5)
        Catch sc As SocketException
            statusStr += sc.ToString & vbCrLf
            serverSock = Nothing ' not bound: no listen socket
        Catch ex As Exception
            statusStr += ex.ToString & vbCrLf
            serverSock = Nothing
        End Try

        WriteToLog(ALERT_LEVEL.INFORMATION, statusStr)
        Return serverSock
    End Function

    Private Sub WriteToClient(ByRef Sock As Socket, ByRef msg As ALERT_MSG)
        ' 9999 bytes: the most the 4-digit length header can frame
        Dim bufOut(9998) As Byte

        ' Allocate a memorystream for holding the serialized objects.
        Dim ms As New MemoryStream(bufOut)

        Dim hdr(4) As Byte

        'save time of event
        msg.oTime = Microsoft.VisualBasic.TimeOfDay

        ' Allocate a binary formatter
        Dim bin As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Try
            'Copy variable into memory stream
            bin.Serialize(ms, msg)

            'get lenght of message
            Dim l As Integer = CInt(ms.Position)
            'get message len
            hdr = System.Text.Encoding.UTF8.GetBytes(l.ToString)
            ReDim Preserve hdr(3)
            'write hdr and then packet
            Sock.Send(hdr, 4, SocketFlags.None)
            Sock.Send(bufOut, l, SocketFlags.None)
        Catch sse As SerializationException
            WriteToLog(ALERT_LEVEL.ErrorLevel, "WriteAlertMsg:Failed to serialize. Reason: " & sse.Message)

        Finally
        End Try
    End Sub
    Private Function checkReadSockets(ByVal read_sockets As ArrayList) As Boolean

        Dim sock As Socket
        Dim retval As Boolean = True

        Try
            For Each sock In read_sockets
                'Check if this is the listensocket that we are reading...it being readable means we 
                'have an incoming connection.  If it's not the listensocket then
                'it must be open traffic on a connected client socket
                If sock Is ListenSocket Then
                    Try
                        'do we have room for more connection?
                        Dim i As Integer = FindOpenConnection()
                        If i = -1 Then
                            'Resize array to one more than the current connections
                            '- when we get here, maxConnection will be equal to the
                            ' previous length of the array
                            ReDim Preserve SessionSockets(maxClientSession)
                            'new client index
                            i = maxClientSession
                            'increment count
                            maxClientSession += 1
                        End If

                        If i <> -1 Then
                            SessionSockets(i) = New SessionInfo
                            SessionSockets(i).index = i
                            SessionSockets(i).socket = sock.Accept()
                        End If
                        WriteToLog(ALERT_LEVEL.WarnLevel, "Client Connection")

                    Catch e As ObjectDisposedException

                        retval = False
                    End Try
                Else
                    'Another client socket has bytes to be read
                    ReadSocket(sock)
                End If
            Next
        Catch e As System.Exception
            WriteToLog(ALERT_LEVEL.ErrorLevel, e.ToString)
        End Try

        Return (retval)
    End Function
    Private Sub ReadSocket(ByRef so As Socket)

        Dim buflen As Integer
        Dim bytesToRead As Integer
        Dim hdr(4) As Byte
        'find sock
        Dim sess As SessionInfo = FindConnection(so)

        If sess Is Nothing Then
            so.Close()
            Exit Sub
        End If

        Try
            If Not sess.GotHeader Then
                'get header len
                buflen = sess.socket.Receive(hdr, 4, SocketFlags.None)

                If buflen = 4 Then
                    'make chars into 
                    sess.HdrLen = CInt(System.Text.Encoding.UTF8.GetString(hdr))
                    sess.GotHeader = True
                    ReDim sess.Buffer(sess.HdrLen + 10)
                End If
            Else
                'end of packet
                bytesToRead = sess.HdrLen - sess.BufLen
                buflen = sess.socket.Receive(sess.Buffer, sess.BufLen, bytesToRead, SocketFlags.None)
                sess.BufLen += buflen
                'see if we have all parts of msg
                If sess.BufLen = sess.HdrLen Then
                    ProcessReceivedMsg(sess, sess.Buffer, sess.HdrLen)
                    sess.GotHeader = False
                    sess.BufLen = 0
                Else
                    'to bad there are more pieces
                    sess.GotHeader = True
                End If
            End If
        Catch sc As SocketException
            If sc.ErrorCode = SocketError.ConnectionReset Then
                'Connection lost
                DisconnectSession(sess)
                Exit Sub
            End If
        Catch ex As Exception
            'a header that is no length ends this session, the other sockets are still read
            DisconnectSession(sess)
            Exit Sub
        End Try
        'check for 0 bytes (sockcet closed)
        If buflen = 0 Then
            DisconnectSession(sess)
        End If
    End Sub
    Private Sub DisconnectSession(ByRef se As SessionInfo)
        'if not already
        If Not SessionSockets(se.index) Is Nothing Then
            WriteToLog(ALERT_LEVEL.GeneralLevel, "Socket Closed(" & se.index & ")")
            SessionSockets(se.index).socket.Close()
            SessionSockets(se.index) = Nothing
            WriteDisconnectVar(se.index)
        End If
    End Sub
    Private Sub ProcessReceivedMsg(ByVal sender As SessionInfo, ByVal Buffer() As Byte, ByVal len As Integer)

        Dim msg As ALERT_MSG = Nothing
        'Copy binary (serialized) data into the memorystream
        Dim ms As New MemoryStream(Buffer, 0, len)

        'allocate binary formatter
        Dim bin As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        bin.Binder = New AlertMsgBinder

        Try
            'translate stream to object
            msg = CType(bin.Deserialize(ms), ALERT_MSG)
        Catch se As SerializationException
            WriteToLog(ALERT_LEVEL.ErrorLevel, "ProcessReceivedMsg: Failed to serialize. Reason: " & se.Message)
            Exit Sub
        Finally
        End Try

        msg.Src_ID = HDR_ID.IS_SOCKET
        msg.Src_1 = sender.index
        'enqueue selctthread msg
        m_ToDispatch.Enqueue(msg)
        'wake the dispatcher
        m_DispatchEvent.Set()
    End Sub
    Private Function FindConnection(ByVal s As Socket) As SessionInfo
        'Loop through the collection of connections to find the one that 
        'owns the passed sockethandle
        Dim i As Integer
        For i = 0 To maxClientSession - 1
            'find message in que
            If Not (SessionSockets(i) Is Nothing) Then
                If (SessionSockets(i).socket Is s) Then
                    FindConnection = SessionSockets(i)
                    Exit Function
                End If
            End If
        Next
        'return message not found
        FindConnection = Nothing
        Exit Function
    End Function
    Private Function FindOpenConnection() As Integer
        Dim i As Integer
        'If the connection array has not yet been initialized, 
        If (SessionSockets Is Nothing) Then
            Return (-1)
        End If

        For i = 0 To maxClientSession - 1

            If SessionSockets(i) Is Nothing Then
                Return (i)
            End If
        Next
        Return (-1)
    End Function
End Class
