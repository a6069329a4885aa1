Imports System.IO
Imports System.Reflection
Imports EVRELIO.ClientIntf
Imports EVRELIO.Strucks.Strucks
Imports Xunit

' The user manager's jobs through its Form1 and AlertRemoteClass, against the in-process server.
Public Class UserManagerTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for every test, so each test gets its own server with a fresh
    ''' database and free ports.
    ''' </summary>
    Private ReadOnly m_Server As New TestServer()
    ' The settings file the program reads and writes in the folder it runs in.
    Private ReadOnly m_Config As String = "UserManager.Config"

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The settings file sits in the current directory and would otherwise carry over to the
        ' next test; File.Delete does nothing if it is absent.
        File.Delete(m_Config)
        m_Server.Dispose()
    End Sub

    ''' <summary>Saves the settings file Form1 reads at start, as an earlier session leaves it.</summary>
    Private Sub SaveSettings(user As String, password As String, autoConnect As Boolean)
        ' Written as a previous session leaves it, with the password kept and the server's
        ' remoting port; autoConnect decides whether Show logs in.
        Dim s As New UserManager.MySettings With {.g_Username = user, .g_Password = password, .g_SavePassword = True,
            .g_Address = "127.0.0.1", .g_Port = CStr(m_Server.RemotePort), .g_AutoConnect = autoConnect}
        s.save(m_Config)
    End Sub

    ' Reads the settings file as the program does (its module MyPrivate), the password back in plain text.
    Private Function ReadSettings() As UserManager.MySettings
        ' Finds the module by name in Form1's assembly and invokes its shared Load with the file
        ' name.
        Return CType(GetType(UserManager.Form1).Assembly.GetType("UserManager.MyPrivate").GetMethod("Load").Invoke(Nothing, {m_Config}), UserManager.MySettings)
    End Function

    Private Shared Function Remote(f As UserManager.Form1) As AlertRemoteClass
        ' Reads Form1's private m_Remote field to reach the client's connection object.
        Return CType(GetType(UserManager.Form1).GetField("m_Remote", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), AlertRemoteClass)
    End Function

    Private Shared Function ConnectMenuText(f As Form) As String
        ' The first item of the first menu, whose text switches between Connect and Disconnect.
        Return f.Menu.MenuItems(0).MenuItems(0).Text
    End Function

    <Fact>
    Public Sub SavedUserConnectsAtStartAndDisconnectFreesTheSlot()
        SaveSettings(m_Server.UserName, m_Server.Password, True)
        Using f As New UserManager.Form1()
            f.Show()
            Assert.NotNull(f.m_UserTab)
            Assert.Equal("Disconnect", ConnectMenuText(f))
            ' The server-side index this login was given; WantAck being true is taken as the sign
            ' that the session holds it.
            Dim slot As Integer = Remote(f).m_DBIndex
            Assert.True(m_Server.Remote.WantAck(slot))
            f.Disconnect()
            Assert.Null(f.m_UserTab)
            Assert.Equal("Connect", ConnectMenuText(f))
            ' A new login with the same credentials gets the same index back, which shows that
            ' Disconnect released it.
            Assert.Equal(slot, CInt(m_Server.Remote.LoadDataBase(m_Server.UserName, m_Server.Password)))
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordShowsTheReasonAndStaysDisconnected()
        ' With auto-connect and a bad password, the login fails during Show and the reason lands
        ' in the status bar.
        SaveSettings(m_Server.UserName, "guess", True)
        Using f As New UserManager.Form1()
            f.Show()
            Assert.Null(f.m_UserTab)
            Assert.Equal("Wrong password", f.Controls.OfType(Of StatusBar)().First().Text)
            Assert.Equal("Connect", ConnectMenuText(f))
        End Using
    End Sub

    <Fact>
    Public Sub ForcedPasswordChangeStoresTheNewPasswordAndGoesOnWithTheNewLogin()
        Dim eve As USER_INFO = TestServer.NewUser("EVE", "EVE")
        eve.ChangePassword = True
        m_Server.Remote.AddUser(eve)
        SaveSettings("EVE", "EVE", True)
        ' Armed before Show, because the password dialog runs its own modal loop inside Show; the
        ' timer fills the first text box and confirms.
        Answer(Of UserManager.ChangePasswordDlg)(Sub(dlg)
                                                       dlg.Controls.OfType(Of TextBox)().First().Text = "apple"
                                                       dlg.DialogResult = DialogResult.OK
                                                   End Sub)
        ' Not in a Using block, since Close below is what writes the settings file checked at the
        ' end.
        Dim f As New UserManager.Form1()
        f.Show()
        Assert.NotNull(f.m_UserTab)
        Dim slot As Integer = Remote(f).m_DBIndex
        Assert.True(m_Server.Remote.WantAck(slot))
        ' The client's own index agrees with the server's after the change, so it went on with the
        ' new login.
        Assert.Equal(slot, CInt(Remote(f).DBObj.MyIndex))
        Assert.False(m_Server.Remote.GetUser("EVE").ChangePassword)
        f.Close()
        Assert.Equal("apple", ReadSettings().g_Password)
    End Sub

    <Fact>
    Public Sub WithoutSettingsTheLoginDialogOpensOnTheRemotePort()
        ' Without a settings file, Form1 opens the login dialog; its port box is read and the
        ' dialog is cancelled.
        Dim port As String = Nothing
        Answer(Of UserManager.LoginFormDlg)(Sub(dlg)
                                                  port = dlg.Controls.OfType(Of TextBox)().First(Function(t) t.Name = "TextBox4").Text
                                                  dlg.DialogResult = DialogResult.Cancel
                                              End Sub)
        Using f As New UserManager.Form1()
            f.Show()
        End Using
        ' 9006 is the dialog's own value, not the test server's free RemotePort.
        Assert.Equal("9006", port)
    End Sub

    <Fact>
    Public Sub ExitSavesTheWindowAndTheSettings()
        ' With autoConnect off, this test needs no login, only the window and the settings.
        SaveSettings(m_Server.UserName, m_Server.Password, False)
        Dim f As New UserManager.Form1()
        f.Show()
        f.SetDesktopBounds(40, 50, 600, 420)
        ' Read back after setting, since the form may adjust the requested bounds.
        Dim bounds As Rectangle = f.DesktopBounds
        f.Close()
        Assert.Equal(bounds, ReadSettings().DesktopLoc)
        Assert.Equal(m_Server.UserName, ReadSettings().g_Username)
        ' A second form must start at the saved bounds.
        Using g As New UserManager.Form1()
            g.Show()
            Assert.Equal(bounds, g.DesktopBounds)
        End Using
    End Sub
End Class
