''' <summary>
''' Lists the sessions of one monitored target and shows the selected session's query text in an
''' extra SQL tab. AppConfig.GetVersionNumber decides which fields exist, with thresholds 7.4, 8.1,
''' 8.2 and 8.3 each adding more. DefineColumns and AddSeriesRow nest the same checks so that table
''' columns, grid styles and copied reader fields stay in step. PrepareCommand binds the target's
''' record id as the oid parameter. RefreshDetails runs on cell moves, on list changes and on
''' toolbar refresh, so the SQL tab follows the current row.
''' </summary>
Class SessionActivityForm
	Inherits TabbedListFormBase
	Private tpSQL As SqlTextTabPage

	Friend Sub New(ByVal sett As AppConfig.GraphRequest)
		MyBase.New(sett)
		Me.Text = Me.Target.Description & " : セッションアクティビティ"
		Me.Icon = CType(AppConfig.Resources.GetObject("sessionactivity"), System.Drawing.Icon)
		Me.ResourceName = "sessionactivity"
		Me.tpSQL = New SqlTextTabPage("SQL文")
		Me._tabControl.TabPages.Add(Me.tpSQL)
		'SQL文を設定する
		AddHandler Me._grid.CurrentCellChanged, AddressOf Me.OnCurrentCellChanged
		AddHandler Me._resultView.ListChanged, AddressOf Me.OnListChanged
		' The base constructor loaded the rows before these handlers existed, so the SQL tab is
		' filled once here for the initial row.
		Me.RefreshDetails()
	End Sub

	Private Sub OnCurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		Me.RefreshDetails()
	End Sub

	Private Sub OnListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
		Me.RefreshDetails()
	End Sub

	Friend Overrides Sub RefreshDetails()
		If Me._grid.CurrentRowIndex >= 0 Then
			' The column is found by the index of the current_query style in the style collection,
			' which counts the colour indicator column in front. This way the lookup follows any
			' change in grid column order.
			Me.tpSQL._sqlTextBox.Text = AppConfig.NormalizeNewlines(CType(Me._grid.Item(Me._grid.CurrentRowIndex, Me._gridTableStyle.GridColumnStyles.IndexOf(Me._gridTableStyle.GridColumnStyles("current_query"))), String))
		End If
	End Sub

	Friend Overrides Sub PrepareCommand()
		'SQL文用データの抽出
		Me.Command.Parameters.AddWithValue("oid", Me.Target.RecordId)
	End Sub

	Friend Overrides Sub DefineColumns()
		' This Graphics is used only to measure sample strings in the grid font for fixed widths,
		' and it is disposed at the end.
		Dim g As Graphics = Me._grid.CreateGraphics
		Dim intWaitingWidth As Integer
		Dim intQueryStartWidth As Integer
		Dim intXactStartWidth As Integer
		Dim intClientAddrWidth As Integer
		Dim intBackendStartWidth As Integer

		With Me._resultTable.Columns
			.Add("procpid")
			.Item("procpid").DataType = Type.GetType("System.Int64")
			.Add("username")
			.Add("current_query")
			'7.4未満は取らない
			If AppConfig.GetVersionNumber() >= 7.4 Then
				.Add("query_start")
				.Item("query_start").DataType = Type.GetType("System.DateTime")
				'8.1未満はIPとBackend_startを取らない
				If AppConfig.GetVersionNumber() >= 8.1 Then
					.Add("backend_start")
					.Item("backend_start").DataType = Type.GetType("System.DateTime")
					.Add("client_addr")
					'8.2未満はwaitingを取らない
					If AppConfig.GetVersionNumber() >= 8.2 Then
						.Add("waiting")
						If AppConfig.GetVersionNumber() >= 8.3 Then
							.Add("xact_start")
							.Item("xact_start").DataType = Type.GetType("System.DateTime")
						End If
					End If
				End If
			End If
		End With
		' The grid order differs from the table order: PID, user, IP, connection start, SQL,
		' waiting, SQL start, then transaction start. Each one appears only when its version check
		' passes.
		Me._gridTableStyle.GridColumnStyles.Add(New ColorIndicatorColumn(Me._grid))

		Dim ColumnStyleProcPid As New RightAlignedColumn
		ColumnStyleProcPid.MappingName = "procpid"
		ColumnStyleProcPid.HeaderText = "PID"
		ColumnStyleProcPid.Width = Convert.ToInt32(Math.Ceiling(g.MeasureString("12345678", Me._grid.Font).Width))
		Me._gridTableStyle.GridColumnStyles.Add(ColumnStyleProcPid)

		Dim ColumnStyleUser As New PlainColumn
		ColumnStyleUser.MappingName = "username"
		ColumnStyleUser.HeaderText = "ユーザー"
		Me._gridTableStyle.GridColumnStyles.Add(ColumnStyleUser)


		' Optional column widths start at 0 so that absent columns subtract nothing from the SQL
		' column's width below.
		intClientAddrWidth = 0
		intBackendStartWidth = 0
		'8.1未満はIPとBackend_startを取らない
		If AppConfig.GetVersionNumber() >= 8.1 Then
			Dim ColumnStyleClientAddr As New PlainColumn
			ColumnStyleClientAddr.MappingName = "client_addr"
			ColumnStyleClientAddr.HeaderText = "IPアドレス"
			'IPが表示されている幅
			'"999.999.999.999" : 8.1で取れる最大値
			'通信で使うポートを含めるとすれば、"999.999.999.999:99999"が正解だが
			'それだと幅が足りなくなるので"x"を含めている
			ColumnStyleClientAddr.Width = Convert.ToInt32(Math.Ceiling(g.MeasureString("999.999.999.999x", Me._grid.Font).Width))
			Me._gridTableStyle.GridColumnStyles.Add(ColumnStyleClientAddr)
			intClientAddrWidth = ColumnStyleClientAddr.Width

			Dim ColumnStyleBackendStart As New PlainColumn
			ColumnStyleBackendStart.MappingName = "backend_start"
			ColumnStyleBackendStart.HeaderText = "接続開始時刻"
			ColumnStyleBackendStart.Format = "G"
			'今回はG(yyyy/MM/dd HH:mm:ss)を指定
			'"yyyy/MM//dd" : 区切り文字を含めて10文字
			'"HH:mm:ss    : 01234:56:89"
			'区切りの文字が不明なため()に入れておく
			ColumnStyleBackendStart.Width = Convert.ToInt32(Math.Ceiling(g.MeasureString("0000/00/00x00:00:00x", Me._grid.Font).Width))
			Me._gridTableStyle.GridColumnStyles.Add(ColumnStyleBackendStart)
			intBackendStartWidth = ColumnStyleBackendStart.Width
		End If

		Dim ColumnStyleQuery As New PlainColumn
		ColumnStyleQuery.MappingName = "current_query"
		ColumnStyleQuery.HeaderText = "カレントSQL"
		Me._gridTableStyle.GridColumnStyles.Add(ColumnStyleQuery)

		intWaitingWidth = 0
		'8.2未満はwaitingを取らない
		If AppConfig.GetVersionNumber() >= 8.2 Then
			Dim ColumnStyleWaiting As New PlainColumn
			ColumnStyleWaiting.MappingName = "waiting"
			ColumnStyleWaiting.HeaderText = "ロック待ち"
			' Unlike the others, this width comes from the header text plus 16 rather than from a
			' sample value.
			ColumnStyleWaiting.Width = Convert.ToInt32(Math.Ceiling(g.MeasureString(ColumnStyleWaiting.HeaderText, Me._grid.Font).Width)) + 16
			Me._gridTableStyle.GridColumnStyles.Add(ColumnStyleWaiting)
			intWaitingWidth = ColumnStyleWaiting.Width
		End If

		intQueryStartWidth = 0
		If AppConfig.GetVersionNumber() >= 7.4 Then
			Dim ColumnStyleQueryStart As New PlainColumn
			ColumnStyleQueryStart.MappingName = "query_start"
			ColumnStyleQueryStart.HeaderText = "SQL開始時刻"
			ColumnStyleQueryStart.Format = "G"
			'今回はG(yyyy/MM/dd HH:mm:ss)を指定
			'"yyyy/MM//dd" : 区切り文字を含めて10文字
			'"HH:mm:ss    : 01234:56:89"
			'区切りの文字が不明なため()に入れておく
			ColumnStyleQueryStart.Width = Convert.ToInt32(Math.Ceiling(g.MeasureString("0000/00/00x00:00:00x", Me._grid.Font).Width))
			Me._gridTableStyle.GridColumnStyles.Add(ColumnStyleQueryStart)
			intQueryStartWidth = ColumnStyleQueryStart.Width
		End If

		intXactStartWidth = 0
		'8.3未満はtransaction_startを取らない
		If AppConfig.GetVersionNumber() >= 8.3 Then
			Dim ColumnStyleTransStart As New PlainColumn
			ColumnStyleTransStart.MappingName = "xact_start"
			ColumnStyleTransStart.HeaderText = "トラン開始時刻"
			ColumnStyleTransStart.Format = "G"
			'今回はG(yyyy/MM/dd HH:mm:ss)を指定
			'"yyyy/MM//dd" : 区切り文字を含めて10文字
			'"HH:mm:ss    : 01234:56:89"
			'区切りの文字が不明なため()に入れておく
			ColumnStyleTransStart.Width = Convert.ToInt32(Math.Ceiling(g.MeasureString("0000/00/00x00:00:00x", Me._grid.Font).Width))
			Me._gridTableStyle.GridColumnStyles.Add(ColumnStyleTransStart)
			intXactStartWidth = ColumnStyleTransStart.Width
		End If


		' The SQL column gets the client width left after the other columns, minus 16, but never
		' less than twice its initial width. For example, a client width of 900 with the others
		' summing to 600 gives 284.
		ColumnStyleQuery.Width = Math.Max( _
		 (ColumnStyleQuery.Width * 2), _
		 (Me._grid.ClientSize.Width _
		   - intQueryStartWidth _
		   - intXactStartWidth _
		   - ColumnStyleProcPid.Width _
		   - ColumnStyleUser.Width _
		   - intBackendStartWidth _
		   - intClientAddrWidth _
		   - intWaitingWidth) - 16 _
		 )
		g.Dispose()
	End Sub

	Friend Overrides Sub AddSeriesRow(ByVal ind As Integer, ByVal key As String)
		With Me.Reader
			Dim Entry As DataRow

			'値を設定する

			Entry = Me._resultTable.NewRow()

			'それぞれの項目に値をセット
			Entry.Item("procpid") = .Item("procpid")
			Entry.Item("username") = .Item("username")
			Entry.Item("current_query") = .Item("current_query")
			'7.4未満は取らない
			If AppConfig.GetVersionNumber() >= 7.4 Then
				Entry.Item("query_start") = .Item("query_start")
				'8.1未満はIPとBackend_startを取らない
				If AppConfig.GetVersionNumber() >= 8.1 Then
					Entry.Item("backend_start") = .Item("backend_start")
					Entry.Item("client_addr") = .Item("client_addr")
					'8.2未満はwaitingを取らない
					If AppConfig.GetVersionNumber() >= 8.2 Then
						Entry.Item("waiting") = .Item("waiting")
						'8.3未満はtransaction_startを取らない
						If AppConfig.GetVersionNumber() >= 8.3 Then
							Entry.Item("xact_start") = .Item("xact_start")
						End If
					End If
				End If
			End If

			Me._resultTable.Rows.Add(Entry)
		End With
	End Sub
End Class
