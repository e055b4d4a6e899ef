' Graphs the number of server backends per database over time on top of GraphDataLoader.
' PrepareCommand binds the query parameter, DefineColumns builds the legend table and grid, and
' AddSeriesRow or ReadRowValues turns each reader row into a legend row and a chart sample.
' Double-clicking a legend row opens the session activity view for that database.
Imports NPlot
Imports Npgsql

Class SessionCountView
    Inherits GraphDataLoader

    Friend Sub New(ByVal setting As AppConfig.GraphRequest)
        MyBase.New(setting)
        AddHandler LegendGrid.MouseDown, AddressOf Me.OnGridMouseDown
        AddHandler LegendGrid.DoubleClick, AddressOf Me.OnGridDoubleClick
        Me.Text = Target.Description & " : " & "セッション数"
        Me.Icon = CType(AppConfig.Resources.GetObject("numbackends"), System.Drawing.Icon)
        ' "numbackends" names both the icon resource and the view's resource.
        ResourceName = "numbackends"
    End Sub

    ''' <summary>
    ''' A database-scoped request binds the node's RecordId as the oid parameter; a cluster request
    ''' binds nothing.
    ''' </summary>
    Friend Overrides Sub PrepareCommand()
        If Target.Subject = "DB" Then
            Command.Parameters.AddWithValue("oid", Target.RecordId)
        End If
    End Sub

    Friend Overrides Sub DefineColumns()
        Dim cs As DataColumnCollection = ResultTable.Columns
        cs.Add("color")
        cs("color").DataType = System.Type.GetType("System.Int16")
        cs.Add("oid")
        cs("oid").DataType = System.Type.GetType("System.Int64")
        If Target.Subject = "DB" Then
            ' The namespace column exists only at database scope, and no grid column shows it.
            cs.Add("namespace")
        End If
        cs.Add("object")
        cs.Add("current")
        cs("current").DataType = System.Type.GetType("System.Double")
        cs.Add("total")
        cs("total").DataType = System.Type.GetType("System.Int64")
        cs.Add("max")
        cs("max").DataType = System.Type.GetType("System.Int64")
        cs = Nothing

        ' Keep this grid column order: oid at 0, the color indicator at 1, and the name at 2.
        ' OnLegendRowDoubleClick reads grid columns 0 and 2 by index.
        Dim col_oid As New RightAlignedColumn
        col_oid.MappingName = "oid"
        col_oid.HeaderText = "oid"
        ' Width 0 hides the oid column while keeping it at grid index 0.
        col_oid.Width = 0
        LegendTableStyle.GridColumnStyles.Add(col_oid)

        LegendTableStyle.GridColumnStyles.Add(New ColorIndicatorColumn(LegendGrid))

        Dim col_object As New PlainColumn
        col_object.MappingName = "object"
        col_object.HeaderText = "データベース"
        LegendTableStyle.GridColumnStyles.Add(col_object)

        Dim col_current As New RightAlignedColumn
        col_current.MappingName = "current"
        col_current.HeaderText = "最新"
        LegendTableStyle.GridColumnStyles.Add(col_current)

        Dim col_max As New RightAlignedColumn
        col_max.MappingName = "max"
        col_max.HeaderText = "最大"
        LegendTableStyle.GridColumnStyles.Add(col_max)
    End Sub

    Friend Overrides Sub AddSeriesRow( _
           ByVal index As Integer, ByVal oid As String)
        Dim rd As NpgsqlDataReader = Reader
        Dim newrow As DataRow = ResultTable.NewRow
        newrow("color") = index
        newrow("oid") = oid
        newrow("object") = rd("oname")
        ' A single reading fills both current and max, so a series' maximum starts at its first
        ' value.
        Dim number As Long = CType(rd("numbackends"), Long)
        newrow("current") = number
        newrow("max") = number
        ResultTable.Rows.Add(newrow)

        rd = Nothing
    End Sub

    Friend Overrides Sub ReadRowValues( _
           ByRef count As Long, ByRef legendRow As System.Data.DataRow, _
           ByVal oid As String, ByRef sample As System.Data.DataRow, ByRef sigma As Long)
        Dim isNew As Boolean

        Dim rd As NpgsqlDataReader = Reader
        Dim number As Long = CType(rd("numbackends"), Long)
        Try
            ' Legend rows are matched by position: when the row at count has an oid no greater
            ' than the reader's, it is updated and count advances. A greater oid, or a count past
            ' the last row, which raises an IndexOutOfRangeException, starts a new series instead.
            If ResultTable.Rows(count)("oid") <= rd("oid") Then
                With ResultTable
                    legendRow = .Rows(count)
                    ResetCurrentRows(legendRow, oid, count)
                    legendRow("current") = number
                    ' Max is a running maximum: a stored 7 with a new reading of 4 stays 7.
                    legendRow("max") = Math.Max(legendRow("max"), number)
                    sample(oid) = number
                    count = count + 1
                    ' sigma accumulates the readings of every row for the caller.
                    sigma = sigma + number
                End With
            Else
                isNew = True
            End If
        Catch exceptObj As IndexOutOfRangeException
            isNew = True
        End Try
        If isNew Then
            isNew = False

            ' Each new series adds a chart column named by its oid. The column defaults to 0, so
            ' samples taken before the series appeared read as zero.
            Dim datacol As New System.Data.DataColumn
            With datacol
                .DataType = System.Type.GetType("System.Double")
                .ColumnName = oid
                .DefaultValue = 0D
            End With
            ChartTable.Columns.Add(datacol)

            legendRow = ResultTable.NewRow
            ' The color index wraps around the palette; with 8 colors the ninth series (count 8)
            ' reuses color 0.
            legendRow("color") = count Mod AppConfig.ChartColors.Length
            legendRow("oid") = oid
            legendRow("object") = rd("oname")
            legendRow("current") = number
            legendRow("max") = number
            ResultTable.Rows.Add(legendRow)
            sample(oid) = number

            Dim line As New LinePlot
            With line
                .DataSource = ChartTable
                .OrdinateData = oid
                .Color = System.Drawing.ColorTranslator.FromHtml(AppConfig.ChartColors(count Mod AppConfig.ChartColors.Length))
                .Pen.Width = 2.0F
            End With
            Plot.Add(line)
            sigma = sigma + number
        End If

        rd = Nothing
    End Sub

    ''' <summary>
    ''' From a cluster view the double-clicked row supplies the oid and name; from a database view
    ''' the request reuses this view's own target.
    ''' </summary>
    Friend Overrides Sub OnLegendRowDoubleClick(ByVal rownumber As Long)
        Dim request As AppConfig.GraphRequest
        request.Category = "LSessionActivity"
        request.Subject = "DB"
        If Target.Subject = "DBCLUSTER" Then
            request.RecordId = CType(LegendGrid(rownumber, 0), Long)
            request.Description = CType(LegendGrid(rownumber, 2), String)
        Else
            request.Description = Target.Description
            request.RecordId = Target.RecordId
        End If
        MainForm.OpenReport(request)
    End Sub
End Class
