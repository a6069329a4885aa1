Imports System.IO
Imports System.Threading
Imports EVRELIO.DataBase
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks
Imports Xunit

' The data jobs through AlertDBRemote, as the dispatcher and the remote clients call it, on both variants.
Public Class DataBaseTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own folder, named with a GUID in "N" form (32 hex digits, no
    ''' dashes), so no two tests share a database file; Dispose removes it with everything inside.
    ''' </summary>
    Private ReadOnly m_Folder As String = Path.Combine(Path.GetTempPath(), "db" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Set by Fresh to the path MakeDatabase returns; MissingDatabaseFileFailsTheLogIn deletes this
    ''' file to make the login fail.
    ''' </summary>
    Private m_File As String

    ''' <summary>
    ''' The database file is made before the AlertDBRemote is built, and the remote gets a new Queue
    ''' and an unsignalled ManualResetEvent of its own.
    ''' </summary>
    Private Function Fresh(type As DBFILETYPE) As AlertDBRemote
        m_File = MakeDatabase(m_Folder, type)
        Return New AlertDBRemote(New Queue, New ManualResetEvent(False))
    End Function

    ''' <summary>
    ''' The Exists check keeps Dispose quiet for a test that never made the folder, since
    ''' Directory.Delete throws on a missing directory.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Directory.Exists(m_Folder) Then Directory.Delete(m_Folder, True)
    End Sub

    ''' <summary>
    ''' The name feeds every text field, so "anna" gives FirstName "Fanna", which the rename test
    ''' reads back; group -1 sets no group, and any other value marks that one index of the Groups
    ''' byte array with 1.
    ''' </summary>
    Private Shared Function User(name As String, password As String, Optional group As Integer = -1) As USER_INFO
        Dim u As New USER_INFO With {.LogonName = name, .FirstName = "F" & name, .LastName = "L" & name, .Description = "",
            .Email_Address = name & "@localhost", .Text_Address = "", .AlternativeUser = "", .Popup_Send = True}
        Dim b() As Byte = Text.Encoding.UTF8.GetBytes(password)
        ' Only b.Length bytes are copied, so the rest of Password keeps what the array held; for
        ' "a2" the first ten bytes read a, 2 and eight zeros.
        Array.Copy(b, u.Password, b.Length)
        If group >= 0 Then u.Groups(group) = 1
        Return u
    End Function

    Private Shared Function Group(index As Integer, name As String) As GROUP_INFO
        ' The description is "the " plus the name, so group "dev" lists as "the dev" in the group
        ' test.
        Return New GROUP_INFO With {.Index = index, .Name = name, .Description = "the " & name}
    End Function

    ''' <summary>
    ''' Each theory runs twice, once per database variant, and each run builds its own database
    ''' through Fresh.
    ''' </summary>
    <Theory, InlineData(DBFILETYPE.ACCESSDATAFILE), InlineData(DBFILETYPE.SQLTYPE)>
    Public Sub LogInChecksNameAndPasswordAndReleaseFreesTheSlot(type As DBFILETYPE)
        Dim db As AlertDBRemote = Fresh(type)
        ' AddUser gives 1 for a new user; a second user of the same name gives -1.
        Assert.Equal(1, db.AddUser(User("ann", "secret")))
        Dim eve As USER_INFO = User("eve", "eve")
        ' With ChangePassword set, even the right password answers MustChangePassword and takes no
        ' slot.
        eve.ChangePassword = True
        Assert.Equal(1, db.AddUser(eve))

        ' A successful login returns a slot of zero or more into the Shared g_Remotes array; a
        ' failed one returns a RETURN_CODE.
        Dim slot As Integer = db.LoadDataBase("ann", "secret")
        Assert.True(slot >= 0)
        Assert.NotNull(AlertDBRemote.g_Remotes(slot))
        ' Only the password's case differs here, so passwords compare with case while names,
        ' below, do not.
        Assert.Equal(RETURN_CODE.InvalidPassword, db.LoadDataBase("ann", "secreT"))
        Assert.Equal(RETURN_CODE.InvalidUser, db.LoadDataBase("nobody", "secret"))
        Assert.Equal(RETURN_CODE.MustChangePassword, db.LoadDataBase("eve", "eve"))
        ' The built-in accounts need their own password, and an application may not pose as the monitor.
        Assert.Equal(RETURN_CODE.InvalidUser, db.LoadDataBase("Dispatch", "guess"))
        ' Neither built-in account logs in with a guessed password.
        Assert.Equal(RETURN_CODE.InvalidUser, db.LoadDataBase("SERVICEMONITOR", "guess"))
        Assert.Equal(RETURN_CODE.InvalidUser, db.LoadDataBase("APPLICATION", "SERVICEMONITOR"))
        ' The messenger and the user manager send the name upper-cased; names compare without case.
        Dim upper As Integer = db.LoadDataBase("ANN", "secret")
        ' The upper-cased login takes a slot of its own, so both slots are released.
        Assert.True(upper >= 0)
        db.ReleaseDataBase(upper)
        db.ReleaseDataBase(slot)
        ' Releasing clears the slot to Nothing in the shared array.
        Assert.Null(AlertDBRemote.g_Remotes(slot))
    End Sub

    <Theory, InlineData(DBFILETYPE.ACCESSDATAFILE), InlineData(DBFILETYPE.SQLTYPE)>
    Public Sub MissingDatabaseFileFailsTheLogIn(type As DBFILETYPE)
        Dim db As AlertDBRemote = Fresh(type)
        ' With the file gone, even the built-in account reports Failed rather than a name or
        ' password error.
        File.Delete(m_File)
        Assert.Equal(RETURN_CODE.Failed, db.LoadDataBase("Dispatch", "Dispatch"))
    End Sub

    <Theory, InlineData(DBFILETYPE.ACCESSDATAFILE), InlineData(DBFILETYPE.SQLTYPE)>
    Public Sub UsersAreAddedRenamedListedAndDeleted(type As DBFILETYPE)
        Dim db As AlertDBRemote = Fresh(type)
        Assert.Equal(1, db.AddUser(User("ann", "a")))
        Assert.Equal(1, db.AddUser(User("bob", "b")))
        ' The duplicate name is refused whatever the password.
        Assert.Equal(-1, db.AddUser(User("bob", "c")))
        Assert.Equal(1, db.AddGroup(Group(3, "ops")))

        Dim anna As USER_INFO = User("anna", "a2")
        anna.Email_Level = ALERT_LEVEL.WarnLevel
        ' ModUser finds the user by the old name and writes the whole new record, so "ann" is gone
        ' afterwards.
        Assert.Equal(1, db.ModUser("ann", anna))
        Assert.Null(db.GetUser("ann"))
        Dim got As USER_INFO = db.GetUser("anna")
        Assert.Equal("Fanna", got.FirstName)
        Assert.Equal(ALERT_LEVEL.WarnLevel, got.Email_Level)
        Assert.True(got.Popup_Send)
        ' The stored password comes back zero-padded: "a2" then eight zero bytes.
        Assert.Equal(New Byte() {Asc("a"), Asc("2"), 0, 0, 0, 0, 0, 0, 0, 0}, got.Password.Take(10).ToArray())

        Assert.Equal({"anna", "bob"}, db.GetAllUsers().Select(Function(u) u.LogonName))
        ' Users come first as "U-" names, then groups as "G-" names, the same prefixes the error
        ' maps' NotifyList uses.
        Assert.Equal({"U-anna", "U-bob", "G-ops"}, db.GetUserList().Cast(Of String)())
        Assert.Equal(1, db.DelUser("bob"))
        ' Deleting a user that is no longer there gives -1.
        Assert.Equal(-1, db.DelUser("bob"))
        Assert.Single(db.GetAllUsers())
    End Sub

    <Theory, InlineData(DBFILETYPE.ACCESSDATAFILE), InlineData(DBFILETYPE.SQLTYPE)>
    Public Sub GroupsHoldTheirMembersAndDeletingOneLeavesNoMemberBits(type As DBFILETYPE)
        Dim db As AlertDBRemote = Fresh(type)
        Assert.Equal(1, db.AddGroup(Group(3, "ops")))
        Assert.Equal(1, db.AddGroup(Group(4, "dev")))
        ' A group name is refused a second time even under a new index.
        Assert.Equal(-1, db.AddGroup(Group(5, "ops")))
        db.AddUser(User("ann", "a", 3))
        db.AddUser(User("bob", "b", 4))
        db.AddUser(User("cy", "c"))
        ' The Access variant allows a user row without Groups.
        If type = DBFILETYPE.ACCESSDATAFILE Then Process.Start("sqlite3", """" & m_File & """ ""UPDATE UsersTbl SET Groups = NULL WHERE Name = 'cy'""").WaitForExit()

        ' The group is found by its Index, 3, since its name changes from "ops" to "operations".
        Assert.Equal(1, db.ModGroup(New GROUP_INFO With {.Index = 3, .Name = "operations", .Description = "night shift"}))
        Assert.Equal("night shift", db.GetGroup("operations").Description)
        Assert.Equal({3, 4}, db.GetAllGroups().Select(Function(g) g.Index))
        Assert.Equal({"night shift", "the dev"}, db.GetAllGroups().Select(Function(g) g.Description))
        ' Members can be asked for by group names or, below, by a byte mask with one entry per
        ' group index.
        Assert.Equal({"ann"}, db.GetAllUsersInGroup({"operations"}).Cast(Of String)())
        ' A VB array declared with MAX_GROUP has MAX_GROUP + 1 entries, indexes 0 to MAX_GROUP.
        Dim mask(MAX_GROUP) As Byte
        mask(4) = 1
        Assert.Equal({"bob"}, db.GetAllUsersInGroup(mask).Cast(Of String)())

        ' Deleting a group clears its index in each member's Groups and leaves the other indexes
        ' alone.
        Assert.Equal(1, db.DelGroup("operations"))
        Assert.Equal(CByte(0), db.GetUser("ann").Groups(3))
        Assert.Equal(CByte(1), db.GetUser("bob").Groups(4))
        db.AddGroup(Group(3, "qa"))
        ' A new group on the freed index 3 finds no members, so the bits were cleared and not just
        ' the group row.
        Assert.Empty(db.GetAllUsersInGroup({"qa"}))
        Assert.Equal({"dev", "qa"}, db.GetAllGroups().Select(Function(g) g.Name).OrderBy(Function(n) n))
    End Sub

    <Theory, InlineData(DBFILETYPE.ACCESSDATAFILE), InlineData(DBFILETYPE.SQLTYPE)>
    Public Sub ErrorMapsAreKeptAndLookedUpByCategoryAndCode(type As DBFILETYPE)
        Dim db As AlertDBRemote = Fresh(type)
        ' NotifyList is a comma-separated list of "U-" users and "G-" groups.
        Assert.Equal(1, db.AddErrorsMap(New ERRORMAP_INFO With {.Name = "disk", .Description = "", .Category = 1, .ErrorCode = 5, .NotifyList = "U-ann,G-ops"}))
        Assert.Equal(1, db.AddErrorsMap(New ERRORMAP_INFO With {.Name = "net", .Description = "", .Category = 1, .ErrorCode = 7, .NotifyList = "U-bob"}))
        Assert.Equal(1, db.AddErrorsMap(New ERRORMAP_INFO With {.Name = "app", .Description = "", .Category = 2, .ErrorCode = 5, .NotifyList = "U-bob"}))

        Assert.Equal("U-ann,G-ops", db.GetErrorsMap("disk").NotifyList)
        Assert.Equal({"disk"}, db.LookupErrorMap(1, 5).Select(Function(m) m.Name))
        ' Error code 0 returns both category-1 maps, codes 5 and 7.
        Assert.Equal(2, db.LookupErrorMap(1, 0).Length)
        ' The map is found by its old name; afterwards it answers under the new name and code 9.
        Assert.Equal(1, db.ModErrorsMap("disk", New ERRORMAP_INFO With {.Name = "disks", .Description = "", .Category = 1, .ErrorCode = 9, .NotifyList = "U-ann"}))
        Assert.Equal({"disks"}, db.LookupErrorMap(1, 9).Select(Function(m) m.Name))
        Assert.Equal(1, db.DelErrorsMap("net"))
        Assert.Equal({"app", "disks"}, db.GetAllErrorsMaps().Select(Function(m) m.Name))
    End Sub

    <Theory, InlineData(DBFILETYPE.ACCESSDATAFILE), InlineData(DBFILETYPE.SQLTYPE)>
    Public Sub OptionRowsAreFoundByIndexOrTypeAndListedByCategory(type As DBFILETYPE)
        Dim db As AlertDBRemote = Fresh(type)
        ' The arguments are category, type, Parm1 and description: GetOption with an integer
        ' matches Parm1, so ("CategoryType", 2) finds "Net", while a string matches Type.
        Assert.Equal(1, db.AddOption(New OPTION_INFO("CategoryType", "Disk", "1", "")))
        Assert.Equal(1, db.AddOption(New OPTION_INFO("CategoryType", "Net", "2", "")))
        ' The same Parm1 in another category doesn't clash, as lookups stay inside a category.
        Assert.Equal(1, db.AddOption(New OPTION_INFO("ErrorType", "Fatal", "2", "")))

        Assert.Equal("Net", db.GetOption("CategoryType", 2).Type)
        Assert.Equal("1", db.GetOption("CategoryType", "Disk").Parm1)
        Assert.Equal(1, db.ModOption("CategoryType", "Net", New OPTION_INFO("CategoryType", "Network", "3", "lan")))
        Assert.Equal("lan", db.GetOption("CategoryType", 3).Description)
        Assert.Equal(1, db.DelOption("CategoryType", "Disk"))
        Assert.Equal({"Network"}, db.GetAllOptions("CategoryType").Select(Function(o) o.Type))
    End Sub

    <Theory, InlineData(DBFILETYPE.ACCESSDATAFILE), InlineData(DBFILETYPE.SQLTYPE)>
    Public Sub AlertMessagesAreStoredUpdatedDeletedAndCleanedUp(type As DBFILETYPE)
        Dim db As AlertDBRemote = Fresh(type)
        Dim hello As New ALERT_MSG With {.Sequence = 111, .ToName = "ann", .DataObj = "hello"}
        Dim old As New ALERT_MSG With {.Sequence = 222, .ToName = "ann", .DataObj = "old"}
        Dim forBob As New ALERT_MSG With {.Sequence = 333, .ToName = "bob", .DataObj = New String("b"c, 6000)}
        For Each m As ALERT_MSG In {hello, old, forBob}
            ' Only "old" is dated ten days back, so deleting from five days removes just that row.
            Dim day As Date = If(m Is old, Now.AddDays(-10), Now)
            Assert.Equal(1, db.AddAlertMessage(New ALERT_MESSAGE_DB With {.MSequence = m.Sequence.ToString, .Status = STATUS_DB.MSG_NEW,
                .MsgDate = day, .MsgRead = day, .MsgDeleted = day, .UserName = m.ToName, .Message = m}))
        Next

        Dim waiting() As ALERT_MESSAGE_DB = db.GetAlertMessages(STATUS_DB.MSG_NEW, "ann")
        ' Both of ann's new messages come back, in the order they were added.
        Assert.Equal({"hello", "old"}, waiting.Select(Function(w) CStr(CType(w.Message, ALERT_MSG).DataObj)))
        ' The message is matched with its user and moved from MSG_NEW to MSG_SENT.
        Assert.Equal(1, db.UpdateAlertMessage(hello, STATUS_DB.MSG_SENT, "ann"))
        Assert.Equal({"222"}, db.GetAlertMessages(STATUS_DB.MSG_NEW, "ann").Select(Function(w) w.MSequence))
        Assert.Single(db.GetAlertMessages(STATUS_DB.MSG_SENT, "ann"))

        Assert.Equal(1, db.DelAlertMessageFromDate(5))
        ' No matching row gives Nothing, not an empty array.
        Assert.Null(db.GetAlertMessages(STATUS_DB.MSG_NEW, "ann"))
        Assert.Single(db.GetAlertMessages(STATUS_DB.MSG_SENT, "ann"))
        ' The 6000-character body comes back whole.
        Assert.Equal(forBob.DataObj, CType(db.GetAlertMessages(STATUS_DB.MSG_NEW, "bob")(0).Message, ALERT_MSG).DataObj)
        ' MyOptions.Settings is shared, so this setting holds for whatever runs next in the
        ' process; with it off the row is removed and no status finds it.
        MyOptions.Settings.DatabaseFakeDelete = False
        Assert.Equal(1, db.DeleteAlertMessage(forBob, STATUS_DB.MSG_DELETED, "bob"))
        Assert.Null(db.GetAlertMessages(STATUS_DB.MSG_NEW, "bob"))
        Assert.Null(db.GetAlertMessages(STATUS_DB.MSG_DELETED, "bob"))
        ' With fake delete the row stays, marked deleted.
        MyOptions.Settings.DatabaseFakeDelete = True
        Assert.Equal(1, db.DeleteAlertMessage(hello, STATUS_DB.MSG_DELETED, "ann"))
        Assert.Single(db.GetAlertMessages(STATUS_DB.MSG_DELETED, "ann"))
    End Sub
End Class
