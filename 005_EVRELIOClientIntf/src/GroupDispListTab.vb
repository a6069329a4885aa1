' Shows one group's name and description and lists the logon names of the users belonging to it.
' The constructor taking a name loads the group, and the Load handler then fills the list. If no
' group was loaded, the list stays empty.
Imports EVRELIO.DataBase
Imports EVRELIO.Strucks.Strucks
Imports System.Windows.Forms

Public Class GroupDispListTab
    Inherits System.Windows.Forms.UserControl


    Dim db As AlertDBRemote
    Dim gGroup As GROUP_INFO


    Sub New(ByRef dbaseptr As AlertDBRemote)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        db = dbaseptr
    End Sub

    Sub New(ByRef dbaseptr As AlertDBRemote, ByRef name As String)
        Me.New(dbaseptr)
        gGroup = db.GetGroup(name)
        If gGroup Is Nothing Then
            MessageBox.Show("Group " & name & " Not Found!", "", MessageBoxButtons.OK)
            Exit Sub
        End If
        TextLabel1.Text = gGroup.Name
        TextLabel2.Text = gGroup.Description
    End Sub

    Private Sub GroupDispListTab_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FillUserList()
    End Sub


    ''' <summary>
    ''' Each user's Groups array is read at the group's Index, and a value of 1 marks membership.
    ''' Each member becomes an item tagged with its USER_INFO record. Items are appended without
    ''' clearing, so calling this again repeats rows.
    ''' </summary>
    Public Sub FillUserList()
        Dim theseUsers As USER_INFO()
        Dim thisUser As USER_INFO
        Dim item As ListViewItem

        theseUsers = db.GetAllUsers()
        ' A missing user array or group leaves the list untouched.
        If theseUsers Is Nothing OrElse gGroup Is Nothing Then
            Exit Sub
        End If
        If theseUsers.Length > 0 Then
            For Each thisUser In theseUsers
                item = New ListViewItem(thisUser.LogonName)
                If thisUser.Groups(gGroup.Index) = 1 Then
                    item.Tag = thisUser
                    Me.GroupsList.Items.Add(item)
                End If
            Next
        End If
    End Sub

End Class
