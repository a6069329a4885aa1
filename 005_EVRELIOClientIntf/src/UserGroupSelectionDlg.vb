' Lets the user choose users and groups for a notify list kept as comma-separated "G-name" and
' "U-name" records. On load, all groups and then all users are fetched from the database object
' and listed in GroupsList. Any entry whose record appears in the incoming list is also copied to
' UsersList and highlighted yellow. The Add and Delete buttons move entries between the two lists,
' keeping each entry's selected flag and highlight in step. Save rebuilds m_NotifyList from
' UsersList in display order and closes with OK.
Imports EVRELIO.DataBase
Imports EVRELIO.Strucks.Strucks

Public Class UserGroupSelectionDlg
    Inherits System.Windows.Forms.Form
    Dim db As AlertDBRemote

    ''' <summary>
    ''' Type is 1 for a group and 0 for a user. Selected is true while the entry sits in UsersList.
    ''' Item holds a GROUP_INFO with the name and slot index, for users too. One instance is the Tag
    ''' of both list views' items, so a change made through either list is seen by the other.
    ''' </summary>
    Private Class ItemInfo
        Public type As Integer
        Public selected As Boolean
        Public item As Object
    End Class

    ''' <summary>
    ''' Holds the records split from the notify list. When the first constructor is used, these are
    ''' 51 Nothing slots, which is why the fill loops skip Nothing.
    ''' </summary>
    Public UserGroups(50) As String
    Public m_NotifyList As String
    ''' <summary>
    ''' Groups and users share these slots. Groups take the first indices and users follow on from
    ''' GroupIndex. Each fill grows the array to hold what it adds.
    ''' </summary>
    Dim GroupItems(50) As ItemInfo

    ''' <summary>
    ''' Next free slot in GroupItems; Load resets it so groups start at slot 0.
    ''' </summary>
    Dim GroupIndex As Integer = 0

    Public Sub New(ByRef dbaseptr As AlertDBRemote)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        db = dbaseptr
    End Sub

    Public Sub New(ByRef dbaseptr As AlertDBRemote, ByRef NotifyList As String)
        Me.New(dbaseptr)
        m_NotifyList = NotifyList
        ' For example, "G-Admins,U-jsmith" gives two records. An empty list gives one empty record
        ' that matches nothing.
        UserGroups = m_NotifyList.Split(","c)
    End Sub

    Public Sub FillGroupList()
        Dim ginfo As GROUP_INFO
        Dim groups As GROUP_INFO() = db.GetAllGroups()
        If (groups Is Nothing) Then
            Return
        End If
        If (groups.Length > 0) Then
            ' This is an upper bound, so one spare slot remains: with GroupIndex 0 and 3 groups,
            ' slots 0 to 3 exist.
            ReDim Preserve GroupItems(GroupIndex + groups.Length)
            For Each ginfo In groups
                ' An entry is added only when its slot is empty; a filled slot is skipped without
                ' advancing GroupIndex.
                If (GroupItems(GroupIndex) Is Nothing) Then

                    GroupItems(GroupIndex) = New ItemInfo
                    Dim ginforec As New GROUP_INFO
                    ginforec.Name = ginfo.Name
                    ginforec.Index = GroupIndex
                    GroupItems(GroupIndex).type = 1
                    GroupItems(GroupIndex).item = ginforec

                    Dim litem As New System.Windows.Forms.ListViewItem(ginforec.Name)
                    For Each rec As String In UserGroups
                        If rec Is Nothing Then Continue For
                        ' The limit of 2 splits at the first dash only, so "G-Sales-East" gives
                        ' "G" and "Sales-East".
                        Dim fields As String() = rec.Split(New Char() {"-"c}, 2)
                        If (fields(0) = "G") Then
                            If (fields(1) = ginforec.Name) Then
                                ' A ListViewItem can belong to only one ListView, so UsersList
                                ' gets its own item that shares the same ItemInfo Tag.
                                Dim GroupItem As New System.Windows.Forms.ListViewItem(ginforec.Name)
                                GroupItem.Tag = GroupItems(GroupIndex)
                                GroupItem.ImageIndex = 1
                                Me.UsersList.Items.Add(GroupItem)
                                GroupItems(GroupIndex).selected = True

                                litem.BackColor = System.Drawing.Color.Yellow

                            End If
                        End If

                    Next

                    litem.ImageIndex = 1
                    litem.Tag = GroupItems(GroupIndex)
                    Me.GroupsList.Items.Add(litem)
                    GroupIndex += 1
                End If
            Next
        End If
    End Sub

    Public Sub FillUserList()
        Dim uinfo As USER_INFO
        Dim users As USER_INFO() = db.GetAllUsers()
        If (users Is Nothing) Then
            Return
        End If
        If (users.Length > 0) Then
            ' Users follow groups: after 3 groups, 2 users take slots 3 and 4.
            ReDim Preserve GroupItems(GroupIndex + users.Length)
            For Each uinfo In users
                If (GroupItems(GroupIndex) Is Nothing) Then
                    GroupItems(GroupIndex) = New ItemInfo
                    Dim ginforec As New GROUP_INFO
                    ' The logon name is what "U-" records are matched against and what Save writes
                    ' back.
                    ginforec.Name = uinfo.LogonName
                    ginforec.Index = GroupIndex
                    GroupItems(GroupIndex).type = 0
                    GroupItems(GroupIndex).item = ginforec

                    Dim litem As New System.Windows.Forms.ListViewItem(ginforec.Name)
                    For Each rec As String In UserGroups
                        If rec Is Nothing Then Continue For
                        Dim fields As String() = rec.Split(New Char() {"-"c}, 2)
                        If (fields(0) = "U") Then
                            If (fields(1) = ginforec.Name) Then
                                Dim GroupItem As New System.Windows.Forms.ListViewItem(ginforec.Name)
                                GroupItem.Tag = GroupItems(GroupIndex)
                                GroupItem.ImageIndex = 0
                                Me.UsersList.Items.Add(GroupItem)
                                GroupItems(GroupIndex).selected = True
                                litem.BackColor = System.Drawing.Color.Yellow

                            End If
                        End If
                    Next

                    litem.ImageIndex = 0
                    litem.Tag = GroupItems(GroupIndex)
                    Me.GroupsList.Items.Add(litem)
                    GroupIndex += 1
                End If
            Next
        End If
    End Sub

    Private Sub UserGroupSelectionDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        GroupIndex = 0
        FillGroupList()
        FillUserList()
    End Sub

    Private Sub AddBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddBtn.Click
        Dim selitems As System.Windows.Forms.ListView.SelectedListViewItemCollection
        selitems = GroupsList.SelectedItems
        Dim selitem As ListViewItem

        For Each selitem In selitems
            Dim item As ItemInfo = selitem.Tag
            ' Entries already in UsersList are skipped, so no name is listed twice.
            If (item.selected = False) Then
                item.selected = True
                Dim lItem As New System.Windows.Forms.ListViewItem(selitem.Text)
                lItem.Tag = selitem.Tag
                lItem.ImageIndex = selitem.ImageIndex
                selitem.BackColor = System.Drawing.Color.Yellow
                Me.UsersList.Items.Add(lItem)
            End If
        Next
    End Sub

    Private Sub DelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DelBtn.Click
        Dim selitems As System.Windows.Forms.ListView.SelectedListViewItemCollection
        selitems = UsersList.SelectedItems
        Dim selitem As System.Windows.Forms.ListViewItem

        For Each selitem In selitems
            Me.UsersList.Items.Remove(selitem)
            Dim I As Integer
            For I = 0 To GroupsList.Items.Count - 1
                ' The match is by display text. Clearing the shared selected flag lets the entry
                ' be added again.
                If (GroupsList.Items(I).Text = selitem.Text) Then
                    Dim item As ItemInfo = selitem.Tag
                    item.selected = False
                    GroupsList.Items(I).BackColor = System.Drawing.Color.White
                End If
            Next
        Next
    End Sub

    Private Sub SaveBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveBtn.Click
        Dim item As ListViewItem
        Dim items As ListView.ListViewItemCollection = UsersList.Items
        Dim lItem As ItemInfo
        ' The list is rebuilt from scratch, with a comma only between records. For example, group
        ' Admins followed by user jsmith gives "G-Admins,U-jsmith".
        m_NotifyList = ""
        For Each item In items
            lItem = item.Tag
            If (m_NotifyList.Length > 0) Then
                m_NotifyList += ","
            End If
            Select Case lItem.type
                Case 0
                    m_NotifyList += "U-" + item.Text
                Case 1
                    m_NotifyList += "G-" + item.Text
            End Select
        Next
        ' The caller reads m_NotifyList once the dialog returns OK.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

End Class
