Imports System.Threading
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks
Imports EVRELIO.DataBase


Public Class DispatchThreadClass

    Public Shared g_Users() As UserSessionInfo ' List of Users the are active on the system
    Private c_Version As String = "0.0.1.1"

    Private m_Run As Boolean
    Private m_Thread As System.Threading.Thread
    Public InMsgQue As Queue  'Same que used to dispatch message to the Workers or Monitors or ???
    Public OutMsgQue As Queue  'Que used to add msgs to be written to the log file

    Public Event MsgEvent()

    Public m_ReadDataEvent As New ManualResetEvent(False)
    Public m_Done As New ManualResetEvent(False)
    Public m_Start As New ManualResetEvent(False)

    Private PendingAlertMsg As New ArrayList
    Private RemoteDB As AlertDBRemote
    Private DBMsgQue As Queue

    'Dispatch Thread Managers
    Private RemoteMethodThread As RemottingThreadClass
    Private EmailMethodThread As EmailNotifyThreadClass
    Private ListenMethodThread As ListenThreadClass
    Private HouseCleaningThread As HouseCleaningClass


    'Running System Value
    Private m_Tracing As HDR_VAR

    Public Sub New(ByRef name As String)

        MyOptions.Load(name)
        MyOptions.MyCurrentDirectory = My.Application.Info.DirectoryPath

        Try
            'add some error Handling here
            m_Thread = New Threading.Thread(AddressOf NotifyThr)
            m_Thread.Start()

        Catch ex As Exception
            WriteToLog(ALERT_LEVEL.ErrorLevel, ex.ToString)
        End Try
        m_Start.WaitOne()
        WriteToLog(ALERT_LEVEL.INFORMATION, "Dispatch Started all Threads")
    End Sub
    'Writes a message to the Log File
    Private Sub WriteToLog(ByVal errorlevel As ALERT_LEVEL, ByVal str As String)
        Dim cmd As New ALERT_MSG

        If m_Run = False Then
            cmd.Src_ID = HDR_ID.IS_DISPATCH
            cmd.Dest_ID = HDR_ID.IS_DISPATCH
            cmd.Msg_Type = HDR_TP.MESSAGE_TP
            cmd.Msg_Var = HDR_VAR.WRITETOLOG_VAR
            cmd.Parm1 = errorlevel
            cmd.DataObj = str

            BroadcastToServiceMonitor(cmd)

            OutMsgQue.Enqueue(cmd)
            RaiseEvent MsgEvent()
        End If
    End Sub

    'Broadcast a Message to all Service Monitor Clients I want to switch to a different module to handle this so that we send directly to own module
    'if cliet still want to be a ServiceMonitor client
    Public Sub BroadcastToServiceMonitor(ByVal data As ALERT_MSG)
        Try
            Dim i As Integer

            If g_Users Is Nothing Then Exit Sub
            Dim toMonitor As New ALERT_MSG
            ALERT_MSG.Copy(data, toMonitor)

            For i = 0 To g_Users.Length - 1
                If Not g_Users(i) Is Nothing Then
                    If g_Users(i).Name = "SERVICEMONITOR" Then
                        toMonitor.Dest_ID = g_Users(i).From_ID
                        toMonitor.Dest_1 = g_Users(i).From_Index
                        toMonitor.Src_1 = g_Users(i).Index
                        Select Case toMonitor.Dest_ID
                            Case HDR_ID.IS_REMOTTING
                                Me.RemoteDB.SendMessage(toMonitor)
                            Case HDR_ID.IS_EMAIL
                                EmailMethodThread.MessageQue(toMonitor)
                            Case HDR_ID.IS_SOCKET
                                ListenMethodThread.MessageQue(toMonitor)
                        End Select
                    End If
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    'Public interface to stop Thread ----------------------------------------
    Public Sub StopIt()
        If m_Run Then Exit Sub
        m_Done.Reset()
        m_Run = True
        m_ReadDataEvent.Set()
        m_Done.WaitOne()
    End Sub

    '- End StopIt() ----------------------------------------------------------

    Private Sub NotifyThr()

        Dim b_Action As Boolean = False
        Dim ErrIdx As Integer = -1

        Try
            'Set all the Variables

            'setup the Incomming Queue
            InMsgQue = New Queue
            OutMsgQue = Queue.Synchronized(New Queue) ' the constructor's thread logs to it too
            m_Run = False

            Dim ReportSteps As String = "Started " & c_Version & vbCrLf
            ReportSteps &= "Config Filename = " + MyOptions.Settings.FName & vbCrLf


            'Allocate and start all Remote Threads Waiting for in commming
            ReportSteps &= "Allocate DB In que " & vbCrLf
            DBMsgQue = Queue.Synchronized(New Queue) ' the remoting clients' threads add to it

            ReportSteps &= "Allocate DataBase Remotting" & vbCrLf
            RemoteDB = New AlertDBRemote(DBMsgQue, Me.m_ReadDataEvent)
            If Not RemoteDB Is Nothing Then
                ReportSteps &= "Load DataBase" & vbCrLf
                ErrIdx = CInt(RemoteDB.LoadDataBase("Dispatch", "Dispatch"))
                If ErrIdx = -1 Then
                    ReportSteps &= "Error Loading Database" & vbCrLf
                End If


                ReportSteps &= "Allocate Remotting Clients" & vbCrLf
                Me.RemoteMethodThread = New RemottingThreadClass(MyOptions.Settings.RemotePort)


                ReportSteps &= "Allocate Popup Sockets Thread" & vbCrLf
                Me.ListenMethodThread = New ListenThreadClass(MyOptions.Settings.ListenPort, m_ReadDataEvent)

                ReportSteps &= "Allocate Email Thread" & vbCrLf
                Me.EmailMethodThread = New EmailNotifyThreadClass

                ReportSteps &= "Allocate Housing Module" & vbCrLf
                Me.HouseCleaningThread = New HouseCleaningClass(RemoteDB)

            End If

            WriteToLog(ALERT_LEVEL.INFORMATION, ReportSteps)

            'Release the reader Thread
            m_Start.Set()

            Do While Not m_Run
                If Not m_Run Then
                    b_Action = False
                    Dim c_Message As ALERT_MSG

                    Try
                        'Process any incoming database messages
                        If Not Me.DBMsgQue Is Nothing Then
                            If Me.DBMsgQue.Count > 0 Then
                                b_Action = True
                                c_Message = CType(Me.DBMsgQue.Dequeue, ALERT_MSG)

                                c_Message.OSrc_ID = c_Message.Src_ID
                                c_Message.OMsg_Var = c_Message.Msg_Var
                                c_Message.OMsg_Type = c_Message.Msg_Type
                                c_Message.Dir = 0
                                Dim index As Integer = FindUserInfoIndex(c_Message)
                                If index > -1 Then c_Message.FromName = g_Users(index).Name

                                If Me.m_Tracing = HDR_VAR.ON_VAR Then BroadcastToServiceMonitor(c_Message)
                                RouteMessage(c_Message)

                            End If
                        End If
                    Catch ex As Exception
                        WriteToLog(ALERT_LEVEL.ErrorLevel, "DBMsgQue Exception" & ex.ToString)
                    End Try

                    'Process Any incoming socket messages
                    Try
                        If Not Me.ListenMethodThread Is Nothing Then
                            If Not Me.ListenMethodThread.m_ToDispatch Is Nothing Then
                                If Me.ListenMethodThread.m_ToDispatch.Count > 0 Then
                                    b_Action = True
                                    c_Message = CType(Me.ListenMethodThread.m_ToDispatch.Dequeue, ALERT_MSG)

                                    c_Message.OSrc_ID = c_Message.Src_ID
                                    c_Message.OMsg_Var = c_Message.Msg_Var
                                    c_Message.OMsg_Type = c_Message.Msg_Type
                                    c_Message.Dir = 0


                                    Dim index As Integer = FindUserInfoIndex(c_Message)
                                    If index > -1 Then c_Message.FromName = g_Users(index).Name

                                    If Me.m_Tracing = HDR_VAR.ON_VAR Then BroadcastToServiceMonitor(c_Message)
                                    RouteMessage(c_Message)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        WriteToLog(ALERT_LEVEL.ErrorLevel, "ListenException" & ex.ToString)
                    End Try


                    'Process Any incoming Email Notifications
                    Try
                        If Not Me.EmailMethodThread Is Nothing Then
                            If Not Me.EmailMethodThread.OutQue Is Nothing Then
                                If Me.EmailMethodThread.OutQue.Count > 0 Then
                                    b_Action = True
                                    c_Message = CType(Me.EmailMethodThread.OutQue.Dequeue, ALERT_MSG)
                                    c_Message.Dir = 1
                                    If m_Tracing = HDR_VAR.ON_VAR Then BroadcastToServiceMonitor(c_Message)
                                    RouteMessage(c_Message)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        WriteToLog(ALERT_LEVEL.ErrorLevel, "EmailException" & ex.ToString)
                    End Try

                    'Process Any incoming Housing Cleaning Messages
                    Try
                        If Not Me.HouseCleaningThread Is Nothing Then
                            If Not Me.HouseCleaningThread.OutQue Is Nothing Then
                                If Me.HouseCleaningThread.OutQue.Count > 0 Then
                                    b_Action = True
                                    c_Message = CType(Me.HouseCleaningThread.OutQue.Dequeue, ALERT_MSG)
                                    c_Message.Dir = 1
                                    If Me.m_Tracing = HDR_VAR.ON_VAR Then BroadcastToServiceMonitor(c_Message)
                                    RouteMessage(c_Message)
                                End If
                            End If
                        End If
                    Catch ex As Exception
                        WriteToLog(ALERT_LEVEL.ErrorLevel, "HouseCleaningThread" & ex.ToString)
                    End Try

                    If b_Action = False Then
                        If m_ReadDataEvent.WaitOne(2000, True) Then
                            m_ReadDataEvent.Reset()
                        End If
                    End If
                End If
            Loop
            ' The workers are stopped once the loop ends, also when StopIt came while a message was routed.
            If ListenMethodThread.m_Run = False Then
                ListenMethodThread.StopIt()
            End If
            If EmailMethodThread.m_Run = False Then
                EmailMethodThread.StopIt()
            End If
            If RemoteMethodThread.m_Run = False Then
                RemoteMethodThread.StopIt()
            End If
            If HouseCleaningThread.m_Run = False Then
                HouseCleaningThread.StopIt()
            End If

            RemoteDB.ReleaseDataBase(ErrIdx)

        Catch ex As Exception
            WriteToLog(ALERT_LEVEL.ErrorLevel, "Exception" & ex.ToString)
            m_Start.Set() ' a setup that failed still releases the constructor
        Finally
            WriteToLog(ALERT_LEVEL.GeneralLevel, "Killed")

        End Try
        m_Run = True

        m_Done.Set()
    End Sub

    'Messages are tested and then routed to there destination
    'the parameters are in no particular order and the unde this method in independant
    'the guide lines for buiding up this routine is to treat DB framework as a seperate communication module
    'that nees fluid access to communiate between objects in order to meet this end I will send all DB
    'communiations back to the agent modules
    Private Sub BroadcastMessage(ByRef msg As ALERT_MSG)
        msg.OMsg_Var = msg.Msg_Var
        msg.OMsg_Type = msg.Msg_Type

        SendToEmail(msg)
        SendToSocket(msg)
    End Sub
#Region "Transmit to Secondary Processors"
    'Send a message back out the Email interface
    Private Sub SendToEmail(ByRef msg As ALERT_MSG)
        msg.Dir = 1
        If m_Tracing = HDR_VAR.ON_VAR Then BroadcastToServiceMonitor(msg)
        EmailMethodThread.MessageQue(msg)
    End Sub
    'Send a message back out the socket interface
    Private Sub SendToSocket(ByRef msg As ALERT_MSG)
        msg.Dir = 1
        If m_Tracing = HDR_VAR.ON_VAR Then BroadcastToServiceMonitor(msg)
        ListenMethodThread.MessageQue(msg)
    End Sub
    Private Sub SendToRemote(ByRef msg As ALERT_MSG)
        msg.Dir = 1
        If m_Tracing = HDR_VAR.ON_VAR Then BroadcastToServiceMonitor(msg)
        RemoteDB.SendMessage(msg)
    End Sub

#End Region
#Region "Route Messages"
    'Routes a Message to it's approprite Location
    Private Sub RouteMessage(ByRef msg As ALERT_MSG)
        'Lets Look for EASY Messages First
        If msg.Msg_Type = HDR_TP.TRACING_TP Then
            m_Tracing = msg.Msg_Var
            WriteToLog(ALERT_LEVEL.GeneralLevel, String.Format("Tracing {0}", m_Tracing))
            BroadcastMessage(msg)
            Exit Sub
        End If
        'Route the Messages to There Appropriate Locations
        Select Case msg.Dest_ID
            Case HDR_ID.IS_REMOTTING
                SendToRemote(msg)
            Case HDR_ID.IS_EMAIL
                SendToEmail(msg)
            Case HDR_ID.IS_SOCKET
                SendToSocket(msg)
            Case HDR_ID.IS_DISPATCH
                Select Case msg.Msg_Type
                    Case HDR_TP.OPTIONS_TP
                        Process_IS_System(msg) 'Local changes to the Dispatch Options a Handled here

                    Case HDR_TP.SESSION_TP
                        Process_Session_TP(msg)

                    Case HDR_TP.MESSAGE_TP
                        Select Case msg.Msg_Var
                            Case HDR_VAR.FILEALERTMSG_VAR
                                ProcessFileAlertMessage(msg)

                            Case HDR_VAR.SYSTEMALERTMSG_VAR
                                ProcessSystemAlertMessage(msg)

                            Case HDR_VAR.POPUPMSG_VAR
                                Select Case msg.Parm1
                                    Case 0
                                        ProcessPopupMessage(msg)

                                    Case 1
                                        ProcessGroupPopupMessage(msg)
                                End Select

                            Case HDR_VAR.WRITETOLOG_VAR
                                ProcessLogMessage(msg)

                            Case HDR_VAR.ACK_VAR
                                ProcessAckMessage(msg)
                        End Select
                End Select
        End Select
    End Sub

    Private Sub ProcessGroupPopupMessage(ByRef msg As ALERT_MSG)
        Dim c_count As Integer = 0
        Dim groups(0) As String
        Dim s_User As String
        'Need to Determian the users in the Group
        'This is ness for the Broadcast Send Desision for each user to be made
        'But if the User is Online they should get it again.
        groups(0) = msg.ToName
        Dim updusers As ArrayList = RemoteDB.GetAllUsersInGroup(groups)
        If updusers.Count > 0 Then
            For Each s_User In updusers
                msg.ToName = s_User
                ProcessPopupMessage(msg)
            Next
        Else
            'Could not Find Group
            msg.Msg_Var = HDR_VAR.NAK_VAR
            msg.DataObj = "Group " & msg.ToName & " Not Found"
        End If

    End Sub
#End Region
#Region "Process Data Messages"

    Private Sub ProcessAckMessage(ByRef msg As ALERT_MSG)
        Dim c_Message As ALERT_MSG
        Dim index As Integer

        Try
            For index = 0 To PendingAlertMsg.Count - 1

                c_Message = CType(PendingAlertMsg.Item(index), ALERT_MSG)
                'Compare Sequences

                If c_Message.Sequence = msg.Sequence Then

                    msg.Dest_ID = msg.OSrc_ID
                    msg.Dest_1 = msg.Src_1
                    RouteMessage(msg)
                    PendingAlertMsg.RemoveAt(index) ' Remvoe the Message from Pending List
                    Exit Sub
                End If

            Next
        Catch ex As Exception
            WriteToLog(ALERT_LEVEL.ErrorLevel, "Exception ProcessAckMessage" & msg.Sequence)
        End Try
        WriteToLog(ALERT_LEVEL.GeneralLevel, "Received Ack Seq#" & msg.Sequence)
    End Sub

    Private Sub ProcessLogMessage(ByRef msg As ALERT_MSG)
        'When we process log message Just kick it on off to the Log queue
        BroadcastToServiceMonitor(msg)
        OutMsgQue.Enqueue(msg)
        RaiseEvent MsgEvent()
    End Sub

    Private Sub ProcessPopupMessage(ByRef omsg As ALERT_MSG)
        Dim index As Integer
        Dim msg As New ALERT_MSG
        Dim b_Found As Boolean = False 'Has the User Been Found online

        Dim status As STATUS_DB = STATUS_DB.MSG_NEW

        'First copy the Message
        ALERT_MSG.Copy(omsg, msg)
        If m_Tracing = HDR_VAR.ON_VAR Then WriteToLog(ALERT_LEVEL.GeneralLevel, String.Format("Dispatch Trace: ProcessPopupMessage"))

        'Next write the Message to the DB
        Dim rec As New ALERT_MESSAGE_DB
        rec.MsgDate = Now
        rec.MSequence = rec.MsgDate.Ticks.ToString

        'Next Find any online users and send them the Message
        If Not g_Users Is Nothing Then
            For index = 0 To g_Users.Length - 1
                If Not g_Users(index) Is Nothing Then
                    If g_Users(index).From_ID = HDR_ID.IS_SOCKET Then 'Only Send popups to Users
                        If g_Users(index).Name = msg.ToName Or msg.ToName = "BROADCAST" Then
                            msg.Dest_ID = g_Users(index).From_ID
                            msg.Dest_1 = g_Users(index).From_Index
                            msg.Src_1 = g_Users(index).Index
                            msg.Sequence = CLng(rec.MSequence)
                            SendToSocket(msg)
                            status = STATUS_DB.MSG_SENT 'Status 1= Dispatch 
                        End If
                    End If
                End If
            Next
        End If

        rec.Message = msg
        rec.Status = status
        rec.UserName = msg.ToName

        RemoteDB.AddAlertMessage(rec)
    End Sub

    Private Sub ProcessStringMessage(ByRef msg As ALERT_MSG)
        Dim tid As String = CStr(msg.DataObj)
        Dim b_Error As Boolean = False


        If m_Tracing = HDR_VAR.ON_VAR Then WriteToLog(ALERT_LEVEL.GeneralLevel, String.Format("Dispatch Trace: ProcessStringMessage"))

        Try
            Dim b_Complete As Boolean = True

            SendToList(msg.ToName, msg, Nothing)

            If b_Complete Then msg.Msg_Var = HDR_VAR.ACK_VAR
        Catch ex As Exception
            msg.Msg_Var = HDR_VAR.NAK_VAR
            b_Error = True
        End Try

        If b_Error Then

            msg.Src_ID = HDR_ID.IS_DISPATCH
            msg.Dest_ID = msg.OSrc_ID
            msg.Dest_1 = msg.Src_1
            RouteMessage(msg)
        Else
            ' The Packet was complete so whent the Server reports back an ACK we will remove this item from the pending Que
            PendingAlertMsg.Add(msg)

        End If

    End Sub


    Private Sub ProcessSystemAlertMessage(ByRef msg As ALERT_MSG)
        Dim b_Error As Boolean = False
        Dim alerts As SYSTEM_ALERT_MSG = CType(msg.DataObj, SYSTEM_ALERT_MSG)
        'Will Queue and Wait for response from the server until the job is completed
        'Need to Process the Error and get the target User of Users to send it to
        'Add them to the distasse and that will auto send it off to them when they are found
        'Disconnect them as they will be known at connect time by the task based system
        'Upon error Return a Msg_Var = HDR_VAR.NAK_VAR and place a Text in the msg_Info that says whats the problem
        'Need a cooresponding GetIFound in the datamanger that returns the ID of the object based on the name

        If m_Tracing = HDR_VAR.ON_VAR Then WriteToLog(ALERT_LEVEL.GeneralLevel, String.Format("Dispatch Trace: ProcessSystemAlertMessage {0} {1} {2}", alerts.Category, alerts.ErrorCode, alerts.ToUser))

        'Find the Users to Send it Also Prepare for the Broadcast

        Try
            Dim b_Complete As Boolean = True
            SendToList(alerts.ToUser, msg, alerts.ErrorCode)
            If b_Complete Then
                msg.Msg_Var = HDR_VAR.ACK_VAR
                alerts.Msg = "Message Sent OK"
                msg.DataObj = alerts
            End If
        Catch ex As Exception
            msg.Msg_Var = HDR_VAR.NAK_VAR
            alerts.Msg = String.Format("ProcessSystemAlertMessage Exception {0}", ex.Message)
            msg.DataObj = alerts
            b_Error = True
        End Try

        If b_Error Then

            msg.Src_ID = HDR_ID.IS_DISPATCH
            msg.Dest_ID = msg.OSrc_ID
            msg.Dest_1 = msg.Src_1
            RouteMessage(msg)
        Else
            PendingAlertMsg.Add(msg)
        End If

    End Sub

    'The Mechanics of Sending Popup Messages
    '* 1. Lookup the User and Test Priority then Test time what stats
    '* 2. Test if Online
    '* 3. if online Send Pop-Up, Record Status As In-Process
    '* 4. if Offline Record Status as In-Queued to be sent Later
    '* 5. Wait for user to be Online and Discard All ACK Messages recived from Client
    '*    Uppone connecting to clinet Send begin Sending all Waiting Popups Record Status as Sent
    Private Sub ProcessDBPopupSync(ByRef msg As ALERT_MSG)
        Dim marray() As ALERT_MESSAGE_DB
        Dim status As STATUS_DB = STATUS_DB.MSG_NEW

        With RemoteDB
            marray = .GetAlertMessages(status, msg.FromName)
        End With

        If Not marray Is Nothing Then
            If marray.Length > 0 Then
                Dim omsg As ALERT_MESSAGE_DB
                Dim msg_o As ALERT_MSG

                msg.DataObj = marray
                msg.Msg_Var = HDR_VAR.ACK_VAR

                For Each omsg In marray
                    msg_o = CType(omsg.Message, ALERT_MSG)
                    msg_o.Src_ID = HDR_ID.IS_DISPATCH
                    msg_o.Dest_ID = msg.OSrc_ID
                    msg_o.Dest_1 = msg.Src_1
                    msg_o.Sequence = CType(omsg.MSequence, Long)
                    RouteMessage(msg_o)
                    Me.RemoteDB.UpdateAlertMessage(msg_o, STATUS_DB.MSG_SENT, msg.FromName)

                Next
            Else
                msg.Msg_Var = HDR_VAR.NAK_VAR
                msg.DataObj = Nothing
            End If
        End If

    End Sub

    Private Sub ProcessFileAlertMessage(ByRef msg As ALERT_MSG)

        Dim file_info As FILE_ALERT_MSG = CType(msg.DataObj, FILE_ALERT_MSG)
        Dim b_Error As Boolean = False
        Dim err As ERRORMAP_INFO
        Dim CMinfo() As ERRORMAP_INFO
        Dim nfo As ERRORMAP_INFO

        Try

            'Call the datamanger Find that returns an array all the Application Error structurs
            CMinfo = Me.RemoteDB.LookupErrorMap(file_info.Category, file_info.ErrorCode)
            If Not CMinfo Is Nothing Then
                If CMinfo.Length > 0 Then
                    For Each err In CMinfo
                        'For each structure in that list put it together to be redunded
                        nfo = New ERRORMAP_INFO
                        nfo.NotifyList = err.NotifyList
                        If Not nfo.NotifyList Is Nothing Then
                            SendToList(nfo.NotifyList, msg, file_info.ErrorCode)
                        Else
                            b_Error = True
                            msg.Msg_Var = HDR_VAR.NAK_VAR
                            file_info.Msg = "ErrorMap contained no Users or Groups"
                            msg.DataObj = file_info
                        End If

                    Next
                Else
                    b_Error = True
                    msg.Msg_Var = HDR_VAR.NAK_VAR
                    file_info.Msg = String.Format("No ErrorMap defined for Category {0}", file_info.Category)
                    msg.DataObj = file_info
                End If
            End If
        Catch ex As Exception
            msg.Msg_Var = HDR_VAR.NAK_VAR
            file_info.Msg = "Exception File" & ex.Message
            msg.DataObj = file_info
            b_Error = True
        End Try

        If b_Error Then

            msg.Src_ID = HDR_ID.IS_DISPATCH
            msg.Dest_ID = msg.OSrc_ID
            msg.Dest_1 = msg.Src_1
            RouteMessage(msg)
        Else
            'The Packet was Succefull Processed Das So Far
            PendingAlertMsg.Add(msg)

        End If
    End Sub
#End Region
#Region "Local Changes to IS_SYSTEM Information"
    Public Sub Process_IS_System(ByRef msg As ALERT_MSG)
        Dim optionsLog As String = String.Empty
        Select Case msg.Msg_Var
            Case HDR_VAR.MOD_VAR
                Dim options As SYSTEM_OPTIONS = CType(msg.DataObj, SYSTEM_OPTIONS)
                'Update all the information that is applicable

                optionsLog &= "Received New Options" & vbCrLf
                'Update all the Email Server Options
                If MyOptions.Settings.MasterEmailAccount <> options.MasterEmailAccount Then
                    optionsLog &= "    EmailAccount = " & options.MasterEmailAccount & vbCrLf
                    MyOptions.Settings.MasterEmailAccount = options.MasterEmailAccount
                End If
                'UseEmailInterface As Boolean ' Should this Dispatch send email messages Rather forward it to Another Server
                If MyOptions.Settings.UseEmailInterface <> options.UseEmailInterface Then
                    optionsLog &= "    UseEmailInterface = " & options.UseEmailInterface & vbCrLf
                    MyOptions.Settings.UseEmailInterface = options.UseEmailInterface
                End If
                'Proc MailSupport
                'POP3Secure As Boolean
                If MyOptions.Settings.POP3Secure <> options.POP3Secure Then
                    optionsLog &= "    POP3Secure = " & options.POP3Secure & vbCrLf
                    MyOptions.Settings.POP3Secure = options.POP3Secure
                End If
                'POP3Username As String
                If MyOptions.Settings.POP3Username <> options.POP3Username Then
                    optionsLog &= "    POP3Username = " & options.POP3Username & vbCrLf
                    MyOptions.Settings.POP3Username = options.POP3Username
                End If
                'POP3Password As String
                If MyOptions.Settings.POP3Password <> options.POP3Password Then
                    optionsLog &= "    POP3Password = *********" & vbCrLf
                    MyOptions.Settings.POP3Password = options.POP3Password
                End If
                'POP3Server As String
                If MyOptions.Settings.POP3Server <> options.POP3Server Then
                    optionsLog &= "    POP3Host = " & options.POP3Server & vbCrLf
                    MyOptions.Settings.POP3Server = options.POP3Server
                End If
                'POP3Port As Integer
                If MyOptions.Settings.POP3Port <> options.POP3Port Then
                    optionsLog &= "    POP3Port = " & options.POP3Port & vbCrLf
                    MyOptions.Settings.POP3Port = options.POP3Port
                End If
                'SMTPLocal As Boolean
                If MyOptions.Settings.SMTPSecure <> options.SMTPSecure Then
                    optionsLog &= "    SMTPLocal = " & options.SMTPSecure & vbCrLf
                    MyOptions.Settings.SMTPSecure = options.SMTPSecure
                End If
                'SMTPUsername As String
                If MyOptions.Settings.SMTPUsername <> options.SMTPUsername Then
                    optionsLog &= "    SMTPUsername = " & options.SMTPUsername & vbCrLf
                    MyOptions.Settings.SMTPUsername = options.SMTPUsername
                End If
                'SMTPPassword As String
                If MyOptions.Settings.SMTPPassword <> options.SMTPPassword Then
                    optionsLog &= "    SMTPPassword = *********" & vbCrLf
                    MyOptions.Settings.SMTPPassword = options.SMTPPassword
                End If
                'SMTPServer As String
                If MyOptions.Settings.SMTPServer <> options.SMTPServer Then
                    optionsLog &= "    SMTPHost = " & options.SMTPServer & vbCrLf
                    MyOptions.Settings.SMTPServer = options.SMTPServer
                End If
                'SMTPPort As Integer
                If MyOptions.Settings.SMTPPort <> options.SMTPPort Then
                    optionsLog &= "    SMTPPort = " & options.SMTPPort & vbCrLf
                    MyOptions.Settings.SMTPPort = options.SMTPPort
                End If

                If MyOptions.Settings.ListenPort <> options.ListenPort Then
                    optionsLog &= "    ListenPort = " & options.ListenPort & vbCrLf
                    MyOptions.Settings.ListenPort = options.ListenPort
                End If

                If MyOptions.Settings.RemotePort <> options.RemotePort Then
                    optionsLog &= "    RemotingPort = " & options.RemotePort & vbCrLf
                    MyOptions.Settings.RemotePort = options.RemotePort
                End If

                If MyOptions.Settings.DatabaseName <> options.DatabaseName Then
                    optionsLog &= "    Database Name = " & options.DatabaseName & vbCrLf
                    MyOptions.Settings.DatabaseName = options.DatabaseName
                End If

                If MyOptions.Settings.DatabaseAddress <> options.DatabaseAddress Then
                    optionsLog &= "    Database Address = " & options.DatabaseAddress & vbCrLf
                    MyOptions.Settings.DatabaseAddress = options.DatabaseAddress
                End If

                If MyOptions.Settings.DatabaseUsername <> options.DatabaseUsername Then
                    optionsLog &= "    Database UserName = " & options.DatabaseUsername & vbCrLf
                    MyOptions.Settings.DatabaseUsername = options.DatabaseUsername
                End If

                If MyOptions.Settings.DatabasePassword <> options.DatabasePassword Then
                    optionsLog &= "    Database Password = *********" & vbCrLf
                    MyOptions.Settings.DatabasePassword = options.DatabasePassword
                End If

                If MyOptions.Settings.DatabaseLog <> options.DatabaseLog Then
                    optionsLog &= "    Database Log = " & options.DatabaseLog & vbCrLf
                    MyOptions.Settings.DatabaseLog = options.DatabaseLog
                End If

                If MyOptions.Settings.DatabaseCleanupDay <> options.DatabaseCleanupDay Then
                    optionsLog &= "    Database DatabaseCleanupDays = " & options.DatabaseCleanupDay & vbCrLf
                    MyOptions.Settings.DatabaseCleanupDay = options.DatabaseCleanupDay
                End If

                'Save the changes to the Connection Properties
                MyOptions.Settings.save(MyOptions.Settings.FName)

                WriteToLog(ALERT_LEVEL.INFORMATION, optionsLog)
            Case Else
        End Select

        'End a copy of the message though all out thought channels
        BroadcastMessage(msg)
    End Sub
#End Region
    'Broadcast a Message to all Users Based on the Type of Comunication the command will be sent through
    'the parameters are in no particular order and the unde this method in independant
    'the guide lines for buiding up this routine is to treat DB framework as a seperate communication module
    'that nees fluid access to communiate between objects in order to meet this end I will send all DB
    'communiations back to the agent modules
    Private Sub SendToList(ByRef list As String, ByRef msg As ALERT_MSG, ByRef ErrorCode As ERROR_CODE)
        Dim sa() As String = list.Split(","c)
        'The Problem with the following que's is that what if the item in the user group a Group and not a user
        Dim ga() As String ' List of Groups
        Dim gi As Integer = 0 'Group Index
        Dim u As String  'User Info
        Dim s As String ' Info Holder
        Dim sr() As String 'Sub Info holder
        Dim us As ArrayList

        For Each u In sa
            If u = "" Then
                msg.Msg_Var = HDR_VAR.NAK_VAR
                msg.DataObj = " Not Found"
                Exit Sub
            Else
                s = u
                sr = s.Split(New Char() {"-"c}, 2) ' the name after the first hyphen, whole
                msg.ToName = sr(1)
                If sr(0) = "G" Then
                    If ga Is Nothing Then
                        ReDim ga(0)
                    Else
                        gi = ga.Length
                        ReDim Preserve ga(gi)
                    End If
                    ga(gi) = sr(1)
                End If
            End If
        Next
        If Not ga Is Nothing Then

            us = Me.RemoteDB.GetAllUsersInGroup(ga)
        Else : us = New ArrayList
        End If

        'Case U Just Send item
        'Reuse the Hole s str, sr
        'If we ok is ureturened from the computer then lets see make a guess that the item is a user and see
        'if it exists in the database into which it will be retured
        For Each u In sa
            s = u
            sr = s.Split(New Char() {"-"c}, 2) ' the name after the first hyphen, whole
            If sr(0) = "U" Then
                If Not us.Contains(sr(1)) Then us.Add(sr(1))
            End If
        Next

        If us.Count > 0 Then
            Dim str As String

            For Each str In us
                msg.ToName = str
                SendToUser(msg, ErrorCode)
            Next

        Else
            msg.Msg_Var = HDR_VAR.NAK_VAR
            msg.DataObj = "Group " & msg.ToName & " Not Found"
        End If

    End Sub

    Private Sub SendToUser(ByRef msg As ALERT_MSG, ByRef ErrorCode As ERROR_CODE)
        Dim usr As USER_INFO

        'Find the User in the Local Table
        usr = RemoteDB.GetUser(msg.ToName)
        If usr Is Nothing Then Exit Sub ' a listed name that no user has; the others still get it

        'Need to compose the time out table Find the Day of the week
        Dim dt As Date = Now
        Dim TimeIdx As Integer = dt.Hour + (dt.DayOfWeek * 24) ' Same cell as the hour table editor: hour + day * 24

        'see if the useris enabled to receive popups
        'Popup Interface rind watch this parm2 needs to change
        If usr.Popup_Send Then
            Dim b_msg As Boolean = False
            Select Case ErrorCode
                Case ERROR_CODE.e_Severe
                    If (usr.Popup_Level And 4) <> 0 Then b_msg = True
                Case ERROR_CODE.e_Warning
                    If (usr.Popup_Level And 2) <> 0 Then b_msg = True
                Case ERROR_CODE.e_Info
                    If (usr.Popup_Level And 1) <> 0 Then b_msg = True
            End Select
            If b_msg Then
                ' Selected so send it
                'Popup Interface Send it
                If usr.Popup_Time(TimeIdx) = 0 Then
                    msg.Parm1 += 1
                    msg.Str1 = usr.LogonName
                    ProcessPopupMessage(msg)
                Else
                    WriteToLog(ALERT_LEVEL.INFORMATION, "Skiped Sending Popup for User " & msg.ToName & " ,Time not enabled")
                End If
            Else
                WriteToLog(ALERT_LEVEL.INFORMATION, "Skiped Sending Popup for User " & msg.ToName & " ,ErrorCode not enabled")
            End If
        End If

        'see if the user is enabled to receive Email
        'Email
        If usr.Email_Send Then
            Dim b_msg As Boolean = False
            Select Case ErrorCode
                Case ERROR_CODE.e_Severe
                    If (usr.Email_Level And 4) <> 0 Then b_msg = True
                Case ERROR_CODE.e_Warning
                    If (usr.Email_Level And 2) <> 0 Then b_msg = True
                Case ERROR_CODE.e_Info
                    If (usr.Email_Level And 1) <> 0 Then b_msg = True
                Case Else
                    b_msg = True
            End Select
            If b_msg Then
                ' Selected so send it
                If usr.Email_Time(TimeIdx) = 0 Then
                    msg.Parm1 += 1
                    msg.Str1 = usr.Email_Address
                    SendToEmail(msg)
                Else
                    WriteToLog(ALERT_LEVEL.INFORMATION, "Skiped Sending Email for User " & msg.ToName & " ,Time not enabled")
                End If
            Else
                WriteToLog(ALERT_LEVEL.INFORMATION, "Skiped Sending Email for User " & msg.ToName & " ,ErrorCode not enabled")
            End If


        End If
        'see if the user is enabled to receive txt Message
        If usr.Text_Send Then
            Dim b_msg As Boolean = False
            Select Case ErrorCode
                Case ERROR_CODE.e_Severe
                    If (usr.Text_Level And 4) <> 0 Then b_msg = True
                Case ERROR_CODE.e_Warning
                    If (usr.Text_Level And 2) <> 0 Then b_msg = True
                Case ERROR_CODE.e_Info
                    If (usr.Text_Level And 1) <> 0 Then b_msg = True
            End Select
            If b_msg Then
                ' Selected so send it
                'TXT
                If usr.Text_Time(TimeIdx) = 0 Then
                    msg.Parm1 += 1
                    msg.Str1 = usr.Text_Address
                    SendToEmail(msg)
                Else
                    WriteToLog(ALERT_LEVEL.INFORMATION, "Skiped Sending TextMsg for User " & msg.ToName & " ,Time not enabled")
                End If
            Else
                WriteToLog(ALERT_LEVEL.INFORMATION, "Skiped Sending TextMsg for User " & msg.ToName & " ,ErrorCode not enabled")
            End If
        End If
    End Sub

#Region "Session TP messages now managed and processed entirely by the dispatch "
    'For the Index To be passed back up that means we need to have the Dispath Record original src ALERT_MSG_HDR Values in case
    'We Send a Ack or NAK in third partay to make sure that ack or Nak is Properly movemont to the right object
    'Otehrwise it will die

    Private Sub Process_Session_TP(ByVal msg As ALERT_MSG)
        Select Case msg.Msg_Var
            Case HDR_VAR.ADD_VAR
                BroadcastUserTableMsg(msg)

            Case HDR_VAR.DEL_VAR
                BroadcastUserTableMsg(msg)

            Case HDR_VAR.MOD_VAR
                BroadcastUserTableMsg(msg)

            Case HDR_VAR.MESSAGE_UPDATE_STATUS_VAR
                Select Case msg.Parm1
                    Case STATUS_DB.MSG_DELETED
                        'ISSUE what happens if this message is updated wih a delete on the Dispath does the dispatch Keep
                        ' the conection array up today if a messsage arrives before this message when we go to delete this
                        ' message it will bot be there this is a no fail situation Dispath 100% wins
                        Me.RemoteDB.DeleteAlertMessage(msg, CType(msg.Parm1, STATUS_DB), msg.FromName)
                    Case Else
                        Me.RemoteDB.UpdateAlertMessage(msg, CType(msg.Parm1, STATUS_DB), msg.FromName)
                End Select

            Case HDR_VAR.MESSAGE_SYNC_VAR
                Me.ProcessDBPopupSync(msg)

            Case HDR_VAR.CONNECT_VAR
                'No reason to check anything Server does all that
                Dim index2 As Integer = ConnectUser(msg)
                Dim reply As New ALERT_MSG
                If g_Users(index2).Status = USTATUS.Connected Then
                    'Changed 022106 to send acks Just single targetd messages back instead of Broadcats to relitive
                    reply.OMsg_Type = msg.Msg_Type
                    reply.OMsg_Var = msg.Msg_Var

                    reply.Msg_Type = HDR_TP.SESSION_TP
                    reply.Msg_Var = HDR_VAR.ACK_VAR
                    reply.Dest_ID = msg.Src_ID
                    reply.Dest_1 = msg.Src_1
                    reply.Src_ID = HDR_ID.IS_DISPATCH
                    reply.Src_1 = index2
                    RouteMessage(reply)

                    Dim userList As New ALERT_MSG
                    userList.OMsg_Type = HDR_TP.TP_NONE
                    userList.OMsg_Var = HDR_VAR.NONE
                    userList.Msg_Type = HDR_TP.SESSION_TP
                    userList.Msg_Var = HDR_VAR.USERLIST_VAR
                    userList.Dest_ID = msg.Src_ID
                    userList.Dest_1 = msg.Src_1
                    userList.Src_ID = HDR_ID.IS_DISPATCH
                    userList.Src_1 = index2
                    'Load it up with the User List
                    userList.DataObj = Me.RemoteDB.GetUserList
                    RouteMessage(userList)

                    Dim sessionList As New ALERT_MSG
                    sessionList.OMsg_Type = HDR_TP.TP_NONE
                    sessionList.OMsg_Var = HDR_VAR.NONE
                    sessionList.Msg_Type = HDR_TP.SESSION_TP
                    sessionList.Msg_Var = HDR_VAR.ALLUSERLIST_VAR
                    sessionList.Dest_ID = msg.Src_ID
                    sessionList.Dest_1 = msg.Src_1
                    sessionList.Src_ID = HDR_ID.IS_DISPATCH
                    sessionList.Src_1 = index2
                    'Load it up with the Active Servers
                    sessionList.DataObj = g_Users
                    RouteMessage(sessionList)
                    BroadcastToUsers(g_Users(index2), HDR_VAR.CONNECT_VAR)


                Else
                    'Changed 022106 to send acks Just single targetd messages back instead of Broadcats to relitive
                    reply.OMsg_Type = msg.Msg_Type
                    reply.OMsg_Var = msg.Msg_Var

                    reply.Msg_Type = HDR_TP.SESSION_TP
                    reply.Msg_Var = HDR_VAR.NAK_VAR
                    reply.Dest_ID = msg.Src_ID
                    reply.Dest_1 = msg.Src_1
                    reply.Src_ID = HDR_ID.IS_DISPATCH
                    reply.Src_1 = index2
                    reply.Parm1 = CInt(g_Users(index2).Status)
                    RouteMessage(reply)
                    g_Users(index2) = Nothing ' a refused session is not kept under the user's name
                End If

            Case HDR_VAR.DISCONNECT_VAR
                DisconnectUser(msg)

            Case HDR_VAR.ALLUSERLIST_VAR
                Dim sessionList As New ALERT_MSG
                sessionList.OMsg_Type = HDR_TP.TP_NONE
                sessionList.OMsg_Var = HDR_VAR.NONE
                sessionList.Msg_Type = HDR_TP.SESSION_TP
                sessionList.Msg_Var = HDR_VAR.ALLUSERLIST_VAR
                sessionList.Dest_ID = msg.Src_ID
                sessionList.Dest_1 = msg.Src_1
                sessionList.Src_ID = HDR_ID.IS_DISPATCH
                sessionList.Src_1 = msg.Dest_1
                'Load it up with the Active Servers
                sessionList.DataObj = g_Users
                RouteMessage(sessionList)
        End Select
    End Sub

    Public Sub BroadcastUserTableMsg(ByVal data As ALERT_MSG)
        Try
            Dim i As Integer

            If g_Users Is Nothing Then Exit Sub
            Dim toSession As New ALERT_MSG
            ALERT_MSG.Copy(data, toSession)

            For i = 0 To g_Users.Length - 1
                If Not g_Users(i) Is Nothing Then
                    toSession.Dest_ID = g_Users(i).From_ID
                    toSession.Dest_1 = g_Users(i).From_Index
                    toSession.Src_1 = g_Users(i).Index
                    Select Case toSession.Dest_ID
                        Case HDR_ID.IS_REMOTTING
                            Me.RemoteDB.SendMessage(toSession)
                        Case HDR_ID.IS_EMAIL
                            EmailMethodThread.MessageQue(toSession)
                        Case HDR_ID.IS_SOCKET
                            ListenMethodThread.MessageQue(toSession)
                    End Select
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Function ConnectUser(ByRef msg As ALERT_MSG) As Integer
        Dim index As Integer = -1
        Dim uinfo As USER_INFO
        'Create New Entry
        If g_Users Is Nothing Then
            ReDim g_Users(0)
            index = 0
            g_Users(index) = New UserSessionInfo
            WriteToLog(ALERT_LEVEL.GeneralLevel, "ConnectUser Alocate inx=" & index)
        Else
            For index = 0 To g_Users.Length - 1
                'Test ot see if a Blank User entery is availible ReUse the index if found
                If g_Users(index) Is Nothing Then
                    g_Users(index) = New UserSessionInfo
                    WriteToLog(ALERT_LEVEL.GeneralLevel, "ConnectUser Reuse inx=" & index)
                    Exit For
                End If
            Next
            If index = g_Users.Length Then
                ReDim Preserve g_Users(index)
                g_Users(index) = New UserSessionInfo
                WriteToLog(ALERT_LEVEL.GeneralLevel, "ConnectUser Expand inx=" & index)
            End If
        End If

        'At this point we have the index with the user table Bloqued out
        g_Users(index).Index = index
        g_Users(index).From_ID = msg.Src_ID
        g_Users(index).From_Index = msg.Src_1
        g_Users(index).Name = msg.ToName
        g_Users(index).m_Recv = 0 ' Good to Adjust the Recv Counts.. Should Probably INC in Due Time
        g_Users(index).m_Sent = 0 ' Good to Adjust the Recv Counts.. Should Probably INC in Due Time
        g_Users(index).Status = USTATUS.Connected
        'is the item trying to Connect do to a Server activation or application
        If msg.Src_ID = HDR_ID.IS_SOCKET Then
            'App Server we need to send down the user Password to justify the user
            'can Use this Server
            uinfo = RemoteDB.GetUser(msg.ToName)

            If uinfo Is Nothing Then
                g_Users(index).Status = USTATUS.InvalidUser
            ElseIf uinfo.Popup_Send = False Then
                g_Users(index).Status = USTATUS.RemoteNotEnabled
            Else
                'Compare Passwords withthe Statement Below (True Statament)
                Dim pb() As Byte
                Dim idx As Integer
                pb = System.Text.Encoding.UTF8.GetBytes(msg.DataObj)
                'We Can be mor efficeient later below but not slooping through the Bytes
                ReDim Preserve pb(9)
                For idx = 0 To 9
                    If pb(idx) <> uinfo.Password(idx) Then
                        g_Users(index).Status = USTATUS.InvalidPassword
                        Exit For

                    End If

                Next
            End If

        End If


        Return index
    End Function
    Private Sub DisconnectUser(ByRef msg As ALERT_MSG)
        Dim index As Integer
        index = FindUserInfoIndex(msg)
        If index = -1 Then
            WriteToLog(ALERT_LEVEL.WarnLevel, String.Format("Could not Disconnect {0} {1}", msg.Src_ID, msg.Src_1))
        Else
            If Not g_Users(index) Is Nothing Then
                g_Users(index).Status = USTATUS.Disconnected
                BroadcastToUsers(g_Users(index), HDR_VAR.DISCONNECT_VAR)
                g_Users(index) = Nothing
                WriteToLog(ALERT_LEVEL.GeneralLevel, String.Format("Disconnected {0} {1} on {2}", msg.Src_ID, msg.Src_1, index))
            End If
        End If

    End Sub


    Private Function FindUserInfoIndex(ByRef msg As ALERT_MSG) As Integer
        Dim index As Integer

        If g_Users Is Nothing Then Return -1

        For index = 0 To g_Users.Length - 1
            If Not g_Users(index) Is Nothing Then
                If g_Users(index).From_ID = msg.Src_ID AndAlso g_Users(index).From_Index = msg.Src_1 Then
                    Return index
                End If
            End If

        Next
        Return -1
    End Function

    Public Sub BroadcastToUsers(ByRef user As UserSessionInfo, ByRef msg_var As HDR_VAR)
        Dim index As Integer
        Dim Bmsg As New ALERT_MSG

        Bmsg.Src_ID = HDR_ID.IS_DISPATCH
        Bmsg.Msg_Type = HDR_TP.SESSION_TP
        Bmsg.Msg_Var = msg_var

        For index = 0 To g_Users.Length - 1
            If Not g_Users(index) Is Nothing Then
                If g_Users(index) IsNot user Then
                    Bmsg.Dest_ID = g_Users(index).From_ID
                    Bmsg.Dest_1 = g_Users(index).From_Index
                    Bmsg.Src_1 = g_Users(index).Index
                    Bmsg.DataObj = user
                    RouteMessage(Bmsg)
                End If
            End If

        Next

    End Sub


#End Region

End Class
