Imports EVRELIO.DataBase
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks

''' <summary>
''' Edits the service options (SYSTEM_OPTIONS). Given the server's AlertDBRemote it reads them with
''' GetOptions and sends them back with SetOptions; given a configuration name it loads and saves
''' that file (the name plus ".XML") directly.
''' </summary>
Public Class Dlg_AlertOptions

    ''' <summary>
    ''' Set only by the remote constructor. OK_Button_Click treats Nothing here as the cue to save
    ''' the configuration file instead of calling SetOptions.
    ''' </summary>
    Private db As AlertDBRemote
    ''' <summary>
    ''' The configuration name given to MySettings.load and save. It is only used when db is
    ''' Nothing.
    ''' </summary>
    Private m_Config As String
    ''' <summary>
    ''' Filled from GetOptions or from the loaded file. After OK it holds the edited values, which
    ''' the caller can read.
    ''' </summary>
    Public m_Options As SYSTEM_OPTIONS

    Public Sub New(ByRef dbaseptr As AlertDBRemote)
        MyBase.New()
        InitializeComponent()
        db = dbaseptr
        m_Options = db.GetOptions()
        ShowOptions()
    End Sub

    Public Sub New(ByVal config As String)
        MyBase.New()
        InitializeComponent()
        m_Config = config
        Dim s As New MySettings
        s.load(config)
        m_Options = s
        ShowOptions()
    End Sub

    Private Sub ShowOptions()
        ' The combo lists the DBFILETYPE names in declaration order, and SelectedIndex is used as
        ' the stored DatabaseType number. Index and number match only while the enum's values run
        ' from 0 without gaps.
        CmbDatabaseType.Items.AddRange([Enum].GetNames(GetType(DBFILETYPE)))
        With m_Options
            ' Setting a NumericUpDown's Value outside its Minimum..Maximum throws, so a stored
            ' port, day count or SMTP/POP3 port outside the designer's ranges stops the dialog
            ' from being built.
            NumListenPort.Value = .ListenPort
            NumRemotePort.Value = .RemotePort
            CmbDatabaseType.SelectedIndex = .DatabaseType
            TxtDatabaseName.Text = .DatabaseName
            TxtDatabaseAddress.Text = .DatabaseAddress
            TxtDatabaseUsername.Text = .DatabaseUsername
            TxtDatabasePassword.Text = .DatabasePassword
            NumDatabaseCleanupDay.Value = .DatabaseCleanupDay
            ChkDatabaseLog.Checked = .DatabaseLog
            ChkDatabaseFakeDelete.Checked = .DatabaseFakeDelete
            ChkUseEmailInterface.Checked = .UseEmailInterface
            TxtMasterEmailAccount.Text = .MasterEmailAccount
            TxtSMTPServer.Text = .SMTPServer
            NumSMTPPort.Value = .SMTPPort
            TxtSMTPUsername.Text = .SMTPUsername
            TxtSMTPPassword.Text = .SMTPPassword
            ChkSMTPSecure.Checked = .SMTPSecure
            TxtPOP3Server.Text = .POP3Server
            NumPOP3Port.Value = .POP3Port
            TxtPOP3Username.Text = .POP3Username
            TxtPOP3Password.Text = .POP3Password
            ChkPOP3Secure.Checked = .POP3Secure
        End With
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        With m_Options
            ' NumericUpDown.Value is a Decimal and is narrowed to the option field's type on
            ' assignment.
            .ListenPort = NumListenPort.Value
            .RemotePort = NumRemotePort.Value
            .DatabaseType = CmbDatabaseType.SelectedIndex
            .DatabaseName = TxtDatabaseName.Text
            .DatabaseAddress = TxtDatabaseAddress.Text
            .DatabaseUsername = TxtDatabaseUsername.Text
            .DatabasePassword = TxtDatabasePassword.Text
            .DatabaseCleanupDay = NumDatabaseCleanupDay.Value
            .DatabaseLog = ChkDatabaseLog.Checked
            .DatabaseFakeDelete = ChkDatabaseFakeDelete.Checked
            .UseEmailInterface = ChkUseEmailInterface.Checked
            .MasterEmailAccount = TxtMasterEmailAccount.Text
            .SMTPServer = TxtSMTPServer.Text
            .SMTPPort = NumSMTPPort.Value
            .SMTPUsername = TxtSMTPUsername.Text
            .SMTPPassword = TxtSMTPPassword.Text
            .SMTPSecure = ChkSMTPSecure.Checked
            .POP3Server = TxtPOP3Server.Text
            .POP3Port = NumPOP3Port.Value
            .POP3Username = TxtPOP3Username.Text
            .POP3Password = TxtPOP3Password.Text
            .POP3Secure = ChkPOP3Secure.Checked
        End With
        ' The cast below holds because the configuration constructor stored a MySettings object in
        ' m_Options.
        If db Is Nothing Then
            CType(m_Options, MySettings).save(m_Config)
        Else
            db.SetOptions(m_Options)
        End If
        ' OK reaches the caller only after the options have been written to the file or sent to
        ' the server.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

End Class
