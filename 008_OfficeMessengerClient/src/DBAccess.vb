Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Threading
Imports EVRELIO.Strucks

Public Class DBAccess

    ''' <summary>
    ''' One connection is shared by every method here. The write methods open it around a single
    ''' command and close it again, and the read methods leave opening and closing to the data
    ''' adapter, so it is normally closed between calls.
    ''' </summary>
    Private DbConn As OleDbConnection
    ''' <summary>
    ''' exceptionmessage holds the text of the last caught error. exceptionwarning holds the last
    ''' SQL text or connection string used. Both stay set until GetLastExceptionMsg hands them over
    ''' and clears them.
    ''' </summary>
    Private exceptionmessage, exceptionwarning As String
    ''' <summary>
    ''' This is the named system mutex from SetDataBaseName. The data methods use it as their
    ''' SyncLock target, which takes the .NET monitor of this object and so serializes those methods
    ''' among threads of this process.
    ''' </summary>
    Private MutxLock As Mutex
    ''' <summary>
    ''' The Jet 4.0 provider prefix; SetDataBaseName appends the database file path to it.
    ''' </summary>
    Public DBfrontstr As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source="
    Public DBpath As String = ""
    Public DBconnectionstr As String = ""
    ''' <summary>
    ''' The local user's name, set by SetDataBaseName. AddMsg stores it as AlertToName, and both
    ''' read methods filter on it, so each instance only sees rows addressed to it.
    ''' </summary>
    Private g_MyName As String = ""

    Sub DBrelease()
        ' Only the thread that created the mutex owns it; elsewhere ReleaseMutex throws.
        Try
            MutxLock.ReleaseMutex()
        Catch exp As ApplicationException
        End Try
        DbConn.Close()
        DbConn.Dispose()
    End Sub

    ''' <summary>
    ''' Returns 0 and passes both texts out, clearing them, when either one is non-empty. Otherwise
    ''' it returns -1 and leaves msg and wrn untouched. Len of Nothing is 0, so fields that were
    ''' never set count as empty.
    ''' </summary>
    Public Function GetLastExceptionMsg(ByRef msg As String, ByRef wrn As String) As Integer
        If Len(exceptionmessage) > 0 Or Len(exceptionwarning) > 0 Then
            msg = exceptionmessage
            exceptionmessage = ""
            wrn = exceptionwarning
            exceptionwarning = ""
            Return 0
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Must run before the data methods, because it creates the mutex and the connection they all
    ''' use. It returns 0 on success and -1 if building the connection fails.
    ''' </summary>
    Public Function SetDataBaseName(ByVal name As String, ByVal dbstr As String) As Integer
        Dim createdNew As Boolean = False
        g_MyName = name
        Try
            ' With initiallyOwned True, the calling thread only gets ownership if this call
            ' creates the mutex, which createdNew reports. If another process made it first,
            ' ReleaseMutex in DBrelease has nothing to release.
            MutxLock = New Mutex(True, "POPLogMtx", createdNew)
        Catch exp As Exception
        End Try
        exceptionmessage = ""
        exceptionwarning = ""
        SetDataBaseName = 0
        Try
            DbConn = New OleDbConnection
            ' Surrounding blanks are trimmed, so " msgs.mdb " produces the provider prefix
            ' followed directly by "msgs.mdb".
            DBpath = Trim(dbstr)
            DBconnectionstr = DBfrontstr & DBpath
            DbConn.ConnectionString = DBconnectionstr
            ' The connection string is left in exceptionwarning. A GetLastExceptionMsg call right
            ' after a successful SetDataBaseName therefore returns 0 with an empty msg and this
            ' string as wrn.
            exceptionwarning = DBconnectionstr
        Catch exp2 As Exception
            exceptionmessage = "SetDataBaseName Exception: " & exp2.Message.ToString()
            SetDataBaseName = -1
        End Try
    End Function

    Public Sub UpdateMsgStatus(ByRef msg As ALERT_MSG_DB, ByRef value As String)
        Dim sqlstr As String = "Update AlertMsgTbl Set AlertStatus = ?" & _
                                "WHERE AlertIndex = ?"
        Dim cmd As OleDbCommand
        Dim exp As OleDbException
        Dim rowCount As Integer

        ' msg is ByRef, so the caller's copy takes the new status before the database write and
        ' keeps it even if the write fails.
        msg.Status = value
        SyncLock (MutxLock)
            exceptionwarning = sqlstr
            Try
                DbConn.Open()
                cmd = New OleDbCommand(sqlstr, DbConn)
                ' OleDb binds parameters by position, not by name, so status must be added first
                ' and index second, matching the order of the two ? markers.
                cmd.Parameters.Add("@AlertStatus", OleDbType.VarChar, 128).Value = value
                cmd.Parameters.Add("@AlertIndex", OleDbType.Integer).Value = msg.MIndex
                cmd.Connection = DbConn
                rowCount = cmd.ExecuteNonQuery()
                DbConn.Close()
            Catch exp
                exceptionmessage = "RuleModById: " & exp.Message.ToString()
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                rowCount = -1
            End Try
        End SyncLock

    End Sub

    ''' <summary>
    ''' Stores one message row and returns ExecuteNonQuery's row count, or -1 when the insert fails.
    ''' msg.Obj is stored as a BinaryFormatter byte blob in AlertMsg, which the read methods turn
    ''' back into an object.
    ''' </summary>
    Public Function AddMsg(ByRef msg As ALERT_MSG_DB) As Integer
        Dim sqlstr As String = "INSERT into AlertMsgTbl (AlertStatus,AlertIndex,AlertFromName,AlertMsg,AlertDate,AlertFromID,AlertToName) VALUES (@P1,@P2,@P3,@P4,@P5,@P6,@P7) "
        Dim rowCount As Integer
        Dim cmd As OleDbCommand
        Dim exp As Exception
        Dim ser As MemoryStream
        Dim formatter As BinaryFormatter
        Dim length As Integer
        Dim buf() As Byte

        ser = New MemoryStream()
        Try
            formatter = New BinaryFormatter()
            formatter.Serialize(ser, msg.Obj)
            ' The stream starts empty, so after Serialize its position equals the number of bytes
            ' written. That number sizes the binary parameter @P4.
            length = ser.Position() ' current position of the stream is the serialized length
            buf = ser.ToArray()
        Catch exp
            ' a message that can't be serialized is not stored as a broken row
            Throw
        End Try
        SyncLock (MutxLock)
            exceptionwarning = sqlstr

            Try
                DbConn.Open()
                cmd = New OleDbCommand(sqlstr, DbConn)
                ' The @P names are only labels; OleDb fills the VALUES markers in the order the
                ' parameters are added. These seven Add calls must therefore keep the same order
                ' as the column list.
                cmd.Parameters.Add("@P1", OleDbType.VarChar).Value = msg.Status
                cmd.Parameters.Add("@P2", OleDbType.Integer).Value = msg.MIndex
                ' A FromName of Nothing is stored as an empty string.
                cmd.Parameters.Add("@P3", OleDbType.VarChar, 50).Value = If(msg.FromName, "")
                cmd.Parameters.Add("@P4", OleDbType.Binary, length).Value = buf
                cmd.Parameters.Add("@P5", OleDbType.Date).Value = msg.MDate
                cmd.Parameters.Add("@P6", OleDbType.Integer).Value = msg.FromID
                ' The recipient is always this instance's own name, so a later GetAllMessages on
                ' the same name returns the row.
                cmd.Parameters.Add("@P7", OleDbType.VarChar, 50).Value = g_MyName
                cmd.Connection = DbConn
                cmd.CommandTimeout = 30
                rowCount = cmd.ExecuteNonQuery()
                DbConn.Close()

            Catch exp
                exceptionmessage = "AddMsg: " & exp.Message.ToString()
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                rowCount = -1
                ' The modal message box runs inside the SyncLock, so other threads waiting on this
                ' object stay blocked until the user dismisses it.
                MsgBox(exp.Message, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Trapped Exception")
            End Try
        End SyncLock
        Return rowCount
    End Function

    ''' <summary>
    ''' Returns every row addressed to g_MyName, with each AlertMsg blob deserialized back into Obj.
    ''' The result is Nothing, not an empty array, when there are no rows or the query fails.
    ''' </summary>
    Public Function GetAllMessages() As ALERT_MSG_DB()
        Dim sqlstr As String = "SELECT * from AlertMsgTbl Where AlertToName = @MYNAME"
        Dim rows As DataTable = Nothing
        Dim row As DataRow
        Dim adapter As OleDbDataAdapter
        Dim dset As DataSet
        Dim cmd As OleDbCommand
        Dim alertMsg As EVRELIO.Strucks.Strucks.ALERT_MSG
        Dim idx As Integer
        Dim exp As Exception
        Dim formatter As BinaryFormatter
        Dim buf() As Byte
        Dim packbuf As MemoryStream
        Dim value As ALERT_MSG_DB()

        idx = 0
        value = Nothing
        SyncLock (MutxLock)
            exceptionwarning = sqlstr
            Try
                dset = New DataSet()
                cmd = New OleDbCommand(sqlstr, DbConn)
                cmd.Parameters.Add("@MYNAME", OleDbType.VarChar, 50).Value = g_MyName
                cmd.CommandTimeout = 30
                adapter = New OleDbDataAdapter
                adapter.SelectCommand = cmd
                ' Fill opens the closed connection itself and closes it afterwards, which is why
                ' there is no explicit Open here.
                adapter.Fill(dset, "AlertMsgTbl")
                rows = dset.Tables(0)
                If rows.Rows.Count > 0 Then
                    For Each row In rows.Rows
                        ' The array grows by one slot per row. For the first row, value is Nothing
                        ' and ReDim gives value(0), length 1. For the second row, idx becomes 1
                        ' and ReDim Preserve value(1) gives length 2.
                        idx = 0
                        If value Is Nothing Then
                            ReDim Preserve value(0)
                        Else
                            idx = value.Length
                            ReDim Preserve value(idx)
                        End If
                        value(idx) = New ALERT_MSG_DB
                        value(idx).Status = row.Item("AlertStatus")
                        value(idx).MIndex = row.Item("AlertIndex")
                        value(idx).MDate = row.Item("AlertDate")
                        value(idx).FromName = row.Item("AlertFromName")
                        ' When AlertFromID is DBNull, FromID keeps its default value.
                        If (row.Item("AlertFromID") Is System.DBNull.Value) <> True Then
                            value(idx).FromID = row.Item("AlertFromID")
                        End If
                        buf = row.Item("AlertMsg")
                        packbuf = New MemoryStream(buf, 0, buf.Length)
                        formatter = New BinaryFormatter
                        ' The binder supplied here is consulted when the formatter resolves types
                        ' during Deserialize. Simple assembly style matches assemblies by simple
                        ' name without checking their version.
                        formatter.Binder = New AlertMsgBinder
                        formatter.AssemblyFormat = Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple
                        ' If a blob fails to deserialize, the exception ends the loop. The array
                        ' then returns the rows read so far, including this row without its Obj.
                        alertMsg = formatter.Deserialize(packbuf)
                        value(idx).Obj = alertMsg
                    Next row
                End If
            Catch exp
                exceptionmessage = "GetAllMessages: " & exp.Message.ToString()
            End Try
        End SyncLock
        Return value
    End Function

    Public Function GetUserMessages(ByVal name As String) As ALERT_MSG_DB()
        Dim sqlstr As String = "SELECT * from AlertMsgTbl Where AlertFromName = @NAME and AlertToName = @MYNAME"
        Dim rows As DataTable = Nothing
        Dim row As DataRow
        Dim adapter As OleDbDataAdapter
        Dim dset As DataSet
        Dim cmd As OleDbCommand
        Dim alertMsg As EVRELIO.Strucks.Strucks.ALERT_MSG
        Dim idx As Integer
        Dim exp As Exception
        Dim formatter As BinaryFormatter
        Dim buf() As Byte
        Dim packbuf As MemoryStream
        Dim value As ALERT_MSG_DB()

        idx = 0
        value = Nothing
        SyncLock (MutxLock)
            exceptionwarning = sqlstr
            Try
                dset = New DataSet()
                cmd = New OleDbCommand(sqlstr, DbConn)
                cmd.Parameters.Add("@NAME", OleDbType.VarChar, 50).Value = name
                cmd.Parameters.Add("@MYNAME", OleDbType.VarChar, 50).Value = g_MyName
                cmd.CommandTimeout = 30
                adapter = New OleDbDataAdapter
                adapter.SelectCommand = cmd
                adapter.Fill(dset, "AlertMsgTbl")
                rows = dset.Tables(0)
                If rows.Rows.Count > 0 Then
                    For Each row In rows.Rows
                        idx = 0
                        If value Is Nothing Then
                            ReDim Preserve value(0)
                        Else
                            idx = value.Length
                            ReDim Preserve value(idx)
                        End If
                        value(idx) = New ALERT_MSG_DB
                        value(idx).Status = row.Item("AlertStatus")
                        value(idx).MIndex = row.Item("AlertIndex")
                        value(idx).MDate = row.Item("AlertDate")
                        value(idx).FromName = row.Item("AlertFromName")
                        If (row.Item("AlertFromID") Is System.DBNull.Value) <> True Then
                            value(idx).FromID = row.Item("AlertFromID")
                        End If
                        buf = row.Item("AlertMsg")
                        packbuf = New MemoryStream(buf, 0, buf.Length)
                        formatter = New BinaryFormatter
                        formatter.Binder = New AlertMsgBinder
                        formatter.AssemblyFormat = Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple
                        alertMsg = formatter.Deserialize(packbuf)
                        value(idx).Obj = alertMsg
                    Next row
                End If
            Catch exp
                exceptionmessage = "GetAllMessages: " & exp.Message.ToString()
            End Try
        End SyncLock
        Return value
    End Function

    ''' <summary>
    ''' Deletes by AlertIndex and returns the number of rows removed. That is 0 when no row matched
    ''' and -1 on error.
    ''' </summary>
    Public Function DelMsg(ByRef msg As ALERT_MSG_DB) As Integer
        Dim sqlstr As String = "DELETE * from AlertMsgTbl WHERE AlertIndex = @P1 "
        Dim rowCount As Integer
        Dim cmd As OleDbCommand

        SyncLock (MutxLock)
            exceptionwarning = sqlstr
            Try
                DbConn.Open()
                cmd = New OleDbCommand(sqlstr, DbConn)
                cmd.Parameters.Add("@P1", OleDbType.Integer).Value = msg.MIndex
                cmd.Connection = DbConn
                cmd.CommandTimeout = 30
                rowCount = cmd.ExecuteNonQuery()
                DbConn.Close()
            Catch exp As Exception
                exceptionmessage = "RuleDeleteById: " & exp.Message.ToString()
                If DbConn.State <> ConnectionState.Closed Then
                    DbConn.Close()
                End If
                rowCount = -1
            End Try
        End SyncLock
        Return rowCount
    End Function

End Class
