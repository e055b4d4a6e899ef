''' <summary>
''' Plots how much each background-writer counter grew since the previous poll. AddSeriesRow makes
''' one legend row per key, using the reader's first running total only as a baseline. ReadRowValues
''' then works out each delta, raises max and stores the new total. It also writes the delta into
''' the sample row under key__ORG. When a delta outgrows the series divisor, the chart column
''' expression is changed to divide by a larger power of ten.
''' </summary>
Class BgWriterForm
	Inherits PollingPlotForm
	Friend Sub New(ByVal sett As AppConfig.GraphRequest)
		MyBase.New(sett)

		AddHandler Me.LegendGrid.MouseDown, AddressOf Me.OnGridMouseDown
		AddHandler Me.LegendGrid.DoubleClick, AddressOf Me.OnGridDoubleClick

		Me.Text = Me.Target.Description & " : バックグラウンドライタ"
		Me.Icon = CType(AppConfig.Resources.GetObject("bgwriter"), System.Drawing.Icon)

		'GRAPH用
		Me.ResourceName = "bgwriter"
		' The axis stays fixed at 0 to 10, and large counts are brought into range by the
		' per-series divisor set in ReadRowValues.
		With Me.Plot.YAxis1
			.WorldMax = 10.0
			.WorldMin = 0
		End With
	End Sub

	Friend Overrides Sub PrepareCommand()
		'GRAPH用

	End Sub

	Friend Overrides Sub DefineColumns()
		With Me.ResultTable.Columns
			.Add("color")
			.Item("color").DataType = Type.GetType("System.Int16")
			.Add("statistics")
			.Add("current")
			.Item("current").DataType = Type.GetType("System.Int64")
			.Add("max")
			.Item("max").DataType = Type.GetType("System.Int64")
			.Add("total")
			.Item("total").DataType = Type.GetType("System.Int64")
			.Add("graphrate")
			.Item("graphrate").DataType = Type.GetType("System.Double")
			.Add("graphrateview")
		End With
		Me.LegendTableStyle.GridColumnStyles.Add(New ColorIndicatorColumn(Me.LegendGrid))

		Dim ColumnStyleStatistics As New PlainColumn
		ColumnStyleStatistics.MappingName = "statistics"
		ColumnStyleStatistics.HeaderText = "統計"
		Me.LegendTableStyle.GridColumnStyles.Add(ColumnStyleStatistics)

		Dim ColumnStyleCurrent As New RightAlignedColumn
		ColumnStyleCurrent.MappingName = "current"
		ColumnStyleCurrent.HeaderText = "最新"
		Me.LegendTableStyle.GridColumnStyles.Add(ColumnStyleCurrent)

		Dim ColumnStyleMax As New RightAlignedColumn
		ColumnStyleMax.MappingName = "max"
		ColumnStyleMax.HeaderText = "最大"
		Me.LegendTableStyle.GridColumnStyles.Add(ColumnStyleMax)

		Dim ColumnStyletotal As New RightAlignedColumn
		ColumnStyletotal.MappingName = "total"
		ColumnStyletotal.HeaderText = "合計"
		Me.LegendTableStyle.GridColumnStyles.Add(ColumnStyletotal)

		Dim ColumnStyleGraphRate As New PlainColumn
		ColumnStyleGraphRate.MappingName = "graphrateview"
		ColumnStyleGraphRate.HeaderText = "グラフ倍率"
		Me.LegendTableStyle.GridColumnStyles.Add(ColumnStyleGraphRate)
	End Sub

	Friend Overrides Sub DefineSeries()
		' Each pair repeats one counter name, and the key is used both as the reader column and as
		' the chart column name.
		Dim BgWriteInfo(,) As String = New String(,) _
						{ _
							{"checkpoints_timed", "checkpoints_timed"}, _
							{"checkpoints_req", "checkpoints_req"}, _
							{"buffers_checkpoint", "buffers_checkpoint"}, _
							{"buffers_clean", "buffers_clean"}, _
							{"maxwritten_clean", "maxwritten_clean"}, _
							{"buffers_backend", "buffers_backend"}, _
							{"buffers_alloc", "buffers_alloc"} _
						}
		Me.Series = BgWriteInfo
	End Sub

	Friend Overrides Sub AddSeriesRow(ByVal ind As Integer, ByVal key As String)
		With Me.Reader
			Dim Entry As DataRow
			Dim totalValue As Int64

			'値を設定する
			Entry = Me.ResultTable.NewRow()

			'それぞれの項目に値をセット
			Entry.Item("color") = ind
			Entry.Item("statistics") = key
			' The first reading only sets the baseline, so current and max start at 0 and the
			' first real delta comes on the next poll.
			totalValue = CType(.Item(key), Int64)
			Entry.Item("current") = 0
			Entry.Item("max") = 0
			Entry.Item("total") = totalValue
			Entry.Item("graphrate") = 1
			Entry.Item("graphrateview") = "1 / 1"

			Me.ResultTable.Rows.Add(Entry)
		End With
	End Sub

	Friend Overrides Sub ReadRowValues(ByRef index As Int64, ByRef row As DataRow, ByVal key As String, ByRef sample As System.Data.DataRow, ByRef maxY As Int64)
		With Me.Reader
			Dim currentValue As Int64
			Dim totalValue As Int64
			' An IndexOutOfRangeException ends the pass for this poll, and rows after the failing
			' one keep their earlier values.
			Try
				For Each row In Me.ResultTable.Rows
					key = CType(row.Item("statistics"), String)
					totalValue = CType(.Item(key), Int64)
					' The reader gives cumulative totals, so totals of 1200 then 1550 give a
					' current of 350.
					currentValue = totalValue - row.Item("total")
					row.Item("current") = currentValue
					row.Item("max") = System.Math.Max(row.Item("max"), currentValue)
					row.Item("total") = totalValue
					sample.Item(key + "__ORG") = currentValue
					' Rescaling happens only when the delta exceeds the divisor 1 / graphrate. For
					' example, a delta of 350 with divisor 1 gives Floor(Log10(350) + 1) - 1 = 2,
					' so the divisor becomes 100, graphrate 0.01, view "1 / 100" and the plotted
					' value 3.5. The new divisor is never below the old one, and deltas of 0 or
					' less never reach Log10.
					If 1.0F / row.Item("graphrate") < currentValue Then
						row.Item("graphrate") = 1 / System.Math.Pow(10, System.Math.Floor(System.Math.Log10(currentValue) + 1) - 1)
						row.Item("graphrateview") = "1 / " + System.Math.Pow(10, System.Math.Floor(System.Math.Log10(currentValue) + 1) - 1).ToString

						'グラフの倍率を変更するための処理
						Me.ChartTable.Columns(key).Expression = key + "__ORG / " + System.Math.Pow(10, System.Math.Floor(System.Math.Log10(currentValue) + 1) - 1).ToString
					End If
				Next
			Catch exIOQ As System.IndexOutOfRangeException
			End Try
		End With
	End Sub

	Friend Overrides Sub OnLegendRowDoubleClick(ByVal row As Int64)
		'GRAPH用
	End Sub
End Class
