''' <summary>
''' What a tree node stands for: a user, a group or an application session.
''' </summary>
<Serializable()> _
Public Enum USER_TYPE
    IS_USER
    IS_GROUP
    IS_APPLICATION
End Enum

''' <summary>
''' One row of the local history (AlertMsgTbl): the received ALERT_MSG in Obj, its local status
''' text ("NEW", "READ", "REPLY", "FORWARD") and index, the sender and the arrival time.
''' </summary>
Public Class ALERT_MSG_DB
    Public Obj As Object
    Public Status As String
    Public MIndex As Integer
    Public FromName As String
    Public MDate As Date
    Public FromID As Integer
End Class
