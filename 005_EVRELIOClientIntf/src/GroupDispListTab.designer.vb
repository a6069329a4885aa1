<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GroupDispListTab
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents GroupsList As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents TextLabel1 As System.Windows.Forms.Label
    Friend WithEvents TextLabel2 As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupsList = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.TextLabel1 = New System.Windows.Forms.Label
        Me.TextLabel2 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(0, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 16)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Description"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(0, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 16)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Name"
        '
        'GroupsList
        '
        Me.GroupsList.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1})
        Me.GroupsList.Enabled = False
        Me.GroupsList.Location = New System.Drawing.Point(8, 104)
        Me.GroupsList.Name = "GroupsList"
        Me.GroupsList.Size = New System.Drawing.Size(256, 176)
        Me.GroupsList.TabIndex = 2
        Me.GroupsList.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "Users"
        Me.ColumnHeader1.Width = 251
        '
        'TextLabel1
        '
        Me.TextLabel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.TextLabel1.Location = New System.Drawing.Point(8, 24)
        Me.TextLabel1.Name = "TextLabel1"
        Me.TextLabel1.Size = New System.Drawing.Size(112, 16)
        Me.TextLabel1.TabIndex = 9
        '
        'TextLabel2
        '
        Me.TextLabel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.TextLabel2.Location = New System.Drawing.Point(8, 72)
        Me.TextLabel2.Name = "TextLabel2"
        Me.TextLabel2.Size = New System.Drawing.Size(248, 16)
        Me.TextLabel2.TabIndex = 10
        '
        'GroupDispListTab
        '
        Me.Controls.Add(Me.TextLabel2)
        Me.Controls.Add(Me.TextLabel1)
        Me.Controls.Add(Me.GroupsList)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Name = "GroupDispListTab"
        Me.Size = New System.Drawing.Size(272, 288)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
