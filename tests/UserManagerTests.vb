Imports System.IO
Imports System.Reflection
Imports System.Runtime.Serialization.Formatters.Binary
Imports EVRELIO.ClientIntf
Imports EVRELIO.DataBase
Imports EVRELIO.Strucks.Strucks
Imports Xunit

' The user manager's jobs through its Form1 and AlertRemoteClass, against an in-process dispatcher.
Public Class UserManagerTests
    Implements IDisposable

    Private ReadOnly m_Server As New TestServer()
    ' The settings file the program reads and writes in the folder it runs in.
    Private ReadOnly m_Config As String = "UserManager.Config"

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(m_Config)
        m_Server.Dispose()
    End Sub

    Private Sub AddUser(name As String, password As String, Optional changePassword As Boolean = False)
        Dim u As New USER_INFO With {.LogonName = name, .FirstName = name, .LastName = name, .Description = "",
            .Email_Address = "", .Text_Address = "", .AlternativeUser = "", .ChangePassword = changePassword}
        Dim b() As Byte = Text.Encoding.UTF8.GetBytes(password)
        Array.Copy(b, u.Password, b.Length)
        m_Server.DB.AddUser(u)
    End Sub

    ''' <summary>Saves the settings file Form1 reads at start, as a former session would have left it.</summary>
    Private Sub SaveSettings(user As String, password As String, autoConnect As Boolean)
        Dim s As New UserManager.MySettings With {.g_Username = user, .g_Password = password, .g_SavePassword = True,
            .g_Address = "127.0.0.1", .g_Port = CStr(m_Server.RemotePort), .g_AutoConnect = autoConnect}
        s.save(m_Config)
    End Sub

    Private Shared Function ReadSettings(name As String) As UserManager.MySettings
        Using f As New FileStream(name, FileMode.Open)
            Return CType(New BinaryFormatter().Deserialize(f), UserManager.MySettings)
        End Using
    End Function

    Private Shared Function Remote(f As UserManager.Form1) As AlertRemoteClass
        Return CType(GetType(UserManager.Form1).GetField("m_Remote", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), AlertRemoteClass)
    End Function

    Private Shared Function StatusText(f As Form) As String
        Return f.Controls.OfType(Of StatusBar)().First().Text
    End Function

    ''' <summary>Answers the next modal dialog of type T that opens, on the dialog's own message loop.</summary>
    Private Shared Sub Answer(Of T As Form)(answer As Action(Of T))
        Dim tm As New Timer With {.Interval = 50}
        AddHandler tm.Tick, Sub()
                                Dim dlg As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                                If dlg Is Nothing Then Return
                                tm.Dispose()
                                answer(dlg)
                            End Sub
        tm.Start()
    End Sub

    <Fact>
    Public Sub SavedUserConnectsAtStartAndDisconnectFreesTheSlot()
        AddUser("ANN", "secret")
        SaveSettings("ANN", "secret", True)
        Using f As New UserManager.Form1()
            f.Show()
            Assert.NotNull(f.m_UserTab)
            Dim slot As Integer = Remote(f).m_DBIndex
            Assert.True(slot > 0)
            Assert.Equal(slot, Remote(f).DBObj.MyIndex)
            Assert.Equal("Disconnect", f.Menu.MenuItems(0).MenuItems(0).Text)
            f.Disconnect()
            Assert.Null(f.m_UserTab)
            Assert.Null(AlertDBRemote.g_Remotes(slot))
            Assert.Equal("Connect", f.Menu.MenuItems(0).MenuItems(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub WrongPasswordShowsTheReasonAndStaysDisconnected()
        AddUser("ANN", "secret")
        SaveSettings("ANN", "guess", True)
        Using f As New UserManager.Form1()
            f.Show()
            Assert.Null(f.m_UserTab)
            Assert.Equal("Wrong password", StatusText(f))
            Assert.Equal("Connect", f.Menu.MenuItems(0).MenuItems(0).Text)
        End Using
    End Sub

    <Fact>
    Public Sub ForcedPasswordChangeStoresTheNewPasswordAndGoesOnWithTheNewLogin()
        AddUser("EVE", "EVE", True)
        SaveSettings("EVE", "EVE", True)
        Answer(Of UserManager.ChangePasswordDlg)(Sub(dlg)
                                                       dlg.Controls.OfType(Of TextBox)().First().Text = "apple"
                                                       dlg.DialogResult = DialogResult.OK
                                                   End Sub)
        Dim f As New UserManager.Form1()
        IO.File.AppendAllText("/tmp/umdraft/dbg4.txt", "0" & vbLf)
        f.Show()
        IO.File.AppendAllText("/tmp/umdraft/dbg4.txt", "1" & vbLf)
        Assert.NotNull(f.m_UserTab)
        IO.File.AppendAllText("/tmp/umdraft/dbg4.txt", "2" & vbLf)
        Dim slot As Integer = Remote(f).m_DBIndex
        IO.File.AppendAllText("/tmp/umdraft/dbg4.txt", "3" & vbLf)
        Assert.True(slot > 0)
        IO.File.AppendAllText("/tmp/umdraft/dbg4.txt", "4" & vbLf)
        Assert.NotNull(AlertDBRemote.g_Remotes(slot))
        IO.File.AppendAllText("/tmp/umdraft/dbg4.txt", "5" & vbLf)
        Assert.Equal(slot, Remote(f).DBObj.MyIndex)
        IO.File.AppendAllText("/tmp/umdraft/dbg4.txt", "6" & vbLf)
        Assert.False(m_Server.DB.GetUser("EVE").ChangePassword)
        IO.File.AppendAllText("/tmp/umdraft/dbg4.txt", "7" & vbLf)
        f.Close()
        IO.File.AppendAllText("/tmp/umdraft/dbg4.txt", "8" & vbLf)
        Assert.Equal("apple", ReadSettings(m_Config).g_Password)
        IO.File.AppendAllText("/tmp/umdraft/dbg4.txt", "9" & vbLf)
    End Sub

    <Fact>
    Public Sub WithoutSettingsTheLoginDialogOpensOnTheRemotePort()
        Dim port As String = Nothing
        Answer(Of UserManager.LoginFormDlg)(Sub(dlg)
                                                  port = dlg.Controls.OfType(Of TextBox)().First(Function(t) t.Name = "TextBox4").Text
                                                  dlg.DialogResult = DialogResult.Cancel
                                              End Sub)
        Using f As New UserManager.Form1()
            f.Show()
        End Using
        Assert.Equal("9006", port)
    End Sub

    <Fact>
    Public Sub ExitSavesTheWindowAndTheSettings()
        SaveSettings("ANN", "secret", False)
        Dim f As New UserManager.Form1()
        f.Show()
        f.SetDesktopBounds(40, 50, 600, 420)
        Dim bounds As Rectangle = f.DesktopBounds
        f.Close()
        Dim saved As UserManager.MySettings = ReadSettings(m_Config)
        Assert.Equal(bounds, saved.DesktopLoc)
        Assert.Equal("ANN", saved.g_Username)
        Using g As New UserManager.Form1()
            g.Show()
            Assert.Equal(bounds, g.DesktopBounds)
        End Using
    End Sub
End Class
