' Builds a user control for composing system alert messages and sending them through a remote
' alert database object given to the constructor with an index. The constructor fills the
' category, error-code and recipient combo boxes from that database, then selects first entries.
' Category and error names in the boxes are turned back into numbers at send time by looking each
' option up by name. The option buttons open a dialog and add any new name to the matching box.
Imports EVRELIO.Strucks.Strucks

Public Class SystemTabPage
    Inherits System.Windows.Forms.UserControl
    Dim DBObj As DataBase.AlertDBRemote
    ''' <summary>
    ''' Index passed with every message to SendSystemAlertMsg; nothing else here uses it.
    ''' </summary>
    Dim m_DBinx As Integer

    Public Sub New(ByRef inx As Integer, ByRef Obj As DataBase.AlertDBRemote)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        DBObj = Obj
        m_DBinx = inx
        Me.FillCategory()
        Me.FillErrorCode()
        Me.FillUserList()
        Me.FillGroupList()
        ' Index 0 needs at least one item; FillCategory and FillErrorCode add defaults when the
        ' database holds none.
        ComboBox3.SelectedIndex = 0
        ComboBox4.SelectedIndex = 0
        ComboBox1.SelectedIndex = 0
    End Sub

    Sub FillCategory()
        'get list of category types and push to combobox
        Dim opts As OPTION_INFO()

        Dim opt As OPTION_INFO
        Dim opt1 As OPTION_INFO
        opts = DBObj.GetAllOptions("CategoryType")
        If Not opts Is Nothing AndAlso opts.Length > 0 Then
            For Each opt In opts
                ComboBox3.Items.Add(opt.Type)
            Next
        Else
            ' With no stored categories, the defaults are also written back to the database, so
            ' the next load takes the first branch.
            opt = New OPTION_INFO("CategoryType", "General", CAT_CODE.General, "General Message Type")
            ComboBox3.Items.Add(opt.Type)
            DBObj.AddOption(opt)
            opt1 = New OPTION_INFO("CategoryType", "Application", CAT_CODE.Application, "Application MessageType")
            ComboBox3.Items.Add(opt1.Type)
            DBObj.AddOption(opt1)
        End If
    End Sub

    Sub FillErrorCode()
        'get list of error types and push to combobox
        Dim opts As OPTION_INFO()

        Dim opt As OPTION_INFO
        Dim opt1 As OPTION_INFO
        Dim opt2 As OPTION_INFO
        opts = DBObj.GetAllOptions("ErrorType")
        If Not opts Is Nothing AndAlso opts.Length > 0 Then
            For Each opt In opts
                ComboBox4.Items.Add(opt.Type)
            Next
        Else
            ' The box order is Severe, Warning, Info, so the constructor's index 0 selects Severe
            ' when defaults are used.
            opt1 = New OPTION_INFO("ErrorType", "Severe", ERROR_CODE.e_Severe, "Error code Errors")
            ComboBox4.Items.Add(opt1.Type)
            DBObj.AddOption(opt1)
            opt = New OPTION_INFO("ErrorType", "Warning", ERROR_CODE.e_Warning, "Error code Warning")
            ComboBox4.Items.Add(opt.Type)
            DBObj.AddOption(opt)
            opt2 = New OPTION_INFO("ErrorType", "Info", ERROR_CODE.e_Info, "Error code Information")
            ComboBox4.Items.Add(opt2.Type)
            DBObj.AddOption(opt2)
        End If
    End Sub

    Sub FillGroupList()
        'get list of groups and push to combobox
        Dim group As GROUP_INFO
        Dim groups As GROUP_INFO() = DBObj.GetAllGroups
        If groups Is Nothing Then Exit Sub

        If groups.Length > 0 Then
            For Each group In groups
                ' Groups and users share one recipient box; the prefix tells them apart and is
                ' sent as part of ToUser.
                ComboBox5.Items.Add("G-" & group.Name)
            Next
        End If
    End Sub

    Sub FillUserList()
        'get list of users and push to combobox
        Dim User As USER_INFO
        Dim users As USER_INFO() = DBObj.GetAllUsers
        If users Is Nothing Then Exit Sub

        If users.Length > 0 Then
            For Each User In users
                ComboBox5.Items.Add("U-" & User.LogonName)
            Next
        End If
    End Sub

    Sub SetUser(ByVal name As String)
        ' FindStringExact compares the whole item text, so name must carry its prefix, such as
        ' "U-" and a logon name; no match leaves the selection as it was.
        Dim i As Integer = ComboBox5.FindStringExact(name)
        If i > -1 Then ComboBox5.SelectedIndex = i
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        Dim msg As SYSTEM_ALERT_MSG
        Dim opt As OPTION_INFO

        msg = New SYSTEM_ALERT_MSG

        ' Typed text with no matching option leaves Category at its value from New
        ' SYSTEM_ALERT_MSG.
        opt = DBObj.GetOption("CategoryType", ComboBox3.Text)
        If Not opt Is Nothing Then msg.Category = opt.Parm1

        opt = DBObj.GetOption("ErrorType", ComboBox4.Text)
        If Not opt Is Nothing Then msg.ErrorCode = opt.Parm1
        msg.ToUser = ComboBox5.Text
        msg.Msg = TextBox4.Text
        ' Seq is read as a number; an empty box or one without a leading number sends 0.
        msg.Sequence = CInt(Val(TextBox5.Text))
        ' The position in ComboBox1 is stored, not its text.
        msg.Ack_Req = ComboBox1.SelectedIndex
        msg.Subject = TextBox1.Text
        DBObj.SendSystemAlertMsg(m_DBinx, msg)
        RaiseEvent LbText("Message Sent")
        ' Advances the box for the next send, so 7 becomes 8 and an entry read as 0 becomes 1.
        TextBox5.Text = msg.Sequence + 1
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim Dlg As New OptionsDlg(DBObj, "CategoryType")
        Dlg.Text = "Custom Category Types"
        Dlg.Label1.Text = "Name"
        Dlg.Label2.Text = "Number"
        If Dlg.ShowDialog() = DialogResult.OK Then
            ' Names already listed are not added again.
            If ComboBox3.FindStringExact(Dlg.m_Option.Type) = ListBox.NoMatches Then
                Dim i As Integer = ComboBox3.Items.Add(Dlg.m_Option.Type)
                ComboBox3.SelectedIndex = i
            End If
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim Dlg As New OptionsDlg(DBObj, "ErrorType")
        Dlg.Text = "Custom Error Numbers"
        Dlg.Label1.Text = "Name"
        Dlg.Label2.Text = "Error Number"
        If Dlg.ShowDialog() = DialogResult.OK Then
            If ComboBox4.FindStringExact(Dlg.m_Option.Type) = ListBox.NoMatches Then
                Dim i As Integer = ComboBox4.Items.Add(Dlg.m_Option.Type)
                ComboBox4.SelectedIndex = i
            End If
        End If
    End Sub

    ''' <summary>
    ''' Raised after each send with a status text; ByRef lets a handler change the string.
    ''' </summary>
    Public Event LbText(ByRef msg As String)
End Class
