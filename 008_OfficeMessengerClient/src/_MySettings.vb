' Holds login and window-layout settings that save binary-serializes to a file, plus two ListView
' comparers. save writes everything but FName and stores the password protected for the current
' user; the comparers order rows by one column, as dates for column 3 and as strings otherwise,
' the descending one swapping its arguments.
Imports System
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Security.Cryptography
Imports System.Collections

<Serializable()>  _
Public Class MySettings
#Region "Login Form"
    Public g_Username As String
    Public g_Password As String
    Public g_Domain As String
    Public g_Address As String
    Public g_Port As String
    Public g_SavePassword As Boolean
    Public g_RunAtStartup As Boolean
    Public g_IconInTaskBar As Boolean
    Public g_MimAtStartup As Boolean
    Public g_AutoConnect As Boolean
    Public g_Sound As Boolean
    Public g_LogMessages As Boolean
    Public g_KeepOnScreen As Boolean
    Public g_ApplicationTree As Boolean
    Public g_AudioIn As String
    Public g_AudioOut As String
#End Region

#Region "User Info"
    Public DesktopLoc As Rectangle
    Public sp1Pos As Integer
    Public sp2Pos As Integer
    Public col1w As Integer
    Public col2w As Integer
    Public col3w As Integer
    Public col4w As Integer
    Public colSort As Integer
    Public colSortMode As System.Windows.Forms.SortOrder
    Public Mode As Integer


#End Region


    ''' <summary>
    ''' Not serialized, so a loaded object gets it from the loader rather than from the file.
    ''' </summary>
    <NonSerialized()> Public FName As String
    Public Sub save(ByVal name As String)
        Dim stream As FileStream
        Dim formatter As BinaryFormatter

        stream = New FileStream(name, FileMode.Create)
        formatter = New BinaryFormatter
        ' When saving passwords is off, the password is cleared on this object itself, not just in
        ' the file, so it is gone after saving.
        If Not g_SavePassword Then g_Password = ""

        ' The file holds the password protected for this user (Load reads it back); this object keeps it plain.
        Dim plain As String = g_Password
        ' An empty password is written as an empty string, without protection.
        If plain <> "" Then g_Password = Convert.ToBase64String(ProtectedData.Protect(Text.Encoding.UTF8.GetBytes(plain), Nothing, DataProtectionScope.CurrentUser))
        formatter.Serialize(stream, Me)
        ' Restoring the plain text keeps the in-memory object usable after saving.
        g_Password = plain
        ' serialize the object 
        stream.Close()
        ' close a file 
    End Sub
End Class

Friend Class ListViewItemAscComparer
    Implements IComparer

    ''' <summary>
    ''' Index into each ListViewItem's SubItems; it must be a valid column for every compared row.
    ''' </summary>
    Public col As Integer

    Public Sub New()

        col = 0
    End Sub

    Public Sub New(ByVal column As Integer)
        col = column
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) _
       As Integer Implements IComparer.Compare
        Select Case col
            Case 3
                ' Column 3 text is parsed with CDate, so text that isn't a date throws instead of
                ' sorting.
                Return DateTime.Compare(CDate(CType(x, ListViewItem).SubItems(col).Text), _
                                        CDate(CType(y, ListViewItem).SubItems(col).Text))
            Case Else
                Return [String].Compare(CType(x, ListViewItem).SubItems(col).Text, _
                                        CType(y, ListViewItem).SubItems(col).Text)
        End Select
    End Function
End Class

Friend Class ListViewItemDesComparer
    Implements IComparer

    Public col As Integer

    Public Sub New()
        col = 0
    End Sub

    Public Sub New(ByVal column As Integer)
        col = column
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) _
       As Integer Implements IComparer.Compare
        Select Case col
            Case 3
                Return DateTime.Compare(CDate(CType(y, ListViewItem).SubItems(col).Text), _
                                        CDate(CType(x, ListViewItem).SubItems(col).Text))
            Case Else
                ' x and y are swapped relative to the ascending comparer, so for x "a" and y "b"
                ' the result is positive and "b" sorts first.
                Return [String].Compare(CType(y, ListViewItem).SubItems(col).Text, _
                                        CType(x, ListViewItem).SubItems(col).Text)
        End Select
    End Function
End Class
