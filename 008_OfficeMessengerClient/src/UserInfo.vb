' Serializable record of a user's index, name, type and status.
Imports System

<Serializable()> _
Public Class UserInfo
    Public Index As Integer
    Public Name As String
    Public Type As USER_TYPE
    Public Status As EVRELIO.Strucks.Strucks.USTATUS
End Class
