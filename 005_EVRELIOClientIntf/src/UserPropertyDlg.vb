Imports EVRELIO.DataBase
Imports EVRELIO.Strucks.Strucks

''' <summary>
''' Adds a user, or edits the named one: names, password, the email, text and popup channels with
''' their level bits (1 info, 2 warning, 4 critical) and hour tables, groups and options. Save
''' writes with AddUser or ModUser; GetUser then returns the saved record.
''' </summary>
Public Class UserPropertyDlg

    Private db As AlertDBRemote
    Private m_User As USER_INFO
    ''' <summary>
    ''' Passed to ModUser because the logon name box may change the name.
    ''' </summary>
    Private OldName As String
    ''' <summary>
    ''' Same order as the LstGroups items, so checkbox i stands for the group whose Index is
    ''' m_Groups(i).Index in USER_INFO.Groups.
    ''' </summary>
    Private m_Groups As GROUP_INFO()
    ''' <summary>
    ''' Copies of the hour tables. DayTime edits the array it is given, so a table is taken back
    ''' only when DayTime ends with Submit.
    ''' </summary>
    Private m_EmailTime(168) As Byte
    ''' <summary>
    ''' Each table declared with (168) has 169 bytes, indexes 0 to 168. These blank tables are kept
    ''' for a new user. The edit constructor swaps them for clones of the stored ones.
    ''' </summary>
    Private m_TextTime(168) As Byte
    Private m_PopupTime(168) As Byte

    Public Sub New(ByRef dbaseptr As AlertDBRemote)
        MyBase.New()
        InitializeComponent()
        db = dbaseptr
        ' At most 10 characters can be typed. BtnSave_Click then pads or cuts the UTF-8 bytes to
        ' an 11-byte array.
        TxtPassword.MaxLength = 10
        ' Each list gets the three levels in bit order, so item i stands for bit 1 << i in
        ' ShowLevel and GetLevel.
        For Each lst As CheckedListBox In New CheckedListBox() {LstEmailLevel, LstTextLevel, LstPopupLevel}
            lst.Items.AddRange(New String() {"Info", "Warning", "Critical"})
        Next
        m_Groups = db.GetAllGroups()
        If Not m_Groups Is Nothing Then
            For Each g As GROUP_INFO In m_Groups
                LstGroups.Items.Add(g.Name)
            Next
        End If
        Dim users As USER_INFO() = db.GetAllUsers()
        If Not users Is Nothing Then
            For Each u As USER_INFO In users
                CmbAlternativeUser.Items.Add(u.LogonName)
            Next
        End If
    End Sub

    Public Sub New(ByRef dbaseptr As AlertDBRemote, ByVal name As String)
        Me.New(dbaseptr)
        ' If the name is not found, m_User stays Nothing and a save adds a new user.
        m_User = db.GetUser(name)
        If m_User Is Nothing Then
            MessageBox.Show("User " & name & " Not Found!", "", MessageBoxButtons.OK)
            Return
        End If
        OldName = m_User.LogonName
        With m_User
            TxtLogonName.Text = .LogonName
            TxtFirstName.Text = .FirstName
            TxtLastName.Text = .LastName
            TxtDescription.Text = .Description
            ChkChangePassword.Checked = .ChangePassword
            ChkEmailSend.Checked = .Email_Send
            TxtEmailAddress.Text = .Email_Address
            ShowLevel(LstEmailLevel, .Email_Level)
            ChkTextSend.Checked = .Text_Send
            TxtTextAddress.Text = .Text_Address
            ShowLevel(LstTextLevel, .Text_Level)
            ChkPopupSend.Checked = .Popup_Send
            ShowLevel(LstPopupLevel, .Popup_Level)
            ' Clone makes copies, so DayTime edits leave m_User's arrays alone until BtnSave_Click
            ' assigns the fields back.
            m_EmailTime = .Email_Time.Clone()
            m_TextTime = .Text_Time.Clone()
            m_PopupTime = .Popup_Time.Clone()
            CmbAlternativeUser.Text = .AlternativeUser
            ChkRequireResponce.Checked = .RequireResponce
            NumIntervalTime.Value = .IntervalTime
            NumMaxSend.Value = .MaxSend
            If Not m_Groups Is Nothing Then
                For i As Integer = 0 To m_Groups.Length - 1
                    ' A group is checked when the Groups entry at its Index is 1.
                    LstGroups.SetItemChecked(i, .Groups(m_Groups(i).Index) = 1)
                Next
            End If
        End With
    End Sub

    Public Function GetUser() As USER_INFO
        Return m_User
    End Function

    Private Sub ShowLevel(ByVal lst As CheckedListBox, ByVal level As Integer)
        For i As Integer = 0 To 2
            ' Item i is checked when bit 1 << i is set. Level 6 checks Warning (2) and Critical
            ' (4), but not Info.
            lst.SetItemChecked(i, (level And (1 << i)) <> 0)
        Next
    End Sub

    Private Function GetLevel(ByVal lst As CheckedListBox) As Integer
        Dim level As Integer = 0
        For i As Integer = 0 To 2
            ' This is the reverse of ShowLevel: checking Info and Critical gives 1 Or 4 = 5.
            If lst.GetItemChecked(i) Then level = level Or (1 << i)
        Next
        Return level
    End Function

    Private Sub EditTime(ByRef tm() As Byte, ByVal descr As String)
        ' DayTime edits the array it is given, so it gets a clone. ByRef lets the field be swapped
        ' for the edited copy on OK only, and any other result leaves the table as it was.
        Dim copy() As Byte = tm.Clone()
        Dim dlg As New DayTime(copy)
        dlg.nDescr = TxtLogonName.Text & " " & descr
        If dlg.ShowDialog() = DialogResult.OK Then tm = copy
    End Sub

    Private Sub BtnEmailTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnEmailTime.Click
        EditTime(m_EmailTime, "Email")
    End Sub

    Private Sub BtnTextTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnTextTime.Click
        EditTime(m_TextTime, "Text")
    End Sub

    Private Sub BtnPopupTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnPopupTime.Click
        EditTime(m_PopupTime, "Popup")
    End Sub

    ''' <summary>
    ''' A new name that already exists keeps the dialog open. An empty password box keeps the
    ''' stored password.
    ''' </summary>
    Private Sub BtnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnSave.Click
        Dim u As USER_INFO = m_User
        If u Is Nothing Then
            ' This is checked against the name as typed, before the upper-casing below.
            If Not db.GetUser(TxtLogonName.Text) Is Nothing Then
                MsgBox("User Already Exists", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Error")
                Return
            End If
            u = New USER_INFO
        End If
        ' Logon names are stored upper-case.
        u.LogonName = TxtLogonName.Text.ToUpper
        u.FirstName = TxtFirstName.Text
        u.LastName = TxtLastName.Text
        u.Description = TxtDescription.Text
        ' A new user always gets a password, even an empty one. An existing user gets a new one
        ' only when the box is filled; otherwise the stored bytes stay.
        If m_User Is Nothing Or TxtPassword.Text <> "" Then
            Dim b() As Byte = System.Text.Encoding.UTF8.GetBytes(TxtPassword.Text)
            ' ReDim Preserve b(10) leaves 11 bytes. "abc" becomes its three bytes followed by
            ' eight zeros, and an encoding longer than 11 bytes is cut.
            ReDim Preserve b(10)
            u.Password = b
        End If
        u.ChangePassword = ChkChangePassword.Checked
        u.Email_Send = ChkEmailSend.Checked
        u.Email_Address = TxtEmailAddress.Text
        u.Email_Level = GetLevel(LstEmailLevel)
        u.Email_Time = m_EmailTime
        u.Text_Send = ChkTextSend.Checked
        u.Text_Address = TxtTextAddress.Text
        u.Text_Level = GetLevel(LstTextLevel)
        u.Text_Time = m_TextTime
        u.Popup_Send = ChkPopupSend.Checked
        u.Popup_Level = GetLevel(LstPopupLevel)
        u.Popup_Time = m_PopupTime
        u.AlternativeUser = CmbAlternativeUser.Text
        u.RequireResponce = ChkRequireResponce.Checked
        u.IntervalTime = NumIntervalTime.Value
        u.MaxSend = NumMaxSend.Value
        If Not m_Groups Is Nothing Then
            For i As Integer = 0 To m_Groups.Length - 1
                ' Writes 1 or 0 at each listed group's Index. Entries of Groups that belong to no
                ' listed group keep their values.
                u.Groups(m_Groups(i).Index) = IIf(LstGroups.GetItemChecked(i), 1, 0)
            Next
        End If
        If m_User Is Nothing Then
            db.AddUser(u)
        Else
            db.ModUser(OldName, u)
        End If
        ' GetUser hands this record to the caller after the dialog closes.
        m_User = u
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
