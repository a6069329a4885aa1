' Stand-in for System.Data.OleDb with the Jet 4.0 provider (Access .MDB files), which cannot be had here.
' It holds only the members that 002 DBRemoteAccess.vb and 008 DBAccess.vb call. The file named by
' "Data Source=" is a SQLite database, and the work is handed on to SQLite through Mono.Data.Sqlite.
' Jet's dialect as the given SQL uses it: each @name or ? takes the next parameter in order, and "DELETE * FROM".
' The StandIn classes below are shared with the SqlClient stand-in (stubs/SqlClient.vb).
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Friend Class OleDbConnection
        Inherits StandInConnection

        Public Sub New()
            Positional = True
        End Sub

        Protected Overrides Function FileName() As String
            Return Setting("Data Source")
        End Function

        Friend Overrides Function Failure(message As String) As Exception
            Return New OleDbException(message)
        End Function

        Friend Overrides Function Dialect(sql As String) As String
            sql = Regex.Replace(sql, "^\s*DELETE\s+\*\s+FROM", "DELETE FROM", RegexOptions.IgnoreCase)
            Return Regex.Replace(sql, "@\w+", "?")
        End Function
    End Class

    Friend Class OleDbCommand
        Inherits StandInCommand

        Public Sub New(sql As String, conn As OleDbConnection)
            MyBase.New(sql, conn)
        End Sub
    End Class

    Friend Class OleDbDataAdapter
        Inherits StandInAdapter
    End Class

    Friend Class OleDbException
        Inherits Exception

        Public Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>A connection to the SQLite file that the connection string names.</summary>
    Friend MustInherit Class StandInConnection
        Public ConnectionString As String = ""
        Friend Link As SqliteConnection
        ''' <summary>Parameters bind by position rather than by name.</summary>
        Friend Positional As Boolean

        Protected MustOverride Function FileName() As String
        Friend MustOverride Function Failure(message As String) As Exception
        Friend MustOverride Function Dialect(sql As String) As String

        ''' <summary>The value of one key of the connection string, or "".</summary>
        Protected Function Setting(key As String) As String
            For Each part As String In ConnectionString.Split(";"c)
                Dim pair() As String = part.Split(New Char() {"="c}, 2)
                If pair.Length = 2 AndAlso pair(0).Trim().Equals(key, StringComparison.OrdinalIgnoreCase) Then Return pair(1).Trim()
            Next
            Return ""
        End Function

        Public ReadOnly Property State As ConnectionState
            Get
                Return If(Link Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Public Sub Open()
            If Link IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
            Dim dbFile As String = FileName().Replace("\"c, Path.DirectorySeparatorChar)
            If Not File.Exists(dbFile) Then Throw Failure("Could not find file '" & dbFile & "'.")
            Dim conn As New SqliteConnection("Data Source=" & dbFile)
            Try
                conn.Open()
            Catch ex As SqliteException
                Throw Failure(ex.Message)
            End Try
            Link = conn
        End Sub

        Public Sub Close()
            If Link IsNot Nothing Then Link.Dispose()
            Link = Nothing
        End Sub

        Public Sub Dispose()
            Close()
        End Sub
    End Class

    Friend Class StandInCommand
        Public Connection As StandInConnection
        Public CommandTimeout As Integer = 30
        Public ReadOnly Parameters As New StandInParameters
        Private ReadOnly Text As String

        Public Sub New(sql As String, conn As StandInConnection)
            Text = sql
            Connection = conn
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = Prepare()
                Return Run(Function() cmd.ExecuteNonQuery())
            End Using
        End Function

        ''' <summary>The SQLite command: the text in SQLite's dialect, the parameters bound by name or position.
        ''' A Binary parameter with a size is exactly that long, as a binary(n) column keeps it.</summary>
        Friend Function Prepare() As SqliteCommand
            If Connection.Link Is Nothing Then Throw New InvalidOperationException("The connection is closed.")
            Dim cmd As New SqliteCommand(Connection.Dialect(Text), Connection.Link)
            cmd.CommandTimeout = CommandTimeout
            For Each p As StandInParameter In Parameters.Items
                If p.Value Is Nothing Then Throw Connection.Failure("No value given for parameter " & p.Name & ".")
                Dim value As Object = p.Value
                If TypeOf value Is Byte() AndAlso p.Size > 0 Then
                    Dim fixedLength(p.Size - 1) As Byte
                    Array.Copy(CType(value, Byte()), fixedLength, Math.Min(p.Size, CType(value, Byte()).Length))
                    value = fixedLength
                End If
                Dim bound As New SqliteParameter With {.Value = value}
                If Not Connection.Positional Then bound.ParameterName = p.Name
                cmd.Parameters.Add(bound)
            Next
            Return cmd
        End Function

        Friend Function Run(Of T)(work As Func(Of T)) As T
            Try
                Return work()
            Catch ex As SqliteException
                Throw Connection.Failure(ex.Message)
            End Try
        End Function
    End Class

    Friend Class StandInParameters
        Friend ReadOnly Items As New List(Of StandInParameter)

        Public Function Add(name As String, type As [Enum], Optional size As Integer = 0) As StandInParameter
            Dim p As New StandInParameter With {.Name = name, .Size = size}
            Items.Add(p)
            Return p
        End Function
    End Class

    Friend Class StandInParameter
        Public Value As Object
        Friend Name As String
        Friend Size As Integer
    End Class

    Friend Class StandInAdapter
        Public SelectCommand As StandInCommand

        ''' <summary>Opens a closed connection for the read and closes it again.</summary>
        Public Function Fill(ds As DataSet, srcTable As String) As Integer
            Dim conn As StandInConnection = SelectCommand.Connection
            Dim wasClosed As Boolean = conn.State = ConnectionState.Closed
            If wasClosed Then conn.Open()
            Try
                Using cmd As SqliteCommand = SelectCommand.Prepare(), adapter As New SqliteDataAdapter(cmd)
                    Return SelectCommand.Run(Function() adapter.Fill(ds, srcTable))
                End Using
            Finally
                If wasClosed Then conn.Close()
            End Try
        End Function
    End Class

End Namespace
