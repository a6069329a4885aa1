Imports System.IO
Imports System.Reflection
Imports EVRELIO.ClientIntf
Imports EVRELIO.DataBase
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks
Imports SocketSupport
Imports Xunit

''' <summary>
''' The admin jobs of 005 as 001 and 007 join them: AlertRemoteClass logs in to an in-process
''' dispatcher on 127.0.0.1 and a UserTabPage hosted in a Form works on its AlertDBRemote. Modal
''' dialogs are driven from a Windows Forms timer while the handler that opened them waits.
''' </summary>
Public Class ClientIntfTests
    Implements IDisposable

    ''' <summary>
    ''' Set up fresh for each test by the constructor and released in Dispose, so no test sees
    ''' another's server, connection or form.
    ''' </summary>
    Private m_Server As TestServer
    Private m_Remote As AlertRemoteClass
    Private m_Form As Form
    Private m_Tab As UserTabPage

    ''' <summary>
    ''' Failures inside a driven dialog; the dialog is closed so the test goes on to report them.
    ''' </summary>
    Private Shared s_Errors As New List(Of Exception)

    ''' <summary>
    ''' Each test gets its own in-process server, and a connection logged in as SERVICEMONITOR with
    ''' an empty password that the helpers and OpenManager use.
    ''' </summary>
    Public Sub New()
        m_Server = New TestServer()
        m_Remote = Connect("SERVICEMONITOR", "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The form is Nothing when a test never called OpenManager.
        If Not m_Form Is Nothing Then m_Form.Dispose()
        m_Remote.Stopit()
        m_Server.Dispose()
        ' Copied and cleared before the throw, so the next test starts with an empty list even
        ' when this one fails. Only the first collected error is rethrown.
        Dim errors As Exception() = s_Errors.ToArray()
        s_Errors.Clear()
        If errors.Length > 0 Then Throw errors(0)
    End Sub

#Region "Helpers"
    Private Function Connect(ByVal user As String, ByVal pass As String) As AlertRemoteClass
        Dim r As New AlertRemoteClass
        ' The port must be set before Connect, which uses it to reach the test server.
        r.m_Port = m_Server.RemotePort
        r.Connect("127.0.0.1", user, pass)
        Return r
    End Function

    ''' <summary>
    ''' The service monitor's Manager tab: SERVICEMONITOR login, session messages to the tab.
    ''' </summary>
    Private Sub OpenManager()
        ' Fails with the connection's last error as the message, so a failed login shows why.
        Assert.True(m_Remote.m_DataBaseOK, m_Remote.m_LastError)
        m_Remote.WantAck = True
        ' Session messages reach the tab only through ReadIt; the tab is created on the next line,
        ' before any message is handled.
        AddHandler m_Remote.readmsg, AddressOf ReadIt
        m_Tab = New UserTabPage(m_Remote.m_DBIndex, m_Remote.DBObj)
        m_Tab.Dock = DockStyle.Fill
        m_Form = New Form
        m_Form.Controls.Add(m_Tab)
        ' Show and DoEvents let the form and tab create their controls, so the tree and panels
        ' exist before the tests search them.
        m_Form.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The parameters are ByRef to match the readmsg event's signature. Only session messages are
    ''' passed on to the tab.
    ''' </summary>
    Private Sub ReadIt(ByRef dir As Byte, ByRef obj As Object)
        Dim msg As ALERT_MSG = obj
        If msg.Msg_Type = HDR_TP.SESSION_TP Then m_Tab.UpdateSessionInfo(msg)
    End Sub

    Private Function Db() As AlertDBRemote
        Return m_Remote.DBObj
    End Function

    Private Shared Function Find(Of T As Control)(ByVal root As Control, ByVal name As String) As T
        ' Searches all nested children and takes the first match; a missing name throws
        ' IndexOutOfRangeException rather than returning Nothing.
        Return CType(root.Controls.Find(name, True)(0), T)
    End Function

    Private Shared Sub Raise(ByVal target As Object, ByVal method As String, ByVal e As EventArgs)
        ' Calls the control's protected On… method by reflection, as real input would raise it. A
        ' method name that is not found makes GetMethod return Nothing, and Invoke then fails with
        ' NullReferenceException.
        target.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(target, New Object() {e})
    End Sub

    ''' <summary>
    ''' Runs act on the next shown form of type T once ready holds; the caller then opens it modally.
    ''' </summary>
    Private Shared Sub OnDialog(Of T As Form)(ByVal act As Action(Of T), Optional ByVal ready As Func(Of T, Boolean) = Nothing)
        ' A Windows Forms timer ticks on the UI thread, so the check runs inside the message loop
        ' of whatever modal dialog is open at the time.
        Dim tm As New Timer
        tm.Interval = 50
        ' The dialog must be visible, and ready must hold if given, before act runs.
        AddHandler tm.Tick, Sub()
                                For Each f As Form In Application.OpenForms
                                    If TypeOf f Is T AndAlso f.Visible AndAlso (ready Is Nothing OrElse ready(CType(f, T))) Then
                                        ' Disposed before act runs, so the timer acts once even if
                                        ' act opens further dialogs that keep the message loop
                                        ' turning.
                                        tm.Dispose()
                                        Try
                                            act(CType(f, T))
                                        Catch ex As Exception
                                            ' The form is closed after a failure so its modal
                                            ' ShowDialog returns and the test does not hang;
                                            ' Dispose rethrows the error afterwards.
                                            s_Errors.Add(ex)
                                            f.Close()
                                        End Try
                                        Return
                                    End If
                                Next
                            End Sub
        tm.Start()
    End Sub

    ''' <summary>
    ''' Answers the next message box; gives back its caption.
    ''' </summary>
    Private Shared Function Answer(ByVal result As DialogResult) As Func(Of String)
        Dim caption As String = Nothing
        Dim tm As New Timer
        tm.Interval = 50
        AddHandler tm.Tick, Sub()
                                For Each f As Form In Application.OpenForms
                                    ' Matches by type name because the message box form is found
                                    ' only among the open forms, not as a type the test can name.
                                    If f.GetType().Name.Contains("MessageBox") AndAlso f.Visible Then
                                        tm.Dispose()
                                        caption = f.Text
                                        ' Setting DialogResult on a modal form closes it, with
                                        ' that result as the box's answer.
                                        f.DialogResult = result
                                        Return
                                    End If
                                Next
                            End Sub
        tm.Start()
        ' The caption is read when the returned function is called; it is Nothing if no message
        ' box appeared before then.
        Return Function() caption
    End Function

    Private Function Tree() As TreeView
        Return Find(Of TreeView)(m_Tab, "TreeView1")
    End Function

    ''' <summary>
    ''' Looks only one level below the matching root. A missing root or child gives Nothing, which
    ''' the tests use to check that a node has gone.
    ''' </summary>
    Private Function Node(ByVal root As String, Optional ByVal child As String = Nothing) As TreeNode
        For Each r As TreeNode In Tree().Nodes
            If r.Text = root Then
                If child Is Nothing Then Return r
                For Each c As TreeNode In r.Nodes
                    If c.Text = child Then Return c
                Next
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Selects the node and clicks the context menu item, as the tree's right click does.
    ''' </summary>
    Private Sub ClickMenu(ByVal n As TreeNode, ByVal item As String)
        Tree().SelectedNode = n
        ' Raising Popup first lets the menu's handler prepare its items for the selected node, as
        ' a real right click would, before the item is clicked.
        Raise(Tree().ContextMenu, "OnPopup", EventArgs.Empty)
        For Each m As MenuItem In Tree().ContextMenu.MenuItems
            ' Every item whose text matches is clicked; an item that is not found is silently
            ' skipped.
            If m.Text = item Then m.PerformClick()
        Next
    End Sub

    Private Function Panel2() As Control
        Return Find(Of Panel)(m_Tab, "Panel2")
    End Function

    ''' <summary>
    ''' Joins the item texts in display order, for example "al,bob,tester", so one assertion checks
    ''' both the contents and the sort.
    ''' </summary>
    Private Shared Function Texts(ByVal lv As ListView) As String
        Dim s As New List(Of String)
        For Each it As ListViewItem In lv.Items
            s.Add(it.Text)
        Next
        Return String.Join(",", s)
    End Function

    Private Shared Sub SelectOnly(ByVal lv As ListView, ByVal text As String)
        For Each it As ListViewItem In lv.Items
            ' Items that do not match are deselected too, so nothing selected earlier stays
            ' selected.
            it.Selected = (it.Text = text)
        Next
    End Sub

    Private Function AddUser(ByVal name As String, ByVal groupIndex As Integer, Optional ByVal via As AlertRemoteClass = Nothing) As USER_INFO
        Dim u As New USER_INFO
        u.LogonName = name
        u.FirstName = "F" & name
        u.LastName = "L" & name
        u.Description = "D" & name
        u.Email_Address = ""
        u.Text_Address = ""
        u.AlternativeUser = ""
        u.Popup_Send = True
        u.Popup_Level = 7
        ' A negative index, as the tests pass -1, leaves the user in no group.
        If groupIndex >= 0 Then u.Groups(groupIndex) = 1
        ' Goes through the via connection when one is given, so a change can come from another
        ' session; the test expects the add to return 1.
        Assert.Equal(1, If(via, m_Remote).DBObj.AddUser(u))
        Return u
    End Function

    ''' <summary>
    ''' Popups stored for a user who is not on line.
    ''' </summary>
    Private Function Waiting(ByVal name As String) As Integer
        ' Counts the user's messages that still have status MSG_NEW; a Nothing result counts as 0.
        Dim msgs As ALERT_MESSAGE_DB() = Db.GetAlertMessages(STATUS_DB.MSG_NEW, name)
        Return If(msgs Is Nothing, 0, msgs.Length)
    End Function

    Private Sub AddGroup(ByVal name As String, ByVal index As Integer)
        Dim g As New GROUP_INFO
        g.Name = name
        g.Index = index
        ' The description is "D" plus the name, for example "DOPS", which
        ' DuplicateUserAndGroupNamesAreRefused checks to show the stored group was left alone.
        g.Description = "D" & name
        Db.AddGroup(g)
    End Sub
#End Region

    <Fact>
    Public Sub ManagerListsSortsAndShowsDetails()
        AddGroup("OPS", 3)
        AddUser("bob", 3)
        AddUser("al", -1)
        Dim map As New ERRORMAP_INFO With {.Name = "DISK", .Description = "disk full", .Category = 0, .ErrorCode = 1, .NotifyList = "U-bob"}
        Db.AddErrorsMap(map)
        ' The data is added before the tab opens, so these checks test the tree as first built.
        OpenManager()
        Assert.NotNull(Node("Users", "bob"))
        Assert.NotNull(Node("Groups", "OPS"))
        Assert.NotNull(Node("Error Map", "DISK"))

        Tree().SelectedNode = Node("Users")
        Dim lv As ListView = CType(Panel2().Controls(0), ListView)
        ' Three rows: bob, al and tester, the one user this test did not add.
        Assert.Equal(3, lv.Items.Count)
        Raise(lv, "OnColumnClick", New ColumnClickEventArgs(0))
        ' The test expects ascending order after two clicks on column 0 and descending after a
        ' third; it does not check the order after only one click.
        Raise(lv, "OnColumnClick", New ColumnClickEventArgs(0))
        Assert.Equal("al,bob,tester", Texts(lv))
        Raise(lv, "OnColumnClick", New ColumnClickEventArgs(0))
        Assert.Equal("tester,bob,al", Texts(lv))
        ' After the descending sort the first row is tester.
        Assert.Equal("X", lv.Items(0).SubItems(6).Text)

        Tree().SelectedNode = Node("Groups")
        Assert.Equal("OPS", Texts(CType(Panel2().Controls(0), ListView)))
        Tree().SelectedNode = Node("Error Map")
        ' The map's category 0 is expected to show as "User Profile".
        Assert.Equal("User Profile", CType(Panel2().Controls(0), ListView).Items(0).SubItems(2).Text)

        Tree().SelectedNode = Node("Users", "bob")
        Dim user As UserInfoDisp = CType(Panel2().Controls(0), UserInfoDisp)
        Dim rows As ListView = Find(Of ListView)(user, "UserList")
        Assert.Equal("Fbob", rows.Items(1).SubItems(1).Text)
        Assert.Equal("OPS", rows.Items(4).SubItems(1).Text)
        Tree().SelectedNode = Node("Groups", "OPS")
        Assert.Equal("bob", Texts(Find(Of ListView)(Panel2(), "GroupsList")))
        Tree().SelectedNode = Node("Error Map", "DISK")
        Assert.Equal("U-bob", Find(Of Label)(Panel2(), "Label6").Text)
    End Sub

    <Fact>
    Public Sub UserIsAddedEditedAndDeletedWithHoursAndGroups()
        OpenManager()
        AddGroup("OPS", 2)
        Tree().SelectedNode = Node("Groups")
        ' Set up before ClickMenu, because the menu click opens the dialog modally and does not
        ' return until the dialog closes; the timer acts on it in the meantime.
        OnDialog(Of UserPropertyDlg)(
            Sub(dlg)
                Find(Of TextBox)(dlg, "TxtLogonName").Text = "carol"
                Find(Of TextBox)(dlg, "TxtFirstName").Text = "Carol"
                Find(Of TextBox)(dlg, "TxtPassword").Text = "secret"
                Find(Of CheckBox)(dlg, "ChkPopupSend").Checked = True
                Find(Of CheckedListBox)(dlg, "LstPopupLevel").SetItemChecked(2, True)
                Find(Of CheckedListBox)(dlg, "LstGroups").SetItemChecked(0, True)
                ' The nested timer is handled inside the property dialog's own modal loop when
                ' BtnPopupTime opens the DayTime form.
                OnDialog(Of DayTime)(
                    Sub(hours)
                        Dim cell As Label = Find(Of Label)(hours, "Lts205")
                        Raise(cell, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
                        Raise(cell, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0))
                        Find(Of Button)(hours, "ptSubmit").PerformClick()
                    End Sub, Function(hours) hours.Controls.Find("Lts205", True).Length > 0)
                Find(Of Button)(dlg, "BtnPopupTime").PerformClick()
                Find(Of Button)(dlg, "BtnSave").PerformClick()
            End Sub)
        ClickMenu(Node("Users"), "Add")
        Dim u As USER_INFO = Db.GetUser("carol")
        ' The logon name is stored in upper case, yet GetUser("carol") still finds it.
        Assert.Equal("CAROL", u.LogonName)
        Assert.Equal("Carol", u.FirstName)
        Assert.True(u.Popup_Send)
        ' The test expects a level of 4 after checking item 2 in the dialog.
        Assert.Equal(4, CInt(u.Popup_Level))
        Assert.Equal(1, u.Groups(2))
        ' Index 5 + 2 * 24 = 53 is set by the clicked cell; index 54 next to it stays 0, so only
        ' one slot is set.
        Assert.Equal(1, u.Popup_Time(5 + 2 * 24))
        Assert.Equal(0, u.Popup_Time(6 + 2 * 24))
        Assert.NotNull(Node("Users", "CAROL"))
        ' Logging in with the password typed into the dialog shows it was stored.
        Dim login As AlertRemoteClass = Connect("carol", "secret")
        Assert.True(login.m_DataBaseOK)
        login.Stopit()

        OnDialog(Of UserPropertyDlg)(
            Sub(dlg)
                Assert.Equal("Carol", Find(Of TextBox)(dlg, "TxtFirstName").Text)
                Find(Of TextBox)(dlg, "TxtLastName").Text = "Jones"
                Find(Of CheckedListBox)(dlg, "LstGroups").SetItemChecked(0, False)
                Find(Of Button)(dlg, "BtnSave").PerformClick()
            End Sub)
        ClickMenu(Node("Users", "CAROL"), "Modify")
        u = Db.GetUser("carol")
        Assert.Equal("Jones", u.LastName)
        Assert.Equal(0, u.Groups(2))
        ' Modifying the user keeps the popup times set when it was added.
        Assert.Equal(1, u.Popup_Time(5 + 2 * 24))

        ' Started before the delete so the confirmation box is answered Yes.
        Answer(DialogResult.Yes)
        ClickMenu(Node("Users", "CAROL"), "Delete")
        Assert.Null(Db.GetUser("carol"))
        Assert.Null(Node("Users", "CAROL"))
    End Sub

    <Fact>
    Public Sub GroupIsAddedEditedGivenMembersAndDeleted()
        AddUser("bob", -1)
        OpenManager()
        OnDialog(Of GroupMtnDlg)(
            Sub(dlg)
                ' Typed in lower case and stored as "OPS", as the next lookup shows.
                Find(Of TextBox)(dlg, "TextBox1").Text = "ops"
                Find(Of TextBox)(dlg, "TextBox2").Text = "operators"
                Find(Of Button)(dlg, "Button2").PerformClick()
            End Sub)
        ClickMenu(Node("Groups"), "Add")
        Dim g As GROUP_INFO = Db.GetGroup("OPS")
        Assert.Equal("operators", g.Description)
        Assert.NotNull(Node("Groups", "OPS"))

        OnDialog(Of GroupMtnDlg)(
            Sub(dlg)
                Find(Of TextBox)(dlg, "TextBox2").Text = "night shift"
                Find(Of Button)(dlg, "Button2").PerformClick()
            End Sub)
        ClickMenu(Node("Groups", "OPS"), "Modify")
        Assert.Equal("night shift", Db.GetGroup("OPS").Description)

        OnDialog(Of GroupAddUsers)(
            Sub(dlg)
                SelectOnly(Find(Of ListView)(dlg, "GroupsList"), "bob")
                Find(Of Button)(dlg, "AddBtn").PerformClick()
                Find(Of Button)(dlg, "BtnSave").PerformClick()
                ' The dialog is closed here because saving does not close it, and ClickMenu would
                ' otherwise wait forever.
                dlg.Close()
            End Sub)
        ClickMenu(Node("Groups", "OPS"), "Add Users to Group")
        Assert.Equal(1, Db.GetUser("bob").Groups(g.Index))

        Answer(DialogResult.Yes)
        ClickMenu(Node("Groups", "OPS"), "Delete")
        Assert.Null(Db.GetGroup("OPS"))
        Assert.Null(Node("Groups", "OPS"))

        ' A group deleted elsewhere while the tree still lists it: the dialog opens empty.
        AddGroup("DAY", 4)
        Assert.True(PumpUntil(Function() Node("Groups", "DAY") IsNot Nothing))
        Tree().SelectedNode = Node("Groups", "DAY")
        Db.DelGroup("DAY")
        ' Answers the message box that the test expects before the dialog opens empty, then the
        ' dialog is closed at once.
        Answer(DialogResult.OK)
        OnDialog(Of GroupAddUsers)(Sub(dlg) dlg.Close())
        ClickMenu(Node("Groups", "DAY"), "Add Users to Group")
    End Sub

    <Fact>
    Public Sub ErrorMapIsAddedWithItsNotifyListEditedAndDeleted()
        AddUser("bob", -1)
        AddGroup("OPS-1", 0)
        For i As Integer = 1 To 50
            AddUser("u" & i, -1)
        Next
        OpenManager()
        ' The options are added after the tab opens; the error map dialog reads them when it is
        ' shown.
        Db.AddOption(New OPTION_INFO("CategoryType", "General", "0", ""))
        Db.AddOption(New OPTION_INFO("CategoryType", "Application", "1", ""))
        Db.AddOption(New OPTION_INFO("ErrorType", "DISK", "7", ""))
        OnDialog(Of ErrorMapDlg)(
            Sub(dlg)
                Find(Of TextBox)(dlg, "TxtName").Text = "FULL"
                Find(Of ComboBox)(dlg, "CmbCategory").SelectedItem = "Application"
                OnDialog(Of UserGroupSelectionDlg)(
                    Sub(sel)
                        Dim all As ListView = Find(Of ListView)(sel, "GroupsList")
                        Dim chosen As ListView = Find(Of ListView)(sel, "UsersList")
                        ' Add OPS-1, add bob, remove bob, then add bob again: the saved list is
                        ' "G-OPS-1,U-bob", group first and bob listed once.
                        SelectOnly(all, "OPS-1")
                        Find(Of Button)(sel, "AddBtn").PerformClick()
                        SelectOnly(all, "bob")
                        Find(Of Button)(sel, "AddBtn").PerformClick()
                        SelectOnly(chosen, "bob")
                        Find(Of Button)(sel, "DelBtn").PerformClick()
                        Find(Of Button)(sel, "AddBtn").PerformClick()
                        Find(Of Button)(sel, "SaveBtn").PerformClick()
                    End Sub)
                Find(Of Button)(dlg, "BtnNotifyList").PerformClick()
                Find(Of Button)(dlg, "BtnSave").PerformClick()
            End Sub)
        ClickMenu(Node("Error Map"), "Add")
        Dim map As ERRORMAP_INFO = Db.GetErrorsMap("FULL")
        Assert.Equal("G-OPS-1,U-bob", map.NotifyList)
        Assert.Equal(1, map.Category)
        ' 7 is the value of the only ErrorType option, DISK, which the dialog was left on.
        Assert.Equal(7, map.ErrorCode)
        Assert.NotNull(Node("Error Map", "FULL"))

        OnDialog(Of ErrorMapDlg)(
            Sub(dlg)
                Assert.Equal("Application", Find(Of ComboBox)(dlg, "CmbCategory").Text)
                Find(Of TextBox)(dlg, "TxtDescription").Text = "volume full"
                ' OPS-1 is listed already: adding it again leaves the list as it is.
                OnDialog(Of UserGroupSelectionDlg)(
                    Sub(sel)
                        SelectOnly(Find(Of ListView)(sel, "GroupsList"), "OPS-1")
                        Find(Of Button)(sel, "AddBtn").PerformClick()
                        Find(Of Button)(sel, "SaveBtn").PerformClick()
                    End Sub)
                Find(Of Button)(dlg, "BtnNotifyList").PerformClick()
                Find(Of Button)(dlg, "BtnSave").PerformClick()
            End Sub)
        ClickMenu(Node("Error Map", "FULL"), "Modify")
        map = Db.GetErrorsMap("FULL")
        Assert.Equal("volume full", map.Description)
        Assert.Equal("G-OPS-1,U-bob", map.NotifyList)

        Answer(DialogResult.Yes)
        ClickMenu(Node("Error Map", "FULL"), "Delete")
        Assert.Null(Db.GetErrorsMap("FULL"))
    End Sub

    <Fact>
    Public Sub MessageIsSentToAUserAndAGroup()
        AddGroup("OPS", 1)
        AddUser("bob", 1)
        ' A name that starts with the new option's number.
        Db.AddOption(New OPTION_INFO("CategoryType", "1ST SHIFT", "0", ""))
        OpenManager()
        OnDialog(Of SendMsgDlg)(
            Sub(dlg)
                ' The recipient defaults to the node the menu was opened on, with the "U-" user
                ' prefix.
                Assert.Equal("U-bob", Find(Of ComboBox)(dlg, "ComboBox5").Text)
                Find(Of TextBox)(dlg, "TextBox4").Text = "disk full"
                OnDialog(Of OptionsDlg)(
                    Sub(opt)
                        Find(Of TextBox)(opt, "TextBox1").Text = "pager"
                        Find(Of TextBox)(opt, "TextBox2").Text = "1"
                        Find(Of Button)(opt, "OK_Button").PerformClick()
                    End Sub)
                Find(Of Button)(dlg, "Button1").PerformClick()
                ' The option added through OptionsDlg is selected in upper case as "PAGER".
                Assert.Equal("PAGER", Find(Of ComboBox)(dlg, "ComboBox3").Text)
                Find(Of Button)(dlg, "Button2").PerformClick()
                Assert.Equal("Message Sent", Find(Of Label)(dlg, "StatusLabel").Text)
                dlg.Close()
            End Sub)
        ClickMenu(Node("Users", "bob"), "Send Message")
        Assert.Equal(2, Db.GetAllOptions("CategoryType").Length)
        Assert.Equal(3, Db.GetAllOptions("ErrorType").Length)
        ' bob is not logged on, so the sent popup is expected to be stored as a new message for
        ' him.
        Assert.True(PumpUntil(Function() Waiting("bob") = 1))

        OnDialog(Of SendMsgDlg)(
            Sub(dlg)
                ' The field is cleared before sending to the group; bob gets the message as a
                ' member of OPS, giving him two waiting messages.
                Find(Of TextBox)(dlg, "TextBox5").Text = ""
                Find(Of Button)(dlg, "Button2").PerformClick()
                dlg.Close()
            End Sub)
        ClickMenu(Node("Groups", "OPS"), "Send Message")
        Assert.True(PumpUntil(Function() Waiting("bob") = 2))
    End Sub

    <Fact>
    Public Sub OptionTableIsEditedThroughNOptionsDlg()
        OpenManager()
        ' Opened directly, not through the tab; its list's context menu items 0, 1 and 2 act as
        ' add, modify and delete in turn.
        Dim dlg As New NOptionsDlg(m_Remote.DBObj, "ErrorType")
        dlg.Show()
        Application.DoEvents()
        Dim menu As ContextMenu = Find(Of ListView)(dlg, "ListView1").ContextMenu
        OnDialog(Of OptionsDlg)(
            Sub(opt)
                Find(Of TextBox)(opt, "TextBox1").Text = "disk"
                Find(Of TextBox)(opt, "TextBox2").Text = "9"
                Find(Of Button)(opt, "OK_Button").PerformClick()
            End Sub)
        menu.MenuItems(0).PerformClick()
        ' The name "disk" is stored as "DISK".
        Assert.Equal("9", Db.GetOption("ErrorType", "DISK").Parm1)

        SelectOnly(Find(Of ListView)(dlg, "ListView1"), "DISK")
        OnDialog(Of OptionsDlg)(
            Sub(opt)
                Find(Of TextBox)(opt, "TextBox3").Text = "disk errors"
                Find(Of Button)(opt, "OK_Button").PerformClick()
            End Sub)
        menu.MenuItems(1).PerformClick()
        Assert.Equal("disk errors", Db.GetOption("ErrorType", "DISK").Description)

        Answer(DialogResult.Yes)
        menu.MenuItems(2).PerformClick()
        Assert.Null(Db.GetOption("ErrorType", "DISK"))
        Assert.Equal(0, Find(Of ListView)(dlg, "ListView1").Items.Count)
        dlg.Close()
    End Sub

    <Fact>
    Public Sub TreeFollowsSessionAndUserTableMessages()
        OpenManager()
        Dim other As AlertRemoteClass = Connect("SERVICEMONITOR", "")
        ' Added through a second session, so the tab learns of the change only from table
        ' messages.
        AddUser("dave", -1, other)
        Assert.True(PumpUntil(Function() Node("Users", "dave") IsNot Nothing))
        other.DBObj.DelUser("dave")
        Assert.True(PumpUntil(Function() Node("Users", "dave") Is Nothing))
        other.Stopit()

        Dim messenger As New NetSocketClass()
        Assert.True(messenger.Connect(m_Server.UserName, m_Server.Password, "127.0.0.1", m_Server.ListenPort))
        ' The tester's node image is expected to be 8 while a messenger client is connected and 9
        ' after it disconnects.
        Assert.True(PumpUntil(Function() Node("Users", m_Server.UserName).ImageIndex = 8))
        messenger.DisConnect()
        Assert.True(PumpUntil(Function() Node("Users", m_Server.UserName).ImageIndex = 9))
    End Sub

    <Fact>
    Public Sub ServiceOptionsAreEditedOverRemotingAndInTheConfigFile()
        OpenManager()
        OnDialog(Of Dlg_AlertOptions)(
            Sub(dlg)
                Assert.Equal(m_Server.RemotePort, CInt(Find(Of NumericUpDown)(dlg, "NumRemotePort").Value))
                Find(Of TextBox)(dlg, "TxtSMTPServer").Text = "mail.example.test"
                Find(Of Button)(dlg, "OK_Button").PerformClick()
            End Sub)
        ' The first form of the dialog edits the service options over the connection; the change
        ' is checked in the database.
        m_Remote.OptionsDialog(1).ShowDialog()
        Assert.True(PumpUntil(Function() Db.GetOptions().SMTPServer = "mail.example.test"))

        ' A unique temporary name, so no run reads another run's settings file.
        Dim name As String = Path.Combine(Path.GetTempPath(), "opt" & Guid.NewGuid().ToString("N"))
        OnDialog(Of Dlg_AlertOptions)(
            Sub(dlg)
                Find(Of NumericUpDown)(dlg, "NumListenPort").Value = 9100
                Find(Of CheckBox)(dlg, "ChkSMTPSecure").Checked = True
                Find(Of Button)(dlg, "OK_Button").PerformClick()
            End Sub)
        Assert.Equal(DialogResult.OK, New Dlg_AlertOptions(name).ShowDialog())
        Dim s As New MySettings
        s.load(name)
        ' Dlg_AlertOptions(name) saves to name plus ".XML"; the file is deleted before the asserts
        ' so it goes even when they fail.
        IO.File.Delete(name & ".XML")
        Assert.Equal(9100, s.ListenPort)
        Assert.True(s.SMTPSecure)
    End Sub

    <Fact>
    Public Sub MonitorReceivesTheServiceLogAndTracing()
        Dim monitor As AlertRemoteClass = m_Remote
        Dim lines As New List(Of String)
        AddHandler monitor.readmsg, Sub(ByRef dir As Byte, ByRef obj As Object)
                                        Dim msg As ALERT_MSG = obj
                                        If TypeOf msg.DataObj Is String Then lines.Add(msg.DataObj)
                                    End Sub
        monitor.TurnTracingON()
        ' String.Format renders the enum value as the service writes it in its tracing reply.
        Assert.True(PumpUntil(Function() lines.Exists(Function(l) l = String.Format("Tracing {0}", HDR_VAR.ON_VAR))))
        monitor.TurnTracingOFF()
        Assert.True(PumpUntil(Function() lines.Exists(Function(l) l = String.Format("Tracing {0}", HDR_VAR.OFF_VAR))))
    End Sub

    <Fact>
    Public Sub ConnectRefusesWrongPasswordAndUnknownUser()
        Dim u As USER_INFO = AddUser("erin", -1)
        ' An 11-byte array with "right" at its start and the remaining bytes zero.
        u.Password = New Byte(10) {}
        Text.Encoding.UTF8.GetBytes("right").CopyTo(u.Password, 0)
        Db.ModUser("erin", u)
        Dim r As New AlertRemoteClass
        r.m_Port = m_Server.RemotePort
        ' The same object is reused: a refused connect leaves m_DataBaseOK False, and a later
        ' connect with the right password still succeeds.
        Assert.Equal(RETURN_CODE.InvalidPassword, CType(r.Connect("127.0.0.1", "erin", "wrong"), RETURN_CODE))
        Assert.False(r.m_DataBaseOK)
        Assert.Equal(RETURN_CODE.InvalidUser, CType(r.Connect("127.0.0.1", "nobody", "x"), RETURN_CODE))
        Assert.Equal(RETURN_CODE.OK, CType(r.Connect("127.0.0.1", "erin", "right"), RETURN_CODE))
        r.Stopit()
    End Sub

    <Fact>
    Public Sub DuplicateUserAndGroupNamesAreRefused()
        AddUser("bob", -1)
        AddGroup("OPS", 0)
        OpenManager()
        Dim caption As Func(Of String) = Nothing
        OnDialog(Of UserPropertyDlg)(
            Sub(dlg)
                Find(Of TextBox)(dlg, "TxtLogonName").Text = "bob"
                Find(Of TextBox)(dlg, "TxtFirstName").Text = "Other"
                ' Started inside act, before the save click, because the error box opens modally
                ' from that click.
                caption = Answer(DialogResult.OK)
                Find(Of Button)(dlg, "BtnSave").PerformClick()
                ' A refused save leaves the dialog open, so the test closes it.
                Assert.True(dlg.Visible)
                dlg.Close()
            End Sub)
        ClickMenu(Node("Users"), "Add")
        Assert.Equal("Error", caption())
        Assert.Equal("Fbob", Db.GetUser("bob").FirstName)
        ' Only bob and tester remain; the refused user was not added.
        Assert.Equal(2, Db.GetAllUsers().Length)

        caption = Nothing
        OnDialog(Of GroupMtnDlg)(
            Sub(dlg)
                Find(Of TextBox)(dlg, "TextBox1").Text = "ops"
                Find(Of TextBox)(dlg, "TextBox2").Text = "other"
                caption = Answer(DialogResult.OK)
                Find(Of Button)(dlg, "Button2").PerformClick()
                Assert.True(dlg.Visible)
                dlg.Close()
            End Sub)
        ClickMenu(Node("Groups"), "Add")
        Assert.Equal("Error", caption())
        ' The description "DOPS" from AddGroup shows the stored group was not overwritten.
        Assert.Equal("DOPS", Db.GetGroup("OPS").Description)
        Assert.Equal(1, Db.GetAllGroups().Length)
    End Sub

End Class
