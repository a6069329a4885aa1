Imports System
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks

''' <summary>
''' Client for one TCP link that sends ALERT_MSG objects serialized with BinaryFormatter, each
''' framed by a four-byte decimal length. It reads replies asynchronously through DoReadCallBack,
''' raising SockRcvMsg for each whole message and SockError when the link fails.
''' </summary>
Public Class NetSocketClass
 Public MySock As Socket
 Public m_Status As Int32
 Public m_SessionID As Int32
 ''' <summary>
 ''' Reset to 0 by Connect; SendConnect then raises it to 1, so the first SendData after a connect
 ''' carries sequence 2.
 ''' </summary>
 Public m_SeqNumber As Int32
 Public m_UserName, m_Password As String
 Public m_UsersList As System.Collections.ArrayList
 Const READ_BUFFER_SIZE As Int32 = 9999 ' the most the 4-digit length header can frame
 ''' <summary>
 ''' VB array bounds make this 10000 bytes; it holds first the header and then the body of the
 ''' message being read. m_BufLen counts bytes received for the current part, m_GotHdr says which
 ''' part it is and m_HdrLen is the body length the header gave.
 ''' </summary>
 Dim m_Buffer() As Byte
 Dim m_BufLen As Int32
 Dim m_GotHdr As Boolean
 Dim m_HdrLen As Int32
 Public ErrorMsg As String
 Public Event SockRcvMsg(ByRef var As Object, ByRef Index As Integer)
 Public Event SockError(ByVal var As String, ByVal Index As Integer)


 Sub New()
  m_Status = eSocketStatus.SocketClosed
  m_SeqNumber = 0
  m_Buffer = New Byte((READ_BUFFER_SIZE)) {}
  m_BufLen = 0
  m_GotHdr = False
  m_HdrLen = 0

 End Sub

 ''' <summary>
 ''' Stores the credentials that SendConnect sends; the two-argument Connect alone reuses whatever
 ''' was last stored.
 ''' </summary>
 Function Connect(ByVal [name] As String, ByVal pass As String, ByVal IpAddress As String, ByVal Port As Int32) As Boolean

  m_UserName = [name]
  m_Password = pass
  Return Me.Connect(IpAddress, Port)

 End Function


 Public Function Connect(ByVal IpAddress As String, ByVal Port As Int32) As Boolean

  Try

   ' Establish the remote endpoint for the socket.
   MySock = ConnectSocket(IpAddress, Port)
   ' Connect to a Remote server
   ' a new link starts with a header, whatever the last one left half read
   m_GotHdr = False
   m_BufLen = 0

   ' The first read asks for the four header bytes and is started before the connect message goes
   ' out, so the server's reply is not missed.
   MySock.BeginReceive(m_Buffer, 0, 4, SocketFlags.None, New AsyncCallback(AddressOf DoReadCallBack), MySock)
   m_Status = eSocketStatus.Connected
   m_SeqNumber = 0
   SendConnect(m_UserName, m_Password)

  Catch ex As SocketException
   ErrorMsg = ex.Message
   RaiseEvent SockError(ErrorMsg, m_SessionID)
   Return False
  End Try

  Return True

 End Function

 ''' <summary>
 ''' Tries each resolved address in turn and keeps the first socket that connects. If none does, the
 ''' last SocketException is thrown, and an empty address list gives Nothing.
 ''' </summary>
 Private Shared Function ConnectSocket(ByVal server As String, ByVal port As Integer) As Socket
  Dim s As Socket = Nothing
  Dim hostEntry As IPHostEntry = Nothing
  Dim lastError As SocketException = Nothing

  ' Get host related information.
  hostEntry = Dns.GetHostEntry(server)

  ' Loop through the AddressList to obtain the supported AddressFamily. This is to avoid 
  ' an exception that occurs when the host IP Address is not compatible with the address 
  ' family (typical in the IPv6 case). 
  For Each address As IPAddress In hostEntry.AddressList
   Dim ipe As IPEndPoint = New IPEndPoint(address, port)
   Dim tempSocket As Socket = New Socket(ipe.AddressFamily, SocketType.Stream, ProtocolType.Tcp)

   Try
    tempSocket.Connect(ipe)
   Catch ex As SocketException
    lastError = ex
    tempSocket.Close()
    Continue For
   End Try

   If tempSocket.Connected Then
    s = tempSocket
    Exit For
   Else
    Continue For
   End If
  Next address

  If s Is Nothing AndAlso Not lastError Is Nothing Then Throw lastError
  Return s
 End Function

 Public Function DisConnect() As Boolean

  If Not MySock Is Nothing Then
   ' the link is let go before it is closed: the read that Close completes finds it no longer current
   Dim closing As Socket = MySock
   MySock = Nothing
   closing.Close()
  End If
  m_Status = eSocketStatus.SocketClosed
  Return True

 End Function


 ''' <summary>
 ''' These overloads end in the six-argument SendMessage with no name or password; this one passes
 ''' the STATUS_DB value as Parm1.
 ''' </summary>
 Public Overloads Sub SendMessage(ByVal MsgType As Strucks.HDR_TP, _
                                  ByVal MsgVar As Strucks.HDR_VAR, _
                                  ByVal seq As Long, _
                                  ByVal st As STATUS_DB)
  SendMessage(MsgType, MsgVar, seq, Nothing, Nothing, st)
 End Sub

 Public Overloads Sub SendMessage(ByVal MsgType As Strucks.HDR_TP, _
                                  ByVal MsgVar As Strucks.HDR_VAR)
  ' Passes the current m_SeqNumber, which the call then raises, so the message carries the value
  ' from before the increment.
  SendMessage(MsgType, MsgVar, m_SeqNumber, Nothing, Nothing, eDataBase.NoDB)
 End Sub

 Public Overloads Sub SendMessage(ByVal MsgType As Strucks.HDR_TP, _
                                  ByVal MsgVar As Strucks.HDR_VAR, _
                                  ByVal Sequence As Long)
  SendMessage(MsgType, MsgVar, Sequence, Nothing, Nothing, eDataBase.NoDB)
 End Sub

 Public Sub SendConnect(ByVal name As String, ByVal pass As String)
  Dim appVersion, libVersion As System.Diagnostics.FileVersionInfo
  Try
   Dim ap As AppDomain = AppDomain.CurrentDomain
   ' A failure reading either version is ignored, leaving that variable Nothing so the matching
   ' Str field below is not set.
   appVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(ap.BaseDirectory & ap.FriendlyName)
   libVersion = System.Diagnostics.FileVersionInfo.GetVersionInfo(ap.BaseDirectory & "SocketSupport.dll")
  Catch ex As Exception
  End Try
  If Not MySock Is Nothing Then
   Dim msg As New ALERT_MSG

   If Not appVersion Is Nothing Then msg.Str1 = appVersion.FileVersion
   If Not libVersion Is Nothing Then msg.Str2 = libVersion.FileVersion
   msg.Src_ID = HDR_ID.IS_SOCKET
   msg.Dest_ID = HDR_ID.IS_DISPATCH
   msg.Src_1 = m_SessionID
   msg.Msg_Type = HDR_TP.SESSION_TP
   msg.Msg_Var = HDR_VAR.CONNECT_VAR
   msg.Sequence = 0
   msg.Parm1 = eDataBase.NoDB
   msg.ToName = name
   ' The password travels in DataObj and the name in ToName, with Sequence fixed at 0.
   msg.DataObj = pass
   msg.iTime = Now.ToString
   WriteAlertMsg(MySock, msg)
  End If
  ' The count rises even when there is no socket and nothing was sent.
  m_SeqNumber += 1
 End Sub

 Public Overloads Sub SendMessage(ByVal MsgType As Strucks.HDR_TP, _
                                  ByVal MsgVar As Strucks.HDR_VAR, _
                                  ByVal Sequence As Long, _
                                  ByVal name As String, _
                                  ByVal pass As String, _
                                  ByVal parm1 As Int32)

  If Not MySock Is Nothing Then
   Dim msg As New ALERT_MSG

   msg.Src_ID = HDR_ID.IS_SOCKET
   msg.Dest_ID = HDR_ID.IS_DISPATCH
   msg.Src_1 = m_SessionID
   msg.Msg_Type = MsgType
   msg.Msg_Var = MsgVar
   ' The caller's sequence is sent as given; m_SeqNumber is only raised afterwards.
   msg.Sequence = Sequence
   msg.Parm1 = parm1
   msg.ToName = [name]
   msg.DataObj = pass
   msg.iTime = Now.ToString
   WriteAlertMsg(MySock, msg)

  End If
  m_SeqNumber += 1
 End Sub

 Public Sub SendData(ByVal DataObj As Object)

  If Not MySock Is Nothing Then
   Dim msg As New ALERT_MSG
   msg.Src_ID = HDR_ID.IS_SOCKET
   msg.Src_1 = m_SessionID
   msg.Msg_Type = HDR_TP.MESSAGE_TP
   msg.Msg_Var = HDR_VAR.FILEALERTMSG_VAR
   ' the dispatcher handles system alerts under their own name
   If TypeOf DataObj Is SYSTEM_ALERT_MSG Then msg.Msg_Var = HDR_VAR.SYSTEMALERTMSG_VAR
   msg.Dest_ID = HDR_ID.IS_DISPATCH
   ' Raised before use, so the message carries the new count.
   m_SeqNumber += 1
   msg.Sequence = m_SeqNumber
   msg.iTime = Now.ToString
   msg.DataObj = DataObj
   WriteAlertMsg(MySock, msg)
  End If
 End Sub

 Public Sub SendPopupMsg(ByVal inx As Int32, _
                         ByVal user As String, _
                         ByVal subject As String, _
                         ByVal msg As String, _
                         ByVal AckReq As Int32)
  ' Popup and group messages go to a session destination with Dest_1 of 0, and Parm1 tells the two
  ' kinds apart.
  SendPopupMsg(inx, eDestination.SessionID, 0, user, subject, msg, AckReq, eUserMsg.USER_MSG)

 End Sub

 Public Sub SendGroupMsg(ByVal inx As Int32, _
                         ByVal user As String, _
                         ByVal subject As String, _
                         ByVal msg As String, _
                         ByVal AckReq As Int32)
  SendPopupMsg(inx, eDestination.SessionID, 0, user, subject, msg, AckReq, eUserMsg.GROUP_MSG)

 End Sub


 Public Sub SendPopupMsg(ByVal inx As Int32, _
                         ByVal Dst_ID As Int32, _
                         ByRef Dst_1 As Int32, _
                         ByVal user As String, _
                         ByVal subject As String, _
                         ByVal msg As String, _
                         ByVal AckReq As Int32, _
                         ByVal Parm1 As Int32)

  If Not MySock Is Nothing Then
   Dim alertMsg As New ALERT_MSG
   alertMsg.Src_ID = HDR_ID.IS_SOCKET
   ' Src_1 here is the caller's index, not the session ID the other senders use.
   alertMsg.Src_1 = inx
   alertMsg.Dest_ID = Dst_ID
   alertMsg.Dest_1 = Dst_1
   alertMsg.Msg_Type = HDR_TP.MESSAGE_TP
   alertMsg.Msg_Var = HDR_VAR.POPUPMSG_VAR
   alertMsg.Ack_Req = AckReq
   alertMsg.ToName = [user]
   alertMsg.Parm1 = Parm1
   alertMsg.DataObj = msg
   alertMsg.Str2 = subject
   alertMsg.iTime = Now.ToString
   m_SeqNumber += 1
   alertMsg.Sequence = m_SeqNumber
   WriteAlertMsg(MySock, alertMsg)
  End If

 End Sub

 Public Sub SendData(ByVal data As String)
  If Not MySock Is Nothing Then
   Dim msg As New ALERT_MSG
   msg.Src_ID = HDR_ID.IS_SOCKET
   msg.Src_1 = m_SessionID
   msg.Msg_Type = HDR_TP.MESSAGE_TP
   ' A string goes out as a WRITETOLOG_VAR message with the text in DataObj.
   msg.Msg_Var = HDR_VAR.WRITETOLOG_VAR
   msg.Dest_ID = HDR_ID.IS_DISPATCH
   m_SeqNumber += 1
   msg.Sequence = m_SeqNumber
   msg.DataObj = data
   msg.iTime = Now.ToString
   WriteAlertMsg(MySock, msg)
  End If

 End Sub


 Private Sub WriteAlertMsg(ByRef MySock As Socket, ByRef msg As ALERT_MSG)
  Dim bytes(9998) As Byte
  Dim hdrBytes(4) As Byte
  ' The stream writes into a fixed 9999-byte array, so a message that serializes larger makes
  ' MemoryStream throw NotSupportedException, which neither handler below catches.
  Dim stream = New MemoryStream(bytes)
  Dim formatter = New BinaryFormatter
  Try

   formatter.Serialize(stream, msg)
   Dim msgLen As Int32 = stream.Position()
   ' The header is the body length in decimal digits, sized to exactly four bytes: a 1234-byte
   ' body sends "1234" and then its 1234 bytes.
   hdrBytes = System.Text.Encoding.UTF8.GetBytes(msgLen.ToString())
   ReDim Preserve hdrBytes(3)
   MySock.Send(hdrBytes, 4, SocketFlags.None)
   MySock.Send(bytes, msgLen, SocketFlags.None)

  Catch e As SocketException
   Console.WriteLine("Failed to serialize. Reason: " & e.Message)
   ' the link is gone: close it and tell the caller, as a failed read does
   DisConnect()
   RaiseEvent SockError(e.Message, m_SessionID)
  Catch e As SerializationException
   Console.WriteLine("Failed to serialize. Reason: " & e.Message)
   ' A serialization failure is logged and rethrown to the sender, leaving the link open.
   Throw
  End Try
 End Sub


 ''' <summary>
 ''' Each completed read advances a two-state reader: gather four header bytes, then gather the body
 ''' they announce, deserialize it, and start over with the next header.
 ''' </summary>
 Public Sub DoReadCallBack(ByVal ar As IAsyncResult)
  Dim MySocket As Socket = DirectCast(ar.AsyncState, Socket)
  ' a link that DisConnect has closed, or a new Connect has replaced, ends without an error
  If Not MySocket Is MySock Then Return

  Dim HDR_Str As String
  Dim lenToRead As Int32

  Try
   Dim received As Int32 = MySocket.EndReceive(ar)
   ' A read of zero bytes means the peer closed the link.
   If received < 1 Then
    DisConnect()
    RaiseEvent SockError("Socket Error", m_SessionID)
    Return
   End If
   If Not m_GotHdr Then
    m_BufLen += received
    If m_BufLen = 4 Then
     HDR_Str = System.Text.Encoding.UTF8.GetString(m_Buffer, 0, 4)
     ' CInt parses the header digits; the body is then read into the buffer from offset 0,
     ' overwriting the header.
     m_HdrLen = CInt(HDR_Str)
     m_GotHdr = True
     m_BufLen = 0
     MySocket.BeginReceive(m_Buffer, 0, m_HdrLen, SocketFlags.None, _
      New AsyncCallback(AddressOf DoReadCallBack), MySocket)
     Return
    End If
    ' a header that came short: read the rest of it after what came
    MySocket.BeginReceive(m_Buffer, m_BufLen, 4 - m_BufLen, SocketFlags.None, _
     New AsyncCallback(AddressOf DoReadCallBack), MySocket)
   Else
    ' a body may come in several reads: keep what has arrived and read the rest after it
    m_BufLen += received
    ' For example, header 500 and a first body read of 300 bytes leave m_BufLen at 300, so the
    ' next read asks for 200 bytes at offset 300.
    lenToRead = m_HdrLen - m_BufLen
    If lenToRead = 0 Then

     Dim inMsg As ALERT_MSG = Nothing
     Dim stream = New MemoryStream(m_Buffer, 0, m_HdrLen)
     Dim formatter = New BinaryFormatter
     ' Types met during deserialization are resolved through AlertMsgBinder, and the simple
     ' assembly style matches assemblies without their version.
     formatter.Binder = New AlertMsgBinder

     formatter.AssemblyFormat = Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple

     Try
      inMsg = DirectCast(formatter.Deserialize(stream), ALERT_MSG)
      ' This runs on the callback thread, so SockRcvMsg handlers run there too, before the next
      ' header read is started.
      ProcessAlertMsg(inMsg)
     Catch e As SerializationException
      ErrorMsg = e.ToString()
      DisConnect()
      RaiseEvent SockError(ErrorMsg, m_SessionID)
     Finally

     End Try
     ' a refused login or DisConnect has closed the socket: nothing more to read, and the state is the new link's
     If Not MySocket Is MySock Then Return
     m_GotHdr = False
     m_HdrLen = 0
     m_BufLen = 0
     ' Clears the first 9999 bytes so no part of the last message lingers in the buffer.
     Array.Clear(m_Buffer, 0, READ_BUFFER_SIZE)
     MySocket.BeginReceive(m_Buffer, 0, 4, SocketFlags.None, _
      New AsyncCallback(AddressOf DoReadCallBack), MySocket)
    Else
     MySocket.BeginReceive(m_Buffer, m_BufLen, lenToRead, SocketFlags.None, _
      New AsyncCallback(AddressOf DoReadCallBack), MySocket)
     m_GotHdr = True
    End If
   End If


  Catch Ex As Exception
   ' a link that a restart has closed or replaced meanwhile is left alone, as above
   If Not MySocket Is MySock Then Return
   ErrorMsg = Ex.ToString()
   DisConnect()
   RaiseEvent SockError(ErrorMsg, m_SessionID)
  End Try
 End Sub


 ''' <summary>
 ''' An ACK to CONNECT records the session ID the server put in Src_1, and a NAK to CONNECT closes
 ''' the link. The event is raised afterwards in every case, so handlers see the updated session ID.
 ''' </summary>
 Public Sub ProcessAlertMsg(ByRef msg As ALERT_MSG)

  Select Case msg.Msg_Var
   Case HDR_VAR.ACK_VAR
    Select Case msg.OMsg_Var
     Case HDR_VAR.CONNECT_VAR
      m_SessionID = msg.Src_1
    End Select
   Case HDR_VAR.NAK_VAR
    Select Case msg.OMsg_Var
     Case HDR_VAR.CONNECT_VAR
      DisConnect()
    End Select
  End Select
  RaiseEvent SockRcvMsg(msg, m_SessionID)

 End Sub

End Class
