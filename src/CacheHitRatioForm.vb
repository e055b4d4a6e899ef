' Shows the buffer cache hit ratio as a percentage, with one legend row and one plotted series per
' server or database. The column hook builds the legend table and its grid columns. The series
' hook seeds each legend row from the first result row. On every refresh, ReadRowValues turns the
' growth in blocks fetched and hit since the previous sample into the current ratio. The counter
' totals kept in each legend row carry state between samples, so rows must be read back in the
' order they were added.
Imports NPlot
Imports Npgsql

''' <summary>"キャッシュヒット率"のForm</summary>
Friend Class CacheHitRatioForm
    Inherits GraphDataLoader

    Friend Sub New(ByVal item As AppConfig.GraphRequest)
        MyBase.New(item)
        '基本設定
        Me.Text = Target.Description & " : キャッシュヒット率"

        'ICON設定
        Icon = CType(AppConfig.Resources.GetObject("cachehitratio"), System.Drawing.Icon)

        ResourceName = "cachehitratio"

    End Sub

    ''' <summary>
    ''' Runs after the command text is loaded and before it executes. The "oid" parameter is bound
    ''' only for a single-database target; the cluster query gets no parameter.
    ''' </summary>
    Friend Overrides Sub PrepareCommand()

        'SET Parameter
        If Target.Subject = "DB" Then
            Command.Parameters.AddWithValue("oid", Target.RecordId)
        End If

    End Sub

    Friend Overrides Sub DefineColumns()

        Dim columns As DataColumnCollection = ResultTable.Columns
        ' The color column holds the series index. ColorIndicatorColumn maps to it and picks the
        ' same palette entry as the plotted line.
        columns.Add("color")
        With columns("color")
            .DataType = System.Type.GetType("System.Int16")
        End With
        columns.Add("oid")
        columns.Add("current")
        With columns("current")
            .DataType = System.Type.GetType("System.Double")
        End With

        columns.Add("min")
        With columns("min")
            .DataType = System.Type.GetType("System.Double")
        End With

        columns.Add("max")
        With columns("max")
            .DataType = System.Type.GetType("System.Double")
        End With

        columns.Add("avg")
        With columns("avg")
            .DataType = System.Type.GetType("System.Double")
        End With

        ' The running counter totals are kept so that the next sample can be turned into a change
        ' since the last one.
        columns.Add("total_blks_fetched")
        With columns("total_blks_fetched")
            .DataType = System.Type.GetType("System.Int64")
        End With

        columns.Add("total_blks_hit")
        With columns("total_blks_hit")
            .DataType = System.Type.GetType("System.Int64")
        End With

        columns = Nothing

        'GridColumnのcolorインスタンス制作
        LegendTableStyle.GridColumnStyles.Add(New ColorIndicatorColumn(LegendGrid))

        Dim InstanceColumn As New PlainColumn
        With InstanceColumn
            .MappingName = "oid"
            ' Only these two subjects set a header text for the instance column.
            Select Case Target.Subject
                Case "DBCLUSTER"
                    .HeaderText = "サーバー"
                Case "DB"
                    .HeaderText = "データベース"
            End Select
        End With
        LegendTableStyle.GridColumnStyles.Add(InstanceColumn)

        'GridColumnのcurrentインスタンス制作
        Dim CurrentColumn As New RightAlignedColumn
        With CurrentColumn
            .MappingName = "current"
            .HeaderText = "最新"
            .Format = "n"
        End With
        LegendTableStyle.GridColumnStyles.Add(CurrentColumn)

        'GridColumnのminインスタンス制作
        Dim minIntanceColumn As New RightAlignedColumn
        With minIntanceColumn
            .MappingName = "min"
            .HeaderText = "最小"
            .Format = "n"
        End With
        LegendTableStyle.GridColumnStyles.Add(minIntanceColumn)

        'GridColumnのmaxインスタンス制作
        Dim maxIntanceColumn As New RightAlignedColumn
        With maxIntanceColumn
            .MappingName = "max"
            .HeaderText = "最大"
            .Format = "n"
        End With
        LegendTableStyle.GridColumnStyles.Add(maxIntanceColumn)

        Dim avgIntanceColumn As New RightAlignedColumn
        With avgIntanceColumn
            .MappingName = "avg"
            .HeaderText = "平均"
            .Format = "n"
        End With
        LegendTableStyle.GridColumnStyles.Add(avgIntanceColumn)

    End Sub

    ''' <summary>
    ''' Reads the reader's current row, so the caller must already have called Read. min starts at
    ''' 100 and max at 0, the two ends of the percentage range, so the first real sample replaces
    ''' both. avg is the ratio over the counters' whole lifetime.
    ''' </summary>
    Friend Overrides Sub AddSeriesRow(ByVal index As Integer, ByVal ItemKey As String)

        Dim newrow As DataRow

        newrow = ResultTable.NewRow()
        newrow.Item("color") = index

        Select Case Target.Subject
            Case "DBCLUSTER"
                newrow.Item("oid") = Target.Description
            Case "DB"
                newrow.Item("oid") = Reader.Item("oid")
        End Select

        newrow.Item("current") = 0
        newrow.Item("min") = 100
        newrow.Item("max") = 0

        newrow.Item("total_blks_fetched") = Reader.Item("blks_fetched")
        newrow.Item("total_blks_hit") = Reader.Item("blks_hit")

        ' With nothing fetched yet there is no ratio, and 100 avoids dividing by zero.
        If newrow.Item("total_blks_fetched") = 0 Then
            newrow.Item("avg") = 100
        Else
            newrow.Item("avg") = (100 * newrow.Item("total_blks_hit")) / newrow.Item("total_blks_fetched")
        End If

        ResultTable.Rows.Add(newrow)

    End Sub

    ''' <summary>
    ''' index picks the legend row and is advanced, so consecutive calls walk the rows in the order
    ''' AddSeriesRow added them. legendRow is handed back to the caller.
    ''' </summary>
    Friend Overrides Sub ReadRowValues(ByRef index As Long, _
    ByRef legendRow As DataRow, _
    ByVal key As String, _
    ByRef sample As DataRow, _
    ByRef maxY As Long)

        Dim aCurrent As Double
        Dim fetchedDelta As Long
        Dim fetched As Long
        Dim hit As Long

        With Reader
            fetched = .Item("blks_fetched")
            hit = .Item("blks_hit")

            With ResultTable
                legendRow = .Rows(index)
            End With

            ' Only the change since the last sample counts. With stored totals of 1000 fetched and
            ' 900 hit, and new totals of 1200 and 1090, the delta is 200 and the current ratio is
            ' 100 * 190 / 200 = 95.
            fetchedDelta = fetched - legendRow.Item("total_blks_fetched")
            ' If nothing was fetched in the interval, the ratio shows 100. min is not touched in
            ' that case, but max still takes the 100.
            If fetchedDelta = 0 Then
                aCurrent = 100
            Else
                aCurrent = (100 * (hit - legendRow.Item("total_blks_hit"))) / fetchedDelta
                legendRow.Item("min") = Math.Min(CDbl(legendRow.Item("min")), aCurrent)
            End If

            legendRow.Item("max") = Math.Max(CDbl(legendRow.Item("max")), aCurrent)
            legendRow.Item("current") = aCurrent

            ' The new totals become the baseline for the next call. avg stays the ratio since the
            ' counters started, which is 100 * 1090 / 1200 ≈ 90.83 in the example above.
            legendRow.Item("total_blks_fetched") = fetched
            legendRow.Item("total_blks_hit") = hit
            If (fetched = 0) Then legendRow.Item("avg") = 100 Else legendRow.Item("avg") = ((100 * hit) / fetched)
            ' The current ratio goes into the chart's sample row under key.
            sample.Item(key) = aCurrent

            index += 1

        End With

    End Sub

End Class
