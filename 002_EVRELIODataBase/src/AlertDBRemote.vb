Imports System.io
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Threading
Imports EVRELIO.Strucks

''' <summary>
''' Server-side gateway that remoting clients call. Each instance holds one database connection
''' object and forwards user, group, error-map, option and alert-message calls to the SQL or Access
''' backend. The shared slot table and dispatch queue connect every instance to one dispatcher.
''' Because it is a MarshalByRefObject, a remote caller works on this server instance through a
''' proxy, so its fields stay in the server process between calls.
''' </summary>
<Serializable()> Public Class AlertDBRemote : Inherits MarshalByRefObject : Implements IDisposable



    ''' <summary>
    ''' One slot per logged-in client session. The slot number is the index that LoadDataBase
    ''' returns and that the send, queue and release methods take as inx. A Nothing entry is a free
    ''' slot for RegisterRemoteUser to reuse. The array is Shared, so every instance sees the same
    ''' table.
    ''' </summary>
    Public Shared g_Remotes() As RemoteUser
    ''' <summary>
    ''' Guards slot allocation and release in g_Remotes, including growing the array. The
    ''' per-message methods below index the array without taking this lock.
    ''' </summary>
    Private Shared g_RemotesLock As New Object
    ''' <summary>
    ''' Signalled after each enqueue onto g_ToDispatchQue so the dispatcher wakes and drains the
    ''' queue. It is set together with the queue by the two-argument constructor.
    ''' </summary>
    Public Shared g_ToDispatchEvent As Threading.ManualResetEvent

    ''' <summary>
    ''' The single outbound channel to the dispatcher, shared by all instances. While it is Nothing,
    ''' WriteToLog, the Send... methods, TurnTracing, SetOptions and UpdateServerTable queue
    ''' nothing.
    ''' </summary>
    Public Shared g_ToDispatchQue As Queue = Nothing





    ''' <summary>
    ''' Typed as Object so it can hold either a DBRemoteSQL or a DBRemoteAccess. CheckDataBase
    ''' assigns it, and each data method picks its backend by testing the exact runtime type.
    ''' ConnectionString, Open, Close and Dispose are reached through late binding.
    ''' </summary>
    Public DbConn As Object

    ''' <summary>
    ''' Holds the last missing-file message from CheckDataBase for GetErrorMsg; no shown code resets
    ''' it.
    ''' </summary>
    Public g_exceptionmessage As String = ""

    ''' <summary>
    ''' Slot index of this session in g_Remotes, exposed through MyIndex and written into the
    ''' Dispose log line.
    ''' </summary>
    Public m_Index As Integer
    Private instance As MarshalByRefObject
    Private returnValue As Object

    Public exceptionwarning As String = ""

    ''' <summary>
    ''' Leaves the shared queue and event as they are, so this constructor relies on an earlier
    ''' two-argument construction having set them.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Overwrites the shared queue and event for every instance, not just this one.
    ''' </summary>
    Public Sub New(ByRef que As Queue, ByRef evt As Threading.ManualResetEvent)
        g_ToDispatchQue = que
        g_ToDispatchEvent = evt
    End Sub

    ''' <summary>
    ''' Connects lazily: when DbConn is Nothing, CheckDataBase creates it first. The two type tests
    ''' are exact (Is GetType), so a subclass of either backend matches neither branch and the
    ''' result stays Nothing.
    ''' </summary>
    Function GetAllUsers() As Strucks.USER_INFO()

        Dim mRet As Strucks.USER_INFO() = Nothing
        If DbConn Is Nothing Then CheckDataBase()

        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.GetAllUsers()
        End If

        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.GetAllUsers()
        End If
        Return mRet
    End Function

    ''' <summary>
    ''' Uses the same lazy connect and backend dispatch as GetAllUsers. Nothing comes back when no
    ''' backend matches, which DelUser and LoadDataBase treat as an unknown user.
    ''' </summary>
    Function GetUser(ByRef name As String) As Strucks.USER_INFO


        Dim mRet As Strucks.USER_INFO = Nothing

        If DbConn Is Nothing Then CheckDataBase()

        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.GetUser(name)
        End If

        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.GetUser(name)
        End If
        Return mRet
    End Function

    ''' <summary>
    ''' The dispatcher is told about the new user only when the backend did not return -1. If no
    ''' backend matched, mRet stays 0 and the notice is still sent.
    ''' </summary>
    Function AddUser(ByVal user As Strucks.USER_INFO) As Integer
        If DbConn Is Nothing Then CheckDataBase()
        Dim mRet As Integer
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.AddUser(user)
        End If

        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.AddUser(user)
        End If
        ' Sending ADD_VAR with the whole USER_INFO lets the dispatcher update its own copy of the
        ' user without rereading the database.
        If mRet <> -1 Then UpdateServerTable(user.LogonName, Strucks.HDR_VAR.ADD_VAR, user)
        Return mRet
    End Function

    ''' <summary>
    ''' OldName and the new record go to the backend together. The MOD_VAR notice is keyed on the
    ''' new LogonName and is sent whatever the backend returned.
    ''' </summary>
    Function ModUser(ByRef OldName As String, ByVal user As Strucks.USER_INFO) As Integer
        Dim mRet As Integer
        If DbConn Is Nothing Then CheckDataBase()
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.ModUser(OldName, user)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.ModUser(OldName, user)
        End If
        UpdateServerTable(user.LogonName, Strucks.HDR_VAR.MOD_VAR, user)
        Return mRet
    End Function


    ''' <summary>
    ''' Resolves the name to a full record first, because the record overload needs the USER_INFO
    ''' both for the backend delete and for the DEL_VAR notice. An unknown name gives -1 and sends
    ''' no notice.
    ''' </summary>
    Function DelUser(ByVal name As String) As Integer
        Dim user As Strucks.USER_INFO
        user = GetUser(name)
        If user Is Nothing Then Return -1
        Return DelUser(user)
    End Function

    ''' <summary>
    ''' The DEL_VAR notice goes out whatever mRet is, including when the backend reported nothing
    ''' deleted.
    ''' </summary>
    Function DelUser(ByVal user As Strucks.USER_INFO) As Integer
        Dim mRet As Integer
        If DbConn Is Nothing Then CheckDataBase()
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.DelUser(user)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.DelUser(user)
        End If

        UpdateServerTable(user.LogonName, Strucks.HDR_VAR.DEL_VAR, user)
        Return mRet
    End Function

    ''' <summary>
    ''' Starts with an empty list, so if neither backend type matches, the caller gets an empty
    ''' ArrayList rather than Nothing.
    ''' </summary>
    Function GetUserList() As Collections.ArrayList
        Dim mList As New Collections.ArrayList
        If DbConn Is Nothing Then CheckDataBase()
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mList = sa.GetUserList()
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mList = sa.GetUserList()
        End If
        Return mList
    End Function
    ''' <summary>
    ''' mRet has no initial value, so it is Nothing when no backend type matches.
    ''' </summary>
    Function GetAllGroups() As Strucks.GROUP_INFO()
        If DbConn Is Nothing Then CheckDataBase()
        Dim mRet As Strucks.GROUP_INFO()
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.GetAllGroups()
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.GetAllGroups()
        End If
        Return mRet
    End Function
    Function GetGroup(ByRef name As String) As Strucks.GROUP_INFO


        Dim mRet As Strucks.GROUP_INFO = Nothing

        If DbConn Is Nothing Then CheckDataBase()

        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.GetGroup(name)
        End If

        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.GetGroup(name)
        End If
        Return mRet
    End Function

    ''' <summary>
    ''' Unlike AddUser, this sends the ADD_VAR notice for a group regardless of the backend's return
    ''' value.
    ''' </summary>
    Function AddGroup(ByVal group As Strucks.GROUP_INFO) As Integer
        If DbConn Is Nothing Then CheckDataBase()
        Dim mRet As Integer
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.AddGroup(group)
        End If

        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.AddGroup(group)
        End If
        UpdateServerTable(group.Name, Strucks.HDR_VAR.ADD_VAR, group)
        Return mRet
    End Function
    Function ModGroup(ByVal group As Strucks.GROUP_INFO) As Integer

        If DbConn Is Nothing Then CheckDataBase()

        Dim mRet As Integer
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.ModGroup(group)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.ModGroup(group)
        End If
        UpdateServerTable(group.Name, Strucks.HDR_VAR.MOD_VAR, group)
        Return mRet
    End Function
    ''' <summary>
    ''' Same shape as DelUser(name): an unknown group name returns -1 and sends nothing.
    ''' </summary>
    Function DelGroup(ByVal name As String) As Integer
        Dim group As Strucks.GROUP_INFO

        group = GetGroup(name)
        If group Is Nothing Then Return -1
        Return DelGroup(group)
    End Function
    ''' <summary>
    ''' After the backend delete, the group is removed from users only when the backend reports a
    ''' result above zero. The DEL_VAR notice is sent either way.
    ''' </summary>
    Function DelGroup(ByVal group As Strucks.GROUP_INFO) As Integer
        Dim mRet As Integer

        If DbConn Is Nothing Then CheckDataBase()
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.DelGroup(group)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.DelGroup(group)
        End If
        ' Builds a mask of MAX_GROUP + 1 entries, all 255, then clears the deleted group's
        ' position. For example, with group.Index = 3 the mask is 255 everywhere except keep(3) =
        ' 0. group.Index must lie in 0..MAX_GROUP, or the assignment throws
        ' IndexOutOfRangeException.
        Dim keep() As Byte = Enumerable.Repeat(CByte(255), Strucks.MAX_GROUP + 1).ToArray()
        keep(group.Index) = 0
        If mRet > 0 Then RemoveGroupFromUsers(keep)
        UpdateServerTable(group.Name, Strucks.HDR_VAR.DEL_VAR, group)

        Return mRet
    End Function
    ''' <summary>
    ''' Two overloads select members either by group names or by a byte mask. Both return an empty
    ''' ArrayList when no backend matches.
    ''' </summary>
    Function GetAllUsersInGroup(ByRef names() As String) As Collections.ArrayList
        Dim mList As New Collections.ArrayList
        If DbConn Is Nothing Then CheckDataBase()
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mList = sa.GetAllUsersInGroup(names)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mList = sa.GetAllUsersInGroup(names)
        End If
        Return mList
    End Function

    Function GetAllUsersInGroup(ByRef Mask() As Byte) As Collections.ArrayList
        Dim mList As New Collections.ArrayList
        If DbConn Is Nothing Then CheckDataBase()
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mList = sa.GetAllUsersInGroup(Mask)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mList = sa.GetAllUsersInGroup(Mask)
        End If
        Return mList
    End Function

    ''' <summary>
    ''' The mask goes to the backend unchanged, and the backend does the per-user update. DelGroup
    ''' calls this with a 0 at the removed group's position.
    ''' </summary>
    Function RemoveGroupFromUsers(ByRef Mask() As Byte) As Integer
        Dim mRet As Integer
        If DbConn Is Nothing Then CheckDataBase()
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.RemoveGroupFromUsers(Mask)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.RemoveGroupFromUsers(Mask)
        End If
        Return mRet
    End Function

    ''' <summary>
    ''' Error maps are not mirrored to the dispatcher: none of the error-map methods call
    ''' UpdateServerTable.
    ''' </summary>
    Function GetAllErrorsMaps() As Strucks.ERRORMAP_INFO()
        Dim mRet As Strucks.ERRORMAP_INFO() = Nothing
        If DbConn Is Nothing Then CheckDataBase()
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.GetAllErrorsMaps()
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.GetAllErrorsMaps()
        End If
        Return mRet
    End Function

    Function GetErrorsMap(ByRef name As String) As Strucks.ERRORMAP_INFO
        Dim mRet As ERRORMAP_INFO = Nothing

        If DbConn Is Nothing Then CheckDataBase()

        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.GetErrorsMap(name)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.GetErrorsMap(name)
        End If
        Return mRet
    End Function
    ''' <summary>
    ''' Returns the backend's result unchanged, or 0 when no backend type matches.
    ''' </summary>
    Function AddErrorsMap(ByVal group As Strucks.ERRORMAP_INFO) As Integer
        If DbConn Is Nothing Then CheckDataBase()
        Dim mRet As Integer
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.AddErrorsMap(group)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.AddErrorsMap(group)
        End If
        Return mRet
    End Function
    ''' <summary>
    ''' Passes both the lookup name and the new record straight to the backend.
    ''' </summary>
    Function ModErrorsMap(ByVal name As String, ByVal group As Strucks.ERRORMAP_INFO) As Integer
        If DbConn Is Nothing Then CheckDataBase()
        Dim mRet As Integer
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.ModErrorsMap(name, group)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.ModErrorsMap(name, group)
        End If
        Return mRet
    End Function
    Function DelErrorsMap(ByVal name As String) As Integer
        Dim mRet As Integer

        If DbConn Is Nothing Then CheckDataBase()
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.DelErrorsMap(name)
        End If

        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.DelErrorsMap(name)
        End If
        Return mRet
    End Function

    ''' <summary>
    ''' Returns every map the backend finds for this category and code pair as an array, or Nothing
    ''' when no backend matches.
    ''' </summary>
    Function LookupErrorMap(ByVal category As Integer, ByVal errorCode As Integer) As ERRORMAP_INFO()
        If DbConn Is Nothing Then CheckDataBase()
        Dim mRet As ERRORMAP_INFO()
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.LookupErrorMap(category, errorCode)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.LookupErrorMap(category, errorCode)
        End If
        Return mRet
    End Function

    ''' <summary>
    ''' name is forwarded as given, and the backend decides how it filters the options.
    ''' </summary>
    Function GetAllOptions(ByVal name As String) As Strucks.OPTION_INFO()
        If DbConn Is Nothing Then CheckDataBase()
        Dim mRet As Strucks.OPTION_INFO()
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.GetAllOptions(name)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.GetAllOptions(name)
        End If
        Return mRet
    End Function

    ''' <summary>
    ''' Two GetOption overloads look up one option within a category, by numeric index or by name.
    ''' VB picks the overload from the static type of the second argument.
    ''' </summary>
    Function GetOption(ByRef Category As String, ByRef index As Integer) As OPTION_INFO
        Dim mRet As OPTION_INFO = Nothing

        If DbConn Is Nothing Then CheckDataBase()

        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.GetOption(Category, index)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.GetOption(Category, index)
        End If
        Return mRet
    End Function
    Function GetOption(ByRef Category As String, ByRef name As String) As Strucks.OPTION_INFO


        Dim mRet As Strucks.OPTION_INFO

        If DbConn Is Nothing Then CheckDataBase()

        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.GetOption(Category, name)
        End If

        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.GetOption(Category, name)
        End If
        Return mRet
    End Function
    Function AddOption(ByVal op As Strucks.OPTION_INFO) As Integer
        If DbConn Is Nothing Then CheckDataBase()
        Dim mRet As Integer
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.AddOption(op)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.AddOption(op)
        End If
        Return mRet
    End Function
    ''' <summary>
    ''' Category, OName and the new record are forwarded together. Like the other option methods,
    ''' this sends no UpdateServerTable notice.
    ''' </summary>
    Function ModOption(ByRef Category As String, ByRef OName As String, ByVal op As Strucks.OPTION_INFO) As Integer

        If DbConn Is Nothing Then CheckDataBase()
        Dim mRet As Integer
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.ModOption(Category, OName, op)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.ModOption(Category, OName, op)
        End If
        Return mRet
    End Function
    Function DelOption(ByVal Category As String, ByVal Name As String) As Integer
        Dim mRet As Integer

        If DbConn Is Nothing Then CheckDataBase()
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.DelOption(Category, Name)
        End If

        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.DelOption(Category, Name)
        End If
        Return mRet
    End Function

    ''' <summary>
    ''' Fills a new MySettings field by field from the shared MyOptions.Settings, so the returned
    ''' object is distinct from the live settings object. MonitorPassword is not among the copied
    ''' fields.
    ''' </summary>
    Function GetOptions() As MySettings
        Dim msets As New MySettings
        msets.ListenPort = MyOptions.Settings.ListenPort
        msets.RemotePort = MyOptions.Settings.RemotePort
        msets.DatabaseType = MyOptions.Settings.DatabaseType
        msets.DatabaseName = MyOptions.Settings.DatabaseName
        msets.DatabaseAddress = MyOptions.Settings.DatabaseAddress
        msets.DatabaseUsername = MyOptions.Settings.DatabaseUsername
        msets.DatabasePassword = MyOptions.Settings.DatabasePassword
        msets.DatabaseLog = MyOptions.Settings.DatabaseLog
        msets.DatabaseCleanupDay = MyOptions.Settings.DatabaseCleanupDay
        msets.DatabaseFakeDelete = MyOptions.Settings.DatabaseFakeDelete
        msets.MasterEmailAccount = MyOptions.Settings.MasterEmailAccount
        msets.UseEmailInterface = MyOptions.Settings.UseEmailInterface
        msets.SMTPUsername = MyOptions.Settings.SMTPUsername
        msets.SMTPPassword = MyOptions.Settings.SMTPPassword
        msets.SMTPSecure = MyOptions.Settings.SMTPSecure
        msets.SMTPServer = MyOptions.Settings.SMTPServer
        msets.SMTPPort = MyOptions.Settings.SMTPPort
        msets.POP3Username = MyOptions.Settings.POP3Username
        msets.POP3Password = MyOptions.Settings.POP3Password
        msets.POP3Secure = MyOptions.Settings.POP3Secure
        msets.POP3Server = MyOptions.Settings.POP3Server
        msets.POP3Port = MyOptions.Settings.POP3Port
        Return msets
    End Function

    ''' <summary>
    ''' Returns this instance's last missing-file message from CheckDataBase.
    ''' </summary>
    Public Function GetErrorMsg() As String
        Return g_exceptionmessage
    End Function

    ''' <summary>
    ''' Typed as Object; the setter converts the value to Integer, so a value that cannot convert
    ''' throws on assignment.
    ''' </summary>
    Property MyIndex() As Object
        Get
            Return m_Index
        End Get
        Set(ByVal Value As Object)
            m_Index = Value
        End Set
    End Property


    ''' <summary>
    ''' Sends DISCONNECT_VAR before clearing the slot, and both steps run under g_RemotesLock. This
    ''' means RegisterRemoteUser cannot hand out the same index in between. Out-of-range indexes and
    ''' already-free slots are ignored, so a second release of the same index does nothing.
    ''' </summary>
    Private Sub FreeRemoteUser(ByRef index As Integer)
        SyncLock g_RemotesLock
            If index > -1 AndAlso index < g_Remotes.Length Then
                If g_Remotes(index) IsNot Nothing Then
                    WriteDisconnectVar(index)

                    ' Clearing the entry makes this index available to the next
                    ' RegisterRemoteUser.
                    g_Remotes(index) = Nothing
                    WriteToLog(ALERT_LEVEL.TraceLevel, "DB FreeRemoteUser inx=" & index)
                End If
            End If
        End SyncLock

    End Sub

    ''' <summary>
    ''' Per-session flag that decides whether SendMessage queues anything for that slot. A negative
    ''' index reads False and a write to it is dropped. A non-negative index must name an occupied
    ''' slot.
    ''' </summary>
    Public Property WantAck(ByVal inx As Integer) As Boolean
        Get
            If (inx > -1) Then
                Return g_Remotes(inx).m_WantAck
            End If
            Return False
        End Get
        Set(ByVal Value As Boolean)
            If (inx > -1) Then
                g_Remotes(inx).m_WantAck = Value
            End If
        End Set
    End Property


    ''' <summary>
    ''' Delivers to the one session named by s.Dest_1, and only if that session exists and has
    ''' WantAck set; otherwise the message is dropped without notice.
    ''' </summary>
    Public Sub SendMessage(ByRef s As ALERT_MSG)
        If g_Remotes(s.Dest_1) IsNot Nothing Then ' Alert to specific user
            If g_Remotes(s.Dest_1).m_WantAck = True Then ' Alert to specific user


                ' The queued item is a new ALERT_MSG filled by ALERT_MSG.Copy, so the instance
                ' passed in is not the one the client dequeues.
                Dim news As New ALERT_MSG()
                ALERT_MSG.Copy(s, news)
                g_Remotes(news.Dest_1).Que.Enqueue(news)
                ' SentCnt counts messages queued toward this client.
                g_Remotes(news.Dest_1).SentCnt += 1

            End If
        End If
    End Sub

    ''' <summary>
    ''' Log lines travel through the dispatcher as WRITETOLOG_VAR messages, with the level in Parm1.
    ''' When no dispatch queue is set they are discarded.
    ''' </summary>
    Private Sub WriteToLog(ByVal er As ALERT_LEVEL, ByVal str As String)
        If g_ToDispatchQue IsNot Nothing Then
            Dim s As New ALERT_MSG
            s.Src_ID = HDR_ID.IS_REMOTTING
            s.Dest_ID = HDR_ID.IS_DISPATCH
            s.Msg_Type = HDR_TP.MESSAGE_TP
            s.Msg_Var = HDR_VAR.WRITETOLOG_VAR
            s.DataObj = str
            s.Parm1 = er
            ' Each message carries its creation time as text from Now.ToString, so the format
            ' follows the server's current culture.
            s.iTime = Now.ToString
            g_ToDispatchQue.Enqueue(s)
            g_ToDispatchEvent.Set()
        End If
    End Sub

    ''' <summary>
    ''' Forwards a client's system alert to the dispatcher, with Src_1 set to the sender's slot and
    ''' the ack requirement copied from the alert. RecvCnt counts messages received from that
    ''' client, so inx must name an occupied slot here.
    ''' </summary>
    Public Sub SendSystemAlertMsg(ByVal inx As Integer, ByVal msg As SYSTEM_ALERT_MSG)

        If g_ToDispatchQue IsNot Nothing Then
            Dim s As New ALERT_MSG
            s.Src_ID = HDR_ID.IS_REMOTTING
            s.Src_1 = inx
            s.Dest_ID = HDR_ID.IS_DISPATCH
            s.Dest_1 = 0    'Boardcast to all users
            s.Msg_Type = HDR_TP.MESSAGE_TP
            s.Msg_Var = HDR_VAR.SYSTEMALERTMSG_VAR
            s.Ack_Req = msg.Ack_Req
            s.DataObj = msg
            s.iTime = Now.ToString
            g_ToDispatchQue.Enqueue(s)
            g_ToDispatchEvent.Set()
            g_Remotes(inx).RecvCnt += 1

        End If
    End Sub

    ''' <summary>
    ''' Follows the same path as SendSystemAlertMsg, tagged FILEALERTMSG_VAR.
    ''' </summary>
    Public Sub SendFileAlertMsg(ByVal inx As Integer, ByVal msg As FILE_ALERT_MSG)

        If g_ToDispatchQue IsNot Nothing Then
            Dim s As New ALERT_MSG
            s.Src_ID = HDR_ID.IS_REMOTTING
            s.Src_1 = inx
            s.Dest_ID = HDR_ID.IS_DISPATCH
            s.Dest_1 = 0  'Boardcast to all users

            s.Msg_Type = HDR_TP.MESSAGE_TP
            s.Msg_Var = HDR_VAR.FILEALERTMSG_VAR

            s.DataObj = msg
            s.Ack_Req = msg.Ack_Req
            s.iTime = Now.ToString
            g_ToDispatchQue.Enqueue(s)
            g_ToDispatchEvent.Set()
            g_Remotes(inx).RecvCnt += 1

        End If
    End Sub


    ''' <summary>
    ''' Convenience overloads: both send with ACK_CODE.NotRequired, and the shorter one supplies
    ''' "POPUP-M" as the subject.
    ''' </summary>
    Public Sub SendPopupMsg(ByVal inx As Integer, ByVal user As String, ByVal subject As String, ByVal msg As String, ByVal Parm1 As Integer)
        SendPopupMsg(inx, user, subject, msg, ACK_CODE.NotRequired, Parm1)
    End Sub

    Public Sub SendPopupMsg(ByVal inx As Integer, ByVal user As String, ByVal msg As String, ByVal Parm1 As Integer)
        SendPopupMsg(inx, user, "POPUP-M", msg, ACK_CODE.NotRequired, Parm1)
    End Sub

    ''' <summary>
    ''' The target user travels in ToName, the body in DataObj and the subject in Str2. Unlike the
    ''' alert senders, the RecvCnt update is skipped when the slot is empty.
    ''' </summary>
    Public Sub SendPopupMsg(ByVal inx As Integer, ByVal user As String, ByVal subject As String, ByVal msg As String, ByVal AckReq As Integer, ByVal Parm1 As Integer)

        If g_ToDispatchQue IsNot Nothing Then
            Dim s As New ALERT_MSG
            s.Src_ID = HDR_ID.IS_REMOTTING
            s.Src_1 = inx
            s.Dest_ID = HDR_ID.IS_DISPATCH
            s.Dest_1 = 0  'Boardcast to all users
            s.Msg_Type = HDR_TP.MESSAGE_TP
            s.Msg_Var = HDR_VAR.POPUPMSG_VAR
            s.Ack_Req = CType(AckReq, ACK_CODE)
            s.ToName = user
            s.DataObj = msg
            s.Str2 = subject
            s.Parm1 = Parm1
            s.iTime = Now.ToString
            g_ToDispatchQue.Enqueue(s)
            g_ToDispatchEvent.Set()
            If g_Remotes(inx) IsNot Nothing Then g_Remotes(inx).RecvCnt += 1

        End If
    End Sub




    ''' <summary>
    ''' Set after the first Dispose, so repeated calls do nothing more.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The same cleanup runs whether disposing is True or False: DbConn is closed, disposed
        ' through late binding and then cleared.
        If Not Me.disposedValue Then
            WriteToLog(ALERT_LEVEL.INFORMATION, "DB IDispose inx=" & m_Index)

            If Not (DbConn Is Nothing) Then
                DbConn.Close()
                DbConn.Dispose()
                DbConn = Nothing
            End If


        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    ''' <summary>
    ''' Claims a session slot under g_RemotesLock. It creates the array on first use, otherwise
    ''' reuses the lowest Nothing entry, and grows the array by one only when no entry is free. Each
    ''' new slot gets its own Queue.Synchronized queue, which serialises individual Enqueue and
    ''' Dequeue calls between the server side and the polling client.
    ''' </summary>
    Public Function RegisterRemoteUser(ByRef user As String, ByRef pass As String) As Integer
        Dim mindex As Integer = -1
        SyncLock g_RemotesLock
            If g_Remotes Is Nothing Then
                ReDim g_Remotes(0)
                mindex = 0
                g_Remotes(mindex) = New RemoteUser
                g_Remotes(mindex).Que = Queue.Synchronized(New Queue)
                WriteToLog(ALERT_LEVEL.TraceLevel, "DB Allocate AllocateRemoteUser inx=" & mindex)

            Else
                For mindex = 0 To g_Remotes.Length - 1
                    If g_Remotes(mindex) Is Nothing Then
                        g_Remotes(mindex) = New RemoteUser
                        g_Remotes(mindex).Que = Queue.Synchronized(New Queue)
                        WriteToLog(ALERT_LEVEL.TraceLevel, "DB Reuse AllocateRemoteUser inx=" & mindex)

                        Exit For
                    End If
                Next
                ' After a loop that finds no free slot, the For counter ends at Length. For
                ' example, with 3 occupied slots mindex ends at 3, ReDim Preserve g_Remotes(3)
                ' makes 4 entries, and slot 3 is used. Had slot 1 been free, Exit For would leave
                ' mindex = 1.
                If mindex = g_Remotes.Length Then
                    ReDim Preserve g_Remotes(mindex)
                    g_Remotes(mindex) = New RemoteUser
                    g_Remotes(mindex).Que = Queue.Synchronized(New Queue)
                    WriteToLog(ALERT_LEVEL.TraceLevel, "DB Expand AllocateRemoteUser inx=" & mindex)

                End If
            End If
        End SyncLock
        Return mindex

    End Function

    ''' <summary>
    ''' Callers may pass LoadDataBase's return value straight in. The failure codes are screened out
    ''' first so they are never used as array indexes, and an empty slot counts as 0. Any other inx
    ''' must lie within g_Remotes.
    ''' </summary>
    Public Function GetQueCount(ByVal inx As Integer) As Integer
        If (inx = RETURN_CODE.Failed) Then Return 0
        If (inx = RETURN_CODE.InvalidUser) Then Return 0
        If (inx = RETURN_CODE.InvalidPassword) Then Return 0
        If (inx = RETURN_CODE.MustChangePassword) Then Return 0
        If g_Remotes(inx) Is Nothing Then Return 0
        Return g_Remotes(inx).Que.Count
    End Function
    ''' <summary>
    ''' Dequeue throws InvalidOperationException on an empty queue, so call GetQueCount first and
    ''' take at most that many items.
    ''' </summary>
    Public Function GetQueItem(ByVal inx As Integer) As Object
        Return g_Remotes(inx).Que.Dequeue
    End Function

    ''' <summary>
    ''' Announces a new session to the dispatcher, with the connection index in Src_1 and the
    ''' password in DataObj. It expects g_ToDispatchQue to be set.
    ''' </summary>
    Private Sub WriteConnectVar(ByVal user As String, ByVal pass As String, ByRef index As Integer)
        Dim s As New ALERT_MSG
        s.Dest_ID = HDR_ID.IS_DISPATCH
        s.Src_ID = HDR_ID.IS_REMOTTING
        s.Msg_Type = HDR_TP.SESSION_TP
        s.Msg_Var = HDR_VAR.CONNECT_VAR
        s.Src_1 = index 'Connection Index
        s.ToName = user
        s.DataObj = pass
        s.iTime = Now.ToString
        g_ToDispatchQue.Enqueue(s)
        g_ToDispatchEvent.Set()
    End Sub

    Private Sub WriteDisconnectVar(ByRef index As Integer)
        Dim s As New ALERT_MSG
        s.Dest_ID = HDR_ID.IS_DISPATCH
        s.Src_ID = HDR_ID.IS_REMOTTING
        s.Msg_Type = HDR_TP.SESSION_TP
        s.Msg_Var = HDR_VAR.DISCONNECT_VAR
        s.Src_1 = index
        s.iTime = Now.ToString
        g_ToDispatchQue.Enqueue(s)
        g_ToDispatchEvent.Set()
    End Sub

    ''' <summary>
    ''' mode becomes the Msg_Var of a TRACING_TP message, so the dispatcher decides which tracing
    ''' change happens.
    ''' </summary>
    Public Sub TurnTracing(ByVal mode As HDR_VAR)
        If g_ToDispatchQue IsNot Nothing Then
            Dim s As New ALERT_MSG
            s.Src_ID = HDR_ID.IS_REMOTTING
            s.Dest_ID = HDR_ID.IS_DISPATCH
            s.Msg_Type = HDR_TP.TRACING_TP
            s.Msg_Var = mode
            s.iTime = Now.ToString
            g_ToDispatchQue.Enqueue(s)
            g_ToDispatchEvent.Set()
        End If
    End Sub

    ''' <summary>
    ''' Reserves a slot before validating, so the index can go into the CONNECT_VAR message; each
    ''' refusal path hands the slot back. On success the slot index itself is returned as a
    ''' RETURN_CODE, which is why GetQueCount screens out the failure codes.
    ''' </summary>
    Public Function LoadDataBase(ByVal uname As String, ByVal upass As String) As RETURN_CODE
        Dim index As Integer
        index = RegisterRemoteUser(uname, upass)
        ' CheckDataBase runs on every login, so a new backend object replaces DbConn each time the
        ' check passes.
        If CheckDataBase() = RETURN_CODE.OK Then

            ' The built-in accounts need their own password: "Dispatch" for the dispatcher, the
            ' MonitorPassword setting (empty by default) for the service monitor. An application
            ' may not name its session SERVICEMONITOR. Anything else is checked as a user's login.
            If (uname = "Dispatch") AndAlso (upass = "Dispatch") Then
                WriteConnectVar(uname, upass, index)
                Return index
            End If
            ' For an APPLICATION login, a non-empty upass is taken as the session name. The two
            ' values are swapped in the connect message, so ToName gets upass and DataObj gets
            ' "APPLICATION".
            If (uname = "APPLICATION") AndAlso (upass <> "SERVICEMONITOR") Then
                ' '' For automatic test (test appliance)
                If (upass = "") Then
                    WriteConnectVar(uname, upass, index)
                Else
                    WriteConnectVar(upass, uname, index)
                End If

                Return index
            End If
            If (uname = "SERVICEMONITOR") AndAlso (upass = MyOptions.Settings.MonitorPassword) Then
                WriteConnectVar(uname, upass, index)
                Return index
            End If


            Dim user As USER_INFO
            ' An unknown user name refuses the login with InvalidUser.
            user = GetUser(uname)
            If user Is Nothing Then
                Return FreeFailedLogin(index, RETURN_CODE.InvalidUser)
            End If
            ' The UTF-8 bytes of upass are resized to exactly 10 and compared byte by byte with
            ' the stored Password. For example, "abc" gives 3 bytes followed by seven zero bytes.
            ' A password longer than 10 bytes is compared on its first 10 bytes only.
            ' user.Password must have at least 10 entries.
            Dim b() As Byte
            b = System.Text.Encoding.UTF8.GetBytes(upass)
            ReDim Preserve b(9)
            For i = 0 To 9
                If (b(i) <> user.Password(i)) Then Return FreeFailedLogin(index, RETURN_CODE.InvalidPassword)
            Next

            ' With ChangePassword set, a login whose password equals the user name, ignoring case,
            ' is refused with MustChangePassword. Any other matching password is accepted.
            If (user.ChangePassword = True) Then
                If (upass.ToUpper = uname.ToUpper) Then
                    Return FreeFailedLogin(index, RETURN_CODE.MustChangePassword)
                Else
                    WriteConnectVar(uname, upass, index)
                    Return index
                End If
            Else
                WriteConnectVar(uname, upass, index)
                Return index
            End If

        Else
            Return FreeFailedLogin(index, RETURN_CODE.Failed)
        End If
    End Function

    ' A refused login gives its slot back; it was never announced to the dispatcher.
    Private Function FreeFailedLogin(ByVal index As Integer, ByVal rc As RETURN_CODE) As RETURN_CODE
        SyncLock g_RemotesLock
            g_Remotes(index) = Nothing
        End SyncLock
        Return rc
    End Function

    ''' <summary>
    ''' Works out which kind of database the configured name points to and checks that against the
    ''' configured DatabaseType. It then builds the matching backend object with its connection
    ''' string and proves the connection by opening and closing it once, leaving DbConn assigned but
    ''' closed. Any exception is logged and reported as Failed.
    ''' </summary>
    Public Function CheckDataBase() As RETURN_CODE
        Dim dt As DBFILETYPE = DBFILETYPE.SQLTYPE
        Dim file As String = MyOptions.Settings.DatabaseName
        Try
            Dim str As String
            Dim str2 As String
            Dim arr() As String
            ' A name with no colon is treated as relative and placed under MyCurrentDirectory. For
            ' example, "alerts.mdb" becomes MyCurrentDirectory\alerts.mdb, while
            ' "C:\data\alerts.mdb" splits into two parts and is used as given.
            arr = MyOptions.Settings.DatabaseName.Split(":")
            If arr.Length <= 1 Then file = MyOptions.MyCurrentDirectory & "\" & MyOptions.Settings.DatabaseName

            ' The text after the last dot picks the type: "MDF" means an attachable SQL data file
            ' and "MDB" an Access file. Anything else, including a bare catalog name with no dot,
            ' stays SQLTYPE.
            arr = file.Split(".")
            If arr.Length > 1 Then
                If arr(arr.Length - 1).ToUpper = "MDF" Then
                    dt = DBFILETYPE.SQLDATAFILE
                End If
                If arr(arr.Length - 1).ToUpper = "MDB" Then
                    dt = DBFILETYPE.ACCESSDATAFILE
                End If
            End If

            ' A type mismatch returns Failed before DbConn is assigned, so DbConn keeps whatever
            ' value it had before.
            If dt <> MyOptions.Settings.DatabaseType Then
                WriteToLog(ALERT_LEVEL.ErrorLevel, "  LoadDataBase Exception: Wrong Database Type defined")
                str = String.Format("Database Type is {0} and {1} defined", dt.ToString, MyOptions.Settings.DatabaseType.ToString)
                WriteToLog(ALERT_LEVEL.ErrorLevel, str)
                Return RETURN_CODE.Failed
            Else
                Select Case MyOptions.Settings.DatabaseType
                    Case DBFILETYPE.SQLTYPE
                        ' For a server catalog, DatabaseName is used directly as the catalog name.
                        str2 = String.Format(";persist security info=False;initial catalog={0}", MyOptions.Settings.DatabaseName)
                        DbConn = New DBRemoteSQL
                        DbConn.ConnectionString = String.Format("integrated security=SSPI;data source={0}{1}", MyOptions.Settings.DatabaseAddress, str2)
                    Case DBFILETYPE.SQLDATAFILE
                        Dim f = New FileInfo(file)
                        ' Both file-based types require the file to exist before a connection
                        ' string is built. The missing path is stored in g_exceptionmessage for
                        ' GetErrorMsg.
                        If Not f.Exists Then
                            g_exceptionmessage = "DB File " & file & "Does not Exist"
                            WriteToLog(ALERT_LEVEL.ErrorLevel, g_exceptionmessage)
                            Return RETURN_CODE.Failed
                        End If
                        ' An .mdf file is attached through a SQL Server user instance on
                        ' DatabaseAddress.
                        str2 = String.Format(";User Instance=True;AttachDbFilename={0}", file)
                        DbConn = New DBRemoteSQL
                        DbConn.ConnectionString = String.Format("integrated security=SSPI;data source={0}{1}", MyOptions.Settings.DatabaseAddress, str2)

                    Case DBFILETYPE.ACCESSDATAFILE
                        Dim f = New FileInfo(file)
                        If Not f.Exists Then
                            g_exceptionmessage = "DB File " & file & "Does not Exist"
                            WriteToLog(ALERT_LEVEL.ErrorLevel, g_exceptionmessage)
                            Return RETURN_CODE.Failed
                        End If
                        DbConn = New DBRemoteAccess
                        DbConn.ConnectionString = String.Format("Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0}", file)
                End Select
                ' Explicit credentials are appended to the base string only when a user name is
                ' configured. A password with no user name is not added.
                If MyOptions.Settings.DatabaseUsername <> "" Then
                    str = String.Format("{0};User ID = {1}", DbConn.ConnectionString, MyOptions.Settings.DatabaseUsername)
                    If MyOptions.Settings.DatabasePassword <> "" Then str = String.Format("{0};password ={1}", str, MyOptions.Settings.DatabasePassword)
                    DbConn.ConnectionString = str
                End If

                Dim logConn As String = DbConn.ConnectionString
                ' Masks the password before the connection string is written to the log.
                If MyOptions.Settings.DatabasePassword <> "" Then logConn = logConn.Replace(MyOptions.Settings.DatabasePassword, "****")
                WriteToLog(ALERT_LEVEL.INFORMATION, "  Data Base Connection = " & logConn)
                DbConn.Open()
                DbConn.Close()
                Return RETURN_CODE.OK
            End If
        Catch ex As Exception
            WriteToLog(ALERT_LEVEL.ErrorLevel, "  LoadDataBase Exception: " + ex.Message.ToString)
            Return RETURN_CODE.Failed
        End Try
    End Function


    ''' <summary>
    ''' Releases the session slot and announces the disconnect. It does not touch DbConn, which
    ''' Dispose handles.
    ''' </summary>
    Public Sub ReleaseDataBase(ByVal inx As Integer)
        FreeRemoteUser(inx)
    End Sub

    ''' <summary>
    ''' Queues the new options for the dispatcher rather than applying them here. Returns False when
    ''' the message was queued and True when there is no dispatch queue.
    ''' </summary>
    Public Function SetOptions(ByRef opt As Strucks.SYSTEM_OPTIONS) As Boolean
        Dim s As New Strucks.ALERT_MSG
        If g_ToDispatchQue IsNot Nothing Then
            s.Src_ID = HDR_ID.IS_REMOTTING
            s.Dest_ID = HDR_ID.IS_DISPATCH
            s.Msg_Type = HDR_TP.OPTIONS_TP
            s.Msg_Var = HDR_VAR.MOD_VAR
            s.DataObj = opt
            s.iTime = Now.ToString
            g_ToDispatchQue.Enqueue(s)
            g_ToDispatchEvent.Set()
            Return False
        End If
        Return True
    End Function


    Function GetAllAlertMessages(ByVal name As String) As ALERT_MESSAGE_DB()

    End Function

    ''' <summary>
    ''' Status and name are forwarded to the backend to select the stored alert messages.
    ''' </summary>
    Function GetAlertMessages(ByRef Status As Strucks.STATUS_DB, ByRef name As String) As Strucks.ALERT_MESSAGE_DB()

        Dim mRet As Strucks.ALERT_MESSAGE_DB() = Nothing
        If DbConn Is Nothing Then CheckDataBase()

        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.GetAlertMessages(Status, name)
        End If

        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.GetAlertMessages(Status, name)
        End If
        Return mRet
    End Function

    Function AddAlertMessage(ByVal op As Strucks.ALERT_MESSAGE_DB) As Integer
        If DbConn Is Nothing Then CheckDataBase()
        Dim mRet As Integer
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)

            mRet = sa.AddAlertMessage(op)
        End If

        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)

            mRet = sa.AddAlertMessage(op)
        End If
        Return mRet
    End Function

    ''' <summary>
    ''' Forwards the message, its new State and the name to the backend and returns the backend's
    ''' result, or 0 when no backend matches.
    ''' </summary>
    Function UpdateAlertMessage(ByVal msg As ALERT_MSG, ByVal State As Strucks.STATUS_DB, ByVal Name As String) As Integer

        If DbConn Is Nothing Then CheckDataBase()

        Dim mRet As Integer
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)

            mRet = sa.UpdateAlertMessage(msg, State, Name)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)

            mRet = sa.UpdateAlertMessage(msg, State, Name)
        End If
        Return mRet
    End Function


    ''' <summary>
    ''' With DatabaseFakeDelete set, the record is kept and updated with State instead of being
    ''' removed, so the State the caller passes is what the kept record ends up with.
    ''' </summary>
    Function DeleteAlertMessage(ByVal msg As ALERT_MSG, ByVal State As Strucks.STATUS_DB, ByVal Name As String) As Integer


        If DbConn Is Nothing Then CheckDataBase()
        Dim mRet As Integer
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            If MyOptions.Settings.DatabaseFakeDelete = True Then
                mRet = sa.UpdateAlertMessage(msg, State, Name)
            Else
                mRet = sa.DeleteAlertMessage(msg, State, Name)
            End If

        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            If MyOptions.Settings.DatabaseFakeDelete = True Then
                mRet = sa.UpdateAlertMessage(msg, State, Name)
            Else
                mRet = sa.DeleteAlertMessage(msg, State, Name)
            End If

        End If
        Return mRet
    End Function
    ''' <summary>
    ''' DayCnt is passed unchanged to the backend, which does the date-based removal.
    ''' </summary>
    Function DelAlertMessageFromDate(ByRef DayCnt As Integer) As Integer


        If DbConn Is Nothing Then CheckDataBase()
        Dim mRet As Integer
        If DbConn.GetType Is GetType(DBRemoteSQL) Then
            Dim sa As DBRemoteSQL = CType(DbConn, DBRemoteSQL)
            mRet = sa.DelAlertMessageFromDate(DayCnt)
        End If
        If DbConn.GetType Is GetType(DBRemoteAccess) Then
            Dim sa As DBRemoteAccess = CType(DbConn, DBRemoteAccess)
            mRet = sa.DelAlertMessageFromDate(DayCnt)
        End If
        Return mRet
    End Function

    ''' <summary>
    ''' Tells the dispatcher that a user or group record changed. The shown callers pass ADD_VAR,
    ''' MOD_VAR or DEL_VAR as var, with FromName carrying the record name and DataObj the record. It
    ''' uses the same return convention as SetOptions.
    ''' </summary>
    Public Function UpdateServerTable(ByRef name As String, ByRef var As HDR_VAR, ByRef obj As Object) As Boolean
        Dim s As New ALERT_MSG
        If g_ToDispatchQue IsNot Nothing Then
            s.Src_ID = HDR_ID.IS_REMOTTING
            s.Dest_ID = HDR_ID.IS_DISPATCH
            s.Msg_Type = HDR_TP.SESSION_TP
            s.Msg_Var = var
            s.DataObj = obj
            s.FromName = name
            s.iTime = Now.ToString
            g_ToDispatchQue.Enqueue(s)
            g_ToDispatchEvent.Set()
            Return False
        End If
        Return True
    End Function



End Class
