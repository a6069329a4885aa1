<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DayTime
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ptSubmit As System.Windows.Forms.Button
    Friend WithEvents ptCancel As System.Windows.Forms.Button
    Friend WithEvents L1 As System.Windows.Forms.Label
    Friend WithEvents L2 As System.Windows.Forms.Label
    Friend WithEvents L3 As System.Windows.Forms.Label
    Friend WithEvents L4 As System.Windows.Forms.Label
    Friend WithEvents L5 As System.Windows.Forms.Label
    Friend WithEvents L6 As System.Windows.Forms.Label
    Friend WithEvents L7 As System.Windows.Forms.Label
    Friend WithEvents L8 As System.Windows.Forms.Label
    Friend WithEvents L9 As System.Windows.Forms.Label
    Friend WithEvents Ptr As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents monBtn As System.Windows.Forms.Label
    Friend WithEvents tueBtn As System.Windows.Forms.Label
    Friend WithEvents wedBtn As System.Windows.Forms.Label
    Friend WithEvents thrBtn As System.Windows.Forms.Label
    Friend WithEvents friBtn As System.Windows.Forms.Label
    Friend WithEvents satBtn As System.Windows.Forms.Label
    Friend WithEvents sunBtn As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents cntdwn As System.Windows.Forms.Label
    Friend WithEvents UserInfo As System.Windows.Forms.Label
    Friend WithEvents Lbl1 As System.Windows.Forms.Label
    Friend WithEvents Lbl2 As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.ptSubmit = New System.Windows.Forms.Button
        Me.ptCancel = New System.Windows.Forms.Button
        Me.L1 = New System.Windows.Forms.Label
        Me.L2 = New System.Windows.Forms.Label
        Me.L3 = New System.Windows.Forms.Label
        Me.L4 = New System.Windows.Forms.Label
        Me.L5 = New System.Windows.Forms.Label
        Me.L6 = New System.Windows.Forms.Label
        Me.L7 = New System.Windows.Forms.Label
        Me.L8 = New System.Windows.Forms.Label
        Me.L9 = New System.Windows.Forms.Label
        Me.Ptr = New System.Windows.Forms.Label
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.monBtn = New System.Windows.Forms.Label
        Me.tueBtn = New System.Windows.Forms.Label
        Me.wedBtn = New System.Windows.Forms.Label
        Me.thrBtn = New System.Windows.Forms.Label
        Me.friBtn = New System.Windows.Forms.Label
        Me.satBtn = New System.Windows.Forms.Label
        Me.sunBtn = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Lbl1 = New System.Windows.Forms.Label
        Me.Lbl2 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.cntdwn = New System.Windows.Forms.Label
        Me.UserInfo = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'ptSubmit
        '
        Me.ptSubmit.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ptSubmit.Location = New System.Drawing.Point(547, 156)
        Me.ptSubmit.Name = "ptSubmit"
        Me.ptSubmit.Size = New System.Drawing.Size(64, 24)
        Me.ptSubmit.TabIndex = 0
        Me.ptSubmit.Text = "Submit"
        '
        'ptCancel
        '
        Me.ptCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ptCancel.Location = New System.Drawing.Point(547, 186)
        Me.ptCancel.Name = "ptCancel"
        Me.ptCancel.Size = New System.Drawing.Size(64, 24)
        Me.ptCancel.TabIndex = 1
        Me.ptCancel.Text = "Cancel"
        '
        'L1
        '
        Me.L1.Font = New System.Drawing.Font("Arial Black", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L1.Location = New System.Drawing.Point(80, 32)
        Me.L1.Name = "L1"
        Me.L1.Size = New System.Drawing.Size(16, 16)
        Me.L1.TabIndex = 170
        Me.L1.Text = "|"
        Me.L1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'L2
        '
        Me.L2.Font = New System.Drawing.Font("Arial Black", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L2.Location = New System.Drawing.Point(128, 32)
        Me.L2.Name = "L2"
        Me.L2.Size = New System.Drawing.Size(16, 16)
        Me.L2.TabIndex = 171
        Me.L2.Text = "|"
        Me.L2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'L3
        '
        Me.L3.Font = New System.Drawing.Font("Arial Black", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L3.Location = New System.Drawing.Point(176, 32)
        Me.L3.Name = "L3"
        Me.L3.Size = New System.Drawing.Size(16, 16)
        Me.L3.TabIndex = 172
        Me.L3.Text = "|"
        Me.L3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'L4
        '
        Me.L4.Font = New System.Drawing.Font("Arial Black", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L4.Location = New System.Drawing.Point(224, 32)
        Me.L4.Name = "L4"
        Me.L4.Size = New System.Drawing.Size(16, 16)
        Me.L4.TabIndex = 173
        Me.L4.Text = "|"
        Me.L4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'L5
        '
        Me.L5.Font = New System.Drawing.Font("Arial Black", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L5.Location = New System.Drawing.Point(272, 32)
        Me.L5.Name = "L5"
        Me.L5.Size = New System.Drawing.Size(16, 16)
        Me.L5.TabIndex = 174
        Me.L5.Text = "|"
        Me.L5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'L6
        '
        Me.L6.Font = New System.Drawing.Font("Arial Black", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L6.Location = New System.Drawing.Point(320, 32)
        Me.L6.Name = "L6"
        Me.L6.Size = New System.Drawing.Size(16, 16)
        Me.L6.TabIndex = 175
        Me.L6.Text = "|"
        Me.L6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'L7
        '
        Me.L7.Font = New System.Drawing.Font("Arial Black", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L7.Location = New System.Drawing.Point(368, 32)
        Me.L7.Name = "L7"
        Me.L7.Size = New System.Drawing.Size(16, 16)
        Me.L7.TabIndex = 176
        Me.L7.Text = "|"
        Me.L7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'L8
        '
        Me.L8.Font = New System.Drawing.Font("Arial Black", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L8.Location = New System.Drawing.Point(416, 32)
        Me.L8.Name = "L8"
        Me.L8.Size = New System.Drawing.Size(16, 16)
        Me.L8.TabIndex = 177
        Me.L8.Text = "|"
        Me.L8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'L9
        '
        Me.L9.Font = New System.Drawing.Font("Arial Black", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L9.Location = New System.Drawing.Point(464, 32)
        Me.L9.Name = "L9"
        Me.L9.Size = New System.Drawing.Size(16, 16)
        Me.L9.TabIndex = 178
        Me.L9.Text = "|"
        Me.L9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Ptr
        '
        Me.Ptr.AllowDrop = True
        Me.Ptr.Location = New System.Drawing.Point(8, 8)
        Me.Ptr.Name = "Ptr"
        Me.Ptr.Size = New System.Drawing.Size(8, 8)
        Me.Ptr.TabIndex = 180
        Me.Ptr.Visible = False
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 300
        '
        'monBtn
        '
        Me.monBtn.Location = New System.Drawing.Point(8, 64)
        Me.monBtn.Name = "monBtn"
        Me.monBtn.Size = New System.Drawing.Size(64, 16)
        Me.monBtn.TabIndex = 181
        Me.monBtn.Text = "Monday"
        Me.monBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tueBtn
        '
        Me.tueBtn.Location = New System.Drawing.Point(8, 80)
        Me.tueBtn.Name = "tueBtn"
        Me.tueBtn.Size = New System.Drawing.Size(64, 16)
        Me.tueBtn.TabIndex = 182
        Me.tueBtn.Text = "Tuesday"
        Me.tueBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'wedBtn
        '
        Me.wedBtn.Location = New System.Drawing.Point(8, 96)
        Me.wedBtn.Name = "wedBtn"
        Me.wedBtn.Size = New System.Drawing.Size(64, 16)
        Me.wedBtn.TabIndex = 183
        Me.wedBtn.Text = "Wednesday"
        Me.wedBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'thrBtn
        '
        Me.thrBtn.Location = New System.Drawing.Point(8, 112)
        Me.thrBtn.Name = "thrBtn"
        Me.thrBtn.Size = New System.Drawing.Size(64, 16)
        Me.thrBtn.TabIndex = 184
        Me.thrBtn.Text = "Thursday"
        Me.thrBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'friBtn
        '
        Me.friBtn.Location = New System.Drawing.Point(8, 128)
        Me.friBtn.Name = "friBtn"
        Me.friBtn.Size = New System.Drawing.Size(64, 16)
        Me.friBtn.TabIndex = 185
        Me.friBtn.Text = "Friday"
        Me.friBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'satBtn
        '
        Me.satBtn.Location = New System.Drawing.Point(8, 144)
        Me.satBtn.Name = "satBtn"
        Me.satBtn.Size = New System.Drawing.Size(64, 16)
        Me.satBtn.TabIndex = 186
        Me.satBtn.Text = "Saturday"
        Me.satBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'sunBtn
        '
        Me.sunBtn.Location = New System.Drawing.Point(8, 48)
        Me.sunBtn.Name = "sunBtn"
        Me.sunBtn.Size = New System.Drawing.Size(64, 16)
        Me.sunBtn.TabIndex = 187
        Me.sunBtn.Text = "Sunday"
        Me.sunBtn.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(72, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(432, 16)
        Me.Label1.TabIndex = 188
        Me.Label1.Text = "Midnite      3am        6am         9am        Noon        3pm         6pm  " & _
            "       9pm        Midnite"
        '
        'Lbl1
        '
        Me.Lbl1.BackColor = System.Drawing.Color.LightGray
        Me.Lbl1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Lbl1.Location = New System.Drawing.Point(512, 64)
        Me.Lbl1.Name = "Lbl1"
        Me.Lbl1.Size = New System.Drawing.Size(136, 24)
        Me.Lbl1.TabIndex = 190
        Me.Lbl1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Lbl2
        '
        Me.Lbl2.BackColor = System.Drawing.Color.Lime
        Me.Lbl2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Lbl2.Location = New System.Drawing.Point(512, 92)
        Me.Lbl2.Name = "Lbl2"
        Me.Lbl2.Size = New System.Drawing.Size(136, 24)
        Me.Lbl2.TabIndex = 191
        Me.Lbl2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(528, 32)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(114, 16)
        Me.Label6.TabIndex = 193
        Me.Label6.Text = "Color Legend"
        '
        'Timer2
        '
        Me.Timer2.Enabled = True
        '
        'cntdwn
        '
        Me.cntdwn.Location = New System.Drawing.Point(8, 8)
        Me.cntdwn.Name = "cntdwn"
        Me.cntdwn.Size = New System.Drawing.Size(24, 16)
        Me.cntdwn.TabIndex = 194
        '
        'UserInfo
        '
        Me.UserInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.UserInfo.Location = New System.Drawing.Point(83, 167)
        Me.UserInfo.Name = "UserInfo"
        Me.UserInfo.Size = New System.Drawing.Size(397, 57)
        Me.UserInfo.TabIndex = 195
        '
        'DayTime
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(654, 236)
        Me.ControlBox = False
        Me.Controls.Add(Me.UserInfo)
        Me.Controls.Add(Me.cntdwn)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Lbl2)
        Me.Controls.Add(Me.Lbl1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.sunBtn)
        Me.Controls.Add(Me.satBtn)
        Me.Controls.Add(Me.friBtn)
        Me.Controls.Add(Me.thrBtn)
        Me.Controls.Add(Me.wedBtn)
        Me.Controls.Add(Me.tueBtn)
        Me.Controls.Add(Me.monBtn)
        Me.Controls.Add(Me.Ptr)
        Me.Controls.Add(Me.L9)
        Me.Controls.Add(Me.L8)
        Me.Controls.Add(Me.L7)
        Me.Controls.Add(Me.L6)
        Me.Controls.Add(Me.L5)
        Me.Controls.Add(Me.L4)
        Me.Controls.Add(Me.L3)
        Me.Controls.Add(Me.L2)
        Me.Controls.Add(Me.L1)
        Me.Controls.Add(Me.ptCancel)
        Me.Controls.Add(Me.ptSubmit)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Name = "DayTime"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Day N Times"
        Me.ResumeLayout(False)

    End Sub
End Class
