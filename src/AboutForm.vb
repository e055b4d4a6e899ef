' Builds the about box: the constructor fills the title, version and product labels, asks the
' server for its version string over the login connection, then sizes the label, panel and form
' around that text. It then sets the license text and the registration button from
' AppConfig.CheckLicense. Everything runs in one Try, so a failure at any step shows the exception
' text and skips the steps after it. cmdRegist_Click opens RegistrationForm and, on OK, hides the
' button and appends AppConfig.UserName to the license label.
Imports Npgsql

Partial Class AboutForm

    Private pgSSResources As System.Resources.ResourceManager

    Friend Sub New()
        ' Created before InitializeComponent and kept in a field; its only use here is loading the
        ' logo image further down.
        Me.pgSSResources = New System.Resources.ResourceManager("StatusShower4PostgreSQL.frmAbout", System.Reflection.Assembly.GetExecutingAssembly())

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        Me.InitializeComponent()

        Try
            Dim licensed_to_byte() As Byte = {&H4C, &H0, &H69, &H0, &H63, &H0, &H65, &H0, _
                                              &H6E, &H0, &H73, &H0, &H65, &H0, &H64, &H0, _
                                              &H20, &H0, &H54, &H0, &H6F, &H0, &H20, &H0}

            Dim cmd As NpgsqlCommand
            Dim cnn As NpgsqlConnection
            ' The version query runs on the connection stored in Connections under LoginDatabase.
            cnn = AppConfig.Connections.Item(AppConfig.LoginDatabase)

            Dim SQLCommand As String = "select version();"


            cmd = New NpgsqlCommand(SQLCommand, cnn)

            Dim red As Integer = &H1D
            Dim green As Integer = &H4F
            Dim blue As Integer = &H77

            Me.Text = Me.ProductName + " for " + AppConfig.ProviderLabel + "について"

            Me.lblVersion.Text = "Version: " + System.Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString
            Me.lblDBName.Text = " for " + AppConfig.ProviderLabel

            Me.pnlSoftName.BackColor = Color.FromArgb(CByte(red), CByte(green), CByte(blue))
            Me.picLogo.BackColor = Color.FromArgb(CByte(red), CByte(green), CByte(blue))

            Me.picLogo.Image = CType(Me.pgSSResources.GetObject("picLogo.Image"), System.Drawing.Bitmap)

            ' Panel width is the label's right edge plus the logo's left offset, so the right
            ' margin matches the logo's left margin.
            Me.pnlSoftName.Width = Me.lblDBName.Left + Me.lblDBName.Width + Me.picLogo.Left


            Me.lblDB.Text = CStr(cmd.ExecuteScalar())
            ' The autosized width is captured before AutoSize is turned off, so the width fits the
            ' version text while the height can be set by hand below.
            Dim lblDBWidth As Integer = Me.lblDB.Width
            Me.lblDB.AutoSize = False
            Me.lblDB.Width = lblDBWidth

            Dim lf_bytes As Byte() = {&HA, &H0}
            Dim lf_str As String = System.Text.Encoding.Unicode.GetString(lf_bytes)


            ' Adds two thirds of the one-line height for each extra piece the text splits into at
            ' lf_str; for example, height 12 and three pieces give 12 + 12 * 2/3 * 2 = 28.
            Me.lblDB.Height = Me.lblDB.Height + (Me.lblDB.Height * (2 / 3) * (Me.lblDB.Text.Split(CChar(lf_str)).Length - 1))

            Me.pnlAbout.Top = Me.lblDB.Top + Me.lblDB.Height + 8

            Me.Height = Me.pnlAbout.Top + Me.pnlAbout.Height

            Dim client_size As System.Drawing.Size
            client_size.Height = Me.pnlAbout.Top + Me.pnlAbout.Height
            ' Width takes the wider of the measured label and the panel, plus 32; for example, 300
            ' and 250 give 332.
            client_size.Width = Math.Max(lblDBWidth, Me.pnlSoftName.Width) + 32


            Me.ClientSize = client_size

            Dim btn_ls_kg_byte() As Byte = {&HE9, &H30, &HA4, &H30, &HBB, &H30, &HF3, &H30, _
                                            &HB9, &H30, &H7B, &H76, &H32, &H93, &H28, &H0, _
                                            &H26, &H0, &H52, &H0, &H29, &H0}

            Me.cmdRegist.Text = System.Text.Encoding.Unicode.GetString(btn_ls_kg_byte)

            ' When licensed, the button is hidden and the user name is appended to the label;
            ' otherwise the label has the text alone and the button is shown.
            If AppConfig.CheckLicense() = True Then
                Me.cmdRegist.Visible = False
                Me.lblLicenseTo.Text = System.Text.Encoding.Unicode.GetString(licensed_to_byte) + AppConfig.UserName
            Else
                Me.lblLicenseTo.Text = System.Text.Encoding.Unicode.GetString(licensed_to_byte)
                Me.cmdRegist.Visible = True
            End If


        Catch ex As Exception
            MessageBox.Show(ex.ToString(), "エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Private Sub cmdRegist_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim frmRegist As New RegistrationForm

        If frmRegist.ShowDialog() = DialogResult.OK Then
            Me.cmdRegist.Visible = False
            Me.lblLicenseTo.Text = Me.lblLicenseTo.Text + " " + AppConfig.UserName
        End If
    End Sub
End Class
