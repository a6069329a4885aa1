' Runs a background worker that sends alert emails through an SmtpClient built from the SMTP
' settings in MyOptions. Callers pass messages to MessageQue, which puts a fresh copy on a
' synchronized input queue; the worker takes them one at a time and, by payload type, sends a
' file, system or string alert, or rebuilds the client. Outcomes and log lines are posted to
' OutQue for the dispatcher to collect. The constructor blocks until the worker signals m_Start,
' and StopIt raises m_Done and then waits on m_Kill until the worker has left its loop.
Imports System.ServiceProcess
Imports System.Net
Imports System.Net.mail
Imports System.Threading
Imports System.IO
Imports System.IO.Path
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks

Public Class EmailNotifyThreadClass
    Dim c_Version As String = "0.2.0.1"
    ''' <summary>
    ''' Replaced each time emailsvr applies settings; left Nothing when setup throws or the user
    ''' name starts with "@", and emailmsg then refuses to send.
    ''' </summary>
    Public SmtpMail As SmtpClient = Nothing
    ''' <summary>
    ''' Text of the last failure, written by emailsvr, emailmsg and CheckSmtp and read by the
    ''' process methods right after emailmsg returns False.
    ''' </summary>
    Dim ErrorMsg As String

    ''' <summary>
    ''' A stop flag: False while the worker should keep looping, set True by StopIt. WriteToLog also
    ''' stops posting once it is True.
    ''' </summary>
    Public m_Run As Boolean
    Private m_Thread As System.Threading.Thread
    Private InMsgQue As Queue
    Public OutQue As Queue
    Public Event MsgEvent(ByVal str As String)

   ''' <summary>
   ''' m_Kill is set by the worker as it exits, m_Done by StopIt, and m_Start by the worker once its
   ''' queues exist.
   ''' </summary>
   Public m_Kill As New ManualResetEvent(False)
   Public m_Done As New ManualResetEvent(False)
   Public m_Start As New ManualResetEvent(False)
   Public m_InMessag As New ManualResetEvent(False)
   ''' <summary>
   ''' Taken from the Msg_Var of TRACING_TP messages. ON_VAR makes each process method log a trace
   ''' line before sending.
   ''' </summary>
   Private m_Tracing As HDR_VAR

    ''' <summary>
    ''' The client is built before the thread starts, so a setup warning goes into OutQue, which
    ''' ReplyMessage creates on demand and EmailThr then keeps.
    ''' </summary>
    Public Sub New()
        m_Run = False
        Try
            ' emailsvr returns 0 on success or when Host is Nothing, -1 when setup throws, and -2
            ' when the user name starts with "@".
            If emailsvr(MyOptions.Settings.SMTPServer, MyOptions.Settings.SMTPPort, MyOptions.Settings.SMTPUsername, MyOptions.Settings.SMTPPassword) <> 0 Then
                WriteToLog(ALERT_LEVEL.WarnLevel, "Error")
            End If

            m_Thread = New Thread(AddressOf EmailThr)
            m_Thread.Start()
        Catch ex As Exception
            WriteToLog(ALERT_LEVEL.WarnLevel, ex.ToString)
        End Try
        m_Start.WaitOne()
    End Sub

#Region "Alert Thread"

   ''' <summary>
   ''' Log lines travel through OutQue like replies, addressed to the dispatcher with WRITETOLOG_VAR
   ''' and the level in Parm1.
   ''' </summary>
   Private Sub WriteToLog(ByVal errorlevel As ALERT_LEVEL, ByVal str As String)
      Dim msg As New ALERT_MSG

      If m_Run = False Then
         msg.Src_ID = HDR_ID.IS_EMAIL
         msg.Dest_ID = HDR_ID.IS_DISPATCH
         msg.Msg_Type = HDR_TP.MESSAGE_TP
         msg.Msg_Var = HDR_VAR.WRITETOLOG_VAR
         msg.DataObj = str
         msg.Parm1 = errorlevel

         ReplyMessage(msg)
      End If
   End Sub

   ''' <summary>
   ''' The worker sees m_Done immediately when idle. Otherwise it finishes the current message,
   ''' which can take up to the 30 second SMTP timeout. Messages still queued are not sent.
   ''' </summary>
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

      If OutQue Is Nothing Then OutQue = Queue.Synchronized(New Queue)
      OutQue.Enqueue(msg)
   End Sub

   Private Sub EmailThr()
      Dim e As String
      Dim Running As Boolean = True

      Try
         m_Run = False
         InMsgQue = Queue.Synchronized(New Queue) ' the dispatcher adds to it, as it takes from OutQue
         If OutQue Is Nothing Then OutQue = Queue.Synchronized(New Queue)

            e = "Started " + c_Version + vbCrLf
            If MyOptions.Settings.MasterEmailAccount = "" Then
                e = e & "  Email Account Not initialized Check System Options." + vbCrLf
            Else
                e = e & "  Email Account->" + MyOptions.Settings.MasterEmailAccount + vbCrLf
            End If
            e = e & "  SMTPUsername ->" + MyOptions.Settings.SMTPUsername + vbCrLf
            e = e & "  SMTPHost ->" + MyOptions.Settings.SMTPServer + vbCrLf
            e = e & "  SMTPPort ->" + CStr(MyOptions.Settings.SMTPPort) + vbCrLf


            WriteToLog(ALERT_LEVEL.INFORMATION, e)

            ' Set only after InMsgQue exists, so MessageQue cannot reach a null queue once the
            ' constructor returns.
            m_Start.Set()
            ' One message per pass. When the queue is empty the worker waits up to 3 s on m_Done,
            ' so a message queued at 0.5 s into an idle wait is picked up at about 3 s.
            Do While m_Run = False
                If InMsgQue.Count > 0 Then
                    Dim msg As ALERT_MSG
                    msg = InMsgQue.Dequeue
                    ' Tracing messages only switch m_Tracing; no mail or reply results.
                    If msg.Msg_Type = HDR_TP.TRACING_TP Then
                        m_Tracing = msg.Msg_Var
                    Else
                        ' An options message only rebuilds the client from MyOptions; its payload
                        ' is not read. Payloads of any other type are dropped without a reply.
                        If (TypeOf msg.DataObj Is SYSTEM_OPTIONS) Then
                            If emailsvr(MyOptions.Settings.SMTPServer, MyOptions.Settings.SMTPPort, MyOptions.Settings.SMTPUsername, MyOptions.Settings.SMTPPassword) <> 0 Then
                                WriteToLog(ALERT_LEVEL.WarnLevel, "Error " & ErrorMsg)
                            End If
                        ElseIf (msg.DataObj.GetType Is GetType(FILE_ALERT_MSG)) Then
                            ProcessFileEmailMsg(msg)
                        ElseIf (msg.DataObj.GetType Is GetType(SYSTEM_ALERT_MSG)) Then
                            ProcessSystemEmailMsg(msg)
                        ElseIf (msg.DataObj.GetType Is GetType(String)) Then
                            ProcessStringEmailMsg(msg)
                        End If

                    End If
                ElseIf (m_Done.WaitOne(3000, True)) Then
                    GoTo ExitAndClose
                End If
            Loop
        Catch ex As Exception
            ' An exception from any message ends the loop, and control falls through to
            ' ExitAndClose.
            WriteToLog(ALERT_LEVEL.WarnLevel, "Exception " + ex.ToString)
        Finally
        End Try

ExitAndClose:
      ' Releases StopIt, which is blocked on m_Kill.
      m_Kill.Set()
      Exit Sub
   End Sub

    ''' <summary>
    ''' Mails msg.Str1 with the subject built from the payload, e.g. Str1 "Disk" and Str2 "C:" give
    ''' "Disk / C:". On failure the payload carries NAK and the error text back in DataObj. Because
    ''' msg is ByRef, the caller's message is changed too.
    ''' </summary>
    Private Sub ProcessFileEmailMsg(ByRef msg As ALERT_MSG)
        Dim f_msg As FILE_ALERT_MSG

        f_msg = CType(msg.DataObj, FILE_ALERT_MSG)
        If m_Tracing = HDR_VAR.ON_VAR Then
            WriteToLog(ALERT_LEVEL.GeneralLevel, String.Format("Email Trace: File {0} {1} ", f_msg.Category, f_msg.ErrorCode))
        End If
        If emailmsg(msg.Str1, "", f_msg.Str1 + " / " + f_msg.Str2, f_msg.Msg) = True Then
            msg.Msg_Var = HDR_VAR.ACK_VAR
        Else
            msg.Msg_Var = HDR_VAR.NAK_VAR
            f_msg.Status = STATUS_VAR.NAK_VAR
            f_msg.Msg = ErrorMsg
            msg.DataObj = f_msg
            WriteToLog(ALERT_LEVEL.ErrorLevel, ErrorMsg)
        End If
        msg.Src_ID = HDR_ID.IS_EMAIL
        ' ErrorOnly replies only on failure and Required always replies. Other codes send nothing
        ' back.
        Select Case msg.Ack_Req
            Case ACK_CODE.ErrorOnly   '' OK is not required

                If (msg.Msg_Var = HDR_VAR.NAK_VAR) Then
                    ReplyMessage(msg)
                End If

            Case ACK_CODE.Required

                ReplyMessage(msg)

            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Same pattern as the file alert, but the subject comes from the payload. ToUser only appears
    ''' in the trace line; the recipient is still msg.Str1.
    ''' </summary>
    Private Sub ProcessSystemEmailMsg(ByRef msg As ALERT_MSG)
        Dim f_msg As SYSTEM_ALERT_MSG

        f_msg = CType(msg.DataObj, SYSTEM_ALERT_MSG)
        If m_Tracing = HDR_VAR.ON_VAR Then
            WriteToLog(ALERT_LEVEL.GeneralLevel, String.Format("Email Trace: System {0} {1} {2}", f_msg.Category, f_msg.ErrorCode, f_msg.ToUser))
        End If
        If emailmsg(msg.Str1, "", f_msg.Subject, f_msg.Msg) = True Then
            msg.Msg_Var = HDR_VAR.ACK_VAR
        Else
            msg.Msg_Var = HDR_VAR.NAK_VAR
            f_msg.Status = STATUS_VAR.NAK_VAR
            f_msg.Msg = ErrorMsg
            msg.DataObj = f_msg
            WriteToLog(ALERT_LEVEL.ErrorLevel, ErrorMsg)
        End If
        Select Case msg.Ack_Req
            Case ACK_CODE.ErrorOnly   '' OK is not required

                If (msg.Msg_Var = HDR_VAR.NAK_VAR) Then
                    msg.Src_ID = HDR_ID.IS_EMAIL
                    ReplyMessage(msg)
                End If

            Case ACK_CODE.Required
                msg.Src_ID = HDR_ID.IS_EMAIL
                ReplyMessage(msg)

            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' The string payload is the body and msg.Str2 the subject. On failure the reply's DataObj is
    ''' replaced by the error text.
    ''' </summary>
    Private Sub ProcessStringEmailMsg(ByRef msg As ALERT_MSG)
        Dim ms As String

        ms = CStr(msg.DataObj)
        If m_Tracing = HDR_VAR.ON_VAR Then
            WriteToLog(ALERT_LEVEL.GeneralLevel, String.Format("Email Trace: String {0}", ms))
        End If
        If emailmsg(msg.Str1, "", msg.Str2, ms) = True Then
            msg.Msg_Var = HDR_VAR.ACK_VAR
        Else
            msg.Msg_Var = HDR_VAR.NAK_VAR
            ms = ErrorMsg
            msg.DataObj = ms
            WriteToLog(ALERT_LEVEL.ErrorLevel, ErrorMsg)
        End If
        Select Case msg.Ack_Req
            Case ACK_CODE.ErrorOnly   '' OK is not required

                If (msg.Msg_Var = HDR_VAR.NAK_VAR) Then
                    msg.Src_ID = HDR_ID.IS_EMAIL
                    ReplyMessage(msg)
                End If

            Case ACK_CODE.Required
                msg.Src_ID = HDR_ID.IS_EMAIL
                ReplyMessage(msg)

            Case Else
        End Select
    End Sub
#End Region

    Public Function CheckSmtp() As Boolean
        Dim sc() As ServiceController = ServiceController.GetServices
        Dim ssc As ServiceController = Nothing
        Dim found As Boolean = False
        If MyOptions.Settings.SMTPServer = "127.0.0.1" Or MyOptions.Settings.SMTPServer = "LocalHost" Then
        Else
            Return (False)
        End If

        For Each ssc In sc
            If ssc.ServiceName.ToLower = "smtpsvc" Then
                found = True
                Exit For
            End If
        Next

        If found = False Then
            ErrorMsg = "SMTP Service must be installed on this machine."
            WriteToLog(ALERT_LEVEL.WarnLevel, ErrorMsg)
            Return (True)
        End If

        ' ssc still holds the matching service because Exit For left the loop on it.
        If ssc.Status <> ServiceControllerStatus.Running Then
            Try
                ssc.Start()
                ErrorMsg = "SMTP Service Started"
            Catch ex As Exception
                ErrorMsg = "There was an error when attempting to start SMTP Service"
                Return (True)
            End Try
        Else
            ErrorMsg = "SMTP Service Running"
        End If
        Return (False)
    End Function

    ''' <summary>
    ''' Splits "user@domain" for NetworkCredential, e.g. "alerts@corp" gives user "alerts" and
    ''' domain "corp". A name without "@" gets an empty domain, and an empty name uses default
    ''' credentials. When Host is Nothing the previous client is kept.
    ''' </summary>
    Private Function emailsvr(ByVal Host As String, ByVal Port As Integer, ByVal UserName As String, ByVal UPassword As String) As Integer

        Dim ie As Integer = 0
        Dim domain As String
        Dim SMTPUsername As String
        Dim at As Integer
        If Host Is Nothing Then
            Return (0)
        End If
        Try
            If SmtpMail IsNot Nothing Then SmtpMail.Dispose() ' the client it replaces
            SmtpMail = New SmtpClient(Host, Port)
            ' 30000 ms per Send. The worker loop is blocked for that long on an unresponsive
            ' server.
            SmtpMail.Timeout = 30000
            at = InStr(UserName, "@")
            If at > 1 Then
                SMTPUsername = Mid(UserName, 1, at - 1)
                domain = Mid(UserName, at + 1)
            ElseIf at = 1 Then
                SmtpMail = Nothing
                emailsvr = -2
                Exit Function
            Else
                SMTPUsername = UserName
                domain = ""
            End If
            If UserName.Length = 0 Then
                SmtpMail.UseDefaultCredentials = True
                Exit Try
            End If
            SmtpMail.Credentials = New NetworkCredential(SMTPUsername, UPassword, domain)
        Catch ex As Exception
            ie = -1
            SmtpMail = Nothing
            ErrorMsg = "SMTP Setup ERR- " + ex.Message.ToString
        End Try
        Return (ie)
    End Function

    ''' <summary>
    ''' Checks the client, the recipient and the sender account in that order, setting ErrorMsg and
    ''' returning False on the first gap. It returns True only after Send completes without an
    ''' exception.
    ''' </summary>
    Private Function emailmsg(ByVal ToEmail As String, ByVal CcEmail As String, ByVal subj As String, ByVal body_str As String) As Boolean
        Dim Msg As MailMessage
        Dim send_buf As String

        If SmtpMail Is Nothing Then
            ErrorMsg = "SMTP object Is Nothing"
            Return (False)
        End If
        If ToEmail Is Nothing Then
            ErrorMsg = "NO email address "
            Return (False)
        End If
        If ToEmail.Length = 0 Then
            ErrorMsg = "NO ToEmail address "
            Return (False)
        End If

        If MyOptions.Settings.MasterEmailAccount.Length = 0 Then
            ErrorMsg = "Email Account not setup. Check System Options"
            Return (False)
        End If
        If CcEmail Is Nothing Then
            CcEmail = ""
        End If
        Try
            Msg = New MailMessage(MyOptions.Settings.MasterEmailAccount, ToEmail, subj, body_str)

            ' Every caller in this class passes an empty CC. A malformed address makes MailAddress
            ' throw, which is reported as a failed send.
            If CcEmail.Length > 0 Then
                Msg.CC.Add(New MailAddress(CcEmail))
            End If


            ' Asks the server for a delivery status notice only when delivery fails.
            Msg.DeliveryNotificationOptions = DeliveryNotificationOptions.OnFailure

            ' Only the headers are logged, not the body.
            send_buf = "From: " + MyOptions.Settings.MasterEmailAccount + vbCrLf
            send_buf = send_buf + "To: " + ToEmail + vbCrLf
            send_buf = send_buf + "Subject: " + subj + vbCrLf
            WriteToLog(ALERT_LEVEL.INFORMATION, send_buf)
            SmtpMail.Send(Msg)
        Catch ex As SmtpException
            ErrorMsg = ex.Message.ToString
            Return (False)

        Catch ex As Exception
            ErrorMsg = ex.Message.ToString
            Return (False)
        End Try
        Return (True)
    End Function
End Class
