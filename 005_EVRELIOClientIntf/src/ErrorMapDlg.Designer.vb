<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ErrorMapDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.TxtName = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.TxtDescription = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.CmbCategory = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.CmbErrorCode = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.LblNotifyList = New System.Windows.Forms.Label
        Me.BtnNotifyList = New System.Windows.Forms.Button
        Me.BtnCancel = New System.Windows.Forms.Button
        Me.BtnSave = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Name"
        '
        'TxtName
        '
        Me.TxtName.Location = New System.Drawing.Point(122, 12)
        Me.TxtName.Name = "TxtName"
        Me.TxtName.Size = New System.Drawing.Size(226, 20)
        Me.TxtName.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 43)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Description"
        '
        'TxtDescription
        '
        Me.TxtDescription.Location = New System.Drawing.Point(122, 40)
        Me.TxtDescription.Name = "TxtDescription"
        Me.TxtDescription.Size = New System.Drawing.Size(226, 20)
        Me.TxtDescription.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 71)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Category"
        '
        'CmbCategory
        '
        Me.CmbCategory.Location = New System.Drawing.Point(122, 68)
        Me.CmbCategory.Name = "CmbCategory"
        Me.CmbCategory.Size = New System.Drawing.Size(226, 20)
        Me.CmbCategory.TabIndex = 2
        Me.CmbCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 99)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Error Code"
        '
        'CmbErrorCode
        '
        Me.CmbErrorCode.Location = New System.Drawing.Point(122, 96)
        Me.CmbErrorCode.Name = "CmbErrorCode"
        Me.CmbErrorCode.Size = New System.Drawing.Size(226, 20)
        Me.CmbErrorCode.TabIndex = 3
        Me.CmbErrorCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 127)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Notify List"
        '
        'LblNotifyList
        '
        Me.LblNotifyList.Location = New System.Drawing.Point(122, 124)
        Me.LblNotifyList.Name = "LblNotifyList"
        Me.LblNotifyList.Size = New System.Drawing.Size(226, 40)
        Me.LblNotifyList.TabIndex = 4
        Me.LblNotifyList.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        '
        'BtnNotifyList
        '
        Me.BtnNotifyList.Location = New System.Drawing.Point(12, 172)
        Me.BtnNotifyList.Name = "BtnNotifyList"
        Me.BtnNotifyList.Size = New System.Drawing.Size(120, 23)
        Me.BtnNotifyList.TabIndex = 5
        Me.BtnNotifyList.Text = "Notify List"
        '
        'BtnCancel
        '
        Me.BtnCancel.Location = New System.Drawing.Point(267, 207)
        Me.BtnCancel.Name = "BtnCancel"
        Me.BtnCancel.Size = New System.Drawing.Size(75, 23)
        Me.BtnCancel.TabIndex = 7
        Me.BtnCancel.Text = "Cancel"
        Me.BtnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        '
        'BtnSave
        '
        Me.BtnSave.Location = New System.Drawing.Point(186, 207)
        Me.BtnSave.Name = "BtnSave"
        Me.BtnSave.Size = New System.Drawing.Size(75, 23)
        Me.BtnSave.TabIndex = 6
        Me.BtnSave.Text = "Save"
        '
        'ErrorMapDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(360, 243)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtDescription)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CmbCategory)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.CmbErrorCode)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.LblNotifyList)
        Me.Controls.Add(Me.BtnNotifyList)
        Me.Controls.Add(Me.BtnCancel)
        Me.Controls.Add(Me.BtnSave)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Name = "ErrorMapDlg"
        Me.Text = "Error Map"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtName As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtDescription As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CmbCategory As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents CmbErrorCode As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LblNotifyList As System.Windows.Forms.Label
    Friend WithEvents BtnNotifyList As System.Windows.Forms.Button
    Friend WithEvents BtnCancel As System.Windows.Forms.Button
    Friend WithEvents BtnSave As System.Windows.Forms.Button

End Class
