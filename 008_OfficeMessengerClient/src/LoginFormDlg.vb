' Edits login and option settings in a dialog: the constructor loads a MySettings into the
' controls, Button1 writes the controls into the separate Op object, and Button4 expands or
' collapses the window.
Imports System.Runtime.Serialization.Formatters.Binary

Public Class LoginFormDlg
    ''' <summary>
    ''' Filled only by Button1_Click; before that it carries just the file name copied from the
    ''' settings passed in.
    ''' </summary>
    Public Op As New MySettings

    Public Sub New(ByVal Optis As MySettings)
        MyBase.New()

        Op.FName = Optis.FName
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Dim temp As System.Drawing.Size
        temp = Me.Size
        ' 262 is the collapsed height, the same value Button4_Click restores.
        temp.Height = 262
        Me.Size = temp
        TextBox1.Text = Optis.g_Username
        TextBox2.Text = Optis.g_Password
        TextBox3.Text = Optis.g_Address
        TextBox4.Text = Optis.g_Port
        If Optis.g_SavePassword Then CheckBox1.Checked = True
        If Optis.g_AutoConnect Then CheckBox2.Checked = True
        If Optis.g_MimAtStartup Then CheckBox3.Checked = True
        If Optis.g_RunAtStartup Then CheckBox4.Checked = True
        If Optis.g_IconInTaskBar Then CheckBox5.Checked = True
        If Optis.g_Sound Then CheckBox6.Checked = True
        If Optis.g_ApplicationTree Then CheckBox8.Checked = True
        If Optis.g_KeepOnScreen Then CheckBox7.Checked = True
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' The user name is stored upper-cased, whatever case was typed.
        Op.g_Username = TextBox1.Text.ToUpper
        Op.g_Password = TextBox2.Text
        Op.g_Address = TextBox3.Text
        Op.g_Port = TextBox4.Text
        Op.g_SavePassword = CheckBox1.Checked
        Op.g_AutoConnect = CheckBox2.Checked
        Op.g_MimAtStartup = CheckBox3.Checked
        Op.g_RunAtStartup = CheckBox4.Checked
        Op.g_IconInTaskBar = CheckBox5.Checked
        Op.g_Sound = CheckBox6.Checked
        Op.g_ApplicationTree = CheckBox8.Checked
        Op.g_KeepOnScreen = CheckBox7.Checked

    End Sub

    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim temp As System.Drawing.Size
        temp = Me.Size
        ' The caption doubles as the state flag: while it reads "Options >>" a click grows the
        ' form to 396 and flips the caption, and the next click shrinks it back to 262.
        If Button4.Text = "Options >>" Then
            temp.Height = 396
            Button4.Text = "Options <<"
        Else
            temp.Height = 262
            Button4.Text = "Options >>"
        End If
        Me.Size = temp
    End Sub
End Class
