' Reads and writes user, group, error-map, option and alert-message rows in a SQL Server database
' through one SqlConnection that the caller sets up via ConnectionString. Read methods build a
' parameterized SELECT and let SqlDataAdapter.Fill run it. They then copy each DataRow into an
' EVRELIO.Strucks structure, growing the result array one row at a time. Write methods open the
' connection themselves, run one INSERT, UPDATE or DELETE, close it again and return the affected
' row count, or -1 on failure. Every data method runs its database work inside SyncLock on the
' MutxLockIt object, so calls on one instance take turns on the single connection. A user's group
' membership is a Groups byte array indexed by group Number, and the group methods combine it with
' a caller's byte mask position by position.
Imports System
Imports System.Data.SqlDbType
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Collections
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks
Imports EVRELIO.Strucks.Strucks.STATUS_DB
#Region " Class DBRemoteSQL "
#Region " Methods                      Group Users "
#Region " Methods                               Read "
#Region " Methods                                    User Table MS-SQL      "

#End Region
#End Region
#End Region

''' <summary>
''' Keeps no cached rows: each call goes to the database directly, and the state kept between calls
''' is the connection, the lock object and the last-statement and last-error strings.
''' </summary>
Public Class DBRemoteSQL

    ''' <summary>
    ''' The connection every method uses. The ConnectionString setter creates it, so it stays
    ''' Nothing until that setter has run at least once.
    ''' </summary>
    Private DbConn As SqlConnection
    ''' <summary>
    ''' Overwritten with the SQL text of the statement about to run at the start of each locked
    ''' section, so it always holds the most recent statement, successful or not.
    ''' </summary>
    Private exceptionwarning As String
    ''' <summary>
    ''' Lock object for all database work on this instance. SyncLock uses it as a monitor, so
    ''' threads sharing this instance wait for each other before touching DbConn.
    ''' </summary>
    Private MutxLockIt As Mutex

    ''' <summary>
    ''' Holds the text of the last caught error, prefixed with a label for the operation. Each
    ''' failing handler overwrites it rather than appending, and a later success does not clear it.
    ''' </summary>
    Dim g_exceptionmessage As String = ""

    Private returnValue As Object

    ''' <summary>
    ''' Opens or creates the named system mutex without taking ownership of it. If that throws, the
    ''' exception is discarded and MutxLockIt stays Nothing, and every later SyncLock on it then
    ''' raises an exception before any database work.
    ''' </summary>
    Public Sub New()

        MyBase.New()
        exceptionwarning = ""

        Try
            MutxLockIt = New Mutex(False, "ALSvrPIEDBmtx")
        Catch ex As Exception
        End Try


        Return
    End Sub






#Region "DBRemoteSQL Interface    Methods"
#Region "      User Interface"
#Region "         Read"
    '//=====================================================================
    '//                  Get all the users
    '//=====================================================================
    Public Function GetAllUsers() As USER_INFO()

        ' Returns every UsersTbl row as a USER_INFO array sorted by Name, or Nothing when the
        ' table has no rows.
        Dim dt As DataTable
        Dim row As DataRow
        Dim sqlstring As String
        Dim tInfo() As USER_INFO
        Dim index As Int32 = 0

        tInfo = Nothing
        index = 0


        ' A connection whose string was cleared is dropped here. The command below then has no
        ' connection, so Fill raises an InvalidOperationException that the SqlException handler
        ' does not catch, and it reaches the caller.
        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If


        sqlstring = "SELECT * from UsersTbl ORDER BY Name ASC"

        ' Both the query and the copy into tInfo happen under the lock, so no other method on this
        ' instance can use DbConn meanwhile. A Return or an exception inside the SyncLock still
        ' releases the lock.
        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// select command
            Try
                Dim ds As DataSet = New DataSet()
                Dim cmd As SqlCommand = New SqlCommand(sqlstring, DbConn)
                Dim addDataAdapter As SqlDataAdapter

                cmd.CommandTimeout = 30
                addDataAdapter = New SqlDataAdapter
                addDataAdapter.SelectCommand = cmd
                ' Fill opens DbConn when it is closed and closes it again afterwards. The read
                ' methods therefore never call Open or Close themselves, and they leave the
                ' connection in the state they found it.
                addDataAdapter.Fill(ds, "UsersTbl")

                dt = ds.Tables(0)

                If dt.Rows.Count > 0 Then
                    For Each row In dt.Rows


                        index = 0
                        ' Growth example: the first row makes tInfo length 1 and writes index 0.
                        ' The second row sets index to 1, and ReDim Preserve extends the array to
                        ' length 2 while keeping element 0. With no rows, tInfo stays Nothing.
                        If tInfo Is Nothing Then
                            ReDim Preserve tInfo(0)
                        Else
                            index = tInfo.Length
                            ReDim Preserve tInfo(index)
                        End If

                        tInfo(index) = New USER_INFO()
                        ' Columns are converted implicitly to the field types. Only the three time
                        ' columns below are checked for NULL, so a NULL in any other column fails
                        ' the conversion with an exception that is not a SqlException.
                        tInfo(index).LogonName = row.Item("Name")
                        tInfo(index).FirstName = row.Item("FirstName")
                        tInfo(index).LastName = row.Item("Lastname")
                        tInfo(index).Description = row.Item("Description")
                        tInfo(index).Groups = row.Item("Groups")
                        tInfo(index).Email_Send = row.Item("Email_Send")
                        tInfo(index).Email_Address = row.Item("Email_Address")
                        tInfo(index).Email_Level = row.Item("Email_Level")
                        tInfo(index).Text_Send = row.Item("Text_Send")
                        tInfo(index).Text_Address = row.Item("Text_Address")
                        tInfo(index).Text_Level = row.Item("Text_Level")
                        tInfo(index).Popup_Send = row.Item("Popup_Send")
                        tInfo(index).Popup_Level = row.Item("Popup_Level")
                        tInfo(index).ChangePassword = row.Item("ChangePassword")

                        tInfo(index).RequireResponce = row.Item("RequireResponce")
                        tInfo(index).IntervalTime = row.Item("IntervalTime")
                        tInfo(index).MaxSend = row.Item("MaxSend")
                        tInfo(index).AlternativeUser = row.Item("AlternativeUser")
                        ' A NULL time column leaves that field at the value New USER_INFO() gave
                        ' it, instead of failing the conversion.
                        If (row.Item("Email_Time") Is DBNull.Value = False) Then
                            tInfo(index).Email_Time = row.Item("Email_Time")
                        End If
                        If (row.Item("Text_Time") Is DBNull.Value = False) Then
                            tInfo(index).Text_Time = row.Item("Text_Time")
                        End If
                        If (row.Item("Popup_Time") Is DBNull.Value = False) Then
                            tInfo(index).Popup_Time = row.Item("Popup_Time")
                        End If
                        tInfo(index).Password = row.Item("Password")
                    Next
                End If
            Catch ex As SqlException
                ' The message is recorded and also shown in a dialog. tInfo is still Nothing at
                ' this point because only Fill talks to the server, and it fails before any row is
                ' copied.
                g_exceptionmessage = "GetAllUsers: " & ex.Message.ToString
                MsgBox(g_exceptionmessage, , "Errror")
            End Try
            Return tInfo
        End SyncLock
    End Function


    '//=====================================================================
    '//                  Get one user by name
    '//=====================================================================
    Public Function GetUser(ByRef name As String) As USER_INFO

        ' Looks up one user by exact Name match. Returns Nothing when no row or more than one row
        ' matches, and also on a SqlException.
        Dim dt As DataTable = Nothing
        Dim row As DataRow
        Dim sqlstring As String

        sqlstring = "SELECT * from UsersTbl WHERE Name = @NAME"

        GetUser = Nothing
        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If


        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// select command
            Try
                Dim ds As DataSet = New DataSet()
                Dim cmd As SqlCommand = New SqlCommand(sqlstring, DbConn)
                Dim addDataAdapter As SqlDataAdapter

                ' The name travels as a 50-character VarChar parameter and is never spliced into
                ' the SQL text, so quotes in a name need no escaping.
                cmd.Parameters.Add("@NAME", SqlDbType.VarChar, 50).Value = name
                cmd.CommandTimeout = 30
                addDataAdapter = New SqlDataAdapter
                addDataAdapter.SelectCommand = cmd
                addDataAdapter.Fill(ds, "UsersTbl")

                dt = ds.Tables(0)

                ' Any count other than exactly one leaves the function value at the Nothing set
                ' earlier, so duplicate names are treated the same as a missing user.
                If dt.Rows.Count = 1 Then
                    GetUser = New USER_INFO()
                    row = dt.Rows(0)
                    GetUser.LogonName = row.Item("Name")
                    GetUser.FirstName = row.Item("FirstName")
                    GetUser.LastName = row.Item("Lastname")
                    GetUser.Description = row.Item("Description")
                    GetUser.Groups = row.Item("Groups")
                    GetUser.Email_Send = row.Item("Email_Send")
                    GetUser.Email_Address = row.Item("Email_Address")
                    GetUser.Email_Level = row.Item("Email_Level")
                    GetUser.Text_Send = row.Item("Text_Send")
                    GetUser.Text_Address = row.Item("Text_Address")
                    GetUser.Text_Level = row.Item("Text_Level")
                    GetUser.Popup_Send = row.Item("Popup_Send")
                    GetUser.Popup_Level = row.Item("Popup_Level")
                    GetUser.ChangePassword = row.Item("ChangePassword")

                    GetUser.RequireResponce = row.Item("RequireResponce")
                    GetUser.IntervalTime = row.Item("IntervalTime")
                    GetUser.MaxSend = row.Item("MaxSend")
                    GetUser.AlternativeUser = row.Item("AlternativeUser")
                    If (row.Item("Email_Time") Is DBNull.Value = False) Then
                        GetUser.Email_Time = row.Item("Email_Time")
                    End If
                    If (row.Item("Text_Time") Is DBNull.Value = False) Then
                        GetUser.Text_Time = row.Item("Text_Time")
                    End If
                    If (row.Item("Popup_Time") Is DBNull.Value = False) Then
                        GetUser.Popup_Time = row.Item("Popup_Time")
                    End If
                    GetUser.Password = row.Item("Password")
                End If
            Catch ex As SqlException
                g_exceptionmessage = "GetAllUsers: " & ex.Message.ToString
                Return Nothing
            End Try
        End SyncLock
    End Function


#End Region
#Region "          Write"
    ''' <summary>
    ''' Inserts one UsersTbl row from user. Returns ExecuteNonQuery's count, which is 1 when the row
    ''' is added, or -1 on a SqlException such as a key or length violation.
    ''' </summary>
    Public Function AddUser(ByVal user As USER_INFO) As Int32

        Dim sqlstring As String
        '//
        '//           INSERT into USERSTBL

        sqlstring = _
        "Insert into UsersTbl " + _
        "(Name,FirstName,LastName,Description,Groups,Email_Send,Email_Address,Email_Level,Text_Send,Text_Address,Text_Level,Popup_Send,Popup_Level,RequireResponce,IntervalTime,MaxSend,AlternativeUser,Email_Time,Text_Time,Popup_Time,Password,ChangePassword) " + _
        "VALUES (@P1,@P2,@P3,@P4,@P5,@P6,@P7,@P8,@P9,@P10,@P11,@P12,@P14,@P15,@P16,@P17,@P18,@P19,@P20,@P21,@P22,@P23) "

        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        Dim Mycommand As SqlCommand

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Insert command
            Try
                ' ExecuteNonQuery needs an open connection, so the write methods open it
                ' themselves and the connection must be closed on entry. Opening an already open
                ' SqlConnection throws InvalidOperationException, which this handler does not
                ' catch.
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                ' Values pair with the column list by position, not by placeholder number. The
                ' thirteenth placeholder is @P14 and lands in Popup_Level, and the list runs on to
                ' @P23, so both lists hold 22 entries.
                Mycommand.Parameters.Add("@P1", SqlDbType.VarChar, 50).Value = user.LogonName
                Mycommand.Parameters.Add("@P2", SqlDbType.VarChar, 50).Value = user.FirstName
                Mycommand.Parameters.Add("@P3", SqlDbType.VarChar, 50).Value = user.LastName
                Mycommand.Parameters.Add("@P4", SqlDbType.VarChar, 200).Value = user.Description
                ' Groups is sent as fixed 50-byte binary. GetAllUsersInGroup and
                ' RemoveGroupFromUsers later read bytes 0 to 49 of it.
                Mycommand.Parameters.Add("@P5", SqlDbType.Binary, 50).Value = user.Groups
                Mycommand.Parameters.Add("@P6", SqlDbType.Bit).Value = user.Email_Send
                Mycommand.Parameters.Add("@P7", SqlDbType.VarChar, 50).Value = user.Email_Address
                Mycommand.Parameters.Add("@P8", SqlDbType.SmallInt).Value = user.Email_Level
                Mycommand.Parameters.Add("@P9", SqlDbType.Bit).Value = user.Text_Send
                Mycommand.Parameters.Add("@P10", SqlDbType.VarChar, 50).Value = user.Text_Address
                Mycommand.Parameters.Add("@P11", SqlDbType.SmallInt).Value = user.Text_Level
                Mycommand.Parameters.Add("@P12", SqlDbType.Bit).Value = user.Popup_Send
                Mycommand.Parameters.Add("@P14", SqlDbType.SmallInt).Value = user.Popup_Level
                Mycommand.Parameters.Add("@P15", SqlDbType.Bit).Value = user.RequireResponce
                Mycommand.Parameters.Add("@P16", SqlDbType.SmallInt).Value = user.IntervalTime
                Mycommand.Parameters.Add("@P17", SqlDbType.SmallInt).Value = user.MaxSend
                Mycommand.Parameters.Add("@P18", SqlDbType.VarChar, 50).Value = user.AlternativeUser
                ' The three schedule arrays go in as 168-byte binary and Password as 10-byte
                ' binary, each taken from the structure field as it stands.
                Mycommand.Parameters.Add("@P19", SqlDbType.Binary, 168).Value = user.Email_Time
                Mycommand.Parameters.Add("@P20", SqlDbType.Binary, 168).Value = user.Text_Time
                Mycommand.Parameters.Add("@P21", SqlDbType.Binary, 168).Value = user.Popup_Time
                Mycommand.Parameters.Add("@P22", SqlDbType.Binary, 10).Value = user.Password
                Mycommand.Parameters.Add("@P23", SqlDbType.Bit).Value = user.ChangePassword

                Mycommand.Connection = DbConn
                Mycommand.CommandTimeout = 30
                AddUser = Mycommand.ExecuteNonQuery
                ' Close runs here only on success. The handler closes the connection on the
                ' failure path, so either way it is closed for the next Open.
                DbConn.Close()
            Catch ex As SqlException
                g_exceptionmessage = "EntryNew(UsersTbl): " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                Return -1
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Rewrites every column of the row whose Name equals OldName, so passing the old name with a
    ''' new LogonName renames the user. Returns rows changed (0 when OldName is absent) or -1 on a
    ''' SqlException.
    ''' </summary>
    Public Function ModUser(ByRef OldName As String, ByVal user As USER_INFO) As Int32

        Dim sqlstring As String
        '//
        '//           UPDATE USERSTBL

        sqlstring = _
        "Update UsersTbl Set " + _
         "Name = @P1, " + _
        "Groups = @P2, " + _
        "Email_Send = @P3, " + _
        "Email_Address = @P4, " + _
        "Email_Level = @P5," + _
        "Text_Send = @P6, " + _
        "Text_Address = @P7, " + _
        "Text_Level = @P8," + _
        "Popup_Send = @P9, " + _
        "Popup_Level = @P11," + _
        "RequireResponce = @P12, " + _
        "IntervalTime = @P13, " + _
        "MaxSend = @P14, " + _
        "AlternativeUser = @P15, " + _
        "FirstName = @P16, " + _
        "LastName = @P17, " + _
        "Description = @P18, " + _
        "Email_Time = @P19, " + _
        "Text_Time = @P20, " + _
        "Popup_Time = @P21, " + _
        "Password = @P22, " + _
        "ChangePassword = @P23 " + _
        "WHERE Name = @NAME "

        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        Dim Mycommand As SqlCommand

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Update command
            Try
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                ' @P1 carries the new name, while @NAME at the end carries OldName for the WHERE
                ' clause. Placeholder numbering goes from @P9 to @P11, and @P11 maps to
                ' Popup_Level.
                Mycommand.Parameters.Add("@P1", SqlDbType.VarChar, 50).Value = user.LogonName
                Mycommand.Parameters.Add("@P2", SqlDbType.Binary, 50).Value = user.Groups
                Mycommand.Parameters.Add("@P3", SqlDbType.Bit).Value = user.Email_Send
                Mycommand.Parameters.Add("@P4", SqlDbType.VarChar, 50).Value = user.Email_Address
                Mycommand.Parameters.Add("@P5", SqlDbType.SmallInt).Value = user.Email_Level
                Mycommand.Parameters.Add("@P6", SqlDbType.Bit).Value = user.Text_Send
                Mycommand.Parameters.Add("@P7", SqlDbType.VarChar, 50).Value = user.Text_Address
                Mycommand.Parameters.Add("@P8", SqlDbType.SmallInt).Value = user.Text_Level
                Mycommand.Parameters.Add("@P9", SqlDbType.Bit).Value = user.Popup_Send
                Mycommand.Parameters.Add("@P11", SqlDbType.SmallInt).Value = user.Popup_Level
                Mycommand.Parameters.Add("@P12", SqlDbType.Bit).Value = user.RequireResponce
                Mycommand.Parameters.Add("@P13", SqlDbType.SmallInt).Value = user.IntervalTime
                Mycommand.Parameters.Add("@P14", SqlDbType.SmallInt).Value = user.MaxSend
                Mycommand.Parameters.Add("@P15", SqlDbType.VarChar, 50).Value = user.AlternativeUser
                Mycommand.Parameters.Add("@P16", SqlDbType.VarChar, 50).Value = user.FirstName
                Mycommand.Parameters.Add("@P17", SqlDbType.VarChar, 50).Value = user.LastName
                Mycommand.Parameters.Add("@P18", SqlDbType.VarChar, 200).Value = user.Description
                Mycommand.Parameters.Add("@P19", SqlDbType.Binary, 168).Value = user.Email_Time
                Mycommand.Parameters.Add("@P20", SqlDbType.Binary, 168).Value = user.Text_Time
                Mycommand.Parameters.Add("@P21", SqlDbType.Binary, 168).Value = user.Popup_Time
                Mycommand.Parameters.Add("@P22", SqlDbType.Binary, 10).Value = user.Password
                Mycommand.Parameters.Add("@P23", SqlDbType.Bit).Value = user.ChangePassword
                Mycommand.Parameters.Add("@NAME", SqlDbType.VarChar, 50).Value = OldName

                Mycommand.Connection = DbConn
                ' No CommandTimeout is set on this command, so SqlCommand's default applies
                ' instead of the explicit 30 seconds used elsewhere.
                ModUser = Mycommand.ExecuteNonQuery
                DbConn.Close()
            Catch ex As SqlException
                g_exceptionmessage = "ModUser: " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                ModUser = -1
            End Try
        End SyncLock


    End Function


    ''' <summary>
    ''' Resolves the name through GetUser first. A missing name, or one that matches several rows,
    ''' therefore returns -1 rather than a count of 0.
    ''' </summary>
    Public Function DelUser(ByVal name As String) As Int32

        Dim user As USER_INFO
        ' GetUser takes the lock and releases it before DelUser(user) takes it again, so another
        ' call on this instance can run between the lookup and the delete.
        user = GetUser(name)
        If user Is Nothing Then
            Return -1
        End If
        ' user is typed USER_INFO, so overload resolution calls the delete-by-record version
        ' rather than recursing into this one.
        DelUser = DelUser(user)
    End Function


    ''' <summary>
    ''' Deletes every UsersTbl row whose Name equals user.LogonName; no other field of user is read.
    ''' </summary>
    Public Function DelUser(ByVal user As USER_INFO) As Int32

        Dim sqlstring As String
        sqlstring = "DELETE from UsersTbl WHERE Name = @NAME "

        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        Dim Mycommand As SqlCommand

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Delete command
            Try
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                Mycommand.Parameters.Add("@NAME", SqlDbType.VarChar, 50).Value = user.LogonName
                Mycommand.Connection = DbConn
                Mycommand.CommandTimeout = 30
                DelUser = Mycommand.ExecuteNonQuery
                DbConn.Close()
            Catch ex As Exception
                g_exceptionmessage = "DelUser(UserTbl): " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                DelUser = -1
            End Try
        End SyncLock
    End Function
#End Region
#End Region

#Region "      User/Group Interface"
#Region "         Read/Write"


    ''' <summary>
    ''' Builds one flat list of users then groups. Users appear as "U-" plus LogonName in Name
    ''' order, and groups as "G-" plus Name in Number order; for example, user bob and group Ops
    ''' give U-bob followed by G-Ops.
    ''' </summary>
    Public Function GetUserList() As ArrayList
        Dim list As New ArrayList
        ' Any exception stops collection, and whatever was added so far is returned. Each getter
        ' locks separately, so the two halves come from two separate reads.
        Try
            ' //
            ' // get users
            Dim users() As USER_INFO
            users = Me.GetAllUsers()
            ' Both getters return Nothing for an empty table, which is why Nothing is tested
            ' before Length.
            If Not (users Is Nothing) Then
                If users.Length > 0 Then
                    For Each user As USER_INFO In users
                        list.Add("U-" & user.LogonName)
                    Next

                End If
            End If

            ' //
            ' // get Groups
            Dim groups() As GROUP_INFO
            groups = Me.GetAllGroups()
            If Not (groups Is Nothing) Then
                If groups.Length > 0 Then
                    For Each group As GROUP_INFO In groups
                        list.Add("G-" & group.Name)
                    Next
                End If
            End If
        Catch ex As Exception

        End Try
        Return list
    End Function


    '//=====================================================================
    '//                  Get all the groups
    '//=====================================================================
    Public Function GetAllGroups() As GROUP_INFO()

        ' Returns every GroupTbl row as GROUP_INFO sorted by Number, with Index taken from Number.
        ' Returns Nothing when the table is empty or the query fails.
        Dim dt As DataTable = Nothing
        Dim row As DataRow
        Dim sqlstring As String
        Dim tInfo() As GROUP_INFO

        sqlstring = "SELECT * from GroupTbl ORDER BY Number ASC"

        Dim index As Int32 = 0
        GetAllGroups = Nothing
        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// select command
            Try
                Dim ds As DataSet = New DataSet()
                Dim cmd As SqlCommand = New SqlCommand(sqlstring, DbConn)
                Dim addDataAdapter As SqlDataAdapter

                cmd.CommandTimeout = 30
                addDataAdapter = New SqlDataAdapter
                addDataAdapter.SelectCommand = cmd
                ' The table name given to Fill only labels the local DataTable. The rows come from
                ' the SELECT, and Tables(0) is read below regardless of that name.
                addDataAdapter.Fill(ds, "UsersTbl")

                dt = ds.Tables(0)

                If dt.Rows.Count > 0 Then
                    For Each row In dt.Rows

                        index = 0
                        If tInfo Is Nothing Then
                            ReDim Preserve tInfo(0)
                        Else
                            index = tInfo.Length
                            ReDim Preserve tInfo(index)
                        End If

                        tInfo(index) = New GROUP_INFO()
                        tInfo(index).Index = row.Item("Number")
                        tInfo(index).Name = row.Item("Name")
                        ' Description may be NULL; in that case the field keeps its default.
                        If row.Item("Description") Is DBNull.Value = False Then
                            tInfo(index).Description = row.Item("Description")
                        End If
                    Next
                End If
            Catch ex As SqlException
                g_exceptionmessage = "GetGroups: " & ex.Message.ToString
                ' Exit Function returns the Nothing assigned before the lock, and leaving the
                ' SyncLock block releases the lock.
                Exit Function
            End Try
            Return tInfo
        End SyncLock
    End Function


    '//=====================================================================
    '//                  Get one group by name
    '//=====================================================================
    Public Function GetGroup(ByRef name As String) As GROUP_INFO

        ' Finds one group by exact name. Returns Nothing unless exactly one row matches, and
        ' Nothing on a SqlException.
        Dim dt As DataTable = Nothing
        Dim row As DataRow
        Dim sqlstring As String

        sqlstring = "SELECT * from GroupTbl WHERE Name = @NAME"

        GetGroup = Nothing
        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// select command
            Try
                Dim ds As DataSet = New DataSet()
                Dim cmd As SqlCommand = New SqlCommand(sqlstring, DbConn)
                Dim addDataAdapter As SqlDataAdapter

                cmd.Parameters.Add("@NAME", SqlDbType.VarChar, 50).Value = name
                cmd.CommandTimeout = 30
                addDataAdapter = New SqlDataAdapter
                addDataAdapter.SelectCommand = cmd
                addDataAdapter.Fill(ds, "GroupTbl")

                dt = ds.Tables(0)

                If dt.Rows.Count = 1 Then
                    GetGroup = New GROUP_INFO()
                    row = dt.Rows(0)
                    GetGroup.Index = row.Item("Number")
                    GetGroup.Name = row.Item("Name")
                    If row.Item("Description") Is DBNull.Value = False Then
                        GetGroup.Description = row.Item("Description")
                    End If
                End If
            Catch ex As SqlException
                g_exceptionmessage = "GetGroup: " & ex.Message.ToString
                Return Nothing
            End Try
        End SyncLock
    End Function


#End Region
#Region "          Write"
    ''' <summary>
    ''' Inserts Name, Number and Description, with Number taken from group.Index as a SmallInt, so
    ''' it must fit in -32768 to 32767. Returns the count or -1.
    ''' </summary>
    Public Function AddGroup(ByVal group As GROUP_INFO) As Int32

        Dim sqlstring As String
        '//
        '//           INSERT into GROUPTBL

        sqlstring = "Insert into GroupTbl " + _
          "(Name,Number,Description) " + _
          "VALUES (@P1,@P2,@P3) "

        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        Dim Mycommand As SqlCommand

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Insert command
            Try
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                Mycommand.Parameters.Add("@P1", SqlDbType.VarChar, 50).Value = group.Name
                Mycommand.Parameters.Add("@P2", SqlDbType.SmallInt).Value = group.Index
                Mycommand.Parameters.Add("@P3", SqlDbType.VarChar, 200).Value = group.Description
                Mycommand.Connection = DbConn
                Mycommand.CommandTimeout = 30
                AddGroup = Mycommand.ExecuteNonQuery
                DbConn.Close()
            Catch ex As SqlException
                g_exceptionmessage = "AddGroup(GroupTbl): " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                Return -1
            End Try
        End SyncLock


    End Function

    Public Function ModGroup(ByVal group As GROUP_INFO) As Int32
        Dim sqlstring As String
        '//
        '//           UPDATE GROUPTBL

        sqlstring = _
        "Update GroupTbl Set " + _
         "Name = @P1, " + _
         "Number = @P2, " + _
         "Description = @P3 " + _
        "WHERE Number = @NUMBER "

        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        Dim Mycommand As SqlCommand

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Update command
            Try
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                Mycommand.Parameters.Add("@P1", SqlDbType.VarChar, 50).Value = group.Name
                Mycommand.Parameters.Add("@P2", SqlDbType.SmallInt).Value = group.Index
                Mycommand.Parameters.Add("@P3", SqlDbType.VarChar, 200).Value = group.Description
                Mycommand.Parameters.Add("@NUMBER", SqlDbType.SmallInt).Value = group.Index
                Mycommand.Connection = DbConn
                ModGroup = Mycommand.ExecuteNonQuery
                DbConn.Close()
            Catch ex As SqlException
                g_exceptionmessage = "ModGroup: " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                ModGroup = -1
            End Try
        End SyncLock
    End Function


    ''' <summary>
    ''' Looks the group up by name to get its Number, then deletes by Number. Returns -1 when the
    ''' name matches no row or several rows.
    ''' </summary>
    Public Function DelGroup(ByVal name As String) As Int32

        Dim group As GROUP_INFO
        group = GetGroup(name)
        If group Is Nothing Then
            Return -1
        End If
        DelGroup = DelGroup(group)
    End Function


    ''' <summary>
    ''' Deletes by group.Index only, ignoring the name in group. Users' Groups bytes are left as
    ''' they are; RemoveGroupFromUsers is the method that clears bytes in them.
    ''' </summary>
    Public Function DelGroup(ByVal group As GROUP_INFO) As Int32

        Dim sqlstring As String
        sqlstring = "DELETE from GroupTbl WHERE Number = @INDEX "

        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        Dim Mycommand As SqlCommand

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Delete command
            Try
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                Mycommand.Parameters.Add("@INDEX", SqlDbType.SmallInt).Value = group.Index
                Mycommand.Connection = DbConn
                Mycommand.CommandTimeout = 30
                DelGroup = Mycommand.ExecuteNonQuery
                DbConn.Close()
            Catch ex As Exception
                g_exceptionmessage = "DelGroup(GroupTbl): " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                DelGroup = -1
            End Try
        End SyncLock

    End Function


    ''' <summary>
    ''' Turns group names into a byte mask with 1 at each found group's Number and 0 elsewhere, then
    ''' delegates to the Byte() overload. For example, names whose groups have Number 3 and 7 give
    ''' Mask(3) = 1 and Mask(7) = 1.
    ''' </summary>
    Public Function GetAllUsersInGroup(ByRef names() As String) As ArrayList
        ' Mask gets MAX_GROUP + 1 elements, and the loops in this class touch indexes 0 to 49, so
        ' the array must reach at least index 49.
        Dim Mask(MAX_GROUP) As Byte
        Dim i As Int32

        ' A new Byte array already holds zeros; this loop sets the first 50 explicitly.
        For i = 0 To 49
            Mask(i) = 0
        Next
        Dim group As GROUP_INFO
        For Each name As String In names
            group = Me.GetGroup(name)
            ' Unknown names make GetGroup return Nothing and are skipped. A group Number outside
            ' the array bounds would throw IndexOutOfRangeException at the assignment.
            If (group Is Nothing) = False Then
                Mask(group.Index) = 1
            End If
        Next

        ' The argument is a Byte array, so this call resolves to the mask overload rather than
        ' back to this one.
        Return GetAllUsersInGroup(Mask)

    End Function


    ''' <summary>
    ''' Returns the names of users whose stored Groups array shares a nonzero And with Mask anywhere
    ''' in bytes 0 to 49, without duplicates. Returns an empty ArrayList when none match, and also
    ''' on a SqlException.
    ''' </summary>
    Public Function GetAllUsersInGroup(ByRef Mask() As Byte) As ArrayList
        Dim sqlstring As String
        Dim dt As DataTable
        Dim result As Int32

        Dim ret As New ArrayList
        dt = Nothing
        sqlstring = _
         "Select Name,Groups from UsersTbl"
        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// select command
            Try
                Dim user As String
                Dim i As Int32
                Dim found As Byte = 0
                Dim ds As DataSet = New DataSet()
                Dim cmd As SqlCommand = New SqlCommand(sqlstring, DbConn)
                Dim addDataAdapter As SqlDataAdapter
                Dim row As DataRow
                Dim dbMask() As Byte


                cmd.CommandTimeout = 30
                addDataAdapter = New SqlDataAdapter
                addDataAdapter.SelectCommand = cmd
                addDataAdapter.Fill(ds, "UsersTbl")
                dt = ds.Tables(0)

                ReDim dbMask(MAX_GROUP)
                i = 0
                If dt.Rows.Count > 0 Then
                    For Each row In dt.Rows
                        user = row.Item("Name")
                        ' dbMask is replaced by the row's own array. A NULL Groups value, or one
                        ' shorter than 50 bytes, raises an exception here or in the loop that the
                        ' SqlException handler does not catch.
                        dbMask = row.Item("Groups")
                        found = 0
                        For i = 0 To 49
                            ' The test is a bitwise And per byte, and a nonzero Byte converts to
                            ' True. For example, Mask(3) = 1 with stored byte 3 = 1 gives 1, a
                            ' match, while stored byte 3 = 2 gives 1 And 2 = 0, no match. The
                            ' first matching byte ends the scan for that user.
                            If (Mask(i) And dbMask(i)) Then
                                found = 1
                                Exit For
                            End If
                        Next
                        If found = 1 Then
                            ' Contains prevents a name that appears in two rows from being listed
                            ' twice. It is a linear search over the list built so far.
                            If ret.Contains(user) = False Then
                                ret.Add(user)
                            End If
                        End If

                    Next
                End If
            Catch ex As SqlException
                g_exceptionmessage = "ModGroup: " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                result = -1
            End Try
        End SyncLock
        Return ret
    End Function

    ''' <summary>
    ''' Reads Name and Groups of every user, ANDs each Groups value with Mask and writes it
    ''' back to UsersTbl. Returns 0 normally and -1 on SqlException.
    ''' </summary>
    Public Function RemoveGroupFromUsers(ByRef Mask() As Byte)
        Dim result As Int32
        Dim sqlstring As String
        Dim dt As DataTable = Nothing
        sqlstring = _
                        "Select Name,Groups from UsersTbl"

        ' This method has no empty-connection check, so DbConn must already be set through
        ' ConnectionString.
        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// select command
            Try
                Dim i As Int32
                Dim ds As DataSet = New DataSet()
                Dim cmd As SqlCommand = New SqlCommand(sqlstring, DbConn)
                Dim addDataAdapter As SqlDataAdapter
                Dim row As DataRow
                Dim dbMask() As Byte


                cmd.CommandTimeout = 30
                addDataAdapter = New SqlDataAdapter
                addDataAdapter.SelectCommand = cmd
                addDataAdapter.Fill(ds, "UsersTbl")
                dt = ds.Tables(0)

                ReDim dbMask(MAX_GROUP)
                i = 0
                If dt.Rows.Count > 0 Then
                    ' Fill has closed the connection again by now, so it is opened once here for
                    ' all the per-user UPDATEs and closed after the loop.
                    DbConn.Open()
                    For Each row In dt.Rows
                        dbMask = row.Item("Groups")
                        For i = 0 To 49
                            ' Mask acts as a keep-mask: a 0 byte clears that group, and a 1 byte
                            ' keeps a stored 1. For example, to remove group 4, set Mask(4) = 0
                            ' and every other byte to 255; stored byte 4 then drops from 1 to 0
                            ' and the rest stay as they were.
                            dbMask(i) = Mask(i) And dbMask(i)
                        Next
                        ' Writing back into the DataRow, and AcceptChanges below, only change the
                        ' local DataSet; the per-row command is what updates the database.
                        row.Item("Groups") = dbMask
                        ' A new command is built for each row on the already open connection. From
                        ' here on cmd refers to the UPDATE, not the original SELECT.
                        cmd = New SqlCommand("Update UsersTbl Set Groups = @P1 WHERE Name = @NAME", DbConn)
                        cmd.Parameters.Add("@P1", SqlDbType.Binary, 50).Value = dbMask
                        cmd.Parameters.Add("@NAME", SqlDbType.VarChar, 50).Value = row.Item("Name")
                        ' Each UPDATE is its own statement with no enclosing transaction, so an
                        ' exception part way through leaves earlier users already changed.
                        cmd.ExecuteNonQuery()
                    Next
                    DbConn.Close()
                    ds.AcceptChanges()
                End If
            Catch ex As SqlException
                g_exceptionmessage = "ModGroup: " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                result = -1
            End Try
        End SyncLock
        Return result
    End Function

    '//=====================================================================
    '//                  Get all the error maps
    '//=====================================================================
    Public Function GetAllErrorsMaps() As ERRORMAP_INFO()

        ' Returns every ErrorMapTbl row sorted by Name, with the Notify column filling NotifyList.
        ' Returns Nothing for an empty table or a SqlException.
        Dim dt As DataTable = Nothing
        Dim row As DataRow
        Dim sqlstring As String
        Dim tInfo() As ERRORMAP_INFO

        sqlstring = "SELECT * from ErrorMapTbl ORDER BY Name ASC"

        Dim index As Int32 = 0
        GetAllErrorsMaps = Nothing
        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// select command
            Try
                Dim ds As DataSet = New DataSet()
                Dim cmd As SqlCommand = New SqlCommand(sqlstring, DbConn)
                Dim addDataAdapter As SqlDataAdapter

                cmd.CommandTimeout = 30
                addDataAdapter = New SqlDataAdapter
                addDataAdapter.SelectCommand = cmd
                addDataAdapter.Fill(ds, "ErrorMapTbl")

                dt = ds.Tables(0)

                If dt.Rows.Count > 0 Then
                    For Each row In dt.Rows

                        index = 0
                        If tInfo Is Nothing Then
                            ReDim Preserve tInfo(0)
                        Else
                            index = tInfo.Length
                            ReDim Preserve tInfo(index)
                        End If
                        tInfo(index) = New ERRORMAP_INFO()
                        ' No NULL checks are made here, so each column must hold a value
                        ' convertible to its field.
                        tInfo(index).Name = row.Item("Name")
                        tInfo(index).Category = row.Item("Category")
                        tInfo(index).ErrorCode = row.Item("ErrorCode")
                        tInfo(index).Description = row.Item("Description")
                        tInfo(index).NotifyList = row.Item("Notify")
                    Next
                End If
            Catch ex As SqlException
                g_exceptionmessage = "GetAllErrorsMaps: " & ex.Message.ToString
                Exit Function
            End Try
            Return tInfo
        End SyncLock
    End Function
    '//=====================================================================
    '//                  Get one error map by name
    '//=====================================================================
    Public Function GetErrorsMap(ByRef name As String) As ERRORMAP_INFO

        ' Returns a single error map by exact Name, or Nothing unless exactly one row matches.
        Dim dt As DataTable = Nothing
        Dim row As DataRow
        Dim sqlstring As String

        sqlstring = "SELECT * from ErrorMapTbl WHERE Name = @NAME"

        GetErrorsMap = Nothing
        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// select command
            Try
                Dim ds As DataSet = New DataSet()
                Dim cmd As SqlCommand = New SqlCommand(sqlstring, DbConn)
                Dim addDataAdapter As SqlDataAdapter

                cmd.Parameters.Add("@NAME", SqlDbType.VarChar, 50).Value = name
                cmd.CommandTimeout = 30
                addDataAdapter = New SqlDataAdapter
                addDataAdapter.SelectCommand = cmd
                addDataAdapter.Fill(ds, "ErrorMapTbl")

                dt = ds.Tables(0)

                If dt.Rows.Count = 1 Then
                    GetErrorsMap = New ERRORMAP_INFO()
                    row = dt.Rows(0)
                    GetErrorsMap.Name = row.Item("Name")
                    GetErrorsMap.Category = row.Item("Category")
                    GetErrorsMap.ErrorCode = row.Item("ErrorCode")
                    GetErrorsMap.Description = row.Item("Description")
                    GetErrorsMap.NotifyList = row.Item("Notify")
                End If

            Catch ex As SqlException
                g_exceptionmessage = "GetErrorsMap: " & ex.Message.ToString
                Return Nothing
            End Try
        End SyncLock
    End Function
    ''' <summary>
    ''' Inserts one error map from the parameter named group, an ERRORMAP_INFO. Category and
    ''' ErrorCode go in as SmallInt and Notify as VarChar of up to 1000 characters. Returns the
    ''' count or -1.
    ''' </summary>
    Public Function AddErrorsMap(ByVal group As ERRORMAP_INFO) As Int32

        Dim sqlstring As String
        '//
        '//           INSERT into ERRORMAPTBL
        sqlstring = "Insert into ErrorMapTbl " + _
          "(Name,Description,Category,ErrorCode,Notify) " + _
          "VALUES (@P1,@P2,@P3,@P4,@P5) "

        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        Dim Mycommand As SqlCommand

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Insert command
            Try
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                Mycommand.Parameters.Add("@P1", SqlDbType.VarChar, 50).Value = group.Name
                Mycommand.Parameters.Add("@P2", SqlDbType.VarChar, 200).Value = group.Description
                Mycommand.Parameters.Add("@P3", SqlDbType.SmallInt).Value = group.Category
                Mycommand.Parameters.Add("@P4", SqlDbType.SmallInt).Value = group.ErrorCode
                Mycommand.Parameters.Add("@P5", SqlDbType.VarChar, 1000).Value = group.NotifyList
                Mycommand.Connection = DbConn
                Mycommand.CommandTimeout = 30
                AddErrorsMap = Mycommand.ExecuteNonQuery
                DbConn.Close()
            Catch ex As SqlException
                g_exceptionmessage = "AddErrorsMap(ErrorMapTbl): " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                Return -1
            End Try
        End SyncLock


    End Function

    ''' <summary>
    ''' Finds the row by the old name and overwrites all five columns, so group.Name may rename the
    ''' map. Returns rows changed, 0 if the old name is absent, or -1.
    ''' </summary>
    Public Function ModErrorsMap(ByVal name As String, ByVal group As ERRORMAP_INFO) As Int32
        Dim sqlstring As String
        '//
        '//           UPDATE ERRORMAPTBL

        sqlstring = _
        "Update ErrorMapTbl Set " + _
         "Name = @P1, " + _
         "Description = @P2, " + _
         "Category = @P3, " + _
         "ErrorCode = @P4, " + _
         "Notify = @P5 " + _
        "WHERE Name = @NAME "

        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        Dim Mycommand As SqlCommand

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Update command
            Try
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                Mycommand.Parameters.Add("@P1", SqlDbType.VarChar, 50).Value = group.Name
                Mycommand.Parameters.Add("@P2", SqlDbType.VarChar, 200).Value = group.Description
                Mycommand.Parameters.Add("@P3", SqlDbType.SmallInt).Value = group.Category
                Mycommand.Parameters.Add("@P4", SqlDbType.SmallInt).Value = group.ErrorCode
                Mycommand.Parameters.Add("@P5", SqlDbType.VarChar, 1000).Value = group.NotifyList
                Mycommand.Parameters.Add("@NAME", SqlDbType.VarChar, 50).Value = name
                Mycommand.Connection = DbConn
                ModErrorsMap = Mycommand.ExecuteNonQuery
                DbConn.Close()
            Catch ex As SqlException
                g_exceptionmessage = "ModErrorsMap: " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                ModErrorsMap = -1
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Deletes by Name directly with no lookup first, so a missing name returns 0 rather than -1.
    ''' </summary>
    Public Function DelErrorsMap(ByVal name As String) As Int32

        Dim sqlstring As String
        sqlstring = "DELETE from ErrorMapTbl WHERE Name = @NAME "

        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        Dim Mycommand As SqlCommand

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Delete command
            Try
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                Mycommand.Parameters.Add("@NAME", SqlDbType.VarChar, 50).Value = name
                Mycommand.Connection = DbConn
                Mycommand.CommandTimeout = 30
                DelErrorsMap = Mycommand.ExecuteNonQuery
                DbConn.Close()
            Catch ex As Exception
                g_exceptionmessage = "DelErrorsMap(ErrorMapTbl): " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                DelErrorsMap = -1
            End Try
        End SyncLock

    End Function


    ''' <summary>
    ''' Returns the error maps for a category, narrowed to one ErrorCode only when errorCode is
    ''' greater than 2. Returns Nothing when nothing matches or on a SqlException.
    ''' </summary>
    Public Function LookupErrorMap(ByVal category As Int32, ByVal errorCode As Int32) As ERRORMAP_INFO()

        Dim dt As DataTable = Nothing
        Dim row As DataRow
        Dim sqlstring As String
        Dim tInfo() As ERRORMAP_INFO

        Dim index As Int32 = 0
        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        ' Example: category 5 with errorCode 2 selects every map in category 5, while errorCode 3
        ' selects only maps with Category 5 and ErrorCode 3.
        If errorCode > 2 Then
            sqlstring = "SELECT * from ErrorMapTbl WHERE Category = @P1 and ErrorCode = @P2"
        Else
            sqlstring = "SELECT * from ErrorMapTbl WHERE Category = @P1"
        End If

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// select command
            Try
                Dim ds As DataSet = New DataSet()
                Dim cmd As SqlCommand = New SqlCommand(sqlstring, DbConn)
                Dim addDataAdapter As SqlDataAdapter

                cmd.Parameters.Add("@P1", SqlDbType.SmallInt).Value = category
                ' @P2 is added under the same condition as the SQL that names it, so the command
                ' carries exactly the parameters its text uses.
                If errorCode > 2 Then
                    cmd.Parameters.Add("@P2", SqlDbType.SmallInt).Value = errorCode
                End If


                cmd.CommandTimeout = 30
                addDataAdapter = New SqlDataAdapter
                addDataAdapter.SelectCommand = cmd
                addDataAdapter.Fill(ds, "ErrorMapTbl")

                dt = ds.Tables(0)

                If dt.Rows.Count > 0 Then
                    For Each row In dt.Rows

                        index = 0
                        If tInfo Is Nothing Then
                            ReDim Preserve tInfo(0)
                        Else
                            index = tInfo.Length
                            ReDim Preserve tInfo(index)
                        End If
                        tInfo(index) = New ERRORMAP_INFO()
                        tInfo(index).Name = row.Item("Name")
                        tInfo(index).Category = row.Item("Category")
                        tInfo(index).ErrorCode = row.Item("ErrorCode")
                        tInfo(index).Description = row.Item("Description")
                        tInfo(index).NotifyList = row.Item("Notify")
                    Next
                End If
            Catch ex As SqlException
                g_exceptionmessage = "GetAllErrorsMaps: " & ex.Message.ToString
                Exit Function
            End Try
            Return tInfo
        End SyncLock
    End Function


    ' //
    ' // Options Table
    Public Function GetAllOptions(ByVal name As String) As OPTION_INFO()

        ' Returns every OptionsTbl row whose Category equals name, or Nothing when none match. The
        ' SELECT has no ORDER BY, so the order is whatever the server returns.
        Dim dt As DataTable = Nothing
        Dim row As DataRow
        Dim sqlstring As String
        Dim tInfo() As OPTION_INFO

        sqlstring = "SELECT * from OptionsTbl Where Category = @NAME"

        Dim index As Int32 = 0
        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// select command
            Try
                Dim ds As DataSet = New DataSet()
                Dim cmd As SqlCommand = New SqlCommand(sqlstring, DbConn)
                Dim addDataAdapter As SqlDataAdapter

                cmd.Parameters.Add("@NAME", SqlDbType.VarChar, 50).Value = name
                cmd.CommandTimeout = 30
                addDataAdapter = New SqlDataAdapter
                addDataAdapter.SelectCommand = cmd
                addDataAdapter.Fill(ds, "OptionsTbl")

                dt = ds.Tables(0)

                If dt.Rows.Count > 0 Then
                    For Each row In dt.Rows

                        index = 0
                        If tInfo Is Nothing Then
                            ReDim Preserve tInfo(0)
                        Else
                            index = tInfo.Length
                            ReDim Preserve tInfo(index)
                        End If
                        tInfo(index) = New OPTION_INFO()
                        tInfo(index).Category = row.Item("Category")
                        tInfo(index).Type = row.Item("Type")
                        tInfo(index).Parm1 = row.Item("Parm1")
                        tInfo(index).Description = row.Item("Description")

                    Next
                End If
            Catch ex As SqlException
                g_exceptionmessage = "GetOptions: " & ex.Message.ToString
                Exit Function
            End Try
            Return tInfo
        End SyncLock
    End Function
    '//=====================================================================
    '//                  Get one option by category and Parm1
    '//=====================================================================
    Public Function GetOption(ByRef Category As String, ByRef index As Int32) As OPTION_INFO
        ' Finds one option by Category and Parm1. Returns Nothing unless exactly one row matches,
        ' and Nothing on a SqlException.
        Dim dt As DataTable = Nothing
        Dim row As DataRow
        Dim sqlstring As String

        sqlstring = "SELECT * from OptionsTbl WHERE Category = @CAT and Parm1 = @P1"

        GetOption = Nothing
        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// select command
            Try
                Dim ds As DataSet = New DataSet()
                Dim cmd As SqlCommand = New SqlCommand(sqlstring, DbConn)
                Dim addDataAdapter As SqlDataAdapter

                cmd.Parameters.Add("@CAT", SqlDbType.VarChar, 50).Value = Category
                ' Parm1 is compared as text, so index is sent as its decimal string; for example,
                ' 7 becomes the text 7.
                cmd.Parameters.Add("@P1", SqlDbType.VarChar, 50).Value = index.ToString
                cmd.CommandTimeout = 30
                addDataAdapter = New SqlDataAdapter
                addDataAdapter.SelectCommand = cmd
                addDataAdapter.Fill(ds, "OptionsTbl")

                dt = ds.Tables(0)

                If dt.Rows.Count = 1 Then
                    GetOption = New OPTION_INFO()
                    row = dt.Rows(0)
                    GetOption.Category = row.Item("Category")
                    GetOption.Type = row.Item("Type")
                    GetOption.Parm1 = row.Item("Parm1")
                    GetOption.Description = row.Item("Description")
                End If

            Catch ex As SqlException
                g_exceptionmessage = "GetAllOptions: " & ex.Message.ToString
                Return Nothing
            End Try
        End SyncLock
    End Function

    '//=====================================================================
    '//                  Get one option by category and type
    '//=====================================================================
    Public Function GetOption(ByRef Category As String, ByRef name As String) As OPTION_INFO
        ' Works like the Parm1 lookup but keys on Type. Both overloads take ByRef arguments, and
        ' whether the second argument is an Int32 or a String picks between them.
        Dim dt As DataTable = Nothing
        Dim row As DataRow
        Dim sqlstring As String

        sqlstring = "SELECT * from OptionsTbl WHERE Category = @CAT and Type = @NAME"

        GetOption = Nothing
        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// select command
            Try
                Dim ds As DataSet = New DataSet()
                Dim cmd As SqlCommand = New SqlCommand(sqlstring, DbConn)
                Dim addDataAdapter As SqlDataAdapter

                cmd.Parameters.Add("@CAT", SqlDbType.VarChar, 50).Value = Category
                cmd.Parameters.Add("@NAME", SqlDbType.VarChar, 50).Value = name
                cmd.CommandTimeout = 30
                addDataAdapter = New SqlDataAdapter
                addDataAdapter.SelectCommand = cmd
                addDataAdapter.Fill(ds, "OptionsTbl")

                dt = ds.Tables(0)

                If dt.Rows.Count = 1 Then
                    GetOption = New OPTION_INFO()
                    row = dt.Rows(0)
                    GetOption.Category = row.Item("Category")
                    GetOption.Type = row.Item("Type")
                    GetOption.Parm1 = row.Item("Parm1")
                    GetOption.Description = row.Item("Description")
                End If

            Catch ex As SqlException
                g_exceptionmessage = "GetAllOptions: " & ex.Message.ToString
                Return Nothing
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Inserts one option row with all four values as VarChar. Returns the count or -1 on a
    ''' SqlException.
    ''' </summary>
    Public Function AddOption(ByVal op As OPTION_INFO) As Int32
        Dim sqlstring As String
        '//
        '//           INSERT into OPTIONSTBL

        sqlstring = "Insert into OptionsTbl " + _
          "(Category,Type,Parm1,Description) " + _
          "VALUES (@P1,@P2,@P3,@P4) "

        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        Dim Mycommand As SqlCommand

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Insert command
            Try
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                Mycommand.Parameters.Add("@P1", SqlDbType.VarChar, 50).Value = op.Category
                Mycommand.Parameters.Add("@P2", SqlDbType.VarChar, 50).Value = op.Type
                Mycommand.Parameters.Add("@P3", SqlDbType.VarChar, 50).Value = op.Parm1
                Mycommand.Parameters.Add("@P4", SqlDbType.VarChar, 200).Value = op.Description
                Mycommand.Connection = DbConn
                Mycommand.CommandTimeout = 30
                AddOption = Mycommand.ExecuteNonQuery
                DbConn.Close()
            Catch ex As SqlException
                g_exceptionmessage = "AddOption(OptionsTbl): " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                Return -1
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Locates rows by the old Category and Type, which are passed separately from op, so op may
    ''' move the option to a new category or type. Every row matching that pair is updated, and the
    ''' count is returned.
    ''' </summary>
    Public Function ModOption(ByRef Category As String, ByRef OName As String, ByVal op As OPTION_INFO) As Int32
        Dim sqlstring As String

        sqlstring = "Update OptionsTbl Set " + _
            "Category = @P1, " + _
            "Type = @P2, " + _
            "Parm1 = @P3, " + _
            "Description = @P4 " + _
            "WHERE Category = @CAT and type = @NAME "

        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        Dim Mycommand As SqlCommand

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Update command
            Try
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                Mycommand.Parameters.Add("@P1", SqlDbType.VarChar, 50).Value = op.Category
                Mycommand.Parameters.Add("@P2", SqlDbType.VarChar, 50).Value = op.Type
                Mycommand.Parameters.Add("@P3", SqlDbType.VarChar, 50).Value = op.Parm1
                Mycommand.Parameters.Add("@P4", SqlDbType.VarChar, 200).Value = op.Description
                Mycommand.Parameters.Add("@CAT", SqlDbType.VarChar, 50).Value = Category
                Mycommand.Parameters.Add("@NAME", SqlDbType.VarChar, 50).Value = OName
                Mycommand.Connection = DbConn
                ModOption = Mycommand.ExecuteNonQuery
                DbConn.Close()
            Catch ex As SqlException
                g_exceptionmessage = "ModOption: " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                ModOption = -1
            End Try
        End SyncLock
    End Function

    Public Function DelOption(ByVal Category As String, ByVal Name As String) As Int32

        Dim sqlstring As String
        sqlstring = "DELETE from OptionsTbl WHERE Category = @CAT and type = @NAME "

        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        Dim Mycommand As SqlCommand

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Delete command
            Try
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                Mycommand.Parameters.Add("@NAME", SqlDbType.VarChar, 50).Value = Name
                Mycommand.Parameters.Add("@CAT", SqlDbType.VarChar, 50).Value = Category
                Mycommand.Connection = DbConn
                Mycommand.CommandTimeout = 30
                DelOption = Mycommand.ExecuteNonQuery
                DbConn.Close()
            Catch ex As Exception
                g_exceptionmessage = "DelOption(OptionsTbl): " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                DelOption = -1
            End Try
        End SyncLock
    End Function

#End Region
#End Region




#Region "DBRemoteSQL       Properites Methods"
    ''' <summary>
    ''' The property is untyped, so it is Object. Get returns Nothing before any connection exists,
    ''' and it must be set before any data method runs.
    ''' </summary>
    Public Property ConnectionString()
        Get
            '//--------------------------------------------
            '//     Get the connection String From the connection
            '//--------------------------------------------
            If DbConn Is Nothing Then
                Return Nothing
            Else
                Return DbConn.ConnectionString
            End If
        End Get
        Set(ByVal Value)
            '//--------------------------------------------
            '//     Set   the connection string on the connection
            '//--------------------------------------------
            If DbConn Is Nothing Then
                ' The first assignment creates the connection, and later ones reuse it.
                ' SqlConnection accepts a new string only while closed; the data methods close the
                ' connection after each call.
                DbConn = New SqlConnection
                DbConn.ConnectionString = Value
            Else
                DbConn.ConnectionString = Value
            End If

        End Set
    End Property

    ''' <summary>
    ''' Close, Open and Dispose pass straight through to DbConn, so each throws
    ''' NullReferenceException if ConnectionString was never set.
    ''' </summary>
    Public Sub Close()
        DbConn.Close()
        Return
    End Sub

    ''' <summary>
    ''' The write methods open DbConn themselves, so after calling Open, the connection must be
    ''' closed again before any of them runs.
    ''' </summary>
    Public Sub Open()
        DbConn.Open()
        Return
    End Sub

    Public Sub Dispose()
        DbConn.Dispose()
        Return
    End Sub

#End Region

    ''' <summary>
    ''' Returns this user's alert messages that have the given status, deserializing each stored
    ''' Message blob. Returns Nothing when none match or on a SqlException.
    ''' </summary>
    Public Function GetAlertMessages(ByRef Status As STATUS_DB, ByRef name As String) As ALERT_MESSAGE_DB()

        Dim dt As DataTable
        Dim sqlstring As String
        Dim tInfo() As ALERT_MESSAGE_DB = Nothing
        Dim index As Int32

        sqlstring = "SELECT * from AlertMessagesTbl WHERE UserName = @NAME and Status = @STATUS"
        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            Try
                Dim ds As DataSet = New DataSet()
                Dim cmd As SqlCommand = New SqlCommand(sqlstring, DbConn)
                Dim addDataAdapter As SqlDataAdapter

                cmd.Parameters.Add("@NAME", SqlDbType.VarChar, 50).Value = name
                ' The STATUS_DB value is sent as its integer value in an Int parameter.
                cmd.Parameters.Add("@STATUS", SqlDbType.Int).Value = Status
                cmd.CommandTimeout = 30
                addDataAdapter = New SqlDataAdapter
                addDataAdapter.SelectCommand = cmd
                addDataAdapter.Fill(ds, "AlertMessagesTbl")
                dt = ds.Tables(0)

                ' There is no Rows.Count check here: with zero rows the loop is skipped and tInfo
                ' stays Nothing.
                For Each row As DataRow In dt.Rows
                    index = 0
                    If tInfo Is Nothing Then
                        ReDim Preserve tInfo(0)
                    Else
                        index = tInfo.Length
                        ReDim Preserve tInfo(index)
                    End If
                    tInfo(index) = New ALERT_MESSAGE_DB()
                    tInfo(index).MessageIndex = row.Item("MessageIndex")
                    tInfo(index).MsgDate = row.Item("MsgDate")
                    tInfo(index).MsgDeleted = row.Item("MsgDeleted")
                    tInfo(index).MsgRead = row.Item("MsgRead")
                    tInfo(index).MSequence = row.Item("Sequence")
                    tInfo(index).Status = row.Item("Status")
                    tInfo(index).UserName = row.Item("UserName")
                    ' Message must be non-NULL binary, because a NULL fails this conversion to a
                    ' Byte array.
                    Dim bytes() As Byte = row.Item("Message")
                    Dim formatter As New BinaryFormatter()
                    ' A new BinaryFormatter is created for each row. Its Binder is an
                    ' AlertMsgBinder, which the formatter consults when resolving serialized type
                    ' names, and Simple assembly style matches assemblies without their full
                    ' identity.
                    formatter.Binder = New AlertMsgBinder
                    formatter.AssemblyFormat = Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple
                    ' Deserialization errors are not SqlException, so they leave the method,
                    ' release the lock and reach the caller.
                    tInfo(index).Message = formatter.Deserialize(New MemoryStream(bytes, 0, bytes.Length))
                Next
            Catch ex As SqlException
                g_exceptionmessage = "GetAlertMessages: " & ex.Message.ToString
                Return Nothing
            End Try
        End SyncLock
        Return tInfo
    End Function


    ''' <summary>
    ''' Serializes msg.Message before taking the lock, then inserts the message row. Returns the
    ''' count or -1.
    ''' </summary>
    Public Function AddAlertMessage(ByVal msg As ALERT_MESSAGE_DB) As Int32

        Dim sqlstring As String
        '//             MSequence 
        '//             Status 
        '//     MsgDate() 
        '//     MsgRead() 
        '//     MsgDeleted() 
        '//     UserName string
        '//     Message
        '//
        '//           INSERT into ALERTMESSAGESTBL

        sqlstring = "INSERT into AlertMessagesTbl " + _
          "(Sequence,Status,MsgDate,MsgRead,MsgDeleted,UserName,Message,MessageIndex) " + _
          "VALUES (@P1,@P2,@P3,@P4,@P5,@P6,@P7,@P8) "

        ' The MemoryStream grows with the message, and bytes then holds the whole serialized
        ' form. If Serialize throws, that exception is ignored and size keeps its initial 0.
        Dim bytes(5000) As Byte
        Dim Stream As New MemoryStream()
        Dim size As Integer
        Try
            Dim formatter As New BinaryFormatter()
            formatter.Serialize(Stream, msg.Message)
            ' Position after Serialize is the serialized length, and @P7 is sized with it.
            ' Example: a 312-byte serialization gives size 312.
            size = Stream.Position
            bytes = Stream.ToArray()
        Catch ex As Exception
        End Try


        Dim Mycommand As SqlCommand

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Insert command
            Try
                ' This method has no empty-connection check, so DbConn must already be set.
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                ' Sequence is stored as VarChar, and UpdateAlertMessage and DeleteAlertMessage
                ' match rows on this same text value.
                Mycommand.Parameters.Add("@P1", SqlDbType.VarChar, 50).Value = msg.MSequence
                Mycommand.Parameters.Add("@P2", SqlDbType.Int).Value = msg.Status
                Mycommand.Parameters.Add("@P3", SqlDbType.DateTime).Value = msg.MsgDate
                Mycommand.Parameters.Add("@P4", SqlDbType.DateTime).Value = msg.MsgRead
                Mycommand.Parameters.Add("@P5", SqlDbType.DateTime).Value = msg.MsgDeleted
                Mycommand.Parameters.Add("@P6", SqlDbType.VarChar, 50).Value = msg.UserName
                Mycommand.Parameters.Add("@P7", SqlDbType.Binary, size).Value = bytes
                Mycommand.Parameters.Add("@P8", SqlDbType.Int).Value = msg.MessageIndex

                Mycommand.Connection = DbConn
                Mycommand.CommandTimeout = 30
                AddAlertMessage = Mycommand.ExecuteNonQuery

                DbConn.Close()
            Catch ex As Exception
                g_exceptionmessage = "AddMsg: " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                AddAlertMessage = -1
                ' Any exception here, including a failed Open, records the message, closes the
                ' connection, returns -1 and also shows a dialog.
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Trapped Exception")
            End Try
        End SyncLock
    End Function

    ''' <summary>
    ''' Sets Status on every alert row whose Sequence equals msg.Sequence, using only msg.Sequence
    ''' and State in the command. Returns rows changed, or -1 after showing a dialog on a
    ''' SqlException.
    ''' </summary>
    Public Function UpdateAlertMessage(ByVal msg As ALERT_MSG, ByVal State As STATUS_DB, ByVal Name As String) As Int32
        Dim sqlstring As String
        Dim Mycommand As SqlCommand

        sqlstring = _
         "Update AlertMessagesTbl Set Status = @Status " + _
         "WHERE Sequence = @Sequence"

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Update command
            Try
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                Mycommand.Parameters.Add("@Status", SqlDbType.Int).Value = State
                Mycommand.Parameters.Add("@Sequence", SqlDbType.VarChar, 50).Value = msg.Sequence
                Mycommand.Connection = DbConn
                ' On error this method shows a dialog but leaves g_exceptionmessage as it was.
                UpdateAlertMessage = Mycommand.ExecuteNonQuery
                DbConn.Close()
            Catch ex As SqlException
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Trapped Exception AddMsg")
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                UpdateAlertMessage = -1
            End Try
        End SyncLock
    End Function


    ''' <summary>
    ''' Deletes alert rows by Sequence alone, so every row with that Sequence goes, whatever its
    ''' status or user. Returns the count or -1.
    ''' </summary>
    Public Function DeleteAlertMessage(ByVal msg As ALERT_MSG, ByVal State As STATUS_DB, ByVal Name As String) As Int32

        Dim sqlstring As String
        sqlstring = "DELETE from AlertMessagesTbl WHERE Sequence = @Sequence "

        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        Dim Mycommand As SqlCommand

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Delete command
            Try
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                Mycommand.Parameters.Add("@Sequence", SqlDbType.VarChar, 50).Value = msg.Sequence
                Mycommand.Connection = DbConn
                Mycommand.CommandTimeout = 30
                DeleteAlertMessage = Mycommand.ExecuteNonQuery
                DbConn.Close()
            Catch ex As Exception
                g_exceptionmessage = "DeleteAlertMessage(AlertMessagesTbl): " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                DeleteAlertMessage = -1
            End Try
        End SyncLock

    End Function

    ''' <summary>
    ''' Deletes alert rows older than DayCnt days by the server's clock and returns how many rows
    ''' were removed.
    ''' </summary>
    Public Function DelAlertMessageFromDate(ByRef DayCnt As Int32) As Int32

        Dim sqlstring As String
        ' datediff with dayofyear counts calendar-day boundaries between MsgDate and getdate().
        ' For example, DayCnt 30 removes a message dated 31 days ago but keeps one dated exactly
        ' 30 days ago, and DayCnt 0 removes everything dated before today.
        sqlstring = "DELETE from AlertMessagesTbl WHERE datediff(dayofyear,MsgDate,getdate()) > @DAYS"

        If ((DbConn Is Nothing) = False) AndAlso (DbConn.ConnectionString = "") Then
            DbConn = Nothing
        End If

        Dim Mycommand As SqlCommand

        SyncLock MutxLockIt
            exceptionwarning = sqlstring
            '//
            '// Delete command
            Try
                DbConn.Open()
                Mycommand = New SqlCommand(sqlstring, DbConn)
                Mycommand.Parameters.Add("@DAYS", SqlDbType.Int).Value = DayCnt
                Mycommand.Connection = DbConn
                Mycommand.CommandTimeout = 30
                DelAlertMessageFromDate = Mycommand.ExecuteNonQuery
                DbConn.Close()
            Catch ex As Exception
                g_exceptionmessage = "DeleteAlertMessage(AlertMessagesTbl): " & ex.Message.ToString
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                DelAlertMessageFromDate = -1
            End Try
        End SyncLock

    End Function

#End Region

End Class
#End Region
