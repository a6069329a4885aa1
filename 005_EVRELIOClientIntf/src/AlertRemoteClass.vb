Imports System.Runtime.Remoting
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports EVRELIO.DataBase
Imports EVRELIO.Strucks.Strucks

''' <summary>
''' The admin programs' link to the server: the AlertDBRemote that the service publishes over .NET
''' remoting TCP at URI "BlueSmokeDBaseClass". Messages queued for this client are polled on a
''' Windows Forms timer, so readmsg is raised on the thread that called Connect.
''' </summary>
Public Class AlertRemoteClass

    Public DBObj As AlertDBRemote
    Public m_DBIndex As Integer = -1
    Public m_DataBaseOK As Boolean = False
    Public m_ConnectOK As Boolean = False
    Public m_LastError As String = ""
    ''' <summary>
    ''' The server's RemotePort.
    ''' </summary>
    Public m_Port As Integer = 9006

    Private WithEvents m_Timer As Timer

    Public Event readmsg(ByRef dir As Byte, ByRef obj As Object)

    ''' <summary>
    ''' Logs in with LoadDataBase. A reachable server whose database fails still counts as
    ''' connected: it returns OK with m_DataBaseOK False, so the options can be mended.
    ''' </summary>
    Public Function Connect(ByVal host As String, ByVal user As String, ByVal pass As String) As RETURN_CODE
        Dim rc As RETURN_CODE
        m_DBIndex = -1
        m_DataBaseOK = False
        Try
            ' Its own name, so that a server channel ("tcp") in the same process is not refused.
            If ChannelServices.GetChannel("AlertRemoteClass") Is Nothing Then
                Dim props As New Hashtable
                props("name") = "AlertRemoteClass"
                ChannelServices.RegisterChannel(New TcpClientChannel(props, Nothing), False)
            End If
            DBObj = CType(Activator.GetObject(GetType(AlertDBRemote), "tcp://" & host & ":" & m_Port & "/BlueSmokeDBaseClass"), AlertDBRemote)
            rc = DBObj.LoadDataBase(user, pass)
        Catch ex As Exception
            m_ConnectOK = False
            m_LastError = ex.Message
            Return RETURN_CODE.Failed
        End Try
        m_ConnectOK = True
        If m_Timer Is Nothing Then
            m_Timer = New Timer
            m_Timer.Interval = 200
        End If
        m_Timer.Enabled = True
        Select Case rc
            Case Is >= 0
                m_DBIndex = rc
                m_DataBaseOK = True
                m_LastError = "Connected"
                Return RETURN_CODE.OK
            Case RETURN_CODE.Failed
                m_LastError = "Database not available " & DBObj.GetErrorMsg()
                Return RETURN_CODE.OK
            Case RETURN_CODE.InvalidUser
                m_LastError = "User " & user & " not found"
            Case RETURN_CODE.InvalidPassword
                m_LastError = "Wrong password"
            Case RETURN_CODE.MustChangePassword
                m_LastError = "Password change needed"
        End Select
        Return rc
    End Function

    ''' <summary>
    ''' Hands each message of this client's queue to readmsg.
    ''' </summary>
    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        m_Timer.Enabled = False
        Try
            Do
                Dim obj As Object
                Try
                    If m_DBIndex < 0 OrElse DBObj.GetQueCount(m_DBIndex) = 0 Then Exit Do
                    obj = DBObj.GetQueItem(m_DBIndex)
                Catch ex As Exception
                    m_ConnectOK = False
                    m_LastError = ex.Message
                    Exit Do
                End Try
                Dim dir As Byte = CType(obj, ALERT_MSG).Dir
                RaiseEvent readmsg(dir, obj)
            Loop
        Finally
            If Not m_Timer Is Nothing Then m_Timer.Enabled = m_ConnectOK
        End Try
    End Sub

    Public Property WantAck() As Boolean
        Get
            Return DBObj.WantAck(m_DBIndex)
        End Get
        Set(ByVal Value As Boolean)
            DBObj.WantAck(m_DBIndex) = Value
        End Set
    End Property

    Public Sub TurnTracingON()
        DBObj.TurnTracing(HDR_VAR.ON_VAR)
    End Sub

    Public Sub TurnTracingOFF()
        DBObj.TurnTracing(HDR_VAR.OFF_VAR)
    End Sub

    Public Function OptionsDialog(ByVal mode As Integer) As Form
        Return New Dlg_AlertOptions(DBObj)
    End Function

    ''' <summary>
    ''' Frees the server slot. The service may already be gone, so a failure is ignored.
    ''' </summary>
    Public Sub Stopit()
        If Not m_Timer Is Nothing Then m_Timer.Dispose()
        m_Timer = Nothing
        Try
            If m_DBIndex >= 0 Then DBObj.ReleaseDataBase(m_DBIndex)
        Catch ex As Exception
        End Try
        m_DBIndex = -1
        m_ConnectOK = False
        m_DataBaseOK = False
    End Sub

End Class
