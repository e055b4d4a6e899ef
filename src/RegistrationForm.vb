Option Explicit On
Imports System.Text.Encoding

''' <summary>
''' Shows a dialog that checks an entered code against a value derived from an entered name. On a
''' match, it writes the name and code to a file through a CryptoStream and sets values in
''' AppConfig. The button handler and the Closing handler share the cancelClose flag. The handler
''' sets the flag and calls Close, and frmr_Closing then cancels that close and clears the flag, so
''' the dialog stays open after a bad or failed entry.
''' </summary>
Friend Class RegistrationForm

    Friend Sub New()
        MyBase.New()
        InitializeComponent()

        ' The captions are built at run time by decoding UTF-16 byte arrays.
        Text = Unicode.GetString(New Byte() {&HE9, &H30, &HA4, &H30, _
            &HBB, &H30, &HF3, &H30, &HB9, &H30, &H7B, &H76, &H32, &H93})
        lblName.Text = Unicode.GetString(New Byte() {&H7B, &H76, &H32, &H93, &H5, &H80, &HD, &H54})

        lblCode.Text = Unicode.GetString(New Byte() {&HE9, &H30, &HA4, &H30, _
            &HBB, &H30, &HF3, &H30, &HB9, &H30, &HB3, &H30, &HFC, &H30, _
            &HC9, &H30})
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim ts As System.Security.Cryptography.CryptoStream
        Dim ao As System.IO.FileStream

        Try
            ' The path is joined with no separator added, so AppDirectory must already end with
            ' one.
            Dim sfile As String = AppConfig.AppDirectory + Unicode.GetString(AppConfig.DataFileNameBytes) + AppConfig.ProviderCode

            Dim bl As Byte() = New Byte() {&HE9, &H30, &HA4, &H30, _
                &HBB, &H30, &HF3, &H30, &HB9, &H30, &HB3, &H30, &HFC, &H30, _
                &HC9, &H30, &H4C, &H30, &H63, &H6B, &H57, &H30, &H4F, &H30, _
                &H42, &H30, &H8A, &H30, &H7E, &H30, &H5B, &H30, &H93, &H30, _
                &H2, &H30}
            Dim bk As String
            bk = Unicode.GetString(bl)

            bl = New Byte() {&HE9, &H30, &HA4, &H30, _
                &HBB, &H30, &HF3, &H30, &HB9, &H30, &H7B, &H76, &H32, &H93}
            Dim bo As String
            bo = Unicode.GetString(bl)

            bl = New Byte() {&H7B, &H76, &H32, &H93, &H5, &H80, &HD, &H54, &H4C, &H30, _
                &H65, &H51, &H9B, &H52, &H55, &H30, &H8C, &H30, &H66, &H30, _
                &H44, &H30, &H7E, &H30, &H5B, &H30, &H93, &H30, &H2, &H30}
            Dim bq As String
            bq = Unicode.GetString(bl)

            'ユーザID、シリアルKEY
            Dim srn As String = txtName.Text.Trim
            ' An empty or all-blank name stops here, before any hashing or file work.
            If srn = "" Then
                MessageBox.Show(bq, bo, _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cancelClose = True
                Exit Sub
            End If

            'ユーザIDが入力されている場合:

            Dim stexti As String = srn + AppConfig.HashSalt + AppConfig.ProviderLabel
            ' The expected code is the MD5 of the trimmed name, HashSalt and ProviderLabel, taken
            ' as UTF-16 bytes.
            Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider
            Dim hashValue As Byte() = md5.ComputeHash _
                (System.Text.Encoding.Unicode.GetBytes(stexti))
            Dim stexto As String = ""
            Dim i As Integer
            ' Each byte becomes hex with no zero padding, so bytes 0x0A and 0xFF give "AFF".
            For i = 0 To hashValue.Length - 1
                stexto += System.Convert.ToString(hashValue(i), 16).ToUpper
            Next i
            ' The trimmed input must match exactly, so lowercase hex is rejected.
            If stexto = txtCode.Text.Trim Then
                ' The file content is the name and the code on their own lines, followed by five
                ' more newlines.
                Dim ds As String = srn + Environment.NewLine + stexto + Environment.NewLine + Environment.NewLine + Environment.NewLine + Environment.NewLine + Environment.NewLine

                'コピー先ファイルを開く
                ao = New System.IO.FileStream( _
                    sfile.ToString(), System.IO.FileMode.Create, System.IO.FileAccess.Write)

                'CryptoStreamを作成する
                Dim key As New System.Security.Cryptography.DESCryptoServiceProvider()
                Dim des As New System.Security.Cryptography.TripleDESCryptoServiceProvider()
                ' The file stream is wrapped in a CryptoStream whose transform uses CipherKey and
                ' CipherIv from AppConfig.
                ts = New System.Security.Cryptography.CryptoStream(ao, des.CreateDecryptor(AppConfig.CipherKey, AppConfig.CipherIv), System.Security.Cryptography.CryptoStreamMode.Write)

                ts.Write(System.Text.Encoding.Unicode.GetBytes(ds), 0, System.Text.Encoding.Unicode.GetBytes(ds).Length)
                AppConfig.UserName = srn
                ' These values are set only after the data has been written.
                AppConfig.MaxPoints = 60
                AppConfig.RefreshInterval = CInt(2000)
                cancelClose = False
                ' With cancelClose False, the close this triggers is not cancelled.
                DialogResult = DialogResult.OK
            Else
                MessageBox.Show(bk, bo, _
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cancelClose = True
            End If

            Exit Sub
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), "エラー", _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            cancelClose = True
            Exit Sub
        Finally
            ' A failed try closes too, so that frmr_Closing keeps the dialog open.
            If cancelClose Then Close()
            'CryptoStreamが閉じられるときに
            'FileStreamも一緒に閉じられる
            Try
                ' Closing the stream flushes its final block, and any exception here is ignored,
                ' including when ts was never assigned.
                ts.Close()
            Catch ex2 As Exception

            Finally
                Try
                    ao.Close()
                Catch ex3 As Exception

                End Try
            End Try

        End Try

    End Sub

    '================================================
    Private cancelClose As Boolean

    Private Sub frmr_Closing(ByVal sender As Object, _
        ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        ' A close requested after a rejected entry is cancelled once.
        e.Cancel = cancelClose
        ' The flag is reset, so the next close request from the user goes through.
        cancelClose = False

    End Sub
    '================================================
End Class
