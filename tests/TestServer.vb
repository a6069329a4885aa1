Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.Remoting.Channels
Imports System.Runtime.Remoting.Channels.Tcp
Imports EVRELIO.DataBase
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks

''' <summary>
''' An alert server (003 DispatchThreadClass) started in this test run as the DalsaRel service starts it.
''' Use: `Using srv As New TestServer()`, or `Implements IClassFixture(Of TestServer)` to share one in a class.
''' It makes a folder with a fresh database (TestDatabase.MakeDatabase), writes the configuration XML with free
''' ports (ListenPort, RemotePort; SMTP on 127.0.0.1:SmtpPort, New(smtpPort) to name the port of a test's own
''' listener), starts the dispatcher with all its threads and seeds UserName/Password (popups on, all levels).
''' Reach it by socket: NetSocketClass.Connect(srv.UserName, srv.Password, "127.0.0.1", srv.ListenPort);
''' by remoting: srv.Remote, or AlertRemoteClass on 127.0.0.1 and srv.RemotePort. Dispose stops it (StopIt).
''' Each server runs in an AppDomain of its own, since the dispatcher's state and its remoting registration
''' are process-wide: servers may be started one after another, in any test class.
''' </summary>
Public Class TestServer
    Implements IDisposable

    Public ReadOnly Folder As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "server" & Guid.NewGuid().ToString("N"))
    Public ReadOnly ConfigName As String = Path.Combine(Folder, "DalsaRel.Config")
    Public ReadOnly ListenPort As Integer = FreePort()
    Public ReadOnly RemotePort As Integer = FreePort()
    Public ReadOnly SmtpPort As Integer
    Public ReadOnly UserName As String = "tester"
    Public ReadOnly Password As String = "secret"
    Public ReadOnly Remote As AlertDBRemote
    Private ReadOnly m_Domain As AppDomain
    Private ReadOnly m_Host As Host

    Public Sub New()
        Me.New(FreePort())
    End Sub

    Public Sub New(smtpPort As Integer)
        Me.SmtpPort = smtpPort
        MakeDatabase(Folder, DBFILETYPE.ACCESSDATAFILE)
        Dim config As New MySettings()
        config.load(ConfigName)
        config.ListenPort = ListenPort
        config.RemotePort = RemotePort
        config.SMTPServer = "127.0.0.1"
        config.SMTPPort = smtpPort
        config.MasterEmailAccount = "alerts@office.test"
        ' An SMTP login: an empty one asks for default credentials, which Mono's SmtpClient does not have.
        config.SMTPUsername = "alerts@office.test"
        config.SMTPPassword = "smtp"
        ' CheckDataBase takes the name relative to the folder of the server's assemblies.
        config.DatabaseName = Path.GetFileName(Folder) & "\AlertDB.MDB"
        config.save(ConfigName)
        m_Domain = AppDomain.CreateDomain("server", Nothing, New AppDomainSetup With {.ApplicationBase = AppDomain.CurrentDomain.BaseDirectory})
        m_Host = CType(m_Domain.CreateInstanceAndUnwrap(GetType(Host).Assembly.FullName, GetType(Host).FullName), Host)
        m_Host.Start(ConfigName)
        If ChannelServices.GetChannel("tcp") Is Nothing Then ChannelServices.RegisterChannel(New TcpClientChannel(), False)
        Remote = CType(Activator.GetObject(GetType(AlertDBRemote), "tcp://127.0.0.1:" & RemotePort & "/BlueSmokeDBaseClass"), AlertDBRemote)
        Remote.AddUser(NewUser(UserName, Password))
    End Sub

    ''' <summary>A user with popups on for every level and email and text off; the hour tables are all on.</summary>
    Public Shared Function NewUser(name As String, password As String) As USER_INFO
        Dim user As New USER_INFO With {.LogonName = name, .FirstName = name, .LastName = "", .Description = "",
            .Email_Address = "", .Text_Address = "", .AlternativeUser = "", .Popup_Send = True, .Popup_Level = CType(7, ALERT_LEVEL)}
        Text.Encoding.UTF8.GetBytes(password, 0, password.Length, user.Password, 0)
        Return user
    End Function

    Public Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>Stops the dispatcher and its threads as the service's OnStop does.</summary>
    Public Sub StopIt()
        m_Host.StopIt()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        StopIt()
        AppDomain.Unload(m_Domain)
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>Runs the dispatcher inside the server's AppDomain.</summary>
    Public Class Host
        Inherits MarshalByRefObject
        Private m_Dispatch As EVRELIO.AlertServerClass.DispatchThreadClass

        Public Sub Start(configName As String)
            m_Dispatch = New EVRELIO.AlertServerClass.DispatchThreadClass(configName)
        End Sub

        Public Sub StopIt()
            m_Dispatch.StopIt()
        End Sub

        Public Overrides Function InitializeLifetimeService() As Object
            Return Nothing
        End Function
    End Class
End Class
