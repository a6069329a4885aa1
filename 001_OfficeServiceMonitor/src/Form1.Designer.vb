Partial Class Form1

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenu
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.AlertServiceMonitorToolStripMenuItem = New System.Windows.Forms.MenuItem
        Me.ExitToolStripMenuItem = New System.Windows.Forms.MenuItem
        Me.SysIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.FilesToolStripMenuItem = New System.Windows.Forms.MenuItem
        Me.CloseToolStripMenuItem = New System.Windows.Forms.MenuItem
        Me.BtnInstall = New System.Windows.Forms.Button
        Me.btnState = New System.Windows.Forms.Button
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.LogText = New System.Windows.Forms.TextBox
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.StatusBarPanel1 = New System.Windows.Forms.StatusBarPanel
        Me.StatusBarPanel2 = New System.Windows.Forms.StatusBarPanel
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.BtnRemote = New System.Windows.Forms.Button
        Me.BtnTrace = New System.Windows.Forms.Button
        Me.BtnOption = New System.Windows.Forms.Button
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2, Me.MenuItem3})
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 0
        Me.MenuItem2.Text = "Office Messenger Monitor"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 1
        Me.MenuItem3.Text = "Exit"
        '
        'AlertServiceMonitorToolStripMenuItem
        '
        Me.AlertServiceMonitorToolStripMenuItem.Index = -1
        Me.AlertServiceMonitorToolStripMenuItem.Text = "Alert Service Monitor"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Index = -1
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'SysIcon
        '
        Me.SysIcon.ContextMenu = Me.ContextMenuStrip1
        Me.SysIcon.Icon = CType(resources.GetObject("SysIcon.Icon"), System.Drawing.Icon)
        Me.SysIcon.Text = "NotifyIcon1"
        Me.SysIcon.Visible = True
        '
        'FilesToolStripMenuItem
        '
        Me.FilesToolStripMenuItem.Index = -1
        Me.FilesToolStripMenuItem.Text = ""
        '
        'CloseToolStripMenuItem
        '
        Me.CloseToolStripMenuItem.Index = -1
        Me.CloseToolStripMenuItem.Text = ""
        '
        'BtnInstall
        '
        Me.BtnInstall.Location = New System.Drawing.Point(13, 8)
        Me.BtnInstall.Name = "BtnInstall"
        Me.BtnInstall.TabIndex = 2
        Me.BtnInstall.Text = "Install"
        '
        'btnState
        '
        Me.btnState.Location = New System.Drawing.Point(12, 48)
        Me.btnState.Name = "btnState"
        Me.btnState.TabIndex = 3
        Me.btnState.Text = "Start"
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Location = New System.Drawing.Point(100, 8)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(427, 312)
        Me.TabControl1.TabIndex = 9
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.LogText)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(419, 286)
        Me.TabPage5.TabIndex = 0
        Me.TabPage5.Text = "Status"
        '
        'LogText
        '
        Me.LogText.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LogText.Location = New System.Drawing.Point(0, 0)
        Me.LogText.Multiline = True
        Me.LogText.Name = "LogText"
        Me.LogText.Size = New System.Drawing.Size(419, 286)
        Me.LogText.TabIndex = 0
        Me.LogText.Text = ""
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 323)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.StatusBarPanel1, Me.StatusBarPanel2})
        Me.StatusBar1.Size = New System.Drawing.Size(535, 22)
        Me.StatusBar1.TabIndex = 10
        Me.StatusBar1.Text = "1"
        '
        'StatusBarPanel1
        '
        Me.StatusBarPanel1.Text = "StatusBarPanel1"
        Me.StatusBarPanel1.Width = 10
        '
        'StatusBarPanel2
        '
        Me.StatusBarPanel2.Text = "StatusBarPanel2"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 5000
        '
        'BtnRemote
        '
        Me.BtnRemote.Location = New System.Drawing.Point(8, 256)
        Me.BtnRemote.Name = "BtnRemote"
        Me.BtnRemote.Size = New System.Drawing.Size(72, 48)
        Me.BtnRemote.TabIndex = 11
        Me.BtnRemote.Text = "Connect to Standalone Server"
        '
        'BtnTrace
        '
        Me.BtnTrace.Location = New System.Drawing.Point(8, 152)
        Me.BtnTrace.Name = "BtnTrace"
        Me.BtnTrace.TabIndex = 12
        Me.BtnTrace.Text = "Trace"
        Me.BtnTrace.Visible = False
        '
        'BtnOption
        '
        Me.BtnOption.Location = New System.Drawing.Point(8, 120)
        Me.BtnOption.Name = "BtnOption"
        Me.BtnOption.TabIndex = 13
        Me.BtnOption.Text = "Config File"
        Me.BtnOption.Visible = False
        '
        'Timer2
        '
        Me.Timer2.Interval = 60000
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(535, 345)
        Me.Controls.Add(Me.BtnOption)
        Me.Controls.Add(Me.BtnTrace)
        Me.Controls.Add(Me.BtnRemote)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.btnState)
        Me.Controls.Add(Me.BtnInstall)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Office Messenger Service Monitor"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        CType(Me.StatusBarPanel1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StatusBarPanel2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents btnState As System.Windows.Forms.Button
    Friend WithEvents BtnOption As System.Windows.Forms.Button
    Friend WithEvents BtnTrace As System.Windows.Forms.Button
    Friend WithEvents StatusBarPanel1 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents StatusBarPanel2 As System.Windows.Forms.StatusBarPanel
    Friend WithEvents LogText As System.Windows.Forms.TextBox
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents BtnRemote As System.Windows.Forms.Button
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenu
    Friend WithEvents AlertServiceMonitorToolStripMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents SysIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents MenuStrip1 As System.Windows.Forms.Menu
    Friend WithEvents FilesToolStripMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents CloseToolStripMenuItem As System.Windows.Forms.MenuItem
    Friend WithEvents BtnInstall As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage

End Class
