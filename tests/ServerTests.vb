Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports EVRELIO.DataBase
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks
Imports SocketSupport
Imports Xunit

Public Class ServerTests

    <Fact>
    Public Sub ServerStartsItsThreadsAndStopItEndsThem()
        Using srv As New TestServer()
            Assert.Equal(srv.ListenPort, srv.Remote.GetOptions().ListenPort)
            Assert.True(Listening(srv.ListenPort))
            Dim s As New Session(srv, srv.UserName, srv.Password)
            Assert.NotNull(s.WaitFor(Function(m) m.Msg_Var = HDR_VAR.VAR_ACK))
            srv.StopIt()
            Assert.False(Listening(srv.ListenPort))
            Assert.False(Listening(srv.RemotePort))
        End Using
    End Sub

    Private Shared Function Listening(port As Integer) As Boolean
        Try
            Using client As New TcpClient("127.0.0.1", port)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    ''' <summary>A messenger session as 008 holds it: NetSocketClass and its SockRcvMsg events.</summary>
    Private Class Session
        Public WithEvents Sock As New NetSocketClass()
        Private ReadOnly m_Received As New BlockingCollection(Of ALERT_MSG)

        Public Sub New(srv As TestServer, name As String, password As String, Optional port As Integer = 0)
            Assert.True(Sock.Connect(name, password, "127.0.0.1", If(port = 0, srv.ListenPort, port)))
        End Sub

        Private Sub Received(ByRef var As Object, ByRef index As Integer) Handles Sock.SockRcvMsg
            m_Received.Add(CType(var, ALERT_MSG))
        End Sub

        ''' <summary>The first message that matches within 10 seconds (the others are passed over), or Nothing.</summary>
        Public Function WaitFor(match As Func(Of ALERT_MSG, Boolean)) As ALERT_MSG
            Dim msg As ALERT_MSG = Nothing
            Dim until As Date = Now.AddSeconds(10)
            While m_Received.TryTake(msg, Math.Max(0, CInt((until - Now).TotalMilliseconds)))
                If match(msg) Then Return msg
            End While
            Return Nothing
        End Function
    End Class
End Class
