Imports Npgsql

Public Class GraphTests
    Inherits MainWindowTest

    Public Sub New()
        ' The tests drive each window's refresh themselves.
        AppConfig.RefreshInterval = 3600000
    End Sub

    Public Overrides Sub Dispose()
        MyBase.Dispose()
        AppConfig.RefreshInterval = 3000
    End Sub

    ''' <summary>Refreshes the window as its timer does, until the condition holds (statistics reach the server late).</summary>
    Private Shared Sub TickUntil(ByVal view As MonitorFormBase, ByVal condition As Func(Of Boolean))
        For i As Integer = 1 To 40
            Run(Sub() CType(view, GraphForm).OnRefreshTimerElapsed(Nothing, Nothing))
            If condition() Then Return
            Threading.Thread.Sleep(250)
        Next
        Assert.True(condition(), "the legend did not change")
    End Sub

    ''' <summary>Opens a database view, on testdb's connection, of the database named.</summary>
    Private Shared Function OpenOverTestdb(ByVal category As String, ByVal database As String, ByVal filter As String) As MonitorFormBase
        Dim request As AppConfig.GraphRequest
        request.Category = category
        request.Subject = "DB"
        request.Description = "testdb"
        request.RecordId = CLng(Server.Scalar("postgres", "select oid from pg_database where datname = @p0", database))
        request.Filter = filter
        Return Server.Open(request)
    End Function

    Private Shared Sub Tick(ByVal view As MonitorFormBase)
        TickUntil(view, Function() True)
    End Sub

    Private Shared Function Legend(ByVal view As MonitorFormBase, ByVal filter As String) As DataRow
        Return CType(Field(view, "ResultTable"), DataTable).Select(filter).Single()
    End Function

    <Fact>
    Public Sub CacheHitRatioFollowsReadsOfTheDatabase()
        Dim view As MonitorFormBase = Server.OpenView("GCacheHitRatio", "testdb")
        Dim row As DataRow = Legend(view, "oid = 'testdb'")
        Dim before As Long = CLng(row("total_blks_fetched"))
        Server.Scalar("testdb", "select count(*) from t1")
        Dim pages As Long = CLng(Server.Scalar("testdb", "select pg_relation_size('t1') / current_setting('block_size')::int"))
        TickUntil(view, Function() CLng(row("total_blks_fetched")) - before >= pages)
        Assert.InRange(CDbl(row("current")), 0.0, 100.0)
        Assert.InRange(CDbl(row("min")), 0.0, CDbl(row("current")))
        Assert.Equal(100.0 * CLng(row("total_blks_hit")) / CLng(row("total_blks_fetched")), CDbl(row("avg")), 6)
        Assert.Empty(Messages)
    End Sub

    ''' <summary>A database nobody has connected to has no fetches: its ratio is taken as 100.</summary>
    <Fact>
    Public Sub CacheHitRatioWithoutFetchesIsHundred()
        Dim view As MonitorFormBase = OpenOverTestdb("GCacheHitRatio", "template0", Nothing)
        Tick(view)
        Dim row As DataRow = Legend(view, "oid = 'template0'")
        Assert.Equal(100.0, CDbl(row("avg")))
        Assert.Equal(100.0, CDbl(row("current")))
        Assert.Equal(100.0, CDbl(row("min")))
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub LogicalBlocksReadCountsReadsOfTable()
        Dim view As MonitorFormBase = Server.OpenView("GLogicalBlocksRead", "testdb")
        Dim row As DataRow = Legend(view, "object = 't1'")
        Dim pages As Long = CLng(Server.Scalar("testdb", "select pg_relation_size('t1') / current_setting('block_size')::int"))
        Tick(view)
        Server.Scalar("testdb", "select count(*) from t1")
        TickUntil(view, Function() CDbl(row("current")) >= pages)
        Assert.True(CLng(row("max")) >= pages)
        ' The graph's Y range holds the value it shows.
        Dim plot As NPlot.Windows.PlotSurface2D = CType(Field(view, "Plot"), NPlot.Windows.PlotSurface2D)
        Assert.True(plot.YAxis1.WorldMax >= CDbl(row("current")))
        Assert.Empty(Messages)
    End Sub

    ''' <summary>A table dropped from the middle of the legend reads 0, and the tables after it keep their own rows.</summary>
    <Fact>
    Public Sub BlocksReadLegendSkipsDroppedTable()
        Server.Scalar("testdb", "drop table if exists going; drop table if exists staying")
        Server.Scalar("testdb", "create table going (n int); create table staying (n int); insert into going values (1); insert into staying values (1)")
        Try
            Dim view As MonitorFormBase = Server.OpenView("GLogicalBlocksRead", "testdb")
            Dim staying As DataRow = Legend(view, "object = 'staying'")
            Dim going As DataRow = Legend(view, "object = 'going'")
            Tick(view)
            Server.Scalar("testdb", "drop table going")
            Server.Scalar("testdb", "select * from staying")
            TickUntil(view, Function() CDbl(staying("current")) > 0)
            Assert.Equal(0.0, CDbl(going("current")))
            Assert.Equal(CLng(Server.Scalar("testdb", "select heap_blks_read + heap_blks_hit from pg_statio_user_tables where relname = 'staying'")), CLng(staying("total")))
        Finally
            Server.Scalar("testdb", "drop table if exists going; drop table if exists staying")
        End Try
        Assert.Empty(Messages)
    End Sub

    ''' <summary>Server -> database -> table: each double-click on a legend row opens the next level.</summary>
    <Fact>
    Public Sub BlocksReadDrillsDownFromServerToTable()
        Dim view As MonitorFormBase = Server.OpenView("GPhysicalBlocksRead", Nothing)
        Dim databases As List(Of String) = Server.Column(view, "ResultTable", "object")
        Dim database As MonitorFormBase = Server.Opened(Sub() CType(view, GraphForm).OnLegendRowDoubleClick(databases.IndexOf("testdb")))
        Assert.Equal("testdb : ディスク読込ブロック数", database.Text)
        Dim tables As List(Of String) = Server.Column(database, "ResultTable", "object")
        Dim relations As MonitorFormBase = Server.Opened(Sub() CType(database, GraphForm).OnLegendRowDoubleClick(tables.IndexOf("t1")))
        Dim objects As List(Of String) = Server.Column(relations, "ResultTable", "object")
        Assert.Contains("t1", objects)
        Assert.Contains("t1_pkey", objects)
        Assert.Equal({"TOAST index", "TOAST table", "index", "table"}, Server.Column(relations, "ResultTable", "otype").OrderBy(Function(s) s, StringComparer.Ordinal).ToArray())
        Assert.Empty(Messages)
    End Sub

    ''' <summary>From the view by object, an index leads to the relations of its table, as does a table made after the first read.</summary>
    <Fact>
    Public Sub BlocksReadByObjectOpensTableOfIndex()
        Dim view As MonitorFormBase = OpenOverTestdb("GLogicalBlocksRead", "testdb", "@withoutcatalog=""true"" and @unit=""objectindividual""")
        Dim objects As List(Of String) = Server.Column(view, "ResultTable", "object")
        Dim relations As MonitorFormBase = Server.Opened(Sub() CType(view, GraphForm).OnLegendRowDoubleClick(objects.IndexOf("t1_pkey")))
        Dim target As AppConfig.GraphRequest = CType(relations.TargetKey, AppConfig.GraphRequest)
        Assert.Equal(CLng(Server.Scalar("testdb", "select 't1'::regclass::oid::bigint")), target.ObjectId)
        Assert.Equal(4, CType(Field(relations, "ResultTable"), DataTable).Rows.Count)
        ' A table made after the first read opens the same way.
        Server.Scalar("testdb", "drop table if exists appearing; create table appearing (n int)")
        Try
            TickUntil(view, Function() Server.Column(view, "ResultTable", "object").Contains("appearing"))
            objects = Server.Column(view, "ResultTable", "object")
            relations = Server.Opened(Sub() CType(view, GraphForm).OnLegendRowDoubleClick(objects.IndexOf("appearing")))
            Assert.Equal(CLng(Server.Scalar("testdb", "select 'appearing'::regclass::oid::bigint")), CType(relations.TargetKey, AppConfig.GraphRequest).ObjectId)
        Finally
            Server.Scalar("testdb", "drop table if exists appearing")
        End Try
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub SessionCountFollowsSessionsAndOpensActivity()
        Dim view As MonitorFormBase = Server.OpenView("GBackends", Nothing)
        Dim row As DataRow = Legend(view, "object = 'otherdb'")
        Tick(view)
        Dim before As Double = CDbl(row("current"))
        Using other As NpgsqlConnection = Server.Connect("otherdb")
            TickUntil(view, Function() CDbl(row("current")) = before + 1)
            Assert.True(CLng(row("max")) >= before + 1)
        End Using
        Dim rows As List(Of String) = Server.Column(view, "ResultTable", "object")
        Dim activity As MonitorFormBase = Server.Opened(Sub() CType(view, GraphForm).OnLegendRowDoubleClick(rows.IndexOf("otherdb")))
        Assert.Equal("otherdb : セッションアクティビティ", activity.Text)
        Assert.Empty(Messages)
    End Sub

    ''' <summary>A database that appears gets its legend row, column and line; one that goes reads 0.</summary>
    <Fact>
    Public Sub SessionCountLegendFollowsDatabasesThatAppearAndGo()
        Server.Scalar("postgres", "drop database if exists appearing1")
        Server.Scalar("postgres", "drop database if exists appearing2")
        Dim view As MonitorFormBase = Server.OpenView("GBackends", Nothing)
        Dim chart As DataTable = CType(Field(view, "ChartTable"), DataTable)
        Dim known As Integer = chart.Columns.Count
        Server.Scalar("postgres", "create database appearing1 template template0")
        Server.Scalar("postgres", "create database appearing2 template template0")
        Try
            Dim first As NpgsqlConnection = Server.Connect("appearing1")
            Dim second As NpgsqlConnection = Server.Connect("appearing2")
            TickUntil(view, Function() CType(Field(view, "ResultTable"), DataTable).Select("object like 'appearing%'").Length = 2)
            Assert.Equal(known + 2, chart.Columns.Count)
            Tick(view)
            Assert.Equal(1.0, CDbl(Legend(view, "object = 'appearing1'")("current")))
            Assert.Equal(1.0, CDbl(Legend(view, "object = 'appearing2'")("current")))
            ' The first goes from the middle, then the second from the end.
            first.Dispose()
            Server.Scalar("postgres", "drop database appearing1 with (force)")
            TickUntil(view, Function() CDbl(Legend(view, "object = 'appearing1'")("current")) = 0)
            Assert.Equal(1.0, CDbl(Legend(view, "object = 'appearing2'")("current")))
            second.Dispose()
            Server.Scalar("postgres", "drop database appearing2 with (force)")
            TickUntil(view, Function() CDbl(Legend(view, "object = 'appearing2'")("current")) = 0)
        Finally
            Server.Scalar("postgres", "drop database if exists appearing1 with (force)")
            Server.Scalar("postgres", "drop database if exists appearing2 with (force)")
        End Try
        Assert.Empty(Messages)
    End Sub

    ''' <summary>A checkpoint shows in its counters, each scaled below 10 as its legend says.</summary>
    <Fact>
    Public Sub BackgroundWriterShowsCheckpointScaled()
        Dim view As MonitorFormBase = Server.OpenView("GBgwriter", Nothing)
        Tick(view)
        Server.Scalar("testdb", "update t1 set body = body")
        Server.Scalar("testdb", "checkpoint")
        Dim checkpoints As DataRow = Legend(view, "statistics = 'checkpoints_req'")
        Dim written As DataRow = Legend(view, "statistics = 'buffers_checkpoint'")
        TickUntil(view, Function() CLng(checkpoints("current")) >= 1)
        Assert.True(CLng(written("current")) >= 10)
        Dim divisor As Double = Math.Pow(10, Math.Floor(Math.Log10(CLng(written("current")))))
        Assert.Equal("1 / " & divisor.ToString(), written("graphrateview"))
        Dim chart As DataTable = CType(Field(view, "ChartTable"), DataTable)
        Dim plotted As Double = chart.Rows.Cast(Of DataRow)().Max(Function(r) CDbl(r("buffers_checkpoint")))
        Assert.Equal(CLng(written("current")) / divisor, plotted, 6)
        Assert.True(plotted < 10)
        Assert.Empty(Messages)
    End Sub

End Class
