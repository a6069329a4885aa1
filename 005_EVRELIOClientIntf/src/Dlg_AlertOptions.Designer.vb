<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Dlg_AlertOptions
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
        Me.NumListenPort = New System.Windows.Forms.NumericUpDown
        Me.Label2 = New System.Windows.Forms.Label
        Me.NumRemotePort = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.CmbDatabaseType = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.TxtDatabaseName = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.TxtDatabaseAddress = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.TxtDatabaseUsername = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.TxtDatabasePassword = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.NumDatabaseCleanupDay = New System.Windows.Forms.NumericUpDown
        Me.ChkDatabaseLog = New System.Windows.Forms.CheckBox
        Me.ChkDatabaseFakeDelete = New System.Windows.Forms.CheckBox
        Me.ChkUseEmailInterface = New System.Windows.Forms.CheckBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.TxtMasterEmailAccount = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.TxtSMTPServer = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.NumSMTPPort = New System.Windows.Forms.NumericUpDown
        Me.Label12 = New System.Windows.Forms.Label
        Me.TxtSMTPUsername = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.TxtSMTPPassword = New System.Windows.Forms.TextBox
        Me.ChkSMTPSecure = New System.Windows.Forms.CheckBox
        Me.Label14 = New System.Windows.Forms.Label
        Me.TxtPOP3Server = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.NumPOP3Port = New System.Windows.Forms.NumericUpDown
        Me.Label16 = New System.Windows.Forms.Label
        Me.TxtPOP3Username = New System.Windows.Forms.TextBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.TxtPOP3Password = New System.Windows.Forms.TextBox
        Me.ChkPOP3Secure = New System.Windows.Forms.CheckBox
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.OK_Button = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Socket Port"
        '
        'NumListenPort
        '
        Me.NumListenPort.Location = New System.Drawing.Point(122, 12)
        Me.NumListenPort.Name = "NumListenPort"
        Me.NumListenPort.Size = New System.Drawing.Size(166, 20)
        Me.NumListenPort.TabIndex = 0
        Me.NumListenPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Remoting Port"
        '
        'NumRemotePort
        '
        Me.NumRemotePort.Location = New System.Drawing.Point(122, 40)
        Me.NumRemotePort.Name = "NumRemotePort"
        Me.NumRemotePort.Size = New System.Drawing.Size(166, 20)
        Me.NumRemotePort.TabIndex = 1
        Me.NumRemotePort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Database Type"
        '
        'CmbDatabaseType
        '
        Me.CmbDatabaseType.Location = New System.Drawing.Point(122, 68)
        Me.CmbDatabaseType.Name = "CmbDatabaseType"
        Me.CmbDatabaseType.Size = New System.Drawing.Size(166, 20)
        Me.CmbDatabaseType.TabIndex = 2
        Me.CmbDatabaseType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 99)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Database Name"
        '
        'TxtDatabaseName
        '
        Me.TxtDatabaseName.Location = New System.Drawing.Point(122, 96)
        Me.TxtDatabaseName.Name = "TxtDatabaseName"
        Me.TxtDatabaseName.Size = New System.Drawing.Size(166, 20)
        Me.TxtDatabaseName.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 127)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Database Address"
        '
        'TxtDatabaseAddress
        '
        Me.TxtDatabaseAddress.Location = New System.Drawing.Point(122, 124)
        Me.TxtDatabaseAddress.Name = "TxtDatabaseAddress"
        Me.TxtDatabaseAddress.Size = New System.Drawing.Size(166, 20)
        Me.TxtDatabaseAddress.TabIndex = 4
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 155)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Database User"
        '
        'TxtDatabaseUsername
        '
        Me.TxtDatabaseUsername.Location = New System.Drawing.Point(122, 152)
        Me.TxtDatabaseUsername.Name = "TxtDatabaseUsername"
        Me.TxtDatabaseUsername.Size = New System.Drawing.Size(166, 20)
        Me.TxtDatabaseUsername.TabIndex = 5
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 183)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Database Password"
        '
        'TxtDatabasePassword
        '
        Me.TxtDatabasePassword.Location = New System.Drawing.Point(122, 180)
        Me.TxtDatabasePassword.Name = "TxtDatabasePassword"
        Me.TxtDatabasePassword.Size = New System.Drawing.Size(166, 20)
        Me.TxtDatabasePassword.TabIndex = 6
        Me.TxtDatabasePassword.PasswordChar = "*"c
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(12, 211)
        Me.Label8.Name = "Label8"
        Me.Label8.Text = "Clean Up Days"
        '
        'NumDatabaseCleanupDay
        '
        Me.NumDatabaseCleanupDay.Location = New System.Drawing.Point(122, 208)
        Me.NumDatabaseCleanupDay.Name = "NumDatabaseCleanupDay"
        Me.NumDatabaseCleanupDay.Size = New System.Drawing.Size(166, 20)
        Me.NumDatabaseCleanupDay.TabIndex = 7
        Me.NumDatabaseCleanupDay.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        '
        'ChkDatabaseLog
        '
        Me.ChkDatabaseLog.Location = New System.Drawing.Point(12, 236)
        Me.ChkDatabaseLog.Name = "ChkDatabaseLog"
        Me.ChkDatabaseLog.Size = New System.Drawing.Size(276, 20)
        Me.ChkDatabaseLog.TabIndex = 8
        Me.ChkDatabaseLog.Text = "Log Messages in the Database"
        '
        'ChkDatabaseFakeDelete
        '
        Me.ChkDatabaseFakeDelete.Location = New System.Drawing.Point(12, 264)
        Me.ChkDatabaseFakeDelete.Name = "ChkDatabaseFakeDelete"
        Me.ChkDatabaseFakeDelete.Size = New System.Drawing.Size(276, 20)
        Me.ChkDatabaseFakeDelete.TabIndex = 9
        Me.ChkDatabaseFakeDelete.Text = "Mark Deleted Messages Only"
        '
        'ChkUseEmailInterface
        '
        Me.ChkUseEmailInterface.Location = New System.Drawing.Point(312, 12)
        Me.ChkUseEmailInterface.Name = "ChkUseEmailInterface"
        Me.ChkUseEmailInterface.Size = New System.Drawing.Size(276, 20)
        Me.ChkUseEmailInterface.TabIndex = 10
        Me.ChkUseEmailInterface.Text = "Use the Email Interface"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(312, 43)
        Me.Label9.Name = "Label9"
        Me.Label9.Text = "Email Account"
        '
        'TxtMasterEmailAccount
        '
        Me.TxtMasterEmailAccount.Location = New System.Drawing.Point(422, 40)
        Me.TxtMasterEmailAccount.Name = "TxtMasterEmailAccount"
        Me.TxtMasterEmailAccount.Size = New System.Drawing.Size(166, 20)
        Me.TxtMasterEmailAccount.TabIndex = 11
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(312, 71)
        Me.Label10.Name = "Label10"
        Me.Label10.Text = "SMTP Server"
        '
        'TxtSMTPServer
        '
        Me.TxtSMTPServer.Location = New System.Drawing.Point(422, 68)
        Me.TxtSMTPServer.Name = "TxtSMTPServer"
        Me.TxtSMTPServer.Size = New System.Drawing.Size(166, 20)
        Me.TxtSMTPServer.TabIndex = 12
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(312, 99)
        Me.Label11.Name = "Label11"
        Me.Label11.Text = "SMTP Port"
        '
        'NumSMTPPort
        '
        Me.NumSMTPPort.Location = New System.Drawing.Point(422, 96)
        Me.NumSMTPPort.Name = "NumSMTPPort"
        Me.NumSMTPPort.Size = New System.Drawing.Size(166, 20)
        Me.NumSMTPPort.TabIndex = 13
        Me.NumSMTPPort.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(312, 127)
        Me.Label12.Name = "Label12"
        Me.Label12.Text = "SMTP User"
        '
        'TxtSMTPUsername
        '
        Me.TxtSMTPUsername.Location = New System.Drawing.Point(422, 124)
        Me.TxtSMTPUsername.Name = "TxtSMTPUsername"
        Me.TxtSMTPUsername.Size = New System.Drawing.Size(166, 20)
        Me.TxtSMTPUsername.TabIndex = 14
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(312, 155)
        Me.Label13.Name = "Label13"
        Me.Label13.Text = "SMTP Password"
        '
        'TxtSMTPPassword
        '
        Me.TxtSMTPPassword.Location = New System.Drawing.Point(422, 152)
        Me.TxtSMTPPassword.Name = "TxtSMTPPassword"
        Me.TxtSMTPPassword.Size = New System.Drawing.Size(166, 20)
        Me.TxtSMTPPassword.TabIndex = 15
        Me.TxtSMTPPassword.PasswordChar = "*"c
        '
        'ChkSMTPSecure
        '
        Me.ChkSMTPSecure.Location = New System.Drawing.Point(312, 180)
        Me.ChkSMTPSecure.Name = "ChkSMTPSecure"
        Me.ChkSMTPSecure.Size = New System.Drawing.Size(276, 20)
        Me.ChkSMTPSecure.TabIndex = 16
        Me.ChkSMTPSecure.Text = "SMTP Secure"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(312, 211)
        Me.Label14.Name = "Label14"
        Me.Label14.Text = "POP3 Server"
        '
        'TxtPOP3Server
        '
        Me.TxtPOP3Server.Location = New System.Drawing.Point(422, 208)
        Me.TxtPOP3Server.Name = "TxtPOP3Server"
        Me.TxtPOP3Server.Size = New System.Drawing.Size(166, 20)
        Me.TxtPOP3Server.TabIndex = 17
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(312, 239)
        Me.Label15.Name = "Label15"
        Me.Label15.Text = "POP3 Port"
        '
        'NumPOP3Port
        '
        Me.NumPOP3Port.Location = New System.Drawing.Point(422, 236)
        Me.NumPOP3Port.Name = "NumPOP3Port"
        Me.NumPOP3Port.Size = New System.Drawing.Size(166, 20)
        Me.NumPOP3Port.TabIndex = 18
        Me.NumPOP3Port.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(312, 267)
        Me.Label16.Name = "Label16"
        Me.Label16.Text = "POP3 User"
        '
        'TxtPOP3Username
        '
        Me.TxtPOP3Username.Location = New System.Drawing.Point(422, 264)
        Me.TxtPOP3Username.Name = "TxtPOP3Username"
        Me.TxtPOP3Username.Size = New System.Drawing.Size(166, 20)
        Me.TxtPOP3Username.TabIndex = 19
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(312, 295)
        Me.Label17.Name = "Label17"
        Me.Label17.Text = "POP3 Password"
        '
        'TxtPOP3Password
        '
        Me.TxtPOP3Password.Location = New System.Drawing.Point(422, 292)
        Me.TxtPOP3Password.Name = "TxtPOP3Password"
        Me.TxtPOP3Password.Size = New System.Drawing.Size(166, 20)
        Me.TxtPOP3Password.TabIndex = 20
        Me.TxtPOP3Password.PasswordChar = "*"c
        '
        'ChkPOP3Secure
        '
        Me.ChkPOP3Secure.Location = New System.Drawing.Point(312, 320)
        Me.ChkPOP3Secure.Name = "ChkPOP3Secure"
        Me.ChkPOP3Secure.Size = New System.Drawing.Size(276, 20)
        Me.ChkPOP3Secure.TabIndex = 21
        Me.ChkPOP3Secure.Text = "POP3 Secure"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.Location = New System.Drawing.Point(507, 352)
        Me.Cancel_Button.Name = "Cancel_Button"
        Me.Cancel_Button.Size = New System.Drawing.Size(75, 23)
        Me.Cancel_Button.TabIndex = 23
        Me.Cancel_Button.Text = "Cancel"
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'OK_Button
        '
        Me.OK_Button.Location = New System.Drawing.Point(426, 352)
        Me.OK_Button.Name = "OK_Button"
        Me.OK_Button.Size = New System.Drawing.Size(75, 23)
        Me.OK_Button.TabIndex = 22
        Me.OK_Button.Text = "OK"
        '
        'Dlg_AlertOptions
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(600, 388)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NumListenPort)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.NumRemotePort)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CmbDatabaseType)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxtDatabaseName)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxtDatabaseAddress)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TxtDatabaseUsername)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TxtDatabasePassword)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.NumDatabaseCleanupDay)
        Me.Controls.Add(Me.ChkDatabaseLog)
        Me.Controls.Add(Me.ChkDatabaseFakeDelete)
        Me.Controls.Add(Me.ChkUseEmailInterface)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TxtMasterEmailAccount)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.TxtSMTPServer)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.NumSMTPPort)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.TxtSMTPUsername)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.TxtSMTPPassword)
        Me.Controls.Add(Me.ChkSMTPSecure)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.TxtPOP3Server)
        Me.Controls.Add(Me.Label15)
        Me.Controls.Add(Me.NumPOP3Port)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.TxtPOP3Username)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.TxtPOP3Password)
        Me.Controls.Add(Me.ChkPOP3Secure)
        Me.Controls.Add(Me.Cancel_Button)
        Me.Controls.Add(Me.OK_Button)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "Dlg_AlertOptions"
        Me.Text = "Alert Service Options"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumListenPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents NumRemotePort As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CmbDatabaseType As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtDatabaseName As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxtDatabaseAddress As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxtDatabaseUsername As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TxtDatabasePassword As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents NumDatabaseCleanupDay As System.Windows.Forms.NumericUpDown
    Friend WithEvents ChkDatabaseLog As System.Windows.Forms.CheckBox
    Friend WithEvents ChkDatabaseFakeDelete As System.Windows.Forms.CheckBox
    Friend WithEvents ChkUseEmailInterface As System.Windows.Forms.CheckBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TxtMasterEmailAccount As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents TxtSMTPServer As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents NumSMTPPort As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents TxtSMTPUsername As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TxtSMTPPassword As System.Windows.Forms.TextBox
    Friend WithEvents ChkSMTPSecure As System.Windows.Forms.CheckBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents TxtPOP3Server As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents NumPOP3Port As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents TxtPOP3Username As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents TxtPOP3Password As System.Windows.Forms.TextBox
    Friend WithEvents ChkPOP3Secure As System.Windows.Forms.CheckBox
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents OK_Button As System.Windows.Forms.Button

End Class
