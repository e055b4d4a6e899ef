Imports Npgsql

Public Class ListTests
    Inherits MainWindowTest

    <Fact>
    Public Sub RuntimeParametersListSettingsAndCannotRefreshUnlicensed()
        Dim view As MonitorFormBase = Server.OpenView("LSettings", "testdb")
        Dim table As DataTable = CType(Field(view, "_resultTable"), DataTable)
        Dim row As DataRow = table.Select("name = 'shared_buffers'").Single()
        Assert.Equal(CStr(Server.Scalar("testdb", "select setting from pg_settings where name = 'shared_buffers'")), row("setting"))
        Assert.Equal("Resource Usage / Memory", row("category"))
        Assert.NotEqual("", row("desc"))
        Assert.Equal(CLng(Server.Scalar("testdb", "select count(*) from pg_settings")), table.Rows.Count)
        Run(Sub()
                Dim toolbar As ToolBar = CType(Field(view, "tbForm"), ToolBar)
                Assert.False(toolbar.Buttons(0).Enabled)
            End Sub)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub SessionActivityShowsOtherSessionAndItsSql()
        Using other As NpgsqlConnection = Server.Connect("testdb")
            Dim pid As Integer = other.ProcessID
            Using cmd As New NpgsqlCommand("select 'other session'", other)
                cmd.ExecuteScalar()
            End Using
            Dim view As MonitorFormBase = Server.OpenView("LSessionActivity", "testdb")
            Dim pids As List(Of String) = Server.Column(view, "_resultTable", "procpid")
            Assert.Contains(pid.ToString(), pids)
            ' The SQL tab follows the selected row, with its line breaks.
            Run(Sub()
                    Dim grid As DataGrid = CType(Field(view, "_grid"), DataGrid)
                    Dim sqlTab As SqlTextTabPage = CType(Field(view, "tpSQL"), SqlTextTabPage)
                    grid.CurrentRowIndex = pids.IndexOf(pid.ToString())
                    Assert.Equal("select 'other session'", sqlTab._sqlTextBox.Text)
                    grid.CurrentRowIndex = pids.IndexOf(CStr(AppConfig.Connections("testdb").ProcessID))
                    Assert.Contains($"xact_start{vbCrLf} from pg_stat_activity", sqlTab._sqlTextBox.Text)
                End Sub)
        End Using
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub LocksListLockHeldByOtherSession()
        Using other As NpgsqlConnection = Server.Connect("testdb")
            Using tx As NpgsqlTransaction = other.BeginTransaction()
                Using cmd As New NpgsqlCommand("lock table t1 in share mode", other, tx)
                    cmd.ExecuteNonQuery()
                End Using
                Dim view As MonitorFormBase = Server.OpenView("LLock", "testdb")
                Dim table As DataTable = CType(Field(view, "_resultTable"), DataTable)
                Dim row As DataRow = table.Rows.Cast(Of DataRow)().Single(Function(r) r("relname").Equals("t1") AndAlso CInt(r("pid")) = other.ProcessID)
                Assert.Equal("ShareLock", row("mode"))
                Assert.Equal("True", row("granted"))
                Assert.Equal("public", row("namespace"))
                Assert.Equal("lock table t1 in share mode", row("current_query"))
                Run(Sub()
                        CType(Field(view, "_grid"), DataGrid).CurrentRowIndex = table.Rows.IndexOf(row)
                        Assert.Equal("lock table t1 in share mode", CType(Field(view, "mSQLTextTab"), SqlTextTabPage)._sqlTextBox.Text)
                    End Sub)
            End Using
        End Using
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub BufferCacheListsTablePages()
        Server.Scalar("testdb", "select count(*) from t1")
        Dim view As MonitorFormBase = Server.OpenView("LBufferCache", "testdb")
        Dim table As DataTable = CType(Field(view, "_resultTable"), DataTable)
        Dim row As DataRow = table.Select("relname = 't1'").Single()
        Assert.Equal("public", row("nspname"))
        Assert.Equal("r", row("relkind"))
        Assert.True(CLng(row("buffers")) > 0)
        Assert.True(CDbl(row("usage")) > 0)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub SameRequestBringsOpenWindowToFront()
        Dim first As MonitorFormBase = Server.OpenView("LSettings", "otherdb")
        Server.OpenView("LLock", "otherdb")
        Dim again As MonitorFormBase = Server.OpenView("LSettings", "otherdb")
        Assert.Same(first, again)
        Run(Sub() Assert.Equal(2, AppConfig.MainForm.MdiChildren.Length))
    End Sub

    <Fact>
    Public Sub EditCopyCopiesSelectedTextOfActiveChild()
        Dim view As MonitorFormBase = Server.OpenView("LSessionActivity", "testdb")
        Run(Sub()
                Dim box As TextBox = CType(Field(view, "tpSQL"), SqlTextTabPage)._sqlTextBox
                box.Focus()
                box.Select(0, 6)
                Clipboard.Clear()
                CType(Field(AppConfig.MainForm, "mnuEditCopy"), MenuItem).PerformClick()
                Assert.Equal("select", Clipboard.GetText())
            End Sub)
        Assert.Empty(Messages)
    End Sub

End Class
