' Main window of a user-management client that loads saved settings (filling defaults when the
' settings file is absent), restores the window, and can connect at startup. EstablishConnection
' replaces any existing AlertRemoteClass, connects, handles a forced password change, and on
' success docks a UserTabPage in Panel1 and subscribes ReadIt to the remote's readmsg event.
' Disconnect and the Closing handler undo this by stopping the remote, and Closing also writes the
' window bounds and state back to the settings file. The text of MenuItem3 records whether a
' connection is up.
Imports EVRELIO.Strucks
Imports EVRELIO.ClientIntf
Public Class Form1

    Private m_Remote As AlertRemoteClass
    Public m_UserTab As UserTabPage
    Public m_SystemTab As SystemTabPage
    Private m_RQueThread As System.Threading.Thread
    Private m_RQueRun As Boolean = True
    Dim MyOptions As MySettings

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        MyOptions = MyPrivate.Load(Application.ProductName & ".Config")
        ' Defaults are written only when the file named by FName does not exist: blank
        ' credentials, port 9006 on LocalHost, with auto-connect on.
        If Not System.IO.File.Exists(MyOptions.FName) Then
            MyOptions.g_Username = ""
            MyOptions.g_Password = ""
            MyOptions.g_Port = 9006
            MyOptions.g_Address = "LocalHost"
            MyOptions.g_AutoConnect = True
        End If

    End Sub

    ' The main entry point for the application.
    <STAThread()> Public Shared Sub Main()
        Application.Run(My.Forms.Form1)
    End Sub

    Private Sub Form1_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Saved bounds are applied only when they have a size, so a fresh settings object keeps the
        ' designer layout, and not for a window closed minimized, whose bounds lie off the screen.
        If MyOptions.DesktopLoc.Width > 0 And MyOptions.Mode <> FormWindowState.Minimized Then
            Me.SuspendLayout()
            Me.SetDesktopBounds(MyOptions.DesktopLoc.X, MyOptions.DesktopLoc.Y, MyOptions.DesktopLoc.Width, MyOptions.DesktopLoc.Height)
            Me.SetDesktopLocation(MyOptions.DesktopLoc.X, MyOptions.DesktopLoc.Y)
            Me.WindowState = MyOptions.Mode
            Me.ResumeLayout(False)
        End If
        If (MyOptions.g_AutoConnect) Then
            ' If either stored credential is blank, the login dialog opens first; only when both
            ' are present does it connect without prompting.
            If MyOptions.g_Password = "" Or MyOptions.g_Username = "" Then
                Call Connect()
            Else
                Call EstablishConnection()
            End If
        End If
    End Sub

    Private Sub MenuItem3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem3.Click
        ' The caption is the only connection state kept here: EstablishConnection sets it to
        ' "Disconnect" on an OK result, and Disconnect sets it back.
        If MenuItem3.Text = "Connect" Then
            Call Connect()
        Else
            Disconnect()
        End If
    End Sub
    Sub Disconnect()
        ' With no remote this does nothing. The handler is removed before the user tab is dropped,
        ' since ReadIt writes to m_UserTab.
        If Not m_Remote Is Nothing Then

            RemoveHandler m_Remote.readmsg, AddressOf ReadIt
            If Not m_UserTab Is Nothing Then
                me.Panel1.Controls.Remove(m_UserTab)
                m_UserTab = Nothing
            End If
            m_Remote.Stopit()
            m_Remote = Nothing
            MenuItem3.Text = "Connect"
            StatusBar1.Text = "Termininated Connection"
            me.MenuItem10.visible = false
        End If
    End Sub
    Sub Connect()
        ' The dialog starts from the current settings, and only an OK result adopts the edited
        ' copy, so cancelling keeps the old settings and makes no connection.
        Dim dlg As New LoginFormDlg(MyOptions)

        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
            MyOptions = dlg.Op
            EstablishConnection()
        End If
    End Sub
    Sub EstablishConnection()
        Dim result As Strucks.RETURN_CODE
        Dim user As Strucks.USER_INFO
        ' A previous remote is stopped first, so reconnecting never leaves two running.
        If Not m_Remote Is Nothing Then
            m_Remote.Stopit()
            m_Remote = Nothing
        End If
        m_Remote = New AlertRemoteClass
        m_Remote.m_Port = MyOptions.g_Port

        If Not m_Remote Is Nothing Then
            result = m_Remote.Connect(MyOptions.g_Address, MyOptions.g_Username, MyOptions.g_Password)
            ' If the password change is cancelled or the user is not found, result stays
            ' MustChangePassword and no user tab is built.
            If result = Strucks.RETURN_CODE.MustChangePassword Then
                Dim dlg As ChangePasswordDlg = New ChangePasswordDlg(MyOptions.g_Username)
                If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                    ' The user record is rewritten with the new password as UTF-8 bytes and its
                    ' change flag cleared, and then the database is reloaded with that password.
                    user = m_Remote.DBObj.GetUser(MyOptions.g_Username)
                    If Not user Is Nothing Then
                        user.ChangePassword = False
                        user.Password = System.Text.Encoding.UTF8.GetBytes(dlg.Password)
                        m_Remote.DBObj.ModUser(MyOptions.g_Username, user)
                        m_Remote.m_DBIndex = m_Remote.DBObj.LoadDataBase(MyOptions.g_Username, dlg.Password)
                        ' A loaded index above zero counts as success; zero or less gives
                        ' ERROR_NOT_SUPPORTED, so no tab is built.
                        If m_Remote.m_DBIndex > 0 Then
                            MyOptions.g_Password = dlg.Password
                            result = Strucks.RETURN_CODE.OK
                            m_Remote.m_DataBaseOK = True
                            m_Remote.m_LastError = "Password Changed"

                        Else
                            result = Strucks.RETURN_CODE.ERROR_NOT_SUPPORTED
                        End If
                    End If
                End If

            End If
            If result = Strucks.RETURN_CODE.OK Then
                ' An OK result without a loaded database still flips the menu and shows
                ' MenuItem10, but builds no tab and appends " Check Options" to the status text.
                If m_Remote.m_DataBaseOK Then
                    m_UserTab = New UserTabPage(m_Remote.m_DBIndex, m_Remote.DBObj)
                    m_UserTab.Dock = DockStyle.Fill
                    Panel1.Controls.Add(m_UserTab)
                    AddHandler m_Remote.readmsg, AddressOf ReadIt
                    m_Remote.DBObj.MyIndex = m_Remote.m_DBIndex
                    m_Remote.WantAck = True
                Else
                    m_Remote.m_LastError &= " Check Options"
                End If
                MenuItem10.Visible = True
                MenuItem3.Text = "Disconnect"
            End If
            ' The status bar shows m_LastError whatever the result, for example "Password Changed"
            ' after a forced change succeeds.
            StatusBar1.Text = m_Remote.m_LastError

        End If
    End Sub
    ''' <summary>
    ''' The payload is treated as an ALERT_MSG. Only session messages are passed to the user tab and
    ''' every other type is ignored, as is dir.
    ''' </summary>
    Sub ReadIt(ByRef dir As Byte, ByRef obj As Object)
        Dim msg As Strucks.ALERT_MSG
        msg = obj
        If msg.Msg_Type = Strucks.HDR_TP.SESSION_TP Then
            m_UserTab.UpdateSessionInfo(msg)
            Return
        End If
    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Saving the bounds and state here lets Form1_Load restore them on the next start.
        MyOptions.DesktopLoc = DesktopBounds
        MyOptions.Mode = WindowState
        MyOptions.save(MyOptions.FName)
        If Not m_Remote Is Nothing Then
            m_Remote.Stopit()
            m_Remote = Nothing
        End If
    End Sub

    Private Sub MenuItem2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem2.Click
        Close()
    End Sub

    Private Sub MenuItem10_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuItem10.Click
        ' MenuItem10 is made visible only after an OK connection and hidden by Disconnect, so
        ' m_Remote is set whenever this runs.
        m_Remote.OptionsDialog(1).ShowDialog()
    End Sub

    Private Sub MenuItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim ID As Integer
        ID = CInt(m_Remote.DBObj.MyIndex)
    End Sub

End Class
