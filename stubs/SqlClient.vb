' Stand-in for System.Data.SqlClient (SQL Server), which cannot be had here. It holds only the members that
' 002 DBRemoteSQL.vb calls, on the StandIn classes of stubs/OleDb.vb, and hands the work on to SQLite through
' Mono.Data.Sqlite. The database is a SQLite file: the "AttachDbFilename=" file (DatabaseType MSSQL), or the
' "initial catalog=" name (DatabaseType SQL), taken in the programs' folder unless it is a full path.
' Server address, user instance and credentials are not used: the stand-in server is this machine.
' Named @ parameters are SQLite's own; getdate() and datediff(day part, a, b) are added as SQLite functions.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.SqlClient

    Friend Class SqlConnection
        Inherits OleDb.StandInConnection

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(GetDateFunction))
            SqliteFunction.RegisterFunction(GetType(DateDiffFunction))
        End Sub

        Protected Overrides Function FileName() As String
            If Setting("AttachDbFilename") <> "" Then Return Setting("AttachDbFilename")
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Setting("initial catalog"))
        End Function

        Friend Overrides Function Failure(message As String) As Exception
            Return New SqlException(message)
        End Function

        ''' <summary>The date part of datediff becomes a string for the SQLite function.</summary>
        Friend Overrides Function Dialect(sql As String) As String
            Return Regex.Replace(sql, "datediff\(\s*(\w+)\s*,", "datediff('$1',", RegexOptions.IgnoreCase)
        End Function
    End Class

    Friend Class SqlCommand
        Inherits OleDb.StandInCommand

        Public Sub New(sql As String, conn As SqlConnection)
            MyBase.New(sql, conn)
        End Sub
    End Class

    Friend Class SqlDataAdapter
        Inherits OleDb.StandInAdapter
    End Class

    Friend Class SqlException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    <SqliteFunction(Name:="getdate", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Friend Class GetDateFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(args() As Object) As Object
            Return Now
        End Function
    End Class

    ''' <summary>datediff for the day parts (day, dayofyear): the day boundaries from args(1) to args(2).</summary>
    <SqliteFunction(Name:="datediff", Arguments:=3, FuncType:=FunctionType.Scalar)>
    Friend Class DateDiffFunction
        Inherits SqliteFunction

        Public Overrides Function Invoke(args() As Object) As Object
            If TypeOf args(1) Is DBNull OrElse TypeOf args(2) Is DBNull Then Return DBNull.Value
            Return (SqliteConvert.ToDateTime(CStr(args(2))).Date - SqliteConvert.ToDateTime(CStr(args(1))).Date).Days
        End Function
    End Class

End Namespace
