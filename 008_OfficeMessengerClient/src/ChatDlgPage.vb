''' <summary>
''' Compose dialog for Send Message, Broadcast, Reply and Forward: recipient combo, subject and
''' body. On OK the entries are copied into m_Name, m_Subject and m_Msg.
''' </summary>
Public Class ChatDlgPage
    Inherits System.Windows.Forms.Form

    Public m_Name As String = ""
    Public m_Subject As String = ""
    Public m_Msg As String = ""

    Public ComboBox1 As New ComboBox
    Public Label11 As New Label
    Public Label1 As New Label
    Public TextBox1 As New TextBox
    Public MsgBox As New RichTextBox
    Public WithEvents OkButton As New Button
    Public CancelBtn As New Button

    Public Sub New(ByVal SessionID As Integer, ByVal uInfo As UserInfo)
        MyBase.New()
        Me.ClientSize = New Size(400, 300)
        Me.StartPosition = FormStartPosition.CenterParent
        Label11.Text = "To:"
        Label11.SetBounds(8, 10, 60, 20)
        ComboBox1.SetBounds(72, 8, 320, 21)
        Label1.Text = "Subject:"
        Label1.SetBounds(8, 38, 60, 20)
        TextBox1.SetBounds(72, 36, 320, 20)
        MsgBox.SetBounds(8, 64, 384, 196)
        OkButton.Text = "Send"
        OkButton.SetBounds(236, 268, 75, 24)
        OkButton.DialogResult = DialogResult.OK
        CancelBtn.Text = "Cancel"
        CancelBtn.SetBounds(317, 268, 75, 24)
        CancelBtn.DialogResult = DialogResult.Cancel
        Me.AcceptButton = OkButton
        Me.CancelButton = CancelBtn
        Me.Controls.AddRange(New Control() {Label11, ComboBox1, Label1, TextBox1, MsgBox, OkButton, CancelBtn})
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
        ' The combo names the recipient; with no entry the name set by the caller stays.
        If ComboBox1.Text <> "" Then m_Name = ComboBox1.Text
        m_Subject = TextBox1.Text
        m_Msg = MsgBox.Text
    End Sub
End Class
