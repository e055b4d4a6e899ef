Imports Npgsql

''' <summary>
''' The throwaway server that tests/run starts: its port and password come from TEST_PGPORT and
''' TEST_PGPASSWORD, and it holds the databases testdb (with pg_buffercache and table t1) and
''' otherdb.
''' </summary>
Friend Module Server
    Friend ReadOnly Host As String = If(Environment.GetEnvironmentVariable("TEST_PGHOST"), "127.0.0.1")
    Friend ReadOnly Port As String = If(Environment.GetEnvironmentVariable("TEST_PGPORT"), "5432")
    Friend ReadOnly Password As String = If(Environment.GetEnvironmentVariable("TEST_PGPASSWORD"), "postgres")

    ''' <summary>Fills the login dialog as a user does.</summary>
    Friend Sub Fill(ByVal login As LoginForm, ByVal host As String, ByVal port As String, ByVal user As String, ByVal password As String)
        Find(Of TextBox)(login, "txtHostName").Text = host
        Find(Of TextBox)(login, "txtPort").Text = port
        Find(Of TextBox)(login, "txtUser").Text = user
        Find(Of TextBox)(login, "txtPassword").Text = password
    End Sub

    Friend Sub ClickLogin(ByVal login As LoginForm)
        Find(Of Button)(login, "cmdLogin").PerformClick()
    End Sub

    ''' <summary>Logs in afresh through the login dialog, as postgres unless told; True when it closed with OK.</summary>
    Friend Function LogIn(Optional ByVal user As String = "postgres", Optional ByVal password As String = Nothing) As Boolean
        AppConfig.Connections.Clear()
        AppConfig.BaseConnectionString = ""
        Messages.Clear()
        Dim dialog As LoginForm = Nothing
        Run(Sub() dialog = New LoginForm)
        Return ShowDialogWith(dialog, Sub() Fill(dialog, Host, Port, user, If(password, Server.Password)), Sub() ClickLogin(dialog)) = DialogResult.OK
    End Function

    ''' <summary>
    ''' Logs in and opens the main window, as the program's start does, once for all tests that
    ''' need it.
    ''' </summary>
    Friend Function OpenMainForm() As MainForm
        If AppConfig.MainForm Is Nothing Then
            Assert.True(LogIn(), String.Join(" / ", Messages))
            Run(Sub()
                    AppConfig.MainForm = New MainForm
                    AppConfig.MainForm.Show()
                End Sub)
        End If
        Return AppConfig.MainForm
    End Function

    ''' <summary>A connection of its own to a database of the server, as another user's session.</summary>
    Friend Function Connect(ByVal database As String) As NpgsqlConnection
        Dim conn As New NpgsqlConnection("Host=" & Host & ";Port=" & Port & ";Username=postgres;Password=" & Password & ";Database=" & database & ";Pooling=false")
        conn.Open()
        Return conn
    End Function

    ''' <summary>
    ''' Opens the window of a database's (or, with Nothing, the server's) tree node as the tree
    ''' does, and returns it.
    ''' </summary>
    Friend Function OpenView(ByVal category As String, ByVal database As String) As MonitorFormBase
        Dim request As AppConfig.GraphRequest
        Run(Sub()
                Dim serverNode As MonitorNode = CType(Find(Of TreeView)(AppConfig.MainForm, "tvMain").Nodes(0), MonitorNode)
                Dim parent As MonitorNode = serverNode
                If database IsNot Nothing Then
                    parent = serverNode.Nodes.OfType(Of DatabaseNode)().First(Function(n) n.Text = database)
                End If
                request.Category = parent.Nodes.Cast(Of MonitorNode)().First(Function(n) n.QueryKey = category).QueryKey
                request.Subject = parent.QueryKey
                request.Description = parent.Text
                request.RecordId = parent.NodeId
            End Sub)
        Return Open(request)
    End Function

    ''' <summary>
    ''' Opens a window through MainForm.OpenReport and returns it: the one it opened, or the one
    ''' already open for the request.
    ''' </summary>
    Friend Function Open(ByVal request As AppConfig.GraphRequest) As MonitorFormBase
        Dim view As MonitorFormBase = Nothing
        Run(Sub()
                Dim before As Form() = AppConfig.MainForm.MdiChildren
                MainForm.OpenReport(request)
                view = AppConfig.MainForm.MdiChildren.Except(before).Cast(Of MonitorFormBase)().SingleOrDefault()
                If view Is Nothing Then view = before.Cast(Of MonitorFormBase)().Single(Function(f) f.TargetKey.Equals(request))
            End Sub)
        Return view
    End Function

    ''' <summary>Runs the action and returns the one window it opened.</summary>
    Friend Function Opened(ByVal action As Action) As MonitorFormBase
        Dim view As MonitorFormBase = Nothing
        Run(Sub()
                Dim before As Form() = AppConfig.MainForm.MdiChildren
                action()
                view = AppConfig.MainForm.MdiChildren.Except(before).Cast(Of MonitorFormBase)().Single()
            End Sub)
        Return view
    End Function

    ''' <summary>The rows a window read, as a list of the values of one column.</summary>
    Friend Function Column(ByVal view As Form, ByVal tableField As String, ByVal name As String) As List(Of String)
        Dim table As DataTable = CType(Field(view, tableField), DataTable)
        Return table.Rows.Cast(Of DataRow)().Select(Function(r) r(name).ToString()).ToList()
    End Function

    ''' <summary>Runs SQL on its own connection to a database of the server.</summary>
    Friend Function Scalar(ByVal database As String, ByVal sql As String, ByVal ParamArray values As Object()) As Object
        Using conn As NpgsqlConnection = Connect(database), cmd As New NpgsqlCommand(sql, conn)
            For i As Integer = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function
End Module

''' <summary>
''' A test of the main window: the login is shared, and each test starts with no message and ends
''' with its windows closed.
''' </summary>
Public MustInherit Class MainWindowTest
    Implements IDisposable

    Protected Sub New()
        Server.OpenMainForm()
        Messages.Clear()
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        Run(Sub()
                For Each child As Form In AppConfig.MainForm.MdiChildren
                    child.Close()
                Next
            End Sub)
    End Sub
End Class
