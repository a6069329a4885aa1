Imports System.Data
Imports System.Data.OleDb
Imports System.IO
Imports System.Threading

''' <summary>
''' Wraps one OLE DB connection and offers add, read, change and delete operations on the user,
''' group, error map, option and alert message tables. The connection string must be set through
''' ConnectionString before any query runs. Reads fill a DataSet and copy its rows into Strucks
''' records. Writes open the connection, run one command and close it again. Failures come back as
''' -1 or Nothing, and the error text is kept in g_exceptionmessage.
''' </summary>
Public Class DBRemoteAccess

	''' <summary>
	''' The one connection that every method shares. The ConnectionString setter creates it on first
	''' use, and any method that finds its connection string empty sets it back to Nothing.
	''' </summary>
	Dim DbConn As OleDbConnection

	''' <summary>
	''' Holds the SQL text of the last command started. It is written just before each query runs,
	''' so after a failure it shows the statement that was in flight.
	''' </summary>
	Dim exceptionwarning As String = ""
	''' <summary>
	''' Lock object taken by every method that runs SQL. SyncLock uses the monitor of this .NET
	''' object, so it serializes threads that share this instance. The named system mutex built in
	''' the constructor is not waited on anywhere in this class.
	''' </summary>
	Private MutxLockIt As Mutex
	''' <summary>
	''' Text of the most recent caught error, prefixed with a label for the method that set it.
	''' Later failures overwrite it, and nothing clears it.
	''' </summary>
	Dim g_exceptionmessage As String = ""
	Dim returnValue As Object

	''' <summary>
	''' Creates the lock object. If construction throws, the error is swallowed and the field stays
	''' Nothing, and every later SyncLock on it would then throw before its SQL runs.
	''' </summary>
	Public Sub New()
		Try
			MutxLockIt = New Mutex(False, "ALSvrPIEDBmtx")

		Catch ex As Exception

		End Try
	End Sub

#Region "User"
	''' <summary>
	''' Returns every user row sorted by Name, or Nothing when the table is empty. The array grows
	''' by one element per row through ReDim Preserve, so building n users copies the array n times.
	''' </summary>
	Function GetAllUsers() As Strucks.USER_INFO()
		Dim returnValue() As Strucks.USER_INFO
		Dim user As Strucks.USER_INFO
		Dim table As DataTable = Nothing
		Dim AllStr As String = "SELECT * from UsersTbl ORDER BY Name ASC"
		Dim count As Integer = 0
		Dim dr As DataRow
		Dim sqlDataAdapter As OleDbDataAdapter
		Dim ds As DataSet
		Dim cmd As OleDbCommand
		Dim oleError As OleDbException
		Dim errorCounter As Integer


		' Drops a connection whose string has been cleared. From then on there is no connection
		' until the ConnectionString setter builds a new one.
		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				ds = New DataSet
				cmd = New OleDbCommand(AllStr, DbConn)
				cmd.CommandTimeout = 30

				sqlDataAdapter = New OleDbDataAdapter()
				sqlDataAdapter.SelectCommand = cmd
				' Fill opens the connection if it is closed and closes it again afterwards, which
				' is why read methods never call Open. The table name given here only labels the
				' DataSet table, which is then read back as Tables(0).
				sqlDataAdapter.Fill(ds, "UsersTbl")
				table = ds.Tables(0)

				If (table.Rows.Count > 0) Then
					For Each dr In table.Rows

						' On the first row returnValue is Nothing, so it becomes a one-element
						' array and count stays 0. On the third row the array has length 2, so
						' count becomes 2 and the array is resized to indices 0..2.
						count = 0
						If returnValue Is Nothing Then
							ReDim Preserve returnValue(0)
						Else
							count = returnValue.Length
							ReDim Preserve returnValue(count)
						End If

						returnValue(count) = New Strucks.USER_INFO
						With returnValue(count)
							' Columns read without a DBNull test must hold values. CType on DBNull
							' throws InvalidCastException, which is not an OleDbException, so this
							' Catch does not handle it.
							.LogonName = CType(dr("Name"), String)
							.FirstName = CType(dr("FirstName"), String)
							.LastName = CType(dr("Lastname"), String)
							.Description = CType(dr("Description"), String)
							If Not dr("Groups") Is DBNull.Value Then .Groups = CType(dr("Groups"), Byte())
							.Email_Send = CType(dr("Email_Send"), Boolean)
							.Email_Address = CType(dr("Email_Address"), String)
							' The stored integer is cast straight to the enum, so numbers that
							' match no named level pass through unchanged.
							.Email_Level = CType(dr("Email_Level"), Strucks.ALERT_LEVEL)
							.Text_Send = CType(dr("Text_Send"), Boolean)
							.Text_Address = CType(dr("Text_Address"), String)
							.Text_Level = CType(dr("Text_Level"), Strucks.ALERT_LEVEL)
							.Popup_Send = CType(dr("Popup_Send"), Boolean)
							.Popup_Level = CType(dr("Popup_Level"), Strucks.ALERT_LEVEL)
							.ChangePassword = CType(dr("ChangePassword"), Boolean)
							.RequireResponce = CType(dr("RequireResponce"), Boolean)
							.IntervalTime = CType(dr("IntervalTime"), Integer)
							.MaxSend = CType(dr("MaxSend"), Integer)
							.AlternativeUser = CType(dr("AlternativeUser"), String)
							If Not dr("Email_Time") Is DBNull.Value Then .Email_Time = CType(dr("Email_Time"), Byte())
							If Not dr("Text_Time") Is DBNull.Value Then .Text_Time = CType(dr("Text_Time"), Byte())
							If Not dr("Popup_Time") Is DBNull.Value Then .Popup_Time = CType(dr("Popup_Time"), Byte())
							If Not dr("PWD") Is DBNull.Value Then .Password = CType(dr("PWD"), Byte())

							' Forces Password to exactly ten bytes: longer values are cut short
							' and shorter ones are padded with zeros. A null PWD column leaves
							' Password as Nothing, and this line then turns it into ten zero
							' bytes.
							ReDim Preserve .Password(9)
						End With

					Next

				End If

			Catch oleError

				' Shows a blocking message box, then returns whatever users were copied before the
				' error, which may be a partial array or Nothing.
				g_exceptionmessage = "GetAllUsers: " & oleError.Message.ToString
				MsgBox(g_exceptionmessage, MsgBoxStyle.OkOnly, "Errror")

			End Try
		End SyncLock
		Return returnValue

	End Function

	''' <summary>
	''' Fetches one user by logon name. A record comes back only when exactly one row matches, so
	''' zero matches, duplicate names and an OLE DB error all return Nothing.
	''' </summary>
	Function GetUser(ByRef name As String) As Strucks.USER_INFO
		Dim tmp As Strucks.USER_INFO = Nothing
		Dim table As DataTable = Nothing
		Dim AllStr As String = "SELECT * from UsersTbl WHERE Name = @NAME"
		Dim dr As DataRow

		Dim sqlDataAdapter As OleDbDataAdapter
		Dim ds As DataSet
		Dim cmd As OleDbCommand
		Dim oleError As OleDbException

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try

				ds = New DataSet
				cmd = New OleDbCommand(AllStr, DbConn)
				' OLE DB binds parameters by position, not by name, so each Parameters.Add must
				' follow the order of the placeholders in the SQL text.
				cmd.Parameters.Add("@NAME", OleDbType.VarChar, 50).Value = name
				cmd.CommandTimeout = 30

				sqlDataAdapter = New OleDbDataAdapter()
				sqlDataAdapter.SelectCommand = cmd
				sqlDataAdapter.Fill(ds, "UsersTbl")
				table = ds.Tables(0)

				' A name stored twice gives two rows and fails this test, so such a user cannot be
				' fetched by this method.
				If (table.Rows.Count = 1) Then
					tmp = New Strucks.USER_INFO
					dr = table.Rows(0)
					'get current value
					With tmp
						.LogonName = CType(dr("Name"), String)
						.FirstName = CType(dr("FirstName"), String)
						.LastName = CType(dr("Lastname"), String)
						.Description = CType(dr("Description"), String)
						If Not dr("Groups") Is DBNull.Value Then .Groups = CType(dr("Groups"), Byte())
						.Email_Send = CType(dr("Email_Send"), Boolean)
						.Email_Address = CType(dr("Email_Address"), String)
						.Email_Level = CType(dr("Email_Level"), Strucks.ALERT_LEVEL)
						.Text_Send = CType(dr("Text_Send"), Boolean)
						.Text_Address = CType(dr("Text_Address"), String)
						.Text_Level = CType(dr("Text_Level"), Strucks.ALERT_LEVEL)
						.Popup_Send = CType(dr("Popup_Send"), Boolean)
						.Popup_Level = CType(dr("Popup_Level"), Strucks.ALERT_LEVEL)
						.ChangePassword = CType(dr("ChangePassword"), Boolean)
						.RequireResponce = CType(dr("RequireResponce"), Boolean)
						.IntervalTime = CType(dr("IntervalTime"), Integer)
						.MaxSend = CType(dr("MaxSend"), Integer)
						.AlternativeUser = CType(dr("AlternativeUser"), String)
						If Not dr("Email_Time") Is DBNull.Value Then .Email_Time = CType(dr("Email_Time"), Byte())
						If Not dr("Text_Time") Is DBNull.Value Then .Text_Time = CType(dr("Text_Time"), Byte())
						If Not dr("Popup_Time") Is DBNull.Value Then .Popup_Time = CType(dr("Popup_Time"), Byte())
						If Not dr("PWD") Is DBNull.Value Then .Password = CType(dr("PWD"), Byte())
						' Applies the same ten-byte normalisation as GetAllUsers, so both read
						' paths hand out passwords of the same length.
						ReDim Preserve .Password(9)
					End With

				End If

				' Returning from inside SyncLock still releases the lock, because the block exits
				' through its implicit Finally.
				Return tmp

			Catch oleError

				g_exceptionmessage = "GetAllUsers: " & oleError.Message.ToString
				Return Nothing

			End Try
		End SyncLock
	End Function


	''' <summary>
	''' Inserts one user and returns the affected row count, which is 1 on success, or -1 after any
	''' exception. Email_Time, Text_Time, Popup_Time, Groups and Password must not be Nothing,
	''' because their Length sets the size of the binary parameters. A Nothing array raises an
	''' exception that this Catch turns into -1.
	''' </summary>
	Function AddUser(ByVal user As Strucks.USER_INFO) As Integer
		Dim cmd As OleDbCommand
		' The 22 columns pair with the 22 placeholders in order. The gaps in the placeholder
		' numbering have no effect, because binding is by position.
		Dim AllStr As String = "Insert into UsersTbl " _
		 & "(Name,FirstName,LastName,Description,Email_Send,Email_Address,Email_Level,Text_Send,Text_Address,Text_Level,Popup_Send,Popup_Level," _
		  & "RequireResponce,IntervalTime,MaxSend,AlternativeUser,Email_Time,Text_Time,Popup_Time,Groups,PWD,ChangePassword) " _
		 & "VALUES (@P1,@P2,@P3,@P4,@P6,@P7,@P8,@P9,@P10,@P11,@P12,@P14,@P15,@P16,@P17,@P18,@P19,@P20,@P21,@P22,@P23,@P24) "
		Dim retValue As Integer
		Dim oleError As Exception

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try

				' Write methods open the connection themselves, so it must be closed when they are
				' called. A connection left open through Open() makes this call throw, and the
				' method then returns -1.
				DbConn.Open()
				cmd = New OleDbCommand(AllStr, DbConn)

				' Values are added in exactly the order of the column list above, which is what
				' ties each value to its column.
				cmd.Parameters.Add("@P1", OleDbType.VarChar, 50).Value = user.LogonName
				cmd.Parameters.Add("@P2", OleDbType.VarChar, 50).Value = user.FirstName
				cmd.Parameters.Add("@P3", OleDbType.VarChar, 50).Value = user.LastName
				cmd.Parameters.Add("@P4", OleDbType.VarChar, 200).Value = user.Description
				cmd.Parameters.Add("@P6", OleDbType.Boolean).Value = user.Email_Send
				cmd.Parameters.Add("@P7", OleDbType.VarChar, 50).Value = user.Email_Address
				cmd.Parameters.Add("@P8", OleDbType.Integer).Value = user.Email_Level
				cmd.Parameters.Add("@P9", OleDbType.Boolean).Value = user.Text_Send
				cmd.Parameters.Add("@P10", OleDbType.VarChar, 50).Value = user.Text_Address
				cmd.Parameters.Add("@P11", OleDbType.Integer).Value = user.Text_Level
				cmd.Parameters.Add("@P12", OleDbType.Boolean).Value = user.Popup_Send
				cmd.Parameters.Add("@P14", OleDbType.Integer).Value = user.Popup_Level
				cmd.Parameters.Add("@P15", OleDbType.Boolean).Value = user.RequireResponce
				cmd.Parameters.Add("@P16", OleDbType.Integer).Value = user.IntervalTime
				cmd.Parameters.Add("@P17", OleDbType.Integer).Value = user.MaxSend
				cmd.Parameters.Add("@P18", OleDbType.VarChar, 50).Value = user.AlternativeUser
				cmd.Parameters.Add("@P19", OleDbType.Binary, user.Email_Time.Length).Value = user.Email_Time
				cmd.Parameters.Add("@P20", OleDbType.Binary, user.Text_Time.Length).Value = user.Text_Time
				cmd.Parameters.Add("@P21", OleDbType.Binary, user.Popup_Time.Length).Value = user.Popup_Time
				cmd.Parameters.Add("@P22", OleDbType.Binary, user.Groups.Length).Value = user.Groups
				cmd.Parameters.Add("@P23", OleDbType.Binary, user.Password.Length).Value = user.Password
				cmd.Parameters.Add("@P24", OleDbType.Boolean).Value = user.ChangePassword

				cmd.Connection = DbConn
				cmd.CommandTimeout = 30
				retValue = cmd.ExecuteNonQuery()
				DbConn.Close()
				Return retValue

			Catch oleError

				g_exceptionmessage = "EntryNew(UsersTbl): " & oleError.Message.ToString
				' Closes the connection only if the failure left it open, so the next call can
				' open it again.
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()
				Return -1

			End Try
		End SyncLock
	End Function

	''' <summary>
	''' Rewrites every column of the user whose current name is OldName, so the same call can also
	''' rename the user. It returns the number of rows changed, 0 when OldName does not exist, or -1
	''' on error.
	''' </summary>
	Function ModUser(ByRef OldName As String, ByVal user As Strucks.USER_INFO) As Integer
		Dim cmd As OleDbCommand
		Dim AllStr As String = "Update UsersTbl Set Name = ?, Groups = ?, Email_Send = ?, Email_Address = ?, Email_Level = ?," _
			& "Text_Send = ?, Text_Address = ?, Text_Level = ?," _
			& "Popup_Send = ?, Popup_Level = ?," _
			& "RequireResponce = ?, IntervalTime = ?, MaxSend = ?, AlternativeUser = ?, FirstName = ?, LastName = ?, Description = ?, Email_Time = ?, Text_Time = ?, Popup_Time = ?, PWD = ?, ChangePassword = ? WHERE Name = ?"

		Dim retValue As Integer
		Dim oleError As Exception

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				DbConn.Open()
				cmd = New OleDbCommand(AllStr, DbConn)

				' These 23 parameters fill the 23 question marks in order. The new Name comes
				' first and OldName last, matching the SET list and the WHERE clause.
				cmd.Parameters.Add("@Name", OleDbType.VarChar, 50).Value = user.LogonName
				cmd.Parameters.Add("@Groups", OleDbType.Binary, user.Groups.Length).Value = user.Groups
				cmd.Parameters.Add("@Email_Send", OleDbType.Boolean).Value = user.Email_Send
				cmd.Parameters.Add("@Email_Address", OleDbType.VarChar, 50).Value = user.Email_Address
				cmd.Parameters.Add("@Email_Level", OleDbType.Integer).Value = user.Email_Level
				cmd.Parameters.Add("@Text_Send", OleDbType.Boolean).Value = user.Text_Send
				cmd.Parameters.Add("@Text_Address", OleDbType.VarChar, 50).Value = user.Text_Address
				cmd.Parameters.Add("@Text_Level", OleDbType.Integer).Value = user.Text_Level

				cmd.Parameters.Add("@Popup_Send", OleDbType.Boolean).Value = user.Popup_Send
				cmd.Parameters.Add("@Popup_Level", OleDbType.Integer).Value = user.Popup_Level
				cmd.Parameters.Add("@RequireResponce", OleDbType.Boolean).Value = user.RequireResponce
				cmd.Parameters.Add("@IntervalTime", OleDbType.Integer).Value = user.IntervalTime
				cmd.Parameters.Add("@MaxSend", OleDbType.Integer).Value = user.MaxSend
				cmd.Parameters.Add("@AlternativeUser", OleDbType.VarChar, 50).Value = user.AlternativeUser

				cmd.Parameters.Add("@FirstName", OleDbType.VarChar, 50).Value = user.FirstName
				cmd.Parameters.Add("@LastName", OleDbType.VarChar, 50).Value = user.LastName
				cmd.Parameters.Add("@Description", OleDbType.VarChar, 200).Value = user.Description
				cmd.Parameters.Add("@Email_Time", OleDbType.Binary, user.Email_Time.Length).Value = user.Email_Time
				cmd.Parameters.Add("@Text_Time", OleDbType.Binary, user.Text_Time.Length).Value = user.Text_Time
				cmd.Parameters.Add("@Popup_Time", OleDbType.Binary, user.Popup_Time.Length).Value = user.Popup_Time
				cmd.Parameters.Add("@PWD", OleDbType.Binary, user.Password.Length).Value = user.Password
				cmd.Parameters.Add("@ChangePassword", OleDbType.Boolean).Value = user.ChangePassword

				' A second parameter with the same name is accepted because OLE DB ignores names.
				' This one fills the final placeholder, in WHERE Name = ?.
				cmd.Parameters.Add("@Name", OleDbType.VarChar, 50).Value = OldName
				cmd.Connection = DbConn
				retValue = cmd.ExecuteNonQuery()

				DbConn.Close()

				Return retValue

			Catch oleError

				g_exceptionmessage = "ModUser: " & oleError.Message.ToString
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()
				Return -1

			End Try
		End SyncLock

	End Function

	''' <summary>
	''' Deletes by name in two steps. The user is first looked up, and the method returns -1 if it
	''' is missing or the lookup fails; otherwise the record overload deletes by LogonName.
	''' </summary>
	Function DelUser(ByVal name As String) As Integer
		Dim user As Strucks.USER_INFO
		'first get inex
		user = GetUser(name)
		' GetUser also returns Nothing when the name appears on two rows, so duplicated names lead
		' to -1 here and nothing is deleted.
		If user Is Nothing Then Return -1

		Return DelUser(user)


	End Function

	''' <summary>
	''' Deletes all rows whose Name equals user.LogonName. It returns the number removed, 0 if none
	''' matched, or -1 on error.
	''' </summary>
	Function DelUser(ByVal user As Strucks.USER_INFO) As Integer
		Dim cmd As OleDbCommand
		Dim AllStr As String = "DELETE from UsersTbl WHERE Name = @NAME "
		Dim retValue As Integer

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				DbConn.Open()
				cmd = New OleDbCommand(AllStr, DbConn)
				cmd.Parameters.Add("@NAME", OleDbType.VarChar, 50).Value = user.LogonName
				cmd.Connection = DbConn
				cmd.CommandTimeout = 30
				retValue = cmd.ExecuteNonQuery()
				DbConn.Close()
				Return retValue

			Catch ex As Exception

				g_exceptionmessage = "DelUser(UserTbl): " & ex.Message.ToString
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()
				Return -1

			End Try
		End SyncLock
	End Function


	''' <summary>
	''' Builds one list of display entries: each user as "U-" plus the logon name, then each group
	''' as "G-" plus the group name, for example "U-admin" followed by "G-Operators". Any exception
	''' is swallowed, and the entries gathered so far are returned.
	''' </summary>
	Function GetUserList() As ArrayList
		Dim ret As New ArrayList
		Dim groups() As Strucks.GROUP_INFO
		Dim group As Strucks.GROUP_INFO
		Dim user As Strucks.USER_INFO
		Dim users() As Strucks.USER_INFO
		Try
			users = GetAllUsers()
			' GetAllUsers returns Nothing rather than an empty array when there are no rows, hence
			' the null check before the loop.
			If Not users Is Nothing Then
				If users.Length > 0 Then
					For Each user In users
						ret.Add("U-" + user.LogonName)
					Next
				End If
			End If

			groups = GetAllGroups()
			If Not groups Is Nothing Then
				If groups.Length > 0 Then
					For Each group In groups
						ret.Add("G-" + group.Name)
					Next
				End If
			End If
		Catch ex As Exception
		End Try
		Return ret
	End Function

#End Region

#Region "Group"
	''' <summary>
	''' Returns every group row ordered by Index_nbr, or Nothing when the table is empty. An OLE DB
	''' error here only records the message and shows no dialog, unlike the user read.
	''' </summary>
	Function GetAllGroups() As Strucks.GROUP_INFO()
		Dim AllStr As String = "SELECT * from GroupTbl ORDER BY Index_nbr ASC"
		Dim returnValue() As Strucks.GROUP_INFO
		Dim table As DataTable = Nothing
		Dim count As Integer = 0
		Dim dr As DataRow
		Dim sqlDataAdapter As OleDbDataAdapter
		Dim ds As DataSet
		Dim cmd As OleDbCommand
		Dim oleError As OleDbException

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				ds = New DataSet
				cmd = New OleDbCommand(AllStr, DbConn)
				cmd.CommandTimeout = 30

				sqlDataAdapter = New OleDbDataAdapter()
				sqlDataAdapter.SelectCommand = cmd
				sqlDataAdapter.Fill(ds, "UsersTbl")
				table = ds.Tables(0)

				If (table.Rows.Count > 0) Then
					For Each dr In table.Rows

						count = 0
						If returnValue Is Nothing Then
							ReDim Preserve returnValue(0)
						Else
							count = returnValue.Length
							ReDim Preserve returnValue(count)
						End If
						returnValue(count) = New Strucks.GROUP_INFO
						'get current value
						With returnValue(count)
							.Index = CType(dr("Index_nbr"), Integer)
							.Name = CType(dr("Name"), String)
							' Description is the only column tested for DBNull here. A null value
							' leaves the field at its default.
							If Not dr("Description") Is DBNull.Value Then .Description = CType(dr("Description"), String)
						End With
					Next
				End If

			Catch oleError

				g_exceptionmessage = "GetGroups: " & oleError.Message.ToString

			End Try
		End SyncLock
		Return returnValue

	End Function

	''' <summary>
	''' Looks up a group by name. Exactly one matching row gives a record, and anything else,
	''' including an OLE DB error, returns Nothing.
	''' </summary>
	Function GetGroup(ByRef name As String) As Strucks.GROUP_INFO
		Dim AllStr As String = "SELECT * from GroupTbl WHERE Name = @NAME"
		Dim returnValue As Strucks.GROUP_INFO = Nothing
		Dim table As DataTable = Nothing

		Dim dr As DataRow
		Dim sqlDataAdapter As OleDbDataAdapter
		Dim ds As DataSet
		Dim cmd As OleDbCommand
		Dim oleError As OleDbException

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try


				ds = New DataSet
				cmd = New OleDbCommand(AllStr, DbConn)
				cmd.Parameters.Add("@NAME", OleDbType.VarChar, 50).Value = name
				cmd.CommandTimeout = 30

				sqlDataAdapter = New OleDbDataAdapter()
				sqlDataAdapter.SelectCommand = cmd
				sqlDataAdapter.Fill(ds, "GroupTbl")
				table = ds.Tables(0)

				If (table.Rows.Count = 1) Then
					returnValue = New Strucks.GROUP_INFO
					dr = table.Rows(0)
					'get current value
					With returnValue
						.Index = CType(dr("Index_nbr"), Integer)
						.Name = CType(dr("Name"), String)
						If Not dr("Description") Is DBNull.Value Then .Description = CType(dr("Description"), String)
					End With
				End If

			Catch oleError

				g_exceptionmessage = "GetGroup: " & oleError.Message.ToString
				Return Nothing

			End Try
		End SyncLock
		Return returnValue
	End Function


	''' <summary>
	''' Inserts a group using the Index carried in the record as given; no index is generated here.
	''' Returns the rows added or -1.
	''' </summary>
	Function AddGroup(ByVal group As Strucks.GROUP_INFO) As Integer
		Dim cmd As OleDbCommand
		Dim AllStr As String = "Insert into GroupTbl " _
		 & "(Name,Index_nbr,Description) " _
		 & "VALUES (@P1,@P2,@P3) "

		Dim retValue As Integer
		Dim oleError As OleDbException

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				DbConn.Open()
				cmd = New OleDbCommand(AllStr, DbConn)

				cmd.Parameters.Add("@P1", OleDbType.VarChar, 50).Value = group.Name
				cmd.Parameters.Add("@P2", OleDbType.Integer).Value = group.Index
				cmd.Parameters.Add("@P3", OleDbType.VarChar, 200).Value = group.Description

				cmd.Connection = DbConn
				cmd.CommandTimeout = 30

				retValue = cmd.ExecuteNonQuery()
				DbConn.Close()
				Return retValue

			Catch oleError

				g_exceptionmessage = "AddGroup(GroupTbl): " & oleError.Message.ToString

				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()

				Return -1

			End Try
		End SyncLock
	End Function


	Function ModGroup(ByVal group As Strucks.GROUP_INFO) As Integer
		Dim cmd As OleDbCommand
		Dim AllStr As String = "Update GroupTbl " _
			   & "Set Name = @P1, Index_nbr = @P2, Description = @P3" _
			   & " WHERE Index_nbr = @NUMBER "
		Dim retValue As Integer
		Dim oleError As OleDbException

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				DbConn.Open()
				cmd = New OleDbCommand(AllStr, DbConn)

				cmd.Parameters.Add("@P1", OleDbType.VarChar, 50).Value = group.Name
				cmd.Parameters.Add("@P2", OleDbType.Integer).Value = group.Index
				cmd.Parameters.Add("@P3", OleDbType.VarChar, 200).Value = group.Description
				cmd.Parameters.Add("@NUMBER", OleDbType.Integer).Value = group.Index
				cmd.Connection = DbConn
				retValue = cmd.ExecuteNonQuery()
				DbConn.Close()

				Return retValue
			Catch oleError

				g_exceptionmessage = "ModGroup: " & oleError.Message.ToString

				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()

				Return -1
			End Try
		End SyncLock

	End Function

	''' <summary>
	''' Resolves the name to a group with GetGroup, then deletes that group by its index.
	''' </summary>
	Function DelGroup(ByVal name As String) As Integer
		Dim group As Strucks.GROUP_INFO
		'first get inex
		group = GetGroup(name)

		' Reached when the name is unknown, when it appears on more than one row, or when the
		' lookup failed.
		If group Is Nothing Then Return -1 'already not there!!!

		Return DelGroup(group)

	End Function

	''' <summary>
	''' Deletes by Index_nbr rather than by name, so every row sharing that index is removed. The
	''' index is sent as SmallInt, so it must fit in 16 bits.
	''' </summary>
	Function DelGroup(ByVal group As Strucks.GROUP_INFO) As Integer
		Dim cmd As OleDbCommand
		Dim AllStr As String = "DELETE from GroupTbl WHERE Index_nbr = @INDEX "
		Dim retValue As Integer

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				DbConn.Open()

				cmd = New OleDbCommand(AllStr, DbConn)
				cmd.Parameters.Add("@INDEX", OleDbType.SmallInt).Value = group.Index
				cmd.Connection = DbConn
				cmd.CommandTimeout = 30
				retValue = cmd.ExecuteNonQuery()
				DbConn.Close()
				Return retValue

			Catch ex As Exception

				g_exceptionmessage = "DelGroup(GroupTbl): " & ex.Message.ToString
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()
				Return -1

			End Try
		End SyncLock
	End Function


	''' <summary>
	''' Turns group names into a byte mask and passes it to the mask overload. The overload is
	''' chosen by argument type: a String array comes here, and a Byte array goes straight to the
	''' scan.
	''' </summary>
	Function GetAllUsersInGroup(ByRef names() As String) As ArrayList
		' Mask has MAX_GROUP + 1 entries. The group index is used directly as the array position,
		' so each index must lie within 0..MAX_GROUP.
		Dim mask(Strucks.MAX_GROUP) As Byte
		Dim idx As Integer
		Dim group As Strucks.GROUP_INFO
		Dim user As Strucks.USER_INFO
		Dim name As String

		'init the mask
		For idx = 0 To 49

			' A new Byte array already starts at zero, so this loop only repeats that for the
			' first 50 positions.
			mask(idx) = 0
		Next

		'set the mask for all groups
		For Each name In names
			'get groups members
			group = GetGroup(name)
			' Names with no single matching group are skipped. For example, names "A" and "B" at
			' indices 3 and 7 give mask(3) = 1 and mask(7) = 1, with every other entry 0.
			If Not group Is Nothing Then mask(group.Index) = 1

		Next

		Return GetAllUsersInGroup(mask)

	End Function


	''' <summary>
	''' Scans each user's Groups bytes against the mask and returns the distinct names of users who
	''' share a set bit with it at any position. Users whose Groups column is null are skipped. Both
	''' arrays are read at positions 0 through 49, so each must have at least 50 elements.
	''' </summary>
	Function GetAllUsersInGroup(ByRef Mask() As Byte) As ArrayList
		Dim AllStr As String = "Select Name,Groups from UsersTbl"
		Dim ret As New ArrayList
		Dim table As DataTable = Nothing
		Dim idx As Integer
		Dim found As Byte = 0
		Dim dr As DataRow
		Dim sqlDataAdapter As OleDbDataAdapter
		Dim ds As DataSet
		Dim cmd As OleDbCommand
		Dim oleError As OleDbException
		Dim groups() As Byte
		Dim retValue As Integer
		Dim name As String

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				found = 0
				ds = New DataSet
				cmd = New OleDbCommand(AllStr, DbConn)
				cmd.CommandTimeout = 30

				sqlDataAdapter = New OleDbDataAdapter()
				sqlDataAdapter.SelectCommand = cmd
				sqlDataAdapter.Fill(ds, "UsersTbl")
				table = ds.Tables(0)
				ReDim groups(Strucks.MAX_GROUP)
				idx = 0

				If (table.Rows.Count > 0) Then
					For Each dr In table.Rows
						name = CType(dr("Name"), String)
						If dr("Groups") Is DBNull.Value Then Continue For
						groups = CType(dr("Groups"), Byte())
						found = 0
						For idx = 0 To 49
							' The test is a bitwise And of two bytes, true when the result is
							' non-zero. With a mask byte of 1, a user byte of 1 or 3 matches but 2
							' does not, since only bit 0 is compared.
							If (Mask(idx) And groups(idx)) Then
								found = 1
								Exit For

							End If
						Next
						If found = 1 Then
							' Contains keeps the result free of repeated names, even if UsersTbl
							' holds the same name on two rows.
							If ret.Contains(name) = False Then
								ret.Add(name)
							End If
						End If

					Next
				End If

			Catch oleError

				' After an OLE DB error the names gathered so far are still returned, because the
				' method ends by returning ret in every case.
				g_exceptionmessage = "ModGroup: " & oleError.Message.ToString
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()

				retValue = -1

			End Try
		End SyncLock
		Return ret

	End Function

	''' <summary>
	''' Rewrites each user's Groups bytes by And-ing them with the mask, so a bit survives only
	''' where the mask also has it set. For example, mask bytes of 1 everywhere except 0 at position
	''' 4 turn a user's 1 at position 4 into 0 and keep the 1s elsewhere. Returns 0 after success or
	''' -1 after an OLE DB error. The function has no declared type, so the result is an Object.
	''' </summary>
	Function RemoveGroupFromUsers(ByRef Mask() As Byte)
		Dim AllStr As String = "Select Name,Groups from UsersTbl"
		Dim table As DataTable = Nothing
		Dim idx As Integer
		Dim newMask As Byte
		Dim dr As DataRow
		Dim sqlDataAdapter As OleDbDataAdapter
		Dim ds As DataSet
		Dim cmd As OleDbCommand
		Dim oleError As OleDbException
		Dim groups() As Byte
		Dim retValue As Integer


		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try

				ds = New DataSet
				cmd = New OleDbCommand(AllStr, DbConn)
				cmd.CommandTimeout = 30

				sqlDataAdapter = New OleDbDataAdapter()
				sqlDataAdapter.SelectCommand = cmd
				sqlDataAdapter.Fill(ds, "UsersTbl")
				table = ds.Tables(0)
				ReDim groups(Strucks.MAX_GROUP)
				idx = 0

				If (table.Rows.Count > 0) Then
					' Fill has already closed the connection, so it is opened once here for the
					' whole batch of per-row updates and closed after the loop.
					DbConn.Open()
					For Each dr In table.Rows
						If dr("Groups") Is DBNull.Value Then Continue For
						groups = CType(dr("Groups"), Byte())


						For idx = 0 To 49
							groups(idx) = Mask(idx) And groups(idx)

						Next
						' This changes only the in-memory row. The database is changed by the
						' UPDATE below, keyed by the row's Name, and AcceptChanges afterwards just
						' marks the DataSet rows as unchanged.
						dr("Groups") = groups
						cmd = New OleDbCommand("Update UsersTbl Set Groups = @P1 WHERE Name = @NAME", DbConn)
						cmd.Parameters.Add("@P1", OleDbType.Binary, groups.Length).Value = groups
						cmd.Parameters.Add("@NAME", OleDbType.VarChar, 50).Value = dr("Name")
						' Every user with a non-null Groups value is rewritten, even when the And
						' left the bytes as they were.
						cmd.ExecuteNonQuery()
					Next
					DbConn.Close()
					ds.AcceptChanges()

				End If

			Catch oleError

				g_exceptionmessage = "ModGroup: " & oleError.Message.ToString
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()

				retValue = -1

			End Try
		End SyncLock
		Return retValue

	End Function

#End Region

#Region "ErrorsMap"
	''' <summary>
	''' Returns all error map rows sorted by Name, or Nothing when the table is empty. None of these
	''' columns is tested for DBNull, so a null Description or Notify makes CType throw an exception
	''' that this Catch does not handle.
	''' </summary>
	Function GetAllErrorsMaps() As Strucks.ERRORMAP_INFO()
		Dim AllStr As String = "SELECT * from ErrorMapTbl ORDER BY Name ASC"
		Dim returnValue() As Strucks.ERRORMAP_INFO
		Dim table As DataTable = Nothing
		Dim count As Integer = 0
		Dim dr As DataRow
		Dim sqlDataAdapter As OleDbDataAdapter
		Dim ds As DataSet
		Dim cmd As OleDbCommand
		Dim oleError As OleDbException

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				ds = New DataSet
				cmd = New OleDbCommand(AllStr, DbConn)
				cmd.CommandTimeout = 30

				sqlDataAdapter = New OleDbDataAdapter()
				sqlDataAdapter.SelectCommand = cmd
				sqlDataAdapter.Fill(ds, "ErrorMapTbl")
				table = ds.Tables(0)

				If (table.Rows.Count > 0) Then
					For Each dr In table.Rows

						count = 0
						If returnValue Is Nothing Then
							ReDim Preserve returnValue(0)
						Else
							count = returnValue.Length
							ReDim Preserve returnValue(count)
						End If

						returnValue(count) = New Strucks.ERRORMAP_INFO
						With returnValue(count)
							.Name = CType(dr("Name"), String)
							.Category = CType(dr("Category"), Integer)
							.ErrorCode = CType(dr("ErrorCode"), Integer)
							.Description = CType(dr("Description"), String)
							.NotifyList = CType(dr("Notify"), String)
						End With
					Next
				End If

			Catch oleError

				g_exceptionmessage = "GetAllErrorsMaps: " & oleError.Message.ToString

			End Try
		End SyncLock
		Return returnValue

	End Function

	''' <summary>
	''' Fetches one error map by name. Only a single matching row yields a record; no match, several
	''' matches or an OLE DB error give Nothing.
	''' </summary>
	Function GetErrorsMap(ByRef name As String) As Strucks.ERRORMAP_INFO
		Dim AllStr As String = "SELECT * from ErrorMapTbl WHERE Name = @NAME"
		Dim returnValue As Strucks.ERRORMAP_INFO = Nothing
		Dim table As DataTable = Nothing

		Dim dr As DataRow
		Dim sqlDataAdapter As OleDbDataAdapter
		Dim ds As DataSet
		Dim cmd As OleDbCommand
		Dim oleError As OleDbException

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try


				ds = New DataSet
				cmd = New OleDbCommand(AllStr, DbConn)
				cmd.Parameters.Add("@NAME", OleDbType.VarChar, 50).Value = name
				cmd.CommandTimeout = 30

				sqlDataAdapter = New OleDbDataAdapter()
				sqlDataAdapter.SelectCommand = cmd
				sqlDataAdapter.Fill(ds, "ErrorMapTbl")
				table = ds.Tables(0)

				If (table.Rows.Count = 1) Then
					returnValue = New Strucks.ERRORMAP_INFO
					dr = table.Rows(0)
					'get current value
					With returnValue
						.Name = CType(dr("Name"), String)
						.Category = CType(dr("Category"), Integer)
						.ErrorCode = CType(dr("ErrorCode"), Integer)
						.Description = CType(dr("Description"), String)
						.NotifyList = CType(dr("Notify"), String)
					End With
				End If

			Catch oleError

				g_exceptionmessage = "GetErrorsMap: " & oleError.Message.ToString
				Return Nothing

			End Try
		End SyncLock
		Return returnValue
	End Function

	''' <summary>
	''' Inserts one error map. Category and ErrorCode are sent as SmallInt, so they must fit in 16
	''' bits, and the notify list is sized for up to 1000 characters. Returns the rows added or -1.
	''' </summary>
	Function AddErrorsMap(ByVal group As Strucks.ERRORMAP_INFO) As Integer
		Dim cmd As OleDbCommand
		Dim AllStr As String = "Insert into ErrorMapTbl " _
		 & "(Name,Description,Category,ErrorCode,Notify) " _
		 & "VALUES (@P1,@P2,@P3,@P4,@P5) "

		Dim retValue As Integer
		Dim oleError As OleDbException

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				DbConn.Open()
				cmd = New OleDbCommand(AllStr, DbConn)

				cmd.Parameters.Add("@P1", OleDbType.VarChar, 50).Value = group.Name
				cmd.Parameters.Add("@P2", OleDbType.VarChar, 200).Value = group.Description
				cmd.Parameters.Add("@P3", OleDbType.SmallInt).Value = group.Category
				cmd.Parameters.Add("@P4", OleDbType.SmallInt).Value = group.ErrorCode
				cmd.Parameters.Add("@P5", OleDbType.VarChar, 1000).Value = group.NotifyList

				cmd.Connection = DbConn
				cmd.CommandTimeout = 30

				retValue = cmd.ExecuteNonQuery()
				DbConn.Close()
				Return retValue

			Catch oleError

				g_exceptionmessage = "AddErrorsMap(ErrorMapTbl): " & oleError.Message.ToString
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()
				Return -1

			End Try
		End SyncLock
	End Function


	''' <summary>
	''' Updates the entry currently called name, which allows a rename through group.Name. Returns
	''' the rows changed, 0 if the name is absent, or -1.
	''' </summary>
	Function ModErrorsMap(ByVal name As String, ByVal group As Strucks.ERRORMAP_INFO) As Integer

		Dim cmd As OleDbCommand
		Dim AllStr As String = "Update ErrorMapTbl " _
			   & "Set Name = @P1, Description = @P2, Category = @P3, ErrorCode = @P4, Notify = @P5" _
			   & " WHERE Name = @NAME "
		Dim retValue As Integer
		Dim oleError As OleDbException

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				DbConn.Open()
				cmd = New OleDbCommand(AllStr, DbConn)

				cmd.Parameters.Add("@P1", OleDbType.VarChar, 50).Value = group.Name
				cmd.Parameters.Add("@P2", OleDbType.VarChar, 200).Value = group.Description
				cmd.Parameters.Add("@P3", OleDbType.SmallInt).Value = group.Category
				cmd.Parameters.Add("@P4", OleDbType.SmallInt).Value = group.ErrorCode
				cmd.Parameters.Add("@P5", OleDbType.VarChar, 1000).Value = group.NotifyList
				cmd.Parameters.Add("@NAME", OleDbType.VarChar, 50).Value = name
				cmd.Connection = DbConn
				retValue = cmd.ExecuteNonQuery()
				DbConn.Close()

				Return retValue
			Catch oleError

				g_exceptionmessage = "ModErrorsMap: " & oleError.Message.ToString
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()
				Return -1
			End Try
		End SyncLock

	End Function

	''' <summary>
	''' Deletes error maps by name and returns the rows removed, or -1 on any exception.
	''' </summary>
	Function DelErrorsMap(ByVal name As String) As Integer
		Dim cmd As OleDbCommand
		Dim AllStr As String = "DELETE from ErrorMapTbl WHERE Name = @NAME "
		Dim retValue As Integer

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				DbConn.Open()
				cmd = New OleDbCommand(AllStr, DbConn)
				cmd.Parameters.Add("@NAME", OleDbType.VarChar, 50).Value = name
				cmd.Connection = DbConn
				cmd.CommandTimeout = 30
				retValue = cmd.ExecuteNonQuery()
				DbConn.Close()
				Return retValue

			Catch ex As Exception

				g_exceptionmessage = "DelErrorsMap(ErrorMapTbl): " & ex.Message.ToString
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()
				Return -1

			End Try
		End SyncLock
	End Function


	''' <summary>
	''' Finds the error maps for a category, narrowed to one error code only when errorCode is above
	''' 2. For example, (5, 10) matches Category 5 with ErrorCode 10, while (5, 2) returns every
	''' entry in category 5. An empty result gives Nothing.
	''' </summary>
	Function LookupErrorMap(ByVal category As Integer, ByVal errorCode As Integer) As Strucks.ERRORMAP_INFO()
		Dim AllStr As String
		Dim returnValue() As Strucks.ERRORMAP_INFO
		Dim table As DataTable = Nothing
		Dim count As Integer = 0
		Dim dr As DataRow
		Dim sqlDataAdapter As OleDbDataAdapter
		Dim ds As DataSet
		Dim cmd As OleDbCommand
		Dim oleError As OleDbException

		If Not DbConn Is Nothing Then

			If (DbConn.ConnectionString = "") Then

				DbConn = Nothing
			End If
		End If
		If errorCode > 2 Then
			AllStr = "SELECT * from ErrorMapTbl WHERE Category = @P1 and ErrorCode = @P2"
		Else
			AllStr = "SELECT * from ErrorMapTbl WHERE Category = @P1"
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				ds = New DataSet
				cmd = New OleDbCommand(AllStr, DbConn)
				cmd.Parameters.Add("@P1", OleDbType.SmallInt).Value = category
				' The second parameter is added only when the SQL has a second placeholder, which
				' keeps the number of positional values equal to the number of placeholders.
				If errorCode > 2 Then
					cmd.Parameters.Add("@P2", OleDbType.SmallInt).Value = errorCode
				End If
				cmd.CommandTimeout = 30

				sqlDataAdapter = New OleDbDataAdapter()
				sqlDataAdapter.SelectCommand = cmd
				sqlDataAdapter.Fill(ds, "ErrorMapTbl")
				table = ds.Tables(0)

				If (table.Rows.Count > 0) Then
					For Each dr In table.Rows

						count = 0
						If returnValue Is Nothing Then
							ReDim Preserve returnValue(0)
						Else
							count = returnValue.Length
							ReDim Preserve returnValue(count)
						End If

						returnValue(count) = New Strucks.ERRORMAP_INFO
						With returnValue(count)
							.Name = CType(dr("Name"), String)
							.Category = CType(dr("Category"), Integer)
							.ErrorCode = CType(dr("ErrorCode"), Integer)
							.Description = CType(dr("Description"), String)
							.NotifyList = CType(dr("Notify"), String)
						End With
					Next
				End If

			Catch oleError

				g_exceptionmessage = "GetAllErrorsMaps: " & oleError.Message.ToString

			End Try
		End SyncLock
		Return returnValue

	End Function


#End Region



#Region "OPTIONS"
	''' <summary>
	''' Returns all options whose Category equals the argument, or Nothing when none match or the
	''' query fails before the first row.
	''' </summary>
	Function GetAllOptions(ByVal name As String) As Strucks.OPTION_INFO()
		Dim AllStr As String = "SELECT * from OptionsTbl Where Category = @NAME"
		Dim returnValue() As Strucks.OPTION_INFO
		Dim table As DataTable = Nothing
		Dim count As Integer = 0
		Dim dr As DataRow
		Dim sqlDataAdapter As OleDbDataAdapter
		Dim ds As DataSet
		Dim cmd As OleDbCommand
		Dim oleError As OleDbException


		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				ds = New DataSet
				cmd = New OleDbCommand(AllStr, DbConn)
				cmd.Parameters.Add("@NAME", OleDbType.VarChar, 50).Value = name
				cmd.CommandTimeout = 30

				sqlDataAdapter = New OleDbDataAdapter()
				sqlDataAdapter.SelectCommand = cmd
				sqlDataAdapter.Fill(ds, "OptionsTbl")
				table = ds.Tables(0)

				If (table.Rows.Count > 0) Then
					For Each dr In table.Rows

						count = 0

						If returnValue Is Nothing Then
							ReDim Preserve returnValue(0)
						Else
							count = returnValue.Length
							ReDim Preserve returnValue(count)
						End If

						returnValue(count) = New Strucks.OPTION_INFO
						With returnValue(count)

							.Category = CType(dr("Category"), String)
							.Type = CType(dr("Type"), String)
							.Parm1 = CType(dr("Parm1"), String)
							.Description = CType(dr("Description"), String)
						End With
					Next
				End If

			Catch oleError

				g_exceptionmessage = "GetOptions: " & oleError.Message.ToString

			End Try
		End SyncLock
		Return returnValue

	End Function

	''' <summary>
	''' Finds the option in a category whose Parm1 text equals the integer written as a string, so
	''' index 3 matches Parm1 "3" but not "03". This overload is picked when the second argument is
	''' an Integer rather than a String.
	''' </summary>
	Overloads Function GetOption(ByRef Category As String, ByRef index As Integer) As Strucks.OPTION_INFO
		Dim AllStr As String = "SELECT * from OptionsTbl WHERE Category = @CAT and Parm1 = @P1"
		Dim returnValue As Strucks.OPTION_INFO = Nothing
		Dim table As DataTable = Nothing
		Dim dr As DataRow
		Dim sqlDataAdapter As OleDbDataAdapter
		Dim ds As DataSet
		Dim cmd As OleDbCommand
		Dim oleError As OleDbException

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				ds = New DataSet
				cmd = New OleDbCommand(AllStr, DbConn)
				cmd.Parameters.Add("@CAT", OleDbType.VarChar, 50).Value = Category
				cmd.Parameters.Add("@P1", OleDbType.VarChar, 50).Value = index.ToString
				cmd.CommandTimeout = 30

				sqlDataAdapter = New OleDbDataAdapter()
				sqlDataAdapter.SelectCommand = cmd
				sqlDataAdapter.Fill(ds, "OptionsTbl")
				table = ds.Tables(0)

				If (table.Rows.Count = 1) Then
					returnValue = New Strucks.OPTION_INFO
					dr = table.Rows(0)
					'get current value
					With returnValue

						.Category = CType(dr("Category"), String)
						.Type = CType(dr("Type"), String)
						.Parm1 = CType(dr("Parm1"), String)

						.Description = CType(dr("Description"), String)
					End With
				End If

			Catch oleError

				g_exceptionmessage = "GetAllOptions: " & oleError.Message.ToString
				Return Nothing

			End Try
		End SyncLock
		Return returnValue
	End Function

	''' <summary>
	''' Finds the option in a category by its Type column. Exactly one match returns a record.
	''' </summary>
	Overloads Function GetOption(ByRef Category As String, ByRef name As String) As Strucks.OPTION_INFO
		Dim AllStr As String = "SELECT * from OptionsTbl WHERE Category = @CAT and Type = @NAME"
		Dim returnValue As Strucks.OPTION_INFO = Nothing
		Dim table As DataTable = Nothing
		Dim dr As DataRow
		Dim sqlDataAdapter As OleDbDataAdapter
		Dim ds As DataSet
		Dim cmd As OleDbCommand
		Dim oleError As OleDbException

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				ds = New DataSet
				cmd = New OleDbCommand(AllStr, DbConn)

				cmd.Parameters.Add("@CAT", OleDbType.VarChar, 50).Value = Category
				cmd.Parameters.Add("@NAME", OleDbType.VarChar, 50).Value = name

				cmd.CommandTimeout = 30

				sqlDataAdapter = New OleDbDataAdapter()
				sqlDataAdapter.SelectCommand = cmd
				sqlDataAdapter.Fill(ds, "OptionsTbl")
				table = ds.Tables(0)

				If (table.Rows.Count = 1) Then
					returnValue = New Strucks.OPTION_INFO
					dr = table.Rows(0)
					'get current value
					With returnValue

						.Category = CType(dr("Category"), String)
						.Type = CType(dr("Type"), String)
						.Parm1 = CType(dr("Parm1"), String)

						.Description = CType(dr("Description"), String)
					End With
				End If

			Catch oleError

				g_exceptionmessage = "GetAllOptions: " & oleError.Message.ToString
				Return Nothing

			End Try
		End SyncLock
		Return returnValue
	End Function

	''' <summary>
	''' Inserts one option row and returns the rows added, or -1 after an OLE DB error.
	''' </summary>
	Function AddOption(ByVal op As Strucks.OPTION_INFO) As Integer
		Dim cmd As OleDbCommand
		Dim AllStr As String = "Insert into OptionsTbl " _
		 & "(Category,Type,Parm1,Description) " _
		 & "VALUES (@P1,@P2,@P3,@P4) "

		Dim retValue As Integer
		Dim oleError As OleDbException

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If


		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try

				DbConn.Open()
				cmd = New OleDbCommand(AllStr, DbConn)

				cmd.Parameters.Add("@P1", OleDbType.VarChar, 50).Value = op.Category
				cmd.Parameters.Add("@P2", OleDbType.VarChar, 50).Value = op.Type
				cmd.Parameters.Add("@P3", OleDbType.VarChar, 50).Value = op.Parm1
				cmd.Parameters.Add("@P4", OleDbType.VarChar, 200).Value = op.Description

				cmd.Connection = DbConn
				cmd.CommandTimeout = 30
				retValue = cmd.ExecuteNonQuery()
				DbConn.Close()
				Return retValue

			Catch oleError

				g_exceptionmessage = "AddOption(OptionsTbl): " & oleError.Message.ToString
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()
				Return -1

			End Try
		End SyncLock
	End Function

	''' <summary>
	''' Finds the row by its current Category and Type (the Category and OName arguments) and
	''' overwrites all four columns, so both keys can change in one call. Returns the rows changed,
	''' 0 if nothing matched, or -1.
	''' </summary>
	Function ModOption(ByRef Category As String, ByRef OName As String, ByVal op As Strucks.OPTION_INFO) As Integer
		Dim cmd As OleDbCommand
		Dim AllStr As String = "Update OptionsTbl " _
			   & "Set Category = @P1, Type = @P2, Parm1 = @P3, Description = @P4" _
			   & " WHERE Category = @CAT and type = @NAME "
		Dim retValue As Integer
		Dim oleError As OleDbException

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then

				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				DbConn.Open()

				cmd = New OleDbCommand(AllStr, DbConn)
				cmd.Parameters.Add("@P1", OleDbType.VarChar, 50).Value = op.Category
				cmd.Parameters.Add("@P2", OleDbType.VarChar, 50).Value = op.Type
				cmd.Parameters.Add("@P3", OleDbType.VarChar, 50).Value = op.Parm1
				cmd.Parameters.Add("@P4", OleDbType.VarChar, 200).Value = op.Description

				cmd.Parameters.Add("@CAT", OleDbType.VarChar, 50).Value = Category
				cmd.Parameters.Add("@NAME", OleDbType.VarChar, 50).Value = OName

				cmd.Connection = DbConn

				retValue = cmd.ExecuteNonQuery()

				DbConn.Close()

				Return retValue
			Catch oleError

				g_exceptionmessage = "ModOption: " & oleError.Message.ToString
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()
				Return -1
			End Try
		End SyncLock

	End Function


	''' <summary>
	''' Deletes options whose Category and Type both match, and returns the rows removed or -1.
	''' </summary>
	Function DelOption(ByVal Category As String, ByVal Name As String) As Integer
		Dim cmd As OleDbCommand
		Dim AllStr As String = "DELETE from OptionsTbl WHERE Category = @CAT and type = @NAME "
		Dim retValue As Integer

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If
		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				DbConn.Open()

				cmd = New OleDbCommand(AllStr, DbConn)

				cmd.Parameters.Add("@CAT", OleDbType.VarChar, 50).Value = Category
				cmd.Parameters.Add("@NAME", OleDbType.VarChar, 50).Value = Name

				cmd.Connection = DbConn
				cmd.CommandTimeout = 30
				retValue = cmd.ExecuteNonQuery()
				DbConn.Close()
				Return retValue

			Catch ex As Exception

				g_exceptionmessage = "DelOption(OptionsTbl): " & ex.Message.ToString
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()
				Return -1


			End Try
		End SyncLock
	End Function


#End Region


#Region "interface"

	''' <summary>
	''' An untyped property, so the value travels as Object. Reading returns Nothing until a string
	''' has been set. Setting creates the connection on first use and otherwise only replaces its
	''' string, which OleDbConnection allows only while the connection is closed.
	''' </summary>
	Public Property ConnectionString()
		Get
			If DbConn Is Nothing Then Return Nothing
			Return DbConn.ConnectionString
		End Get

		Set(ByVal Value)
			If DbConn Is Nothing Then
				DbConn = New OleDbConnection()
				DbConn.ConnectionString = Value
			Else
				DbConn.ConnectionString = Value
			End If
		End Set
	End Property

	''' <summary>
	''' Close, Open and Dispose act on the shared connection directly and need the ConnectionString
	''' setter to have run first. Queries do not need Open: reads let Fill manage the connection,
	''' and writes open it themselves.
	''' </summary>
	Sub Close()
		DbConn.Close()
	End Sub

	Sub Open()
		DbConn.Open()
	End Sub

	Sub Dispose()
		DbConn.Dispose()
	End Sub

#End Region

#Region "Messages"

	''' <summary>
	''' Returns the alert messages of one user with a given status. It returns Nothing when there
	''' are none or when an OLE DB error occurs. Each row's Message column holds the bytes written
	''' by AddAlertMessage and is turned back into an ALERT_MSG object.
	''' </summary>
	Function GetAlertMessages(ByRef Status As Strucks.STATUS_DB, ByRef name As String) As Strucks.ALERT_MESSAGE_DB()
		Dim returnValue() As Strucks.ALERT_MESSAGE_DB
		Dim tmp As Strucks.ALERT_MESSAGE_DB
		Dim AllStr As String = "SELECT * from AlertMessagesTbl WHERE UserName = @NAME and Status = @STATUS"
		Dim table As DataTable = Nothing

		Dim count As Integer = 0
		Dim dr As DataRow
		Dim sqlDataAdapter As OleDbDataAdapter
		Dim ds As DataSet
		Dim cmd As OleDbCommand
		Dim oleError As OleDbException

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If
		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try
				ds = New DataSet
				cmd = New OleDbCommand(AllStr, DbConn)

				cmd.Parameters.Add("@NAME", OleDbType.VarChar, 50).Value = name
				cmd.Parameters.Add("@STATUS", OleDbType.Integer).Value = Status
				cmd.CommandTimeout = 30

				sqlDataAdapter = New OleDbDataAdapter()
				sqlDataAdapter.SelectCommand = cmd
				sqlDataAdapter.Fill(ds, "AlertMessagesTbl")
				table = ds.Tables(0)

				If (table.Rows.Count > 0) Then
					For Each dr In table.Rows

						count = 0
						If returnValue Is Nothing Then
							ReDim Preserve returnValue(0)
						Else
							count = returnValue.Length
							ReDim Preserve returnValue(count)
						End If
						returnValue(count) = New Strucks.ALERT_MESSAGE_DB
						With returnValue(count)
							.MessageIndex = CType(dr("MessageIndex"), Integer)
							' Date columns are cast directly, so a null MsgDate, MsgRead or
							' MsgDeleted makes CType throw.
							.MsgDate = CType(dr("MsgDate"), Date)
							.MsgDeleted = CType(dr("MsgDeleted"), Date)
							.MsgRead = CType(dr("MsgRead"), Date)
							' The Sequence column is stored in this record's MSequence field.
							.MSequence = CType(dr("Sequence"), String)
							.Status = CType(dr("Status"), Strucks.STATUS_DB)
							.UserName = CType(dr("UserName"), String)
							Dim bval() As Byte
							bval = CType(dr("Message"), Byte())

							Dim stmMemStream As New MemoryStream(bval, 0, bval.Length)
							Dim bin As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
							' Type names read from the stream are resolved through the
							' Strucks.AlertMsgBinder instance. Simple assembly style means the
							' assembly found at load time need not match the serializing
							' assembly's exact version.
							bin.Binder = New Strucks.AlertMsgBinder
							bin.AssemblyFormat = Runtime.Serialization.Formatters.FormatterAssemblyStyle.Simple
							.Message = CType(bin.Deserialize(stmMemStream), Strucks.ALERT_MSG)
						End With
					Next
				End If

			Catch oleError

				g_exceptionmessage = "GetGroup: " & oleError.Message.ToString
				Return Nothing

			End Try
		End SyncLock
		Return returnValue
	End Function

	''' <summary>
	''' Serializes msg.Message with BinaryFormatter and inserts the bytes together with the other
	''' message fields, returning the rows added or -1. Serialization runs before the lock is taken,
	''' so only the database step is serialized with other calls.
	''' </summary>
	Function AddAlertMessage(ByVal msg As Strucks.ALERT_MESSAGE_DB) As Integer
		Dim cmd As OleDbCommand
		Dim AllStr As String = "INSERT into AlertMessagesTbl " _
		 & "(Sequence,Status,MsgDate,MsgRead,MsgDeleted,UserName,Message,MessageIndex) " _
		 & "VALUES (@P1,@P2,@P3,@P4,@P5,@P6,@P7,@P8) "
		Dim retValue As Integer
		Dim oleError As Exception
		Dim storeBuffer() As Byte
		Dim PositionCnt As Integer
		storeBuffer = New Byte(5000) {}
		Dim stmMemStream As New MemoryStream()
		Dim b As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter

		Try

			b = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
			b.Serialize(stmMemStream, msg.Message)
			' After writing, Position equals the number of bytes written, and that count sets the
			' size of the binary parameter. ToArray then returns exactly those bytes.
			PositionCnt = CType(stmMemStream.Position, Integer)
			storeBuffer = stmMemStream.ToArray()

		Catch

		End Try


		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try

				DbConn.Open()
				cmd = New OleDbCommand(AllStr, DbConn)
				' Values bind by position to @P1 through @P8, so the eighth value added fills the
				' MessageIndex column whatever name it carries.
				cmd.Parameters.Add("@P1", OleDbType.VarChar, 50).Value = msg.MSequence
				cmd.Parameters.Add("@P2", OleDbType.Integer).Value = msg.Status
				cmd.Parameters.Add("@P3", OleDbType.Date).Value = msg.MsgDate
				cmd.Parameters.Add("@P4", OleDbType.Date).Value = msg.MsgRead
				cmd.Parameters.Add("@P5", OleDbType.Date).Value = msg.MsgDeleted
				cmd.Parameters.Add("@P6", OleDbType.VarChar, 50).Value = msg.UserName
				cmd.Parameters.Add("@P7", OleDbType.Binary, PositionCnt).Value = storeBuffer
				cmd.Parameters.Add("@P7", OleDbType.Integer).Value = msg.MessageIndex


				cmd.Connection = DbConn
				cmd.CommandTimeout = 30
				retValue = cmd.ExecuteNonQuery()
				DbConn.Close()
				Return retValue

			Catch oleError

				g_exceptionmessage = "AddMsg: " & oleError.Message.ToString
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()
				retValue = -1
				' Shows a blocking dialog after recording the error, so the calling thread waits
				' until the dialog is dismissed.
				MsgBox(oleError.Message, MsgBoxStyle.Exclamation, "Trapped Exception")
				Return retValue
			End Try
		End SyncLock
	End Function

	''' <summary>
	''' Sets the Status of every message whose Sequence equals msg.Sequence. Returns the rows
	''' changed, or -1 after an OLE DB error shown in a message box.
	''' </summary>
	Function UpdateAlertMessage(ByVal msg As Strucks.ALERT_MSG, ByVal State As Strucks.STATUS_DB, ByVal Name As String) As Integer
		Dim cmd As OleDbCommand
		Dim AllStr As String = "Update AlertMessagesTbl Set Status = ?" _
		 & "WHERE Sequence = ?"
		Dim retValue As Integer
		Dim oleError As OleDbException

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try

				DbConn.Open()
				cmd = New OleDbCommand(AllStr, DbConn)
				' The first value fills the Status placeholder and the second the Sequence
				' placeholder, in the order they appear in the SQL.
				cmd.Parameters.Add("@Status", OleDbType.Integer).Value = State

				cmd.Parameters.Add("@Sequence", OleDbType.VarChar, 50).Value = msg.Sequence

				cmd.Connection = DbConn
				retValue = cmd.ExecuteNonQuery()
				DbConn.Close()
				Return retValue

			Catch oleError

				MsgBox(oleError.Message, MsgBoxStyle.Exclamation, "Trapped Exception AddMsg")
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()
				Return -1
			End Try
		End SyncLock
	End Function

	''' <summary>
	''' Deletes every stored message with the given Sequence, using msg.Sequence as the key. Returns
	''' the rows removed, or -1 on any exception.
	''' </summary>
	Function DeleteAlertMessage(ByVal msg As Strucks.ALERT_MSG, ByVal State As Strucks.STATUS_DB, ByVal Name As String) As Integer
		Dim cmd As OleDbCommand
		Dim AllStr As String = "DELETE from AlertMessagesTbl WHERE Sequence = @Sequence "
		Dim retValue As Integer

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try

				DbConn.Open()
				cmd = New OleDbCommand(AllStr, DbConn)

				cmd.Parameters.Add("@Sequence", OleDbType.VarChar, 50).Value = msg.Sequence


				cmd.Connection = DbConn
				cmd.CommandTimeout = 30
				retValue = cmd.ExecuteNonQuery()
				DbConn.Close()
				Return retValue

			Catch ex As Exception

				g_exceptionmessage = "DeleteAlertMessage(AlertMessagesTbl): " & ex.Message.ToString
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()
				Return -1

			End Try

		End SyncLock
	End Function

	''' <summary>
	''' Purges messages dated more than DayCnt days before the current time, cut to the whole
	''' second. Returns the rows deleted or -1.
	''' </summary>
	Function DelAlertMessageFromDate(ByRef DayCnt As Integer) As Integer

		Dim rightNow As Date
		Dim nowToSecond As Date
		Dim cutoffDate As Date


		rightNow = Now()
		' Removing the milliseconds keeps the cutoff at whole seconds: at 14:30:05.250 with DayCnt
		' 7, the cutoff is 14:30:05.000 seven days earlier. A DayCnt of 0 deletes everything dated
		' before the current second, and a negative count moves the cutoff into the future.
		nowToSecond = rightNow.AddMilliseconds(-rightNow.Millisecond)
		cutoffDate = nowToSecond.AddDays(-DayCnt)

		Dim cmd As OleDbCommand
		Dim AllStr As String = "DELETE from AlertMessagesTbl WHERE MsgDate < ? "
		Dim retValue As Integer

		If Not DbConn Is Nothing Then
			If (DbConn.ConnectionString = "") Then
				DbConn = Nothing
			End If
		End If

		SyncLock MutxLockIt
			exceptionwarning = AllStr
			Try

				DbConn.Open()
				cmd = New OleDbCommand(AllStr, DbConn)

				' The single question mark in the SQL is filled by this one positional value.
				cmd.Parameters.Add("@P1", OleDbType.Date).Value = cutoffDate


				cmd.Connection = DbConn
				cmd.CommandTimeout = 30
				retValue = cmd.ExecuteNonQuery()
				DbConn.Close()
				Return retValue

			Catch ex As Exception

				g_exceptionmessage = "DeleteAlertMessage(AlertMessagesTbl): " & ex.Message.ToString
				If DbConn.State <> ConnectionState.Closed Then DbConn.Close()
				Return -1

			End Try

		End SyncLock
	End Function

#End Region

End Class
