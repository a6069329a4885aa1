Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports EVRELIO.DataBase
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks
Imports SocketSupport
Imports Xunit

Public Class ServerTests

    <Fact>
    Public Sub ServerStartsItsThreadsAndStopItEndsThem()
        ' `Using` disposes the server even when an assertion fails, so its ports and threads do
        ' not outlive the test.
        Using srv As New TestServer()
            ' The remoting side reports the same listen port the socket side was started on.
            Assert.Equal(srv.ListenPort, srv.Remote.GetOptions().ListenPort)
            ' An ACK on the socket session shows the listener thread answers.
            Dim s As New Session(srv, srv.UserName, srv.Password)
            Assert.NotNull(s.WaitFor(Function(m) m.Msg_Var = HDR_VAR.ACK_VAR))
            srv.StopIt()
            ' `StopIt` must close both the socket listener and the remoting port.
            Assert.False(Listening(srv.ListenPort))
            Assert.False(Listening(srv.RemotePort))
        End Using
    End Sub

    <Fact>
    Public Sub MessengerSessionLogsInGetsTheListsAndSeesOthersComeAndGo()
        Using srv As New TestServer()
            ' Added before anyone logs in, so ann is in the user list the first session receives.
            srv.Remote.AddUser(TestServer.NewUser("ann", "annpw"))
            Dim a As New Session(srv, srv.UserName, srv.Password)
            Dim ack As ALERT_MSG = a.WaitFor(Function(m) m.Msg_Var = HDR_VAR.ACK_VAR)
            ' An ACK names the message it answers in `OMsg_Var`. `Src_1` carries the session id
            ' the client then uses as its sender id.
            Assert.Equal(HDR_VAR.CONNECT_VAR, ack.OMsg_Var)
            Assert.Equal(ack.Src_1, a.Sock.m_SessionID)
            ' User entries in the list carry a "U-" prefix, the same form used in notify lists and
            ' `ToUser`.
            Assert.Contains("U-ann", CType(a.WaitFor(Function(m) m.Msg_Var = HDR_VAR.USERLIST_VAR).DataObj, ArrayList).ToArray())
            ' Entries of the online array can be `Nothing`, hence the check in the predicate
            ' below.
            Dim online = CType(a.WaitFor(Function(m) m.Msg_Var = HDR_VAR.ALLUSERLIST_VAR).DataObj, UserSessionInfo())
            Assert.Contains(online, Function(u) u IsNot Nothing AndAlso u.Name = srv.UserName)
            ' `a` is told of each log in and log out with the other session's `UserSessionInfo`.
            Dim b As New Session(srv, "ann", "annpw")
            Assert.Equal("ann", CType(a.WaitFor(Function(m) m.Msg_Var = HDR_VAR.CONNECT_VAR).DataObj, UserSessionInfo).Name)
            b.Sock.DisConnect()
            Assert.Equal("ann", CType(a.WaitFor(Function(m) m.Msg_Var = HDR_VAR.DISCONNECT_VAR).DataObj, UserSessionInfo).Name)
        End Using
    End Sub

    <Fact>
    Public Sub LogInsAreRefusedForAWrongPasswordAnUnknownUserOrPopupsOff()
        Using srv As New TestServer()
            Dim quiet As USER_INFO = TestServer.NewUser("quiet", "pw")
            ' A user with popups off is refused a socket log in with `RemoteNotEnabled`.
            quiet.Popup_Send = False
            srv.Remote.AddUser(quiet)
            Dim a As New Session(srv, srv.UserName, srv.Password)
            ' `a` is fully logged in before the refused attempts, so it can observe what they
            ' announce.
            a.WaitFor(Function(m) m.Msg_Var = HDR_VAR.ACK_VAR)
            ' Each tuple holds a name, a password and the status expected back. All three sessions
            ' connect before any reply is awaited.
            Dim sessions = {(srv.UserName, "wrong", USTATUS.InvalidPassword), ("nobody", "pw", USTATUS.InvalidUser), ("quiet", "pw", USTATUS.RemoteNotEnabled)}.
                Select(Function(r) (New Session(srv, r.Item1, r.Item2), r.Item3)).ToList()
            For Each refused In sessions
                Dim nak As ALERT_MSG = refused.Item1.WaitFor(Function(m) m.OMsg_Var = HDR_VAR.CONNECT_VAR)
                Assert.Equal(HDR_VAR.NAK_VAR, nak.Msg_Var)
                ' The refusal is a NAK answering CONNECT, with the `USTATUS` value as an integer
                ' in `Parm1`.
                Assert.Equal(CInt(refused.Item2), nak.Parm1)
            Next
            ' A refused session is not kept under the name: its end is announced to no one.
            Dim b As New Session(srv, srv.UserName, srv.Password)
            ' The first presence event `a` sees for that name must be the new CONNECT, not a
            ' DISCONNECT left over from the refused attempt with the same name.
            Assert.Equal(HDR_VAR.CONNECT_VAR, a.WaitFor(Function(m) m.Msg_Var = HDR_VAR.CONNECT_VAR OrElse m.Msg_Var = HDR_VAR.DISCONNECT_VAR).Msg_Var)
            ' Remoting log ins refuse the same cases, with `RETURN_CODE` values instead of a NAK.
            Assert.Equal(RETURN_CODE.InvalidPassword, srv.Remote.LoadDataBase(srv.UserName, "wrong"))
            Assert.Equal(RETURN_CODE.InvalidUser, srv.Remote.LoadDataBase("nobody", "pw"))
        End Using
    End Sub

    <Fact>
    Public Sub PopupsReachAUserAGroupAndEveryoneOnBroadcast()
        Using srv As New TestServer()
            srv.Remote.AddGroup(New GROUP_INFO With {.Index = 3, .Name = "ops", .Description = ""})
            Dim ann As USER_INFO = TestServer.NewUser("ann", "annpw")
            ' Membership is by group index: the user's slot 3 matches the group added with `Index
            ' = 3`.
            ann.Groups(3) = 1
            srv.Remote.AddUser(ann)
            Dim a As New Session(srv, srv.UserName, srv.Password)
            Dim b As New Session(srv, "ann", "annpw")
            a.WaitFor(Function(m) m.Msg_Var = HDR_VAR.ACK_VAR)
            b.WaitFor(Function(m) m.Msg_Var = HDR_VAR.ACK_VAR)
            ' Arguments run sender session id, recipient name, subject, then text. The receiver
            ' gets the text in `DataObj`, the subject in `Str2` and the sender's name in
            ' `FromName`.
            a.Sock.SendPopupMsg(a.Sock.m_SessionID, "ann", "Lunch", "at noon", 0)
            Dim popup As ALERT_MSG = b.WaitFor(Function(m) m.Msg_Var = HDR_VAR.POPUPMSG_VAR)
            Assert.Equal({"at noon", "Lunch", srv.UserName}, {popup.DataObj, popup.Str2, popup.FromName})
            ' Addressed by group name; ann, as a member, gets it as an ordinary popup.
            a.Sock.SendGroupMsg(a.Sock.m_SessionID, "ops", "Ops", "deploy", 0)
            Assert.Equal("deploy", b.WaitFor(Function(m) m.Msg_Var = HDR_VAR.POPUPMSG_VAR).DataObj)
            ' Some 7 KB serialized: past the old 5001-byte send buffer and 5121-byte read buffer, within the 4-digit header.
            Dim drill As String = "fire drill" & New String("!"c, 7000)
            ' Sent over remoting with the index `LoadDataBase` returns. `BROADCAST` reaches every
            ' session, including the sender's own.
            srv.Remote.SendPopupMsg(srv.Remote.LoadDataBase(srv.UserName, srv.Password), "BROADCAST", "All", drill, 0)
            ' `Equals` on the string also copes with a `DataObj` that is not a string.
            Assert.NotNull(a.WaitFor(Function(m) drill.Equals(m.DataObj)))
            Assert.NotNull(b.WaitFor(Function(m) drill.Equals(m.DataObj)))
        End Using
    End Sub

    <Fact>
    Public Sub PopupToAnOfflineUserIsStoredReplayedOnSyncThenMarkedAndDeleted()
        Using srv As New TestServer()
            ' bob exists but never connects before the popup, so it must be stored rather than
            ' delivered.
            srv.Remote.AddUser(TestServer.NewUser("bob", "bobpw"))
            Dim a As New Session(srv, srv.UserName, srv.Password)
            a.WaitFor(Function(m) m.Msg_Var = HDR_VAR.ACK_VAR)
            a.Sock.SendPopupMsg(a.Sock.m_SessionID, "bob", "Note", "call me", 0)
            ' Waiting for the stored copy before bob logs in keeps the popup from being delivered
            ' live instead.
            WaitUntil(Function() srv.Remote.GetAlertMessages(STATUS_DB.MSG_NEW, "bob") IsNot Nothing)
            Dim b As New Session(srv, "bob", "bobpw")
            b.WaitFor(Function(m) m.Msg_Var = HDR_VAR.ACK_VAR)
            ' The sync request asks the server to replay messages still stored for the session's
            ' user.
            b.Sock.SendMessage(HDR_TP.SESSION_TP, HDR_VAR.MESSAGE_SYNC_VAR)
            Dim replay As ALERT_MSG = b.WaitFor(Function(m) m.Msg_Var = HDR_VAR.POPUPMSG_VAR)
            Assert.Equal("call me", replay.DataObj)
            ' Replaying moves the message from new to sent, so no new ones remain.
            ' `GetAlertMessages` returns `Nothing` when none match.
            WaitUntil(Function() srv.Remote.GetAlertMessages(STATUS_DB.MSG_SENT, "bob") IsNot Nothing)
            Assert.Null(srv.Remote.GetAlertMessages(STATUS_DB.MSG_NEW, "bob"))
            ' The replayed message's `Sequence` names the stored row whose status changes, first
            ' to read, then to deleted.
            b.Sock.SendMessage(HDR_TP.SESSION_TP, HDR_VAR.MESSAGE_UPDATE_STATUS_VAR, replay.Sequence, STATUS_DB.MSG_READ)
            WaitUntil(Function() srv.Remote.GetAlertMessages(STATUS_DB.MSG_READ, "bob") IsNot Nothing)
            b.Sock.SendMessage(HDR_TP.SESSION_TP, HDR_VAR.MESSAGE_UPDATE_STATUS_VAR, replay.Sequence, STATUS_DB.MSG_DELETED)
            WaitUntil(Function() srv.Remote.GetAlertMessages(STATUS_DB.MSG_READ, "bob") Is Nothing)
            ' The default configuration (DatabaseFakeDelete) only marks the message deleted.
            Assert.Single(srv.Remote.GetAlertMessages(STATUS_DB.MSG_DELETED, "bob"))
        End Using
    End Sub

    <Fact>
    Public Sub SystemAlertGoesByPopupEmailAndTextAsEachUserAllows()
        ' The SMTP listener is created first so its port can be given to the server. `Using`
        ' disposes the server before the listener.
        Using smtp As New SmtpListener(), srv As New TestServer(smtp.Port)
            srv.Remote.AddGroup(New GROUP_INFO With {.Index = 2, .Name = "ops", .Description = ""})
            Dim dana As USER_INFO = TestServer.NewUser("dana", "pw")
            dana.Groups(2) = 1
            dana.Email_Send = True
            dana.Email_Address = "dana@office.test"
            dana.Email_Level = CType(1, ALERT_LEVEL)
            Dim carl As USER_INFO = TestServer.NewUser("carl", "pw")
            carl.Email_Send = True
            carl.Email_Address = "carl@office.test"
            carl.Email_Level = CType(4, ALERT_LEVEL)
            ' Every slot of carl's hourly table gets the same value.
            For hour As Integer = 0 To carl.Email_Time.Length - 1
                carl.Email_Time(hour) = 1
            Next
            carl.Text_Send = True
            carl.Text_Address = "5550100@sms.office.test"
            carl.Text_Level = CType(4, ALERT_LEVEL)
            srv.Remote.AddUser(dana)
            srv.Remote.AddUser(carl)
            Dim a As New Session(srv, srv.UserName, srv.Password)
            a.WaitFor(Function(m) m.Msg_Var = HDR_VAR.ACK_VAR)
            ' Remoting index for the sending user; the sender also receives the alert through its
            ' socket session.
            Dim inx As Integer = srv.Remote.LoadDataBase(srv.UserName, srv.Password)
            ' A listed name that no user has is passed over.
            srv.Remote.SendSystemAlertMsg(inx, New SYSTEM_ALERT_MSG With {.ToUser = "G-ops,U-nobody,U-" & srv.UserName & ",U-carl",
                .ErrorCode = ERROR_CODE.e_Severe, .Subject = "Disk full", .Msg = "C: is full", .Ack_Req = ACK_CODE.Required})
            ' Recipients on popup get the whole `SYSTEM_ALERT_MSG` as `DataObj`.
            Assert.Equal("Disk full", CType(a.WaitFor(Function(m) m.Msg_Var = HDR_VAR.SYSTEMALERTMSG_VAR).DataObj, SYSTEM_ALERT_MSG).Subject)
            ' carl's email hours are all off and dana takes only info alerts: the text to carl is the first mail.
            Dim mail As String = smtp.NextMail()
            Assert.Contains("RCPT TO:<5550100@sms.office.test>", mail)
            Assert.Contains("Subject: Disk full", mail)
            ' Once the mail is out, the sender's remoting queue gets an ACK from the email source.
            Assert.NotNull(Poll(srv.Remote, inx, Function(m) m.Src_ID = HDR_ID.IS_EMAIL AndAlso m.Msg_Var = HDR_VAR.ACK_VAR))
        End Using
    End Sub

    <Fact>
    Public Sub FileAlertGoesToTheErrorMapsNotifyListFromRemotingOrSocket()
        Using smtp As New SmtpListener(), srv As New TestServer(smtp.Port)
            Dim erin As USER_INFO = TestServer.NewUser("erin-lee", "pw") ' a name with a hyphen, whole in the notify list
            erin.Email_Send = True
            erin.Email_Address = "erin@office.test"
            erin.Email_Level = CType(4, ALERT_LEVEL)
            srv.Remote.AddUser(erin)
            ' The map's category and error code match the alert's. Its notify list names who gets
            ' mail for that error.
            srv.Remote.AddErrorsMap(New ERRORMAP_INFO With {.Name = "disk", .Description = "", .Category = CAT_CODE.Application,
                .ErrorCode = ERROR_CODE.e_Severe, .NotifyList = "U-erin-lee"})
            Dim alert As New FILE_ALERT_MSG With {.Category = CAT_CODE.Application, .ErrorCode = ERROR_CODE.e_Severe, .Str1 = "host1", .Str2 = "disk full", .Msg = "98%"}
            srv.Remote.SendFileAlertMsg(srv.Remote.LoadDataBase("erin-lee", "pw"), alert)
            Dim mail As String = smtp.NextMail()
            Assert.Contains("RCPT TO:<erin@office.test>", mail)
            ' The mail subject joins `Str1` and `Str2` with " / ".
            Assert.Contains("Subject: host1 / disk full", mail)
            ' An application sends it over the socket as ALERTClass does.
            Dim app As New Session(srv, "erin-lee", "pw")
            alert.Str2 = "disk gone"
            ' Only the changed `Str2` tells this mail apart from the first one.
            app.Sock.SendData(alert)
            Assert.Contains("Subject: host1 / disk gone", smtp.NextMail())
        End Using
    End Sub

    <Fact>
    Public Sub RemoteClientPollsItsQueueForPresenceAndUserTableChanges()
        Using srv As New TestServer()
            srv.Remote.AddUser(TestServer.NewUser("ann", "annpw"))
            Dim inx As Integer = srv.Remote.LoadDataBase(srv.UserName, srv.Password)
            ' With `WantAck` on, the connect itself is acknowledged into the client's queue.
            srv.Remote.WantAck(inx) = True
            Assert.NotNull(Poll(srv.Remote, inx, Function(m) m.Msg_Var = HDR_VAR.ACK_VAR AndAlso m.OMsg_Var = HDR_VAR.CONNECT_VAR))
            ' Another remoting log in shows in the first client's queue as CONNECT. Adding a user
            ' queues an `ADD_VAR` carrying the new `USER_INFO`.
            Dim other As Integer = srv.Remote.LoadDataBase("ann", "annpw")
            Assert.Equal("ann", CType(Poll(srv.Remote, inx, Function(m) m.Msg_Var = HDR_VAR.CONNECT_VAR).DataObj, UserSessionInfo).Name)
            srv.Remote.AddUser(TestServer.NewUser("fred", "pw"))
            Assert.Equal("fred", CType(Poll(srv.Remote, inx, Function(m) m.Msg_Var = HDR_VAR.ADD_VAR).DataObj, USER_INFO).LogonName)
            ' Releasing a slot is announced to others as DISCONNECT.
            srv.Remote.ReleaseDataBase(other)
            Assert.Equal("ann", CType(Poll(srv.Remote, inx, Function(m) m.Msg_Var = HDR_VAR.DISCONNECT_VAR).DataObj, UserSessionInfo).Name)
            srv.Remote.ReleaseDataBase(inx)
            ' A released slot's queue reads as empty.
            Assert.Equal(0, srv.Remote.GetQueCount(inx))
        End Using
    End Sub

    <Fact>
    Public Sub ServiceMonitorGetsLogLinesAndWhileTracingACopyOfEachRoutedMessage()
        Using srv As New TestServer()
            ' The `SERVICEMONITOR` name with an empty password gets a slot whose queue receives
            ' log lines as string `DataObj` values.
            Dim monitor As Integer = srv.Remote.LoadDataBase("SERVICEMONITOR", "")
            srv.Remote.TurnTracing(HDR_VAR.ON_VAR)
            Assert.NotNull(Poll(srv.Remote, monitor, Function(m) TypeOf m.DataObj Is String AndAlso CStr(m.DataObj).StartsWith("Tracing")))
            ' The listener logs the new connection, and tracing stays on.
            Dim a As New Session(srv, srv.UserName, srv.Password)
            a.WaitFor(Function(m) m.Msg_Var = HDR_VAR.ACK_VAR)
            a.Sock.SendPopupMsg(a.Sock.m_SessionID, srv.UserName, "Trace", "first", 0)
            ' While tracing is on, a copy of each routed message also goes to the monitor's queue.
            Assert.NotNull(Poll(srv.Remote, monitor, Function(m) m.Msg_Var = HDR_VAR.POPUPMSG_VAR AndAlso "first".Equals(m.DataObj)))
            srv.Remote.TurnTracing(HDR_VAR.OFF_VAR)
            a.Sock.SendPopupMsg(a.Sock.m_SessionID, srv.UserName, "Trace", "second", 0)
            ' Waiting for the second popup to arrive ensures it was routed after tracing went off
            ' and before the disconnect.
            a.WaitFor(Function(m) "second".Equals(m.DataObj))
            a.Sock.DisConnect()
            Dim seen As New List(Of ALERT_MSG)
            ' Everything up to the disconnect log line is collected, so the absence of a traced
            ' "second" covers the whole span.
            Assert.NotNull(Poll(srv.Remote, monitor, Function(m)
                                                         seen.Add(m)
                                                         Return TypeOf m.DataObj Is String AndAlso CStr(m.DataObj).StartsWith("Disconnected")
                                                     End Function))
            Assert.DoesNotContain(seen, Function(m) "second".Equals(m.DataObj))
        End Using
    End Sub

    <Fact>
    Public Sub OptionsAreReadAndChangedRemotelyAndTheListenerAndEmailTakeThem()
        Using smtp As New SmtpListener(), srv As New TestServer()
            Dim monitor As Integer = srv.Remote.LoadDataBase("SERVICEMONITOR", "")
            Dim options As MySettings = srv.Remote.GetOptions()
            ' The options report the ports `TestServer` started with.
            Assert.Equal({srv.ListenPort, srv.RemotePort, srv.SmtpPort}, {options.ListenPort, options.RemotePort, options.SMTPPort})
            options.SMTPPort = smtp.Port
            ' A fresh free port forces the listener to move. The server saves the options to its
            ' configuration file, which is read back below.
            options.ListenPort = TestServer.FreePort()
            srv.Remote.SetOptions(options)
            WaitUntil(Function() Listening(options.ListenPort))
            Dim saved As New MySettings()
            saved.load(srv.ConfigName)
            Assert.Equal({options.ListenPort, smtp.Port}, {saved.ListenPort, saved.SMTPPort})
            ' The same options again leave the listener open.
            srv.Remote.SetOptions(options)
            ' Connecting on the new port shows the listener took the option.
            Dim a As New Session(srv, srv.UserName, srv.Password, options.ListenPort)
            Assert.NotNull(a.WaitFor(Function(m) m.Msg_Var = HDR_VAR.ACK_VAR))
            Dim user As USER_INFO = srv.Remote.GetUser(srv.UserName)
            user.Email_Send = True
            user.Email_Address = "tester@office.test"
            user.Email_Level = CType(7, ALERT_LEVEL)
            srv.Remote.ModUser(srv.UserName, user)
            ' Mail arrives at the new SMTP port, showing email takes the changed option too.
            srv.Remote.SendSystemAlertMsg(srv.Remote.LoadDataBase(srv.UserName, srv.Password),
                New SYSTEM_ALERT_MSG With {.ToUser = "U-" & srv.UserName, .Subject = "New port", .Msg = ""})
            Assert.Contains("Subject: New port", smtp.NextMail())
            a.Sock.DisConnect()
            Dim logs As New List(Of String)
            Assert.NotNull(Poll(srv.Remote, monitor, Function(m)
                                                         ' `TryCast` gives `Nothing` for messages that are
                                                         ' not log lines.
                                                         logs.Add(TryCast(m.DataObj, String))
                                                         Return logs.Last() IsNot Nothing AndAlso logs.Last().StartsWith("Disconnected")
                                                     End Function))
            ' Exactly one reopening is logged: the second `SetOptions` with unchanged values did
            ' not reopen the listener.
            Assert.Single(logs, Function(l) l IsNot Nothing AndAlso l.StartsWith("Opening New Port"))
        End Using
    End Sub

    <Fact>
    Public Sub RemotingOnAPortInUseLetsTheStartGoOn()
        ' Port 0 lets the system choose a free port, which `busy` then keeps occupied.
        Dim busy As New TcpListener(IPAddress.Loopback, 0)
        busy.Start()
        ' Run on a task so a hanging constructor shows up as a failed `Wait` rather than a blocked
        ' test run.
        Dim start As Task = Task.Run(Sub() Call New EVRELIO.AlertServerClass.RemottingThreadClass(CType(busy.LocalEndpoint, IPEndPoint).Port).StopIt())
        Assert.True(start.Wait(10000), "the start hangs")
        busy.Stop()
    End Sub

    Private Shared Function Listening(port As Integer) As Boolean
        Try
            ' A refused connection raises `SocketException`, meaning nothing listens. Other
            ' exceptions propagate.
            Using client As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    Private Shared Sub WaitUntil(condition As Func(Of Boolean))
        ' Checks every 100 ms for up to 10 seconds and fails the test on timeout rather than
        ' returning.
        Dim until As Date = Now.AddSeconds(10)
        While Not condition()
            Assert.True(Now < until, "condition not met in time")
            Thread.Sleep(100)
        End While
    End Sub

    ''' <summary>Polls a remoting client's queue as the admin programs do, for the first message that matches.</summary>
    Private Shared Function Poll(remote As AlertDBRemote, inx As Integer, match As Func(Of ALERT_MSG, Boolean)) As ALERT_MSG
        Dim until As Date = Now.AddSeconds(10)
        While Now < until
            ' Messages that do not match are dequeued and lost, so successive `Poll` calls must
            ' look for messages in the order they arrive. Returns `Nothing` after 10 seconds.
            While remote.GetQueCount(inx) > 0
                Dim msg = CType(remote.GetQueItem(inx), ALERT_MSG)
                If match(msg) Then Return msg
            End While
            Thread.Sleep(100)
        End While
        Return Nothing
    End Function

    ''' <summary>A messenger session as 008 holds it: NetSocketClass and its SockRcvMsg events.</summary>
    Private Class Session
        ''' <summary>
        ''' `WithEvents` lets `Received` handle `SockRcvMsg`. The socket exists before the
        ''' constructor connects it.
        ''' </summary>
        Public WithEvents Sock As New NetSocketClass()
        ''' <summary>
        ''' Events arrive on the socket's thread while `WaitFor` blocks on the test thread; the
        ''' blocking collection hands messages across.
        ''' </summary>
        Private ReadOnly m_Received As New BlockingCollection(Of ALERT_MSG)

        Public Sub New(srv As TestServer, name As String, password As String, Optional port As Integer = 0)
            ' A port of 0 means the server's own listen port.
            Assert.True(Sock.Connect(name, password, "127.0.0.1", If(port = 0, srv.ListenPort, port)))
        End Sub

        Private Sub Received(ByRef var As Object, ByRef index As Integer) Handles Sock.SockRcvMsg
            m_Received.Add(CType(var, ALERT_MSG))
        End Sub

        ''' <summary>The first message that matches within 10 seconds (the others are passed over), or Nothing.</summary>
        Public Function WaitFor(match As Func(Of ALERT_MSG, Boolean)) As ALERT_MSG
            Dim msg As ALERT_MSG = Nothing
            Dim until As Date = Now.AddSeconds(10)
            ' The remaining time shrinks on each take, and `Math.Max` stops it going negative.
            ' Non-matching messages are discarded, so awaits must follow the order messages
            ' arrive, as in USERLIST before ALLUSERLIST.
            While m_Received.TryTake(msg, Math.Max(0, CInt((until - Now).TotalMilliseconds)))
                If match(msg) Then Return msg
            End While
            Return Nothing
        End Function
    End Class

    ''' <summary>A small SMTP server on 127.0.0.1 that keeps the whole dialogue of each mail.</summary>
    Private Class SmtpListener
        Implements IDisposable
        ''' <summary>
        ''' Bound to port 0 so the system picks a free loopback port, read into `Port` after
        ''' `Start`.
        ''' </summary>
        Private ReadOnly m_Listener As New TcpListener(IPAddress.Loopback, 0)
        Private ReadOnly m_Mails As New BlockingCollection(Of String)
        Public ReadOnly Port As Integer

        Public Sub New()
            m_Listener.Start()
            Port = CType(m_Listener.LocalEndpoint, IPEndPoint).Port
            ' A background thread does not keep the test process alive after the run.
            Dim serve As New Thread(AddressOf Accept) With {.IsBackground = True}
            serve.Start()
        End Sub

        Public Function NextMail() As String
            Dim mail As String = Nothing
            ' Waits up to 10000 ms and returns `Nothing` if no mail was completed.
            m_Mails.TryTake(mail, 10000)
            Return mail
        End Function

        Private Sub Accept()
            Try
                Do
                    ' Clients are served one at a time. Each mail is one whole connection, from
                    ' greeting to QUIT.
                    Using client As TcpClient = m_Listener.AcceptTcpClient(), reader As New StreamReader(client.GetStream()), writer As New StreamWriter(client.GetStream())
                        writer.AutoFlush = True
                        ' SMTP lines end in CRLF.
                        writer.NewLine = vbCrLf
                        writer.WriteLine("220 test")
                        Dim mail As New Text.StringBuilder()
                        Dim line As String = reader.ReadLine()
                        ' Every client line up to QUIT is recorded, so the `RCPT TO` and header
                        ' lines end up in the stored text.
                        While line IsNot Nothing AndAlso Not line.StartsWith("QUIT")
                            mail.AppendLine(line)
                            If line.StartsWith("DATA") Then
                                writer.WriteLine("354 go on")
                                Do
                                    ' The message body runs until a line holding only ".", or
                                    ' until the stream ends.
                                    line = reader.ReadLine()
                                    mail.AppendLine(line)
                                Loop Until line Is Nothing OrElse line = "."
                            End If
                            ' Every command, and the end of the body, gets "250 OK", so any
                            ' sender's dialogue goes through.
                            writer.WriteLine("250 OK")
                            line = reader.ReadLine()
                        End While
                        writer.WriteLine("221 bye")
                        ' Stored only after QUIT or end of stream, so `NextMail` returns complete
                        ' dialogues.
                        m_Mails.Add(mail.ToString())
                    End Using
                Loop
            Catch ex As Exception
                ' the listener was stopped
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Stopping the listener makes the blocked accept throw, which ends the serving thread.
            m_Listener.Stop()
        End Sub
    End Class
End Class
