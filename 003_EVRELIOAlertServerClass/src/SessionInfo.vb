' Holds the state of one socket connection: its index, receive buffer, length and header progress.
Imports System.Net.Sockets

<Serializable()> _
Public Class SessionInfo
   Public socket As Socket
   Public index As Integer
   Public Buffer() As Byte
   Public BufLen As Integer
   Public GotHeader As Boolean = False
   Public HdrLen As Integer

   Public Sub New()
      index = -1
   End Sub
End Class
