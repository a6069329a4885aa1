Imports EVRELIO.DataBase

''' <summary>
''' Sends a message to one user or group ("U-name" or "G-name") through SystemTabPage.
''' </summary>
Public Class SendMsgDlg

    Private WithEvents m_SystemTab As SystemTabPage

    Public Sub New(ByVal inx As Integer, ByRef dbaseptr As AlertDBRemote, ByVal user As String)
        MyBase.New()
        InitializeComponent()
        m_SystemTab = New SystemTabPage(inx, dbaseptr)
        m_SystemTab.Dock = DockStyle.Fill
        m_SystemTab.SetUser(user)
        Me.Controls.Add(m_SystemTab)
        m_SystemTab.BringToFront()
        Me.Text = "Send Message to " & user
    End Sub

    Private Sub m_SystemTab_LbText(ByRef msg As String) Handles m_SystemTab.LbText
        StatusLabel.Text = msg
    End Sub

End Class
