' Builds a tree of monitoring categories for the logged-in server and each database that accepts
' connections, and opens report windows for the node the user picks. The constructor builds the
' tree first and then loads options from the XML options file. A mouse-down in the tree stores the
' clicked node in selected_node. The context menu, Enter key and menu handlers turn that node and
' its parent into a GraphRequest and pass it to OpenReport, which gets or creates the view through
' MonitorFormBase.GetOrCreateView and shows it.
Imports System.IO
Imports System.Xml.XPath

Friend Class MainForm

    Friend Sub New()
        MyBase.New()

        '
        ' Windows セワコーナ生成サポート動作の処理を行います。
        '
        InitializeComponent()
        ' InitializeTree adds its nodes to tvMain, so it has to run after InitializeComponent has
        ' created the controls.
        InitializeTree()
        AfterInitialize()

        Me.Icon = CType(AppConfig.Resources.GetObject("icon"), Icon)

        'フォント
        LoadOptions()

        'これで動き始める前に大分メモリを食いきる 
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Holds the node under the pointer at the last tree mouse-down, or Nothing over empty space.
    ''' The context-menu handlers read it, so they act on whatever was clicked last.
    ''' </summary>
    Private selected_node As MonitorNode

    Private Sub AfterInitialize()
    End Sub

    ''' <summary>
    ''' The server node with the cluster views under it, then one DatabaseNode per database that
    ''' accepts connections. Each database's connection is put in Connections before its node
    ''' is made, since DatabaseNode looks it up there.
    ''' </summary>
    Private Sub InitializeTree()
        Dim login As Npgsql.NpgsqlConnection = AppConfig.Connections(AppConfig.LoginDatabase)
        ' The root is labelled host:port with NodeId 0; a login connection to host db1 on port
        ' 5432 gives "db1:5432".
        Dim server As New MonitorNode(login.Host & ":" & login.Port, 0)
        ' "DBCLUSTER" marks the root: treeview_keydown ignores Enter on it, and its child nodes
        ' pass it on as their request Subject.
        server.QueryKey = "DBCLUSTER"
        server.Nodes.Add(New CacheHitRatioNode())
        server.Nodes.Add(New PhysicalBlocksReadNode())
        server.Nodes.Add(New LogicalBlocksReadNode())
        server.Nodes.Add(New BackendsNode())
        ' The background writer view is added only when the server version is 8.3 or later, so an
        ' 8.2 server shows four cluster views.
        If AppConfig.GetVersionNumber() >= 8.3 Then
            server.Nodes.Add(New BgWriterNode())
        End If

        ' Every name and oid is collected and the reader closed before any DatabaseNode is built,
        ' so the login connection is no longer busy with the reader by then.
        Dim databases As New List(Of KeyValuePair(Of String, Long))
        Using cmd As New Npgsql.NpgsqlCommand("select oid, datname from pg_database where datallowconn order by datname", login)
            Using rd As Npgsql.NpgsqlDataReader = cmd.ExecuteReader()
                While rd.Read()
                    databases.Add(New KeyValuePair(Of String, Long)(rd.GetString(1), Convert.ToInt64(rd.GetValue(0))))
                End While
            End Using
        End Using
        For Each db As KeyValuePair(Of String, Long) In databases
            ' An existing entry, such as the login connection, is kept; a missing one is made from
            ' BaseConnectionString with only the database name replaced.
            If Not AppConfig.Connections.ContainsKey(db.Key) Then
                Dim builder As New Npgsql.NpgsqlConnectionStringBuilder(AppConfig.BaseConnectionString)
                builder.Database = db.Key
                AppConfig.Connections.Add(db.Key, New Npgsql.NpgsqlConnection(builder.ConnectionString))
            End If
            server.Nodes.Add(New DatabaseNode(db.Key, db.Value))
        Next

        Me.tvMain.ImageList = AppConfig.IconList
        Me.tvMain.Nodes.Add(server)
        server.Expand()
    End Sub

#Region " Menu Actions "
	Private Sub toolbar_clicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
		Dim tag_Name As Object = e.Button.Tag
		If tag_Name = "?????" Then
		End If
	End Sub

	Private Sub menu_cmMain_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs)
		'カレントノードの指標がarrayず,かつ親のタイプがdb者として
		'「DB毎にサマリして表示」をアクティブにする

		Dim pselected As MonitorNode
		Try
			Me.menuViewTable.Visible = False
			Me.mnuViewByObject.Visible = False
			' For a top-level node Parent is Nothing, and with no node clicked selected_node is
			' Nothing. Either case raises a NullReferenceException that is swallowed, and both
			' items stay hidden because they were hidden first.
			pselected = CType(Me.selected_node.Parent, MonitorNode)

			Select Case Me.selected_node.QueryKey
				Case "GPhysicalBlocksRead", "GLogicalBlocksRead"
					If pselected.QueryKey = "DB" Then
						Me.menuViewTable.Visible = True

						Me.mnuViewByObject.Visible = True
					End If
			End Select
		Catch exceptObj As NullReferenceException
		Catch exceptObj As Exception
			AppConfig.ShowError(exceptObj, "")
		End Try
	End Sub

	Private Sub sub_getselectednode(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
		' sender is typed Object, so GetNodeAt is late bound, and it returns Nothing when the
		' pointer is not over a node.
		Me.selected_node = sender.GetNodeAt(e.X, e.Y)
	End Sub

	Private Sub show_sub_frame(ByVal sender As System.Object, ByVal e As System.EventArgs)
		If Me.selected_node Is Nothing Then Return
		'selectedはMonitorNodeでなくちゃいけない
		Dim TNode As MonitorNode = CType(Me.selected_node.Parent, MonitorNode)
		Dim setting As AppConfig.GraphRequest
		setting.Category = Me.selected_node.QueryKey
		Try
			setting.Subject = TNode.QueryKey
			setting.Description = TNode.Text
			setting.RecordId = TNode.NodeId
		Catch exceptObj As NullReferenceException
			setting.Subject = ""
			setting.Description = ""
			setting.RecordId = -1
		End Try
		OpenReport(setting)
	End Sub

	Private Sub MainForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs)
		GC.Collect()
	End Sub

	Private Sub mnuWindowArrangeIcons_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Me.LayoutMdi(MdiLayout.ArrangeIcons)
	End Sub

	Private Sub mnuWindowCascade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Me.LayoutMdi(MdiLayout.Cascade)
	End Sub

	Private Sub mnuWindowTileHorizontal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Me.LayoutMdi(MdiLayout.TileHorizontal)
	End Sub

	Private Sub mnuWindowTileVertical_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Me.LayoutMdi(MdiLayout.TileVertical)
	End Sub

	Private Sub mnuWindowCloseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim child As Form
		' The loop runs over the array read before any child is closed, so closing children does
		' not affect the iteration.
		Dim children As Form() = Me.MdiChildren
		For Each child In children
			child.Close()
			child.Dispose()
		Next
	End Sub

	''' <summary>
	''' OpenReport is Shared so views can open further reports, as SessionCountView does. A Category
	''' not listed below opens nothing.
	''' </summary>
	Friend Shared Sub OpenReport(ByVal set1name As AppConfig.GraphRequest)
        Select Case set1name.Category
            Case "LSettings"
                Dim newsub As Form
                newsub = MonitorFormBase.GetOrCreateView(set1name)
                newsub.Show()
            Case "GCacheHitRatio"
                Dim newsub As Form
                newsub = MonitorFormBase.GetOrCreateView(set1name)
                newsub.Show()
            Case "GPhysicalBlocksRead", "GLogicalBlocksRead"
                ' A DB-level block-read request without a Filter gets the same
                ' table-summary filter as the context menu item.
                If set1name.Filter Is Nothing And set1name.Subject = "DB" Then
                    set1name.Filter = "@withoutcatalog=""true"" and @unit=""tablesummary"""
                End If
                Dim newsub As Form
                newsub = MonitorFormBase.GetOrCreateView(set1name)
                newsub.Show()
            Case "GBackends"
                Dim newsub As Form
                newsub = MonitorFormBase.GetOrCreateView(set1name)
                newsub.Show()
            Case "LSessionActivity"
                Dim newsub As Form
                newsub = MonitorFormBase.GetOrCreateView(set1name)
                newsub.Show()
            Case "LLock"
                Dim newsub As Form
                newsub = MonitorFormBase.GetOrCreateView(set1name)
                newsub.Show()
            Case "GBgwriter"
                Dim newsub As Form
                newsub = MonitorFormBase.GetOrCreateView(set1name)
                newsub.Show()
            Case "LBufferCache"
                Dim newsub As Form
                newsub = MonitorFormBase.GetOrCreateView(set1name)
                newsub.Show()
        End Select
    End Sub

	Private Sub open_options(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim dlgOption As New OptionForm
		dlgOption.ShowDialog()
	End Sub

	Private Sub open_about(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim frmAbout As New AboutForm
		frmAbout.ShowDialog()
	End Sub

	Private Sub exit_application(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Me.Close()
		Me.Dispose()
		Application.Exit()
	End Sub

	''' <summary>
	''' Starts from the form's own font. Only when CheckLicense succeeds does it read the options
	''' file, where each element is optional and keeps its current value when absent. Otherwise
	''' MaxPoints is set to 10 and RefreshInterval to 3000. The Finally block always builds
	''' GridFont, even after an error.
	''' </summary>
	Private Sub LoadOptions()
		Dim fname As String
		Dim fsize As Int32
		Dim xpdmain As XPathDocument
		Dim xpnver As XPathNavigator
		Dim xpresult As XPathNodeIterator
		Try
			fname = Me.Font.Name
			' CType rounds the point size, so a 9.75-point font gives a size of 10.
			fsize = CType(Me.Font.SizeInPoints, Int32)
			If AppConfig.CheckLicense() Then
				xpdmain = New XPathDocument(Path.Combine(AppConfig.AppDirectory, AppConfig.OptionFileName))
				xpnver = xpdmain.CreateNavigator()
				xpresult = xpnver.Select("/options/GraphInterval")
				If xpresult.Count > 0 Then
					xpresult.MoveNext()
					' Text that does not convert raises an exception. The general handler shows
					' it, the later options are skipped, and GridFont is still built from the font
					' values held so far.
					AppConfig.RefreshInterval = CType(xpresult.Current.Value, System.Int32)
				End If
				xpresult = xpnver.Select("/options/GraphXCount")
				If xpresult.Count > 0 Then
					xpresult.MoveNext()
					AppConfig.MaxPoints = CType(xpresult.Current.Value, System.Int32)
				End If
				xpresult = xpnver.Select("/options/GraphViewType")
				If xpresult.Count > 0 Then
					xpresult.MoveNext()
					AppConfig.InitialPosition = CType(xpresult.Current.Value, System.Int32)
				End If
				xpresult = xpnver.Select("/options/GraphAntiAlias")
				If xpresult.Count > 0 Then
					xpresult.MoveNext()
					AppConfig.SmoothingLevel = CType(xpresult.Current.Value, System.Int32)
				End If

				xpresult = xpnver.Select("/options/FontName")
				If xpresult.Count > 0 Then
					xpresult.MoveNext()
					fname = xpresult.Current.Value.Trim
				End If

				xpresult = xpnver.Select("/options/FontSize")
				If xpresult.Count > 0 Then
					xpresult.MoveNext()
					fsize = CType(xpresult.Current.Value, System.Int32)
					' Return still runs the Finally block, so GridFont is built with the size just
					' read.
					Return
				End If
			Else
				AppConfig.MaxPoints = 10
				AppConfig.RefreshInterval = 3000
			End If
		Catch exceptObj As FileNotFoundException
			' A missing options file is silent because its path ends in the separator plus
			' OptionFileName; any other missing file is reported.
			If Not exceptObj.FileName.EndsWith(Path.DirectorySeparatorChar & AppConfig.OptionFileName) Then AppConfig.ShowError(exceptObj, "")
		Catch exceptObj As Exception
			AppConfig.ShowError(exceptObj, "")
		Finally
			AppConfig.GridFont = New Font(fname, fsize)
			xpresult = Nothing
			xpnver = Nothing
			xpdmain = Nothing
		End Try
	End Sub

	Private Sub treeview_keydown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
		If e.KeyData = Keys.Enter Then
			Dim selected As MonitorNode = sender.SelectedNode
			' Enter on the server root does nothing; any other node builds the same request that
			' show_sub_frame builds.
			If selected.QueryKey = "DBCLUSTER" Then Return
			Dim TNode As MonitorNode = CType(selected.Parent, MonitorNode)
			Dim setting As AppConfig.GraphRequest
			setting.Category = selected.QueryKey
			Try
				setting.Subject = TNode.QueryKey
				setting.Description = TNode.Text
				setting.RecordId = TNode.NodeId
			Catch exceptObj As NullReferenceException
				setting.Subject = ""
				setting.Description = ""
				setting.RecordId = -1
			End Try
            OpenReport(setting)

        End If
    End Sub

	Private Sub menu_Window_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim winnum As Integer
		' Close All needs at least one child window, while Cascade and the two tiling items need
		' at least two.
		winnum = Me.MdiChildren.Length
		If winnum = 0 Then
			Me.mnuWindowCloseAll.Enabled = False
		Else
			Me.mnuWindowCloseAll.Enabled = True
		End If
		If winnum < 2 Then
			Me.mnuWindowCascade.Enabled = False
			Me.mnuWindowTileHorizontal.Enabled = False
			Me.mnuWindowTileVertical.Enabled = False
		Else
			Me.mnuWindowCascade.Enabled = True
			Me.mnuWindowTileHorizontal.Enabled = True
			Me.mnuWindowTileVertical.Enabled = True
		End If
	End Sub

	Private Sub menuViewTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		' These items are visible only after menu_cmMain_Popup found a block-read node under a
		' "DB" parent, so selected_node and its parent are set here.
		Dim pselected As MonitorNode = CType(Me.selected_node.Parent, MonitorNode)
		Dim setting As AppConfig.GraphRequest
		setting.Category = Me.selected_node.QueryKey
		setting.Subject = pselected.QueryKey
		setting.Description = pselected.Text
		setting.RecordId = pselected.NodeId
		setting.Filter = "@withoutcatalog=""true"" and @unit=""tablesummary"""
		OpenReport(setting)
	End Sub

	Private Sub menuViewByObject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim pselected As MonitorNode = CType(Me.selected_node.Parent, MonitorNode)
		Dim setting As AppConfig.GraphRequest
		setting.Category = Me.selected_node.QueryKey
		setting.Subject = pselected.QueryKey
		setting.Description = pselected.Text
		setting.RecordId = pselected.NodeId
		' This differs from the table view only in the unit: "objectindividual" instead of
		' "tablesummary".
		setting.Filter = "@withoutcatalog=""true"" and @unit=""objectindividual"""
		OpenReport(setting)
	End Sub

	Private Sub copy_clicked(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim actfrm As Form
        Dim actctrl As Object
        Try
            ' If the active control is not a Form, the cast throws an InvalidCastException and
            ' nothing is copied. Copy is late bound through Object, and only the three listed
            ' control types are tried.
            actfrm = CType(Me.ActiveControl, Form)
            Select Case actfrm.ActiveControl.GetType.Name
                Case "RichTextBox", "DataGridTextBox", "TextBox"
                    actctrl = actfrm.ActiveControl
                    actctrl.Copy()
            End Select
        Catch exceptObj As InvalidCastException
            'do nothing
        Catch exceptObj As Exception
            AppConfig.ShowError(exceptObj, "")
        End Try
    End Sub

	Private Sub showHelpContents(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim filename As String
		Try
			' The help page name comes from the active view's ResourceKey plus ".html". With no
			' active child, reading ResourceKey throws a NullReferenceException and welcome.html
			' is used instead.
			Dim winactive As MonitorFormBase = CType(Me.ActiveMdiChild, MonitorFormBase)
            filename = winactive.ResourceKey & ".html"
            winactive = Nothing
        Catch exceptObj As NullReferenceException
            filename = "welcome.html"
        End Try

		AppConfig.ShowHelp(Me, filename)
	End Sub
#End Region
End Class
