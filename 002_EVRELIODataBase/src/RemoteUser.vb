''' <summary>
''' Serializable holder of an index, a queue, and sent and received counters, with acknowledgement
''' wanted by default.
''' </summary>
<Serializable()> Public Class RemoteUser
    Public Index As Integer
    Public Que As Queue
    Public SentCnt As Integer = 0
    Public RecvCnt As Integer = 0
    Public m_Skiped As Integer = 0
    Public m_WantAck As Boolean = True
End Class
