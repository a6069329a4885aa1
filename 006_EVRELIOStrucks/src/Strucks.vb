' Holds the alert service's settings and the shared message types that its parts exchange.
' MyOptions.Load creates a new MySettings and calls its load, which first sets defaults and then
' overrides them with attributes read from "<name>.XML". MySettings.save writes the same elements
' and attributes, so the two methods must stay in step. The Strucks module holds the option
' fields, the ALERT_MSG class with its header enums, the payload structures and records, and
' AlertMsgBinder, which limits which types a BinaryFormatter may create.
Imports System.Xml

Public Module MyOptions
    Public Settings As MySettings
    Public MyCurrentDirectory As String

    ''' <summary>
    ''' Each call replaces Settings with a new instance rather than refreshing the old one, so code
    ''' that kept the earlier reference keeps seeing the earlier values.
    ''' </summary>
    Public Sub Load(ByVal Name As String)
        Settings = New MySettings()
        Settings.load(Name)
    End Sub
End Module

''' <summary>
''' The file name is always the given name plus ".XML", so "Alert" reads and writes "Alert.XML".
''' Element and attribute names in save and load must match letter for letter, including "Remotting"
''' and "DatabaseCleanDays", which is the file's name for DatabaseCleanupDay.
''' </summary>
<Serializable()> _
Public Class MySettings
    Inherits SYSTEM_OPTIONS
    ''' <summary>
    ''' Creates or overwrites the file. With Nothing as the encoding, XmlTextWriter writes UTF-8.
    ''' FName is not set here, only by load.
    ''' </summary>
    Public Sub save(ByVal name As String)
        Dim writer As New XmlTextWriter(name + ".XML", Nothing)
        'use indentation for the xml output.
        writer.Formatting = Formatting.Indented
        ' The True argument adds standalone="yes" to the XML declaration.
        writer.WriteStartDocument(True)
        writer.WriteComment("Alert Service Configuration File")
        writer.WriteStartElement("Config")

        writer.WriteStartElement("General")
        writer.WriteAttributeString("EmailAccount", MasterEmailAccount)
        writer.WriteEndElement()

        writer.WriteStartElement("POP3")
        ' The Boolean is converted implicitly to "True" or "False", which is the text CBool in
        ' load reads back.
        writer.WriteAttributeString("POP3Secure", POP3Secure)
        writer.WriteAttributeString("POP3Username", POP3Username)
        writer.WriteAttributeString("POP3Password", POP3Password)
        writer.WriteAttributeString("POP3Server", POP3Server)
        writer.WriteAttributeString("POP3Port", POP3Port.ToString())
        writer.WriteEndElement()

        writer.WriteStartElement("SMTP")
        writer.WriteAttributeString("SMTPSecure", SMTPSecure)
        writer.WriteAttributeString("SMTPUsername", SMTPUsername)
        writer.WriteAttributeString("SMTPPassword", SMTPPassword)
        writer.WriteAttributeString("SMTPServer", SMTPServer)
        writer.WriteAttributeString("SMTPPort", SMTPPort.ToString())
        writer.WriteEndElement()

        writer.WriteStartElement("Socket")
        writer.WriteAttributeString("Port", ListenPort.ToString())
        writer.WriteEndElement()

        writer.WriteStartElement("Remotting")
        writer.WriteAttributeString("Port", RemotePort.ToString())
        writer.WriteAttributeString("MonitorPassword", MonitorPassword)
        writer.WriteEndElement()

        writer.WriteStartElement("Database")
        ' The enum is written as its number, so SQLDATAFILE becomes "1", and load turns "1" back
        ' into the enum with CInt and CType.
        writer.WriteAttributeString("DatabaseType", CInt(DatabaseType))
        writer.WriteAttributeString("DatabaseName", DatabaseName)
        writer.WriteAttributeString("DatabaseAddress", DatabaseAddress)
        writer.WriteAttributeString("DatabaseUsername", DatabaseUsername)
        writer.WriteAttributeString("DatabasePassword", DatabasePassword)
        writer.WriteAttributeString("DatabaseLog", DatabaseLog)
        writer.WriteAttributeString("DatabaseCleanDays", DatabaseCleanupDay)
        writer.WriteAttributeString("DatabaseFakeDelete", DatabaseFakeDelete)
        writer.WriteEndElement()

        ' Closes Config. WriteEndDocument then finishes the document.
        writer.WriteEndElement()
        writer.WriteEndDocument()
        ' Close flushes the buffered output. Without it the file can be left incomplete.
        writer.Close()
    End Sub
    ''' <summary>
    ''' Defaults are set first, and then each attribute found overrides one field. A missing file,
    ''' section or attribute leaves the default in place. Any exception is caught, so this method
    ''' never throws, and FName is set in every case.
    ''' </summary>
    Public Sub load(ByVal name As String)
        Dim node As XmlNode
        Dim Att As XmlNode

        MasterEmailAccount = ""
        POP3Secure = False
        POP3Username = ""
        POP3Password = ""
        POP3Server = "mail.xxx.com"
        POP3Port = 110
        SMTPSecure = False
        SMTPUsername = ""
        SMTPPassword = ""
        SMTPServer = "smtp.xxx.com"
        SMTPPort = 25
        ListenPort = 9007
        RemotePort = 9006
        MonitorPassword = ""
        DatabaseType = DBFILETYPE.ACCESSDATAFILE
        DatabaseName = "AlertDB.MDB"
        DatabaseAddress = ""
        DatabaseUsername = ""
        DatabasePassword = ""
        ' DatabaseLog, DatabaseCleanupDay and UseEmailInterface are not reset here. They keep the
        ' object's earlier values, which are False and 0 on a fresh instance such as the one
        ' MyOptions.Load creates.
        DatabaseFakeDelete = True

        Try
            Dim doc As New XmlDocument()
            ' With no resolver, DTDs and external entities named in the file are not fetched.
            doc.XmlResolver = Nothing
            doc.Load(name + ".XML")
            Dim root As XmlElement
            Dim nodelist As XmlNodeList

            root = doc.DocumentElement
            ' The XPath is absolute, so a root element other than Config matches nothing. If the
            ' file has several General elements, each loop pass assigns again and the last element
            ' wins.
            nodelist = root.SelectNodes("/Config/General")
            For Each node In nodelist
                Att = node.Attributes.GetNamedItem("EmailAccount")
                If (Not Att Is Nothing) Then
                    MasterEmailAccount = Att.InnerText
                End If
            Next
            nodelist = root.SelectNodes("/Config/POP3")
            For Each node In nodelist
                Att = node.Attributes.GetNamedItem("POP3Secure")
                If (Not Att Is Nothing) Then
                    ' CBool accepts "True" or "False" in any case, and numeric text. Any other
                    ' text throws and jumps to the Catch, so every later attribute and section is
                    ' skipped, while values already read stay set.
                    POP3Secure = CBool(Att.InnerText)
                End If
                Att = node.Attributes.GetNamedItem("POP3Username")
                If (Not Att Is Nothing) Then
                    POP3Username = Att.InnerText
                End If
                Att = node.Attributes.GetNamedItem("POP3Password")
                If (Not Att Is Nothing) Then
                    POP3Password = Att.InnerText
                End If
                Att = node.Attributes.GetNamedItem("POP3Server")
                If (Not Att Is Nothing) Then
                    POP3Server = Att.InnerText
                End If
                Att = node.Attributes.GetNamedItem("POP3Port")
                If (Not Att Is Nothing) Then
                    ' Text that is not a number makes CInt throw, which ends reading in the same
                    ' way as a bad Boolean.
                    POP3Port = CInt(Att.InnerText)
                End If
            Next
            nodelist = root.SelectNodes("/Config/SMTP")
            For Each node In nodelist
                Att = node.Attributes.GetNamedItem("SMTPSecure")
                If (Not Att Is Nothing) Then
                    SMTPSecure = CBool(Att.InnerText)
                End If
                Att = node.Attributes.GetNamedItem("SMTPUsername")
                If (Not Att Is Nothing) Then
                    SMTPUsername = Att.InnerText
                End If
                Att = node.Attributes.GetNamedItem("SMTPPassword")
                If (Not Att Is Nothing) Then
                    SMTPPassword = Att.InnerText
                End If
                Att = node.Attributes.GetNamedItem("SMTPServer")
                If (Not Att Is Nothing) Then
                    SMTPServer = Att.InnerText
                End If
                Att = node.Attributes.GetNamedItem("SMTPPort")
                If (Not Att Is Nothing) Then
                    SMTPPort = CInt(Att.InnerText)
                End If
            Next
            nodelist = root.SelectNodes("/Config/Socket")
            For Each node In nodelist
                Att = node.Attributes.GetNamedItem("Port")
                If (Not Att Is Nothing) Then
                    ' Socket and Remotting both use an attribute named "Port". Only the element
                    ' tells ListenPort apart from RemotePort, whose defaults are 9007 and 9006.
                    ListenPort = CInt(Att.InnerText)
                End If
            Next
            nodelist = root.SelectNodes("/Config/Remotting")
            For Each node In nodelist
                Att = node.Attributes.GetNamedItem("Port")
                If (Not Att Is Nothing) Then
                    RemotePort = CInt(Att.InnerText)
                End If
                Att = node.Attributes.GetNamedItem("MonitorPassword")
                If (Not Att Is Nothing) Then
                    MonitorPassword = Att.InnerText
                End If
            Next
            nodelist = root.SelectNodes("/Config/Database")
            For Each node In nodelist
                Att = node.Attributes.GetNamedItem("DatabaseType")
                If (Not Att Is Nothing) Then
                    ' CType does not check that the number names a DBFILETYPE member, so "7" is
                    ' stored as the value 7 with no name.
                    DatabaseType = CType(CInt(Att.InnerText), DBFILETYPE)
                End If
                Att = node.Attributes.GetNamedItem("DatabaseName")
                If (Not Att Is Nothing) Then
                    DatabaseName = Att.InnerText
                End If
                Att = node.Attributes.GetNamedItem("DatabaseAddress")
                If (Not Att Is Nothing) Then
                    DatabaseAddress = Att.InnerText
                End If
                Att = node.Attributes.GetNamedItem("DatabaseUsername")
                If (Not Att Is Nothing) Then
                    DatabaseUsername = Att.InnerText
                End If
                Att = node.Attributes.GetNamedItem("DatabasePassword")
                If (Not Att Is Nothing) Then
                    DatabasePassword = Att.InnerText
                End If
                Att = node.Attributes.GetNamedItem("DatabaseLog")
                If (Not Att Is Nothing) Then
                    DatabaseLog = CBool(Att.InnerText)
                End If
                Att = node.Attributes.GetNamedItem("DatabaseCleanDays")
                If (Not Att Is Nothing) Then
                    DatabaseCleanupDay = CInt(Att.InnerText)
                End If
                Att = node.Attributes.GetNamedItem("DatabaseFakeDelete")
                If (Not Att Is Nothing) Then
                    DatabaseFakeDelete = CBool(Att.InnerText)
                End If
            Next
        Catch e As Exception

        End Try
        ' FName records the name that was asked for, even when the file could not be read.
        FName = name

    End Sub
    ''' <summary>
    ''' NonSerialized keeps FName out of binary serialization, so a deserialized MySettings has
    ''' FName set to Nothing.
    ''' </summary>
    <NonSerialized()> _
    Public FName As String
End Class

''' <summary>
''' VB promotes module members, so these constants, enums and types can be used anywhere in the
''' project without the Strucks prefix.
''' </summary>
Public Module Strucks

#Region "General Constant"

    ''' <summary>
    ''' Serves as the upper bound of USER_INFO.Groups. VB bounds are the highest index, so that
    ''' array has 51 entries, numbered 0 to 50.
    ''' </summary>
    Public Const MAX_GROUP As Integer = 50

#End Region


#Region "Option Constants"
    ''' <summary>
    ''' A plain field container. Each field holds Nothing, False or 0 until MySettings.load assigns
    ''' it.
    ''' </summary>
    <Serializable()> _
    Public Class SYSTEM_OPTIONS
        ''' <summary>
        ''' save does not write this field and load does not read it.
        ''' </summary>
        Public UseEmailInterface As Boolean

        ' general email settings
        Public MasterEmailAccount As String

        'smtp/ssmtp settings
        Public SMTPUsername As String
        Public SMTPPassword As String
        Public SMTPSecure As Boolean
        Public SMTPServer As String
        Public SMTPPort As Integer

        'pop3/ss/pop3 settings
        Public POP3Username As String
        Public POP3Password As String
        Public POP3Secure As Boolean
        Public POP3Server As String
        Public POP3Port As Integer

        ' socket information
        Public ListenPort As Integer
        Public RemotePort As Integer
        ' password of the SERVICEMONITOR login over remoting; GetOptions does not hand it out
        Public MonitorPassword As String


        ' database information
        Public DatabaseType As DBFILETYPE
        Public DatabaseName As String
        Public DatabaseAddress As String
        Public DatabaseUsername As String
        Public DatabasePassword As String
        Public DatabaseLog As Boolean
        Public DatabaseCleanupDay As Integer
        Public DatabaseFakeDelete As Boolean

    End Class
#End Region

    ''' <summary>
    ''' The values are explicit and leave a gap at 2. A binary-serialized enum is stored as its
    ''' number, so renumbering would change the meaning of messages already serialized. No member is
    ''' 0, so an unset Src_ID has a value with no name.
    ''' </summary>
    <Serializable()> _
    Public Enum HDR_ID As Integer
        IS_EMAIL = 1
        IS_SOCKET = 3       ' socket service
        IS_DISPATCH = 4     ' dispatch
        IS_REMOTTING = 5
    End Enum

    ''' <summary>
    ''' TP_NONE is 0, the value an enum field of a new ALERT_MSG starts with, so an unset Msg_Type
    ''' reads as TP_NONE.
    ''' </summary>
    <Serializable()> _
    Public Enum HDR_TP As Integer
        MESSAGE_TP = 1
        SESSION_TP = 2
        TRACING_TP = 3
        OPTIONS_TP = 4
        TP_NONE = 0    ' unset type
        DBase = 5
    End Enum
    ''' <summary>
    ''' The numbers are not consecutive and must stay fixed for the same reason as HDR_ID. ACK_VAR
    ''' through DISCONNECT_VAR (5 to 8) match the STATUS_VAR members of the same names, and NONE (0)
    ''' is the unset value.
    ''' </summary>
    <Serializable()> _
    Public Enum HDR_VAR As Integer
        WRITETOLOG_VAR = 1
        ADD_VAR = 2
        MOD_VAR = 3
        DEL_VAR = 4
        ACK_VAR = 5
        NAK_VAR = 6
        CONNECT_VAR = 7
        DISCONNECT_VAR = 8
        FILEALERTMSG_VAR = 9      ' Should Only Be Edi Outbound and Inbound
        USERLIST_VAR = 10
        ALLUSERLIST_VAR = 11
        CHAT_VAR = 12
        SYSTEMALERTMSG_VAR = 14
        POPUPMSG_VAR = 16
        MESSAGE_SYNC_VAR = 17
        MESSAGE_UPDATE_STATUS_VAR = 18
        ON_VAR = 69
        OFF_VAR = 96
        NONE = 0    ' unset var
        ALERT = 19
        GETTING_IMMEDIATE_ATTENTION = 20
        KEEP_ALIVE = 21
        FORCED_DISCONNECT = 22
    End Enum


    ''' <summary>
    ''' ALERT_MSG is a class, so assigning one variable to another shares a single object. Copy is
    ''' the field-by-field alternative.
    ''' </summary>
    <Serializable()> _
    Public Class ALERT_MSG
        Public iTime As Date
        Public oTime As Date
        Public Dir As Byte              ' 1 = inbound, 2 = outbound
        Public Sequence As Long         ' unique number
        Public SecureID As Integer      ' secure id
        Public Src_ID As HDR_ID
        Public Src_1 As Integer          'Web Site
        Public Dest_ID As HDR_ID
        Public Dest_1 As Integer         ' Web Site
        Public Msg_Var As HDR_VAR       ' Var of the message
        Public Msg_Type As HDR_TP       ' Message is part of multi message
        Public OMsg_Var As HDR_VAR      ' Var of the original message
        Public OMsg_Type As HDR_TP      ' Original Message is part of multi message
        Public OSrc_ID As HDR_ID        'Original Source id
        Public OSrc_1 As Integer
        Public Ack_Req As ACK_CODE          ' Is this an Ack   /  Is Ack Replay ReqUired
        Public Parm1 As Integer         ' First Parm
        Public Parm2 As Integer         ' Second Parm
        Public Str1 As String           ' First Parm
        Public Str2 As String           ' Second Parm
        Public ToName As String         ' the persons name on whos behalf this was sent
        Public FromName As String       ' the persons name on whos behalf this was sent
        Public DataObj As Object

        ''' <summary>
        ''' Assigns each of the 23 fields from src to dst, so any field added to ALERT_MSG needs a
        ''' line here too. Reference fields such as DataObj are shared, not duplicated, so a change
        ''' to that object shows through both messages. dst must already exist. The method always
        ''' returns RETURN_CODE.OK, which is 0.
        ''' </summary>
        Public Shared Function Copy(ByRef src As ALERT_MSG, ByRef dst As ALERT_MSG) As Integer
            dst.iTime = src.iTime
            dst.oTime = src.oTime
            dst.Dir = src.Dir
            dst.Sequence = src.Sequence
            dst.SecureID = src.SecureID
            dst.Src_ID = src.Src_ID
            dst.Src_1 = src.Src_1
            dst.Dest_ID = src.Dest_ID
            dst.Dest_1 = src.Dest_1
            dst.Msg_Var = src.Msg_Var
            dst.Msg_Type = src.Msg_Type
            dst.OMsg_Var = src.OMsg_Var
            dst.OMsg_Type = src.OMsg_Type
            dst.OSrc_ID = src.OSrc_ID
            dst.OSrc_1 = src.OSrc_1
            dst.Ack_Req = src.Ack_Req
            dst.Parm1 = src.Parm1
            dst.Parm2 = src.Parm2
            dst.Str1 = src.Str1
            dst.Str2 = src.Str2
            dst.ToName = src.ToName
            dst.DataObj = src.DataObj
            dst.FromName = src.FromName
            Return RETURN_CODE.OK
        End Function
    End Class

    ''' <summary>
    ''' Set as the Binder of every BinaryFormatter that reads an ALERT_MSG or its DataObj from a
    ''' socket or a database: only the types of this library, plain values, strings, ArrayList and
    ''' arrays of these are read; any other type throws a SerializationException.
    ''' </summary>
    Public Class AlertMsgBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        ''' <summary>
        ''' Called by the formatter for each type name it finds in the stream. The method either
        ''' returns the Type to create or throws, and a throw stops the whole deserialization.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim asm As Reflection.Assembly = GetType(ALERT_MSG).Assembly
            ' Only the simple name is compared, so version, culture and key are ignored. Any
            ' version of this library resolves here, and any other assembly name is redirected to
            ' the assembly that defines String.
            If New Reflection.AssemblyName(assemblyName).Name <> asm.GetName().Name Then asm = GetType(String).Assembly
            ' Assembly.GetType returns Nothing when the name is not in the chosen assembly. e is
            ' then Nothing and the method throws.
            Dim t As Type = asm.GetType(typeName)
            Dim e As Type = t
            ' Strips every array level to reach the element type, so "System.String[][]" goes to
            ' String[] and then to String.
            While e IsNot Nothing AndAlso e.IsArray
                e = e.GetElementType()
            End While
            ' For example, "System.Int32[]" resolves to Int32[], and its element Int32 is
            ' primitive, so Int32[] is returned. "System.Collections.Hashtable" throws, because it
            ' is either not found or not in this list.
            If e IsNot Nothing AndAlso (e.Assembly Is GetType(ALERT_MSG).Assembly OrElse e.IsPrimitive OrElse e Is GetType(String) OrElse e Is GetType(Date) OrElse e Is GetType(Decimal) OrElse e Is GetType(Object) OrElse e Is GetType(ArrayList)) Then Return t
            Throw New System.Runtime.Serialization.SerializationException("Unexpected type in message: " & typeName)
        End Function
    End Class
#Region "Alert Message"
    ''' <summary>
    ''' A Structure is a value type, so assigning it copies every field. Stored in an Object such as
    ''' ALERT_MSG.DataObj it is boxed. Because it is defined in this library, AlertMsgBinder accepts
    ''' it.
    ''' </summary>
    <Serializable()> _
    Public Structure FILE_ALERT_MSG
        Public Status As STATUS_VAR          ' status of the message
        Public Ack_Req As Strucks.ACK_CODE
        Public FileNbr As Integer
        Public Category As CAT_CODE     ' what kind of error
        Public ErrorCode As ERROR_CODE  'e_Info, ' just info
        ' e_Warning, ' minor error
        ' e_Severe, ' major error
        Public FileName As String       ' 8.3 File Name
        Public StatusDate As Date       ' date of the error
        Public Str1 As String
        Public Str2 As String
        Public Msg As String            ' status MSG

    End Structure

    ''' <summary>
    ''' Sequence here is an Integer, while ALERT_MSG.Sequence is a Long.
    ''' </summary>
    <Serializable()> _
    Public Structure SYSTEM_ALERT_MSG
        Public Status As STATUS_VAR          ' status of the message
        Public Ack_Req As Strucks.ACK_CODE
        Public Sequence As Integer
        Public Category As CAT_CODE     ' what kind of error
        Public ErrorCode As ERROR_CODE  'e_Info, ' just info
        ' e_Warning, ' minor error
        ' e_Severe, ' major error
        Public ToUser As String        ' user to send message to
        Public Subject As String            'Subject of the Alert
        Public Msg As String            ' status MSG

    End Structure
#End Region

    ''' <summary>
    ''' The implicit values are 0, 1 and 2, so a new USER_INFO starts with Status set to Adding.
    ''' </summary>
    <Serializable()> _
    Public Enum MOD_LEVEL
        Adding
        Modifying
        Deleting
    End Enum
#Region "Errormap"
    <Serializable()> _
    Public Class ERRORMAP_INFO
        Public Name As String
        Public Description As String
        Public Category As Integer
        Public ErrorCode As Integer
        Public NotifyList As String
    End Class
#End Region

#Region "GroupInfo"
    <Serializable()> _
    Public Class GROUP_INFO
        Public Index As Integer
        Public Name As String
        Public Description As String
    End Class
#End Region

#Region "User"
    ''' <summary>
    ''' Each new instance allocates its own arrays. Password(10) has 11 bytes, numbered 0 to 10.
    ''' </summary>
    <Serializable()> _
    Public Class USER_INFO
        Public Status As MOD_LEVEL                   ' Status of the Record
        Public LogonName As String        ' USer Name
        Public Password(10) As Byte

        ' User information
        Public FirstName As String
        Public LastName As String

        Public Description As String

        ' groups to whcih it belogns
        Public Groups(MAX_GROUP) As Byte


        ' EMail Information
        Public Email_Send As Boolean
        Public Email_Address As String
        Public Email_Level As ALERT_LEVEL



#Region "Overspread"
        ''' <summary>
        ''' This array has 169 entries, numbered 0 to 168, and so do Text_Time and Popup_Time.
        ''' </summary>
        Public Email_Time(168) As Byte


        Public Text_Send As Boolean
        Public Text_Address As String
        Public Text_Level As ALERT_LEVEL
        Public Text_Time(168) As Byte

        Public Popup_Send As Boolean
        Public Popup_Address As String
        Public Popup_Level As ALERT_LEVEL
        Public Popup_Time(168) As Byte

#End Region

        ' options
        Public RequireResponce As Boolean
        Public IntervalTime As Integer
        Public MaxSend As Integer
        Public AlternativeUser As String
        Public ChangePassword As Boolean
    End Class
#End Region

#Region "Options"
    ''' <summary>
    ''' General is 0 and Application is 1.
    ''' </summary>
    <Serializable()> _
    Public Enum CAT_CODE
        General = 0
        Application
    End Enum
    ''' <summary>
    ''' OK is 0 and every failure is negative, so callers can test for success with the value 0 or
    ''' with a sign check.
    ''' </summary>
    <Serializable()> _
    Public Enum RETURN_CODE
        OK = 0
        Failed = -1
        InvalidUser = -2
        InvalidPassword = -3
        MustChangePassword = -4
        ERROR_NOT_SUPPORTED = -5    ' negative, so it can never be taken for a LoadDataBase index
    End Enum

    <Serializable()> _
    Public Class OPTION_INFO
        Public Category As String  ' LDAP,Standard,OutlookAgent
        Public Type As String         ' Which category for this setting
        Public Parm1 As String         ' value for this setting
        Public Description As String

        ''' <summary>
        ''' Declaring the four-argument constructor removes the implicit parameterless one. This
        ''' line keeps New() available.
        ''' </summary>
        Public Sub New()

        End Sub
        Public Sub New(ByVal Cat As String, ByVal ty As String, ByVal p1 As String, ByVal d1 As String)
            Category = Cat
            Type = ty
            Parm1 = p1
            Description = d1
        End Sub
    End Class

    ''' <summary>
    ''' NEWMSG is 0, the value a new FILE_ALERT_MSG or SYSTEM_ALERT_MSG starts with in Status.
    ''' </summary>
    <Serializable()> _
    Public Enum STATUS_VAR
        NEWMSG = 0
        MSG_VAR = 1
        ACK_VAR = 5
        NAK_VAR = 6
        CONNECT_VAR = 7
        DISCONNECT_VAR = 8
    End Enum

    <Serializable()> _
    Public Enum ACK_CODE
        NotRequired
        Required
        ErrorOnly
    End Enum

    ''' <summary>
    ''' ErrorLevel through TraceLevel are 0 to 3. INFORMATION is explicitly -1, below all of them.
    ''' An unset Email_Level, Text_Level or Popup_Level reads as ErrorLevel.
    ''' </summary>
    <Serializable()> _
    Public Enum ALERT_LEVEL
        ErrorLevel
        WarnLevel
        GeneralLevel
        TraceLevel
        INFORMATION = -1
    End Enum

    <Serializable()> _
    Public Enum ERROR_CODE
        e_Info = 0 ' just info
        e_Warning ' minor error
        e_Severe ' major error
    End Enum


    ''' <summary>
    ''' The values run from 0 to 3 and are stored in the XML as these numbers, so reordering the
    ''' members would change how existing files load. ACCESSDATAFILE (0) is the default that load
    ''' sets.
    ''' </summary>
    <Serializable()> _
    Public Enum DBFILETYPE
        ACCESSDATAFILE
        SQLDATAFILE
        SQLTYPE
        MSSQLTYPE
    End Enum

    <Serializable()> _
    Public Enum STATUS_DB
        MSG_NEW
        MSG_SENT
        MSG_READ
        MSG_RESPONDED
        MSG_DELETED
    End Enum


    ''' <summary>
    ''' Connected through UpdateApplication take 0 to 5 implicitly. The explicit 6, 7 and 8 continue
    ''' that sequence with no gap.
    ''' </summary>
    <Serializable()> _
    Public Enum USTATUS
        Connected
        Disconnected
        InvalidUser
        InvalidPassword
        RemoteNotEnabled
        UpdateApplication
        Changed = 6    ' states kept by the admin tree only
        ChangedAdd = 7
        IN_USE = 8
    End Enum
#End Region

#Region "Alert Message"
    <Serializable()> _
    Public Class UserSessionInfo
        Public Index As Integer
        Public Name As String
        Public From_ID As HDR_ID
        Public From_Index As Integer
        Public Status As USTATUS
        Public m_Sent As Integer
        Public m_Recv As Integer
    End Class


    ''' <summary>
    ''' MSequence is kept as text, while ALERT_MSG.Sequence is a Long.
    ''' </summary>
    <Serializable()> _
    Public Class ALERT_MESSAGE_DB
        Public MSequence As String         ' msg sequence in DB
        Public Status As STATUS_DB     ' status of the message  0=New / 1=Sent / 2=Read / 3=Response / 4=Deleted
        Public MsgDate As Date         ' date it was set / changed
        Public MsgRead As Date         ' the date the message was read
        Public MsgDeleted As Date        'Date the Message was deleted
        Public UserName As String       ' name of the user
        Public MessageIndex As Integer      'Index into the down loaded messages
        Public Message As Object

    End Class
#End Region

End Module
