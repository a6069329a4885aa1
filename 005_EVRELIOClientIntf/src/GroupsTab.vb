' Editable group view: the name constructor copies the database record into two text boxes and
' keeps its original name. GetGroup returns that record, or Nothing if it was not found.
Imports EVRELIO.Strucks.Strucks
Imports System.Windows.Forms
Imports EVRELIO.DataBase

Public Class GroupsTab
    Inherits System.Windows.Forms.UserControl

    Dim db As AlertDBRemote
    Dim gGroup As GROUP_INFO
    Dim OldName As String
    Dim Status As Integer

    Sub New(ByRef dbaseptr As AlertDBRemote)
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        db = dbaseptr
    End Sub

    Sub New(ByRef dbaseptr As AlertDBRemote, ByRef name As String)
        Me.New(dbaseptr)
		gGroup = db.GetGroup(name)
		If gGroup Is Nothing Then
			' Either answer ends construction with Status left 0.
			MessageBox.Show("Group Not Found?", "", MessageBoxButtons.YesNo)
			Exit Sub
		End If
		OldName = gGroup.name
		Status = 1
		TextBox1.text = gGroup.Name
		TextBox2.text = gGroup.Description
    End Sub

    Public Function GetGroup() As GROUP_INFO
        Return gGroup
    End Function

End Class
