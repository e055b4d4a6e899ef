' Drives a line chart that is filled by polling. LoadGraphData builds the chart table, one line
' per series and the legend from the first query result. OnRefreshTimerElapsed re-executes the
' same command on each timer tick and writes one new sample. ChartTable holds one row per x point:
' each series has a raw __ORG column and a plotted column computed from it, and -ABS is the x
' value. Position is the shared cursor. Below 1 the chart scrolls by dropping its oldest row;
' otherwise samples overwrite row Position, a vertical line marks it, and it wraps back to 1 past
' the axis maximum.
Imports NPlot
Imports Npgsql

''' <summary>データを取得するだけのFormの基底クラス</summary>
Friend MustInherit Class PollingPlotForm
    Inherits GraphForm

    ''' <summary>Yディメンションの定義</summary>
    Protected Series As System.Array

    ''' <summary>基本設定</summary>
    ''' <remarks></remarks>
    Friend Sub New(ByVal item As AppConfig.GraphRequest)
        MyBase.New(item)
    End Sub

    ''' <summary>NPlotのための処理</summary>
    Friend Overrides Sub LoadGraphData()
        Dim aXColumn As DataColumn
        Dim aRow As DataRow
        Dim Y_Count As Integer
        Dim aPlotColumn As DataColumn
        Dim aValueColumn As DataColumn
        Dim line As NPlot.LinePlot

        Dim aException As Exception

        Try
            DefineColumns()
            ' DefineSeries must fill Series before the loop below, which reads its first dimension
            ' as the series count.
            DefineSeries()

            LegendGrid.TableStyles.Add(LegendTableStyle)
            '乖離計算用Column
            aXColumn = New DataColumn()
            With aXColumn
                .DataType = System.Type.GetType("System.Int16")
                .ColumnName = "-ABS"
                .DefaultValue = 0
            End With
            ChartTable.Columns.Add(aXColumn)

            With Reader
                ' Only one row is read, so every series' legend row is built from this same first
                ' result row.
                .Read()

                'Yディメンションの数（Count - 1）だけ回り
                For Y_Count = 0 To Series.GetLength(0) - 1

                    aValueColumn = New DataColumn()
                    With aValueColumn
                        .DataType = System.Type.GetType("System.Double")
                        ' Series(i, 0) is the series column name and Series(i, 1) is the key
                        ' handed to AddSeriesRow.
                        .ColumnName = Series(Y_Count, 0) & "__ORG"
                        .DefaultValue = CDec(0)
                    End With
                    ChartTable.Columns.Add(aValueColumn)

                    aPlotColumn = New DataColumn()
                    With aPlotColumn
                        .DataType = System.Type.GetType("System.Double")
                        .ColumnName = Series(Y_Count, 0)
                        .DefaultValue = CDec(0)
                        ' The plotted column is an expression over the raw column, so code writes
                        ' to __ORG and the chart column follows.
                        .Expression = Series(Y_Count, 0) & "__ORG"
                    End With
                    ChartTable.Columns.Add(aPlotColumn)

                    ' In CacheHitRatioForm this index becomes the legend row's color value, which
                    ' ColorIndicatorColumn maps to the same palette entry as this line.
                    AddSeriesRow(Y_Count, Series(Y_Count, 1))

                    line = New NPlot.LinePlot()
                    With line
                        .DataSource = ChartTable
                        '-ABSが乖離計算結果
                        '__ORGがオリジナル結果
                        .OrdinateData = Series(Y_Count, 0)
                        'ｘはabsをデフォルトで置く
                        If (Position = 1) Then .AbscissaData = "-ABS"

                        '色はオーバーしたら最初に戻す
                        .Color = System.Drawing.ColorTranslator.FromHtml(AppConfig.ChartColors(Y_Count Mod (AppConfig.ChartColors.Length)))
                        .Pen.Width = 2
                    End With

                    Plot.Add(line)
                Next
                ' The reader is closed and dropped before the timer runs; each tick executes
                ' Command again for a new reader.
                .Close()
                Reader = Nothing

                If (Position = 1) Then
                    PositionLine.Pen.Color = System.Drawing.Color.Black
                    PositionLine.Pen.Width = 2
                    Plot.Add(PositionLine)
                End If
            End With

            LegendTableStyle.GridColumnStyles(1).Width = MeasureColumnWidth(LegendGrid, "statistics")

            ' Pre-fills MaxPoints + Position + 1 rows. With MaxPoints 3 and Position 1 that is
            ' five rows, whose -ABS values are 0, 0, 1, 2, 3.
            For Y_Count = 0 To AppConfig.MaxPoints + Position
                aRow = ChartTable.NewRow()
                If Y_Count = 0 Then
                    aRow.Item("-ABS") = 0
                Else
                    aRow.Item("-ABS") = Y_Count - 1
                End If
                ChartTable.Rows.Add(aRow)
            Next

        Catch aException
            ' Stopping the timer keeps a failed setup from raising the same error on every tick.
            _refreshTimer.Enabled = False
            ' A reader left open would keep the shared connection busy.
            If Not Reader Is Nothing Then Reader.Close()

            AppConfig.ShowError(aException, "")
        End Try

    End Sub

    Friend Overrides Sub OnRefreshTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Dim row As DataRow
        Dim aSample As DataRow

        Dim aItemCurrent As String
        Dim DataCounter As Long
        Dim aMaxY As Long
        Dim Y_Count As Long

        Dim aException As Exception

        Try
            'SQL文用変数
            aItemCurrent = ""

            DataCounter = 0

            row = Nothing

            aMaxY = 0
            '時間が来たのか?

            If Position < 1 Then
                ' In scrolling mode the oldest row is removed here and the sample is appended
                ' below, so the row count stays fixed.
                ChartTable.Rows.RemoveAt(0)
            ElseIf Position > Plot.XAxis1.WorldMax Then
                ' Past the axis maximum the cursor wraps. The row before Position is copied to the
                ' front with -ABS 0. Because the insert shifts every row down by one,
                ' RemoveAt(Position + 1) drops the row that was at Position, which keeps the count
                ' unchanged. Drawing then restarts at 1.
                Dim aNewrow As DataRow
                aNewrow = ChartTable.NewRow
                aNewrow.ItemArray = ChartTable.Rows(Position - 1).ItemArray
                aNewrow("-ABS") = 0
                ChartTable.Rows.InsertAt(aNewrow, 0)
                ChartTable.Rows.RemoveAt(Position + 1)
                Position = 1

            End If

            ' The same Command is executed again on each tick.
            Reader = Command.ExecuteReader
            aSample = ChartTable.NewRow()
            With Reader
                .Read()

                ' Fills aSample with the new sample and updates the legend statistics.
                ReadRowValues(DataCounter, row, aItemCurrent, aSample, aMaxY)

                .Close()
                Reader = Nothing
            End With

            If (Position < 1) Then
                ChartTable.Rows.Add(aSample)
            Else
                ' Only the __ORG columns are copied into the row at Position; the plotted columns
                ' follow through their expressions.
                For Y_Count = 0 To Series.GetLength(0) - 1

                    With ChartTable.Rows(Position)
                        .Item(Series(Y_Count, 0) & "__ORG") = aSample.Item(Series(Y_Count, 0) & "__ORG")
                    End With
                Next

                ' -ABS is set to the row's own index, so this x value lines up with the cursor
                ' line.
                ChartTable.Rows(Position).Item("-ABS") = Position
                '座標を次へ進める
                PositionLine.AbscissaValue = Position
                Position = Position + 1
            End If
            aSample = Nothing

            ' Redraws only after the table holds the new values.
            Plot.Refresh()

        Catch aException
            ' With the timer off, polling stops after the first failed tick instead of repeating
            ' the error.
            _refreshTimer.Enabled = False
            ' A reader left open would keep the shared connection busy.
            If Not Reader Is Nothing Then Reader.Close()

            AppConfig.ShowError(aException, "")
        End Try
    End Sub

    ''' <summary>
    ''' A subclass assigns Series here; the default leaves it unchanged.
    ''' </summary>
    Friend Overridable Sub DefineSeries()

    End Sub

End Class
