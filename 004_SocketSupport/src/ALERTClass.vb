Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks
Imports System.Threading

''' <summary>
''' Callers hand FILE_ALERT_MSG or SYSTEM_ALERT_MSG values to SendAlertMessage. A worker thread
''' started in the constructor takes them off a queue one at a time and sends each through its own
''' NetSocketClass, connecting on demand.
''' </summary>
Public Class ALERTClass

 Public Event ReceiveAlertMessage(ByVal msg As Strucks.FILE_ALERT_MSG)
 Public Event DisplayMessage(ByVal msg As String)
 Private m_Host As String
 Private m_Port As Integer
 Private WithEvents Cli As NetSocketClass
 Private m_Done As Boolean
 ''' <summary>
 ''' ResponceQueue receives the status records the worker thread writes when it starts, when its
 ''' loop ends and when it traps an exception.
 ''' </summary>
 Private ResponceQueue, ALERTQueue As Queue
 Private ALERTThread As System.Threading.Thread
 Private ResponseMsg As FILE_ALERT_MSG
 ''' <summary>
 ''' Signalled by each enqueue and by StopIt to wake the worker from its timed wait; the worker
 ''' resets it after each wake.
 ''' </summary>
 Private m_Set As System.Threading.ManualResetEvent

 Public Sub New(ByRef host As String, ByRef port As Integer)

  MyBase.New()

  m_Host = host
  m_Port = port
  m_Done = False
  m_Set = New System.Threading.ManualResetEvent(False)
  ' the caller enqueues while the worker thread dequeues
  ALERTQueue = Queue.Synchronized(New Queue)
  ResponceQueue = New Queue
  ALERTThread = New System.Threading.Thread(AddressOf Me.Dispatch)
  ALERTThread.Start()
 End Sub

 Private Sub Display(ByRef text As String)
  If Not m_Done Then RaiseEvent DisplayMessage(text)
 End Sub

 Private Sub ReceiveMsg(ByRef obj As Object, ByRef index As Integer) Handles Cli.SockRcvMsg
  Dim Al As ALERT_MSG
  Dim Hdr, text As String

  Al = DirectCast(obj, ALERT_MSG)
  ' Src_ID is argument 7 but appears first in the text.
  Hdr = "SID={7},Type={0},Var={1},OType={2},OVar={3},S1={4},D1={5},P1={6}"
  text = String.Format(Hdr, Al.Msg_Type, Al.Msg_Var, _
                     Al.OMsg_Type, Al.OMsg_Var, Al.Src_1, Al.Dest_1, Al.Parm1, Al.Src_ID)
  RaiseEvent DisplayMessage(text)
 End Sub

 Public Sub StopIt()
  ' Setting the flag before signalling lets the worker leave its wait at once instead of after up
  ' to five seconds.
  m_Done = True
  m_Set.Set()
 End Sub


 Public Sub SendAlertMessage(ByRef msg As FILE_ALERT_MSG)
  ALERTQueue.Enqueue(msg)
  m_Set.Set()
 End Sub

 Public Sub SendAlertMessage(ByRef msg As SYSTEM_ALERT_MSG)
  ALERTQueue.Enqueue(msg)
  m_Set.Set()
 End Sub

 Private Sub Dispatch()
  Dim send As Boolean = False
  Dim MsgObj As Object = Nothing
  ' The client is created on the worker thread and is not connected until the first message is to
  ' be sent.
  Cli = New NetSocketClass
  m_Done = False
  'init Main thread message

  ResponseMsg.FileNbr = 1
  ResponseMsg.FileName = ""
  ResponseMsg.StatusDate = Now()
  ResponseMsg.Category = CAT_CODE.General
  ResponseMsg.ErrorCode = ERROR_CODE.e_Info
  ResponseMsg.Str1 = ""
  ResponseMsg.Str2 = "THREAD STARTED"
  ResponseMsg.Msg = ""
  ResponceQueue.Enqueue(ResponseMsg)
  Me.Display("Dispatch Started")
  Try


   Do Until m_Done

    If ALERTQueue.Count = 0 Then
     ' With nothing queued the worker waits at most 5000 ms, so m_Done is rechecked at least that
     ' often even with no signal.
     If (m_Set.WaitOne(5000, True)) Then
      m_Set.Reset()
     End If

    End If

    ' send holds the current message until it goes out, so nothing else is dequeued while a
    ' delivery is pending.
    If (ALERTQueue.Count > 0) And Not send Then
     MsgObj = ALERTQueue.Dequeue()
     If Not (MsgObj Is Nothing) Then send = True
    End If

    If send Then

     If ((Cli.m_Status = eSocketStatus.SocketClosed) AndAlso _
      (Not Cli.Connect(m_Host, m_Port))) Then
      ' After a failed connect the thread sleeps 5 seconds; the message stays held and the next
      ' pass tries again.
      System.Threading.Thread.Sleep(5000)
     End If
     If Cli.m_Status = eSocketStatus.Connected Then
      Cli.SendData(MsgObj)
      ' a send that closed the link is tried again after the reconnect
      If Cli.m_Status = eSocketStatus.Connected Then send = False
     Else
      Me.Display("Retry")
     End If

    End If

   Loop
   ' Fields not set here keep the values written into ResponseMsg at thread start.
   ResponseMsg.FileNbr = -1
   ResponseMsg.StatusDate = Now()
   ResponseMsg.Category = CAT_CODE.General
   ResponseMsg.Str2 = "THREAD END"
   ResponceQueue.Enqueue(ResponseMsg)


   Cli.DisConnect()

  Catch ex As Exception
   ResponseMsg.FileNbr = -1
   ResponseMsg.StatusDate = Now()
   ResponseMsg.Category = CAT_CODE.General
   ResponseMsg.Str2 = ex.Message
   ResponceQueue.Enqueue(ResponseMsg)
   Me.Display("Dispatch Trapped Error")

  Finally

  End Try
  Me.Display("Dispatch Stopped")
  m_Set.Reset()
 End Sub

End Class
