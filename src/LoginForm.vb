' Runs a login dialog that builds a PostgreSQL connection string from the entered user, password,
' host, port, database and SSL choice. It opens an Npgsql connection and stores it in
' AppConfig.Connections under the database name. Saved settings, called aliases, live as
' /aliases/alias elements in an XML file: fillAliasList fills the combo box at start,
' loadAliasToBoxes copies one alias into the fields, and cmdSave_Click and cmdDelete_Click rewrite
' the whole file. The fKeepOpen flag ties cmdLogin_Click to the Closing handler, and
' BaseConnectionString must be empty before each login try.
Option Explicit On

Partial Friend Class LoginForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Form width while the detail panel is shown; the collapsed width is worked out in
    ''' cmdDetail_Click from pnlDetail's left edge instead.
    ''' </summary>
    Private Const MC_EXPANDEDWIDTH As Integer = 512
    ''' <summary>
    ''' A relative path, so it resolves against the process's current directory, not the
    ''' executable's folder.
    ''' </summary>
    Private Const MC_CONFIGFILENAME As String = "svconfig.xml"

    ''' <summary>
    ''' One connection object is reused for every try; only a retry replaces its ConnectionString.
    ''' After a successful Open it is handed to AppConfig.Connections, and this form neither closes
    ''' nor disposes it.
    ''' </summary>
    Private cn As Npgsql.NpgsqlConnection

    ''' <summary>
    ''' True makes the next Closing event cancel itself. Every failure path in cmdLogin_Click sets
    ''' it, and the Closing handler clears it again.
    ''' </summary>
    Private fKeepOpen As Boolean

    Friend Sub New()
        MyBase.New()

        cn = New Npgsql.NpgsqlConnection
        'この呼び出しは、Windowsフォーム デザイナで必要です。
        InitializeComponent()
        'Windowsフォーム デザイナを使用してコントロールを初期化した後に、初期化処理を追加します

        Me.Icon = AppConfig.Resources.GetObject("icon")
        Me.Text = "Status Shower for " & AppConfig.ProviderLabel & " - Login"

        fillAliasList()
        ' Runs before any alias is loaded, so pnlSSL.Enabled is already settled when
        ' loadAliasToBoxes tests it.
        setControlStatus()

        Dim iPnlBaseHeight As Integer = 0
        Dim iPnlDetailHeight As Integer = 0
        Dim ctrl As System.Windows.Forms.Control
        ' Children are taken as stacked with no gaps: heights of 20, 20 and 24 give a panel height
        ' of 64.
        For Each ctrl In Me.pnlBase.Controls
            iPnlBaseHeight += ctrl.Height
        Next
        Me.pnlBase.Height = iPnlBaseHeight

        For Each ctrl In Me.pnlDetail.Controls
            iPnlDetailHeight += ctrl.Height
        Next
        Me.pnlDetail.Height = iPnlDetailHeight

        ' Fits the taller of the two panels below pnlBase's top: with pnlBase.Top 8, a base sum of
        ' 64 and a detail sum of 100, pnlInput becomes 108 high.
        Me.pnlInput.Height = Me.pnlBase.Top + Math.Max(iPnlBaseHeight, iPnlDetailHeight)

        Dim s As System.Drawing.Size
        ' The client area ends at the bottom of pnlButtons; the width is kept.
        s.Height = Me.pnlButtons.Top + Me.pnlButtons.Height
        s.Width = Me.ClientSize.Width
        Me.ClientSize = s

        ' Besides emptying the fields, this puts the defaults postgres and template1 into the user
        ' and database boxes.
        clearLogonInfo(Me.pnlInput)
    End Sub

    Private Sub frmLogin_Closing(ByVal sender As Object, _
                                 ByVal e As System.ComponentModel.CancelEventArgs) _
                                 Handles MyBase.Closing
        ' Keeps the dialog open after a failed login or a validation message. cmdLogin_Click
        ' closes the dialog after every try, with OK only when the login succeeded. Resetting
        ' BaseConnectionString matters because cmdLogin_Click only appends to it. Clearing fKeepOpen
        ' lets the next close, such as Cancel, go through.
        e.Cancel = Me.fKeepOpen
        If Me.fKeepOpen Then
            AppConfig.BaseConnectionString = ""
            Me.fKeepOpen = False
        End If
    End Sub

    Private Sub cmdLogin_Click(ByVal sender As System.Object, _
                               ByVal e As System.EventArgs)
        ' The database pair is kept apart from BaseConnectionString, so the base string carries
        ' server and credentials only and the database joins just cn.ConnectionString.
        Dim sDB As String = ""
        ' Missing required fields collect here as ",name" items; Substring(1) later drops the
        ' leading comma.
        Dim sMsg As String = ""
        Try
            Dim sName, sPort As String
            Dim sPswd As String
            Dim sUser As String
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            ' While pnlUser is disabled, by lblInfo_Click, no user or password is sent and the
            ' user field is not required.
            If Me.pnlUser.Enabled Then  'ユーザー情報が有効（認証が有効）なら
                sUser = Me.txtUser.Text.Trim 'TextBoxの左右の空白を無視する
                If sUser.Length > 0 Then     'ユーザー以外の入力があった場合
                    AppConfig.BaseConnectionString &= ConnectionPair("User Id", sUser)
                Else
                    ' With both user and host empty, sMsg becomes ",ユーザー,ホスト名" and the message
                    ' shows "ユーザー,ホスト名を入力してください。".
                    sMsg &= ",ユーザー"
                End If
                sPswd = txtPassword.Text.Trim
                ' An empty password is left out of the string rather than sent as an empty value.
                If sPswd.Length > 0 Then
                    AppConfig.BaseConnectionString &= ConnectionPair("Password", sPswd)
                End If
            End If
            sName = Me.txtHostName.Text.Trim
            sPort = Me.txtPort.Text.Trim
            ' Set even when validation later fails; an empty field leaves LoginDatabase as "",
            ' which then becomes the key in AppConfig.Connections.
            AppConfig.LoginDatabase = Me.txtDB.Text.Trim
            If sName.Length > 0 Then    'ホスト名以外
                AppConfig.BaseConnectionString &= ConnectionPair("Server", sName)
            Else
                sMsg &= ",ホスト名"
            End If
            ' The port is optional; without it the driver's default port applies.
            If sPort.Length > 0 Then
                AppConfig.BaseConnectionString &= ConnectionPair("Port", sPort)
            End If
            If AppConfig.LoginDatabase.Length > 0 Then
                sDB = ConnectionPair("Database", AppConfig.LoginDatabase)
            End If
            ' chkSSL is read even if pnlSSL is disabled; only loadAliasToBoxes respects the panel
            ' state.
            If Me.chkSSL.Checked Then
                AppConfig.BaseConnectionString &= "SSL Mode=Require;"
            End If
            ' Turns off Npgsql pooling, so every Open makes its own physical connection. It is
            ' always the last base pair, just before the database.
            AppConfig.BaseConnectionString &= "Pooling=False;"
            ' When a field is missing nothing is opened, but the pairs already appended stay in
            ' BaseConnectionString until the Closing handler clears them.
            If sMsg.Length = 0 Then
                ' The connection string is BaseConnectionString followed by the database part, for
                ' example "User Id=postgres;Password=x;Server=db1;Port=5432;SSL Mode=Require;Pooling=False;Database=template1;".
                ' An empty database field adds nothing.
                cn.ConnectionString = AppConfig.BaseConnectionString & sDB
                cn.Open()                       '接続
                ' The key is the database name as typed, possibly "".
                AppConfig.Connections.Add(AppConfig.LoginDatabase, cn)   '接続オブジェクトをリストに登録
                Dim cmCT As New Npgsql.NpgsqlCommand
                ' ServerVersion is only available once the connection is open, so this comes after
                ' Open.
                AppConfig.VersionText = cn.ServerVersion.ToString 'PGSQL Versionの取得
                cmCT.Connection = cn
                ' Cleared before the encoding command, whose NpgsqlException is caught and
                ' ignored, so a server that rejects the SET still counts as a successful login.
                fKeepOpen = False
                'Netの場合のサーバーサイドの文字コードをShift-JISに設定する。
                cmCT.CommandText = "set client_encoding=SJIS;"
                Try
                    cmCT.ExecuteNonQuery()
                Catch ne As Npgsql.NpgsqlException
                End Try
                cmCT.Dispose()
                ' On a modal dialog this closes the form; the Closing handler sees fKeepOpen False
                ' and lets it close.
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                System.Windows.Forms.MessageBox.Show(sMsg.Substring(1) & "を入力してください。", _
                                                    "Error", _
                                                    System.Windows.Forms.MessageBoxButtons.OK, _
                                                    System.Windows.Forms.MessageBoxIcon.Exclamation)
                ' The Finally block then calls Close, the Closing handler cancels it and empties
                ' BaseConnectionString for the next try.
                Me.fKeepOpen = True
            End If
        Catch io As System.IO.IOException
            ' Any IOException reaching here is reported as a request for the password.
            System.Windows.Forms.MessageBox.Show("パスワードを入力してください。", _
                                                    "Error", _
                                                    System.Windows.Forms.MessageBoxButtons.OK, _
                                                    System.Windows.Forms.MessageBoxIcon.Exclamation)
            fKeepOpen = True
        Catch ne As Npgsql.NpgsqlException
            ' An inner exception means the driver wrapped a lower-level failure, such as a socket
            ' error, rather than a server reply.
            Dim iEx As Exception = ne.InnerException
            If iEx Is Nothing Then
                Dim sCode As String = ""
                Dim sText As String = ne.Message
                ' The SQLSTATE is shown only when the server sent one, as a PostgresException. The
                ' title is "PGSQL-<code> : message", or "PGSQL : message" without a code.
                Dim pe As Npgsql.PostgresException = TryCast(ne, Npgsql.PostgresException)
                If pe IsNot Nothing Then
                    sCode = "-" & pe.SqlState
                    sText = pe.MessageText
                ' Every field of the server error goes to the console for diagnosis; the dialog
                ' shows only the code and message.
                System.Console.WriteLine("ToString=" & ne.ToString & System.Environment.NewLine & _
                                         System.Environment.NewLine & _
                                         "BaseMessage=" & pe.MessageText & System.Environment.NewLine & _
                                         "Code=" & pe.SqlState & System.Environment.NewLine & _
                                         "Detail=" & pe.Detail & System.Environment.NewLine & _
                                         "File=" & pe.File & System.Environment.NewLine & _
                                         "Hint=" & pe.Hint & System.Environment.NewLine & _
                                         "Line=" & pe.Line & System.Environment.NewLine & _
                                         "Position=" & pe.Position & System.Environment.NewLine & _
                                         "Routine=" & pe.Routine & System.Environment.NewLine & _
                                         "Severity=" & pe.Severity & System.Environment.NewLine & _
                                         "Where=" & pe.Where)
                End If
                ' A server error with SQLSTATE 28P01 shows as "PGSQL-28P01 : " followed by the
                ' server's message text.
                System.Windows.Forms.MessageBox.Show("PGSQL" & sCode & " : " & sText, _
                                                     "Error", _
                                                     System.Windows.Forms.MessageBoxButtons.OK, _
                                                     System.Windows.Forms.MessageBoxIcon.Hand)
            Else
                ' A SocketException inside is shown as a network error. Any other inner exception
                ' shows just its message.
                If TypeOf iEx Is System.Net.Sockets.SocketException Then
                    Dim se As System.Net.Sockets.SocketException
                    se = iEx
                    ' Address, reachability, timeout, refusal, host-lookup and no-data errors show
                    ' the short message with a warning icon; any other socket error shows its full
                    ' ToString with a stop icon.
                    Select Case se.ErrorCode
                        'WinSock.h
                        Case System.Net.Sockets.SocketError.AddressNotAvailable, _
                             System.Net.Sockets.SocketError.NetworkUnreachable, _
                             System.Net.Sockets.SocketError.TimedOut, _
                             System.Net.Sockets.SocketError.ConnectionRefused, _
                             System.Net.Sockets.SocketError.HostNotFound, _
                             System.Net.Sockets.SocketError.NoData
                            System.Windows.Forms.MessageBox.Show("NET-" & se.ErrorCode & " : " & _
                                                                 se.Message, _
                                                    "Network Error", _
                                                    System.Windows.Forms.MessageBoxButtons.OK, _
                                                    System.Windows.Forms.MessageBoxIcon.Exclamation)
                        Case Else
                            System.Windows.Forms.MessageBox.Show("NET-" & se.ErrorCode & " : " & _
                                                                 se.ToString, _
                                                    "Network Error", _
                                                    System.Windows.Forms.MessageBoxButtons.OK, _
                                                    System.Windows.Forms.MessageBoxIcon.Hand)
                    End Select
                Else
                    System.Windows.Forms.MessageBox.Show(iEx.Message, _
                                                    "Error", _
                                                    System.Windows.Forms.MessageBoxButtons.OK, _
                                                    System.Windows.Forms.MessageBoxIcon.Hand)
                End If
            End If
            ' Every failure path sets fKeepOpen so that the Closing handler keeps the form open.
            Me.fKeepOpen = True
        Catch se As System.Net.Sockets.SocketException
            ' A SocketException thrown directly, not wrapped by the driver, is mapped the same way
            ' as the wrapped one above.
            Select Case se.ErrorCode
                'WinSock.h
                Case System.Net.Sockets.SocketError.AddressNotAvailable, _
                     System.Net.Sockets.SocketError.NetworkUnreachable, _
                     System.Net.Sockets.SocketError.TimedOut, _
                     System.Net.Sockets.SocketError.ConnectionRefused, _
                     System.Net.Sockets.SocketError.HostNotFound, _
                     System.Net.Sockets.SocketError.NoData
                    System.Windows.Forms.MessageBox.Show("NET-" & se.ErrorCode & " : " & _
                                                         se.Message, _
                                            "Network Error", _
                                            System.Windows.Forms.MessageBoxButtons.OK, _
                                            System.Windows.Forms.MessageBoxIcon.Exclamation)
                Case Else
                    System.Windows.Forms.MessageBox.Show("NET-" & se.ErrorCode & " : " & _
                                                         se.ToString, _
                                            "Network Error", _
                                            System.Windows.Forms.MessageBoxButtons.OK, _
                                            System.Windows.Forms.MessageBoxIcon.Hand)
            End Select
            Me.fKeepOpen = True
        Catch ex As Exception
            ' Anything else shows its full ToString, stack trace included.
            System.Windows.Forms.MessageBox.Show(ex.ToString)
            Me.fKeepOpen = True
        Finally
            ' Reset in Finally so the wait cursor goes away on every path, including failures.
            Me.Cursor = System.Windows.Forms.Cursors.Default
            ' A failed try closes too, so that the Closing handler keeps the dialog open.
            If Me.fKeepOpen Then Me.Close()
        End Try
    End Sub

    Private Sub cmdDetail_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' "<" on the button means the detail panel is currently shown, so a click collapses it.
        If Me.cmdDetail.Text = "<" Then
            ' The collapsed width ends one button width past pnlDetail's left edge: X 260 and a
            ' 24-wide button give 284.
            Me.Width = (Me.pnlDetail.Location.X + cmdDetail.Size.Width)
            Me.pnlDetail.Visible = False
            Me.cmdDetail.Text = ">"
            Me.cboAlias.Focus()
        Else
            Me.pnlDetail.Visible = True
            ' Expanded width is MC_EXPANDEDWIDTH, 512.
            Me.Width = LoginForm.MC_EXPANDEDWIDTH
            Me.cmdDetail.Text = "<"
            ' Focus goes to the first detail field when expanding and back to the alias box when
            ' collapsing.
            Me.txtHostName.Focus()
        End If
    End Sub

    Private Sub fillAliasList()
        Dim xpDOC As System.Xml.XPath.XPathDocument
        Dim xpNV As System.Xml.XPath.XPathNavigator
        Dim xpN As System.Xml.XPath.XPathNodeIterator
        Try
            ' Reading the whole file before the navigator is made lets the reader close right
            ' after loading.
            Using xrDOC As System.Xml.XmlReader = System.Xml.XmlReader.Create(LoginForm.MC_CONFIGFILENAME)
                xpDOC = New System.Xml.XPath.XPathDocument(xrDOC)   '上記の設定を読み込む
            End Using

            xpNV = xpDOC.CreateNavigator()
            ' An alias element without a name attribute adds an empty item, as GetAttribute
            ' returns "" for a missing attribute.
            xpN = xpNV.Select("/aliases/alias")         'aliasの要素を取得
            While xpN.MoveNext                          'aliasの要素から名前を取得してコンボボックスに設定
                Me.cboAlias.Items.Add(xpN.Current.GetAttribute("name", ""))
            End While
        Catch fnex As System.IO.FileNotFoundException
            ' A missing config file is silent, so the first run starts with an empty list; a
            ' missing file under any other name is shown.
            If Not fnex.FileName.EndsWith(System.IO.Path.DirectorySeparatorChar & LoginForm.MC_CONFIGFILENAME) Then
                System.Windows.Forms.MessageBox.Show(fnex.Message, _
                                                "エラー", _
                                                System.Windows.Forms.MessageBoxButtons.OK, _
                                                System.Windows.Forms.MessageBoxIcon.Hand)
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.ToString)
        Finally
            xpN = Nothing
            xpNV = Nothing
            xpDOC = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Re-reads the file on every selection, so a save from cmdSave_Click is seen at once.
    ''' </summary>
    Private Function loadAliasToBoxes() As Boolean
        'svconfig.xmlから値を読みこんでコントロールにセットする処理
        Dim xpDOC As System.Xml.XPath.XPathDocument
        Using xrDOC As System.Xml.XmlReader = System.Xml.XmlReader.Create(LoginForm.MC_CONFIGFILENAME)
            xpDOC = New System.Xml.XPath.XPathDocument(xrDOC)   '上記の設定を読み込む
        End Using
        Dim xpNV As System.Xml.XPath.XPathNavigator
        Dim xpN As System.Xml.XPath.XPathNodeIterator

        xpNV = xpDOC.CreateNavigator()
        ' The alias name is placed inside an XPath string literal.
        xpN = xpNV.Select("/aliases/alias[@name=" & XPathLiteral(Me.cboAlias.Text) & "]") 'aliasの要素を取得
        Try
            ' Fields are reset first, so settings absent from the alias keep the defaults: an
            ' alias with no user element shows postgres.
            clearLogonInfo(Me.pnlInput)
            xpN.MoveNext()                              'aliasの要素に移動
            xpN.Current.MoveToFirstChild()              'aliasの子要素に移動
            ' Child elements are read in file order, and each element name matches the Tag of the
            ' control that appendAliasElements wrote it from.
            Do
                ' Only these element names are read; elements written from radio buttons or other
                ' combo boxes by appendAliasElements are skipped.
                Select Case xpN.Current.Name                'user/password/host/port/databse/protocol/ssl
                    Case "user"
                        Me.txtUser.Text = xpN.Current.Value
                    Case "password"
                        Me.txtPassword.Text = xpN.Current.Value
                    Case "hostname"
                        Me.txtHostName.Text = xpN.Current.Value
                    Case "port"
                        Me.txtPort.Text = xpN.Current.Value
                    Case "database"
                        Me.txtDB.Text = xpN.Current.Value
                    Case "ssl"
                        ' "True" is exactly the text that appendAliasElements writes. SSL is applied
                        ' only while pnlSSL is enabled.
                        If xpN.Current.Value = "True" And Me.pnlSSL.Enabled Then
                            Me.chkSSL.Checked = True
                        End If
                End Select
            Loop While xpN.Current.MoveToNext           'aliasの子要素を順次読み込んでいき、なくなったら終了

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.ToString)
        Finally
            xpN = Nothing
            xpNV = Nothing
            xpDOC = Nothing
        End Try
    End Function

    Private Sub cboAlias_SelectedIndexChanged(ByVal sender As Object, _
                                                ByVal e As System.EventArgs)
        ' Fires also when SelectAliasByText selects a matching name, so typing a saved name loads
        ' it.
        Me.loadAliasToBoxes()
    End Sub

    Private Sub cboAlias_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Leaving the box selects the item whose text equals what was typed, or clears the
        ' selection with -1 when none does.
        Me.SelectAliasByText(Me.cboAlias)
    End Sub

    Private Sub cboAlias_KeyUp(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.KeyEventArgs)
        Me.selectItemOnEnter(Me.cboAlias, e)
    End Sub

    ''' <summary>
    ''' Rebuilds the alias from the current fields and rewrites the whole file; an existing alias is
    ''' replaced, a new name is added.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim xeKeys As System.Xml.XmlElement
        Dim xdDOC As New System.Xml.XmlDocument 'コンフィグファイル全体
        Dim xeAlias As System.Xml.XmlElement    'エイリアス
        Dim xeAliases As System.Xml.XmlElement  'エイリアス一覧
        ' No external resources, such as a referenced DTD, are fetched while loading.
        xdDOC.XmlResolver = Nothing
        Try
            If Me.cboAlias.Text.Length = 0 Then
                System.Windows.Forms.MessageBox.Show("エイリアスを入力してください。", _
                                                        "保存", _
                                                        System.Windows.Forms.MessageBoxButtons.OK, _
                                                        System.Windows.Forms.MessageBoxIcon.Exclamation)
                Exit Sub
            Else
                Try
                    xdDOC.Load(LoginForm.MC_CONFIGFILENAME)   '上記の設定を読み込む
                Catch fnex As System.IO.FileNotFoundException
                    ' A missing file starts from an empty aliases root, and Save then creates it.
                    xdDOC.LoadXml("<?xml version=""1.0""?><aliases></aliases>")
                Finally
                    xeAliases = xdDOC.DocumentElement
                    ' A file that cannot be read leaves no root: nothing is saved, and its error is shown.
                    If xeAliases IsNot Nothing Then
                        ' A selected item means the name already exists; its old element is
                        ' removed and the new one is appended, so an edited alias moves to the end
                        ' of the file.
                        If Me.cboAlias.SelectedIndex >= 0 Then
                            xeAliases.RemoveChild(xeAliases.SelectSingleNode("alias[@name=" & XPathLiteral(Me.cboAlias.Text) & "]"))
                        Else
                            ' A name that matches no item is new and joins the combo list at once.
                            Me.cboAlias.Items.Add(Me.cboAlias.Text)
                        End If
                        xeAlias = xdDOC.CreateElement("alias")
                        xeAlias.SetAttribute("name", Me.cboAlias.Text)
                        ' xeKeys is only the scratch element appendAliasElements works with; the
                        ' children go into xeAlias.
                        Me.appendAliasElements(Me.pnlInput, xeKeys, xdDOC, xeAlias)
                        xeAliases.AppendChild(xeAlias)
                        xdDOC.Save(LoginForm.MC_CONFIGFILENAME)

                        System.Windows.Forms.MessageBox.Show("エイリアス[ " & Me.cboAlias.Text & " ]を保存しました。", _
                                                            "保存", _
                                                            System.Windows.Forms.MessageBoxButtons.OK, _
                                                            System.Windows.Forms.MessageBoxIcon.Asterisk)
                    End If
                End Try
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.ToString)
        Finally
            xeKeys = Nothing
            xeAlias = Nothing
            xeAliases = Nothing
            xdDOC = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Walks a panel and its nested panels, writing one child element per filled control, named by
    ''' the control's Tag. A panel that is disabled or hidden, at any level, contributes none of its
    ''' controls.
    ''' </summary>
    Private Sub appendAliasElements(ByVal pnl As System.Windows.Forms.Panel, _
                               ByVal attrKeys As System.Xml.XmlElement, _
                               ByVal xdDOC As System.Xml.XmlDocument, _
                               ByVal attrItems As System.Xml.XmlElement)
        If pnl.Enabled And pnl.Visible Then
            Dim ctrl As System.Windows.Forms.Control
            For Each ctrl In pnl.Controls
                Select Case ctrl.GetType.Name
                    Case "TextBox" 'user/password/host/port/databse
                        ' Empty text boxes and the password box are never written, so loading an
                        ' alias always leaves the password empty.
                        If ctrl.Text.Length > 0 And (ctrl.Name <> "txtPassword") Then
                            attrKeys = xdDOC.CreateElement(ctrl.Tag)
                            attrKeys.InnerText = ctrl.Text
                            attrItems.AppendChild(attrKeys)
                        End If
                    Case "CheckBox" 'protocol
                        Dim chk As System.Windows.Forms.CheckBox = ctrl
                        If chk.Checked Then
                            attrKeys = xdDOC.CreateElement(chk.Tag)
                            ' The literal "True" is what loadAliasToBoxes compares against.
                            attrKeys.InnerText = "True"
                            attrItems.AppendChild(attrKeys)
                        End If
                    Case "RadioButton" 'unixdomain/ne
                        Dim rdo As System.Windows.Forms.RadioButton = ctrl
                        If rdo.Checked Then
                            ' A radio group is stored as one element named by its panel's Tag,
                            ' with the checked button's Tag as the value.
                            attrKeys = xdDOC.CreateElement(pnl.Tag)
                            attrKeys.InnerText = rdo.Tag
                            attrItems.AppendChild(attrKeys)
                        End If
                    Case "ComboBox" 'alias
                        ' The alias box is left out because its text is already the name
                        ' attribute.
                        If ctrl.Name <> "cboAlias" Then
                            Dim cbo As System.Windows.Forms.ComboBox = ctrl
                            attrKeys = xdDOC.CreateElement(ctrl.Tag)
                            attrKeys.InnerText = cbo.SelectedValue
                            attrItems.AppendChild(attrKeys)
                        End If
                    Case "Panel"
                        ' Nested panels add to the same alias element, so the saved structure is
                        ' flat.
                        appendAliasElements(ctrl, attrKeys, xdDOC, attrItems)
                End Select
            Next
        End If
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim xdDOC As New System.Xml.XmlDocument 'コンフィグファイル全体
        Dim xeAliases As System.Xml.XmlElement  'エイリアス一覧
        xdDOC.XmlResolver = Nothing
        Try
            ' Only an existing item can be deleted; typed text that matches no item does nothing.
            If Me.cboAlias.SelectedIndex >= 0 Then
                If System.Windows.Forms.MessageBox.Show("エイリアス[ " & _
                                                        Me.cboAlias.Text & _
                                                        " ]を削除します。" & _
                                                        System.Environment.NewLine & _
                                                        "よろしいですか？", _
                                                        "エイリアス削除", _
                                                        System.Windows.Forms.MessageBoxButtons.OKCancel, _
                                                        System.Windows.Forms.MessageBoxIcon.Question) = _
                        System.Windows.Forms.DialogResult.OK Then
                    xdDOC.Load(LoginForm.MC_CONFIGFILENAME)
                    xeAliases = xdDOC.DocumentElement
                    With xeAliases
                        ' The element is found by name again in the freshly loaded file, not by
                        ' list position.
                        .RemoveChild(.SelectSingleNode("alias[@name=" & XPathLiteral(Me.cboAlias.Text) & "]"))
                    End With
                    xdDOC.Save(LoginForm.MC_CONFIGFILENAME)
                    With Me.cboAlias
                        .Items.Remove(.SelectedItem)
                    End With
                    ' Resets the fields to the defaults once the alias is gone.
                    Me.clearLogonInfo(Me.pnlInput)
                End If
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.ToString)
        Finally
            xeAliases = Nothing
            xdDOC = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Recurses into nested panels; radio buttons and combo boxes keep their state.
    ''' </summary>
    Private Sub clearLogonInfo(ByVal pnl As System.Windows.Forms.Panel)
        Dim ctrl As System.Windows.Forms.Control
        For Each ctrl In pnl.Controls
            Select Case ctrl.GetType.Name
                Case "TextBox" 'user/password/host/port/databse
                    ctrl.Text = ""
                Case "CheckBox" 'protocol
                    Dim chk As System.Windows.Forms.CheckBox = ctrl
                    chk.Checked = False
                Case "Panel"
                    clearLogonInfo(ctrl)
            End Select
        Next
        ' Each call, nested ones included, ends by writing these defaults, so they hold whatever
        ' panel was passed.
        Me.txtUser.Text = "postgres"
        Me.txtDB.Text = "template1"
    End Sub

    ''' <summary>
    ''' One "key=value;" pair of the connection string, the value quoted when it holds ; = or quotes.
    ''' </summary>
    Private Shared Function ConnectionPair(ByVal key As String, ByVal value As String) As String
        Dim sb As New System.Text.StringBuilder
        ' Values with special characters are quoted: Password "a;b" gives Password="a;b". The
        ' method adds no separator, so ";" is appended here.
        System.Data.Common.DbConnectionStringBuilder.AppendKeyValuePair(sb, key, value)
        Return sb.ToString & ";"
    End Function

    ''' <summary>
    ''' The text as an XPath string literal. Text holding both quote marks is joined with concat().
    ''' </summary>
    Private Shared Function XPathLiteral(ByVal text As String) As String
        ' "O'Brien" has a single quote and no double quote, so it becomes "O'Brien" in double
        ' quotes.
        If Not text.Contains("'") Then Return "'" & text & "'"
        If Not text.Contains("""") Then Return """" & text & """"
        ' a'b"c becomes concat('a',"'",'b"c'): each single quote is closed out, given as a
        ' double-quoted piece, and reopened.
        Return "concat('" & text.Replace("'", "',""'"",'") & "')"
    End Function

    Friend Sub SelectAliasByText(ByVal cbo As System.Windows.Forms.ComboBox)
        ' FindStringExact ignores case, so typing "abc" selects an item "ABC".
        Dim iIndex As Integer = cbo.FindStringExact(cbo.Text)
        cbo.SelectedIndex = iIndex
    End Sub

    ''' <summary>
    ''' Enter in the alias box selects the alias whose name was typed, as leaving the box does.
    ''' </summary>
    Private Sub selectItemOnEnter(ByVal cbo As System.Windows.Forms.ComboBox, _
                                  ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            Me.SelectAliasByText(cbo)
        End If
    End Sub

    Private Sub lblInfo_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Checked is read late-bound from sender, so this handler works only on a control that has
        ' a Checked property. Checked disables the user and password panels, and cmdLogin_Click
        ' then sends no credentials.
        If sender.Checked = True Then
            Me.pnlUser.Enabled = False
            Me.pnlPassword.Enabled = False
        Else
            Me.pnlUser.Enabled = True
            Me.pnlPassword.Enabled = True
        End If
    End Sub

    Private Sub setControlStatus()
        ' Without a license, saving and deleting aliases are off and pnlSSL is disabled, so loaded
        ' aliases never turn SSL on.
        If AppConfig.CheckLicense() Then
            Me.cmdSave.Enabled = True
            Me.cmdDelete.Enabled = True
        Else
            Me.pnlSSL.Enabled = False
            Me.cmdSave.Enabled = False
            Me.cmdDelete.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' F1 raises HelpRequested here, since Mono sends no help message for it.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, _
                                               ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Returning True marks F1 as handled so the base class does not process it again.
        If keyData = System.Windows.Forms.Keys.F1 Then
            Me.OnHelpRequested(New System.Windows.Forms.HelpEventArgs(System.Windows.Forms.Control.MousePosition))
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    Private Sub frmLogin_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs)
        ' Opens the login page of the help through AppConfig.
        AppConfig.ShowHelp(Me, "login.html")
    End Sub
End Class
