''' <summary>
''' Asks for the new password when the server says the user's password must be changed.
''' </summary>
Public Class ChangePasswordDlg

    Public Sub New(ByVal UserName As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        Label1.Text = "New password for " & UserName
    End Sub

    ''' <summary>
    ''' The new password, read after ShowDialog returns OK.
    ''' </summary>
    Public ReadOnly Property Password() As String
        Get
            Return TextBox1.Text
        End Get
    End Property
End Class
