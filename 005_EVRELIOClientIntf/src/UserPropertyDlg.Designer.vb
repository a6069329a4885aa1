<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UserPropertyDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.TxtLogonName = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.TxtFirstName = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.TxtLastName = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.TxtDescription = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.TxtPassword = New System.Windows.Forms.TextBox
        Me.ChkChangePassword = New System.Windows.Forms.CheckBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.LstGroups = New System.Windows.Forms.CheckedListBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.CmbAlternativeUser = New System.Windows.Forms.ComboBox
        Me.ChkRequireResponce = New System.Windows.Forms.CheckBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.NumIntervalTime = New System.Windows.Forms.NumericUpDown
        Me.Label9 = New System.Windows.Forms.Label
        Me.NumMaxSend = New System.Windows.Forms.NumericUpDown
        Me.ChkEmailSend = New System.Windows.Forms.CheckBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.TxtEmailAddress = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.LstEmailLevel = New System.Windows.Forms.CheckedListBox
        Me.BtnEmailTime = New System.Windows.Forms.Button
        Me.ChkTextSend = New System.Windows.Forms.CheckBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.TxtTextAddress = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.LstTextLevel = New System.Windows.Forms.CheckedListBox
        Me.BtnTextTime = New System.Windows.Forms.Button
        Me.ChkPopupSend = New System.Windows.Forms.CheckBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.LstPopupLevel = New System.Windows.Forms.CheckedListBox
        Me.BtnPopupTime = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.BtnSave = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Logon Name"
        '
        'TxtLogonName
        '
        Me.TxtLogonName.Location = New System.Drawing.Point(122, 12)
        Me.TxtLogonName.Name = "TxtLogonName"
        Me.TxtLogonName.Size = New System.Drawing.Size(166, 20)
        Me.TxtLogonName.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "First Name"
        '
        'TxtFirstName
        '
        Me.TxtFirstName.Location = New System.Drawing.Point(122, 40)
        Me.TxtFirstName.Name = "TxtFirstName"
        Me.TxtFirstName.Size = New System.Drawing.Size(166, 20)
        Me.TxtFirstName.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Last Name"
        '
        'TxtLastName
        '
        Me.TxtLastName.Location = New System.Drawing.Point(122, 68)
        Me.TxtLastName.Name = "TxtLastName"
        Me.TxtLastName.Size = New System.Drawing.Size(166, 20)
        Me.TxtLastName.TabIndex = 2
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 99)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Description"
        '
        'TxtDescription
        '
        Me.TxtDescription.Location = New System.Drawing.Point(122, 96)
        Me.TxtDescription.Name = "TxtDescription"
        Me.TxtDescription.Size = New System.Drawing.Size(166, 20)
        Me.TxtDescription.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 127)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Password"
        '
        'TxtPassword
        '
        Me.TxtPassword.Location = New System.Drawing.Point(122, 124)
        Me.TxtPassword.Name = "TxtPassword"
        Me.TxtPassword.Size = New System.Drawing.Size(166, 20)
        Me.TxtPassword.TabIndex = 4
        Me.TxtPassword.PasswordChar = "*"c
        '
        'ChkChangePassword
        '
        Me.ChkChangePassword.Location = New System.Drawing.Point(12, 152)
        Me.ChkChangePassword.Name = "ChkChangePassword"
        Me.ChkChangePassword.Size = New System.Drawing.Size(276, 20)
        Me.ChkChangePassword.TabIndex = 5
        Me.ChkChangePassword.Text = "Change Password at Next Logon"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 183)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Groups"
        '
        'LstGroups
        '
        Me.LstGroups.Location = New System.Drawing.Point(122, 180)
        Me.LstGroups.Name = "LstGroups"
        Me.LstGroups.Size = New System.Drawing.Size(166, 94)
        Me.LstGroups.TabIndex = 6
        Me.LstGroups.CheckOnClick = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 285)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Alternative User"
        '
        'CmbAlternativeUser
        '
        Me.CmbAlternativeUser.Location = New System.Drawing.Point(122, 282)
        Me.CmbAlternativeUser.Name = "CmbAlternativeUser"
        Me.CmbAlternativeUser.Size = New System.Drawing.Size(166, 20)
        Me.CmbAlternativeUser.TabIndex = 7
        '
        'ChkRequireResponce
        '
        Me.ChkRequireResponce.Location = New System.Drawing.Point(12, 310)
        Me.ChkRequireResponce.Name = "ChkRequireResponce"
        Me.ChkRequireResponce.Size = New System.Drawing.Size(276, 20)
        Me.ChkRequireResponce.TabIndex = 8
        Me.ChkRequireResponce.Text = "Require a Response"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 341)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "Interval Time"
        '
        'NumIntervalTime
        '
        Me.NumIntervalTime.Location = New System.Drawing.Point(122, 338)
        Me.NumIntervalTime.Name = "NumIntervalTime"
        Me.NumIntervalTime.Size = New System.Drawing.Size(166, 20)
        Me.NumIntervalTime.TabIndex = 9
        Me.NumIntervalTime.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(12, 369)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "Max Send"
        '
        'NumMaxSend
        '
        Me.NumMaxSend.Location = New System.Drawing.Point(122, 366)
        Me.NumMaxSend.Name = "NumMaxSend"
        Me.NumMaxSend.Size = New System.Drawing.Size(166, 20)
        Me.NumMaxSend.TabIndex = 10
        Me.NumMaxSend.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        '
        'ChkEmailSend
        '
        Me.ChkEmailSend.Location = New System.Drawing.Point(312, 12)
        Me.ChkEmailSend.Name = "ChkEmailSend"
        Me.ChkEmailSend.Size = New System.Drawing.Size(276, 20)
        Me.ChkEmailSend.TabIndex = 11
        Me.ChkEmailSend.Text = "Send Email"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(312, 43)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "Email Address"
        '
        'TxtEmailAddress
        '
        Me.TxtEmailAddress.Location = New System.Drawing.Point(422, 40)
        Me.TxtEmailAddress.Name = "TxtEmailAddress"
        Me.TxtEmailAddress.Size = New System.Drawing.Size(166, 20)
        Me.TxtEmailAddress.TabIndex = 12
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(312, 71)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "Email Levels"
        '
        'LstEmailLevel
        '
        Me.LstEmailLevel.Location = New System.Drawing.Point(422, 68)
        Me.LstEmailLevel.Name = "LstEmailLevel"
        Me.LstEmailLevel.Size = New System.Drawing.Size(166, 49)
        Me.LstEmailLevel.TabIndex = 13
        Me.LstEmailLevel.CheckOnClick = True
        '
        'BtnEmailTime
        '
        Me.BtnEmailTime.Location = New System.Drawing.Point(312, 125)
        Me.BtnEmailTime.Name = "BtnEmailTime"
        Me.BtnEmailTime.Size = New System.Drawing.Size(120, 23)
        Me.BtnEmailTime.TabIndex = 14
        Me.BtnEmailTime.Text = "Email Hours"
        '
        'ChkTextSend
        '
        Me.ChkTextSend.Location = New System.Drawing.Point(312, 156)
        Me.ChkTextSend.Name = "ChkTextSend"
        Me.ChkTextSend.Size = New System.Drawing.Size(276, 20)
        Me.ChkTextSend.TabIndex = 15
        Me.ChkTextSend.Text = "Send Text"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(312, 187)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "Text Address"
        '
        'TxtTextAddress
        '
        Me.TxtTextAddress.Location = New System.Drawing.Point(422, 184)
        Me.TxtTextAddress.Name = "TxtTextAddress"
        Me.TxtTextAddress.Size = New System.Drawing.Size(166, 20)
        Me.TxtTextAddress.TabIndex = 16
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(312, 215)
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "Text Levels"
        '
        'LstTextLevel
        '
        Me.LstTextLevel.Location = New System.Drawing.Point(422, 212)
        Me.LstTextLevel.Name = "LstTextLevel"
        Me.LstTextLevel.Size = New System.Drawing.Size(166, 49)
        Me.LstTextLevel.TabIndex = 17
        Me.LstTextLevel.CheckOnClick = True
        '
        'BtnTextTime
        '
        Me.BtnTextTime.Location = New System.Drawing.Point(312, 269)
        Me.BtnTextTime.Name = "BtnTextTime"
        Me.BtnTextTime.Size = New System.Drawing.Size(120, 23)
        Me.BtnTextTime.TabIndex = 18
        Me.BtnTextTime.Text = "Text Hours"
        '
        'ChkPopupSend
        '
        Me.ChkPopupSend.Location = New System.Drawing.Point(312, 300)
        Me.ChkPopupSend.Name = "ChkPopupSend"
        Me.ChkPopupSend.Size = New System.Drawing.Size(276, 20)
        Me.ChkPopupSend.TabIndex = 19
        Me.ChkPopupSend.Text = "Send Popup"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(312, 331)
        Me.Label14.Name = "Label14"
        Me.Label14.Text = "Popup Levels"
        '
        'LstPopupLevel
        '
        Me.LstPopupLevel.Location = New System.Drawing.Point(422, 328)
        Me.LstPopupLevel.Name = "LstPopupLevel"
        Me.LstPopupLevel.Size = New System.Drawing.Size(166, 49)
        Me.LstPopupLevel.TabIndex = 20
        Me.LstPopupLevel.CheckOnClick = True
        '
        'BtnPopupTime
        '
        Me.BtnPopupTime.Location = New System.Drawing.Point(312, 385)
        Me.BtnPopupTime.Name = "BtnPopupTime"
        Me.BtnPopupTime.Size = New System.Drawing.Size(120, 23)
        Me.BtnPopupTime.TabIndex = 21
        Me.BtnPopupTime.Text = "Popup Hours"
        '
        'BtnCancel
        '
        Me.BtnCancel.Location = New System.Drawing.Point(507, 420)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancel.TabIndex = 23
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'BtnSave
        '
        Me.BtnSave.Location = New System.Drawing.Point(426, 420)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(75, 23)
        Me.BtnSave.TabIndex = 22
        Me.BtnSave.Text = "Save"
        '
        'UserPropertyDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(600, 456)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtLogonName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtFirstName)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtLastName)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtDescription)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxtPassword)
        Me.Controls.Add(Me.ChkChangePassword)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.LstGroups)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.CmbAlternativeUser)
        Me.Controls.Add(Me.ChkRequireResponce)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.NumIntervalTime)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.NumMaxSend)
        Me.Controls.Add(Me.ChkEmailSend)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.TxtEmailAddress)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.LstEmailLevel)
        Me.Controls.Add(Me.BtnEmailTime)
        Me.Controls.Add(Me.ChkTextSend)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.TxtTextAddress)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.LstTextLevel)
        Me.Controls.Add(Me.BtnTextTime)
        Me.Controls.Add(Me.ChkPopupSend)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.LstPopupLevel)
        Me.Controls.Add(Me.BtnPopupTime)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnSave)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "UserPropertyDlg"
        Me.Text = "User Properties"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtLogonName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtFirstName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxtLastName As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtDescription As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxtPassword As System.Windows.Forms.TextBox
    Friend WithEvents ChkChangePassword As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents LstGroups As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents CmbAlternativeUser As System.Windows.Forms.ComboBox
    Friend WithEvents ChkRequireResponce As System.Windows.Forms.CheckBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents NumIntervalTime As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents NumMaxSend As System.Windows.Forms.NumericUpDown
    Friend WithEvents ChkEmailSend As System.Windows.Forms.CheckBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TxtEmailAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents LstEmailLevel As System.Windows.Forms.CheckedListBox
    Friend WithEvents BtnEmailTime As System.Windows.Forms.Button
    Friend WithEvents ChkTextSend As System.Windows.Forms.CheckBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TxtTextAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents LstTextLevel As System.Windows.Forms.CheckedListBox
    Friend WithEvents BtnTextTime As System.Windows.Forms.Button
    Friend WithEvents ChkPopupSend As System.Windows.Forms.CheckBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents LstPopupLevel As System.Windows.Forms.CheckedListBox
    Friend WithEvents BtnPopupTime As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnSave As System.Windows.Forms.Button

End Class
