Imports EVRELIO.DataBase
Imports EVRELIO.Strucks
Imports EVRELIO.Strucks.Strucks

''' <summary>
''' Edits one option. On OK it validates and writes to the database, and it stays open when a check
''' fails.
''' </summary>
Public Class OptionsDlg

    Public m_Option As OPTION_INFO
    Private db As AlertDBRemote
    Private SaveName As String
    Private SaveNumber As String
    Private ModifyBit As Boolean = False

    Public Sub New(ByRef dbaseptr As AlertDBRemote, ByVal cat As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        m_Option = New OPTION_INFO()
        m_Option.Category = cat
        db = dbaseptr
    End Sub

    'allow modify
    Public Sub New(ByRef dbaseptr As AlertDBRemote, ByRef op As OPTION_INFO)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        ' A copy, so values that a failed check rejects never reach the caller's record.
        m_Option = New OPTION_INFO(op.Category, op.Type, op.Parm1, op.Description)
        db = dbaseptr
        ' The old name is the key ModOption updates. The old number may be kept without a
        ' duplicate error.
        SaveName = op.Type
        SaveNumber = op.Parm1
        ModifyBit = True
    End Sub

    Private Sub OptionsDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        TextBox1.Text = m_Option.Type
        TextBox2.Text = m_Option.Parm1
        TextBox3.Text = m_Option.Description
    End Sub
    '
    'Do Add or Modify
    '
    'don not allow dup names for same category on modify
    'when add duplicate
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Dim optnfo As OPTION_INFO
        Dim op As OPTION_INFO
        Dim ops As OPTION_INFO()

        ' Names are stored uppercase, so "pager" is saved as "PAGER".
        m_Option.Type = TextBox1.Text.ToUpper()	 'name
        m_Option.Parm1 = TextBox2.Text			 'number
        m_Option.Description = TextBox3.Text
        'editino duplicate number
        'duplicates only allowed between modifyed
        ops = db.GetAllOptions(m_Option.Category)
        If ops IsNot Nothing Then
            For Each op In ops
                ' Another option with this number but a different name is a duplicate, unless the
                ' number is the one held before the edit.
                If ((op.Parm1 = m_Option.Parm1) And op.Type <> m_Option.Type) Then
                    If (op.Parm1 <> SaveNumber) Then		'on modify may be same
                        MsgBox("Duplicate " + Label2.Text + " " + m_Option.Parm1, MsgBoxStyle.Information, "Error")
                        Exit Sub
                    End If
                End If
            Next
        End If
        If (ModifyBit = True) Then
            ' A new name must not be another option's.
            If String.Compare(m_Option.Type, SaveName, True) <> 0 AndAlso Not db.GetOption(m_Option.Category, m_Option.Type) Is Nothing Then
                MsgBox(Label1.Text + " " + m_Option.Type + " Already exis", MsgBoxStyle.Information, "Error")
                Exit Sub
            End If
            db.ModOption(m_Option.Category, SaveName, m_Option)
        Else
            optnfo = db.GetOption(m_Option.Category, m_Option.Type)
            If optnfo Is Nothing Then
                db.AddOption(m_Option)
            Else
                MsgBox(Label1.Text + " " + m_Option.Type + " Already exis", MsgBoxStyle.Information, "Error")
                Exit Sub
            End If
        End If
        ' Callers act only on DialogResult.OK.
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
End Class
