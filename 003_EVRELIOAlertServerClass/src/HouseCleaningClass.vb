Imports System.Threading
Imports EVRELIO.DataBase
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks

''' <summary>
''' Worker that checks its queue when a message is queued, else once a minute, and deletes old alert records each hour.
''' </summary>
Public Class HouseCleaningClass
    Dim c_Version As String = "0.0.0.1"

    Dim ErrorMsg As String
    Dim DBObj As AlertDBRemote

    Public m_Run As Boolean
    Private m_Thread As System.Threading.Thread
    Private InMsgQue As Queue
    Public OutQue As Queue
    Public Event MsgEvent(ByVal str As String)

   Public m_Kill As New ManualResetEvent(False)
   Public m_Done As New ManualResetEvent(False)
   Public m_Start As New ManualResetEvent(False)
   Public m_InMessag As New ManualResetEvent(False)

   Private m_Tracing As HDR_VAR
   ''' <summary>
   ''' Returns only after the worker sets m_Start.
   ''' </summary>
   Public Sub New(ByRef db As AlertDBRemote)
      DBObj = db
      m_Run = False
      Try
         m_Thread = New Thread(AddressOf HouseThr)
         m_Thread.Start()
      Catch ex As Exception
            WriteToLog(ALERT_LEVEL.WarnLevel, ex.ToString)
        End Try
      m_Start.WaitOne()
    End Sub

    Private Sub WriteToLog(ByVal errorlevel As ALERT_LEVEL, ByVal str As String)
        Dim msg As New ALERT_MSG

        If m_Run = False Then
            msg.Src_ID = HDR_ID.IS_DISPATCH
            msg.Dest_ID = HDR_ID.IS_DISPATCH
            msg.Msg_Type = HDR_TP.MESSAGE_TP
            msg.Msg_Var = HDR_VAR.WRITETOLOG_VAR
            msg.DataObj = str
            msg.Parm1 = errorlevel

            ReplyMessage(msg)
        End If
    End Sub

#Region "Alert Thread"

    Public Sub StopIt()
        m_Run = True
        m_Done.Set()
        m_Kill.WaitOne()
    End Sub

    Public Sub MessageQue(ByVal s As ALERT_MSG)
        Dim msg As New ALERT_MSG
        ALERT_MSG.Copy(s, msg)
        InMsgQue.Enqueue(msg)
        m_InMessag.Set()
    End Sub

    Public Sub ReplyMessage(ByVal s As ALERT_MSG)
        Dim msg As New ALERT_MSG
        ALERT_MSG.Copy(s, msg)

        OutQue.Enqueue(msg)
    End Sub

    Private Sub HouseThr()
        Dim lastHour As Integer = 0
        Dim msg As ALERT_MSG
        Dim s As String
        Dim cleared As Integer
        Try
            m_Run = False
            InMsgQue = Queue.Synchronized(New Queue) ' MessageQue adds to it from the caller's thread
            ' Any OutQue that already exists is replaced, so entries queued in it earlier are not
            ' kept. The dispatcher takes from it.
            OutQue = Queue.Synchronized(New Queue)

            s = "Started " + c_Version + vbCrLf
            If MyOptions.Settings.DatabaseLog = True Then
                s = s & "  Database Log Enabled" + vbCrLf
            Else
                s = s & "  Database Log Disabled" + vbCrLf
            End If

            If MyOptions.Settings.DatabaseCleanupDay > 0 Then
                s = s & "  Database Cleanup is Set for " + CStr(MyOptions.Settings.DatabaseCleanupDay) + " Days" + vbCrLf
            End If
            WriteToLog(ALERT_LEVEL.INFORMATION, s)
            m_Start.Set()
            ' Seeded with the current hour so the first cleanup runs at the next hour change, not
            ' at startup.
            lastHour = Now.Hour
            Do While m_Run = False
                If InMsgQue.Count > 0 Then
                    msg = InMsgQue.Dequeue
                    If msg.Msg_Type = HDR_TP.TRACING_TP Then
                        m_Tracing = msg.Msg_Var
                    Else
                        If (msg.DataObj.GetType Is GetType(SYSTEM_OPTIONS)) Then

                        End If

                    End If
                Else             ' no incoming message. So just do some Idle processing 
                    ' Waits up to 60 seconds, or until StopIt or a queued message wakes it; the hour
                    ' is then checked. Cleanup therefore runs up to about a minute after the hour changes.
                    Dim woke As Integer = WaitHandle.WaitAny(New WaitHandle() {m_Done, m_InMessag}, 60000, True)
                    m_InMessag.Reset()
                    If (woke = 0) Then
                        GoTo ExitAndClose
                    Else
                        If lastHour <> Now.Hour Then                  '' Do every Hour
                            ' Zero or less disables cleanup. Deletions are logged only when the
                            ' count is above zero.
                            If MyOptions.Settings.DatabaseCleanupDay > 0 Then
                                cleared = DBObj.DelAlertMessageFromDate(MyOptions.Settings.DatabaseCleanupDay)
                                If cleared > 0 Then
                                    s = "Deleted " + CStr(cleared) + " Alert Messages from Database"
                                    WriteToLog(ALERT_LEVEL.INFORMATION, s)
                                End If
                            End If
                            ' Recorded even when cleanup is disabled, so it runs at most once per
                            ' hour.
                            lastHour = Now.Hour
                        End If
                    End If

                End If
            Loop
        Catch ex As Exception
            ' A database exception also ends the worker. m_Kill is still set afterwards.
            WriteToLog(ALERT_LEVEL.WarnLevel, "Exception " + ex.ToString)
        Finally
        End Try
ExitAndClose:
        m_Kill.Set()
        Exit Sub
    End Sub
#End Region

End Class
