' Main window of a messaging client. It connects to a server through a socket client object, keeps
' a tree of users, groups and applications, and lists received messages that are stored in a
' per-user local database. Socket events enter through ProcessRecvMsg, which uses Invoke to run
' DisplayMsgOutput on the form's thread. DisplayMsgOutput sends session messages to the tree
' methods and message payloads to WriteMsgToWindow, which stores and lists them. Window layout and
' list sorting are restored from saved settings in the constructor and written back in Shutdown.
' The tree roots are created in Form1_Load, and the tree methods rely on that having run.
Option Explicit On 

Imports SocketSupport
Imports EVRELIO.Strucks
Imports OfficeMessengerVoice
Imports System
Imports System.Net.Sockets
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.threading.Thread

Public Class Form1

    ''' <summary>
    ''' Settings object loaded in the constructor. Connectproc replaces it wholesale when the login
    ''' dialog returns options, and Shutdown writes it back to the file name it carries in FName.
    ''' </summary>
    Dim MyOptions As MySettings
    ''' <summary>
    ''' Message store created in Form1_Load. SetDataBaseName must point it at a user's database
    ''' before any read or write. Most callers test it for Nothing, so they do nothing useful before
    ''' Form1_Load has run.
    ''' </summary>
    Dim m_DbObj As DBAccess
    ''' <summary>
    ''' True only while TreeView1_AfterSelect reloads the list. It lets WriteToWindow list stored
    ''' NEW messages again without opening a popup for each one.
    ''' </summary>
    Dim m_UpdateList As Boolean = False
    ''' <summary>
    ''' Set to True just before a user-requested disconnect, so ProcessSockError does not raise a
    ''' socket error box for the close it causes. It is reset to False when the user connects again.
    ''' </summary>
    Dim m_DisconnectBtn As Boolean = False
    ''' <summary>
    ''' Text of the selected tree node, used as a list filter. "Users" shows every message; any
    ''' other value makes WriteToWindow list only messages whose FromName equals it.
    ''' </summary>
    Dim m_DisplayTreeUser As String = "Users"

    ''' <summary>
    ''' Same signature as DisplayMsgOutput, so ProcessRecvMsg can hand that method to Invoke with a
    ''' two-element argument array.
    ''' </summary>
    Public Delegate Sub DisplayMsgDelegate(ByRef msg As ALERT_MSG, ByRef index As Integer)

    ''' <summary>
    ''' Root nodes built in Form1_Load. g_AppNode is Nothing whenever the application tree option is
    ''' off, so every method that touches it checks it first. The user and group roots are not
    ''' checked by most methods.
    ''' </summary>
    Public g_UserNode As TreeNode
    Public g_AppNode As TreeNode
    Public g_GroupNode As TreeNode

    ''' <summary>
    ''' Entry point. It runs the default instance of this form on a single-threaded apartment
    ''' thread, which Windows Forms needs for its controls and dialogs.
    ''' </summary>
    <STAThread()> _
    Shared Sub Main()
        Application.Run(My.Forms.Form1)
    End Sub

    ''' <summary>
    ''' Socket client. Its m_Status decides which actions are allowed throughout the form, and its
    ''' m_UserName and m_SessionID are used to keep the client's own session out of the tree.
    ''' </summary>
    Private WithEvents Cli As NetSocketClass


    ''' <summary>
    ''' Next MIndex to give a newly received message. GetMessagesFromDB sets it to one past the
    ''' MIndex of the last stored record it reads, so new messages continue the stored numbering.
    ''' </summary>
    Private m_MasterIndex As Integer = 0


    ''' <summary>
    ''' Restores layout from settings before the socket client exists, then creates the client and
    ''' wires its receive and error events last.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.SuspendLayout()

        ' The settings file name is the product name with ".Config" appended. When this returns
        ' Nothing, Form1_Load supplies default settings.
        MyOptions = MyPrivate.Load(Application.ProductName & ".Config")

        ' A saved size of 0 counts as no saved layout, and so does a window closed minimized,
        ' whose bounds lie off the screen. In that case the window keeps the designer size and
        ' the list sorts ascending with a fresh comparer.
        If (MyOptions.DesktopLoc.Width > 0 And MyOptions.Mode <> FormWindowState.Minimized) Then
            Me.SetDesktopBounds( _
                MyOptions.DesktopLoc.X, _
                MyOptions.DesktopLoc.Y, _
                MyOptions.DesktopLoc.Width, _
                MyOptions.DesktopLoc.Height)

            Me.SetDesktopLocation(MyOptions.DesktopLoc.X, MyOptions.DesktopLoc.Y)
            ' The saved Mode is the integer WindowState that Shutdown stored. Minimized cannot
            ' reach this line because the If above excludes it.
            Me.WindowState = MyOptions.Mode
            Splitter1.SplitPosition = MyOptions.sp1Pos
            Splitter2.SplitPosition = MyOptions.sp2Pos

            ' Widths are restored in the same column order Shutdown saved them, so the list must
            ' keep at least four columns.
            ListCtl.Columns(0).Width = MyOptions.col1w
            ListCtl.Columns(1).Width = MyOptions.col2w
            ListCtl.Columns(2).Width = MyOptions.col3w
            ListCtl.Columns(3).Width = MyOptions.col4w

            ' The sort order and a comparer for the saved column are restored together. A saved
            ' SortOrder.None sets the order but installs no comparer.
            ListCtl.Sorting = MyOptions.colSortMode

            Select Case MyOptions.colSortMode
                Case SortOrder.Ascending
                    Dim Sort1 As New ListViewItemAscComparer
                    Sort1.col = MyOptions.colSort
                    ListCtl.ListViewItemSorter = Sort1
                Case SortOrder.Descending
                    Dim Sort1 As New ListViewItemDesComparer
                    Sort1.col = MyOptions.colSort
                    ListCtl.ListViewItemSorter = Sort1
            End Select

        Else
            ListCtl.Sorting = SortOrder.Ascending
            ListCtl.ListViewItemSorter = New ListViewItemAscComparer
        End If
        Me.ResumeLayout(False)


        ' The client is created only after the layout work, so no socket event can reach the form
        ' before its controls are set up.
        Cli = New NetSocketClass
        AddHandler Cli.SockRcvMsg, AddressOf ProcessRecvMsg
        AddHandler Cli.SockError, AddressOf ProcessSockError
    End Sub

    ''' <summary>
    ''' Runs one connect attempt per tick. The timer is disabled first so a slow connect or a login
    ''' dialog cannot cause re-entry. With auto connect on and the socket closed, it connects and
    ''' shows the login dialog only when no address is saved. In every other case the toolbar button
    ''' is simply re-enabled.
    ''' </summary>
    Private Sub ConnectTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectTimer.Tick
        ConnectTimer.Enabled = False
        ToolButtonConnect.Enabled = False

        If (Not MyOptions Is Nothing) AndAlso (MyOptions.g_AutoConnect) Then
            If (Cli.m_Status = eSocketStatus.SocketClosed) Then
                Dim DispLogin As Boolean = False
                If MyOptions.g_Address = "" Then DispLogin = True
                ' Both outcomes re-enable the button. This overrides the disabled state that
                ' Connectproc leaves while the logon is pending.
                If (Connectproc(DispLogin) = False) Then
                    ToolButtonConnect.Enabled = True
                Else
                    ToolButtonConnect.Enabled = True
                End If
            Else
                ToolButtonConnect.Enabled = True
            End If
        Else
            ' When auto connect is off (or no settings exist), the timer keeps firing every 5
            ' seconds. A later change that turns auto connect on is then picked up on the next
            ' tick without restarting.
            ConnectTimer.Interval = 5000
            ConnectTimer.Enabled = True
            ToolButtonConnect.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Substitutes default settings when none were loaded, builds the tree roots, arms auto
    ''' connect, and lists the stored messages of the saved user. Forward and Reply stay hidden
    ''' until the server acknowledges a connection.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.ToolButtonFwd.Visible = False
        Me.ToolButtonReply.Visible = False

        If (MyOptions Is Nothing) Then
            MyOptions = New MySettings
            MyOptions.g_Username = ""
            MyOptions.g_Password = ""
            ' The port is kept as text, and Connectproc converts it with CInt when connecting.
            MyOptions.g_Port = CStr(9007)
            MyOptions.g_Address = "LocalHost"
        End If

        SysIcon.Visible = False

        ' Root texts are matched literally in TreeMenu_Popup, TreeView1_AfterSelect and
        ' m_DisplayTreeUser. Renaming a root changes which menus and list filters apply. Root
        ' nodes get no Tag.
        g_UserNode = TreeView1.Nodes.Add("Users")
        g_UserNode.ImageIndex = 0
        g_UserNode.SelectedImageIndex = 0
        g_GroupNode = TreeView1.Nodes.Add("Groups")
        g_GroupNode.ImageIndex = 1
        g_GroupNode.SelectedImageIndex = 1
        ' The Applications root exists only with the option on. MenuItem6_Click and Connectproc
        ' add or remove it the same way when the option changes.
        If MyOptions.g_ApplicationTree Then
            g_AppNode = TreeView1.Nodes.Add("Applications")
            g_AppNode.ImageIndex = 5
            g_AppNode.SelectedImageIndex = 5
        End If

        ' The timer starts with its designer interval, and its first tick makes the connection
        ' attempt.
        If (MyOptions.g_AutoConnect = True) Then
            StatusBar1.Text = "Auto Connect Enabled"
            ConnectTimer.Enabled = MyOptions.g_AutoConnect
        End If
        If (MyOptions.g_MimAtStartup = True) Then
            Me.WindowState = FormWindowState.Minimized
        End If

        ' Bounds are applied again here, after the constructor, but only when both the saved
        ' height and width are positive.
        If MyOptions.DesktopLoc.Height > 0 And MyOptions.DesktopLoc.Width > 0 Then
            Me.DesktopBounds = MyOptions.DesktopLoc
        End If

        m_DbObj = New DBAccess()

        ' Without a saved user name, no database is opened and the list stays empty until
        ' Connectproc sets one.
        If (MyOptions.g_Username <> "") Then
            m_DbObj.SetDataBaseName(MyOptions.g_Username, "AlertPopup.mdb")
            GetMessagesFromDB()
        End If

        TreeView1.ExpandAll()

    End Sub

    ''' <summary>
    ''' Handles a plain list of names. An existing user node is switched to image 3, an existing
    ''' group node is left as it is, and a name not found is added as disconnected. Example:
    ''' "U-alpha" with no alpha node adds a user node with image 2, and "G-sales" already present
    ''' changes nothing.
    ''' </summary>
    Public Sub PopulateUserTree(ByRef user As ArrayList)


        Dim UTYPE As USER_TYPE
        Dim obj As Object
        For Each obj In user
            Dim X As Integer
            Dim UserString As String = CType(obj, String)
            If Not UserString Is Nothing Then
                Dim FoundFlag As Boolean = False
                ' Entries are "U-name" or "G-name". The name is all after the first hyphen, so
                ' "U-ann-lee" yields "ann-lee", and an entry with no hyphen makes parts(1) throw.
                Dim parts() As String = UserString.Split(New Char() {"-"c}, 2)

                If (parts(0) = "U") Then
                    UTYPE = USER_TYPE.IS_USER
                    For X = 0 To g_UserNode.Nodes.Count - 1
                        If (g_UserNode.Nodes.Item(X).Text = parts(1)) Then
                            g_UserNode.Nodes.Item(X).ImageIndex = 3
                            g_UserNode.Nodes.Item(X).SelectedImageIndex = 3
                            FoundFlag = True
                            Exit For
                        End If
                    Next
                ElseIf (parts(0) = "G") Then
                    UTYPE = USER_TYPE.IS_GROUP
                    For X = 0 To g_GroupNode.Nodes.Count - 1
                        If (g_GroupNode.Nodes.Item(X).Text = parts(1)) Then
                            FoundFlag = True
                            Exit For
                        End If
                    Next

                End If

                ' Only the login name is compared to exclude the client itself, unlike the
                ' session-list overload, which also compares the session index.
                If (FoundFlag = False) AndAlso (parts(1) <> Cli.m_UserName) Then
                    Dim uInfo As New UserInfo
                    uInfo.Name = parts(1)
                    uInfo.Status = USTATUS.Disconnected
                    uInfo.Type = UTYPE
                    AddTreeUser(uInfo)
                End If
            End If
        Next
        TreeView1.ExpandAll()
    End Sub
    ''' <summary>
    ''' Handles a full session list. Socket sessions are matched under Users and remoting sessions
    ''' under Applications, and matches switch to image 3. When the Applications root is absent,
    ''' remoting entries count as found and are dropped. After the tree is built, MESSAGE_SYNC_VAR
    ''' is sent to the server.
    ''' </summary>
    Public Sub PopulateUserTree(ByRef user() As UserSessionInfo)
        Dim uinfo As UserSessionInfo
        Dim X As Integer
        For Each uinfo In user
            If Not uinfo Is Nothing Then
                Dim FoundFlag As Boolean = False
                If (uinfo.From_ID = HDR_ID.IS_SOCKET) Then
                    For X = 0 To g_UserNode.Nodes.Count - 1
                        If (g_UserNode.Nodes.Item(X).Text = uinfo.Name) Then
                            g_UserNode.Nodes.Item(X).ImageIndex = 3
                            g_UserNode.Nodes.Item(X).SelectedImageIndex = 3
                            FoundFlag = True
                            Exit For
                        End If
                    Next
                ElseIf (uinfo.From_ID = HDR_ID.IS_REMOTTING) Then
                    If g_AppNode Is Nothing Then
                        FoundFlag = True
                    Else
                        For X = 0 To g_AppNode.Nodes.Count - 1
                            If (g_AppNode.Nodes.Item(X).Text = uinfo.Name) Then
                                g_AppNode.Nodes.Item(X).ImageIndex = 3
                                g_AppNode.Nodes.Item(X).SelectedImageIndex = 3
                                FoundFlag = True
                                Exit For
                            End If
                        Next
                    End If
                End If
                If (FoundFlag = False) Then
                    ' The client's own entry is skipped only when both the name and the session
                    ' index match, so the same login on another session still appears in the tree.
                    If (uinfo.Name = Cli.m_UserName) And (uinfo.Index = Cli.m_SessionID) Then
                    Else
                        Dim uInfo2 As New UserInfo
                        uInfo2.Name = uinfo.Name
                        ' The session status is carried over, so AddTreeUser chooses image 3 for
                        ' Connected or 4 for IN_USE.
                        uInfo2.Status = uinfo.Status
                        If uinfo.From_ID = HDR_ID.IS_SOCKET Then
                            uInfo2.Type = USER_TYPE.IS_USER
                        Else
                            uInfo2.Type = USER_TYPE.IS_APPLICATION
                        End If
                        AddTreeUser(uInfo2)
                    End If
                End If
            End If
        Next
        TreeView1.ExpandAll()
        Cli.SendMessage(HDR_TP.SESSION_TP, HDR_VAR.MESSAGE_SYNC_VAR)
    End Sub

    ''' <summary>
    ''' Image mapping: 2 by default, 3 for Connected, 4 for IN_USE, and 1 for every group whatever
    ''' its status. The UserInfo goes into Tag, which the send, reply and forward dialogs read back.
    ''' An application entry is dropped when the Applications root is absent, and an unknown Type
    ''' adds nothing.
    ''' </summary>
    Public Sub AddTreeUser(ByRef uInfo As UserInfo)
        Dim Newnode As New TreeNode
        Newnode.Tag = uInfo
        Newnode.Text = uInfo.Name
        Newnode.ImageIndex = 2
        Newnode.SelectedImageIndex = 2

        If uInfo.Status = USTATUS.Connected Then
            Newnode.ImageIndex = 3
            Newnode.SelectedImageIndex = 3
        ElseIf uInfo.Status = USTATUS.IN_USE Then
            Newnode.ImageIndex = 4
            Newnode.SelectedImageIndex = 4
        End If

        If (uInfo.Type = USER_TYPE.IS_APPLICATION) Then
            If (Not g_AppNode Is Nothing) Then
                g_AppNode.Nodes.Add(Newnode)
            End If
        ElseIf (uInfo.Type = USER_TYPE.IS_USER) Then
            g_UserNode.Nodes.Add(Newnode)
        ElseIf (uInfo.Type = USER_TYPE.IS_GROUP) Then
            Newnode.ImageIndex = 1
            Newnode.SelectedImageIndex = 1
            g_GroupNode.Nodes.Add(Newnode)
        End If

    End Sub

    ''' <summary>
    ''' Removes the first node whose text matches, under the root chosen by From_ID. Exit For right
    ''' after Remove stops the loop before it indexes past the shrunken collection.
    ''' </summary>
    Public Sub DelTreeUser(ByRef uInfo As UserSessionInfo)
        Dim X As Integer
        If (uInfo.From_ID = HDR_ID.IS_SOCKET) Then
            For X = 0 To g_UserNode.Nodes.Count - 1
                If (g_UserNode.Nodes.Item(X).Text = uInfo.Name) Then
                    g_UserNode.Nodes.Remove(g_UserNode.Nodes.Item(X))
                    Exit For
                End If
            Next
        ElseIf (uInfo.From_ID = HDR_ID.IS_REMOTTING) Then
            If g_AppNode IsNot Nothing Then
                For X = 0 To g_AppNode.Nodes.Count - 1
                    If (g_AppNode.Nodes.Item(X).Text = uInfo.Name) Then
                        g_AppNode.Nodes.Remove(g_AppNode.Nodes.Item(X))
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Keeps the node and sets image 4 on every node whose text matches, not just the first one.
    ''' Other From_ID values change nothing.
    ''' </summary>
    Public Sub DisconnectTreeUser(ByRef uInfo As UserSessionInfo)
        Dim X As Integer
        If (uInfo.From_ID = HDR_ID.IS_SOCKET) Then

            For X = 0 To g_UserNode.Nodes.Count - 1
                If (g_UserNode.Nodes.Item(X).Text = uInfo.Name) Then
                    g_UserNode.Nodes.Item(X).ImageIndex = 4
                    g_UserNode.Nodes.Item(X).SelectedImageIndex = 4
                End If
            Next
        ElseIf (uInfo.From_ID = HDR_ID.IS_REMOTTING) Then

            If g_AppNode IsNot Nothing Then
                For X = 0 To g_AppNode.Nodes.Count - 1
                    If (g_AppNode.Nodes.Item(X).Text = uInfo.Name) Then
                        g_AppNode.Nodes.Item(X).ImageIndex = 4
                        g_AppNode.Nodes.Item(X).SelectedImageIndex = 4
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Ensures the sender of a stored message has a tree node. Remoting and dispatch sources are
    ''' looked up under Applications, and socket sources under Users. The lookup uses the message's
    ''' Src_ID, while the type of a new node comes from the record's FromID.
    ''' </summary>
    Public Sub AddUserToList(ByVal DBmsg As ALERT_MSG_DB)
        Dim FoundFlag As Boolean = False
        Dim msg As ALERT_MSG = DBmsg.Obj
        Dim X As Integer

        ' With no Applications root, application senders are treated as found and are never added.
        If (msg.Src_ID = HDR_ID.IS_REMOTTING) Or (msg.Src_ID = HDR_ID.IS_DISPATCH) Then
            If g_AppNode Is Nothing Then FoundFlag = True
            If FoundFlag = False Then
                For X = 0 To g_AppNode.Nodes.Count - 1
                    If (g_AppNode.Nodes.Item(X).Text = DBmsg.FromName) Then
                        FoundFlag = True
                        Exit For
                    End If
                Next
            End If
        ElseIf (msg.Src_ID = HDR_ID.IS_SOCKET) Then
            For X = 0 To g_UserNode.Nodes.Count - 1
                If (g_UserNode.Nodes.Item(X).Text = DBmsg.FromName) Then
                    FoundFlag = True
                    Exit For
                End If
            Next
        End If

        ' Excludes the client's own sender name by comparing with the configured user name in the
        ' settings, not with Cli.m_UserName.
        If (DBmsg.FromName <> MyOptions.g_Username) AndAlso (FoundFlag = False) Then
            Dim uInfo As New UserInfo
            uInfo.Name = DBmsg.FromName
            uInfo.Status = USTATUS.Disconnected
            If DBmsg.FromID = HDR_ID.IS_SOCKET Then
                uInfo.Type = USER_TYPE.IS_USER
            ElseIf DBmsg.FromID = HDR_ID.IS_REMOTTING Then
                uInfo.Type = USER_TYPE.IS_APPLICATION
            End If
            AddTreeUser(uInfo)
        End If

    End Sub

    ''' <summary>
    ''' Restores the window from the tray only when the tray option is on. Show comes before the
    ''' state change because the window was hidden by FakeClose.
    ''' </summary>
    Private Sub SysIcon_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SysIcon.DoubleClick
        If (MyOptions.g_IconInTaskBar) Then
            SysIcon.Visible = False
            Me.Show()
            ' a window minimized to the tray comes back restored
            If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
        End If

    End Sub
    ''' <summary>
    ''' Tray menu restore. It works like the double-click but leaves the tray icon visible.
    ''' </summary>
    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem4.Click
        If (MyOptions.g_IconInTaskBar) Then
            Me.Show()
            If Me.WindowState = FormWindowState.Minimized Then Me.WindowState = FormWindowState.Normal
        End If
    End Sub
    ''' <summary>
    ''' Tray menu exit. It saves the settings and ends the application through Shutdown.
    ''' </summary>
    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click
        Shutdown()
    End Sub
    ''' <summary>
    ''' Set once by Shutdown. It lets Form1_Closing allow the close instead of hiding to the tray.
    ''' </summary>
    Dim ExitNow As Boolean = False
    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Minimizing hides the window to the tray when the option is on.
        If (Me.WindowState = FormWindowState.Minimized) AndAlso (MyOptions.g_IconInTaskBar) Then
            ' The window stays in the Minimized state while hidden, and the restore handlers set
            ' it back to Normal.
            FakeClose()
        End If
    End Sub
    ''' <summary>
    ''' A close while minimized, or while the tray icon shows, always exits. Otherwise, with the
    ''' tray option on, the close is cancelled and the window hides; without the option the
    ''' application exits. Because Shutdown sets ExitNow first, the later check lets the close go
    ''' through.
    ''' </summary>
    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        If Me.WindowState = FormWindowState.Minimized Then
            Shutdown()
        End If
        If SysIcon.Visible Then
            Shutdown()
        End If

        If (MyOptions.g_IconInTaskBar) Then
            If (ExitNow = False) Then
                e.Cancel = True
                FakeClose()
            End If
        Else
            Shutdown()
        End If
    End Sub

    ''' <summary>
    ''' Hides the window and leaves the tray icon as the only way back to it.
    ''' </summary>
    Public Sub FakeClose()
        Me.Hide()
        SysIcon.Visible = True
        SysIcon.Text = "Popup Messenger"
    End Sub

    Protected Sub Shutdown()
        ' ExitNow is set before Application.Exit, which raises Closing on this form. With it
        ' True, Form1_Closing no longer cancels the close and hides to the tray, and the
        ' Shutdown it calls again returns here.
        If ExitNow Then Return
        ExitNow = True
        ' Geometry, splitter positions and the four column widths are saved in the form the
        ' constructor reads them back.
        MyOptions.DesktopLoc = Me.DesktopBounds
        MyOptions.Mode = CInt(Me.WindowState)
        MyOptions.sp1Pos = Splitter1.SplitPosition
        MyOptions.sp2Pos = Splitter2.SplitPosition
        MyOptions.col1w = ListCtl.Columns(0).Width
        MyOptions.col2w = ListCtl.Columns(1).Width
        MyOptions.col3w = ListCtl.Columns(2).Width
        MyOptions.col4w = ListCtl.Columns(3).Width

        ' The sort column is saved only when a comparer is set. Each cast relies on the comparer
        ' type matching the order, which the constructor and ListView1_ColumnClick always set as a
        ' pair.
        If (Me.ListCtl.Sorting <> SortOrder.None) Then
            If (Not ListCtl.ListViewItemSorter Is Nothing) Then
                Select Case Me.ListCtl.Sorting
                    Case SortOrder.Ascending
                        Dim sort1 As ListViewItemAscComparer = CType(ListCtl.ListViewItemSorter, ListViewItemAscComparer)
                        MyOptions.colSort = sort1.col
                    Case SortOrder.Descending
                        Dim sort1 As ListViewItemDesComparer = CType(ListCtl.ListViewItemSorter, ListViewItemDesComparer)
                        MyOptions.colSort = sort1.col

                End Select
            End If
            ' With SortOrder.None, the previously saved order and column stay in the settings
            ' unchanged.
            MyOptions.colSortMode = ListCtl.Sorting
        End If

        ' The settings are written before Application.Exit, so nothing done during the Closing
        ' event is saved.
        MyOptions.save(MyOptions.FName)
        SysIcon.Visible = False
        Application.Exit()

    End Sub

    ''' <summary>
    ''' Copies each option back from the dialog's copy. A change of address, user name or port flags
    ''' a reconnect, which is offered only while the socket is open. A password change alone does
    ''' not flag it. Turning the application tree off removes the Applications root together with
    ''' all its children at once.
    ''' </summary>
    Private Sub MenuItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem6.Click
        Dim OpDlg As OptionsDlg = New OptionsDlg(MyOptions)
        Dim reconnect As Boolean = False
        If OpDlg.ShowDialog() = DialogResult.OK Then
            If (OpDlg.Op.g_Address <> MyOptions.g_Address) Then
                reconnect = True
            End If
            If (OpDlg.Op.g_Username <> MyOptions.g_Username) Then
                reconnect = True
            End If
            If (OpDlg.Op.g_Port <> MyOptions.g_Port) Then
                reconnect = True
            End If

            MyOptions.g_Address = OpDlg.Op.g_Address
            MyOptions.g_Username = OpDlg.Op.g_Username
            MyOptions.g_Password = OpDlg.Op.g_Password
            MyOptions.g_Port = OpDlg.Op.g_Port
            MyOptions.g_Domain = OpDlg.Op.g_Domain
            MyOptions.g_SavePassword = OpDlg.Op.g_SavePassword
            MyOptions.g_RunAtStartup = OpDlg.Op.g_RunAtStartup
            MyOptions.g_IconInTaskBar = OpDlg.Op.g_IconInTaskBar
            MyOptions.g_MimAtStartup = OpDlg.Op.g_MimAtStartup
            MyOptions.g_AutoConnect = OpDlg.Op.g_AutoConnect
            MyOptions.g_Sound = OpDlg.Op.g_Sound
            MyOptions.g_LogMessages = OpDlg.Op.g_LogMessages
            MyOptions.g_ApplicationTree = OpDlg.Op.g_ApplicationTree
            If MyOptions.g_ApplicationTree Then
                If g_AppNode Is Nothing Then
                    g_AppNode = TreeView1.Nodes.Add("Applications")
                    g_AppNode.ImageIndex = 5
                    g_AppNode.SelectedImageIndex = 5
                End If
            Else
                If Not g_AppNode Is Nothing Then
                    TreeView1.Nodes.Remove(g_AppNode)
                    g_AppNode = Nothing
                End If
            End If
            MyOptions.g_KeepOnScreen = OpDlg.Op.g_KeepOnScreen
            ' With auto connect on and the socket closed, the timer is restarted and its next tick
            ' attempts the connection.
            If MyOptions.g_AutoConnect = True Then
                If Cli.m_Status = eSocketStatus.SocketClosed Then
                    ConnectTimer.Enabled = True
                End If
            End If
            If (reconnect = True) Then
                If (Not Cli.m_Status = eSocketStatus.SocketClosed) Then
                    If (MsgBox( _
                        "Options Have Changed, Restart the Session ?", _
                        MsgBoxStyle.YesNo, _
                        "Options have Changed") _
                        = MsgBoxResult.Yes) Then
                        ' Disconnects first so Connect starts from a closed socket. The login
                        ' dialog is not forced, but Connectproc still shows it when the user name
                        ' or password is empty.
                        DisconnectFun()
                        Connectproc(False)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Toggles the connection. m_DisconnectBtn is set before disconnecting so any socket error from
    ''' the close is not reported.
    ''' </summary>
    Private Sub ConnectMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ConnectMenu.Click
        If (Cli.m_Status = eSocketStatus.SocketClosed) Then
            m_DisconnectBtn = False
            Connectproc(True)
        Else
            m_DisconnectBtn = True
            DisconnectFun()
        End If
    End Sub

    ''' <summary>
    ''' Returns the UI to its disconnected state after closing the socket. Every user and
    ''' application node goes back to image 2 but is kept, and group nodes are not touched.
    ''' </summary>
    Public Sub DisconnectFun()
        Dim retstr() As String
        Dim X As Integer

        Cli.DisConnect()

        ToolButtonConnect.ImageIndex = 0
        ToolButtonConnect.ToolTipText = "Connect to Alert Service"
        ConnectMenu.Text = "Connect"
        ToolButtonFwd.Visible = False
        ToolButtonReply.Visible = False

        ' Removes the " (user)" suffix added on the connect acknowledgement. Example: "Messenger
        ' (alpha)" splits at "(" into "Messenger " and "alpha)", and the first part becomes the
        ' title.
        retstr = Me.Text.Split(New [Char]() {"("c})
        If retstr.Length > 1 Then
            Me.Text = retstr(0)
        End If
        StatusBar1.Text = "Disconnected From " & MyOptions.g_Address & " Office Messenger Server"
        If Not g_UserNode Is Nothing Then
            For X = 0 To g_UserNode.Nodes.Count - 1
                g_UserNode.Nodes.Item(X).ImageIndex = 2
                g_UserNode.Nodes.Item(X).SelectedImageIndex = 2
            Next
        End If
        If Not g_AppNode Is Nothing Then
            For X = 0 To g_AppNode.Nodes.Count - 1
                g_AppNode.Nodes.Item(X).ImageIndex = 2
                g_AppNode.Nodes.Item(X).SelectedImageIndex = 2
            Next
        End If


    End Sub

    ''' <summary>
    ''' Shows the login dialog when the user name or password is empty, or when asked to. It then
    ''' starts the socket connect. On a successful start it clears the tree and list and reloads the
    ''' stored messages for the user. It returns True only when the connect call succeeded.
    ''' Cancelling the dialog returns False without re-enabling the button.
    ''' </summary>
    Public Function Connectproc(ByVal DispLogin As Boolean) As Boolean
        Try
            If (MyOptions.g_Username = "") _
                Or (MyOptions.g_Password = "") _
                Or DispLogin Then

                Dim dlg As LoginFormDlg = New LoginFormDlg(MyOptions)
                If (dlg.ShowDialog() = DialogResult.OK) Then
                    If Not dlg.Op Is Nothing Then
                        ' Replacing the whole settings object means later saves and option reads
                        ' use the dialog's settings.
                        MyOptions = dlg.Op
                        If MyOptions.g_ApplicationTree Then
                            If g_AppNode Is Nothing Then
                                g_AppNode = TreeView1.Nodes.Add("Applications")
                                g_AppNode.ImageIndex = 5
                                g_AppNode.SelectedImageIndex = 5
                            End If
                        Else
                            If Not g_AppNode Is Nothing Then
                                TreeView1.Nodes.Remove(g_AppNode)
                                g_AppNode = Nothing
                            End If
                        End If
                    End If
                Else
                    Return False
                End If
            End If

            ' The button stays disabled while the logon is pending, and DisplayMsgOutput
            ' re-enables it on ACK or NAK.
            ToolButtonConnect.Enabled = False

            StatusBar1.Text = "Connect to " & MyOptions.g_Address & " as User " & MyOptions.g_Username
            ' Connect returning True only starts the logon. The UI is finished when ACK_VAR /
            ' CONNECT_VAR arrives in DisplayMsgOutput, or reset by NAK_VAR.
            If (Cli.Connect(MyOptions.g_Username, MyOptions.g_Password, MyOptions.g_Address, CInt(MyOptions.g_Port))) Then
                Me.Cursor = Cursors.WaitCursor
                ToolButtonConnect.Enabled = False
                ToolButtonConnect.ToolTipText = "Pending Logging on to Server"
                StatusBar1.Text = "Logging On to " & MyOptions.g_Address & " Office Messenger Server"
                ConnectMenu.Text = "Logging On"
                ' Children of all roots are removed so the user lists sent by the server rebuild
                ' the tree from scratch.
                If Not g_AppNode Is Nothing Then
                    g_AppNode.Nodes.Clear()
                End If
                If Not g_UserNode Is Nothing Then
                    g_UserNode.Nodes.Clear()
                End If
                If Not g_GroupNode Is Nothing Then
                    g_GroupNode.Nodes.Clear()
                End If
                ListCtl.Items.Clear()
                ' The database is chosen by user name, so a different login shows a different
                ' message store. GetMessagesFromDB also moves m_MasterIndex past that store's
                ' records.
                m_DbObj.SetDataBaseName(MyOptions.g_Username, "AlertPopup.mdb")
                GetMessagesFromDB()


                Return True
            Else
                StatusBar1.Text = Cli.ErrorMsg
            End If
        Catch ex As Exception
            ' After the message box, execution falls through to re-enable the button and return
            ' False.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Exception Error")
        End Try

        ToolButtonConnect.Enabled = True
        Connectproc = False
    End Function

    ''' <summary>
    ''' Invoke blocks until DisplayMsgOutput has finished on the form's thread, so the tree and list
    ''' controls are changed only there. The message and index travel in the object array and match
    ''' the delegate's parameters.
    ''' </summary>
    Public Sub ProcessRecvMsg(ByRef obj As Object, ByRef index As Integer)
        Dim msg As EVRELIO.Strucks.Strucks.ALERT_MSG = CType(obj, EVRELIO.Strucks.Strucks.ALERT_MSG)

        Dim myDelegate As New DisplayMsgDelegate(AddressOf DisplayMsgOutput)
        Me.Invoke(myDelegate, New Object() {msg, index})
    End Sub


    ''' <summary>
    ''' An error box is shown only when the disconnect was not user-requested and the socket is
    ''' already closed. Every call ends in DisconnectFun, which resets the UI.
    ''' </summary>
    Public Sub ProcessSockError(ByVal msg As String, ByVal index As Integer)

        If (m_DisconnectBtn = False) Then
            If (Cli.m_Status <> eSocketStatus.SocketClosed) Then
                If (ConnectTimer.Enabled = False) Then
                End If
            Else
                MsgBox(msg, MsgBoxStyle.Exclamation, "Socket Error")
            End If
        End If
        DisconnectFun()
    End Sub

    ''' <summary>
    ''' Dispatches on Msg_Type, then on Msg_Var. Session messages update the tree and the connection
    ''' UI, and a MESSAGE_TP message is stored and listed through WriteMsgToWindow. Unlisted
    ''' variants are ignored.
    ''' </summary>
    Private Sub DisplayMsgOutput(ByRef msg As EVRELIO.Strucks.Strucks.ALERT_MSG, ByRef index As Integer)
        Select Case msg.Msg_Type
            Case HDR_TP.SESSION_TP
                Select Case msg.Msg_Var

                    Case HDR_VAR.ADD_VAR
                        UpdateTReeInfo(msg)
                    Case HDR_VAR.MOD_VAR
                        UpdateTReeInfo(msg)
                    Case HDR_VAR.DEL_VAR
                        UpdateTReeInfo(msg)
                    Case HDR_VAR.ACK_VAR
                        ' An ACK is acted on only when OMsg_Var shows it acknowledges CONNECT_VAR,
                        ' which completes the logon begun in Connectproc.
                        Select Case msg.OMsg_Var
                            Case HDR_VAR.CONNECT_VAR

                                ToolButtonConnect.ImageIndex = 1
                                ToolButtonConnect.ToolTipText = "Disconnect from Office Messenger Server"
                                StatusBar1.Text = "Connected to " & MyOptions.g_Address & " Office Messenger Server"
                                ' This suffix is what DisconnectFun later cuts off at the "(".
                                Me.Text = Me.Text & " (" & MyOptions.g_Username & ")"
                                ConnectMenu.Text = "Disconnect"
                                ToolButtonConnect.Enabled = True
                                Me.Cursor = Cursors.Default
                                ToolButtonFwd.Visible = True
                                ToolButtonReply.Visible = True

                        End Select
                    ' Parm1 carries the reason for the NAK. A value outside the listed statuses
                    ' leaves the box text empty. The UI is reset, but the socket is not closed
                    ' here.
                    Case HDR_VAR.NAK_VAR
                        Dim errstr As String = ""
                        Select Case msg.Parm1
                            Case USTATUS.Connected
                                errstr = "Connected"
                            Case USTATUS.Disconnected
                                errstr = "Disconnected"
                            Case USTATUS.InvalidPassword
                                errstr = "Invalid password / usercode"
                            Case USTATUS.InvalidUser
                                errstr = "Invalid usercode / password"
                            Case USTATUS.RemoteNotEnabled
                                errstr = "Users Popup setting not enabled"
                        End Select
                        MsgBox(errstr, MsgBoxStyle.Exclamation, "Login Error")

                        ToolButtonConnect.ImageIndex = 0
                        ToolButtonConnect.ToolTipText = "Connect to Office Messenger Server"
                        StatusBar1.Text = "Disconnected"
                        ConnectMenu.Text = "Connect"
                        ToolButtonConnect.Enabled = True
                        Me.Cursor = Cursors.Default

                    ' Another session came online. A known node switches to image 3, and an
                    ' unknown one is added unless it is the client's own session.
                    Case HDR_VAR.CONNECT_VAR
                        Dim Found As Boolean = False
                        Dim X As Integer

                        Dim user As Strucks.UserSessionInfo = CType(msg.DataObj, Strucks.UserSessionInfo)

                        If (user.From_ID = HDR_ID.IS_SOCKET) Then
                            For X = 0 To g_UserNode.Nodes.Count - 1
                                If (g_UserNode.Nodes.Item(X).Text = user.Name) Then
                                    g_UserNode.Nodes.Item(X).ImageIndex = 3
                                    g_UserNode.Nodes.Item(X).SelectedImageIndex = 3
                                    Found = True
                                    Exit For
                                End If
                            Next
                        ElseIf (user.From_ID = HDR_ID.IS_REMOTTING) Then
                            ' Exit Sub leaves the whole handler, so a remoting session is ignored
                            ' entirely when the application tree is off.
                            If (g_AppNode Is Nothing) Then
                                Exit Sub
                            End If
                            For X = 0 To g_AppNode.Nodes.Count - 1
                                If (g_AppNode.Nodes.Item(X).Text = user.Name) Then
                                    g_AppNode.Nodes.Item(X).ImageIndex = 3
                                    g_AppNode.Nodes.Item(X).SelectedImageIndex = 3
                                    Found = True
                                    Exit For
                                End If
                            Next
                        End If

                        If (Found = False) Then
                            If (user.Name = Cli.m_UserName) And (user.Index = Cli.m_SessionID) Then
                            Else
                                Dim uinfo As New UserInfo
                                uinfo.Name = user.Name
                                uinfo.Status = USTATUS.Disconnected
                                If user.From_ID = HDR_ID.IS_SOCKET Then
                                    uinfo.Type = USER_TYPE.IS_USER
                                Else
                                    uinfo.Type = USER_TYPE.IS_APPLICATION
                                End If

                                AddTreeUser(uinfo)
                            End If
                        End If

                    ' The node is kept and switches to image 4 through DisconnectTreeUser.
                    Case HDR_VAR.DISCONNECT_VAR

                        Dim user As Strucks.UserSessionInfo = CType(msg.DataObj, Strucks.UserSessionInfo)
                        DisconnectTreeUser(user)

                    ' The session array is handled by the overload that also sends
                    ' MESSAGE_SYNC_VAR. The name list in USERLIST_VAR uses the "U-"/"G-" overload,
                    ' which sends nothing.
                    Case HDR_VAR.ALLUSERLIST_VAR
                        Dim uinfo As Strucks.UserSessionInfo()
                        uinfo = CType(msg.DataObj, Strucks.UserSessionInfo())

                        PopulateUserTree(uinfo)

                    Case HDR_VAR.USERLIST_VAR
                        Dim uInfo As ArrayList
                        uInfo = CType(msg.DataObj, System.Collections.ArrayList)

                        PopulateUserTree(uInfo)
                    ' Plays a fixed sound file whatever the g_Sound option is set to.
                    Case HDR_VAR.GETTING_IMMEDIATE_ATTENTION
                        Dim SoundClass As New SoundClass
                        SoundClass.PlaySoundFile("c:\ringin.wav")

                    ' Keep-alive and forced-disconnect messages are accepted and ignored here.
                    Case HDR_VAR.KEEP_ALIVE
                    Case HDR_VAR.FORCED_DISCONNECT
                End Select
            Case HDR_TP.MESSAGE_TP
                WriteMsgToWindow(msg)
        End Select
    End Sub
    ''' <summary>
    ''' Removes the first group node with the given text. Exit For stops the loop once the
    ''' collection has shrunk.
    ''' </summary>
    Public Sub DelTreeGroup(ByRef Name As String)
        Dim X As Integer
        For X = 0 To g_GroupNode.Nodes.Count - 1
            If (g_GroupNode.Nodes.Item(X).Text = Name) Then
                g_GroupNode.Nodes.Remove(g_GroupNode.Nodes.Item(X))
                Exit For
            End If
        Next
    End Sub

    Public Sub UpdateTReeInfo(ByRef msg As EVRELIO.Strucks.Strucks.ALERT_MSG)
        ' DataObj must be set, because its runtime type picks user, group or error-map
        ' handling. MOD_VAR and ERRORMAP_INFO change nothing.
        If (msg.DataObj.GetType() Is GetType(EVRELIO.Strucks.Strucks.USER_INFO)) Then
            Dim uInfo As EVRELIO.Strucks.Strucks.USER_INFO
            uInfo = CType(msg.DataObj, EVRELIO.Strucks.Strucks.USER_INFO)
            ' A user added or removed on the server becomes a socket session with Disconnected
            ' status. UpdateTreeUser then switches an existing node to image 3 or adds a missing
            ' one offline.
            Dim uSess As New EVRELIO.Strucks.Strucks.UserSessionInfo
            uSess.Name = uInfo.LogonName
            uSess.From_ID = EVRELIO.Strucks.Strucks.HDR_ID.IS_SOCKET
            uSess.Status = EVRELIO.Strucks.Strucks.USTATUS.Disconnected
            Select Case msg.Msg_Var
                Case HDR_VAR.ADD_VAR
                    UpdateTreeUser(uSess)

                Case HDR_VAR.DEL_VAR
                    DelTreeUser(uSess)

                Case HDR_VAR.MOD_VAR
            End Select

        ElseIf (msg.DataObj.GetType() Is GetType(EVRELIO.Strucks.Strucks.GROUP_INFO)) Then
            Dim uInfo As EVRELIO.Strucks.Strucks.GROUP_INFO
            uInfo = CType(msg.DataObj, EVRELIO.Strucks.Strucks.GROUP_INFO)
            Select Case msg.Msg_Var
                Case HDR_VAR.ADD_VAR
                    ' An added group gets a node only if no group with that name exists yet.
                    UpdateTreeGroup(uInfo.Name)
                Case HDR_VAR.DEL_VAR
                    DelTreeGroup(uInfo.Name)
                Case HDR_VAR.MOD_VAR
            End Select

        ElseIf (msg.DataObj.GetType() Is GetType(EVRELIO.Strucks.Strucks.ERRORMAP_INFO)) Then
            Dim uInfo As EVRELIO.Strucks.Strucks.ERRORMAP_INFO
            uInfo = CType(msg.DataObj, EVRELIO.Strucks.Strucks.ERRORMAP_INFO)

        End If


    End Sub
    ''' <summary>
    ''' Marks a known user online (image 3) or adds a missing one as off line. Only HDR_ID.IS_SOCKET
    ''' entries are searched.
    ''' </summary>
    Public Sub UpdateTreeUser(ByRef uInfo As EVRELIO.Strucks.Strucks.UserSessionInfo)
        Dim FoundFlag As Boolean

        FoundFlag = False
        Dim X As Integer
        If (uInfo.From_ID = HDR_ID.IS_SOCKET) Then

            For X = 0 To g_UserNode.Nodes.Count - 1
                If (g_UserNode.Nodes.Item(X).Text = uInfo.Name) Then
                    g_UserNode.Nodes.Item(X).ImageIndex = 3
                    g_UserNode.Nodes.Item(X).SelectedImageIndex = 3
                    FoundFlag = True
                    Exit For
                End If
            Next

        End If
        If (FoundFlag = False) Then
            ' A session built by UpdateTReeInfo carries a default Index, so it is skipped only if
            ' that default equals the client's session ID and the name matches.
            If (uInfo.Name = Cli.m_UserName) And (uInfo.Index = Cli.m_SessionID) Then
            Else
                Dim uInfo2 As New UserInfo
                uInfo2.Name = uInfo.Name
                uInfo2.Status = USTATUS.Disconnected
                If uInfo.From_ID = HDR_ID.IS_SOCKET Then
                    uInfo2.Type = USER_TYPE.IS_USER
                Else
                    uInfo2.Type = USER_TYPE.IS_APPLICATION
                End If

                AddTreeUser(uInfo2)
            End If
        End If


    End Sub
    ''' <summary>
    ''' Scans all group nodes without stopping at a match, and any match returns early. A new node
    ''' gets a UserInfo Tag of type IS_GROUP, which SendMessageToUser_Click reads to send a group
    ''' message.
    ''' </summary>
    Public Sub UpdateTreeGroup(ByRef Name As String)
        Dim FoundFlag As Boolean

        FoundFlag = False
        Dim X As Integer
        For X = 0 To g_GroupNode.Nodes.Count - 1
            If (g_GroupNode.Nodes.Item(X).Text = Name) Then
                FoundFlag = True
            End If
        Next
        If (FoundFlag = True) Then Return
        Dim NewNode As New TreeNode()
        NewNode.Text = Name
        NewNode.Tag = New UserInfo With {.Name = Name, .Type = USER_TYPE.IS_GROUP}
        NewNode.ImageIndex = 1
        NewNode.SelectedImageIndex = 1
        g_GroupNode.Nodes.Add(NewNode)

    End Sub
    ''' <summary>
    ''' Builds a notify window for one list item. The subject and body depend on the runtime type of
    ''' DataObj: a plain string uses Str2 as subject, a system alert uses its Subject and Msg, and a
    ''' file alert uses "Str1 / Str2". Any other type leaves both empty. LvTag keeps the list item
    ''' so the click handlers can mark it read.
    ''' </summary>
    Public Sub PopupMsg(ByRef lv As ListViewItem)

        Dim DB_Items As ALERT_MSG_DB = lv.Tag
        Dim Items As ALERT_MSG = DB_Items.Obj

        Dim popup As New NotifyWindow
        Dim Subject As String = ""
        Dim Msg As String = ""

        If (Items.DataObj.GetType() Is GetType(String)) Then
            Msg = CType(Items.DataObj, String)
            Subject = Items.Str2

        ElseIf (Items.DataObj.GetType() Is GetType(SYSTEM_ALERT_MSG)) Then
            Dim uInfo As SYSTEM_ALERT_MSG
            uInfo = CType(Items.DataObj, SYSTEM_ALERT_MSG)
            Subject = uInfo.Subject
            Msg = uInfo.Msg

        ElseIf (Items.DataObj.GetType() Is GetType(FILE_ALERT_MSG)) Then
            Dim uInfo As FILE_ALERT_MSG
            uInfo = CType(Items.DataObj, FILE_ALERT_MSG)
            Subject = uInfo.Str1 & " / " & uInfo.Str2
            Msg = uInfo.Msg

        End If

        popup.KeepOnScreen = MyOptions.g_KeepOnScreen
        popup.LvTag = lv
        popup.Title = "From: " & Items.FromName
        popup.Subject = "Subject: " & Subject
        popup.Text = Msg
        popup.BackgroundStyle = NotifyWindow.BackgroundStyles.ForwardDiagonalGradient
        popup.BackColor = Color.AliceBlue
        popup.GradientColor = Color.White
        popup.TextColor = Color.Blue
        popup.TitleColor = Color.Black
        popup.PressedColor = Color.Red
        popup.Font = New Font("Tahoma", 8.25F)
        popup.TitleFont = New Font("Tahoma", 8.25F, FontStyle.Bold)
        ' The height is ten text lines of font height plus two pixels. For example, a Font.Height
        ' of 13 gives (13 + 2) × 10 = 150 pixels at a width of 240.
        popup.SetDimensions(240, (popup.Font.Height + 2) * 10)
        popup.WaitOnMouseOver = True
        popup.StringFormat = New StringFormat
        popup.StringFormat.Alignment = StringAlignment.Near
        popup.StringFormat.LineAlignment = StringAlignment.Near
        popup.StringFormat.Trimming = StringTrimming.EllipsisWord
        ' The popup's wait time is 15000 milliseconds.
        popup.WaitTime = 15000
        AddHandler popup.TitleClicked, AddressOf NotifyEventTitle
        AddHandler popup.TextClicked, AddressOf NotifyEventText


        popup.Notify()
        ' The sound plays only with the sound option on, and it uses a fixed file path.
        If (MyOptions.g_Sound = True) Then
            Dim SoundClass As SoundClass
            SoundClass = New SoundClass
            SoundClass.PlaySoundFile("c:\newalert.wav")
        End If

    End Sub

    ''' <summary>
    ''' A click on either the text or the title of a popup marks its list item read through
    ''' UpdateDBStatus.
    ''' </summary>
    Public Sub NotifyEventText(ByVal Sender As Object, ByVal e As EventArgs)
        Dim popup As NotifyWindow = CType(Sender, NotifyWindow)
        UpdateDBStatus(CType(popup.LvTag, ListViewItem))
    End Sub
    Public Sub NotifyEventTitle(ByVal Sender As Object, ByVal e As EventArgs)
        Dim popup As NotifyWindow = CType(Sender, NotifyWindow)
        UpdateDBStatus(CType(popup.LvTag, ListViewItem))
    End Sub

    ''' <summary>
    ''' Works only while connected. It unbolds the item, tells the server MSG_READ with the message
    ''' Sequence when the record is still NEW, and writes READ to the local store. Offline it beeps
    ''' and changes nothing.
    ''' </summary>
    Public Sub UpdateDBStatus(ByVal lv As ListViewItem)
        Dim DB_Items As ALERT_MSG_DB = lv.Tag
        Dim Items As ALERT_MSG = DB_Items.Obj

        If (Cli.m_Status <> eSocketStatus.SocketClosed) Then
            lv.Font = New Font(Me.ListCtl.Font, FontStyle.Regular)
            If DB_Items.Status = "NEW" Then
                Cli.SendMessage(HDR_TP.SESSION_TP, HDR_VAR.MESSAGE_UPDATE_STATUS_VAR, Items.Sequence, STATUS_DB.MSG_READ)
            End If
            If Not m_DbObj Is Nothing Then
                m_DbObj.UpdateMsgStatus(DB_Items, "READ")
            End If
        Else
            Beep()
        End If
    End Sub
    ''' <summary>
    ''' These fields are reassigned each time the tree menu opens, and each new item gets its own
    ''' Click handler.
    ''' </summary>
    Private WithEvents MenuAdd As MenuItem
    Private WithEvents MenuMod As MenuItem
    Private WithEvents MenuDel As MenuItem
    Private WithEvents MenuStat As MenuItem
    Private WithEvents MenuSend As MenuItem

    ''' <summary>
    ''' The menu is rebuilt on every opening. While disconnected it beeps and stays empty.
    ''' </summary>
    Private Sub TreeMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeMenu.Popup

        TreeMenu.MenuItems.Clear()
        If Cli.m_Status = eSocketStatus.SocketClosed Then
            Beep()
            Exit Sub
        End If
        Dim ParentText As String
        ' The "Users" root offers broadcast and the "Groups" and "Applications" roots nothing.
        ' Other nodes are matched by their parent's text, so children of Applications get no
        ' entries.
        Select Case TreeView1.SelectedNode.Text
            Case "Users"
                MenuAdd = TreeMenu.MenuItems.Add("Broadcast Message")
                AddHandler MenuAdd.Click, AddressOf BroadcastMsg_Click
            Case "Groups", "Applications"

            Case Else
                ' The three roots are handled above, so nodes reaching here have a parent whose
                ' text picks the entry.
                ParentText = TreeView1.SelectedNode.Parent.Text
                Select Case ParentText
                    Case "Users"
                        MenuSend = TreeMenu.MenuItems.Add("Send Message")
                        AddHandler MenuSend.Click, AddressOf SendMessageToUser_Click
                    Case "Groups"
                        MenuSend = TreeMenu.MenuItems.Add("Send Message")
                        AddHandler MenuSend.Click, AddressOf SendMessageToUser_Click

                End Select

        End Select


    End Sub

    ''' <summary>
    ''' The Users root was added with no Tag, so the dialog is constructed with Nothing. The
    ''' recipient box is hidden, and the message goes to the fixed name "BROADCAST".
    ''' </summary>
    Private Sub BroadcastMsg_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim uInfo As UserInfo = CType(TreeView1.SelectedNode.Tag, UserInfo)
        Dim ChatDlg As ChatDlgPage

        ChatDlg = New ChatDlgPage(Cli.m_SessionID, uInfo)

        ChatDlg.ComboBox1.Enabled = False
        ChatDlg.ComboBox1.Visible = False
        ChatDlg.Label11.Visible = False
        ChatDlg.Text = "Broadcast Message to all Users"
        If (ChatDlg.ShowDialog = DialogResult.OK) Then
            Cli.SendPopupMsg(Cli.m_SessionID, "BROADCAST", ChatDlg.m_Subject, ChatDlg.m_Msg, 0)
        End If

    End Sub

    ''' <summary>
    ''' Fills the recipient box with every name of the clicked node's kind, preselects the clicked
    ''' one, and sends a group or popup message depending on the Tag's Type. The recipient actually
    ''' sent to is the dialog's m_Name, which the user may change.
    ''' </summary>
    Private Sub SendMessageToUser_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim uInfo As UserInfo = CType(TreeView1.SelectedNode.Tag, UserInfo)
        Dim ChatDlg As ChatDlgPage

        ChatDlg = New ChatDlgPage(Cli.m_SessionID, uInfo)
        Dim X As Integer
        Dim Index As Integer = -1
        If (uInfo.Type = USER_TYPE.IS_USER) Then
            For X = 0 To g_UserNode.Nodes.Count - 1
                ChatDlg.ComboBox1.Items.Add(g_UserNode.Nodes.Item(X).Text)
                ' Names are added in tree order, so the child position X is also the position in
                ' the combo box.
                If (g_UserNode.Nodes.Item(X).Text = TreeView1.SelectedNode.Text) Then
                    Index = X
                End If
            Next
            ChatDlg.Text = "Send Message to User"
        End If
        If (uInfo.Type = USER_TYPE.IS_GROUP) Then
            For X = 0 To g_GroupNode.Nodes.Count - 1
                ChatDlg.ComboBox1.Items.Add(g_GroupNode.Nodes.Item(X).Text)
                If (g_GroupNode.Nodes.Item(X).Text = TreeView1.SelectedNode.Text) Then
                    Index = X
                End If

            Next
            ChatDlg.Text = "Send Message to Group"
        End If


        If Index <> -1 Then
            ChatDlg.ComboBox1.SelectedIndex = Index
        End If
        If (ChatDlg.ShowDialog = DialogResult.OK) Then
            If (uInfo.Type = USER_TYPE.IS_GROUP) Then
                Cli.SendGroupMsg(Cli.m_SessionID, ChatDlg.m_Name, ChatDlg.m_Subject, ChatDlg.m_Msg, 0)
            Else
                Cli.SendPopupMsg(Cli.m_SessionID, ChatDlg.m_Name, ChatDlg.m_Subject, ChatDlg.m_Msg, 0)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Lists every stored message through WriteToWindow, then sets m_MasterIndex. Any exception is
    ''' swallowed, which can leave the list only partly filled.
    ''' </summary>
    Public Sub GetMessagesFromDB()
        Dim msg As ALERT_MSG_DB
        Dim records() As ALERT_MSG_DB

        Try
            If m_DbObj Is Nothing Then
                Return
            End If
            ' Go thru the data base and populate
            records = m_DbObj.GetAllMessages()

            If Not records Is Nothing Then
                If records.Length > 0 Then


                    For Each msg In records
                        WriteToWindow(msg)
                    Next
                    ' After the loop, msg holds the last record returned, so numbering continues
                    ' from that record and not from the largest index. For example, records with
                    ' MIndex 3, 7, 5 set the next index to 6.
                    m_MasterIndex = msg.MIndex + 1
                End If
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Lists only the messages GetUserMessages returns for one sender and leaves m_MasterIndex
    ''' unchanged. Exceptions are swallowed.
    ''' </summary>
    Public Sub GetMessagesFromDB(ByVal User As String)
        Dim vList() As ALERT_MSG_DB

        Dim msg As ALERT_MSG_DB

        Try
            If m_DbObj Is Nothing Then
                Return
            End If
            ' Go through the data base and populate
            vList = m_DbObj.GetUserMessages(User)
            If Not vList Is Nothing Then
                If vList.Length > 0 Then

                    For Each msg In vList
                        WriteToWindow(msg)
                    Next
                End If
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Wraps an incoming message as a NEW record with the local time and the next master index,
    ''' stores it, then lists it. The index advances even when storing fails. A database error shows
    ''' a box, but the message is still listed and can still pop up.
    ''' </summary>
    Public Sub WriteMsgToWindow(ByRef msg As EVRELIO.Strucks.Strucks.ALERT_MSG)
        Dim msg2 As ALERT_MSG_DB
        msg2 = New ALERT_MSG_DB
        msg2.Status = "NEW"
        msg2.FromName = msg.FromName
        msg2.FromID = msg.Src_ID
        msg2.MDate = Now
        msg2.Obj = msg
        msg2.MIndex = m_MasterIndex
        m_MasterIndex += 1
        Try
            If (Not m_DbObj Is Nothing) Then
                m_DbObj.AddMsg(msg2)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, "Trapped Exception")
        End Try

        WriteToWindow(msg2)
    End Sub

    ''' <summary>
    ''' Builds one list row from a stored record. System and file alerts choose icon 0 to 2 from
    ''' their ErrorCode, and everything else keeps icon 3. The first column holds the icon number as
    ''' text, so sorting on it groups rows by icon. Any exception, such as a record whose DataObj is
    ''' Nothing, drops the row silently.
    ''' </summary>
    Public Sub WriteToWindow(ByRef DBmsg As ALERT_MSG_DB)
        Dim lv As New ListViewItem()
        Dim ImageIndex As Integer
        Dim subject As String = ""

        ImageIndex = 3
        Try
            Dim msg As EVRELIO.Strucks.Strucks.ALERT_MSG = CType(DBmsg.Obj, EVRELIO.Strucks.Strucks.ALERT_MSG)
            If (msg.DataObj.GetType() Is GetType(String)) Then
                subject = msg.Str2
            ElseIf (msg.DataObj.GetType() Is GetType(SYSTEM_ALERT_MSG)) Then
                Dim uInfo As SYSTEM_ALERT_MSG
                uInfo = CType(msg.DataObj, SYSTEM_ALERT_MSG)

                Select Case uInfo.ErrorCode
                    Case 0
                        ImageIndex = 0
                    Case 1
                        ImageIndex = 1
                    Case 2
                        ImageIndex = 2
                End Select

                subject = uInfo.Subject
            ElseIf (msg.DataObj.GetType() Is GetType(FILE_ALERT_MSG)) Then
                Dim uInfo As FILE_ALERT_MSG
                uInfo = CType(msg.DataObj, FILE_ALERT_MSG)
                Select Case uInfo.ErrorCode
                    Case 0
                        ImageIndex = 0
                    Case 1
                        ImageIndex = 1
                    Case 2
                        ImageIndex = 2
                End Select
                subject = uInfo.Str1 & " / " & uInfo.Str2

            End If

            ' Unread records are shown in bold, and the click and popup handlers reset them to
            ' regular.
            If (DBmsg.Status = "NEW") Then
                lv.Font = New Font(Me.ListCtl.Font, FontStyle.Bold)
            End If
            lv.ImageIndex = ImageIndex
            lv.Tag = DBmsg
            lv.Text = ImageIndex.ToString()
            lv.SubItems.Add(msg.FromName)
            lv.SubItems.Add(subject)
            lv.SubItems.Add(msg.iTime.ToString())
            ' With the filter "Users", every row is added. After selecting the node "alpha", only
            ' rows from alpha are added. The popup below is still shown for a NEW message even
            ' when its row was filtered out.
            If (m_DisplayTreeUser = "Users") Or (m_DisplayTreeUser = msg.FromName) Then
                ListCtl.Items.Add(lv)
            End If
            If Cli.m_Status <> eSocketStatus.SocketClosed Then
                If (DBmsg.Status = "NEW") Then
                    If (m_UpdateList = False) Then
                        PopupMsg(lv)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The connect button also stops the auto-connect timer, so a timer tick cannot start a second
    ''' attempt during a manual one.
    ''' </summary>
    Private Sub ConnectToolBarButton_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBar1.ButtonClick
        If e.Button Is ToolButtonConnect Then

            If (Cli.m_Status = eSocketStatus.SocketClosed) Then
                m_DisconnectBtn = False
                ConnectTimer.Enabled = False
                Connectproc(True)
            Else
                m_DisconnectBtn = True
                DisconnectFun()
            End If
        ElseIf e.Button Is ToolButtonFwd Then
            ForwardMessage()
        ElseIf e.Button Is ToolButtonReply Then
            ReplyToMessage()
        ElseIf e.Button Is ToolButtonDelete Then
            DeleteSelectedMessages()
        End If

    End Sub
    Private Sub DeleteListCtlMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteListCtlMenu.Click
        DeleteSelectedMessages()
    End Sub
    Private Sub ReplyListCtlMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReplyListCtlMenu.Click
        ReplyToMessage()
    End Sub

    ''' <summary>
    ''' Marks the selected items read in the local store only. Unlike ListCtl_Click, it sends no
    ''' status update to the server.
    ''' </summary>
    Private Sub ReadListCtlMenu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReadListCtlMenu.Click
        Dim item As ListViewItem
        Dim DB_Items As ALERT_MSG_DB


        If (Cli.m_Status <> eSocketStatus.SocketClosed) Then
            For Each item In ListCtl.SelectedItems
                item.Font = New Font(Me.ListCtl.Font, FontStyle.Regular)
                DB_Items = item.Tag

                If Not m_DbObj Is Nothing Then
                    m_DbObj.UpdateMsgStatus(DB_Items, "READ")
                End If

            Next
        Else
            Beep()
        End If

    End Sub

    ''' <summary>
    ''' After confirmation, each selected message is deleted from the store, reported to the server
    ''' as MSG_DELETED with its Sequence, and removed from the list. The status bar text from before
    ''' the deletion is restored at the end.
    ''' </summary>
    Private Sub DeleteSelectedMessages()
        Dim item As ListViewItem
        Dim Items As ALERT_MSG
        Dim DB_Items As ALERT_MSG_DB
        Dim status As String = StatusBar1.Text

        If (ListCtl.SelectedItems.Count > 0) Then
            If MsgBox("Delete Selected Messages ?", MsgBoxStyle.YesNo, "Question") = MsgBoxResult.Yes Then
                StatusBar1.Text = "Deleting Messages, This will take some time"
                Me.Cursor = Cursors.WaitCursor
                For Each item In ListCtl.SelectedItems
                    item.Font = New Font(Me.ListCtl.Font, FontStyle.Regular)
                    DB_Items = item.Tag

                    If Not m_DbObj Is Nothing Then
                        m_DbObj.DelMsg(DB_Items)
                    End If
                    Items = DB_Items.Obj
                    Cli.SendMessage(HDR_TP.SESSION_TP, HDR_VAR.MESSAGE_UPDATE_STATUS_VAR, Items.Sequence, STATUS_DB.MSG_DELETED)
                    ListCtl.Items.Remove(item)
                Next
                StatusBar1.Text = status
                Me.Cursor = Cursors.Default
            End If
        Else
            MsgBox("Must Select a message or messages to Delete", MsgBoxStyle.OkOnly, "Error")
        End If
    End Sub

    ''' <summary>
    ''' Builds a reply in the chat dialog. Bold labels give From, Sent, To and Subject, then each
    ''' body line is added with a "&gt;" prefix. The original sender is preselected in the recipient
    ''' box. On OK it sends a popup message and records REPLY in the store. It reads the selected
    ''' tree node, so a node must be selected.
    ''' </summary>
    Private Sub ReplyToMessage()
        Dim item As ListViewItem
        Dim DB_Items As ALERT_MSG_DB
        Dim strarray() As String
        Dim Msgstr As String = ""
        Dim SubjectStr As String = ""
        Dim LineBreak As String = ControlChars.CrLf
        Dim ChatDlg As ChatDlgPage

        If ListCtl.SelectedItems.Count > 0 Then
            For Each item In ListCtl.SelectedItems
                DB_Items = item.Tag
                Dim Items As ALERT_MSG = DB_Items.Obj
                Dim uInfo As UserInfo = TreeView1.SelectedNode.Tag
                ChatDlg = New ChatDlgPage(Cli.m_SessionID, uInfo)
                ChatDlg.Text = "Reply to Message"


                ChatDlg.m_Name = TreeView1.SelectedNode.Text
                ChatDlg.m_Subject = "RE:" & Items.Str2

                Dim RtfStr As System.Windows.Forms.RichTextBox
                Dim plainFont As Font
                Dim boldFont As Font
                Dim X As Integer
                RtfStr = ChatDlg.MsgBox



                If (Items.DataObj.GetType() Is GetType(String)) Then
                    Msgstr = CType(Items.DataObj, String)
                    SubjectStr = Items.Str2
                ElseIf (Items.DataObj.GetType() Is GetType(SYSTEM_ALERT_MSG)) Then
                    Dim alert As SYSTEM_ALERT_MSG
                    alert = CType(Items.DataObj, SYSTEM_ALERT_MSG)
                    Msgstr = alert.Msg
                    SubjectStr = alert.Subject

                ElseIf (Items.DataObj.GetType() Is GetType(FILE_ALERT_MSG)) Then
                    Dim alert As FILE_ALERT_MSG
                    alert = CType(Items.DataObj, FILE_ALERT_MSG)
                    Msgstr = alert.Msg
                    SubjectStr = alert.Str1 & " / " & alert.Str2
                End If

                ' Text typed in a RichTextBox breaks its lines with LF alone.
                strarray = Msgstr.Split(New String() {LineBreak, ControlChars.Lf}, StringSplitOptions.None)
                plainFont = RtfStr.Font
                boldFont = New Font(RtfStr.Font, FontStyle.Bold)

                RtfStr.AppendText(ControlChars.CrLf & ControlChars.CrLf)
                RtfStr.SelectionFont = boldFont
                RtfStr.AppendText(">From: ")
                RtfStr.SelectionFont = plainFont
                RtfStr.AppendText(Items.FromName & ControlChars.CrLf)
                RtfStr.SelectionFont = boldFont
                RtfStr.AppendText(">Sent: ")
                RtfStr.SelectionFont = plainFont
                RtfStr.AppendText(Items.iTime & ControlChars.CrLf)
                RtfStr.SelectionFont = boldFont
                RtfStr.AppendText(">To: ")
                RtfStr.SelectionFont = plainFont
                RtfStr.AppendText(Items.ToName & ControlChars.CrLf)
                RtfStr.SelectionFont = boldFont
                RtfStr.AppendText(">Subject: ")
                RtfStr.SelectionFont = plainFont
                RtfStr.AppendText(SubjectStr & ControlChars.CrLf)
                RtfStr.AppendText(ControlChars.CrLf)

                For X = 0 To strarray.Length - 1
                    RtfStr.AppendText(">" & strarray(X) & LineBreak)
                Next

                RtfStr = Nothing
                ' The main window's subject field also shows the quoted subject.
                SubjectCtl.Text = SubjectStr


                ChatDlg.TextBox1.Text = "REPLY:" & SubjectStr
                Dim Index As Integer = -1
                For X = 0 To g_UserNode.Nodes.Count - 1
                    ChatDlg.ComboBox1.Items.Add(g_UserNode.Nodes.Item(X).Text)
                    If (g_UserNode.Nodes.Item(X).Text = Items.FromName) Then
                        Index = X
                    End If
                Next
                If (Index <> -1) Then
                    ChatDlg.ComboBox1.SelectedIndex = Index
                End If
                ChatDlg.Text = "Reply Message"
                If (ChatDlg.ShowDialog = DialogResult.OK) Then
                    Cli.SendPopupMsg(Cli.m_SessionID, ChatDlg.m_Name, ChatDlg.m_Subject, ChatDlg.m_Msg, 0)
                    If Not m_DbObj Is Nothing Then
                        m_DbObj.UpdateMsgStatus(DB_Items, "REPLY")
                    End If
                End If

            Next

        ElseIf ListCtl.SelectedItems.Count > 1 Then
            MsgBox("Must only Select One Message to Reply To at a time", MsgBoxStyle.OkOnly, "Error")
        Else

            MsgBox("Must Select a message to Reply To", MsgBoxStyle.OkOnly, "Error")
        End If
    End Sub

    Private Sub MenuItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        ForwardMessage()
    End Sub
    ''' <summary>
    ''' Uses the same quoting as ReplyToMessage but requires exactly one selected message. It
    ''' preselects the node currently selected in the tree rather than the original sender, and
    ''' records FORWARD in the store after sending.
    ''' </summary>
    Private Sub ForwardMessage()
        Dim item As ListViewItem
        Dim strarray() As String
        Dim Msgstr As String = ""
        Dim SubjectStr As String = ""
        Dim LineBreak As String = ControlChars.CrLf
        Dim ChatDlg As ChatDlgPage
        Dim DB_Items As ALERT_MSG_DB

        If ListCtl.SelectedItems.Count = 1 Then
            For Each item In ListCtl.SelectedItems
                DB_Items = item.Tag
                Dim Items As ALERT_MSG = DB_Items.Obj
                Dim uInfo As UserInfo = TreeView1.SelectedNode.Tag
                ChatDlg = New ChatDlgPage(Cli.m_SessionID, uInfo)
                ChatDlg.Text = "Forward Message to User"

                Dim X As Integer
                Dim Index As Integer = -1
                For X = 0 To g_UserNode.Nodes.Count - 1
                    ChatDlg.ComboBox1.Items.Add(g_UserNode.Nodes.Item(X).Text)
                    If (g_UserNode.Nodes.Item(X).Text = TreeView1.SelectedNode.Text) Then
                        Index = X
                    End If
                Next
                If (Index <> -1) Then
                    ChatDlg.ComboBox1.SelectedIndex = Index
                End If

                Dim RtfStr As System.Windows.Forms.RichTextBox
                Dim plainFont As Font
                Dim boldFont As Font
                RtfStr = ChatDlg.MsgBox
                If (Items.DataObj.GetType() Is GetType(String)) Then
                    Msgstr = CType(Items.DataObj, String)
                    SubjectStr = Items.Str2
                ElseIf (Items.DataObj.GetType() Is GetType(SYSTEM_ALERT_MSG)) Then
                    Dim alert As SYSTEM_ALERT_MSG
                    alert = CType(Items.DataObj, SYSTEM_ALERT_MSG)
                    Msgstr = alert.Msg
                    SubjectStr = alert.Subject

                ElseIf (Items.DataObj.GetType() Is GetType(FILE_ALERT_MSG)) Then
                    Dim alert As FILE_ALERT_MSG
                    alert = CType(Items.DataObj, FILE_ALERT_MSG)
                    Msgstr = alert.Msg
                    SubjectStr = alert.Str1 & " / " & alert.Str2
                End If

                strarray = Msgstr.Split(New String() {LineBreak, ControlChars.Lf}, StringSplitOptions.None)
                plainFont = RtfStr.Font
                boldFont = New Font(RtfStr.Font, FontStyle.Bold)

                RtfStr.AppendText(ControlChars.CrLf & ControlChars.CrLf)
                RtfStr.SelectionFont = boldFont
                RtfStr.AppendText(">From: ")
                RtfStr.SelectionFont = plainFont
                RtfStr.AppendText(Items.FromName & ControlChars.CrLf)
                RtfStr.SelectionFont = boldFont
                RtfStr.AppendText(">Sent: ")
                RtfStr.SelectionFont = plainFont
                RtfStr.AppendText(Items.iTime & ControlChars.CrLf)
                RtfStr.SelectionFont = boldFont
                RtfStr.AppendText(">To: ")
                RtfStr.SelectionFont = plainFont
                RtfStr.AppendText(Items.ToName & ControlChars.CrLf)
                RtfStr.SelectionFont = boldFont
                RtfStr.AppendText(">Subject: ")
                RtfStr.SelectionFont = plainFont
                RtfStr.AppendText(SubjectStr & ControlChars.CrLf)
                RtfStr.AppendText(ControlChars.CrLf)

                For X = 0 To strarray.Length - 1
                    RtfStr.AppendText(">" & strarray(X) & LineBreak)
                Next

                RtfStr = Nothing

                ChatDlg.TextBox1.Text = "FW:" & SubjectStr
                ChatDlg.Text = "Forward Message"
                If (ChatDlg.ShowDialog = DialogResult.OK) Then
                    Cli.SendPopupMsg(Cli.m_SessionID, ChatDlg.m_Name, ChatDlg.m_Subject, ChatDlg.m_Msg, 0)
                    If Not m_DbObj Is Nothing Then
                        m_DbObj.UpdateMsgStatus(DB_Items, "FORWARD")
                    End If
                End If
            Next
        ElseIf ListCtl.SelectedItems.Count > 1 Then
            MsgBox("Must only Select One Message to Forward at a time", MsgBoxStyle.OkOnly, "Error")
        Else

            MsgBox("Must Select a message to Forward", MsgBoxStyle.OkOnly, "Error")
        End If
    End Sub

    ''' <summary>
    ''' The Delete key runs the same confirmation and delete as the toolbar and the context menu.
    ''' </summary>
    Private Sub ListCtl_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ListCtl.KeyUp
        If e.KeyCode = Keys.Delete Then
            DeleteSelectedMessages()
        End If
    End Sub

    ''' <summary>
    ''' For each selected item, while connected, it marks the message read (with the server only if
    ''' it was NEW, in the local store always). It then shows the sender, subject and body in the
    ''' detail panes. With several items selected, the panes end up showing the last one.
    ''' </summary>
    Private Sub ListCtl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListCtl.Click

        Dim item As ListViewItem
        Dim Items As ALERT_MSG
        Dim DB_Items As ALERT_MSG_DB

        Dim str As String
        For Each item In ListCtl.SelectedItems

            DB_Items = item.Tag
            Items = DB_Items.Obj

            If (Cli.m_Status <> eSocketStatus.SocketClosed) Then
                item.Font = New Font(Me.ListCtl.Font, FontStyle.Regular)
                If DB_Items.Status = "NEW" Then
                    Cli.SendMessage(HDR_TP.SESSION_TP, HDR_VAR.MESSAGE_UPDATE_STATUS_VAR, Items.Sequence, STATUS_DB.MSG_READ)

                End If
                If Not m_DbObj Is Nothing Then
                    m_DbObj.UpdateMsgStatus(DB_Items, "READ")
                End If
            Else
                Beep()
            End If


            FromCtl.Text = Items.FromName
            With RtfCtl
                .Clear()
                .SelectionIndent = 0


                If (Items.DataObj.GetType() Is GetType(String)) Then
                    str = CType(Items.DataObj, String)
                    .AppendText(str & ControlChars.CrLf)
                    SubjectCtl.Text = Items.Str2
                ElseIf (Items.DataObj.GetType() Is GetType(SYSTEM_ALERT_MSG)) Then
                    Dim uInfo As SYSTEM_ALERT_MSG
                    uInfo = CType(Items.DataObj, SYSTEM_ALERT_MSG)
                    .AppendText(uInfo.Msg & ControlChars.CrLf)
                    SubjectCtl.Text = uInfo.Subject
                ElseIf (Items.DataObj.GetType() Is GetType(FILE_ALERT_MSG)) Then
                    Dim uInfo As FILE_ALERT_MSG
                    uInfo = CType(Items.DataObj, FILE_ALERT_MSG)
                    .AppendText(uInfo.Msg & ControlChars.CrLf)
                    SubjectCtl.Text = uInfo.Str1 & " / " & uInfo.Str2

                End If



                .SelectionIndent = 0
                .SelectionColor = Color.Black
            End With

        Next

    End Sub

    ''' <summary>
    ''' Last clicked column. Starting at -1 means the first click on any column never flips the
    ''' order.
    ''' </summary>
    Private col As Integer = -1

    ''' <summary>
    ''' Clicking the same column twice flips between ascending and descending. A new column keeps
    ''' the current order. Example: clicking column 2 twice in ascending order ends with a
    ''' descending comparer on column 2.
    ''' </summary>
    Private Sub ListView1_ColumnClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListCtl.ColumnClick

        If e.Column = col Then
            If Me.ListCtl.Sorting = SortOrder.Ascending Then
                Me.ListCtl.Sorting = SortOrder.Descending
            Else
                Me.ListCtl.Sorting = SortOrder.Ascending
            End If

        End If
        col = e.Column
        Select Case Me.ListCtl.Sorting
            Case SortOrder.Ascending
                Me.ListCtl.ListViewItemSorter = New ListViewItemAscComparer(e.Column)
            Case SortOrder.Descending
                Me.ListCtl.ListViewItemSorter = New ListViewItemDesComparer(e.Column)
        End Select
    End Sub

    ''' <summary>
    ''' Sets the list filter to the node text and reloads the list. The Users root lists all
    ''' messages, and a user or application node lists that sender's messages. The Groups root,
    ''' group children and the Applications root leave the list as it is, though the filter still
    ''' changes. m_UpdateList is set for the duration so the reload opens no popups.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        Dim NodeTxt As String = TreeView1.SelectedNode.Text
        Dim ParentText As String
        m_UpdateList = True

        m_DisplayTreeUser = NodeTxt
        Select Case NodeTxt
            Case "Groups"
            Case "Users"
                ListCtl.Items.Clear()
                GetMessagesFromDB()
            Case Else
                If Not TreeView1.SelectedNode.Parent Is Nothing Then
                    ParentText = TreeView1.SelectedNode.Parent.Text
                    If ParentText <> "Groups" Then
                        ListCtl.Items.Clear()
                        GetMessagesFromDB(NodeTxt)
                    End If
                End If
        End Select
        m_UpdateList = False
    End Sub
End Class
