<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ErrorTab
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents TextLabel1 As System.Windows.Forms.Label
    Friend WithEvents TextLabel2 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextLabel3 As System.Windows.Forms.Label
    Friend WithEvents TextLabel4 As System.Windows.Forms.Label

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.TextLabel1 = New System.Windows.Forms.Label
        Me.TextLabel2 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.TextLabel3 = New System.Windows.Forms.Label
        Me.TextLabel4 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(34, 16)
        Me.Label1.TabIndex = 25
        Me.Label1.Text = "Name"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(9, 135)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(61, 16)
        Me.Label5.TabIndex = 23
        Me.Label5.Text = "Description"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(11, 192)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(54, 16)
        Me.Label4.TabIndex = 21
        Me.Label4.Text = "Notify List"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(50, 16)
        Me.Label3.TabIndex = 20
        Me.Label3.Text = "Category"
        '
        'Label6
        '
        Me.Label6.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label6.Enabled = False
        Me.Label6.Location = New System.Drawing.Point(64, 205)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(256, 76)
        Me.Label6.TabIndex = 4
        '
        'TextLabel1
        '
        Me.TextLabel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.TextLabel1.Location = New System.Drawing.Point(64, 8)
        Me.TextLabel1.Name = "TextLabel1"
        Me.TextLabel1.TabIndex = 26
        '
        'TextLabel2
        '
        Me.TextLabel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.TextLabel2.Location = New System.Drawing.Point(64, 40)
        Me.TextLabel2.Name = "TextLabel2"
        Me.TextLabel2.TabIndex = 27
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Special Error Code"
        '
        'TextLabel3
        '
        Me.TextLabel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.TextLabel3.Location = New System.Drawing.Point(64, 104)
        Me.TextLabel3.Name = "TextLabel3"
        Me.TextLabel3.Size = New System.Drawing.Size(168, 23)
        Me.TextLabel3.TabIndex = 29
        '
        'TextLabel4
        '
        Me.TextLabel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.TextLabel4.Location = New System.Drawing.Point(64, 160)
        Me.TextLabel4.Name = "TextLabel4"
        Me.TextLabel4.Size = New System.Drawing.Size(248, 23)
        Me.TextLabel4.TabIndex = 30
        '
        'ErrorTab
        '
        Me.Controls.Add(Me.TextLabel4)
        Me.Controls.Add(Me.TextLabel3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextLabel2)
        Me.Controls.Add(Me.TextLabel1)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Name = "ErrorTab"
        Me.Size = New System.Drawing.Size(347, 299)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label

End Class
