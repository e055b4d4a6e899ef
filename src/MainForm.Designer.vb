Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Private menuViewTable As System.Windows.Forms.MenuItem
    Private mnuEditCopy As System.Windows.Forms.MenuItem
    Private menuItem2 As System.Windows.Forms.MenuItem
    Private mnuWindowTileHorizontal As System.Windows.Forms.MenuItem
    Private splTree As System.Windows.Forms.Splitter
    Private mnuToolsOptions As System.Windows.Forms.MenuItem
    Private mnuTools As System.Windows.Forms.MenuItem
    Private mnuViewByObject As System.Windows.Forms.MenuItem
    Private menuItem5 As System.Windows.Forms.MenuItem
    Private mnuMain As System.Windows.Forms.MainMenu
    Private mnuWindow As System.Windows.Forms.MenuItem
    Private tvMain As System.Windows.Forms.TreeView
    Private sbarMain As System.Windows.Forms.StatusBar
    Private mnuHelp As System.Windows.Forms.MenuItem
    Private mnuHelpAbout As System.Windows.Forms.MenuItem
    Private mnuFileExit As System.Windows.Forms.MenuItem
    Private mnuEdit As System.Windows.Forms.MenuItem
    Private mnuWindowCascade As System.Windows.Forms.MenuItem
    Private mnuFile As System.Windows.Forms.MenuItem
    Private cmMain As System.Windows.Forms.ContextMenu
    Private mnuHelpContents As System.Windows.Forms.MenuItem
    Private mnuWindowArrangeIcons As System.Windows.Forms.MenuItem
    Private tbarMain As System.Windows.Forms.ToolBar
    Private mnuWindowTileVertical As System.Windows.Forms.MenuItem
    Private mnuWindowCloseAll As System.Windows.Forms.MenuItem

    Private Sub InitializeComponent()
        '
        Me.sbarMain = New StatusBar()
        Me.tvMain = New System.Windows.Forms.TreeView
		Me.menuViewTable = New System.Windows.Forms.MenuItem
		Me.menuItem2 = New System.Windows.Forms.MenuItem
		Me.tbarMain = New System.Windows.Forms.ToolBar
		Me.mnuWindowCloseAll = New System.Windows.Forms.MenuItem
		Me.mnuWindowTileVertical = New System.Windows.Forms.MenuItem
		Me.mnuWindowTileHorizontal = New System.Windows.Forms.MenuItem
		Me.mnuWindowArrangeIcons = New System.Windows.Forms.MenuItem
		Me.cmMain = New System.Windows.Forms.ContextMenu
		Me.mnuEditCopy = New System.Windows.Forms.MenuItem
		Me.mnuFileExit = New System.Windows.Forms.MenuItem
		Me.mnuFile = New System.Windows.Forms.MenuItem
		Me.mnuEdit = New System.Windows.Forms.MenuItem
		Me.mnuWindowCascade = New System.Windows.Forms.MenuItem
		Me.mnuWindow = New System.Windows.Forms.MenuItem
		Me.mnuMain = New System.Windows.Forms.MainMenu
		Me.mnuHelpAbout = New System.Windows.Forms.MenuItem
		Me.mnuHelp = New System.Windows.Forms.MenuItem
		Me.menuItem5 = New System.Windows.Forms.MenuItem
		Me.mnuTools = New System.Windows.Forms.MenuItem
		Me.mnuToolsOptions = New System.Windows.Forms.MenuItem
		Me.splTree = New System.Windows.Forms.Splitter
		Me.mnuViewByObject = New System.Windows.Forms.MenuItem
		Me.mnuHelpContents = New System.Windows.Forms.MenuItem
		Me.SuspendLayout()
		'
		'mnuWindowCloseAll
		'
		Me.mnuWindowCloseAll.Index = 5
		Me.mnuWindowCloseAll.Text = "全て閉じる(&X)"
		AddHandler Me.mnuWindowCloseAll.Click, AddressOf Me.mnuWindowCloseAll_Click
		'
		'mnuWindowTileVertical
		'
		Me.mnuWindowTileVertical.Index = 3
		Me.mnuWindowTileVertical.Text = "垂直に並べて表示(&V)"
		AddHandler Me.mnuWindowTileVertical.Click, AddressOf Me.mnuWindowTileVertical_Click
		'
		'tbarMain
		'
		Me.tbarMain.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
		Me.tbarMain.DropDownArrows = True
		Me.tbarMain.Location = New System.Drawing.Point(0, 0)
		Me.tbarMain.Name = "tbarMain"
		Me.tbarMain.ShowToolTips = True
		Me.tbarMain.Size = New System.Drawing.Size(792, 42)
		Me.tbarMain.TabIndex = 6
		Me.tbarMain.Visible = False
		AddHandler Me.tbarMain.ButtonClick, AddressOf Me.toolbar_clicked
		'
		'mnuWindowArrangeIcons
		'
		Me.mnuWindowArrangeIcons.Index = 0
		Me.mnuWindowArrangeIcons.Text = "アイコンを並べる"
		Me.mnuWindowArrangeIcons.Visible = False
		AddHandler Me.mnuWindowArrangeIcons.Click, AddressOf Me.mnuWindowArrangeIcons_Click
		'
		'mnuHelpContents
		'
		Me.mnuHelpContents.Index = 0
		Me.mnuHelpContents.Shortcut = System.Windows.Forms.Shortcut.F1
		Me.mnuHelpContents.Text = "目次(&C)"
		AddHandler Me.mnuHelpContents.Click, AddressOf Me.showHelpContents
		'
		'cmMain
		'
		Me.cmMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuViewTable, Me.mnuViewByObject})
		AddHandler Me.cmMain.Popup, AddressOf Me.menu_cmMain_Popup
		'
		'mnuFileExit
		'
		Me.mnuFileExit.Index = 0
		Me.mnuFileExit.Text = "終了(&X)"
		AddHandler Me.mnuFileExit.Click, AddressOf Me.exit_application
		'
		'mnuEdit
		'
		Me.mnuEdit.Index = 1
		Me.mnuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuEditCopy})
		Me.mnuEdit.Text = "編集(&E)"
		'
		'mnuWindowCascade
		'
		Me.mnuWindowCascade.Index = 1
		Me.mnuWindowCascade.Text = "重ねて表示(&C)"
		AddHandler Me.mnuWindowCascade.Click, AddressOf Me.mnuWindowCascade_Click
		'
		'mnuHelpAbout
		'
		Me.mnuHelpAbout.Index = 2
		Me.mnuHelpAbout.Text = "バージョン情報(&A)..."
		AddHandler Me.mnuHelpAbout.Click, AddressOf Me.open_about
		'
		'mnuHelp
		'
		Me.mnuHelp.Index = 4
		Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuHelpContents, Me.menuItem5, Me.mnuHelpAbout})
		Me.mnuHelp.Text = "ヘルプ(&H)"
		'
		'sbarMain
		'
		Me.sbarMain.Location = New System.Drawing.Point(0, 551)
		Me.sbarMain.Name = "sbarMain"
		Me.sbarMain.Size = New System.Drawing.Size(792, 22)
		Me.sbarMain.TabIndex = 7
		'
		'tvMain
		'
		Me.tvMain.ContextMenu = Me.cmMain
		Me.tvMain.Dock = System.Windows.Forms.DockStyle.Left
		Me.tvMain.ImageIndex = -1
		Me.tvMain.Location = New System.Drawing.Point(0, 42)
		Me.tvMain.Name = "tvMain"
		Me.tvMain.SelectedImageIndex = -1
		Me.tvMain.Size = New System.Drawing.Size(192, 509)
		Me.tvMain.TabIndex = 8
		AddHandler Me.tvMain.KeyDown, AddressOf Me.treeview_keydown
		AddHandler Me.tvMain.MouseDown, AddressOf Me.sub_getselectednode
		AddHandler Me.tvMain.DoubleClick, AddressOf Me.show_sub_frame
		'
		'menuViewTable
		'
		Me.menuViewTable.DefaultItem = True
		Me.menuViewTable.Index = 0
		Me.menuViewTable.Text = "テーブル毎にサマリして表示(&T)"
		Me.menuViewTable.Visible = False
		AddHandler Me.menuViewTable.Click, AddressOf Me.menuViewTable_Click
		'
		'menuItem2
		'
		Me.menuItem2.Index = 4
		Me.menuItem2.Text = "-"
		'
		'mnuEditCopy
		'
		Me.mnuEditCopy.Index = 0
		Me.mnuEditCopy.Shortcut = System.Windows.Forms.Shortcut.CtrlC
		Me.mnuEditCopy.Text = "コピー(&C)"
		AddHandler Me.mnuEditCopy.Click, AddressOf Me.copy_clicked
		'
		'mnuWindow
		'
		Me.mnuWindow.Index = 3
		Me.mnuWindow.MdiList = True
		Me.mnuWindow.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuWindowArrangeIcons, Me.mnuWindowCascade, Me.mnuWindowTileHorizontal, Me.mnuWindowTileVertical, Me.menuItem2, Me.mnuWindowCloseAll})
		Me.mnuWindow.Text = "ウィンドウ(&W)"
		AddHandler Me.mnuWindow.Popup, AddressOf Me.menu_Window_Popup
		'
		'mnuMain
		'
		Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuEdit, Me.mnuTools, Me.mnuWindow, Me.mnuHelp})
		'
		'mnuFile
		'
		Me.mnuFile.Index = 0
		Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFileExit})
		Me.mnuFile.Text = "ファイル(&F)"
		'
		'mnuTools
		'
		Me.mnuTools.Index = 2
		Me.mnuTools.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuToolsOptions})
		Me.mnuTools.Text = "ツール(&T)"
		'
		'mnuToolsOptions
		'
		Me.mnuToolsOptions.Index = 0
		Me.mnuToolsOptions.Text = "オプション(&O)..."
		AddHandler Me.mnuToolsOptions.Click, AddressOf Me.open_options
		'
		'splTree
		'
		Me.splTree.Location = New System.Drawing.Point(192, 42)
		Me.splTree.Name = "splTree"
		Me.splTree.Size = New System.Drawing.Size(3, 509)
		Me.splTree.TabIndex = 10
		Me.splTree.TabStop = False
		'
		'mnuWindowTileHorizontal
		'
		Me.mnuWindowTileHorizontal.Index = 2
		Me.mnuWindowTileHorizontal.Text = "水平に並べて表示(&H)"
		AddHandler Me.mnuWindowTileHorizontal.Click, AddressOf Me.mnuWindowTileHorizontal_Click
		'
		'menuItem5
		'
		Me.menuItem5.Index = 1
		Me.menuItem5.Text = "-"
		'
		'mnuViewByObject
		'
		Me.mnuViewByObject.Index = 1
		Me.mnuViewByObject.Text = "オブジェクト毎に表示(&O)"
		Me.mnuViewByObject.Visible = False
		AddHandler Me.mnuViewByObject.Click, AddressOf Me.menuViewByObject_Click
		'
		'MainForm
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
		Me.ClientSize = New System.Drawing.Size(792, 573)
		Me.Controls.Add(Me.splTree)
		Me.Controls.Add(Me.tvMain)
		Me.Controls.Add(Me.sbarMain)
		Me.Controls.Add(Me.tbarMain)
		Me.IsMdiContainer = True
		Me.Menu = Me.mnuMain
		Me.Name = "StatusShower4PostgreSQL"
		Me.Text = "Status Shower for PostgreSQL"
		AddHandler Me.Load, AddressOf Me.MainForm_Load
		Me.ResumeLayout(False)

	End Sub
End Class
