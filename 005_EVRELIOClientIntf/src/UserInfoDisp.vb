Imports EVRELIO.DataBase
Imports EVRELIO.Strucks.Strucks

''' <summary>
''' Read-only view of one user for the tree's right panel, one row a field.
''' </summary>
Public Class UserInfoDisp

    Dim db As AlertDBRemote
    Dim gUser As USER_INFO

    Sub New(ByRef dbaseptr As AlertDBRemote, ByVal name As String)
        MyBase.New()
        InitializeComponent()
        db = dbaseptr
        gUser = db.GetUser(name)
        ' With no such user the list stays empty, but the constructor still returns normally, so
        ' the control can be shown blank.
        If gUser Is Nothing Then
            MessageBox.Show("User " & name & " Not Found!", "", MessageBoxButtons.OK)
            Exit Sub
        End If
        Dim groups As String = ""
        Dim gInfo() As GROUP_INFO = db.GetAllGroups
        If Not gInfo Is Nothing Then
            For Each g As GROUP_INFO In gInfo
                ' Groups is indexed by each group's Index, not by its position in GetAllGroups,
                ' and 1 marks membership. Names are joined with commas: members of groups A and B
                ' get "A,B".
                If gUser.Groups(g.Index) = 1 Then groups &= IIf(groups = "", "", ",") & g.Name
            Next
        End If
        With gUser
            AddRow("Logon", .LogonName)
            AddRow("First", .FirstName)
            AddRow("Last", .LastName)
            AddRow("Description", .Description)
            AddRow("Groups", groups)
            ' An X marks a channel that is switched on. The bracketed number is the level bit mask
            ' (1 info, 2 warning, 4 critical), so 5 means info and critical.
            AddRow("Email", IIf(.Email_Send, "X ", "") & .Email_Address & " (" & .Email_Level & ")")
            AddRow("Text", IIf(.Text_Send, "X ", "") & .Text_Address & " (" & .Text_Level & ")")
            AddRow("Popup", IIf(.Popup_Send, "X ", "") & "(" & .Popup_Level & ")")
            AddRow("Alternative User", .AlternativeUser)
            ' AddRow takes a String, so Booleans and numbers appear in their default text form,
            ' such as "True".
            AddRow("Require Response", .RequireResponce)
            AddRow("Interval Time", .IntervalTime)
            AddRow("Max Send", .MaxSend)
            AddRow("Change Password", .ChangePassword)
        End With
    End Sub

    Private Sub AddRow(ByVal field As String, ByVal value As String)
        Dim item As New ListViewItem(field)
        item.SubItems.Add(value)
        UserList.Items.Add(item)
    End Sub

End Class
