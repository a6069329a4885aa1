Imports EVRELIO.Strucks.Strucks

Public Enum eSocketStatus
    SocketClosed = 0
    Connected = 1
End Enum

Public Enum eDataBase
    NoDB = 0
End Enum

Public Enum eDestination
    ' the dispatcher routes a client's popup by its Dest_ID
    SessionID = HDR_ID.IS_DISPATCH
End Enum

Public Enum eUserMsg
    USER_MSG = 0
    GROUP_MSG = 1
End Enum
