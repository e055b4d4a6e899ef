''' <summary>
''' Shows runtime parameters as name and value, plus category and description when the version
''' number is at least 8. Columns and row copying use the same check. Widths are adjusted in the
''' constructor after the base has built the styles and loaded the rows.
''' </summary>
Class SettingsForm
	Inherits ListFormBase
	Friend Sub New(ByVal sett As AppConfig.GraphRequest)
		MyBase.New(sett)
		Me.Text = Me.Target.Description & " : 実行時パラメータ"
		Me.Icon = CType(AppConfig.Resources.GetObject("settings"), System.Drawing.Icon)
		Me.ResourceName = "settings"

		' The column styles exist only after the base constructor has run DefineColumns, which is
		' why widths are set here. The desc column is simply doubled from its current width.
		Me._gridTableStyle.GridColumnStyles("name").Width = MeasureColumnWidth(Me._grid, "name")
		If AppConfig.GetVersionNumber() >= 8 Then
			Me._gridTableStyle.GridColumnStyles("category").Width = MeasureColumnWidth(Me._grid, "category")
			Me._gridTableStyle.GridColumnStyles("desc").Width = Me._gridTableStyle.GridColumnStyles("desc").Width * 2
		End If
	End Sub

	Friend Overrides Sub DefineColumns()

		With Me._resultTable.Columns
			.Add("name")
			.Add("setting")
			If AppConfig.GetVersionNumber() >= 8 Then
				.Add("category")
				.Add("desc")
			End If
		End With
		Me._gridTableStyle.GridColumnStyles.Add(New ColorIndicatorColumn(Me._grid))

		Dim ColumnStyleName As New PlainColumn
		ColumnStyleName.MappingName = "name"
		ColumnStyleName.HeaderText = "パラメータ"
		Me._gridTableStyle.GridColumnStyles.Add(ColumnStyleName)

		Dim ColumnStyleSetting As New PlainColumn
		ColumnStyleSetting.MappingName = "setting"
		ColumnStyleSetting.HeaderText = "値"
		Me._gridTableStyle.GridColumnStyles.Add(ColumnStyleSetting)

		If AppConfig.GetVersionNumber() >= 8 Then
			Dim ColumnStyleCategory As New PlainColumn
			ColumnStyleCategory.MappingName = "category"
			ColumnStyleCategory.HeaderText = "カテゴリ"
			Me._gridTableStyle.GridColumnStyles.Add(ColumnStyleCategory)

			Dim ColumnStyleDesc As New PlainColumn
			ColumnStyleDesc.MappingName = "desc"
			ColumnStyleDesc.HeaderText = "説明"
			Me._gridTableStyle.GridColumnStyles.Add(ColumnStyleDesc)
		End If
	End Sub

	Friend Overrides Sub AddSeriesRow(ByVal ind As Integer, ByVal key As String)
		With Me.Reader
			Dim Entry As DataRow

			'値を設定する
			Entry = Me._resultTable.NewRow()

			'それぞれの項目に値をセット
			Entry.Item("name") = .Item("name")
			Entry.Item("setting") = .Item("setting")
			If AppConfig.GetVersionNumber() >= 8 Then
				Entry.Item("category") = .Item("category")
				Entry.Item("desc") = .Item("desc")
			End If

			Me._resultTable.Rows.Add(Entry)
		End With
	End Sub
End Class
