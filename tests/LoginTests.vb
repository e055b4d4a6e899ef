Imports System.IO

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>Each test logs in afresh; the session the other tests share is put back afterwards.</summary>
Public Class LoginTests
    Implements IDisposable

    Private ReadOnly sessions As New Dictionary(Of String, Npgsql.NpgsqlConnection)(AppConfig.Connections)
    Private ReadOnly blank As String = AppConfig.BaseConnectionString
    Private ReadOnly database As String = AppConfig.LoginDatabase

    Public Sub Dispose() Implements IDisposable.Dispose
        AppConfig.Connections.Clear()
        For Each pair As KeyValuePair(Of String, Npgsql.NpgsqlConnection) In sessions
            AppConfig.Connections.Add(pair.Key, pair.Value)
        Next
        AppConfig.BaseConnectionString = blank
        AppConfig.LoginDatabase = database
    End Sub

    <Fact>
    Public Sub LoginOpensConnectionForTheLoginDatabase()
        Assert.True(Server.LogIn(), String.Join(" / ", Messages))
        Assert.Empty(Messages)
        Assert.Equal("template1", AppConfig.LoginDatabase)
        Assert.Equal(ConnectionState.Open, AppConfig.Connections("template1").State)
        ' A user name and password may hold ; and =.
        Assert.True(Server.LogIn("al;ice=1", "pass;word=1"), String.Join(" / ", Messages))
        Assert.Equal("al;ice=1", AppConfig.Connections("template1").UserName)
    End Sub

    ''' <summary>Each failure names its cause, keeps the dialog open, and the next try gets in.</summary>
    <Theory>
    <InlineData("host", "port", "", "", "ユーザー,ホスト名を入力してください。")>
    <InlineData("host", "port", "postgres", "wrong", "PGSQL-28P01 : ")>
    <InlineData("host", "port", "postgres", "", "PGSQL : No password has been provided")>
    <InlineData("host", "1", "postgres", "pw", "Connection refused")>
    <InlineData("no-such-host.invalid", "port", "postgres", "pw", "NET-11001 : ")>
    Public Sub LoginFailureIsReportedAndRetried(ByVal host As String, ByVal port As String, ByVal user As String, ByVal password As String, ByVal expected As String)
        If host = "host" Then host = Server.Host
        If port = "port" Then port = Server.Port
        If password = "pw" Then password = Server.Password
        If user = "" Then host = ""
        AppConfig.Connections.Clear()
        AppConfig.BaseConnectionString = ""
        Messages.Clear()
        Dim login As LoginForm = Nothing
        Run(Sub() login = New LoginForm)
        Dim result As DialogResult = ShowDialogWith(login,
            Sub() Server.Fill(login, host, port, user, password),
            Sub() Server.ClickLogin(login),
            Sub() Assert.True(login.Visible),
            Sub() Server.Fill(login, Server.Host, Server.Port, "postgres", Server.Password),
            Sub() Server.ClickLogin(login))
        Assert.Equal(DialogResult.OK, result)
        Assert.Single(Messages)
        Assert.Contains(expected, Messages(0))
    End Sub

    <Fact>
    Public Sub AliasFillsTheFieldsWhenPickedOrTyped()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "aliases-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "svconfig.xml"),
            "<?xml version=""1.0""?><aliases>" &
            "<alias name=""prod""><user>alice</user><hostname>db1</hostname><port>6543</port><database>sales</database></alias>" &
            "<alias name=""bob's""><user>bob</user><hostname>db2</hostname></alias></aliases>")
        InFolder(folder, Sub()
            Messages.Clear()
            Run(Sub()
                    Dim login As New LoginForm
                    Dim cbo As ComboBox = Find(Of ComboBox)(login, "cboAlias")
                    Assert.Equal(2, cbo.Items.Count)
                    ' Save and Delete are for licensed use only.
                    Assert.False(Find(Of Button)(login, "cmdSave").Enabled)
                    Assert.False(Find(Of Button)(login, "cmdDelete").Enabled)

                    cbo.SelectedIndex = cbo.FindStringExact("prod")
                    Assert.Equal("alice", Find(Of TextBox)(login, "txtUser").Text)
                    Assert.Equal("db1", Find(Of TextBox)(login, "txtHostName").Text)
                    Assert.Equal("6543", Find(Of TextBox)(login, "txtPort").Text)
                    Assert.Equal("sales", Find(Of TextBox)(login, "txtDB").Text)

                    ' Typed and confirmed with Enter: an alias without a database keeps template1.
                    cbo.Text = "bob's"
                    GetType(Control).GetMethod("OnKeyUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(cbo, {New KeyEventArgs(Keys.Enter)})
                    Assert.Equal("bob", Find(Of TextBox)(login, "txtUser").Text)
                    Assert.Equal("db2", Find(Of TextBox)(login, "txtHostName").Text)
                    Assert.Equal("", Find(Of TextBox)(login, "txtPort").Text)
                    Assert.Equal("template1", Find(Of TextBox)(login, "txtDB").Text)
                    login.Dispose()
                End Sub)
            Assert.Empty(Messages)
        End Sub)
    End Sub

    <Fact>
    Public Sub LoginOpensWithoutAliasFileAndWithDefaults()
        InFolder(Path.GetTempPath(), Sub()
            Messages.Clear()
            Run(Sub()
                    Dim login As New LoginForm
                    Assert.Equal("postgres", Find(Of TextBox)(login, "txtUser").Text)
                    Assert.Equal("template1", Find(Of TextBox)(login, "txtDB").Text)
                    login.Dispose()
                End Sub)
            Assert.Empty(Messages)
        End Sub)
    End Sub

    ''' <summary>Runs the action with the folder as the working folder, where the login reads svconfig.xml.</summary>
    Private Shared Sub InFolder(ByVal folder As String, ByVal action As Action)
        Dim previous As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = folder
        Try
            action()
        Finally
            Environment.CurrentDirectory = previous
        End Try
    End Sub

End Class
