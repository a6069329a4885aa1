' Shows the users, groups and error maps held by the remote database object as a tree with three
' fixed roots, and fills the right-hand panel with either a shared list of every record in a
' category or a detail control for one chosen item. Load creates the roots and fills them from
' DBObj, so the tree update methods can only run after the first Load. Session messages enter
' through UpdateSessionInfo, which marshals them onto the control's thread before
' UpdateSessionInfoObj passes them to the user and group tree methods. The context menu is rebuilt
' on each popup and the Add, Modify and Delete handlers call the database, change the tree and
' then redraw the panel. Nodes are identified by their text alone: a root by its own text, and a
' child by the text of its parent.
Imports EVRELIO.DataBase
Imports EVRELIO.Strucks.Strucks
Imports System.Windows.Forms.ImageList
Imports System.Text.RegularExpressions

Public Class UserTabPage

    ''' <summary>
    ''' Root nodes created by Load. They stay Nothing until then, so a session message that arrives
    ''' before the first Load cannot be placed in the tree.
    ''' </summary>
    Dim hTreeUser As TreeNode
    Dim hTreeGroup As TreeNode
    Dim hTreeError As TreeNode
    ''' <summary>
    ''' Every handler returns early when this is Nothing. GetUsersListView sets it to Nothing on any
    ''' exception, and from then on every database-backed action and the panel redraw do nothing.
    ''' </summary>
    Public DBObj As AlertDBRemote
    ''' <summary>
    ''' A single list view that serves all three categories. Each Get*ListView call clears and
    ''' rebuilds its columns and rows. It is declared WithEvents so that the ColumnClick sort
    ''' handler is attached to it.
    ''' </summary>
    Dim WithEvents m_ListView As ListView
    Dim m_TabControl As TabControl
    ''' <summary>
    ''' These fields get a new item on each popup. Their click handlers are attached with AddHandler
    ''' in ContextMenu1_Popup rather than with Handles clauses.
    ''' </summary>
    Private WithEvents MenuAdd As MenuItem
    Private WithEvents MenuMod As MenuItem
    Private WithEvents MenuDel As MenuItem
    Private WithEvents MenuStat As MenuItem
    Private WithEvents MenuSend As MenuItem

    ''' <summary>
    ''' Set only by the constructor and passed on unchanged to SendMsgDlg.
    ''' </summary>
    Private m_Dbinx As Integer = -1

    ''' <summary>
    ''' Its signature matches UpdateSessionInfoObj, so Invoke can run that method on the control's
    ''' thread.
    ''' </summary>
    Public Delegate Sub UpdateSessionInfoDelegate(ByRef msg As ALERT_MSG)

    ''' <summary>
    ''' DBObj is stored before InitializeComponent and before any Load, because the Fill*Tree
    ''' methods read it. When Obj is Nothing, the three roots are still created but left empty.
    ''' </summary>
    Public Sub New(ByVal inx As Integer, ByRef Obj As AlertDBRemote)
        MyBase.New()
        DBObj = Obj
        m_Dbinx = inx
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' The runtime type of DataObj picks the branch, so DataObj must not be Nothing. MOD_VAR
    ''' messages and error map messages leave the tree as it is.
    ''' </summary>
    Public Sub UpdateTReeInfo(ByRef msg As ALERT_MSG)

        ' Is compares exact runtime types, so a type derived from USER_INFO would match none of
        ' the branches.
        If msg.DataObj.GetType Is GetType(USER_INFO) Then
            Dim user As USER_INFO = msg.DataObj
            Dim userSInfo As New UserSessionInfo
            userSInfo.Name = user.LogonName
            ' IS_SOCKET is required. UpdateTreeUser searches for an existing node only for
            ' IS_SOCKET, and DelTreeUser removes only for IS_SOCKET.
            userSInfo.From_ID = HDR_ID.IS_SOCKET
            ' UpdateTreeUser has no case for Changed, so it falls to image 10. For an ADD_VAR of
            ' "bob", an existing "bob" node gets icon 10 and no second node is added; if there is
            ' no "bob" node, one is appended with icon 10.
            userSInfo.Status = USTATUS.Changed
            Select Case msg.Msg_Var
                Case HDR_VAR.ADD_VAR
                    UpdateTreeUser(userSInfo)
                Case HDR_VAR.DEL_VAR
                    DelTreeUser(userSInfo)
                Case HDR_VAR.MOD_VAR
            End Select
        ElseIf msg.DataObj.GetType Is GetType(GROUP_INFO) Then
            ' UpdateTreeGroup skips names that are already present, so a repeated ADD_VAR for a
            ' group adds no duplicate.
            Dim group As GROUP_INFO = msg.DataObj
            Select Case msg.Msg_Var
                Case HDR_VAR.ADD_VAR
                    UpdateTreeGroup(group.Name)
                Case HDR_VAR.DEL_VAR
                    DelTreeGroup(group.Name)
                Case HDR_VAR.MOD_VAR
            End Select
        ElseIf msg.DataObj.GetType Is GetType(ERRORMAP_INFO) Then
            Dim errormap As ERRORMAP_INFO = msg.DataObj
        End If

    End Sub

    ''' <summary>
    ''' Me.Invoke runs the delegate on the thread that owns the control's handle and waits until it
    ''' finishes. This lets callers on other threads change the tree, which must only be changed on
    ''' that thread.
    ''' </summary>
    Public Sub UpdateSessionInfo(ByRef msg As ALERT_MSG)
        Dim d As New UpdateSessionInfoDelegate(AddressOf UpdateSessionInfoObj)
        Me.Invoke(d, New Object() {msg})
    End Sub

    ''' <summary>
    ''' ACK_VAR, USERLIST_VAR and DBase messages are ignored. CONNECT_VAR and DISCONNECT_VAR carry
    ''' one UserSessionInfo, while ALLUSERLIST_VAR carries an array.
    ''' </summary>
    Public Sub UpdateSessionInfoObj(ByRef msg As ALERT_MSG)

        Select Case msg.Msg_Type
            Case HDR_TP.SESSION_TP
                Select Case msg.Msg_Var
                    Case HDR_VAR.ACK_VAR
                    Case HDR_VAR.ADD_VAR
                        UpdateTReeInfo(msg)
                    Case HDR_VAR.DEL_VAR
                        UpdateTReeInfo(msg)
                    Case HDR_VAR.MOD_VAR
                        UpdateTReeInfo(msg)
                    Case HDR_VAR.CONNECT_VAR
                        ' The sender's own From_ID and Status are passed through as they arrive. A
                        ' Connected status with From_ID IS_SOCKET sets icon 8 on a known name, and
                        ' Disconnected sets icon 9.
                        Dim uInfo As UserSessionInfo = msg.DataObj
                        UpdateTreeUser(uInfo)
                    Case HDR_VAR.DISCONNECT_VAR
                        Dim uInfo As UserSessionInfo = msg.DataObj
                        UpdateTreeUser(uInfo)
                    Case HDR_VAR.ALLUSERLIST_VAR
                        ' The whole session table is sent as one array and merged into the tree.
                        ' Existing nodes are not cleared first.
                        Dim user() As UserSessionInfo = msg.DataObj
                        PopulateUserTree(user)
                    Case HDR_VAR.USERLIST_VAR
                End Select
            Case HDR_TP.DBase
        End Select
    End Sub

    ''' <summary>
    ''' A name that is already in the tree has its icon updated in place, and an unknown name is
    ''' appended. A Nothing array, as opposed to Nothing elements, would fail in For Each.
    ''' </summary>
    Public Sub PopulateUserTree(ByRef user() As UserSessionInfo)
        For Each u As UserSessionInfo In user
            ' The server's session table keeps Nothing in freed slots.
            If u Is Nothing Then Continue For
            UpdateTreeUser(u)
        Next u
    End Sub

    Public Sub DelTreeUser(ByRef uInfo As UserSessionInfo)
        ' Only the first node with a matching name is removed. The Return after Remove matters,
        ' because removing a node shifts later indices while the loop's upper bound was fixed at
        ' the start.
        If uInfo.From_ID = HDR_ID.IS_REMOTTING Then Return
        If uInfo.From_ID = HDR_ID.IS_SOCKET Then
            For i As Integer = 0 To hTreeUser.Nodes.Count - 1
                If hTreeUser.Nodes(i).Text = uInfo.Name Then
                    hTreeUser.Nodes.Remove(hTreeUser.Nodes(i))
                    Return
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' For an existing node, the image follows the status: Disconnected 9, Connected 8, anything
    ''' else 10. IS_REMOTTING messages are ignored. An IS_SOCKET message with an unknown name, and
    ''' any message from another sender, appends a new node.
    ''' </summary>
    Public Sub UpdateTreeUser(ByRef uInfo As UserSessionInfo)
        ' The search stops at the first node whose text equals the name. With IS_SOCKET and a
        ' status of Disconnected for a known "bob", the node gets 9/9 and the method returns, so
        ' nothing is appended.
        Dim hTree As TreeNode
        If uInfo.From_ID = HDR_ID.IS_REMOTTING Then Return

        If uInfo.From_ID = HDR_ID.IS_SOCKET Then
            For i As Integer = 0 To hTreeUser.Nodes.Count - 1
                If hTreeUser.Nodes(i).Text = uInfo.Name Then
                    Select Case uInfo.Status
                        Case EVRELIO.Strucks.Strucks.USTATUS.Disconnected
                            hTreeUser.Nodes(i).ImageIndex = 9
                            hTreeUser.Nodes(i).SelectedImageIndex = 9
                        Case EVRELIO.Strucks.Strucks.USTATUS.Connected
                            hTreeUser.Nodes(i).ImageIndex = 8
                            hTreeUser.Nodes(i).SelectedImageIndex = 8
                        Case Else
                            hTreeUser.Nodes(i).ImageIndex = 10
                            hTreeUser.Nodes(i).SelectedImageIndex = 10
                    End Select
                    Return
                End If
            Next
        End If
        ' Reached when no node matched, or when From_ID was neither IS_REMOTTING nor IS_SOCKET.
        ' The new node always gets the neutral icon 10, whatever the status, and a second message
        ' is needed to show Connected or Disconnected.
        hTree = New TreeNode
        hTree.Text = uInfo.Name
        hTree.Tag = 0
        hTree.ImageIndex = 10
        hTree.SelectedImageIndex = 10
        hTreeUser.Nodes.Add(hTree)
    End Sub

    ''' <summary>
    ''' Removes only the first group node whose text equals Name. The Return keeps the loop from
    ''' reading shifted indices after the removal.
    ''' </summary>
    Public Sub DelTreeGroup(ByRef Name As String)

        For i As Integer = 0 To hTreeGroup.Nodes.Count - 1
            If hTreeGroup.Nodes(i).Text = Name Then
                hTreeGroup.Nodes.Remove(hTreeGroup.Nodes(i))
                Return
            End If
        Next

    End Sub

    ''' <summary>
    ''' Does nothing if a node with this name exists. Otherwise it appends one with the same 2/6
    ''' images that FillGroupTree uses, so nodes added here look like the loaded ones.
    ''' </summary>
    Public Sub UpdateTreeGroup(ByRef Name As String)

        For i As Integer = 0 To hTreeGroup.Nodes.Count - 1
            If hTreeGroup.Nodes(i).Text = Name Then
                Return
            End If
        Next
        Dim hT As New TreeNode()
        hT.Text = Name
        hT.Tag = 0
        hT.ImageIndex = 2
        hT.SelectedImageIndex = 6
        hTreeGroup.Nodes.Add(hT)

    End Sub

    ''' <summary>
    ''' Guards against a second Load adding another set of roots and replacing the root fields. On a
    ''' later Load the tree is only expanded again and the Users root selected again.
    ''' </summary>
    Dim g_Loaded As Boolean = False
    Private Sub UserTabPage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If g_Loaded Then
            TreeView1.ExpandAll()
            TreeView1.SelectedNode = hTreeUser
            Return
        End If

        Try
            ' The shared list view starts with one Name column. The Get*ListView methods replace
            ' that column the first time a root is shown.
            Dim c As New ColumnHeader

            c.Text = "Name"
            m_ListView = New ListView
            m_ListView.Dock = DockStyle.Fill
            m_ListView.View = View.Details
            m_ListView.Columns.Add(c)

            m_TabControl = New TabControl
            m_TabControl.Dock = DockStyle.Fill

            ' The roots are created and filled in this order before anything is selected. Setting
            ' SelectedNode at the end raises AfterSelect, and RedrawItem then fills Panel2 with
            ' the user list.
            hTreeUser = TreeView1.Nodes.Add("Users")

            hTreeUser.ImageIndex = 1
            hTreeUser.SelectedImageIndex = 5
            FillUserTree(hTreeUser)

            hTreeGroup = TreeView1.Nodes.Add("Groups")
            hTreeGroup.ImageIndex = 2
            hTreeGroup.SelectedImageIndex = 6
            FillGroupTree(hTreeGroup)

            hTreeError = TreeView1.Nodes.Add("Error Map")
            hTreeError.ImageIndex = 3
            hTreeError.SelectedImageIndex = 7
            FillErrorTree(hTreeError)

            TreeView1.ExpandAll()
            TreeView1.SelectedNode = hTreeUser
            ' Set only after every remote fill has succeeded, so a Load that failed runs the full
            ' build again on the next Load event.
            g_Loaded = True

        Catch ex As Exception
            ' Any exception from the remote fills ends up here. The page is left with whatever
            ' roots were already added.
            MsgBox(ex.Message.ToString, MsgBoxStyle.Information, "Error: Establishing Connection")
            Return
        End Try


    End Sub

    ''' <summary>
    ''' Does not clear existing children and is called only from the first Load. Each user gets the
    ''' neutral icon 10 until a session message reports its state.
    ''' </summary>
    Private Sub FillUserTree(ByVal tree As TreeNode)
        If DBObj Is Nothing Then Return
        Dim uInfo() As USER_INFO = DBObj.GetAllUsers
        If uInfo Is Nothing OrElse uInfo.Length <= 0 Then Exit Sub
        Dim hT As TreeNode
        For Each user As USER_INFO In uInfo
            hT = New TreeNode
            hT.Text = user.LogonName
            hT.Tag = 0
            hT.ImageIndex = 10
            hT.SelectedImageIndex = 10
            tree.Nodes.Add(hT)
        Next
    End Sub

    ''' <summary>
    ''' Unlike the user and error fills, this one clears the existing group nodes first. That lets
    ''' it run again after user dialogs to reload the groups from the database. A Nothing result
    ''' keeps the current nodes.
    ''' </summary>
    Private Sub FillGroupTree(ByVal tree As TreeNode)

        If DBObj Is Nothing Then Return
        Dim gInfo() As GROUP_INFO = DBObj.GetAllGroups
        If gInfo Is Nothing Then Exit Sub
        tree.Nodes.Clear()

        If gInfo.Length > 0 Then
            Dim hT As TreeNode
            For Each group As GROUP_INFO In gInfo
                hT = New TreeNode
                hT.Text = group.Name
                hT.Tag = 0
                hT.ImageIndex = 2
                hT.SelectedImageIndex = 6

                tree.Nodes.Add(hT)
            Next
        End If
    End Sub

    Private Sub FillErrorTree(ByVal tree As TreeNode)
        If DBObj Is Nothing Then Return
        Dim maps() As ERRORMAP_INFO = DBObj.GetAllErrorsMaps
        ' The error map root is not cleared first, so this fill is only correct on a root that is
        ' still empty, as it is during Load.
        If maps Is Nothing Then Exit Sub
        If maps.Length > 0 Then
            Dim hT As TreeNode
            For Each map As ERRORMAP_INFO In maps
                hT = New TreeNode
                hT.Text = map.Name
                hT.Tag = 0
                hT.ImageIndex = 3
                hT.SelectedImageIndex = 7
                tree.Nodes.Add(hT)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only reached from the Add item, which the popup offers only on a root, so the selected
    ''' node's own text picks the branch.
    ''' </summary>
    Private Sub AddMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddMenuItem.Click
        If DBObj Is Nothing Then Return
        Select Case TreeView1.SelectedNode.Text
            Case "Users"
                Dim dlg As New UserPropertyDlg(DBObj)
                Dim res As DialogResult = dlg.ShowDialog
                If res = DialogResult.OK Then
                    Dim newUser As USER_INFO = dlg.GetUser
                    Dim u As New UserSessionInfo
                    ' With From_ID IS_SOCKET, a name that is already in the tree only has its icon
                    ' updated, so no second node is added.
                    u.From_ID = HDR_ID.IS_SOCKET
                    u.Name = newUser.LogonName
                    u.Status = USTATUS.ChangedAdd
                    UpdateTreeUser(u)
                End If
                ' Reloads the group nodes from the database whether or not the dialog was
                ' confirmed.
                FillGroupTree(hTreeGroup)
            Case "Groups"
                Dim g As New GroupMtnDlg(DBObj)
                Dim res As DialogResult = g.ShowDialog
                If res = DialogResult.OK Then
                    Dim newGr As GROUP_INFO = g.GetGroup
                    ' Appended without the duplicate check that UpdateTreeGroup makes. A later
                    ' ADD_VAR session message for the same name finds this node and adds nothing.
                    Dim hT As New TreeNode(newGr.Name)
                    hT.ImageIndex = 2
                    hT.SelectedImageIndex = 6
                    hTreeGroup.Nodes.Add(hT)
                    RefreshListView()
                End If
            Case "Error Map"
                Dim dlg As New ErrorMapDlg(DBObj)
                Dim res As DialogResult = dlg.ShowDialog
                If res = DialogResult.OK Then
                    Dim newerrorMap As ERRORMAP_INFO = dlg.GetErrorMap
                    If Not (newerrorMap Is Nothing) Then
                        Dim hT As New TreeNode(newerrorMap.Name)
                        hT.ImageIndex = 3
                        hT.SelectedImageIndex = 7
                        hTreeError.Nodes.Add(hT)
                    End If
                    RefreshListView()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Rebuilds the shared list only when a root is selected. When a child is selected, nothing is
    ''' refilled here, and callers follow with RedrawItem to rebuild the detail control.
    ''' </summary>
    Public Sub RefreshListView()
        If m_ListView Is Panel2.Controls.Item(0) Then
            m_ListView.Items.Clear()
        End If
        Select Case TreeView1.SelectedNode.Text
            Case "Users"
                GetUsersListView(TreeView1.SelectedNode.Text)
                Panel2.Controls.Add(m_ListView)
            Case "Groups"
                GetGroupsListView(TreeView1.SelectedNode.Text)
                Panel2.Controls.Add(m_ListView)
            Case "Error Map"
                GetErrorListView(TreeView1.SelectedNode.Text)
                Panel2.Controls.Add(m_ListView)
        End Select
    End Sub

    ''' <summary>
    ''' Roots cannot be modified, so they return here. For a child, the parent's text picks the
    ''' dialog, which is opened with the current name.
    ''' </summary>
    Private Sub ModifyMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModifyMenuItem.Click
        If DBObj Is Nothing Then Return
        Select Case TreeView1.SelectedNode.Text
            Case "Users"
                Return
            Case "Groups"
                Return
            Case "Error Map"
                Return
        End Select

        Select Case TreeView1.SelectedNode.Parent.Text
            Case "Users"
                Dim dlg As New UserPropertyDlg(DBObj, TreeView1.SelectedNode.Text)
                Dim res As DialogResult = dlg.ShowDialog
                If res = DialogResult.OK Then
                    Dim newUser As USER_INFO = dlg.GetUser
                    If Not (newUser Is Nothing) Then
                        ' Renaming the node comes before RedrawItem, so the detail control that
                        ' RedrawItem creates is built with the new name.
                        TreeView1.SelectedNode.Text = newUser.LogonName
                        RefreshListView()
                        RedrawItem()
                    End If
                End If
                ' Group membership is reloaded after the user dialog even when it was cancelled.
                FillGroupTree(hTreeGroup)
            Case "Groups"
                Dim gr As New GroupMtnDlg(DBObj, TreeView1.SelectedNode.Text)
                Dim res As DialogResult = gr.ShowDialog
                If res = DialogResult.OK Then
                    Dim newGr As GROUP_INFO = gr.GetGroup
                    If Not (newGr Is Nothing) Then TreeView1.SelectedNode.Text = newGr.Name
                    RefreshListView()
                    RedrawItem()
                End If
            Case "Error Map"
                Dim dlg As New ErrorMapDlg(DBObj, TreeView1.SelectedNode.Text)
                Dim res As DialogResult = dlg.ShowDialog
                If res = DialogResult.OK Then
                    Dim newMap As ERRORMAP_INFO = dlg.GetErrorMap
                    If Not (newMap Is Nothing) Then TreeView1.SelectedNode.Text = newMap.Name
                    RefreshListView()
                    RedrawItem()
                End If
        End Select
    End Sub

    Private Sub ChangeUserStatusMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If DBObj Is Nothing Then Return
        If MessageBox.Show("Change Status Of User" & TreeView1.SelectedNode.Text & " ?", "", MessageBoxButtons.YesNo) = DialogResult.Yes Then
        End If
    End Sub

    ''' <summary>
    ''' The recipient is the node text with a prefix: "U-bob" for user bob under Users, and "G-"
    ''' plus the name for any other parent. The popup offers this item only under Users and Groups.
    ''' </summary>
    Private Sub SendMessageToUser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim recipient As String
        If DBObj Is Nothing Then Return


        If TreeView1.SelectedNode.Parent.Text = "Users" Then
            recipient = "U-" & TreeView1.SelectedNode.Text
        Else
            recipient = "G-" & TreeView1.SelectedNode.Text
        End If

        Dim sendMsgDlg As New SendMsgDlg(m_Dbinx, DBObj, recipient)
        sendMsgDlg.ShowDialog()

    End Sub

    ''' <summary>
    ''' The database delete runs before the node is removed. If DelUser, DelGroup or DelErrorsMap
    ''' throws, the empty Catch leaves the node in place and skips RefreshListView.
    ''' </summary>
    Private Sub DeleteMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteMenuItem.Click
        If DBObj Is Nothing Then Return
        Try
            Select Case TreeView1.SelectedNode.Parent.Text
                Case "Users"
                    If MessageBox.Show("Delete User " & TreeView1.SelectedNode.Text & " ?", "", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        DBObj.DelUser(TreeView1.SelectedNode.Text)
                        TreeView1.SelectedNode.Remove()
                    End If
                Case "Groups"
                    If MessageBox.Show("Delete Group " & TreeView1.SelectedNode.Text & " ?", "", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        DBObj.DelGroup(TreeView1.SelectedNode.Text)
                        TreeView1.SelectedNode.Remove()
                    End If
                Case "Error Map"
                    If MessageBox.Show("Delete Error Map " & TreeView1.SelectedNode.Text & " ?", "", MessageBoxButtons.YesNo) = DialogResult.Yes Then
                        DBObj.DelErrorsMap(TreeView1.SelectedNode.Text)
                        TreeView1.SelectedNode.Remove()
                    End If

            End Select
            RefreshListView()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The type argument is not read. Four columns are always built, even when there are no maps,
    ''' so an empty list still shows its headers.
    ''' </summary>
    Private Sub GetErrorListView(ByVal type As String)
        If DBObj Is Nothing Then Return

        m_ListView.Items.Clear()
        m_ListView.Columns.Clear()

        Dim maps() As ERRORMAP_INFO = DBObj.GetAllErrorsMaps
        Dim c As New ColumnHeader
        Dim d As New ColumnHeader
        Dim e As New ColumnHeader
        Dim f As New ColumnHeader
        c.Text = "Name"
        m_ListView.Columns.Add(c)
        d.Text = "Category"
        m_ListView.Columns.Add(d)
        e.Text = "ErrorCode"
        m_ListView.Columns.Add(e)
        f.Text = "Description"
        m_ListView.Columns.Add(f)

        If maps Is Nothing OrElse maps.Length <= 0 Then Exit Sub
        For Each erinfo As ERRORMAP_INFO In maps
            Dim Lvitem As New ListViewItem
            Lvitem.Tag = 0
            Lvitem.ImageIndex = 0
            Lvitem.Text = erinfo.Name
            ' Shows the option's Type text when an option exists for this category. If the lookup
            ' returns Nothing, the raw number is shown instead.
            Dim res As OPTION_INFO = DBObj.GetOption("CategoryType", erinfo.Category)
            If Not (res Is Nothing) Then
                Lvitem.SubItems.Add(res.Type)
            Else
                Lvitem.SubItems.Add(CStr(erinfo.Category))
            End If
            ' Codes of 2 or less are shown as "User Profile" with no lookup. A code of 5 with no
            ' matching ErrorType option is shown as "Special 5".
            If erinfo.ErrorCode > 2 Then
                Dim res2 As OPTION_INFO = DBObj.GetOption("ErrorType", erinfo.ErrorCode)
                If Not (res2 Is Nothing) Then
                    Lvitem.SubItems.Add(res2.Type)
                Else
                    Lvitem.SubItems.Add("Special " & erinfo.ErrorCode)
                End If
            Else
                Lvitem.SubItems.Add("User Profile")
            End If
            Lvitem.SubItems.Add(erinfo.Description)

            m_ListView.Items.Add(Lvitem)
        Next

    End Sub

    ''' <summary>
    ''' Builds two columns, Name and Description. A group whose Description is Nothing gets a row
    ''' with only its name cell.
    ''' </summary>
    Private Sub GetGroupsListView(ByVal type As String)
        If DBObj Is Nothing Then Return
        m_ListView.Items.Clear()
        m_ListView.Columns.Clear()

        Dim gInfo() As GROUP_INFO = DBObj.GetAllGroups
        Dim c As New ColumnHeader
        Dim d As New ColumnHeader
        c.Text = "Name"
        m_ListView.Columns.Add(c)
        d.Text = "Description"
        m_ListView.Columns.Add(d)

        If gInfo Is Nothing OrElse gInfo.Length <= 0 Then Exit Sub
        For Each group As GROUP_INFO In gInfo
            Dim Lvitem As New ListViewItem
            Lvitem.Text = group.Name
            Lvitem.Tag = 0
            Lvitem.ImageIndex = 0
            If Not (group.Description Is Nothing) Then Lvitem.SubItems.Add(group.Description)
            m_ListView.Items.Add(Lvitem)
        Next

    End Sub

    ''' <summary>
    ''' Builds seven columns. The three send flags are shown as "X" when set and as an empty cell
    ''' otherwise, so every row has seven cells.
    ''' </summary>
    Private Sub GetUsersListView(ByVal type As String)
        If DBObj Is Nothing Then Return

        m_ListView.Items.Clear()
        m_ListView.Columns.Clear()
        Try
            Dim uInfo() As USER_INFO = DBObj.GetAllUsers


            Dim c As New ColumnHeader
            Dim d As New ColumnHeader
            Dim e As New ColumnHeader
            Dim f As New ColumnHeader
            Dim g As New ColumnHeader
            Dim w As New ColumnHeader
            Dim v As New ColumnHeader

            c.Text = "Logon"
            m_ListView.Columns.Add(c)
            d.Text = "First"
            m_ListView.Columns.Add(d)
            e.Text = "Last"
            m_ListView.Columns.Add(e)
            f.Text = "Description"
            m_ListView.Columns.Add(f)
            g.Text = "Email"
            m_ListView.Columns.Add(g)
            w.Text = "Text"
            m_ListView.Columns.Add(w)
            v.Text = "Popup"
            m_ListView.Columns.Add(v)

            If uInfo Is Nothing OrElse uInfo.Length <= 0 Then Exit Sub
            For Each user As USER_INFO In uInfo
                Dim Lvitem As New ListViewItem
                Lvitem.UseItemStyleForSubItems = True
                Lvitem.Tag = 0
                Lvitem.ImageIndex = 0
                Lvitem.Text = user.LogonName
                Lvitem.SubItems.Add(user.FirstName)
                Lvitem.SubItems.Add(user.LastName)
                Lvitem.SubItems.Add(user.Description)

                Lvitem.Checked = True
                If user.Email_Send Then
                    Lvitem.SubItems.Add("X")
                Else
                    Lvitem.SubItems.Add("")
                End If
                If user.Text_Send Then
                    Lvitem.SubItems.Add("X")
                Else
                    Lvitem.SubItems.Add("")
                End If
                If user.Popup_Send Then
                    Lvitem.SubItems.Add("X")
                Else
                    Lvitem.SubItems.Add("")
                End If
                m_ListView.Items.Add(Lvitem)
            Next
        Catch ex As Exception
            ' Clearing DBObj here turns off every later database action on this page, including
            ' RedrawItem, until a new object is assigned to the public field.
            DBObj = Nothing
            Return
        End Try


    End Sub

    ''' <summary>
    ''' Every selection change, including the one made in Load, rebuilds the right-hand panel.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        RedrawItem()
    End Sub
    ''' <summary>
    ''' The index of the last clicked column. Its start value of -1 means the first click on any
    ''' column never toggles the order.
    ''' </summary>
    Dim col As Integer = -1
    ''' <summary>
    ''' The right-hand panel holds one control at a time. A root shows the shared list for its
    ''' category, and a child shows a detail control built from DBObj and the node's text.
    ''' </summary>
    Private Sub RedrawItem()
        If DBObj Is Nothing Then Return

        ' The shared list is kept for reuse; a detail control is released.
        If Panel2.Controls.Count > 0 AndAlso Not Panel2.Controls(0) Is m_ListView Then Panel2.Controls(0).Dispose()
        Panel2.Controls.Clear()
        Select Case TreeView1.SelectedNode.Text
            Case "Users"
                GetUsersListView(TreeView1.SelectedNode.Text)
                Panel2.Controls.Add(m_ListView)
            Case "Groups"
                GetGroupsListView(TreeView1.SelectedNode.Text)
                Panel2.Controls.Add(m_ListView)
            Case "Error Map"
                GetErrorListView(TreeView1.SelectedNode.Text)
                Panel2.Controls.Add(m_ListView)
            Case Else
                Dim strType As String

                ' Every node below the roots has a root as its parent, so the parent's text names
                ' the category of the selected item.
                strType = TreeView1.SelectedNode.Parent.Text
                Select Case strType
                    Case "Users"
                        Dim dlg As New UserInfoDisp(DBObj, TreeView1.SelectedNode.Text)
                        Panel2.Controls.Add(dlg)
                    Case "Groups"
                        Dim dlg As New GroupDispListTab(DBObj, TreeView1.SelectedNode.Text)

                        Panel2.Controls.Add(dlg)
                    Case "Error Map"
                        Dim dlg As New ErrorTab(DBObj, TreeView1.SelectedNode.Text)

                        Panel2.Controls.Add(dlg)
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' The menu is emptied and rebuilt on each popup from the selected node. A root gets only Add.
    ''' A child gets Modify and Delete, and users and groups also get Send Message, with Add Users
    ''' to Group for groups.
    ''' </summary>
    Private Sub ContextMenu1_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContextMenu1.Popup
        ContextMenu1.MenuItems.Clear()

        Select Case TreeView1.SelectedNode.Text
            Case "Users"
                MenuAdd = ContextMenu1.MenuItems.Add("Add")
                AddHandler MenuAdd.Click, AddressOf AddMenuItem_Click
            Case "Groups"
                MenuAdd = ContextMenu1.MenuItems.Add("Add")
                AddHandler MenuAdd.Click, AddressOf AddMenuItem_Click
            Case "Error Map"
                MenuAdd = ContextMenu1.MenuItems.Add("Add")
                AddHandler MenuAdd.Click, AddressOf AddMenuItem_Click
            Case Else
                Dim strType As String

                strType = TreeView1.SelectedNode.Parent.Text
                Select Case strType
                    Case "Users"
                        MenuMod = ContextMenu1.MenuItems.Add("Modify")
                        AddHandler MenuMod.Click, AddressOf ModifyMenuItem_Click
                        MenuDel = ContextMenu1.MenuItems.Add("Delete")
                        AddHandler MenuDel.Click, AddressOf DeleteMenuItem_Click
                        MenuSend = ContextMenu1.MenuItems.Add("Send Message")
                        AddHandler MenuSend.Click, AddressOf SendMessageToUser_Click
                    Case "Groups"
                        MenuMod = ContextMenu1.MenuItems.Add("Modify")
                        AddHandler MenuMod.Click, AddressOf ModifyMenuItem_Click
                        MenuDel = ContextMenu1.MenuItems.Add("Delete")
                        AddHandler MenuDel.Click, AddressOf DeleteMenuItem_Click
                        MenuSend = ContextMenu1.MenuItems.Add("Send Message")
                        AddHandler MenuSend.Click, AddressOf SendMessageToUser_Click
                        ' MenuSend is reused for this item, so after a Groups popup the field
                        ' refers to the last item added. The click handlers are still attached to
                        ' each item separately.
                        MenuSend = ContextMenu1.MenuItems.Add("Add Users to Group")
                        AddHandler MenuSend.Click, AddressOf AddUsersToGroup_Click

                    Case "Error Map"
                        MenuMod = ContextMenu1.MenuItems.Add("Modify")
                        AddHandler MenuMod.Click, AddressOf ModifyMenuItem_Click
                        MenuDel = ContextMenu1.MenuItems.Add("Delete")
                        AddHandler MenuDel.Click, AddressOf DeleteMenuItem_Click
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' The tree is not changed after the dialog, because group membership is not shown as child
    ''' nodes.
    ''' </summary>
    Private Sub AddUsersToGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If DBObj Is Nothing Then Return
        Dim dlg As New GroupAddUsers(DBObj, TreeView1.SelectedNode.Text)
        dlg.ShowDialog()
    End Sub

    ''' <summary>
    ''' Clicking the same column again flips the order, and clicking a different column keeps the
    ''' current order for the new column. Sorting starts as None, so the first click on column 0
    ''' sets no sorter. A second click on column 0 switches to Ascending and installs
    ''' LViewItemAscComparer(0).
    ''' </summary>
    Private Sub m_ListView_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles m_ListView.ColumnClick
        If e.Column = col Then
            If Me.m_ListView.Sorting = SortOrder.Ascending Then
                Me.m_ListView.Sorting = SortOrder.Descending
            Else : Me.m_ListView.Sorting = SortOrder.Ascending
            End If
        End If
        col = e.Column ' Save the current column
        Select Case Me.m_ListView.Sorting
            Case SortOrder.Ascending
                Me.m_ListView.ListViewItemSorter = New LViewItemAscComparer(e.Column)
            Case SortOrder.Descending
                Me.m_ListView.ListViewItemSorter = New LViewItemDesComparer(e.Column)
        End Select
    End Sub

End Class
