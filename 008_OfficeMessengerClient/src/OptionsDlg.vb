''' <summary>
''' The client's options dialog: the login fields and switches of MySettings. Op holds the
''' entries once OK is clicked; the caller copies them back.
''' </summary>
Public Class OptionsDlg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A fresh MySettings, not the one passed to the constructor. Only the fields OkButton_Click
    ''' sets carry the entries; any other members keep a new instance's defaults, so the caller
    ''' copies values out of Op.
    ''' </summary>
    Public Op As New MySettings

    Private AddressBox, PortBox, UserBox, PasswordBox, DomainBox As TextBox
    Private SavePasswordCheck, RunAtStartupCheck, IconInTaskBarCheck, MimAtStartupCheck, AutoConnectCheck, _
        SoundCheck, LogMessagesCheck, ApplicationTreeCheck, KeepOnScreenCheck As CheckBox
    Private WithEvents OkButton As New Button
    Private CancelBtn As New Button
    ''' <summary>
    ''' The y position of the next row. AddText moves it down 26 pixels and AddCheck 22, so rows
    ''' stack in call order, and the buttons and client height follow the last row.
    ''' </summary>
    Private NextTop As Integer = 8

    Public Sub New(ByVal Optis As MySettings)
        MyBase.New()
        Me.Text = "Options"
        Me.StartPosition = FormStartPosition.CenterParent
        AddressBox = AddText("Server:", Optis.g_Address)
        PortBox = AddText("Port:", Optis.g_Port)
        UserBox = AddText("User:", Optis.g_Username)
        PasswordBox = AddText("Password:", Optis.g_Password)
        ' Only the text is masked; the value stays readable through PasswordBox.Text.
        PasswordBox.PasswordChar = "*"c
        DomainBox = AddText("Domain:", Optis.g_Domain)
        SavePasswordCheck = AddCheck("Save password", Optis.g_SavePassword)
        RunAtStartupCheck = AddCheck("Run at startup", Optis.g_RunAtStartup)
        IconInTaskBarCheck = AddCheck("Close to the tray", Optis.g_IconInTaskBar)
        MimAtStartupCheck = AddCheck("Minimized at startup", Optis.g_MimAtStartup)
        AutoConnectCheck = AddCheck("Connect at startup", Optis.g_AutoConnect)
        SoundCheck = AddCheck("Sound", Optis.g_Sound)
        LogMessagesCheck = AddCheck("Log messages", Optis.g_LogMessages)
        ApplicationTreeCheck = AddCheck("Show applications", Optis.g_ApplicationTree)
        KeepOnScreenCheck = AddCheck("Keep popups on screen", Optis.g_KeepOnScreen)
        OkButton.Text = "OK"
        ' With five text rows and nine checks, NextTop is 8 + 5×26 + 9×22 = 336, so the buttons
        ' sit at 340.
        OkButton.SetBounds(96, NextTop + 4, 75, 24)
        OkButton.DialogResult = DialogResult.OK
        CancelBtn.Text = "Cancel"
        CancelBtn.SetBounds(177, NextTop + 4, 75, 24)
        CancelBtn.DialogResult = DialogResult.Cancel
        Me.Controls.AddRange(New Control() {OkButton, CancelBtn})
        Me.AcceptButton = OkButton
        Me.CancelButton = CancelBtn
        ' The 36 covers the 4-pixel gap, the 24-pixel buttons and an 8-pixel margin, giving 372 in
        ' the example above.
        Me.ClientSize = New Size(260, NextTop + 36)
    End Sub

    Private Function AddText(ByVal caption As String, ByVal value As String) As TextBox
        Dim lbl As New Label
        lbl.Text = caption
        lbl.SetBounds(8, NextTop + 2, 80, 20)
        ' Assigning to the function name sets its return value. The box is returned at End
        ' Function, after NextTop has moved on.
        AddText = New TextBox
        AddText.SetBounds(96, NextTop, 156, 20)
        AddText.Text = value
        Me.Controls.AddRange(New Control() {lbl, AddText})
        NextTop += 26
    End Function

    Private Function AddCheck(ByVal caption As String, ByVal value As Boolean) As CheckBox
        ' As in AddText, the function name doubles as the local holding the new control.
        AddCheck = New CheckBox
        AddCheck.Text = caption
        AddCheck.Checked = value
        AddCheck.SetBounds(8, NextTop, 244, 20)
        Me.Controls.Add(AddCheck)
        NextTop += 22
    End Function

    ''' <summary>
    ''' Runs only for the OK button. After Cancel, Op keeps the values of a new MySettings.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
        Op.g_Address = AddressBox.Text
        ' The port is copied as typed, with no check.
        Op.g_Port = PortBox.Text
        ' User names are stored upper-case, as the login dialog does.
        Op.g_Username = UserBox.Text.ToUpper
        Op.g_Password = PasswordBox.Text
        Op.g_Domain = DomainBox.Text
        Op.g_SavePassword = SavePasswordCheck.Checked
        Op.g_RunAtStartup = RunAtStartupCheck.Checked
        Op.g_IconInTaskBar = IconInTaskBarCheck.Checked
        Op.g_MimAtStartup = MimAtStartupCheck.Checked
        Op.g_AutoConnect = AutoConnectCheck.Checked
        Op.g_Sound = SoundCheck.Checked
        Op.g_LogMessages = LogMessagesCheck.Checked
        Op.g_ApplicationTree = ApplicationTreeCheck.Checked
        Op.g_KeepOnScreen = KeepOnScreenCheck.Checked
    End Sub
End Class
