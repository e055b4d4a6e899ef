Imports System.IO
Imports System.Security.Cryptography
Imports Npgsql

''' <summary>
''' アプリケーション全体の設定と共有データ。プログラムの開始点でもある。
''' </summary>
Friend Module AppConfig

    ''' <summary>
    ''' 表示する項目。開いているウィンドウはこの値の Equals で探し直す。
    ''' </summary>
    Friend Structure GraphRequest
        ''' <summary>
        ''' Being a structure, its Equals compares all six fields by value, so an open window
        ''' matches a request only when every field is equal.
        ''' </summary>
        Friend Category As String
        Friend Subject As String
        Friend Description As String
        Friend RecordId As Long
        Friend Filter As String
        Friend ObjectId As Long
    End Structure

#Region " 接続 "

    ''' <summary>データベース名ごとの接続。ログインした接続はログインしたデータベース名で入る。</summary>
    Friend Connections As New Dictionary(Of String, NpgsqlConnection)
    ''' <summary>データベース名を除いた接続文字列。ログイン画面が組み立てる。</summary>
    Friend BaseConnectionString As String = ""
    ''' <summary>ログインしたデータベース名</summary>
    Friend LoginDatabase As String = ""
    ''' <summary>サーバーのバージョン文字列</summary>
    Friend VersionText As String = ""
    ''' <summary>
    ''' This is also part of the hashed text in CheckLicense, so changing it makes existing license
    ''' files fail the check.
    ''' </summary>
    Friend Const ProviderLabel As String = "PostgreSQL"

    ''' <summary>
    ''' サーバーのメジャー.マイナー。例えば "15.18" は 15.18、"8.4.1" は 8.4。
    ''' </summary>
    Friend Function GetVersionNumber() As Double
        Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(VersionText, "^\d+(\.\d+)?")
        ' Text that does not start with a digit gives 0, so the version checks in the forms take
        ' their oldest-server branches.
        If Not m.Success Then Return 0
        ' The invariant culture reads the dot as the decimal separator whatever the user's locale
        ' is.
        Return Double.Parse(m.Value, System.Globalization.CultureInfo.InvariantCulture)
    End Function

#End Region

#Region " ライセンス "

    ''' <summary>
    ''' Only a successful CheckLicense fills this, with the first line of the license file;
    ''' otherwise it stays empty.
    ''' </summary>
    Friend UserName As String = ""
    Friend ReadOnly AppDirectory As String = AppDomain.CurrentDomain.BaseDirectory
    ''' <summary>
    ''' CheckLicense decodes these bytes as UTF-16 and places the result between AppDirectory and
    ''' ProviderCode to form the license file path.
    ''' </summary>
    Friend ReadOnly DataFileNameBytes As Byte() = {&H72, &H0, &H65, &H0, &H67, &H0, &H69, &H0, _
                                                   &H73, &H0, &H74, &H0, &H2E, &H0}
    Friend Const ProviderCode As String = "pgsql"
    ''' <summary>
    ''' Inserted between the user name and ProviderLabel before hashing, so whatever wrote the file
    ''' must use the same text in the same order.
    ''' </summary>
    Friend Const HashSalt As String = "-Qm7#vX2"
    ''' <summary>
    ''' A 24-byte key, and below it an 8-byte IV, for the TripleDES stream in CheckLicense; both
    ''' must match what wrote the file.
    ''' </summary>
    Friend ReadOnly CipherKey As Byte() = {&H3A, &H91, &H5C, &HE2, &H7, &HB8, &H44, &HD9, _
                                           &H6F, &H12, &HA3, &H58, &HC1, &H2E, &H9B, &H70, _
                                           &H85, &H4D, &HF6, &H1B, &H63, &HAE, &H39, &HC4}
    Friend ReadOnly CipherIv As Byte() = {&H5E, &H27, &HB3, &H90, &HD1, &H4A, &H6C, &HF8}

    ''' <summary>
    ''' RegistrationForm が書いたライセンスファイルを読み戻し、同じ計算で照合する。ファイルが無い、
    ''' または照合できなければ False。
    ''' </summary>
    Friend Function CheckLicense() As Boolean
        Try
            ' The path is plain concatenation, so the decoded name and ProviderCode are appended
            ' directly to the program directory.
            Dim sfile As String = AppDirectory + System.Text.Encoding.Unicode.GetString(DataFileNameBytes) + ProviderCode
            If Not File.Exists(sfile) Then Return False
            Dim lines As String()
            Dim des As New TripleDESCryptoServiceProvider()
            Using fs As New FileStream(sfile, FileMode.Open, FileAccess.Read), _
                  cs As New CryptoStream(fs, des.CreateEncryptor(CipherKey, CipherIv), CryptoStreamMode.Read), _
                  sr As New StreamReader(cs, System.Text.Encoding.Unicode)
                ' Splitting on Environment.NewLine means the file's line breaks must match the
                ' platform's; line one is the user name and line two its code.
                lines = sr.ReadToEnd().Split(New String() {Environment.NewLine}, StringSplitOptions.None)
            End Using
            If lines.Length < 2 OrElse lines(0) = "" Then Return False

            ' MD5 runs over the UTF-16 bytes of user name, salt and label, in that order.
            Dim hashValue As Byte() = New MD5CryptoServiceProvider().ComputeHash( _
                System.Text.Encoding.Unicode.GetBytes(lines(0) + HashSalt + ProviderLabel))
            Dim code As String = ""
            ' Each of the 16 hash bytes becomes uppercase hex with no padding: 0x0A gives "A" and
            ' 0xF3 gives "F3", so the code can be shorter than 32 characters.
            For Each b As Byte In hashValue
                code += System.Convert.ToString(b, 16).ToUpper
            Next
            If code <> lines(1) Then Return False
            UserName = lines(0)
            Return True
        Catch ex As Exception
            ' Any failure, such as a damaged file or a decryption error, is reported as no license
            ' instead of raising an exception.
            Return False
        End Try
    End Function

#End Region

#Region " 画面 "

    ''' <summary>
    ''' Main sets this before Application.Run, and GraphForm uses it as MdiParent, so it must be set
    ''' before any graph window is built.
    ''' </summary>
    Friend MainForm As MainForm
    ''' <summary>名前で引くアイコン(icon, settings, lock など)</summary>
    Friend ReadOnly Resources As New System.Resources.ResourceManager("App.Login.AppIcons", GetType(AppConfig).Assembly)
    ''' <summary>ツリーとツールバーのイメージ。DatabaseImage から BufferCacheImage(最後)がその位置。</summary>
    Friend ReadOnly IconList As ImageList = CreateIconList()
    ''' <summary>
    ''' These are indexes into IconList; CreateIconList sizes the list from BufferCacheImage, so a
    ''' new constant above it would point beyond the list.
    ''' </summary>
    Friend Const DatabaseImage As Integer = 2
    Friend Const CacheHitRatioImage As Integer = 3
    Friend Const BackendsImage As Integer = 4
    Friend Const PhysicalBlocksReadImage As Integer = 5
    Friend Const SessionActivityImage As Integer = 6
    Friend Const RefreshImage As Integer = 7
    Friend Const LockImage As Integer = 8
    Friend Const LogicalBlocksReadImage As Integer = 9
    Friend Const SettingsImage As Integer = 10
    Friend Const BgWriterImage As Integer = 11
    Friend Const BufferCacheImage As Integer = 12

    ''' <summary>SQL定義のリソース名</summary>
    Friend Const SqlFileName As String = "sqls.xml"
    ''' <summary>オプションダイアログが書くファイル</summary>
    Friend Const OptionFileName As String = "option.xml"

    Friend GridFont As New Font("MS UI Gothic", 9.0!)
    Friend SelectionColor As Color = Color.LightSteelBlue
    ''' <summary>
    ''' ColorTranslator.FromHtml parses these HTML colour strings; series n uses entry n Mod the
    ''' array length, so the eleventh series reuses the first colour.
    ''' </summary>
    Friend ChartColors As String() = {"#FF0000", "#0000FF", "#008000", "#FF8C00", "#800080", _
                                      "#008B8B", "#A52A2A", "#FF1493", "#808000", "#000080"}
    ''' <summary>グラフの更新間隔(ミリ秒)</summary>
    Friend RefreshInterval As Integer = 3000
    ''' <summary>グラフのX軸の点数</summary>
    Friend MaxPoints As Integer = 10
    ''' <summary>1 は位置線が固定のX軸を進む、0 はスクロールする</summary>
    Friend InitialPosition As Integer = 1
    ''' <summary>グラフの描画の SmoothingMode(AntiAlias はアンチエイリアス、None はなし)</summary>
    Friend SmoothingLevel As Integer = Drawing2D.SmoothingMode.AntiAlias

    Private Function CreateIconList() As ImageList
        Dim list As New ImageList
        ' Fills indexes 0 to BufferCacheImage with 13 blank 16x16 bitmaps, so every image constant
        ' above is a valid index.
        For i As Integer = 0 To BufferCacheImage
            list.Images.Add(New Bitmap(16, 16))
        Next
        Return list
    End Function

#End Region

#Region " 共通処理 "

    Friend Sub ShowError(ByVal ex As Exception, ByVal message As String)
        ' The message goes directly before ex.Message, so callers pass their own separator such as
        ' " : ", or an empty string.
        MessageBox.Show(message & ex.Message, "エラー", MessageBoxButtons.OK, MessageBoxIcon.Hand)
    End Sub

    ''' <summary>
    ''' プログラムと一緒に置かれた help フォルダのページを開く。
    ''' </summary>
    Friend Sub ShowHelp(ByVal owner As Control, ByVal pageName As String)
        Try
            ' Double quotes keep a path that contains spaces as one argument to xdg-open.
            Process.Start("xdg-open", """" & Path.Combine(AppDirectory, "help", pageName) & """")
        Catch ex As Exception
            ' A failure, such as xdg-open not being available, is shown with the page name as its
            ' prefix.
            ShowError(ex, pageName & " : ")
        End Try
    End Sub

    ''' <summary>CR LF、CR、LF のどれも画面の改行にする。</summary>
    Friend Function NormalizeNewlines(ByVal text As String) As String
        ' CRLF must become LF first; otherwise the CR step would turn each CRLF into two LFs.
        ' Example: "a\r\nb\rc" becomes "a\nb\nc" and then "a\r\nb\r\nc".
        Return text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Replace(vbLf, vbCrLf)
    End Function

#End Region

    ''' <summary>
    ''' ログイン画面を表示し、OK ならメイン画面を開く。キャンセルなら終了する。
    ''' </summary>
    Friend Sub Main()
        Dim login As New LoginForm
        ' MainForm is assigned before Run so graph windows created later find their MDI parent; on
        ' cancel the program ends without starting a message loop.
        If login.ShowDialog() = DialogResult.OK Then
            MainForm = New MainForm
            Application.Run(MainForm)
        End If
    End Sub

End Module
