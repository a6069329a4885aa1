Imports System.IO
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks
Imports Xunit

Public Class SettingsTests
    <Fact>
    Public Sub SavedConfigurationLoadsBackAndMissingFileGivesDefaults()
        ' A fresh temporary name with nothing on disk, so the load below finds no file.
        Dim name As String = Path.Combine(Path.GetTempPath(), "cfg" & Guid.NewGuid().ToString("N"))
        Dim s As New MySettings()
        ' Loading a missing file raises nothing here and leaves the defaults that the next four
        ' lines check.
        s.load(name)
        Assert.Equal(9007, s.ListenPort)
        Assert.Equal(9006, s.RemotePort)
        Assert.Equal("AlertDB.MDB", s.DatabaseName)
        Assert.Equal(DBFILETYPE.ACCESSDATAFILE, s.DatabaseType)
        s.ListenPort = 19007
        s.SMTPServer = "localhost"
        s.SMTPSecure = True
        s.DatabaseType = DBFILETYPE.SQLTYPE
        s.DatabaseName = "Alert"
        s.DatabaseCleanupDay = 7
        s.save(name)
        Try
            ' Reading back through the shared MyOptions.Load, not the instance that saved, shows
            ' that the file alone carries the values.
            MyOptions.Load(name)
            Assert.Equal(19007, MyOptions.Settings.ListenPort)
            Assert.Equal("localhost", MyOptions.Settings.SMTPServer)
            Assert.True(MyOptions.Settings.SMTPSecure)
            Assert.Equal(DBFILETYPE.SQLTYPE, MyOptions.Settings.DatabaseType)
            Assert.Equal("Alert", MyOptions.Settings.DatabaseName)
            Assert.Equal(7, MyOptions.Settings.DatabaseCleanupDay)
        Finally
            ' The name is passed without an extension, and the cleanup removes it with ".XML"
            ' appended.
            File.Delete(name & ".XML")
        End Try
    End Sub
End Class
