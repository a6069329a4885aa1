Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports EVRELIO.DataBase
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks
Imports OfficeMessengerClient
Imports SocketSupport
Imports Xunit

' The messenger's jobs through Form1, NetSocketClass and DBAccess as the program joins them, against an
' in-process dispatcher; the dialogs the program opens are answered by a timer on the form's thread.
Public Class MessengerTests
    Implements IDisposable

    ''' <summary>
    ''' The in-process server; its Remote seeds the users and groups the messenger sees.
    ''' </summary>
    Private ReadOnly m_Server As New TestServer
    ''' <summary>
    ''' The constructor moves the current directory to m_Folder, where the messenger finds its
    ''' config and AlertPopup.mdb by relative path; Dispose moves it back.
    ''' </summary>
    Private ReadOnly m_OldDir As String = Directory.GetCurrentDirectory()
    Private ReadOnly m_Folder As String = Path.Combine(Path.GetTempPath(), "msg" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Forms and links are kept so Dispose can end every link the test opened.
    ''' </summary>
    Private ReadOnly m_Forms As New List(Of Form1)
    Private ReadOnly m_Clients As New List(Of NetSocketClass)
    ' "caption: text" of each message box the program showed
    Private ReadOnly m_Boxes As New List(Of String)
    ' fills a dialog (login, compose) the program opened
    Private m_Answer As Action(Of Form)
    ''' <summary>
    ''' A Windows Forms timer ticks only while the thread that started it pumps messages, so dialogs
    ''' are answered only while a modal loop or the waits run.
    ''' </summary>
    Private WithEvents m_DialogTimer As New System.Windows.Forms.Timer With {.Interval = 50}

    ''' <summary>
    ''' BOB is in groups 1 and 2, so he receives mail for SALES (index 1) and for OPS once a test
    ''' adds it at index 2; CARL has Popup_Send off, which the login test expects to be refused.
    ''' </summary>
    Public Sub New()
        m_Server.Remote.AddUser(TestServer.NewUser("ANN", "annpw"))
        Dim bob As USER_INFO = TestServer.NewUser("BOB", "bobpw")
        bob.Groups(1) = 1
        bob.Groups(2) = 1
        m_Server.Remote.AddUser(bob)
        Dim carl As USER_INFO = TestServer.NewUser("CARL", "carlpw")
        carl.Popup_Send = False
        m_Server.Remote.AddUser(carl)
        m_Server.Remote.AddGroup(New GROUP_INFO With {.Index = 1, .Name = "SALES", .Description = ""})
        Directory.CreateDirectory(m_Folder)
        ' the local history from the shipped schema, as the README makes it
        Using sqlite As Process = Process.Start(New ProcessStartInfo("sqlite3", """" & Path.Combine(m_Folder, "AlertPopup.mdb") & """") With {.UseShellExecute = False, .RedirectStandardInput = True})
            sqlite.StandardInput.Write(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "008_OfficeMessengerClient", "AlertPopup.sql")))
            ' Closing standard input ends sqlite3's input so it exits, and WaitForExit keeps the
            ' file unused until then.
            sqlite.StandardInput.Close()
            sqlite.WaitForExit()
        End Using
        ' The directory changes only after the history file exists.
        Directory.SetCurrentDirectory(m_Folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The timer stops first so no tick answers a dialog while everything is torn down.
        m_DialogTimer.Stop()
        ' the links end without the forms hearing of it, as when the program ends
        For Each f As Form1 In m_Forms
            Dim cli As NetSocketClass = Member(Of NetSocketClass)(f, "Cli")
            ' Visual Basic keeps each event's handlers in a private field named after the event
            ' with "Event" appended; setting both to Nothing lets the links close without calling
            ' into the forms.
            GetType(NetSocketClass).GetField("SockErrorEvent", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(cli, Nothing)
            GetType(NetSocketClass).GetField("SockRcvMsgEvent", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(cli, Nothing)
            m_Clients.Add(cli)
        Next
        ' The server goes first, then every link, then the forms, so each link is closed before
        ' its form is disposed.
        m_Server.Dispose()
        For Each c As NetSocketClass In m_Clients
            c.DisConnect()
        Next
        ' ToList copies the collection, as disposing a form removes it from OpenForms during the
        ' loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            f.Dispose()
        Next
        ' The old directory is restored before the folder that was current is deleted.
        Directory.SetCurrentDirectory(m_OldDir)
        Directory.Delete(m_Folder, True)
    End Sub

    ''' <summary>
    ''' Only modal forms are handled; message boxes carry a private msgbox_text field, and any other
    ''' dialog goes to m_Answer, or is recorded as "unexpected" and cancelled when no answer is set,
    ''' so no dialog is left waiting.
    ''' </summary>
    Private Sub m_DialogTimer_Tick(sender As Object, e As EventArgs) Handles m_DialogTimer.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not f.Modal Then Continue For
            Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
            If text Is Nothing AndAlso m_Answer Is Nothing Then
                m_Boxes.Add("unexpected " & f.Text)
                f.DialogResult = DialogResult.Cancel
            ElseIf text Is Nothing Then
                m_Answer(f)
            Else
                m_Boxes.Add(f.Text & ": " & CStr(text.GetValue(f)))
                ' Boxes titled "Question" or "Options have Changed" get Yes, so restarts go ahead;
                ' any other box gets OK.
                f.DialogResult = If(f.Text = "Question" OrElse f.Text = "Options have Changed", DialogResult.Yes, DialogResult.OK)
            End If
        Next
    End Sub

    ' How many of the user's messages the server holds with this status.
    Private Function ServerCount(name As String, status As STATUS_DB) As Integer
        ' The server returns Nothing when nothing matches, which counts as 0.
        Dim found() As ALERT_MESSAGE_DB = m_Server.Remote.GetAlertMessages(status, name)
        Return If(found Is Nothing, 0, found.Length)
    End Function

    ''' <summary>
    ''' A property of the name wins over a field; for a name that is neither, GetField gives Nothing
    ''' and the call throws instead of returning a default.
    ''' </summary>
    Private Shared Function Member(Of T)(obj As Object, name As String) As T
        Dim flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance
        Dim p As PropertyInfo = obj.GetType().GetProperty(name, flags)
        If p IsNot Nothing Then Return CType(p.GetValue(obj), T)
        Return CType(obj.GetType().GetField(name, flags).GetValue(obj), T)
    End Function

    Private Shared Sub CallPrivate(obj As Object, name As String, ParamArray args() As Object)
        ' The arguments go through Invoke and must fit the private method's parameters.
        obj.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(obj, args)
    End Sub

    Private Sub SaveSettings(user As String, password As String, Optional autoConnect As Boolean = False)
        ' The port goes in as text, and SavePassword is on so the password is written with the
        ' other settings.
        Dim s As New OfficeMessengerClient.MySettings With {.g_Username = user, .g_Password = password, .g_Address = "localhost",
            .g_Port = CStr(m_Server.ListenPort), .g_AutoConnect = autoConnect, .g_SavePassword = True}
        ' The file is written to the current directory, the test folder.
        s.save("OfficeMessengerClient.Config")
    End Sub

    ' Starts the messenger as its Sub Main does, with the saved settings.
    Private Function StartMessenger() As Form1
        Dim f As New Form1
        m_Forms.Add(f)
        ' the timer ticks on the thread that starts it, the test's
        m_DialogTimer.Start()
        f.Show()
        Return f
    End Function

    Private Shared Function Connected(f As Form1, user As String) As Boolean
        ' The title ends with the logged-in name in brackets, upper-case, once the link is up.
        Return PumpUntil(Function() f.Text.EndsWith("(" & user & ")"))
    End Function

    Private Function LogIn(user As String, password As String) As Form1
        SaveSettings(user, password)
        Dim f As Form1 = StartMessenger()
        ' False connects with the saved settings, without the login dialog the login test gets by
        ' passing True.
        f.Connectproc(False)
        Assert.True(Connected(f, user))
        Return f
    End Function

    ' A second user's link, as the messenger opens it, that keeps what it receives.
    Private Function OtherUser(user As String, password As String, received As List(Of ALERT_MSG)) As NetSocketClass
        ' The handler is added before Connect so nothing sent at login is missed.
        Dim c As New NetSocketClass
        m_Clients.Add(c)
        AddHandler c.SockRcvMsg, Sub(ByRef obj As Object, ByRef index As Integer)
                                     ' Adds and the searches in Find both lock the list, so they
                                     ' never overlap.
                                     SyncLock received
                                         received.Add(CType(obj, ALERT_MSG))
                                     End SyncLock
                                 End Sub
        Assert.True(c.Connect(user, password, "localhost", m_Server.ListenPort))
        ' The ACK_VAR message is taken as the sign that the server accepted the login.
        Assert.True(PumpUntil(Function() Find(received, Function(m) m.Msg_Var = HDR_VAR.ACK_VAR) IsNot Nothing))
        Return c
    End Function

    Private Shared Function Find(received As List(Of ALERT_MSG), match As Func(Of ALERT_MSG, Boolean)) As ALERT_MSG
        SyncLock received
            Return received.FirstOrDefault(match)
        End SyncLock
    End Function

    Private Shared Function Rows(f As Form1) As List(Of ListViewItem)
        ' A snapshot of the list's rows at the moment of the call.
        Return Member(Of ListView)(f, "ListCtl").Items.Cast(Of ListViewItem).ToList()
    End Function

    Private Shared Function Node(f As Form1, root As String, name As String) As TreeNode
        ' The root must exist, or First throws; a missing child gives Nothing.
        Return Member(Of TreeView)(f, "TreeView1").Nodes.Cast(Of TreeNode).First(Function(n) n.Text = root).Nodes.Cast(Of TreeNode).FirstOrDefault(Function(n) n.Text = name)
    End Function

    <Fact>
    Public Sub LoginDialogConnectsOrShowsTheServersReason()
        ' Empty settings make Connectproc(True) open the login dialog.
        SaveSettings("", "")
        Dim f As Form1 = StartMessenger()
        For Each attempt In {({"NOBODY", "x"}, "Login Error: Invalid usercode / password"),
                             ({"ANN", "wrong"}, "Login Error: Invalid password / usercode"),
                             ({"CARL", "carlpw"}, "Login Error: Users Popup setting not enabled")}
            m_Answer = Sub(dlg As Form)
                           Member(Of TextBox)(dlg, "TextBox1").Text = attempt.Item1(0)
                           Member(Of TextBox)(dlg, "TextBox2").Text = attempt.Item1(1)
                           Member(Of Button)(dlg, "Button1").PerformClick()
                       End Sub
            m_Boxes.Clear()
            ' Connectproc reports True for every attempt; the outcome shows only in the box and
            ' the status bar.
            Assert.True(f.Connectproc(True))
            Assert.True(PumpUntil(Function() m_Boxes.Count > 0))
            Assert.Equal({attempt.Item2}, m_Boxes)
            Assert.Equal("Disconnected", Member(Of StatusBar)(f, "StatusBar1").Text)
        Next
        m_Answer = Sub(dlg As Form)
                       ' Typed in mixed case, yet the title shows "ANN".
                       Member(Of TextBox)(dlg, "TextBox1").Text = "Ann"
                       Member(Of TextBox)(dlg, "TextBox2").Text = "annpw"
                       Member(Of Button)(dlg, "Button1").PerformClick()
                   End Sub
        m_Boxes.Clear()
        Assert.True(f.Connectproc(True))
        Assert.True(Connected(f, "ANN"))
        Assert.Empty(m_Boxes)

        ' While connected, the menu item disconnects and shows "Connect" again.
        Member(Of MenuItem)(f, "ConnectMenu").PerformClick()
        Assert.False(f.Text.Contains("(ANN)"))
        Assert.Equal("Connect", Member(Of MenuItem)(f, "ConnectMenu").Text)
    End Sub

    <Fact>
    Public Sub SavedSettingsConnectByThemselvesAndExitSavesThem()
        ' Auto-connect makes the form connect on its own once shown, without a Connectproc call.
        SaveSettings("ANN", "annpw", autoConnect:=True)
        Dim f As Form1 = StartMessenger()
        Assert.True(Connected(f, "ANN"))
        ' the saved password is not kept as plain text
        Assert.DoesNotContain("annpw", File.ReadAllText("OfficeMessengerClient.Config"))
        ' Changes made on the running form that closing must save: a column width and the two
        ' switches.
        Member(Of ListView)(f, "ListCtl").Columns(1).Width = 123
        Member(Of OfficeMessengerClient.MySettings)(f, "MyOptions").g_SavePassword = False
        Member(Of OfficeMessengerClient.MySettings)(f, "MyOptions").g_AutoConnect = False
        f.Close()
        Assert.True(PumpUntil(Function() f.IsDisposed))
        ' takes the quit message that Application.Exit posted, so later dialogs run
        Application.DoEvents()

        Dim again As Form1 = StartMessenger()
        Dim loaded As OfficeMessengerClient.MySettings = Member(Of OfficeMessengerClient.MySettings)(again, "MyOptions")
        Assert.Equal("ANN", loaded.g_Username)
        ' SavePassword was turned off, so the password comes back empty.
        Assert.Equal("", loaded.g_Password)
        Assert.False(loaded.g_AutoConnect)
        Assert.Equal(123, Member(Of ListView)(again, "ListCtl").Columns(1).Width)
    End Sub

    <Fact>
    Public Sub OptionsAreTakenIntoTheSettings()
        SaveSettings("ANN", "annpw")
        Dim f As Form1 = StartMessenger()
        m_Answer = Sub(dlg As Form)
                       ' Only the dialog's top-level controls are searched.
                       Dim boxes As List(Of Control) = dlg.Controls.Cast(Of Control).ToList()
                       boxes.OfType(Of CheckBox).Single(Function(b) b.Text = "Sound").Checked = True
                       boxes.OfType(Of CheckBox).Single(Function(b) b.Text = "Show applications").Checked = True
                       boxes.OfType(Of Button).Single(Function(b) b.Text = "OK").PerformClick()
                   End Sub
        ' PerformClick returns once the modal options dialog closes; the dialog's own message loop
        ' lets the timer answer it.
        Member(Of MenuItem)(f, "MenuItem6").PerformClick()
        Dim options As OfficeMessengerClient.MySettings = Member(Of OfficeMessengerClient.MySettings)(f, "MyOptions")
        Assert.True(options.g_Sound)
        ' The untouched settings keep what SaveSettings wrote.
        Assert.Equal({"ANN", "annpw", CStr(m_Server.ListenPort)}, {options.g_Username, options.g_Password, options.g_Port})
        Dim tree As TreeView = Member(Of TreeView)(f, "TreeView1")
        ' "Show applications" adds an Applications root to the tree.
        Assert.Contains("Applications", tree.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
        ' the Applications root offers nothing to send to
        Assert.True(f.Connectproc(False) AndAlso Connected(f, "ANN"))
        tree.SelectedNode = tree.Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Applications")
        ' The popup handler is called directly, as it runs before the context menu shows.
        CallPrivate(f, "TreeMenu_Popup", Member(Of ContextMenu)(f, "TreeMenu"), EventArgs.Empty)
        Assert.Empty(Member(Of ContextMenu)(f, "TreeMenu").MenuItems)

        ' another user, and Yes to restarting the session: the old link ends quietly, the new one stays
        m_Answer = Sub(dlg As Form)
                       ' The user and password boxes are picked by position, the third and fourth
                       ' text boxes, so the dialog's control order matters here.
                       Dim texts As List(Of TextBox) = dlg.Controls.OfType(Of TextBox).ToList()
                       texts(2).Text = "BOB"
                       texts(3).Text = "bobpw"
                       dlg.Controls.OfType(Of Button).Single(Function(b) b.Text = "OK").PerformClick()
                   End Sub
        m_Boxes.Clear()
        tree.SelectedNode = tree.Nodes(0)
        ' The timer answers Yes to the restart question, so the session restarts as BOB.
        Member(Of MenuItem)(f, "MenuItem6").PerformClick()
        Assert.True(Connected(f, "BOB"))
        ' ANN on her own link sends to BOB; the row appearing on the form shows the new link
        ' receives.
        Dim ann As NetSocketClass = OtherUser("ANN", "annpw", New List(Of ALERT_MSG))
        ann.SendPopupMsg(ann.m_SessionID, "BOB", "Still here", "Hello", 0)
        Assert.True(PumpUntil(Function() Rows(f).Any(Function(r) r.SubItems(2).Text = "Still here")))
        ' One bracket in the title means only the new user's name is shown.
        Assert.Equal(1, f.Text.Count(Function(c) c = "("c))
        Assert.Equal({"Options have Changed: Options Have Changed, Restart the Session ?"}, m_Boxes)
    End Sub

    <Fact>
    Public Sub TreeShowsUsersAndGroupsAndFollowsLoginsAndLogouts()
        Dim f As Form1 = LogIn("ANN", "annpw")
        ' Groups arrive after the users, so the test waits for SALES before reading the tree.
        Assert.True(PumpUntil(Function() Node(f, "Groups", "SALES") IsNot Nothing))
        ' BOB's icon index is 2 while he is away, becomes 3 when he logs in and changes again when
        ' he leaves.
        Assert.Equal(2, Node(f, "Users", "BOB").ImageIndex)
        Assert.NotNull(Node(f, "Users", "CARL"))
        ' The logged-in user is not listed among the other users.
        Assert.Null(Node(f, "Users", "ANN"))

        Dim bob As NetSocketClass = OtherUser("BOB", "bobpw", New List(Of ALERT_MSG))
        Assert.True(PumpUntil(Function() Node(f, "Users", "BOB").ImageIndex = 3))
        bob.DisConnect()
        Assert.True(PumpUntil(Function() Node(f, "Users", "BOB").ImageIndex <> 3))

        ' the administrators' changes
        m_Server.Remote.AddUser(TestServer.NewUser("DAN", "danpw"))
        ' All four changes are made before one wait that checks them together.
        m_Server.Remote.AddGroup(New GROUP_INFO With {.Index = 2, .Name = "OPS", .Description = ""})
        m_Server.Remote.DelUser("CARL")
        m_Server.Remote.DelGroup("SALES")
        Assert.True(PumpUntil(Function() Node(f, "Users", "DAN") IsNot Nothing AndAlso Node(f, "Groups", "OPS") IsNot Nothing AndAlso Node(f, "Users", "CARL") Is Nothing AndAlso Node(f, "Groups", "SALES") Is Nothing))
    End Sub

    <Fact>
    Public Sub MessageSentWhileOfflineArrivesAsToastAndBoldRowAndIsStored()
        Dim bob As NetSocketClass = OtherUser("BOB", "bobpw", New List(Of ALERT_MSG))
        bob.SendPopupMsg(bob.m_SessionID, "ANN", "Lunch", "At noon", 0)
        ' Nothing answers a message to an absent user, so a fixed pause gives the server time to
        ' store it.
        Thread.Sleep(500)

        Dim f As Form1 = LogIn("ANN", "annpw")
        Assert.True(PumpUntil(Function() Rows(f).Count = 1))
        Dim row As ListViewItem = Rows(f)(0)
        Assert.Equal({"BOB", "Lunch"}, {row.SubItems(1).Text, row.SubItems(2).Text})
        ' The unread row is bold, and a NotifyWindow shows the body as its text.
        Assert.True(row.Font.Bold)
        Assert.Contains(Application.OpenForms.Cast(Of Form), Function(w) TypeOf w Is NotifyWindow AndAlso w.Text = "At noon")

        ' The same history file the form writes, opened under ANN's name.
        Dim db As New DBAccess
        db.SetDataBaseName("ANN", "AlertPopup.mdb")
        Dim stored As ALERT_MSG_DB = Assert.Single(db.GetAllMessages())
        Assert.Equal({"NEW", "BOB"}, {stored.Status, stored.FromName})
        Assert.Equal("At noon", CType(stored.Obj, ALERT_MSG).DataObj)
    End Sub

    <Fact>
    Public Sub ReadingAcknowledgesAndDeleteReachesTheServer()
        Dim f As Form1 = LogIn("ANN", "annpw")
        Dim bob As NetSocketClass = OtherUser("BOB", "bobpw", New List(Of ALERT_MSG))
        bob.SendPopupMsg(bob.m_SessionID, "ANN", "Lunch", "At noon", 0)
        Assert.True(PumpUntil(Function() Rows(f).Count = 1))
        ' Once delivered, the server holds the message as MSG_SENT.
        Assert.True(PumpUntil(Function() ServerCount("ANN", STATUS_DB.MSG_SENT) = 1))

        Rows(f)(0).Selected = True
        ' Clicking a selected row marks it read: no longer bold, and MSG_READ on the server.
        CallPrivate(f, "ListCtl_Click", f, EventArgs.Empty)
        Assert.False(Rows(f)(0).Font.Bold)
        Assert.True(PumpUntil(Function() ServerCount("ANN", STATUS_DB.MSG_READ) = 1))

        ' Deleting empties the list, removes the row from the server's read messages and leaves no
        ' local history.
        CallPrivate(f, "DeleteSelectedMessages")
        Assert.Empty(Rows(f))
        Assert.True(PumpUntil(Function() ServerCount("ANN", STATUS_DB.MSG_READ) = 0))
        Dim db As New DBAccess
        db.SetDataBaseName("ANN", "AlertPopup.mdb")
        Assert.Null(db.GetAllMessages())
    End Sub

    <Fact>
    Public Sub SendMessageReachesTheUserAndTheGroup()
        Dim f As Form1 = LogIn("ANN", "annpw")
        Dim got As New List(Of ALERT_MSG)
        Dim bob As NetSocketClass = OtherUser("BOB", "bobpw", got)
        Dim tree As TreeView = Member(Of TreeView)(f, "TreeView1")
        Dim menu As ContextMenu = Member(Of ContextMenu)(f, "TreeMenu")
        ' a group the administrator adds while the messenger runs
        m_Server.Remote.AddGroup(New GROUP_INFO With {.Index = 2, .Name = "OPS", .Description = ""})
        For Each target In {({"Users", "BOB"}), ({"Groups", "SALES"}), ({"Groups", "OPS"})}
            Assert.True(PumpUntil(Function() Node(f, target(0), target(1)) IsNot Nothing))
            tree.SelectedNode = Node(f, target(0), target(1))
            m_Answer = Sub(dlg As Form)
                           Dim chat As ChatDlgPage = CType(dlg, ChatDlgPage)
                           ' The chat dialog opens with the selected user or group already chosen.
                           Assert.Equal(target(1), chat.ComboBox1.Text)
                           chat.TextBox1.Text = "To " & target(1)
                           chat.MsgBox.Text = "Hello " & target(1)
                           chat.OkButton.PerformClick()
                       End Sub
            CallPrivate(f, "TreeMenu_Popup", menu, EventArgs.Empty)
            menu.MenuItems.Cast(Of MenuItem).Single(Function(m) m.Text = "Send Message").PerformClick()
            Assert.True(PumpUntil(Function() Find(got, Function(m) m.Str2 = "To " & target(1)) IsNot Nothing))
            Dim msg As ALERT_MSG = Find(got, Function(m) m.Str2 = "To " & target(1))
            ' The subject arrives in Str2, the body in DataObj, with the sender's name.
            Assert.Equal({"Hello " & target(1), "ANN"}, {CStr(msg.DataObj), msg.FromName})
        Next

        ' a reply quotes each line of the message
        tree.SelectedNode = Node(f, "Users", "BOB")
        bob.SendPopupMsg(bob.m_SessionID, "ANN", "Two", "first line" & vbCrLf & "second line", 0)
        Assert.True(PumpUntil(Function() Rows(f).Count = 1))
        Rows(f)(0).Selected = True
        ' OK is pressed with the reply as the dialog prefilled it.
        m_Answer = Sub(dlg As Form) CType(dlg, ChatDlgPage).OkButton.PerformClick()
        CallPrivate(f, "ReplyToMessage")
        Assert.True(PumpUntil(Function() Find(got, Function(m) m.Str2 = "REPLY:Two") IsNot Nothing))
        ' The body is split on CRLF or LF, and each original line must appear with ">" in front.
        Dim quoted() As String = CStr(Find(got, Function(m) m.Str2 = "REPLY:Two").DataObj).Split({vbCrLf, vbLf}, StringSplitOptions.None)
        Assert.Contains(">first line", quoted)
        Assert.Contains(">second line", quoted)
    End Sub

    <Fact>
    Public Sub HistoryListsAllOrOneSender()
        Dim db As New DBAccess
        db.SetDataBaseName("ANN", "AlertPopup.mdb")
        ' message 1 is longer than 5000 bytes and is stored whole
        For i = 0 To 2
            Dim msg As New ALERT_MSG With {.FromName = If(i = 2, "CARL", "BOB"), .Src_ID = HDR_ID.IS_SOCKET, .DataObj = "text " & i & New String("x"c, If(i = 1, 6000, 0)), .Str2 = "subject " & i, .iTime = Now.ToString}
            ' The history is written before login, with MIndex 0 to 2.
            db.AddMsg(New ALERT_MSG_DB With {.Obj = msg, .Status = "READ", .MIndex = i, .FromName = msg.FromName, .MDate = Now, .FromID = msg.Src_ID})
        Next
        Dim f As Form1 = LogIn("ANN", "annpw")
        ' The three rows are counted straight after LogIn, without a wait.
        Assert.Equal(3, Rows(f).Count)

        Dim tree As TreeView = Member(Of TreeView)(f, "TreeView1")
        Assert.True(PumpUntil(Function() Node(f, "Users", "BOB") IsNot Nothing))
        tree.SelectedNode = Node(f, "Users", "BOB")
        ' Only BOB's two messages show while his node is selected.
        Assert.Equal({"subject 0", "subject 1"}, Rows(f).Select(Function(r) r.SubItems(2).Text).OrderBy(Function(s) s))
        tree.SelectedNode = tree.Nodes(0)
        ' Selecting the first root lists all three again.
        Assert.Equal(3, Rows(f).Count)

        ' a message that comes after the list of one sender was shown takes an index of its own
        tree.SelectedNode = Node(f, "Users", "BOB")
        Dim bob As NetSocketClass = OtherUser("BOB", "bobpw", New List(Of ALERT_MSG))
        bob.SendPopupMsg(bob.m_SessionID, "ANN", "subject 3", "text 3", 0)
        Assert.True(PumpUntil(Function() Rows(f).Count = 3))
        ' Four distinct indexes mean the new message did not reuse 0, 1 or 2.
        Assert.Equal(4, db.GetAllMessages().Select(Function(m) m.MIndex).Distinct().Count())
        ' a row whose blob holds no message does not cost the rows before it
        db.AddMsg(New ALERT_MSG_DB With {.Obj = "no message", .Status = "READ", .MIndex = 9, .FromName = "BOB", .MDate = Now})
        ' The row whose Obj is only a string loads with no message, and the four rows before it
        ' still load.
        Assert.Equal(4, db.GetAllMessages().Count(Function(m) m.Obj IsNot Nothing))
    End Sub

    <Fact>
    Public Sub RestartingTheSessionAtOnceKeepsTheNewLink()
        Dim got As New List(Of ALERT_MSG)
        Dim c As NetSocketClass = OtherUser("ANN", "annpw", got)
        Dim errors As New List(Of String)
        ' Any socket error raised during the restarts fails the test.
        AddHandler c.SockError, Sub(text As String, index As Integer) errors.Add(text)
        ' as the messenger restarts it: the read that Close completes must leave the new link alone
        For i = 1 To 20
            c.DisConnect()
            ' Twenty quick logouts and logins on the same NetSocketClass object.
            Assert.True(c.Connect("ANN", "annpw", "localhost", m_Server.ListenPort))
        Next
        ' the last link is logged in: a message to ANN comes back on it, after what the listener sends of
        ' 21 logins and 20 logouts, one message a pass
        c.SendPopupMsg(c.m_SessionID, "ANN", "After restarts", "Hello", 0)
        ' The second argument is passed to PumpUntil, 60 here, as this reply comes after 41 login
        ' and logout notices.
        Assert.True(PumpUntil(Function() Find(got, Function(m) m.Str2 = "After restarts") IsNot Nothing, 60))
        Assert.Empty(errors)
        ' m_Status is an Integer, so the enum is converted before comparing.
        Assert.Equal(CInt(eSocketStatus.Connected), c.m_Status)
    End Sub

    <Fact>
    Public Sub MessageWhoseBodyComesInSeveralReadsArrivesWhole()
        ' Port 0 lets the system choose a free port, read back from LocalEndpoint.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim got As New List(Of ALERT_MSG)
        Dim c As New NetSocketClass
        m_Clients.Add(c)
        AddHandler c.SockRcvMsg, Sub(ByRef obj As Object, ByRef index As Integer)
                                     SyncLock got
                                         got.Add(CType(obj, ALERT_MSG))
                                     End SyncLock
                                 End Sub
        Assert.True(c.Connect("ANN", "annpw", "localhost", CType(listener.LocalEndpoint, Net.IPEndPoint).Port))
        ' A bare socket stands in for the dispatcher, so the test decides how the bytes are split.
        Using peer As Net.Sockets.Socket = listener.AcceptSocket()
            For Each word In {"first", "second"}
                Dim body As New MemoryStream
                ' a body of over 6000 bytes, which the 4-digit length header still frames
                Call New Runtime.Serialization.Formatters.Binary.BinaryFormatter().Serialize(body, New ALERT_MSG With {.DataObj = word, .Str2 = word, .Str1 = New String("x"c, 6000)})
                ' The length is written as decimal text padded with NULs to four characters, so a
                ' 300-byte body sends "300" plus one NUL; PadRight never shortens, so this stays
                ' four bytes only for lengths under 10000.
                Dim header() As Byte = System.Text.Encoding.UTF8.GetBytes(body.Length.ToString().PadRight(4, Chr(0)))
                peer.Send(header)
                ' The first 100 bytes go alone, and the pause before the rest makes the client
                ' read the body in more than one piece.
                peer.Send(body.ToArray(), 0, 100, Net.Sockets.SocketFlags.None)
                Thread.Sleep(200)
                peer.Send(body.ToArray(), 100, CInt(body.Length) - 100, Net.Sockets.SocketFlags.None)
            Next
            Assert.True(PumpUntil(Function() Find(got, Function(m) m.Str2 = "second") IsNot Nothing))
            Assert.Equal({"first", "second"}, {CStr(Find(got, Function(m) m.Str2 = "first").DataObj), CStr(Find(got, Function(m) m.Str2 = "second").DataObj)})
            ' a link that can no longer send is closed, not left as connected
            c.MySock.Shutdown(Net.Sockets.SocketShutdown.Send)
            c.SendData("lost")
            Assert.Equal(CInt(eSocketStatus.SocketClosed), c.m_Status)
        End Using
        listener.Stop()
    End Sub

    <Fact>
    Public Sub AlertClassRaisesFileAndSystemAlerts()
        ' The map sends Application category, e_Info alerts to ANN.
        m_Server.Remote.AddErrorsMap(New ERRORMAP_INFO With {.Name = "DiskFull", .Description = "", .Category = CAT_CODE.Application, .ErrorCode = ERROR_CODE.e_Info, .NotifyList = "U-ANN"})
        Dim f As Form1 = LogIn("ANN", "annpw")
        Dim app As New ALERTClass("localhost", m_Server.ListenPort)
        Try
            ' A file alert carries no user and reaches ANN through the error map; its row's
            ' subject is Str1 and Str2 joined by " / ".
            app.SendAlertMessage(New FILE_ALERT_MSG With {.Category = CAT_CODE.Application, .ErrorCode = ERROR_CODE.e_Info, .Str1 = "disk", .Str2 = "full", .Msg = "disk is full", .FileName = ""})
            ' A system alert names its user itself, and its Subject becomes the row's subject.
            app.SendAlertMessage(New SYSTEM_ALERT_MSG With {.ToUser = "U-ANN", .ErrorCode = ERROR_CODE.e_Info, .Subject = "Backup", .Msg = "backup done"})
            Assert.True(PumpUntil(Function() Rows(f).Count = 2))
            Assert.Equal({"Backup", "disk / full"}, Rows(f).Select(Function(r) r.SubItems(2).Text).OrderBy(Function(s) s))
            ' both are kept in the history, though an application's session has no name
            Dim db As New DBAccess
            db.SetDataBaseName("ANN", "AlertPopup.mdb")
            ' The text is in DataObj's Msg, and the two are sorted before comparing.
            Assert.Equal({"backup done", "disk is full"}, db.GetAllMessages().Select(Function(m) CStr(CType(m.Obj, ALERT_MSG).DataObj.Msg)).OrderBy(Function(s) s))
            Assert.Empty(m_Boxes)
        Finally
            ' Finally stops the alert class even when an assert fails.
            app.StopIt()
        End Try
    End Sub
End Class

