' Edits the graph settings (refresh interval, X-axis point count, view type, smoothing level) and
' the graph font, and saves them. The constructor places an OptionsPanel in the graph group box,
' then LoadOptions fills it and the font text box from AppConfig. cmdOK_Click checks the panel
' values, copies them into AppConfig and rewrites the XML options file in the application folder.
' On any failure it sets hasError, and frmOption_Closing uses that flag to cancel the next close
' once. F1 is turned into a HelpRequested event that opens the option help page.
Option Explicit On 

Imports System.IO
Imports System.Xml

''' <summary>
''' オプションダイアログ
''' </summary>
Partial Friend Class OptionForm

#Region " コンストラクタ "

    Friend Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        'グラフスケールUI
        Me.goGraph = New OptionsPanel()
        Me.grpGraph.Controls.Add(Me.goGraph)
        Me.goGraph.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Me.goGraph.BackColor = SystemColors.Control
        Me.goGraph.Location = New Point(16, 16)
        Me.goGraph.Name = "goGraph"
        Me.goGraph.RefreshInterval = 1440000
        Me.goGraph.TabIndex = 0
        Me.goGraph.MaxPoints = 60

        'オプションの読み込み
        Me.goGraph.MaxPoints = AppConfig.MaxPoints
        ' The AppConfig values replace the fixed 1440000 and 60 set above, and LoadOptions assigns
        ' them again together with view type and smoothing.
        Me.goGraph.RefreshInterval = AppConfig.RefreshInterval
        LoadOptions()

        'ライセンスが無効なら、OKボタンを無効にする
        If Not AppConfig.CheckLicense() Then
            ' With OK disabled, the save path in cmdOK_Click cannot be reached from that button,
            ' but the dialog can still be opened and browsed.
            Me.cmdOK.Enabled = False
        End If

        AddHandler Me.cmdFontExt.Click, AddressOf cmdFontExt_Click

    End Sub

#End Region

#Region " プライベート変数 "

    ''' <summary>
    ''' cmdOK_Click sets this on every validation or save failure; frmOption_Closing cancels one
    ''' close because of it and then clears it.
    ''' </summary>
    Private hasError As Boolean   'チェックが失敗した場合、フォームを閉じないようにする時、True

    'オプション設定ファイル名
    '　ファイルの作成先はアプリケーションフォルダ
    Private optionFileName As String = Path.Combine(AppConfig.AppDirectory, AppConfig.OptionFileName)

    'DBアクセスデフォルト値
    Private defaultUser As String = "postgres"
    Private defaultDatabase As String = "template1"
    Private defaultEncoding As String = "SJIS"

    'グラフフォント
    Private graphFont As Font

    'グラフスケールUI
    Private goGraph As OptionsPanel

#End Region

#Region " イベントハンドラ "

    ''' <summary>
    ''' 設定を保存し、終了する
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Holds the checked interval so the Finally block can still write it after value has been
        ' reused for MaxPoints.
        Dim interval As Integer
        Dim root As System.Xml.XmlElement
        'グラフの更新間隔の取得（整数値保障）
        Try
            ' RefreshInterval throws on non-numeric or out-of-range input, and the outer Catch
            ' reports that as an interval error.
            Dim value As Integer = Me.goGraph.RefreshInterval
            ' A value of 0 or less, e.g. 0, stops here before AppConfig or the file changes, and
            ' hasError keeps the dialog open.
            If (value <= 0) Then
                MessageBox.Show("グラフの更新間隔には0より大きい値を入力してください。", "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                MyClass.hasError = True
                Exit Sub
            Else
                interval = value
            End If

            'グラフのX軸スケールの取得（整数値保障）
            Try
                ' A conversion failure here, or any exception thrown while saving below, lands in
                ' the inner Catch. Only a conversion failure is reported as an X-axis scale error.
                value = Me.goGraph.MaxPoints
                ' The point count follows the same rule: with interval 5 and points 0, only the
                ' message appears and nothing is stored.
                If (value <= 0) Then
                    MessageBox.Show("グラフのX軸スケールには0より大きい値を入力してください。", "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    MyClass.hasError = True
                    Exit Sub
                End If

                'XmlDocumentクラスのオブジェクトの生成
                Dim doc As New System.Xml.XmlDocument
                ' AppConfig is updated before the file is written, so if the save fails the new
                ' values are already in use in memory while the file keeps the old ones.
                AppConfig.RefreshInterval = interval
                AppConfig.MaxPoints = value
                AppConfig.InitialPosition = Me.goGraph.ViewType
                AppConfig.SmoothingLevel = Me.goGraph.SmoothingLevel
                AppConfig.GridFont = graphFont

                '全てのOKの時、設定を保存する
                Try
                    'XMLファイルを読み込む
                    doc.Load(MyClass.optionFileName)
                    root = doc.DocumentElement
                    ' Clearing the root makes the elements appended in Finally replace the old
                    ' contents instead of piling up beside them.
                    root.RemoveAll()
                Catch ex As FileNotFoundException
                    'XMLファイルが無いので、メモリ上に作る
                    doc.LoadXml("<?xml version=""1.0""?><options></options>")
                    root = doc.DocumentElement
                Catch ex As Exception
                    ' An unreadable file is reported, then written afresh like a missing one.
                    AppConfig.ShowError(ex, "")
                    doc.LoadXml("<?xml version=""1.0""?><options></options>")
                    root = doc.DocumentElement
                Finally
                    ' Runs after a successful load and after either failure, appending the
                    ' elements to whichever root was obtained.
                    Dim element As System.Xml.XmlElement
                    'グラフの更新間隔を追加
                    element = doc.CreateElement("GraphInterval")
                    element.InnerText = interval
                    root.AppendChild(element)

                    'グラフのX軸スケールを追加
                    element = doc.CreateElement("GraphXCount")
                    element.InnerText = value
                    root.AppendChild(element)

                    'グラフの時系列/最新を追加
                    element = doc.CreateElement("GraphViewType")
                    element.InnerText = Me.goGraph.ViewType
                    root.AppendChild(element)

                    'アンチエイリアスオプション
                    element = doc.CreateElement("GraphAntiAlias")
                    ' AppConfig.SmoothingLevel was just set from the panel, so this writes the
                    ' panel's value.
                    element.InnerText = AppConfig.SmoothingLevel
                    root.AppendChild(element)

                    element = doc.CreateElement("FontName")
                    element.InnerText = graphFont.Name
                    root.AppendChild(element)

                    element = doc.CreateElement("FontSize")
                    ' Only the font name and size are stored, and style is not. Because
                    ' SizeInPoints is a Single, a size such as 10.5 keeps its fraction.
                    element.InnerText = graphFont.SizeInPoints
                    root.AppendChild(element)

                    'ファイルへ書き込み
                    doc.Save(MyClass.optionFileName)
                End Try

            Catch ex As Exception
                ' Every exception here is shown, so a save failure at doc.Save is reported without
                ' the X-axis message. Returning afterwards keeps the outer Catch from adding the
                ' interval message.
                AppConfig.ShowError(ex, "")
                If TypeOf ex Is FormatException Or TypeOf ex Is OverflowException Then
                    MessageBox.Show("グラフのX軸スケールには整数値を入力してください。", "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                MyClass.hasError = True
                Return
            End Try

        Catch ex As Exception
            MessageBox.Show("グラフの更新間隔には整数値を入力してください。", "入力エラー", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            MyClass.hasError = True
        End Try

    End Sub

    ''' <summary>
    ''' チェックエラーの場合、フォームを閉じないようにする
    ''' </summary>
    Private Sub frmOption_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' The flag is cleared after one cancellation, so a later close request is not blocked by
        ' an earlier failure.
        If (MyClass.hasError) Then
            e.Cancel = True
            MyClass.hasError = False
        End If
    End Sub

#End Region

#Region " プライベートメソッド "

    ''' <summary>
    ''' オプションロード
    ''' </summary>
    Private Sub LoadOptions()
        'グラフデフォルト値設定
        Me.goGraph.RefreshInterval = AppConfig.RefreshInterval
        Me.goGraph.MaxPoints = AppConfig.MaxPoints
        Me.goGraph.ViewType = AppConfig.InitialPosition
        Me.goGraph.SmoothingLevel = AppConfig.SmoothingLevel
        'フォントを設定
        MyClass.graphFont = AppConfig.GridFont

        With MyClass.graphFont
            ' A 9-point font appears as its name followed by ", 9pt"; cmdFontExt_Click builds the
            ' same format.
            Me.txtFont.Text = .Name & ", " & .SizeInPoints & "pt"
        End With

    End Sub

    ''' <summary>
    ''' 一覧のフォントを選ぶ
    ''' </summary>
    Private Sub cmdFontExt_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The dialog opens on the current font. If it is not confirmed with OK, graphFont and the
        ' text box stay as they were. A new choice reaches AppConfig.GridFont and the file only
        ' when cmdOK_Click succeeds.
        Me.dlgFont.Font = MyClass.graphFont
        If Me.dlgFont.ShowDialog() = DialogResult.OK Then
            MyClass.graphFont = Me.dlgFont.Font
            Me.txtFont.Text = MyClass.graphFont.Name & ", " & MyClass.graphFont.SizeInPoints & "pt"
        End If
    End Sub

    ''' <summary>
    ''' F1 で HelpRequested を起こす。Mono は F1 でヘルプのメッセージを送らない。
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        If keyData = Keys.F1 Then
            Me.OnHelpRequested(New HelpEventArgs(Control.MousePosition))
            ' Returning True marks F1 as handled, so the base class does not process the key
            ' again.
            Return True
        End If
        Return MyBase.ProcessCmdKey(msg, keyData)
    End Function

    ''' <summary>
    ''' ヘルプメニュー選択
    ''' </summary>
    Private Sub frmOption_HelpRequested(ByVal sender As Object, ByVal e As System.Windows.Forms.HelpEventArgs)
        '引数はヘルプのページ名
        AppConfig.ShowHelp(Me, "option.html")
    End Sub

#End Region

End Class
