Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar

    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents SysIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents ContextMenu1 As System.Windows.Forms.ContextMenu
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents ConnectTimer As System.Windows.Forms.Timer
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents ConnectMenu As System.Windows.Forms.MenuItem
    Friend WithEvents TreeMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents SmallImageList As System.Windows.Forms.ImageList
    Friend WithEvents LargeImageList As System.Windows.Forms.ImageList
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents RtfCtl As System.Windows.Forms.RichTextBox
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents SubjectCtl As System.Windows.Forms.Label
    Friend WithEvents FromCtl As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Splitter2 As System.Windows.Forms.Splitter
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents ListCtl As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ContextMenu2 As System.Windows.Forms.ContextMenu
    Friend WithEvents ToolBarImageList As System.Windows.Forms.ImageList
    Friend WithEvents ToolButtonConnect As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolButtonFwd As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolButtonReply As System.Windows.Forms.ToolBarButton
    Friend WithEvents ToolButtonDelete As System.Windows.Forms.ToolBarButton
    Friend WithEvents DeleteListCtlMenu As System.Windows.Forms.MenuItem
    Friend WithEvents ReplyListCtlMenu As System.Windows.Forms.MenuItem
    Friend WithEvents ReadListCtlMenu As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents TreeImageList As System.Windows.Forms.ImageList

    Protected TbimageList1 As System.Windows.Forms.ImageList

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.ConnectMenu = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.StatusBar1 = New System.Windows.Forms.StatusBar
        Me.ToolBar1 = New System.Windows.Forms.ToolBar
        Me.ToolButtonConnect = New System.Windows.Forms.ToolBarButton
        Me.ToolButtonFwd = New System.Windows.Forms.ToolBarButton
        Me.ToolButtonReply = New System.Windows.Forms.ToolBarButton
        Me.ToolButtonDelete = New System.Windows.Forms.ToolBarButton
        Me.ToolBarImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Panel4 = New System.Windows.Forms.Panel
        Me.Panel5 = New System.Windows.Forms.Panel
        Me.RtfCtl = New System.Windows.Forms.RichTextBox
        Me.Panel6 = New System.Windows.Forms.Panel
        Me.SubjectCtl = New System.Windows.Forms.Label
        Me.FromCtl = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.Splitter2 = New System.Windows.Forms.Splitter
        Me.Panel7 = New System.Windows.Forms.Panel
        Me.ListCtl = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader4 = New System.Windows.Forms.ColumnHeader
        Me.ContextMenu2 = New System.Windows.Forms.ContextMenu
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.ReplyListCtlMenu = New System.Windows.Forms.MenuItem
        Me.DeleteListCtlMenu = New System.Windows.Forms.MenuItem
        Me.ReadListCtlMenu = New System.Windows.Forms.MenuItem
        Me.LargeImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.SmallImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.TreeView1 = New System.Windows.Forms.TreeView
        Me.TreeMenu = New System.Windows.Forms.ContextMenu
        Me.TreeImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.SysIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenu1 = New System.Windows.Forms.ContextMenu
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.ConnectTimer = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.Panel7.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.ConnectMenu, Me.MenuItem6})
        Me.MenuItem1.Text = "Action"
        '
        'ConnectMenu
        '
        Me.ConnectMenu.Index = 0
        Me.ConnectMenu.Text = "Connect"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 1
        Me.MenuItem6.Text = "Options"
        '
        'StatusBar1
        '
        Me.StatusBar1.Location = New System.Drawing.Point(0, 307)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Size = New System.Drawing.Size(528, 22)
        Me.StatusBar1.TabIndex = 0
        Me.StatusBar1.Text = "Disconnected"
        '
        'ToolBar1
        '
        Me.ToolBar1.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.ToolButtonConnect, Me.ToolButtonFwd, Me.ToolButtonReply, Me.ToolButtonDelete})
        Me.ToolBar1.DropDownArrows = True
        Me.ToolBar1.ImageList = Me.ToolBarImageList
        Me.ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.ToolBar1.Name = "ToolBar1"
        Me.ToolBar1.ShowToolTips = True
        Me.ToolBar1.Size = New System.Drawing.Size(528, 44)
        Me.ToolBar1.TabIndex = 1
        '
        'ToolButtonConnect
        '
        Me.ToolButtonConnect.ImageIndex = 0
        Me.ToolButtonConnect.ToolTipText = "Connect to Alert Service"
        '
        'ToolButtonFwd
        '
        Me.ToolButtonFwd.ImageIndex = 2
        Me.ToolButtonFwd.ToolTipText = "Forward Message to User"
        '
        'ToolButtonReply
        '
        Me.ToolButtonReply.ImageIndex = 3
        Me.ToolButtonReply.ToolTipText = "Reply to User or System"
        '
        'ToolButtonDelete
        '
        Me.ToolButtonDelete.ImageIndex = 4
        Me.ToolButtonDelete.ToolTipText = "Delete Message(s)"
        '
        'ToolBarImageList
        '
        Me.ToolBarImageList.ImageSize = New System.Drawing.Size(32, 32)
        Me.ToolBarImageList.ImageStream = CType(resources.GetObject("ToolBarImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ToolBarImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.Panel3)
        Me.Panel1.Controls.Add(Me.Splitter1)
        Me.Panel1.Controls.Add(Me.Panel2)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 44)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(528, 263)
        Me.Panel1.TabIndex = 2
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.Panel4)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(147, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(381, 263)
        Me.Panel3.TabIndex = 2
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.Panel5)
        Me.Panel4.Controls.Add(Me.Splitter2)
        Me.Panel4.Controls.Add(Me.Panel7)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(381, 263)
        Me.Panel4.TabIndex = 2
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.RtfCtl)
        Me.Panel5.Controls.Add(Me.Panel6)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(0, 103)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(381, 160)
        Me.Panel5.TabIndex = 2
        '
        'RtfCtl
        '
        Me.RtfCtl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RtfCtl.Location = New System.Drawing.Point(0, 40)
        Me.RtfCtl.Name = "RtfCtl"
        Me.RtfCtl.Size = New System.Drawing.Size(381, 120)
        Me.RtfCtl.TabIndex = 1
        Me.RtfCtl.Text = "There is no message selected."
        '
        'Panel6
        '
        Me.Panel6.Controls.Add(Me.SubjectCtl)
        Me.Panel6.Controls.Add(Me.FromCtl)
        Me.Panel6.Controls.Add(Me.Label2)
        Me.Panel6.Controls.Add(Me.Label1)
        Me.Panel6.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel6.Location = New System.Drawing.Point(0, 0)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(381, 40)
        Me.Panel6.TabIndex = 0
        '
        'SubjectCtl
        '
        Me.SubjectCtl.Location = New System.Drawing.Point(56, 24)
        Me.SubjectCtl.Name = "SubjectCtl"
        Me.SubjectCtl.Size = New System.Drawing.Size(168, 16)
        Me.SubjectCtl.TabIndex = 3
        Me.SubjectCtl.Text = "-------------------------------------"
        '
        'FromCtl
        '
        Me.FromCtl.Location = New System.Drawing.Point(56, 8)
        Me.FromCtl.Name = "FromCtl"
        Me.FromCtl.Size = New System.Drawing.Size(168, 16)
        Me.FromCtl.TabIndex = 2
        Me.FromCtl.Text = "-------------------------------------"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 16)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Subject"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "From"
        '
        'Splitter2
        '
        Me.Splitter2.Dock = System.Windows.Forms.DockStyle.Top
        Me.Splitter2.Location = New System.Drawing.Point(0, 100)
        Me.Splitter2.Name = "Splitter2"
        Me.Splitter2.Size = New System.Drawing.Size(381, 3)
        Me.Splitter2.TabIndex = 1
        Me.Splitter2.TabStop = False
        '
        'Panel7
        '
        Me.Panel7.Controls.Add(Me.ListCtl)
        Me.Panel7.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel7.Location = New System.Drawing.Point(0, 0)
        Me.Panel7.Name = "Panel7"
        Me.Panel7.Size = New System.Drawing.Size(381, 100)
        Me.Panel7.TabIndex = 0
        '
        'ListCtl
        '
        Me.ListCtl.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3, Me.ColumnHeader4})
        Me.ListCtl.ContextMenu = Me.ContextMenu2
        Me.ListCtl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ListCtl.FullRowSelect = True
        Me.ListCtl.LargeImageList = Me.LargeImageList
        Me.ListCtl.Location = New System.Drawing.Point(0, 0)
        Me.ListCtl.Name = "ListCtl"
        Me.ListCtl.Size = New System.Drawing.Size(381, 100)
        Me.ListCtl.SmallImageList = Me.SmallImageList
        Me.ListCtl.Sorting = System.Windows.Forms.SortOrder.Ascending
        Me.ListCtl.TabIndex = 0
        Me.ListCtl.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = "!"
        Me.ColumnHeader1.Width = 18
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "From"
        Me.ColumnHeader2.Width = 66
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Subject"
        Me.ColumnHeader3.Width = 150
        '
        'ColumnHeader4
        '
        Me.ColumnHeader4.Text = "Received"
        Me.ColumnHeader4.Width = 144
        '
        'ContextMenu2
        '
        Me.ContextMenu2.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem2, Me.ReplyListCtlMenu, Me.DeleteListCtlMenu, Me.ReadListCtlMenu})
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 0
        Me.MenuItem2.Text = "Forward"
        '
        'ReplyListCtlMenu
        '
        Me.ReplyListCtlMenu.Index = 1
        Me.ReplyListCtlMenu.Text = "Reply"
        '
        'DeleteListCtlMenu
        '
        Me.DeleteListCtlMenu.Index = 2
        Me.DeleteListCtlMenu.Text = "Delete"
        '
        'ReadListCtlMenu
        '
        Me.ReadListCtlMenu.Index = 3
        Me.ReadListCtlMenu.Text = "Mark as Read"
        '
        'LargeImageList
        '
        Me.LargeImageList.ImageSize = New System.Drawing.Size(32, 32)
        Me.LargeImageList.ImageStream = CType(resources.GetObject("LargeImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.LargeImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'SmallImageList
        '
        Me.SmallImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.SmallImageList.ImageStream = CType(resources.GetObject("SmallImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SmallImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'Splitter1
        '
        Me.Splitter1.Location = New System.Drawing.Point(144, 0)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(3, 263)
        Me.Splitter1.TabIndex = 1
        Me.Splitter1.TabStop = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.TreeView1)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(144, 263)
        Me.Panel2.TabIndex = 0
        '
        'TreeView1
        '
        Me.TreeView1.ContextMenu = Me.TreeMenu
        Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TreeView1.ImageList = Me.TreeImageList
        Me.TreeView1.Location = New System.Drawing.Point(0, 0)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.Size = New System.Drawing.Size(144, 263)
        Me.TreeView1.TabIndex = 0
        '
        'TreeImageList
        '
        Me.TreeImageList.ImageSize = New System.Drawing.Size(16, 16)
        Me.TreeImageList.ImageStream = CType(resources.GetObject("TreeImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.TreeImageList.TransparentColor = System.Drawing.Color.Transparent
        '
        'SysIcon
        '
        Me.SysIcon.ContextMenu = Me.ContextMenu1
        Me.SysIcon.Icon = CType(resources.GetObject("SysIcon.Icon"), System.Drawing.Icon)
        Me.SysIcon.Text = "SysIcon"
        Me.SysIcon.Visible = True
        '
        'ContextMenu1
        '
        Me.ContextMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem4, Me.MenuItem5})
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 0
        Me.MenuItem4.Text = "Open"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 1
        Me.MenuItem5.Text = "Exit"
        '
        'ConnectTimer
        '
        Me.ConnectTimer.Interval = 500
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(528, 329)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ToolBar1)
        Me.Controls.Add(Me.StatusBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.MainMenu1
        Me.Name = "Form1"
        Me.Text = "Office Messenger Client V.0.7"
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.Panel7.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
