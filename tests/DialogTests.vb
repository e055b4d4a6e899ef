Imports System.IO

Public Class DialogTests
    Inherits MainWindowTest

    <Fact>
    Public Sub OptionsShowCurrentValuesAndCannotBeSavedUnlicensed()
        Dim dialog As OptionForm = Nothing
        Run(Sub() dialog = New OptionForm)
        ShowDialogWith(dialog, Sub()
                                   Assert.Equal("3", Find(Of TextBox)(dialog, "txtInterval").Text)
                                   Assert.Equal("10", Find(Of TextBox)(dialog, "txtMaxPoints").Text)
                                   Assert.True(Find(Of RadioButton)(dialog, "rdoLatest").Checked)
                                   Assert.True(Find(Of CheckBox)(dialog, "chkAntiAlias").Checked)
                                   Assert.Equal(AppConfig.GridFont.Name & ", " & AppConfig.GridFont.SizeInPoints & "pt", Find(Of TextBox)(dialog, "txtFont").Text)
                                   Assert.False(Find(Of Button)(dialog, "cmdOK").Enabled)
                               End Sub)
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub WindowMenuEnablesByNumberOfChildren()
        Dim windowMenu As MenuItem = CType(Field(AppConfig.MainForm, "mnuWindow"), MenuItem)
        Dim popup As Reflection.MethodInfo = GetType(MenuItem).GetMethod("OnPopup", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        Dim enabled As Func(Of String) = Function() String.Join(",", {"mnuWindowCloseAll", "mnuWindowCascade", "mnuWindowTileHorizontal", "mnuWindowTileVertical"}.Select(Function(n) CType(Field(AppConfig.MainForm, n), MenuItem).Enabled.ToString()))
        Dim states As New List(Of String)
        Run(Sub()
                popup.Invoke(windowMenu, {EventArgs.Empty})
                states.Add(enabled())
            End Sub)
        Server.OpenView("LSettings", "testdb")
        Run(Sub()
                popup.Invoke(windowMenu, {EventArgs.Empty})
                states.Add(enabled())
            End Sub)
        Server.OpenView("LSettings", "otherdb")
        Run(Sub()
                popup.Invoke(windowMenu, {EventArgs.Empty})
                states.Add(enabled())
                CType(Field(AppConfig.MainForm, "mnuWindowTileVertical"), MenuItem).PerformClick()
                CType(Field(AppConfig.MainForm, "mnuWindowCloseAll"), MenuItem).PerformClick()
                Assert.Empty(AppConfig.MainForm.MdiChildren)
            End Sub)
        Assert.Equal({"False,False,False,False", "True,False,False,False", "True,True,True,True"}, states)
        Assert.Empty(Messages)
    End Sub

    ''' <summary>
    ''' Help opens, through xdg-open, the page of the active window, of the login and option
    ''' dialogs on F1, or the welcome page; each is shipped with the program.
    ''' </summary>
    <Fact>
    Public Sub HelpOpensShippedPageOfActiveWindow()
        Dim bin As String = Path.Combine(Path.GetTempPath(), "help-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(bin)
        Dim log As String = Path.Combine(bin, "opened")
        File.WriteAllText(Path.Combine(bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> """ & log & """" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(bin, "xdg-open") & """").WaitForExit()
        Dim path0 As String = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", bin & ":" & path0)
        Try
            Dim pressF1 As Action(Of Form) = Sub(f) GetType(Form).GetMethod("ProcessCmdKey", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {New Message(), Keys.F1})
            Dim expected As New List(Of String)
            Dim contents As MenuItem = CType(Field(AppConfig.MainForm, "mnuHelpContents"), MenuItem)
            Run(Sub() contents.PerformClick())
            expected.Add("welcome.html")
            Dim views As String(,) = {{"LSettings", "testdb"}, {"LSessionActivity", "testdb"}, {"LLock", "testdb"}, {"LBufferCache", "testdb"},
                                      {"GCacheHitRatio", Nothing}, {"GPhysicalBlocksRead", Nothing}, {"GLogicalBlocksRead", Nothing}, {"GBackends", Nothing}, {"GBgwriter", Nothing}}
            For v As Integer = 0 To views.GetLength(0) - 1
                Dim window As MonitorFormBase = Server.OpenView(views(v, 0), views(v, 1))
                Run(Sub()
                        window.Activate()
                        contents.PerformClick()
                    End Sub)
                expected.Add(CStr(window.ResourceKey) & ".html")
            Next
            Run(Sub()
                    Using login As New LoginForm
                        pressF1(login)
                    End Using
                    Using options As New OptionForm
                        pressF1(options)
                    End Using
                End Sub)
            expected.AddRange({"login.html", "option.html"})
            Dim opened As String() = {}
            For i As Integer = 1 To 40
                If File.Exists(log) Then opened = File.ReadAllLines(log)
                If opened.Length >= expected.Count Then Exit For
                Threading.Thread.Sleep(250)
            Next
            Assert.Equal(expected.Select(Function(n) Path.Combine(AppConfig.AppDirectory, "help", n)).OrderBy(Function(n) n), opened.OrderBy(Function(n) n))
            Assert.All(opened, Sub(page) Assert.True(File.Exists(page), page))
        Finally
            Environment.SetEnvironmentVariable("PATH", path0)
        End Try
        Assert.Empty(Messages)
    End Sub

    <Fact>
    Public Sub AboutShowsServerVersionAndRegisterButton()
        Run(Sub()
                Using about As New AboutForm
                    about.Show()
                    Assert.Equal(CStr(Server.Scalar("postgres", "select version()")), Find(Of Label)(about, "lblDB").Text)
                    Assert.True(Find(Of Button)(about, "cmdRegist").Visible)
                End Using
            End Sub)
        Assert.Empty(Messages)
    End Sub

    ''' <summary>An empty name and a wrong code are each refused with the dialog left open; no licence is written.</summary>
    <Fact>
    Public Sub RegistrationRefusesWrongCode()
        Dim licence As String = AppConfig.AppDirectory & System.Text.Encoding.Unicode.GetString(AppConfig.DataFileNameBytes) & AppConfig.ProviderCode
        Dim dialog As RegistrationForm = Nothing
        Run(Sub() dialog = New RegistrationForm)
        Dim result As DialogResult = ShowDialogWith(dialog,
            Sub() Find(Of Button)(dialog, "cmdOK").PerformClick(),
            Sub() Assert.True(dialog.Visible),
            Sub() Find(Of TextBox)(dialog, "txtName").Text = "someone",
            Sub() Find(Of TextBox)(dialog, "txtCode").Text = "0123456789ABCDEF0123456789ABCDEF",
            Sub() Find(Of Button)(dialog, "cmdOK").PerformClick(),
            Sub() Assert.True(dialog.Visible),
            Sub() Find(Of Button)(dialog, "cmdCancel").PerformClick())
        Assert.Equal(DialogResult.Cancel, result)
        Assert.Equal(2, Messages.Count)
        Assert.DoesNotContain(Messages, Function(m) m.StartsWith("step failed"))
        Assert.False(File.Exists(licence))
    End Sub

End Class
