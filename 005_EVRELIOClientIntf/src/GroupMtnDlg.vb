Imports EVRELIO.Strucks.Strucks
Imports EVRELIO.DataBase
Partial Public Class GroupMtnDlg

    Public Sub New(ByRef dbaseptr As AlertDBRemote)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        db = dbaseptr
    End Sub
    ''' <summary>
    ''' In edit mode the fields are filled from the stored group and the name box is locked, so a
    ''' save changes only the description.
    ''' </summary>
    Public Sub New(ByRef dbaseptr As AlertDBRemote, ByRef name As String)
        Me.New(dbaseptr)
        gGroup = db.GetGroup(name)
        If gGroup Is Nothing Then
            MessageBox.Show("Group Not Found?", "", MessageBoxButtons.OK)
            Return
        End If
        TextBox1.Text = gGroup.Name
        TextBox2.Text = gGroup.Description
        OldName = gGroup.Name
        Status = 1
        TextBox1.Enabled = False
    End Sub

    Private db As AlertDBRemote
    Private gGroup As GROUP_INFO
    Private OldName As String
    Private Status As Integer
    Public Function FindAvailableGroupIndex() As Integer
        Dim it As GROUP_INFO
        Dim TmpList() As GROUP_INFO
        Dim gList() As GROUP_INFO = db.GetAllGroups
        ' Holds slots 0 to 50, so every stored group index must fall in that range.
        TmpList = New GROUP_INFO(50) {}
        Dim Index As Integer = -1
        Dim i As Integer
        Dim last As Integer = 0
        If gList Is Nothing Then Return 0
        If gList.Length > 0 Then
            For Each it In gList
                i = it.Index
                If TmpList(i) Is Nothing Then
                    TmpList(i) = New GROUP_INFO
                    TmpList(i).Name = it.Name
                    TmpList(i).Index = i
                    last = i
                End If
            Next it
        Else
            Return 0
        End If
        ' last is the index of the final group in list order. For example, indices 0, 1, 3 give 2,
        ' and 0, 1, 2 give 3. Returns -1 when slots 0 to last+1, at most 50, are all taken.
        For i = 0 To Math.Min(last + 1, TmpList.GetUpperBound(0))
            If TmpList(i) Is Nothing Then Return i
        Next i
        Return Index
    End Function

    Public Function GetGroup() As GROUP_INFO
        Return gGroup
    End Function
    ''' <summary>
    ''' New names are stored upper case. An existing name, or no free index, keeps the dialog open
    ''' and resets gGroup, so the next Save tries again as a new group.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If gGroup Is Nothing Then
            gGroup = New GROUP_INFO
            gGroup.Name = TextBox1.Text.ToUpper
            gGroup.Description = TextBox2.Text
            gGroup.Index = FindAvailableGroupIndex()
            If gGroup.Index < 0 Then
                MsgBox("No Free Group Slot", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Error")
                gGroup = Nothing
                Return
            End If
            Dim it As GROUP_INFO
            it = db.GetGroup(gGroup.Name)
            If Not it Is Nothing Then
                MsgBox("Group Already Exists", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Error")
                gGroup = Nothing
                Return
            End If
            db.AddGroup(gGroup)
        Else
            gGroup.Name = TextBox1.Text
            gGroup.Description = TextBox2.Text
            db.ModGroup(gGroup)
        End If
        ' OK is set only after a successful add or modify.
        DialogResult = System.Windows.Forms.DialogResult.OK
        Close()

    End Sub

End Class
