Imports NPlot

''' <summary>
''' グラフのFormの基底クラス。上にグラフ、下に凡例のグリッドを置き、SQLは
''' /sqls/graph/Category/Subject/ から読む。RefreshInterval ごとにウィンドウのスレッドで
''' OnRefreshTimerElapsed を呼ぶ。
''' </summary>
Friend MustInherit Class GraphForm
    Inherits MonitorFormBase

    Protected Plot As NPlot.Windows.PlotSurface2D
    ''' <summary>Position = 1 の時、次に書く位置を示す線</summary>
    Protected PositionLine As New NPlot.VerticalLine
    ''' <summary>1 以上は次に書く行 (固定のX軸を位置線が進む)、0 は行を流す</summary>
    Protected Position As Integer
    Protected LegendGrid As DataGrid
    Protected LegendTableStyle As New DataGridTableStyle
    ''' <summary>凡例の行</summary>
    Protected ResultTable As New DataTable("result")
    ''' <summary>グラフの値。1回の取得が1行</summary>
    Protected ChartTable As New DataTable("chart")
    ''' <summary>
    ''' Subclasses disable this in their error paths so that a failing query is reported once, not
    ''' on every tick.
    ''' </summary>
    Protected _refreshTimer As System.Timers.Timer
    ''' <summary>凡例で最後にマウスが押された行</summary>
    Private mouseRow As Integer = -1

    Friend Sub New(ByVal item As AppConfig.GraphRequest)
        MyBase.New(item)

        Me.Plot = New NPlot.Windows.PlotSurface2D
        Me.Plot.Dock = DockStyle.Fill
        Me.Plot.SmoothingMode = AppConfig.SmoothingLevel
        ' The X range 0 to MaxPoints matches the MaxPoints + 1 rows the loader puts in ChartTable;
        ' Y starts at 10 until the first refresh rescales it.
        Me.Plot.XAxis1.WorldMin = 0
        Me.Plot.XAxis1.WorldMax = AppConfig.MaxPoints
        Me.Plot.YAxis1.WorldMin = 0
        Me.Plot.YAxis1.WorldMax = 10

        Me.LegendGrid = New DataGrid
        Me.LegendGrid.Dock = DockStyle.Bottom
        Me.LegendGrid.Height = 120
        Me.LegendGrid.CaptionVisible = False
        Me.LegendGrid.ReadOnly = True
        Me.LegendGrid.Font = AppConfig.GridFont
        Me.LegendGrid.HeaderFont = AppConfig.GridFont
        ' This must equal ResultTable's table name for the DataGrid to apply this style.
        Me.LegendTableStyle.MappingName = "result"
        Me.LegendTableStyle.RowHeadersVisible = False
        Me.LegendTableStyle.SelectionBackColor = AppConfig.SelectionColor
        Me.LegendTableStyle.SelectionForeColor = Color.Black
        Me.LegendGrid.DataSource = Me.ResultTable

        Dim splitter As New Splitter
        splitter.Dock = DockStyle.Bottom
        ' The fill-docked plot is added first so it takes the space left by the bottom-docked
        ' splitter and grid.
        Me.Controls.Add(Me.Plot)
        Me.Controls.Add(splitter)
        Me.Controls.Add(Me.LegendGrid)
        Me.ClientSize = New Size(480, 400)

        Me.Position = AppConfig.InitialPosition
        Me.MdiParent = AppConfig.MainForm

        Me._refreshTimer = New System.Timers.Timer(AppConfig.RefreshInterval)
        ' Elapsed is marshalled onto this form's thread, so both handlers can touch the grid, the
        ' tables and the plot directly.
        Me._refreshTimer.SynchronizingObject = Me
        ' Handlers run in the order they are added, so the legend is invalidated only after the
        ' refresh has changed its values.
        AddHandler Me._refreshTimer.Elapsed, AddressOf Me.OnRefreshTimerElapsed
        ' 値が変わっても凡例は描き直されないので、更新の後で描き直す
        AddHandler Me._refreshTimer.Elapsed, AddressOf Me.OnLegendChanged
        Me._refreshTimer.Enabled = True
        Try
            Me.OpenReader("/sqls/graph/" & Me.Target.Category & "/" & Me.Target.Subject & "/")
            ' 失敗した時はタイマーを止める
            Me.LoadGraphData()
            ' 凡例の行が揃ってから結び直す。Mono では表示前に行が増えると先頭の行が隠れる。
            Me.LegendGrid.DataSource = Nothing
            Me.LegendGrid.DataSource = Me.ResultTable
        Catch ex As Exception
            Me._refreshTimer.Enabled = False
            AppConfig.ShowError(ex, "")
        End Try
    End Sub

    ''' <summary>凡例、グラフの列と線を Reader の最初の結果から作る。</summary>
    Friend MustOverride Sub LoadGraphData()

    ''' <summary>1回分の値を読み、凡例とグラフを更新する。</summary>
    Friend MustOverride Sub OnRefreshTimerElapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)

    ''' <summary>凡例の行がダブルクリックされた時</summary>
    Friend Overridable Sub OnLegendRowDoubleClick(ByVal row As Long)
    End Sub

    Protected Sub OnGridMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' The row is captured on mouse down because the DoubleClick event carries no coordinates;
        ' a click outside cells and row headers clears it to -1.
        Dim hit As DataGrid.HitTestInfo = Me.LegendGrid.HitTest(e.X, e.Y)
        If hit.Type = DataGrid.HitTestType.Cell OrElse hit.Type = DataGrid.HitTestType.RowHeader Then
            Me.mouseRow = hit.Row
        Else
            Me.mouseRow = -1
        End If
    End Sub

    Protected Sub OnGridDoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        ' The bounds check keeps a cleared or out-of-range index from reaching
        ' OnLegendRowDoubleClick.
        If Me.mouseRow >= 0 AndAlso Me.mouseRow < Me.ResultTable.Rows.Count Then
            Me.OnLegendRowDoubleClick(Me.mouseRow)
        End If
    End Sub

    Private Sub OnLegendChanged(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        Me.LegendGrid.Invalidate()
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As EventArgs)
        ' The timer is stopped and disposed before the base close, so no later tick refreshes a
        ' closed window.
        Me._refreshTimer.Enabled = False
        Me._refreshTimer.Dispose()
        MyBase.OnClosed(e)
    End Sub

    ''' <summary>
    ''' Recursively sets "current" to 0 for each row whose oid is below the given oid. It expects
    ''' row to be ResultTable.Rows(index), rows sorted by ascending oid, and a row with an oid
    ''' &gt;= the given one to exist.
    ''' </summary>
    Friend Sub ResetCurrentRows(ByRef row As DataRow, ByRef oid As String, ByRef index As Long)

        ' Comparing as Int64 puts oid "9" below "10", which a string comparison would not do.
        If (Convert.ToInt64(row.Item("oid")) < Convert.ToInt64(oid)) Then
            ' This re-reads the row at index, which the caller passes as the same row, marks it
            ' and advances index.
            row = ResultTable.Rows(CInt(index))
            row.Item("current") = 0
            index += 1

            ' Each call moves to the next row; recursion stops at the first oid not below the
            ' target, using one stack frame per row it resets.
            row = ResultTable.Rows(CInt(index))
            ResetCurrentRows(row, oid, index)
        End If

    End Sub

End Class
