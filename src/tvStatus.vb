''' <summary>
''' 状態ツリービュー
''' </summary>
Friend Class MonitorNode
    Inherits System.Windows.Forms.TreeNode

#Region " プライベート変数 "

    ''' <summary>
    ''' Each subclass constructor sets this to a fixed string such as "DB" or "LLock", and QueryKey
    ''' reads it back.
    ''' </summary>
    Private keyName As String  'キーとしての名称
    ''' <summary>
    ''' Only the two-argument constructor sets this. Nodes built without arguments keep 0 unless
    ''' NodeId is assigned.
    ''' </summary>
    Private connectionId As Long   '該当接続

#End Region

#Region " プロパティ "

    ''' <summary>
    ''' ノードキー
    ''' </summary>
    ''' <value>キー</value>
    ''' <returns>キー</returns>
    Friend Property QueryKey() As String
        Get
            Return keyName
        End Get
        Set(ByVal Value As String)
            keyName = Value
        End Set
    End Property

    ''' <summary>
    ''' 該当接続データ
    ''' </summary>
    ''' <value>データ</value>
    ''' <returns>データ</returns>
    Friend Property NodeId() As Long
        Get
            Return connectionId
        End Get
        Set(ByVal Value As Long)
            connectionId = Value
        End Set
    End Property

#End Region

#Region " コンストラクタ "

    Friend Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' DatabaseNode also uses nodeText as the key into AppConfig.Connections, so it must match an
    ''' entry there.
    ''' </summary>
    Friend Sub New(ByVal nodeText As String, ByVal id As Long)
        ' QueryKey is not set here; DatabaseNode sets it after this call.
        MyBase.New()
        MyBase.Text = nodeText
        connectionId = id
    End Sub

#End Region

End Class

''' <summary>
''' データベース状態ノード
''' </summary>
Friend Class DatabaseNode
    Inherits MonitorNode

#Region " コンストラクタ "

    ''' <summary>
    ''' Children depend on the server version: the settings and lock nodes need 7.3 or later, and
    ''' the buffer cache node needs 8.1 plus the privilege query. For example, a 7.2 server gets 5
    ''' children, 8.0 gets 7, and 8.1 with the privileges gets 8.
    ''' </summary>
    Friend Sub New(ByVal nodeText As String, ByVal id As Long)
        MyBase.New(nodeText, id)

        'バッファキャッシュ確認
        Dim hasBufferCache As Boolean = False
        'V8.1なら、拡張モジュールの存在を確認
        If (AppConfig.GetVersionNumber() >= 8.1) Then
            Dim conn As NpgSql.NpgSqlConnection
            conn = AppConfig.Connections(nodeText)

            ' opened is True when the connection is not yet open, meaning this constructor opens
            ' it and must close it again.
            Dim opened As Boolean = (conn.State <> ConnectionState.Open)
            If opened Then
                ' A failure to open is not caught, so it propagates out of the constructor.
                conn.Open()
            End If

            '拡張モジュールをインストールしていれば利用可能
            Dim sql As String
            ' The single Boolean column is true only when the user may both execute
            ' pg_buffercache_pages() and select from pg_buffercache.
            sql = "select has_function_privilege('pg_buffercache_pages()', 'execute') and has_table_privilege('pg_buffercache', 'select') as buffer;"
            Dim cmd As NpgSql.NpgSqlCommand
            cmd = New NpgSql.NpgSqlCommand(sql, conn)
            Try
                ' ExecuteScalar returns an Object that is converted to Boolean implicitly. A query
                ' error or an unconvertible result falls into the Catch, and the buffer cache node
                ' is left out.
                hasBufferCache = cmd.ExecuteScalar()
            Catch ex As Exception
                hasBufferCache = False
            End Try
            ' Only a connection opened here is closed; one already open stays open for its users.
            If opened Then
                conn.Close()
            End If
        End If

        'イメージ設定
        Me.ImageIndex = AppConfig.DatabaseImage
        ' Using the same index for the selected image keeps the icon unchanged when the node is
        ' selected.
        Me.SelectedImageIndex = AppConfig.DatabaseImage

        'キー設定
        MyBase.QueryKey = "DB"

        'バージョン7.3以降、実行時パラメータを表示する
        If (AppConfig.GetVersionNumber() >= 7.3) Then
            ' Children appear in the order added, so the settings node, when present, comes first.
            Me.Nodes.Add(New SettingsNode())
        End If

        'キャッシュヒット率ノードの追加
        Me.Nodes.Add(New CacheHitRatioNode())

        '物理読込ブロック数グラフノードの追加
        Me.Nodes.Add(New PhysicalBlocksReadNode())

        '論理読込ブロック数グラフノードの追加
        Me.Nodes.Add(New LogicalBlocksReadNode())

        'セッション数グラフノードの追加
        Me.Nodes.Add(New BackendsNode())

        'セッションアクティビティノードの追加
        Me.Nodes.Add(New SessionActivityNode())

        'ロックノードの追加
        If (AppConfig.GetVersionNumber() >= 7.3) Then
            Me.Nodes.Add(New LockNode())
        End If

        'バッファキャッシュ内容ノードの追加
        If (hasBufferCache) Then
            ' hasBufferCache can be True only after the 8.1 branch ran and its query succeeded.
            Me.Nodes.Add(New BufferCacheNode())
        End If

    End Sub

#End Region

End Class

''' <summary>
''' キャッシュヒット率ノード
''' </summary>
Friend Class CacheHitRatioNode
    Inherits MonitorNode

#Region " コンストラクタ "

    ''' <summary>
    ''' Leaf node with a fixed caption, icon and key. NodeId stays 0 because the parameterless base
    ''' constructor is used.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        MyBase.Text = "キャッシュヒット率"

        'イメージ設定
        Me.ImageIndex = AppConfig.CacheHitRatioImage
        Me.SelectedImageIndex = AppConfig.CacheHitRatioImage

        'キー設定
        MyBase.QueryKey = "GCacheHitRatio"

    End Sub

#End Region

End Class

''' <summary>
''' 物理読込ブロック数ノード
''' </summary>
Friend Class PhysicalBlocksReadNode
    Inherits MonitorNode

#Region " コンストラクタ "

    ''' <summary>
    ''' Follows the same pattern as the cache hit ratio node; only caption, icon and key differ.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        MyBase.Text = "ディスク読込ブロック数"

        'イメージ設定
        Me.ImageIndex = AppConfig.PhysicalBlocksReadImage
        Me.SelectedImageIndex = AppConfig.PhysicalBlocksReadImage

        'キー設定
        MyBase.QueryKey = "GPhysicalBlocksRead"

    End Sub

#End Region

End Class

''' <summary>
''' 論理読込ブロック数ノード
''' </summary>
Friend Class LogicalBlocksReadNode
    Inherits MonitorNode

#Region " コンストラクタ "

    Friend Sub New()
        MyBase.New()
        MyBase.Text = "論理読込ブロック数"

        'イメージ設定
        Me.ImageIndex = AppConfig.LogicalBlocksReadImage
        Me.SelectedImageIndex = AppConfig.LogicalBlocksReadImage

        'キー設定
        MyBase.QueryKey = "GLogicalBlocksRead"

    End Sub

#End Region

End Class

''' <summary>
''' セッション数ノード
''' </summary>
Friend Class BackendsNode
    Inherits MonitorNode

#Region " コンストラクタ "

    Friend Sub New()
        MyBase.New()
        MyBase.Text = "セッション数"

        'イメージ設定
        Me.ImageIndex = AppConfig.BackendsImage
        Me.SelectedImageIndex = AppConfig.BackendsImage

        'キー設定
        MyBase.QueryKey = "GBackends"

    End Sub

#End Region

End Class

''' <summary>
''' バックグラウンドライタ
''' </summary>
Friend Class BgWriterNode
    Inherits MonitorNode

#Region " コンストラクタ "

    ''' <summary>
    ''' Its key is "GBgwriter" with a lowercase w, so any code matching QueryKey needs that exact
    ''' spelling.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        MyBase.Text = "バックグラウンドライタ"

        'イメージ設定
        Me.ImageIndex = AppConfig.BgWriterImage
        Me.SelectedImageIndex = AppConfig.BgWriterImage

        'キー設定
        MyBase.QueryKey = "GBgwriter"

    End Sub

#End Region

End Class

''' <summary>
''' 実行時パラメータノード
''' </summary>
Friend Class SettingsNode
    Inherits MonitorNode

#Region " コンストラクタ "

    ''' <summary>
    ''' DatabaseNode adds this only for version 7.3 or later.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        MyBase.Text = "実行時パラメータ"

        'イメージ設定
        Me.ImageIndex = AppConfig.SettingsImage
        Me.SelectedImageIndex = AppConfig.SettingsImage

        'キー設定
        MyBase.QueryKey = "LSettings"

    End Sub

#End Region

End Class

''' <summary>
''' セッションアクティビティノード
''' </summary>
Friend Class SessionActivityNode
    Inherits MonitorNode

#Region " コンストラクタ "

    ''' <summary>
    ''' Added for every server version, unlike the settings and lock nodes.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        MyBase.Text = "セッションアクティビティ"

        'イメージ設定
        Me.ImageIndex = AppConfig.SessionActivityImage
        Me.SelectedImageIndex = AppConfig.SessionActivityImage

        'キー設定
        MyBase.QueryKey = "LSessionActivity"

    End Sub

#End Region

End Class

''' <summary>
''' ロックノード
''' </summary>
Friend Class LockNode
    Inherits MonitorNode

#Region " コンストラクタ "

    ''' <summary>
    ''' Added only for 7.3 or later, placed after the session activity node.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        MyBase.Text = "ロック"

        'イメージ設定
        Me.ImageIndex = AppConfig.LockImage
        Me.SelectedImageIndex = AppConfig.LockImage

        'キー設定
        MyBase.QueryKey = "LLock"

    End Sub

#End Region

End Class

''' <summary>
''' バッファキャッシュノード
''' </summary>
Friend Class BufferCacheNode
    Inherits MonitorNode

#Region " コンストラクタ "

    ''' <summary>
    ''' Exists only under a DatabaseNode whose privilege query returned true.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        MyBase.Text = "バッファキャッシュ"

        'イメージ設定
        Me.ImageIndex = AppConfig.BufferCacheImage
        Me.SelectedImageIndex = AppConfig.BufferCacheImage

        'キー設定
        MyBase.QueryKey = "LBufferCache"

    End Sub

#End Region

End Class
