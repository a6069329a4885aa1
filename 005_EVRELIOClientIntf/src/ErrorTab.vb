' Displays one error map from the database as read-only labels: its name, description, notify
' list, category type and, for codes above 2, its error type. The constructor taking a name does
' all the loading through the database handle set by the simpler constructor. GetErrorMap hands
' back the loaded record, or Nothing when the name was not found.
Imports EVRELIO.Strucks.Strucks
Imports System.Windows.Forms
Imports EVRELIO.DataBase

Public Class ErrorTab
    Inherits System.Windows.Forms.UserControl

    Dim db As AlertDBRemote
    Dim gMap As ERRORMAP_INFO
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
        Dim option_used As OPTION_INFO
        Try
            ' When the map is missing, the labels keep their designer text, Status stays 0 and
            ' GetErrorMap returns Nothing.
            gMap = db.GetErrorsMap(name)
            If gMap Is Nothing Then
                MessageBox.Show("ErrorMap " & name & " Not Found!", "", MessageBoxButtons.OK)
                Exit Sub
            End If
            Status = 1
            OldName = gMap.name

            TextLabel1.Text = gMap.Name
            TextLabel4.Text = gMap.Description
            Label6.Text = gMap.NotifyList

            option_used = db.GetOption("CategoryType", gMap.Category)
            If Not option_used Is Nothing Then
                TextLabel2.Text = option_used.Type 
            end if
            ' Codes of 2 or less hide the error-type row. A higher code looks up an "ErrorType"
            ' option and appends the code to Label2; for example, code 5 adds " (5)".
            If gMap.ErrorCode > 2 Then
                option_used = db.GetOption("ErrorType", gMap.ErrorCode)
                Label2.Text = Label2.Text & " "c & "(" & gMap.ErrorCode & ")"
                If Not option_used Is Nothing Then
                    TextLabel3.text = option_used.Type
                End If
            Else
                Label2.Visible = False
                TextLabel3.Visible = False
            End If

            Catch ex As Exception
            MessageBox.Show(ex.Message, "ErrorMap " & name, MessageBoxButtons.OK)
       End Try
    End Sub

    Public Function GetErrorMap() As ERRORMAP_INFO
        Return gMap
    End Function
End Class
