' Base for the monitor child windows. It maps a requested item to its window, loads that item's
' SQL from an embedded XML resource, and runs it on a connection shared through AppConfig.
' GetOrCreateView first reuses an open MDI child showing the same item; otherwise it builds the
' window type chosen by category. OpenReader and QueryScalar both read the item's connect node to
' pick a connection, pick the sql node whose version range fits the server, and run it. OpenReader
' leaves the result open in Reader and calls the PrepareCommand hook just before executing.
' Subclasses supply the legend columns, the series rows and the per-sample reading through the
' hooks.
Imports System.Reflection
Imports NPlot
Imports Npgsql

''' <summary>サブフォームの基底クラス</summary>
Friend MustInherit Class MonitorFormBase
    Inherits Form

    ''' <summary>アイテム</summary>
    Protected Target As AppConfig.GraphRequest

    ''' <summary>接続方式</summary>
    Protected ConnectionKind As String
    ''' <summary>データベースへの接続</summary>
    Protected Connection As NpgsqlConnection
    ''' <summary>データベースにアクセスするコマンド</summary>
    Protected Command As NpgsqlCommand
    ''' <summary>データベースにアクセスした結果</summary>
    Protected Reader As NpgsqlDataReader
    ''' <summary>値を1つ取得するコマンド</summary>
    Protected ScalarCommand As NpgsqlCommand
    Protected LastRowId As Long = (-1)
    ''' <summary>アイテム名</summary>
    Protected ResourceName As String = ""

    ''' <summary>サブフォームの基本設定コンストラクター</summary>
    Friend Sub New(ByVal item As AppConfig.GraphRequest)
        ' Target identifies the window; GetOrCreateView compares it with Equals to find an
        ' existing one.
        Target = item
    End Sub

    ''' <summary>アイテム</summary>
    Friend ReadOnly Property TargetKey() As Object
        Get
            TargetKey = Target
        End Get
    End Property

    ''' <summary>アイテム名</summary>
    Friend ReadOnly Property ResourceKey() As Object
        Get
            ResourceKey = ResourceName
        End Get
    End Property

    ''' <summary>サブフォームの生成と取得</summary>
    Friend Shared Function GetOrCreateView(ByVal item As AppConfig.GraphRequest) As MonitorFormBase
        ' Openしているサブフォームのいずれかがすでにアイテムを表示していればそのサブフォームを返す
        Dim aExistedSubform As MonitorFormBase
        ' Each MDI child is taken as a MonitorFormBase through the typed loop variable. The first
        ' child whose item equals the request is brought to the front and returned, so this path
        ' opens at most one window per item.
        For Each aExistedSubform In AppConfig.MainForm.MdiChildren
            If aExistedSubform.TargetKey.Equals(item) Then
                aExistedSubform.Activate()
                Return aExistedSubform
            End If
        Next
        ' 存在しなければ新しいインスタンスを生成する
        If (item.Category = "LSettings") Then
            Return New SettingsForm(item)
        ElseIf (item.Category = "GPhysicalBlocksRead" OrElse
                item.Category = "GLogicalBlocksRead") Then
            Return New BlockReadForm(item)
        ElseIf (item.Category = "GCacheHitRatio") Then
            Return New CacheHitRatioForm(item)
        ElseIf (item.Category = "GBackends") Then
            Return New SessionCountView(item)
        ElseIf (item.Category = "LSessionActivity") Then
            Return New SessionActivityForm(item)
        ElseIf (item.Category = "LLock") Then
            Return New LockMonitorForm(item)
        ElseIf (item.Category = "GBgwriter") Then
            Return New BgWriterForm(item)
        ElseIf (item.Category = "LBufferCache") Then
            Return New BufferCacheForm(item)
        End If
        Return Nothing
    End Function

    ''' <summary>コネクションを取得</summary>
    Friend Sub OpenReader(ByVal itemPath As String)
        '接続
        Dim aKey As String = itemPath & "connect"

        ' The item's "connect" node picks the shared connection. DBCLUSTER looks it up by
        ' LoginDatabase and DB by the target's Description. Any other value keeps whatever
        ' Connection already holds.
        ConnectionKind = SelectXmlValue(aKey)
        Select Case ConnectionKind
            Case "DBCLUSTER"
                Connection = AppConfig.Connections(AppConfig.LoginDatabase)
            Case "DB"
                Connection = AppConfig.Connections(Target.Description)
            Case Else
        End Select

        '起動中？
        If Connection.State <> ConnectionState.Open Then
            ' The connections in AppConfig.Connections are shared between windows and opened on first use.
            Connection.Open()
        End If

        Dim SQLstring As String
        Dim aFilter As String = ""
        If Target.Filter Is Nothing Then
        Else
            ' Filter is added as one more XPath predicate inside the brackets.
            aFilter = " and " & Target.Filter
        End If
        ' This selects the sql node whose version range covers the server. For example, with
        ' version number 84 and no Filter it reads "…sql[@pgverfrom <= 84 and @pgverto >= 84]".
        SQLstring = itemPath & "sql[@pgverfrom <= " & AppConfig.GetVersionNumber() & " and @pgverto >= " & AppConfig.GetVersionNumber() & aFilter & "]"

        ' The text of the selected sql node becomes the command on the chosen connection.
        Command = New NpgsqlCommand(SelectXmlValue(SQLstring), Connection)

        ' This call must sit between creating the command and executing it, because subclasses
        ' such as CacheHitRatioForm bind parameters to the new command here.
        PrepareCommand()

        ' The reader is left open for the caller. LoadGraphData reads its first row and then
        ' closes it.
        Reader = Command.ExecuteReader()
    End Sub

    ''' <summary>コネクションを取得し、値を返す</summary>
    Friend Function QueryScalar(ByVal itemPath As String, _
    Optional ByVal filter As String = "", _
    Optional ByVal values As String(,) = Nothing) As String
        '接続
        Dim aKey As String = itemPath & "connect"

        ' Uses the same connection choice as OpenReader. ScalarCommand is a separate field, so it
        ' does not replace Command, which each refresh tick executes again.
        ConnectionKind = SelectXmlValue(aKey)
        Select Case ConnectionKind
            Case "DBCLUSTER"
                Connection = AppConfig.Connections(AppConfig.LoginDatabase)
            Case "DB"
                Connection = AppConfig.Connections(Target.Description)
            Case Else
        End Select

        '起動中？
        If Connection.State <> ConnectionState.Open Then
            Connection.Open()
        End If

        ' An empty filter adds no predicate at all.
        If filter <> "" Then
            ' A non-empty filter is appended as one more XPath predicate inside the brackets.
            filter = " and " & filter
        End If
        Dim SQLstring As String
        SQLstring = itemPath & "sql[@pgverfrom <= " & AppConfig.GetVersionNumber() & " and @pgverto >= " & AppConfig.GetVersionNumber() & filter & "]"

        ScalarCommand = New NpgsqlCommand(SelectXmlValue(SQLstring), Connection)

        ' values holds name/value pairs, one pair per row of the two-column array.
        If values Is Nothing Then
        Else
            AddParameters(values)
        End If

        ' Returns the first column of the first row, converted to String by the function's return
        ' type.
        Return ScalarCommand.ExecuteScalar()
    End Function

    ''' <summary>設定ファイルを読み込む</summary>
    Friend Function SelectXmlValue(ByVal key As String) As String
        ' Each call reopens and reparses the embedded SQL resource. key is an XPath expression,
        ' and only the string value of the first matching node is returned.
        Dim aResult As String
        Dim nav As XPath.XPathNavigator
        Dim Doc As New XPath.XPathDocument(Assembly.GetExecutingAssembly.GetManifestResourceStream(AppConfig.SqlFileName))
        nav = Doc.CreateNavigator()
        Dim iter As XPath.XPathNodeIterator = nav.Select(key)
        iter.MoveNext()
        aResult = iter.Current.Value

        iter = Nothing
        nav = Nothing
        Doc = Nothing
        Return aResult
    End Function

    ''' <summary>
    ''' DefineColumns builds the legend table and grid styles. AddSeriesRow adds one legend row per
    ''' series; LoadGraphData calls it with the series index and key.
    ''' </summary>
    Friend MustOverride Sub DefineColumns()
    Friend MustOverride Sub AddSeriesRow(ByVal index As Integer, ByVal ItemKey As String)

    Friend Sub AddParameters(ByVal valuepair As String(,))
        ' The bound relies on two columns per row, since Rank is always 2 for a String(,). For
        ' three pairs, Length is 6 and the loop runs from 0 to 6 / 2 - 1 = 2.
        For aGen As Integer = 0 To CInt(valuepair.Length / valuepair.Rank - 1)
            ScalarCommand.Parameters.AddWithValue(valuepair(aGen, 0), valuepair(aGen, 1))
        Next
    End Sub

    ''' <summary>データグリッドの幅を設定</summary>
    Friend Function MeasureColumnWidth(ByVal Grid As DataGrid, ByVal HeaderFieldName As String) As Integer
        Dim gra As Graphics
        Dim intWidth As Integer
        Dim i As Integer
        Dim sizemax As Integer
        Dim size As Integer
        Dim rowCount As Integer
        Dim cellText As String

        ' The result is the pixel width of the widest text in the HeaderFieldName column, plus one
        ' space as padding. For an empty table only the space width is returned.
        With Grid
            sizemax = 0
            gra = .CreateGraphics()
            size = Convert.ToInt32(Math.Ceiling(gra.MeasureString(" ", .Font).Width))
            ' DataSource is a DataTable, or a DataView over one, that has the HeaderFieldName
            ' column.
            Dim rows As DataRowCollection
            If TypeOf .DataSource Is DataView Then
                rows = CType(.DataSource, DataView).Table.Rows
            Else
                rows = CType(.DataSource, DataTable).Rows
            End If
            rowCount = rows.Count
            For i = 0 To rowCount - 1
                cellText = rows(i)(HeaderFieldName).ToString()
                Dim width As SizeF = gra.MeasureString(cellText, .Font)
                intWidth = Convert.ToInt32(Math.Ceiling(width.Width))
                If sizemax < intWidth Then
                    sizemax = intWidth
                End If
            Next
        End With
        gra.Dispose()

        Return sizemax + size

    End Function

    ''' <summary>
    ''' PollingPlotForm calls this once per refresh tick. The default does nothing, so the new
    ''' sample row keeps its column defaults.
    ''' </summary>
    Friend Overridable Sub ReadRowValues(ByRef index As Long, ByRef legendRow As DataRow, ByVal key As String, ByRef sample As DataRow, ByRef maxY As Long)

    End Sub

    ''' <summary>
    ''' The default binds no parameters.
    ''' </summary>
    Friend Overridable Sub PrepareCommand()

    End Sub

End Class
