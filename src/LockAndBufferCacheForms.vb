' Two database list forms: LockMonitorForm lists locks with a tab that shows the selected row's
' SQL text, and BufferCacheForm lists buffer cache usage per relation. Each overrides the same
' members of its base: DefineColumns adds DataTable columns and matching grid column styles,
' PrepareCommand binds Target.RecordId as the oid parameter, and AddSeriesRow copies one row from
' Me.Reader into _resultTable. In the lock form the column set changes with
' AppConfig.GetVersionNumber at 7.4, 8.1 and 8.2, and DefineColumns and AddSeriesRow must use the
' same thresholds so every copied field has a column.
Imports Npgsql

''' <summary>
''' Adds a SQL text tab next to the inherited grid and keeps it in step with the selected row.
''' </summary>
Class LockMonitorForm
    Inherits TabbedListFormBase

    ''' <summary>
    ''' Tab created in the constructor; RefreshDetails writes into its _sqlTextBox.
    ''' </summary>
    Private mSQLTextTab As SqlTextTabPage
    'コンストラクタ
    Friend Sub New(ByVal request As AppConfig.GraphRequest)
        MyBase.New(request)
        Me.Text = Me.Target.Description + " : ロック"

        Me.Icon = AppConfig.Resources.GetObject("lock")
        Me.ResourceName = "lock"

        Me.mSQLTextTab = New SqlTextTabPage("SQL文")

        'タブを追加
        Me._tabControl.TabPages.Add(Me.mSQLTextTab)

        ' Moving the current cell and any change to the bound list both refresh the SQL tab, so it
        ' follows the selection and reloaded data.
        AddHandler Me._grid.CurrentCellChanged, AddressOf Me.grid_CurrentCellChanged
        AddHandler Me._resultView.ListChanged, AddressOf Me.data_table_ListChanged

        ' Fills the tab once for whatever row is current after construction.
        Me.RefreshDetails()
    End Sub
    Private Sub grid_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs)
        '取得表示情報表示
        Me.RefreshDetails()
    End Sub
    Private Sub data_table_ListChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ListChangedEventArgs)
        '取得表示情報表示
        Me.RefreshDetails()
    End Sub

    ''' <summary>
    ''' Shows the selected row's current_query in the SQL tab.
    ''' </summary>
    Friend Overrides Sub RefreshDetails()
        ' CurrentRowIndex is -1 when the grid has no current row, and then the tab keeps its
        ' previous text.
        If Me._grid.CurrentRowIndex >= 0 Then
            ' Finds the grid column by looking up the position of the style mapped to
            ' current_query, so the lookup still works when version-dependent styles shift column
            ' positions; the cell text passes through AppConfig.NormalizeNewlines before display.
            Me.mSQLTextTab._sqlTextBox.Text = AppConfig.NormalizeNewlines(CType(Me._grid.Item(Me._grid.CurrentRowIndex, Me._gridTableStyle.GridColumnStyles.IndexOf(Me._gridTableStyle.GridColumnStyles("current_query"))), String))
        End If
    End Sub


    'データベース取得用のコマンドオブジェクトにパラメータの追加
    Friend Overrides Sub PrepareCommand()
        'oidパラメータを追加
        Me.Command.Parameters.AddWithValue("oid", (Me.Target.RecordId))
    End Sub

    'グリッドのスタイル設定時のカラムの追加設定
    Friend Overrides Sub DefineColumns()
        ' Graphics used only to measure header and sample strings in the grid font; it is released
        ' at the end of the method.
        Dim gr As Graphics = Me._grid.CreateGraphics

        'グリッドにスタイルをセット
        With Me._resultTable.Columns
            ' Columns left without a DataType hold strings; pid and transactionid are Int64,
            ' query_start is DateTime, and transaction is Int64 only for versions up to and
            ' including 8.2, so from 8.3 on it holds text.
            .Add("usename")
            .Add("namespace")
            .Add("relname")
            .Add("transaction")
            If AppConfig.GetVersionNumber() <= 8.2 Then
                .Item("transaction").DataType = Type.GetType("System.Int64")
            End If
            .Add("pid")
            .Item("pid").DataType = Type.GetType("System.Int64")
            .Add("mode")
            .Add("granted")
            .Add("username")
            .Add("current_query")
            ' query_start exists from 7.4, and locktype and transactionid only from 8.1; the
            ' nesting means 8.1 and later also get the 7.4 column.
            If AppConfig.GetVersionNumber() >= 7.4 Then
                .Add("query_start")
                .Item("query_start").DataType = Type.GetType("System.DateTime")
                If AppConfig.GetVersionNumber() >= 8.1 Then
                    .Add("locktype")
                    .Add("transactionid")
                    .Item("transactionid").DataType = Type.GetType("System.Int64")
                End If
            End If
        End With

        ' The indicator style is added first, so it is the leftmost column.
        Me._gridTableStyle.GridColumnStyles.Add(New ColorIndicatorColumn(Me._grid))

        Dim pid_column_style As RightAlignedColumn = New RightAlignedColumn()
        pid_column_style.MappingName = "pid"
        pid_column_style.HeaderText = "PID"
        ' PID width is the measured width of an eight-digit sample, rounded up.
        pid_column_style.Width = Convert.ToInt32(Math.Ceiling(gr.MeasureString("12345678", Me._grid.Font).Width))
        Me._gridTableStyle.GridColumnStyles.Add(pid_column_style)

        Dim username_column_style As PlainColumn = New PlainColumn()
        username_column_style.MappingName = "username"
        username_column_style.HeaderText = "ユーザー"
        username_column_style.NullText = ""
        Me._gridTableStyle.GridColumnStyles.Add(username_column_style)

        Dim namespace_column_style As PlainColumn = New PlainColumn()
        namespace_column_style.MappingName = "namespace"
        namespace_column_style.HeaderText = "スキーマ"
        namespace_column_style.NullText = ""
        Me._gridTableStyle.GridColumnStyles.Add(namespace_column_style)

        Dim relation_column_style As PlainColumn = New PlainColumn()
        relation_column_style.MappingName = "relname"
        relation_column_style.HeaderText = "オブジェクト"
        relation_column_style.NullText = ""
        Me._gridTableStyle.GridColumnStyles.Add(relation_column_style)

        If AppConfig.GetVersionNumber() >= 8.1 Then
            Dim locktype_column_style As PlainColumn = New PlainColumn()
            locktype_column_style.MappingName = "locktype"
            locktype_column_style.HeaderText = "オブジェクトタイプ"
            locktype_column_style.NullText = ""
            Me._gridTableStyle.GridColumnStyles.Add(locktype_column_style)
        End If

        Dim transaction_column_style As RightAlignedColumn
        Dim virtual_transaction_column_style As PlainColumn
        Dim sizeF_work As SizeF

        ' The transaction header width is measured into this variable, not into the style, which
        ' keeps its default width; the value feeds only the current_query width sum below.
        Dim transaction_column_width As Integer = 0

        ' Up to and including 8.2 the transaction column is right-aligned with one header; for any
        ' later version it is a plain column with another header, matching the column type set
        ' above.
        If AppConfig.GetVersionNumber() <= 8.2 Then
            transaction_column_style = New RightAlignedColumn()
            transaction_column_style.MappingName = "transaction"
            transaction_column_style.HeaderText = "トランザクションID"
            transaction_column_style.NullText = ""
            sizeF_work = gr.MeasureString(transaction_column_style.HeaderText, Me._grid.Font)
            transaction_column_width = Convert.ToInt32(Math.Ceiling(sizeF_work.Width) + 16)
            Me._gridTableStyle.GridColumnStyles.Add(transaction_column_style)
        Else
            virtual_transaction_column_style = New PlainColumn()
            virtual_transaction_column_style.MappingName = "transaction"
            virtual_transaction_column_style.HeaderText = "仮想トランID"
            virtual_transaction_column_style.NullText = ""

            sizeF_work = gr.MeasureString(virtual_transaction_column_style.HeaderText, Me._grid.Font)
            transaction_column_width = Convert.ToInt32(Math.Ceiling(sizeF_work.Width) + 16)
            Me._gridTableStyle.GridColumnStyles.Add(virtual_transaction_column_style)
        End If


        If AppConfig.GetVersionNumber() >= 8.1 Then
            Dim transactionid_column_style As RightAlignedColumn
            transactionid_column_style = New RightAlignedColumn()
            transactionid_column_style.MappingName = "transactionid"
            transactionid_column_style.HeaderText = "ロック中トランID"
            transactionid_column_style.NullText = ""

            ' This header width, and the granted width below, add 16 pixels of padding to the
            ' rounded-up text width.
            With transactionid_column_style
                sizeF_work = gr.MeasureString(.HeaderText, Me._grid.Font)
                .Width = Convert.ToInt32(Math.Ceiling(sizeF_work.Width) + 16)
            End With

            Me._gridTableStyle.GridColumnStyles.Add(transactionid_column_style)

        End If


        Dim mode_column_style As PlainColumn

        mode_column_style = New PlainColumn()
        mode_column_style.MappingName = "mode"
        mode_column_style.HeaderText = "ロックモード"
        With mode_column_style
            ' Mode width is sized to this lock mode name sample plus 8 pixels, rather than to the
            ' header.
            sizeF_work = gr.MeasureString("ShareUpdateExclusiveLock", Me._grid.Font)
            .Width = Convert.ToInt32(Math.Ceiling(sizeF_work.Width) + 8)
        End With
        Me._gridTableStyle.GridColumnStyles.Add(mode_column_style)

        Dim granted_column_style As PlainColumn

        granted_column_style = New PlainColumn()
        granted_column_style.MappingName = "granted"
        granted_column_style.HeaderText = "ロック中"

        With granted_column_style
            sizeF_work = gr.MeasureString(.HeaderText, Me._grid.Font)
            .Width = Convert.ToInt32(Math.Ceiling(sizeF_work.Width) + 16)
        End With
        Me._gridTableStyle.GridColumnStyles.Add(granted_column_style)

        Dim current_query_column_style As PlainColumn
        current_query_column_style = New PlainColumn()
        current_query_column_style.MappingName = "current_query"
        current_query_column_style.HeaderText = "カレントSQL"
        current_query_column_style.NullText = ""
        Me._gridTableStyle.GridColumnStyles.Add(current_query_column_style)


        ' Stays 0 before 7.4, so the absent query_start column subtracts nothing from the
        ' current_query width. That width, set after this block, is the larger of twice its
        ' default and the grid client width minus the query_start, pid, relname, transaction, mode
        ' and granted widths and 16. For example, with 75 as the default and widths of 900, 130,
        ' 60, 75, 110, 160 and 70, the result is 279, which beats 2 * 75 = 150; a narrow grid
        ' falls back to the doubled default.
        Dim query_start_start_column_width As Integer = 0

        If AppConfig.GetVersionNumber() >= 7.4 Then
            Dim query_start_column_style As PlainColumn
            query_start_column_style = New PlainColumn()
            query_start_column_style.MappingName = "query_start"
            query_start_column_style.HeaderText = "SQL開始時刻"
            query_start_column_style.Format = "G"

            With query_start_column_style
                sizeF_work = gr.MeasureString("0000/00/00x00:00:00x", Me._grid.Font)
                .Width = Convert.ToInt32(Math.Ceiling(sizeF_work.Width))
            End With

            Me._gridTableStyle.GridColumnStyles.Add(query_start_column_style)

            query_start_start_column_width = query_start_column_style.Width
        End If

        'current_queryの幅をセットする。
        current_query_column_style.Width = Math.Max(current_query_column_style.Width * 2, _
                                                   Me._grid.ClientSize.Width - _
                                                   query_start_start_column_width - _
                                                   pid_column_style.Width - _
                                                   relation_column_style.Width - _
                                                   transaction_column_width - _
                                                   mode_column_style.Width - _
                                                   granted_column_style.Width - _
                                                   16)
        ' Releases the Graphics from CreateGraphics once all measuring is done.
        gr.Dispose()

    End Sub

    '読み込んだデータを一つのレコードにまとめてデータテーブルに追加する。
    Friend Overrides Sub AddSeriesRow(ByVal index As Integer, ByVal key As String)
        ' Copies the reader's current row into a new DataRow by column name; the reader comes from
        ' the base and is neither advanced nor closed here.
        Dim current_record As DataRow
        Dim data_reader As NpgsqlDataReader = Me.Reader

        'レコード追加
        current_record = Me._resultTable.NewRow()

        ' Each reader field name must exist in the query result, and each target column must have
        ' been added by DefineColumns, or the indexer throws.
        current_record.Item("pid") = data_reader.Item("pid")

        current_record.Item("username") = data_reader.Item("username")
        current_record.Item("namespace") = data_reader.Item("namespace")
        current_record.Item("relname") = data_reader.Item("relname")

        current_record.Item("transaction") = data_reader.Item("transaction")
        current_record.Item("mode") = data_reader.Item("mode")
        current_record.Item("granted") = data_reader.Item("granted")
        current_record.Item("current_query") = data_reader.Item("current_query")
        ' Uses the same version thresholds as DefineColumns, so the row never writes a column that
        ' was not added.
        If AppConfig.GetVersionNumber() >= 7.4 Then
            current_record.Item("query_start") = data_reader.Item("query_start")

            If AppConfig.GetVersionNumber() >= 8.1 Then
                current_record.Item("locktype") = data_reader.Item("locktype")
                current_record.Item("transactionid") = data_reader.Item("transactionid")
            End If
        End If
        Me._resultTable.Rows.Add(current_record)
        ' Clears only the local reference.
        data_reader = Nothing
    End Sub
End Class

''' <summary>
''' Lists buffer cache usage per relation with schema, object, kind, page count, usage and dirty
''' buffers.
''' </summary>
Class BufferCacheForm
    Inherits ListFormBase


    Friend Sub New(ByVal request As AppConfig.GraphRequest)
        MyBase.New(request)

        Me.Text = Me.Target.Description + " : バッファキャッシュ"
        Me.Icon = AppConfig.Resources.GetObject("buffercache")
        Me.ResourceName = "buffercache"

        ' Runs after MyBase.New and expects the nspname and relname styles to exist by then; their
        ' widths come from MeasureColumnWidth.
        Me._gridTableStyle.GridColumnStyles.Item("nspname").Width = MeasureColumnWidth(Me._grid, "nspname")
        Me._gridTableStyle.GridColumnStyles.Item("relname").Width = MeasureColumnWidth(Me._grid, "relname")
    End Sub


    'グリッドのスタイル設定時のカラムの追加設定
    Friend Overrides Sub DefineColumns()
        Dim column_style_relname As PlainColumn
        Dim column_style_relkind As PlainColumn
        Dim column_style_nspname As PlainColumn

        Dim column_style_buffers As RightAlignedColumn
        Dim column_style_usage As RightAlignedColumn
        Dim column_style_dirty As RightAlignedColumn

        Dim grid_graphics As Graphics = Me._grid.CreateGraphics

        'グリッドにスタイルをセット
        With Me._resultTable.Columns
            ' All six columns are left untyped, so values from the reader are stored as strings
            ' and are only right-aligned by their styles.
            .Add("nspname")
            .Add("relname")
            .Add("relkind")

            .Add("buffers")
            .Add("usage")
            .Add("dirty_buffers")

        End With

        ' The indicator column comes first, then schema, object and kind as plain columns with
        ' default widths.
        Me._gridTableStyle.GridColumnStyles.Add(New ColorIndicatorColumn(Me._grid))

        column_style_nspname = New PlainColumn()
        column_style_nspname.MappingName = "nspname"
        column_style_nspname.HeaderText = "スキーマ"
        Me._gridTableStyle.GridColumnStyles.Add(column_style_nspname)

        column_style_relname = New PlainColumn()
        column_style_relname.MappingName = "relname"
        column_style_relname.HeaderText = "オブジェクト"
        Me._gridTableStyle.GridColumnStyles.Add(column_style_relname)

        column_style_relkind = New PlainColumn()
        column_style_relkind.MappingName = "relkind"
        column_style_relkind.HeaderText = "タイプ"
        Me._gridTableStyle.GridColumnStyles.Add(column_style_relkind)

        column_style_buffers = New RightAlignedColumn()
        column_style_buffers.MappingName = "buffers"
        column_style_buffers.HeaderText = "ページ"
        column_style_buffers.NullText = ""
        ' Numeric columns are as wide as their header plus 16 pixels, rounded up; null values show
        ' as empty text.
        column_style_buffers.Width = Convert.ToInt32(Math.Ceiling(grid_graphics.MeasureString(column_style_buffers.HeaderText, Me._grid.Font).Width) + 16)
        Me._gridTableStyle.GridColumnStyles.Add(column_style_buffers)

        column_style_usage = New RightAlignedColumn()
        column_style_usage.MappingName = "usage"
        column_style_usage.HeaderText = "占有率"
        column_style_usage.NullText = ""
        column_style_usage.Width = Convert.ToInt32(Math.Ceiling(grid_graphics.MeasureString(column_style_usage.HeaderText, Me._grid.Font).Width) + 16)
        Me._gridTableStyle.GridColumnStyles.Add(column_style_usage)

        column_style_dirty = New RightAlignedColumn()
        column_style_dirty.MappingName = "dirty_buffers"
        column_style_dirty.HeaderText = "ダーティ"
        column_style_dirty.NullText = ""
        column_style_dirty.Width = Convert.ToInt32(Math.Ceiling(grid_graphics.MeasureString(column_style_dirty.HeaderText, Me._grid.Font).Width) + 16)
        Me._gridTableStyle.GridColumnStyles.Add(column_style_dirty)
        ' Frees the measuring Graphics after the last width is set.
        grid_graphics.Dispose()

    End Sub


    '読み込んだデータを一つのレコードにまとめてデータテーブルに追加する。
    Friend Overrides Sub AddSeriesRow(ByVal index As Integer, ByVal key As String)
        Dim current_record As DataRow
        ' Same by-name copy as the lock form, one reader row per call, with no version-dependent
        ' fields.
        Dim data_reader As NpgsqlDataReader = Me.Reader

        'レコード追加
        current_record = Me._resultTable.NewRow()
        current_record.Item("nspname") = data_reader.Item("nspname")
        current_record.Item("relname") = data_reader.Item("relname")
        current_record.Item("relkind") = data_reader.Item("relkind")

        current_record.Item("buffers") = data_reader.Item("buffers")
        current_record.Item("usage") = data_reader.Item("usage")
        current_record.Item("dirty_buffers") = data_reader.Item("dirty_buffers")
        Me._resultTable.Rows.Add(current_record)
        data_reader = Nothing
    End Sub

    'データベース取得用のコマンドオブジェクトにパラメータの追加
    Friend Overrides Sub PrepareCommand()
        'oidパラメータを追加
        Me.Command.Parameters.AddWithValue("oid", (Me.Target.RecordId))
    End Sub

End Class
