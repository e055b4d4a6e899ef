Imports NPlot

''' <summary>
''' 結果の行ごとに線を引くグラフの基底クラス。Reader の1行が凡例の1行、ChartTable の1列、
''' 線1本になり、行の oid で結び付ける。毎回 oid 順に読む。
''' </summary>
Friend MustInherit Class GraphDataLoader
    Inherits GraphForm

    Friend Sub New(ByVal item As AppConfig.GraphRequest)
        MyBase.New(item)
    End Sub

    Friend Overrides Sub LoadGraphData()
        Try
            ' DefineColumns must run before any row is read, so that AddSeriesRow below finds the
            ' columns it writes.
            DefineColumns()
            LegendGrid.TableStyles.Add(LegendTableStyle)

            Dim index As Integer = 0
            While Reader.Read()
                Dim key As String = Reader.Item("oid").ToString()
                ' Each oid becomes a Double column whose default of 0 fills rows made by NewRow,
                ' so an oid with no value in a sample plots as 0.
                ChartTable.Columns.Add(key, System.Type.GetType("System.Double")).DefaultValue = 0D
                AddSeriesRow(index, key)

                Dim line As New NPlot.LinePlot
                With line
                    .DataSource = ChartTable
                    .OrdinateData = key
                    .Color = System.Drawing.ColorTranslator.FromHtml(AppConfig.ChartColors(index Mod AppConfig.ChartColors.Length))
                    .Pen.Width = 2
                End With
                Plot.Add(line)
                index += 1
            End While
            ' The reader is closed and cleared so each refresh can open a new one from Command.
            Reader.Close()
            Reader = Nothing

            ' X軸の点数分の0の行から始める
            For i As Integer = 0 To AppConfig.MaxPoints
                ChartTable.Rows.Add(ChartTable.NewRow())
            Next
            If Position = 1 Then
                PositionLine.Pen.Color = System.Drawing.Color.Black
                PositionLine.Pen.Width = 2
                Plot.Add(PositionLine)
            End If
        Catch ex As Exception
            ' Stopping the timer keeps a failed setup from raising the same error on every tick.
            _refreshTimer.Enabled = False
            If Reader IsNot Nothing Then Reader.Close()
            AppConfig.ShowError(ex, "")
        End Try
    End Sub

    Friend Overrides Sub OnRefreshTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Try
            Dim count As Long = 0
            Dim legendRow As DataRow = Nothing
            Dim maxY As Long = 0
            ' This is the legend row count before this read; rows from count up to it that the
            ' loop did not reach are marked gone below.
            Dim known As Integer = ResultTable.Rows.Count
            ' This row is never added itself; through the column defaults it starts with 0 in
            ' every oid column before the reader rows are applied.
            Dim sample As DataRow = ChartTable.NewRow()

            Reader = Command.ExecuteReader()
            While Reader.Read()
                ReadRowValues(count, legendRow, Reader.Item("oid").ToString(), sample, maxY)
            End While
            Reader.Close()
            Reader = Nothing

            ' 最後に読んだ行より後ろの oid は無くなった
            For i As Integer = CInt(count) To known - 1
                ResultTable.Rows(i).Item("current") = 0
            Next

            ' Scrolling mode drops the oldest row and appends the new one, keeping MaxPoints + 1
            ' rows.
            If Position < 1 Then
                ChartTable.Rows.RemoveAt(0)
                ChartTable.Rows.Add(sample)
            Else
                ' Fixed mode with MaxPoints 10 writes rows 1 to 10; at Position 11, row 10 is
                ' copied to row 0 and writing restarts at row 1.
                If Position > Plot.XAxis1.WorldMax Then
                    ' 右端まで来たら、最後の値を左端に置いて先頭に戻る
                    ChartTable.Rows(0).ItemArray = ChartTable.Rows(Position - 1).ItemArray
                    Position = 1
                End If
                ChartTable.Rows(Position).ItemArray = sample.ItemArray
                PositionLine.AbscissaValue = Position
                Position += 1
            End If

            ' Y軸は表示している値が収まる範囲にする
            Dim top As Double = 0
            For Each row As DataRow In ChartTable.Rows
                For Each column As DataColumn In ChartTable.Columns
                    If Not row.IsNull(column) Then top = Math.Max(top, Convert.ToDouble(row(column)))
                Next
            Next
            ' This leaves 10% headroom above the largest value shown, so 50 gives 55; all zeros
            ' give 1 so the axis keeps a nonzero range.
            Plot.YAxis1.WorldMax = Math.Max(1, top * 1.1)

            Plot.Refresh()
        Catch ex As Exception
            _refreshTimer.Enabled = False
            If Reader IsNot Nothing Then Reader.Close()
            AppConfig.ShowError(ex, "")
        End Try
    End Sub

End Class
