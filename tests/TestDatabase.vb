Imports System.IO
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks

''' <summary>Fresh databases made from the shipped schema with sqlite3, as the README makes them.</summary>
Public Module TestDatabase
    ''' <summary>Makes a fresh database of the given variant in folder and points MyOptions at it: "AlertDB.MDB"
    ''' for MSACCESS, or the catalog "AlertDB" (named by its full path) for SQL. Returns the file's path.</summary>
    Public Function MakeDatabase(folder As String, type As DBFILETYPE) As String
        Dim access As Boolean = type = DBFILETYPE.ACCESSDATAFILE
        Dim dbFile As String = Path.Combine(folder, If(access, "AlertDB.MDB", "AlertDB"))
        Dim schema As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "002_EVRELIODataBase", If(access, "AlertDB.sql", "AlertDB_SQL.sql"))
        Directory.CreateDirectory(folder)
        Using sqlite As Process = Process.Start(New ProcessStartInfo("sqlite3", """" & dbFile & """") With {.UseShellExecute = False, .RedirectStandardInput = True})
            sqlite.StandardInput.Write(File.ReadAllText(schema))
            sqlite.StandardInput.Close()
            sqlite.WaitForExit()
        End Using
        If MyOptions.Settings Is Nothing Then MyOptions.Settings = New MySettings()
        MyOptions.MyCurrentDirectory = folder
        MyOptions.Settings.DatabaseType = type
        MyOptions.Settings.DatabaseName = If(access, "AlertDB.MDB", dbFile)
        Return dbFile
    End Function
End Module
