' Edits which users belong to one group. The constructor looks the group up by name, and on Load
' FillUserList lists every user in GroupsList and copies current members into UsersList, marking
' them yellow, checked and with image 1. AddBtn and DelBtn move selected users between the lists
' and keep that marking in step, matching users by logon name. Nothing is stored until BtnSave
' writes each user's flag from the Checked state in GroupsList.
Imports EVRELIO.Strucks.Strucks
Imports EVRELIO.DataBase
Partial Public Class GroupAddUsers

    Public Sub New(ByRef dbaseptr As AlertDBRemote)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        db = dbaseptr
    End Sub
    Public Sub New(ByRef dbaseptr As AlertDBRemote, ByRef name As String)
        Me.New(dbaseptr)
        gGroup = db.GetGroup(name)
        ' If the lookup fails, gGroup stays Nothing, so FillUserList shows no users on Load.
        If gGroup Is Nothing Then
            MessageBox.Show("Group Not Found?", "", MessageBoxButtons.OK)
            Return
        End If
    End Sub

    Private db As AlertDBRemote
    ''' <summary>
    ''' Its Index picks the entry in each user's Groups array that is read as 1 for a member and
    ''' written as 1 or 0 by BtnSave.
    ''' </summary>
    Private gGroup As GROUP_INFO
    Private OldName As String
    Private Status As Integer
    Private UsersTbl() As USER_INFO
    Private Sub GroupAddUsers_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FillUserList()
    End Sub
    Public Sub FillUserList()
        ' Without a group there is no membership to show.
        If gGroup Is Nothing Then Return
        UsersTbl = db.GetAllUsers
        If UsersTbl Is Nothing Then Return
        If UsersTbl.Length > 0 Then
            Dim it As USER_INFO
            For Each it In UsersTbl
                Dim LI As New ListViewItem(it.LogonName)
                ' GroupsList keeps every user, members or not, so BtnSave can also clear the flag
                ' for users who were removed.
                If it.Groups(gGroup.Index) = 1 Then
                    Dim LV As New ListViewItem(it.LogonName)
                    LV.Tag = it
                    UsersList.Items.Add(LV)
                    LI.BackColor = Color.Yellow
                    LI.ImageIndex = 1
                    LI.Checked = True
                End If
                LI.Tag = it
                GroupsList.Items.Add(LI)
            Next it
        End If
    End Sub
    Private Sub AddBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddBtn.Click
        Dim selIt As ListView.SelectedListViewItemCollection = GroupsList.SelectedItems
        Dim it As ListViewItem
        Dim LV As ListViewItem
        For Each it In selIt
            ' A new ListViewItem has ImageIndex -1, so users already marked as members are skipped
            ' and no duplicate rows reach UsersList.
            If it.ImageIndex = -1 Then
                LV = New ListViewItem(it.Text)
                LV.Tag = it.Tag
                it.BackColor = Color.Yellow
                it.ImageIndex = 1
                it.Checked = True
                UsersList.Items.Add(LV)
            End If
        Next it
    End Sub

    Private Sub DelBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles DelBtn.Click
        Dim selIt As ListView.SelectedListViewItemCollection = UsersList.SelectedItems
        Dim it As ListViewItem
        Dim i As Integer
        For Each it In selIt
            UsersList.Items.Remove(it)
            For i = 0 To GroupsList.Items.Count - 1
                ' The row in UsersList is a separate item from the GroupsList row, so the two are
                ' matched by their text.
                If GroupsList.Items(i).Text = it.Text Then
                    GroupsList.Items(i).BackColor = Color.White
                    GroupsList.Items(i).ImageIndex = -1
                    GroupsList.Items(i).Checked = False
                End If
            Next i
        Next it
    End Sub
    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        Dim li As ListViewItem
        Dim it As USER_INFO
        For Each li In GroupsList.Items
            ' Each user is read again from the database, and only the flag for this group is
            ' changed before the record is written back.
            it = db.GetUser(li.Text)
            If li.Checked = True Then
                it.Groups(gGroup.Index) = 1
            Else
                it.Groups(gGroup.Index) = 0
            End If
            db.ModUser(li.Text, it)
        Next li
    End Sub
End Class
