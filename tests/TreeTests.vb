Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Checks the main window's tree and its context menu against the test server, and checks the
''' licence test. The tree tests share one login through Server.OpenMainForm and clear Messages
''' themselves, since this class does not inherit MainWindowTest, so they also close any window they
''' open. Work on controls goes through Ui.Run on the forms' thread, and each tree test ends by
''' asserting that no message box appeared. The licence test creates its file under the program's
''' directory and deletes it in Finally.
''' </summary>
Public Class TreeTests

    ''' <summary>
    ''' Keys come back in tree order, so Assert.Equal on them checks order as well as content; Cast
    ''' throws if any node is not a MonitorNode.
    ''' </summary>
    Private Shared Function Keys(ByVal nodes As TreeNodeCollection) As String()
        Return nodes.Cast(Of MonitorNode)().Select(Function(n) n.QueryKey).ToArray()
    End Function

    <Fact>
    Public Sub TreeHoldsServerViewsAndEachDatabase()
        Dim main As MainForm = Server.OpenMainForm()
        Messages.Clear()
        Run(Sub()
                Dim tree As TreeView = Find(Of TreeView)(main, "tvMain")
                Assert.Equal(1, tree.Nodes.Count)
                Dim serverNode As MonitorNode = CType(tree.Nodes(0), MonitorNode)
                Assert.Equal("DBCLUSTER", serverNode.QueryKey)
                Assert.Equal(Server.Host & ":" & Server.Port, serverNode.Text)
                ' Nodes keyed DB are dropped, leaving only the server-wide views in their tree
                ' order.
                Dim views As String() = Keys(serverNode.Nodes).Where(Function(k) k <> "DB").ToArray()
                Assert.Equal({"GCacheHitRatio", "GPhysicalBlocksRead", "GLogicalBlocksRead", "GBackends", "GBgwriter"}, views)

                ' ToDictionary throws if two database nodes share a text, so duplicate names fail
                ' the test here.
                Dim databases As Dictionary(Of String, DatabaseNode) = serverNode.Nodes.OfType(Of DatabaseNode)().ToDictionary(Function(n) n.Text)
                Assert.Contains("testdb", databases.Keys)
                Assert.Contains("otherdb", databases.Keys)
                Assert.DoesNotContain("template0", databases.Keys)
                ' NodeId must equal the database's oid, read here over a separate connection to
                ' postgres.
                Assert.Equal(CLng(Server.Scalar("postgres", "select oid from pg_database where datname = 'testdb'")), databases("testdb").NodeId)
                ' pg_buffercache is installed in testdb only.
                Dim common As String() = {"LSettings", "GCacheHitRatio", "GPhysicalBlocksRead", "GLogicalBlocksRead", "GBackends", "LSessionActivity", "LLock"}
                Assert.Equal(common.Concat({"LBufferCache"}).ToArray(), Keys(databases("testdb").Nodes))
                Assert.Equal(common, Keys(databases("otherdb").Nodes))
                ' Each database has its connection; the login one stays open for the about dialog.
                Assert.Contains("otherdb", AppConfig.Connections.Keys)
                Assert.Equal(ConnectionState.Open, AppConfig.Connections("template1").State)
            End Sub)
        Assert.Empty(Messages)
    End Sub

    ''' <summary>The context menu opens a database's block reads by object, and offers nothing over empty space.</summary>
    <Fact>
    Public Sub ContextMenuOpensBlockReadsByObjectOnlyOnItsNode()
        Dim main As MainForm = Server.OpenMainForm()
        Messages.Clear()
        Dim tree As TreeView = Nothing
        ' The menu item is private, so Field reads it; its Visible is what the popup sets for the
        ' node under the press.
        Dim byObject As MenuItem = CType(Field(main, "mnuViewByObject"), MenuItem)
        ' A right button press where the user points, then the menu's popup.
        Dim rightClick As Action(Of Integer) = Sub(y)
                                                   ' OnMouseDown and OnPopup are protected, so
                                                   ' reflection calls them; the press is at x = 100 and
                                                   ' the given y.
                                                   GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(tree, {New MouseEventArgs(MouseButtons.Right, 1, 100, y, 0)})
                                                   GetType(ContextMenu).GetMethod("OnPopup", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(tree.ContextMenu, {EventArgs.Empty})
                                               End Sub
        Dim node As TreeNode = Nothing
        Run(Sub()
                tree = Find(Of TreeView)(main, "tvMain")
                Dim database As DatabaseNode = tree.Nodes(0).Nodes.OfType(Of DatabaseNode)().First(Function(n) n.Text = "testdb")
                ' Expanding first gives the child node real bounds to aim at.
                database.Expand()
                node = database.Nodes.Cast(Of MonitorNode)().First(Function(n) n.QueryKey = "GLogicalBlocksRead")
                ' Bounds.Top + 2 lands inside the node's row rather than on its edge.
                rightClick(node.Bounds.Top + 2)
                Assert.True(byObject.Visible)
            End Sub)
        ' Opened needs exactly one new MDI child, so a second window or none fails here.
        Dim view As MonitorFormBase = Server.Opened(Sub() byObject.PerformClick())
        Assert.Contains("objectindividual", CType(view.TargetKey, AppConfig.GraphRequest).Filter)
        Run(Sub()
                view.Close()
                ' ClientSize.Height - 2 aims at the empty space at the bottom of the tree.
                rightClick(tree.ClientSize.Height - 2)
                Assert.False(byObject.Visible)
            End Sub)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub LicenceCheckFailsWithoutValidLicenceFile()
        ' The path joins the program's directory, a name held in AppConfig and the provider code;
        ' deleting it first makes the check start with no file.
        Dim licence As String = AppConfig.AppDirectory & System.Text.Encoding.Unicode.GetString(AppConfig.DataFileNameBytes) & AppConfig.ProviderCode
        File.Delete(licence)
        Assert.False(AppConfig.CheckLicense())
        Try
            ' Written as RegistrationForm writes it, with a code that is not the name's.
            Dim text As Byte() = System.Text.Encoding.Unicode.GetBytes(String.Join(Environment.NewLine, {"someone", "0123456789ABCDEF0123456789ABCDEF", "", "", "", "", ""}))
            Using stream As FileStream = File.Create(licence)
                ' The text goes through the TripleDES transform built from AppConfig's key and IV.
                Dim crypto As New CryptoStream(stream, New TripleDESCryptoServiceProvider().CreateDecryptor(AppConfig.CipherKey, AppConfig.CipherIv), CryptoStreamMode.Write)
                crypto.Write(text, 0, text.Length)
                ' Close flushes the last block; any exception it throws is swallowed so the check
                ' still runs on what was written.
                Try
                    crypto.Close()
                Catch ex As Exception
                End Try
            End Using
            Assert.False(AppConfig.CheckLicense())
            ' A failed check leaves UserName empty.
            Assert.Equal("", AppConfig.UserName)
        Finally
            ' Finally removes the file even when an assertion fails, so no later test sees it.
            File.Delete(licence)
        End Try
    End Sub

End Class
