Imports NPlot
Imports Npgsql

''' <summary>データを取得するだけのFormの基底クラス</summary>
Friend MustInherit Class PollingPlotForm
    Inherits GraphForm

    ''' <summary>Yディメンションの定義</summary>
    Protected Samples As System.Array

    ''' <summary>基本設定</summary>
    ''' <remarks></remarks>
    Friend Sub New(ByVal item As AppConfig.GraphRequest)
        MyBase.New(item)
    End Sub

    ''' <summary>NPlotのための処理</summary>
    Friend Overrides Sub LoadGraphData()
        Dim aArray00 As DataColumn
        Dim row01 As DataRow
        Dim aYPlots As Integer()
        Dim Y_Count As Integer
        Dim aArray11 As DataColumn
        Dim aArray01 As DataColumn
        Dim line As NPlot.LinePlot

        Dim aException As Exception

        Try
            ' The array has MaxPoints + Position + 1 entries, matching the rows prefilled
            ' below.
            ReDim aYPlots(AppConfig.MaxPoints + Position)
            DefineColumns()
            ConfigureGrid()

            LegendGrid.TableStyles.Add(LegendTableStyle)
            '乖離計算用Column
            aArray00 = New DataColumn()
            With aArray00
                .DataType = System.Type.GetType("System.Int16")
                .ColumnName = "-ABS"
                .DefaultValue = 0
            End With
            ChartTable.Columns.Add(aArray00)

            With Reader
                ' AddSeriesRow reads the current reader row, so Read must come before the
                ' loop.
                .Read()

                'Yディメンションの数（Count - 1）だけ回り
                For Y_Count = 0 To Samples.GetLength(0) - 1

                    aArray01 = New DataColumn()
                    With aArray01
                        .DataType = System.Type.GetType("System.Double")
                        ' Values are written to the "__ORG" column. The plotted column is an
                        ' expression copying it, and expression columns cannot be assigned
                        ' directly.
                        .ColumnName = Samples(Y_Count, 0) & "__ORG"
                        .DefaultValue = CDec(0)
                    End With
                    ChartTable.Columns.Add(aArray01)

                    aArray11 = New DataColumn()
                    With aArray11
                        .DataType = System.Type.GetType("System.Double")
                        .ColumnName = Samples(Y_Count, 0)
                        .DefaultValue = CDec(0)
                        .Expression = Samples(Y_Count, 0) & "__ORG"
                    End With
                    ChartTable.Columns.Add(aArray11)

                    AddSeriesRow(Y_Count, Samples(Y_Count, 1))

                    line = New NPlot.LinePlot()
                    With line
                        .DataSource = ChartTable
                        '-ABSが乖離計算結果
                        '__ORGがオリジナル結果
                        .OrdinateData = Samples(Y_Count, 0)
                        'ｘはabsをデフォルトで置く
                        If (Position = 1) Then .AbscissaData = "-ABS"

                        '色はオーバーしたら最初に戻す
                        .Color = System.Drawing.ColorTranslator.FromHtml(AppConfig.ChartColors(Y_Count Mod (AppConfig.ChartColors.Length)))
                        .Pen.Width = 2
                    End With

                    Plot.Add(line)
                Next
                .Close()
                ' Cleared so each timer tick opens its own reader from Command.
                Reader = Nothing

                ' The position marker is only drawn in sweep mode (Position = 1).
                If (Position = 1) Then
                    PositionLine.Pen.Color = System.Drawing.Color.Black
                    PositionLine.Pen.Width = 2
                    Plot.Add(PositionLine)
                End If
            End With

            ' This relies on DefineColumns having added the colour indicator as style 0.
            LegendTableStyle.GridColumnStyles(1).Width = MeasureColumnWidth(LegendGrid, "statistics")

            Dim newData As DataTable
            newData = ChartTable
            ' For example, MaxPoints 100 and Position 1 give 102 rows with X values 0, 0, 1,
            ' …, 100.
            For Y_Count = 0 To AppConfig.MaxPoints + Position
                row01 = newData.NewRow()
                If Y_Count = 0 Then
                    row01.Item("-ABS") = 0
                Else
                    row01.Item("-ABS") = Y_Count - 1
                End If
                newData.Rows.Add(row01)

                aYPlots(Y_Count) = 0
            Next

            newData = Nothing

        Catch aException
            ' The timer is stopped so a failing query does not raise the error again on every
            ' tick.
            _refreshTimer.Enabled = False
            ' A reader left open would keep the shared connection busy.
            If Not Reader Is Nothing Then Reader.Close()

            AppConfig.ShowError(aException, "")
        End Try

    End Sub

    Friend Overrides Sub OnRefreshTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Dim row As DataRow
        Dim aROW01 As DataRow

        Dim aItemCurrent As String
        Dim DataCounter As Long
        Dim adttmp As Long
        Dim irow As Integer
        Dim Y_Count As Long

        Dim aException As Exception

        Try
            'SQL文用変数
            aItemCurrent = ""

            DataCounter = 0

            row = Nothing

            adttmp = 0
            irow = 0
            '時間が来たのか?

            If Position < 1 Then
                ChartTable.Rows.RemoveAt(0)
            ElseIf Position > Plot.XAxis1.WorldMax Then
                Dim aNewrow As DataRow
                aNewrow = ChartTable.NewRow
                aNewrow.ItemArray = ChartTable.Rows(Position - 1).ItemArray
                aNewrow("-ABS") = 0
                ChartTable.Rows.InsertAt(aNewrow, 0)
                ChartTable.Rows.RemoveAt(Position + 1)
                Position = 1

            End If

            Reader = Command.ExecuteReader
            aROW01 = ChartTable.NewRow()
            With Reader
                .Read()

                ' Fills aROW01 with the new sample and updates the legend statistics.
                ReadRowValues(DataCounter, row, aItemCurrent, aROW01, adttmp)

                .Close()
                Reader = Nothing
            End With

            If (Position < 1) Then
                ChartTable.Rows.Add(aROW01)
            Else
                ' Only the "__ORG" columns are copied; the plotted columns follow through
                ' their expressions.
                For Y_Count = 0 To Samples.GetLength(0) - 1

                    With ChartTable.Rows(Position)
                        .Item(Samples(Y_Count, 0) & "__ORG") = aROW01.Item(Samples(Y_Count, 0) & "__ORG")
                    End With
                Next

                ChartTable.Rows(Position).Item("-ABS") = Position
                '座標を次へ進める
                PositionLine.AbscissaValue = Position
                Position = Position + 1
            End If
            aROW01 = Nothing

            Plot.Refresh()

        Catch aException
            _refreshTimer.Enabled = False
            ' A reader left open would keep the shared connection busy.
            If Not Reader Is Nothing Then Reader.Close()

            AppConfig.ShowError(aException, "")
        End Try
    End Sub

    Friend Overridable Sub ConfigureGrid()

    End Sub

End Class
