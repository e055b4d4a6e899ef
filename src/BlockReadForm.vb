''' <summary>
''' A chart window that tracks block-read counts (physical or logical, chosen by the request's
''' Category) per database or per database object, with a legend grid beside the chart. The grid is
''' backed by ResultTable and the chart by ChartTable. DefineColumns builds both the ResultTable
''' columns and the grid column styles. AddSeriesRow seeds a legend row from the current Reader row.
''' ReadRowValues turns each later reading of the cumulative blks_read counter into a per-interval
''' delta, adding a column and a line plot for any object not seen before. Double-clicking a legend
''' row builds a new DB-level request and opens it as a further report.
''' </summary>
Friend Class BlockReadForm

    Inherits GraphDataLoader

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Friend Sub New(ByVal p_oStatusInfo As AppConfig.GraphRequest)
        MyBase.New(p_oStatusInfo)

        ' A Category other than these two leaves ResourceName, Text and Icon as the base class set
        ' them.
        Select Case Me.Target.Category
            Case "GPhysicalBlocksRead"
                Me.ResourceName = "diskblocksread"
                Me.Text = Me.Target.Description & " : ディスク読込ブロック数"
                Me.Icon = AppConfig.Resources.GetObject("physicalblocksread")
            Case "GLogicalBlocksRead"
                Me.ResourceName = "logicalblocksread"
                Me.Text = Me.Target.Description & " : 論理読込みブロック数"
                Me.Icon = AppConfig.Resources.GetObject("logicalblocksread")
        End Select

        ' Both grid events are routed to handlers whose code is not in this class; the
        ' double-click path presumably ends in OnLegendRowDoubleClick with the clicked row.
        AddHandler Me.LegendGrid.MouseDown, AddressOf Me.OnGridMouseDown
        AddHandler Me.LegendGrid.DoubleClick, AddressOf Me.OnGridDoubleClick
    End Sub

    ''' <summary>
    ''' SQL パラメータ作成
    ''' </summary>
    Friend Overrides Sub PrepareCommand()

        If Me.Target.ObjectId > 0 Then
            ' ObjectId is passed as the oid parameter. It is omitted when zero or negative.
            Me.Command.Parameters.AddWithValue("oid", Me.Target.ObjectId)
        End If

    End Sub

    ''' <summary>
    ''' データグリッドスタイル作成
    ''' </summary>
    Friend Overrides Sub DefineColumns()
        Dim l_oColumn As RightAlignedColumn
        Dim l_oColumnOID As RightAlignedColumn
        Dim l_oColumnOBJ As PlainColumn
        Dim l_oColumnMAX As RightAlignedColumn
        Dim l_oColumnTTL As RightAlignedColumn
        Dim l_oColumnOTYPE As PlainColumn
        Dim l_oColumnNSP As PlainColumn

        ' The namespace and otype columns exist only for DB subjects, so AddSeriesRow and
        ' ReadRowValues must test the same conditions before writing those items.
        With Me.ResultTable.Columns
            .Add("color")
            .Item("color").DataType = System.Type.GetType("System.Int16")
            .Add("oid")

            If Me.Target.Subject = "DB" Then
                If AppConfig.GetVersionNumber() >= 7.3 Then .Add("namespace")
                ' In DB mode Filter is read without a Nothing check, so Filter must be set for
                ' DB targets.
                If Me.Target.Filter.IndexOf("@unit=""tablerelations""") >= 0 _
                    Or Me.Target.Filter.IndexOf("@unit=""objectindividual""") >= 0 Then

                    .Add("otype")
                End If
            End If

            .Add("object")
            .Add("current")
            ' current is Double while total and max are Int64; ReadRowValues writes whole-number
            ' deltas into all three.
            .Item("current").DataType = System.Type.GetType("System.Double")
            .Add("total")
            .Item("total").DataType = System.Type.GetType("System.Int64")
            .Add("max")
            .Item("max").DataType = System.Type.GetType("System.Int64")
        End With
        ' カラーバー
        Me.LegendTableStyle.GridColumnStyles.Add(New ColorIndicatorColumn(Me.LegendGrid))

        ' OID
        l_oColumnOID = New RightAlignedColumn
        l_oColumnOID.MappingName = "oid"
        ' Width 0 hides the OID but keeps it at grid column 1, which OnLegendRowDoubleClick reads.
        l_oColumnOID.Width = 0
        Me.LegendTableStyle.GridColumnStyles.Add(l_oColumnOID)

        ' The order column styles are added in fixes the grid column indexes used in
        ' OnLegendRowDoubleClick.
        If Me.Target.Subject = "DB" And AppConfig.GetVersionNumber() >= 7.3 Then
            ' Namespace
            l_oColumnNSP = New PlainColumn
            l_oColumnNSP.MappingName = "namespace"
            l_oColumnNSP.HeaderText = "スキーマ"
            Me.LegendTableStyle.GridColumnStyles.Add(l_oColumnNSP)
        End If

        ' Object
        l_oColumnOBJ = New PlainColumn
        l_oColumnOBJ.MappingName = "object"
        ' For any Subject other than these two the object column keeps an empty header.
        Select Case Me.Target.Subject
            Case "DBCLUSTER"
                l_oColumnOBJ.HeaderText = "データベース"
            Case "DB"
                l_oColumnOBJ.HeaderText = "オブジェクト"
        End Select
        Me.LegendTableStyle.GridColumnStyles.Add(l_oColumnOBJ)

        ' This test does not check Subject, so for a non-DB target whose Filter names one of these
        ' units a style is mapped to otype even though no otype column was added to ResultTable.
        If (Me.Target.Filter Is Nothing) = False Then

            If Me.Target.Filter.IndexOf("@unit=""tablerelations""") >= 0 _
                Or Me.Target.Filter.IndexOf("@unit=""objectindividual""") >= 0 Then

                ' オブジェクトタイプ
                l_oColumnOTYPE = New PlainColumn
                l_oColumnOTYPE.MappingName = "otype"
                l_oColumnOTYPE.HeaderText = "タイプ"
                Me.LegendTableStyle.GridColumnStyles.Add(l_oColumnOTYPE)

            End If

        End If

        ' 現在値
        l_oColumn = New RightAlignedColumn
        ' Display order is current, max, total, which differs from the ResultTable column order;
        ' the grid maps columns by MappingName, not by position.
        l_oColumn.MappingName = "current"
        l_oColumn.HeaderText = "最新"
        Me.LegendTableStyle.GridColumnStyles.Add(l_oColumn)

        ' 最大値
        l_oColumnMAX = New RightAlignedColumn
        l_oColumnMAX.MappingName = "max"
        l_oColumnMAX.HeaderText = "最大"
        Me.LegendTableStyle.GridColumnStyles.Add(l_oColumnMAX)

        ' 統計合計値
        l_oColumnTTL = New RightAlignedColumn
        l_oColumnTTL.MappingName = "total"
        l_oColumnTTL.HeaderText = "合計"
        Me.LegendTableStyle.GridColumnStyles.Add(l_oColumnTTL)

    End Sub

    ''' <summary>
    ''' データグリッドビュー情報行作成
    ''' </summary>
    Friend Overrides Sub AddSeriesRow(ByVal p_iColor As Integer, ByVal p_sOid As String)
        Dim l_rowNewData As System.Data.DataRow
        Dim l_oReader As Npgsql.NpgsqlDataReader

        l_oReader = Me.Reader
        ' Only the baseline is stored: current and max start at 0, and total holds the raw counter
        ' so the next reading can be turned into a delta.
        l_rowNewData = Me.ResultTable.NewRow

        l_rowNewData.Item("color") = p_iColor
        l_rowNewData.Item("oid") = p_sOid
        If Me.Target.Subject = "DB" Then
            If AppConfig.GetVersionNumber() >= 7.3 Then
                l_rowNewData.Item("namespace") = l_oReader.Item("namespace")
            End If
            If Me.Target.Filter.IndexOf("@unit=""tablerelations""") >= 0 _
                Or Me.Target.Filter.IndexOf("@unit=""objectindividual""") >= 0 Then

                l_rowNewData.Item("otype") = l_oReader.Item("relkind")
            End If
        End If
        l_rowNewData.Item("object") = l_oReader.Item("oname")

        l_rowNewData.Item("current") = 0
        l_rowNewData.Item("total") = l_oReader.Item("blks_read")
        l_rowNewData.Item("max") = 0

        Me.ResultTable.Rows.Add(l_rowNewData)
    End Sub

    ''' <summary>
    ''' あるテーブルの新規データが取得された時
    ''' </summary>
    Friend Overrides Sub ReadRowValues(ByRef p_iIndex As Long, ByRef p_rowPrevData As System.Data.DataRow, ByVal p_sOid As String, ByRef p_rowNewData As System.Data.DataRow, ByRef p_iValueMaxY As Long)
        Dim l_bIsNewData As Boolean
        Dim l_iValueY As Long
        Dim l_iValue As Long
        Dim l_exIndex As System.IndexOutOfRangeException
        Dim l_oColumn As System.Data.DataColumn
        Dim l_oPlot As NPlot.LinePlot
        Dim l_oReader As Npgsql.NpgsqlDataReader
        l_oReader = Me.Reader
        ' blks_read is cumulative since the server counters were last reset, so every plotted
        ' value except a series' first is a difference between two readings.
        l_iValue = l_oReader("blks_read")

        Try
            ' ResultTable rows are walked by p_iIndex in step with the reader rows. Rows(p_iIndex)
            ' throws IndexOutOfRangeException once the index passes the last row, and the Catch
            ' treats that as a new object.
            If Me.ResultTable.Rows(p_iIndex).Item("oid") <= l_oReader("oid") Then
                p_rowPrevData = Me.ResultTable.Rows(p_iIndex)
                '  データの更新
                Me.ResetCurrentRows(p_rowPrevData, p_sOid, p_iIndex)
                With p_rowPrevData

                    ' Example: stored total 1500 and a new reading of 1620 give current 120. max
                    ' becomes the larger of the old max and 120, total becomes 1620, and the chart
                    ' point is 120.
                    l_iValueY = l_iValue - .Item("total")
                    .Item("current") = l_iValueY
                    .Item("max") = System.Math.Max(.Item("max"), l_iValueY)
                    .Item("total") = l_iValue
                    p_rowNewData.Item(p_sOid) = l_iValueY
                    ' The index only advances on a match, so a new object inserted below does not
                    ' shift later comparisons.
                    p_iIndex += 1
                    p_iValueMaxY = System.Math.Max(l_iValueY, p_iValueMaxY)
                End With
            Else
                l_bIsNewData = True
            End If
        Catch l_exIndex
            ' Running past the end of ResultTable means this reader row belongs to an object not
            ' yet listed.
            l_bIsNewData = True
        End Try
        If l_bIsNewData Then

            '  OIDに対応する行が存在しない場合、データを追加する
            l_bIsNewData = False

            ' データグリッドのカラムを追加
            l_oColumn = New System.Data.DataColumn
            ' Earlier chart rows get 0 in this new column through DefaultValue, so the new line
            ' starts at zero for past timestamps.
            With l_oColumn
                .DataType = System.Type.GetType("System.Double")
                .ColumnName = p_sOid
                .DefaultValue = 0D
            End With
            Me.ChartTable.Columns.Add(l_oColumn)

            '  情報表ビューの新規行の追加
            p_rowPrevData = Me.ResultTable.NewRow
            ' The colour index wraps around ChartColors. With 8 colours, for example, index 9
            ' reuses colour 1, and the line plot below uses the same wrapped index so the legend
            ' bar and line match.
            p_rowPrevData.Item("color") = p_iIndex Mod AppConfig.ChartColors.Length
            p_rowPrevData.Item("oid") = p_sOid
            If Me.Target.Subject = "DB" AndAlso AppConfig.GetVersionNumber() >= 7.3 Then
                p_rowPrevData.Item("namespace") = l_oReader.Item("namespace")
            End If
            If Me.Target.Subject = "DB" AndAlso (Me.Target.Filter.IndexOf("@unit=""tablerelations""") >= 0 _
                Or Me.Target.Filter.IndexOf("@unit=""objectindividual""") >= 0) Then
                p_rowPrevData.Item("otype") = l_oReader.Item("relkind")
            End If
            p_rowPrevData.Item("object") = l_oReader.Item("oname")
            ' A newly seen object has no previous reading, so its first point is the raw
            ' cumulative count rather than a delta, which can make this point far larger than
            ' later ones.
            p_rowPrevData.Item("current") = l_iValue
            p_rowPrevData.Item("total") = l_iValue
            p_rowPrevData.Item("max") = l_iValue
            Me.ResultTable.Rows.Add(p_rowPrevData)
            p_rowNewData.Item(p_sOid) = l_iValue
            ' 折れ線追加
            l_oPlot = New NPlot.LinePlot
            With l_oPlot
                .DataSource = Me.ChartTable
                .OrdinateData = p_sOid
                .Color = System.Drawing.ColorTranslator.FromHtml(AppConfig.ChartColors(p_iIndex Mod AppConfig.ChartColors.Length))
                .Pen.Width = 2
            End With
            Me.Plot.Add(l_oPlot)
            ' p_iValueMaxY accumulates the largest value across all objects in this reading,
            ' presumably for scaling the Y axis.
            p_iValueMaxY = System.Math.Max(l_iValue, p_iValueMaxY)
        End If
    End Sub

    ''' <summary>
    ''' データグリッドダブルクリック時のオブジェクト追加状態情報作成
    ''' </summary>
    Friend Overrides Sub OnLegendRowDoubleClick(ByVal p_iGridRow As Long)
        Dim l_oStatusInfo As AppConfig.GraphRequest

        l_oStatusInfo = New AppConfig.GraphRequest

        l_oStatusInfo.Category = Me.Target.Category
        ' The new report is always at DB level; from a cluster view this drills into one database,
        ' and from a DB view into one object.
        l_oStatusInfo.Subject = "DB"

        If Me.Target.Subject = "DBCLUSTER" Then
            ' With a DBCLUSTER subject there is no namespace column, so grid column 1 is the
            ' hidden oid and column 2 is the database name.
            l_oStatusInfo.RecordId = Me.LegendGrid.Item(p_iGridRow, 1)
            l_oStatusInfo.Description = Me.LegendGrid.Item(p_iGridRow, 2)
        Else
            l_oStatusInfo.Description = Me.Target.Description
            l_oStatusInfo.RecordId = Me.Target.RecordId
            Dim l_iTypeColumn As Integer
            Dim l_sTYPE As String

            ' In table-summary mode no type column is shown, so every row is treated as a table.
            If Me.Target.Filter.IndexOf("@unit=""tablesummary""") >= 0 Then
                l_sTYPE = "table"
            Else
                ' The type column follows color, oid and object, plus namespace when present. That
                ' gives index 3 at version 7.2 and index 4 when the namespace column is added (7.3
                ' and later).
                If AppConfig.GetVersionNumber() = 7.2 Then
                    l_iTypeColumn = 3
                Else
                    l_iTypeColumn = 4
                End If
                l_sTYPE = Me.LegendGrid(p_iGridRow, l_iTypeColumn)
            End If

            Select Case l_sTYPE
                Case "index", "TOAST table", "TOAST index", "table"

                    Dim l_sSQLSpace As String = "/sqls/any/"
                    Dim l_sSQLID As String = "@unit=""getobject"" and @type=""" & l_sTYPE & """"
                    Dim l_sParams As String(,) = New String(0, 1) {}
                    l_sParams(0, 0) = "oid"
                    Dim l_iOid As Integer

                    Select Case l_sTYPE

                        Case "table"
                            l_iOid = Convert.ToInt32(Me.LegendGrid(p_iGridRow, 1))

                            ' The oid query is repeated, each time feeding back the value it
                            ' returned, until it returns 0. ObjectId is the last oid sent, not the
                            ' 0. Example: grid oid 16384 returns 16390, then 16390 returns 0, so
                            ' ObjectId is 16390.
                            Do
                                l_sParams(0, 1) = Convert.ToString(l_iOid)
                                l_iOid = CType(Me.QueryScalar(l_sSQLSpace, l_sSQLID, l_sParams), Int32)
                            Loop While l_iOid <> 0
                            l_oStatusInfo.ObjectId = l_sParams(0, 1)
                        Case Else
                            ' For index and TOAST types a single lookup maps the grid oid to the
                            ' ObjectId used by the new report.
                            l_sParams(0, 1) = Me.LegendGrid(p_iGridRow, 1)
                            l_oStatusInfo.ObjectId = CType(Me.QueryScalar(l_sSQLSpace, l_sSQLID, l_sParams), Long)
                    End Select
                Case Else
                    ' Any other type passes the row's own oid straight through.
                    l_oStatusInfo.ObjectId = Me.LegendGrid(p_iGridRow, 1)
            End Select
            ' With this filter the new report shows the object-type column, and its positive
            ' ObjectId makes PrepareCommand add the oid parameter.
            l_oStatusInfo.Filter = "@unit=""tablerelations"""
        End If

        MainForm.OpenReport(l_oStatusInfo)
    End Sub

End Class
