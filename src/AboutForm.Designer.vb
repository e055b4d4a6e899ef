Partial Class AboutForm
    Inherits System.Windows.Forms.Form
    Private label4 As System.Windows.Forms.Label
    Private label2 As System.Windows.Forms.Label
    Private lblVersion As System.Windows.Forms.Label
    Private lblDB As System.Windows.Forms.Label
    Private lblDBName As System.Windows.Forms.Label
    Private pnlSoftName As System.Windows.Forms.Panel
    Private label1 As System.Windows.Forms.Label
    Private label3 As System.Windows.Forms.Label
    Private cmdRegist As System.Windows.Forms.Button
    Private lblLicenseTo As System.Windows.Forms.Label
    Private picLogo As System.Windows.Forms.PictureBox
    Private lblCopyright As System.Windows.Forms.Label
    Private lblDatabase As System.Windows.Forms.Label
    Private cmdOK As System.Windows.Forms.Button
    Private pnlAbout As System.Windows.Forms.Panel

#Region "Windows フォーム デザイナ サポートに必要なメソッドです。"

    Private Sub InitializeComponent()
        Me.pnlAbout = New System.Windows.Forms.Panel
        Me.cmdOK = New System.Windows.Forms.Button
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.cmdRegist = New System.Windows.Forms.Button
        Me.lblLicenseTo = New System.Windows.Forms.Label
        Me.label4 = New System.Windows.Forms.Label
        Me.lblDatabase = New System.Windows.Forms.Label
        Me.picLogo = New System.Windows.Forms.PictureBox
        Me.label1 = New System.Windows.Forms.Label
        Me.lblDBName = New System.Windows.Forms.Label
        Me.pnlSoftName = New System.Windows.Forms.Panel
        Me.lblDB = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.label2 = New System.Windows.Forms.Label
        Me.label3 = New System.Windows.Forms.Label
        Me.pnlAbout.SuspendLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSoftName.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlAbout
        '
        Me.pnlAbout.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlAbout.Controls.Add(Me.cmdOK)
        Me.pnlAbout.Controls.Add(Me.lblCopyright)
        Me.pnlAbout.Controls.Add(Me.cmdRegist)
        Me.pnlAbout.Controls.Add(Me.lblLicenseTo)
        Me.pnlAbout.Controls.Add(Me.label4)
        Me.pnlAbout.Location = New System.Drawing.Point(16, 144)
        Me.pnlAbout.Name = "pnlAbout"
        Me.pnlAbout.Size = New System.Drawing.Size(376, 64)
        Me.pnlAbout.TabIndex = 9
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdOK.Location = New System.Drawing.Point(296, 32)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.Size = New System.Drawing.Size(75, 23)
        Me.cmdOK.TabIndex = 19
        Me.cmdOK.TabStop = False
        Me.cmdOK.Text = "OK"
        '
        'lblCopyright
        '
        Me.lblCopyright.AutoSize = True
        Me.lblCopyright.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblCopyright.Location = New System.Drawing.Point(0, 40)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(176, 12)
        Me.lblCopyright.TabIndex = 18
        Me.lblCopyright.Text = "Copyright (c) 2005-2008 Example Author"
        '
        'cmdRegist
        '
        Me.cmdRegist.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cmdRegist.Location = New System.Drawing.Point(72, 0)
        Me.cmdRegist.Name = "cmdRegist"
        Me.cmdRegist.Size = New System.Drawing.Size(112, 24)
        Me.cmdRegist.TabIndex = 17
        Me.cmdRegist.TabStop = False
        AddHandler Me.cmdRegist.Click, AddressOf Me.cmdRegist_Click
        '
        'lblLicenseTo
        '
        Me.lblLicenseTo.AutoSize = True
        Me.lblLicenseTo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblLicenseTo.Location = New System.Drawing.Point(0, 8)
        Me.lblLicenseTo.Name = "lblLicenseTo"
        Me.lblLicenseTo.Size = New System.Drawing.Size(18, 12)
        Me.lblLicenseTo.TabIndex = 16
        Me.lblLicenseTo.Text = "LT"
        Me.lblLicenseTo.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'label4
        '
        Me.label4.AutoSize = True
        Me.label4.Dock = System.Windows.Forms.DockStyle.Top
        Me.label4.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.label4.Location = New System.Drawing.Point(0, 0)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(0, 12)
        Me.label4.TabIndex = 6
        '
        'lblDatabase
        '
        Me.lblDatabase.AutoSize = True
        Me.lblDatabase.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.lblDatabase.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDatabase.Location = New System.Drawing.Point(16, 96)
        Me.lblDatabase.Name = "lblDatabase"
        Me.lblDatabase.Size = New System.Drawing.Size(61, 12)
        Me.lblDatabase.TabIndex = 17
        Me.lblDatabase.Text = "Database"
        '
        'picLogo
        '
        Me.picLogo.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.picLogo.Location = New System.Drawing.Point(8, 16)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.Size = New System.Drawing.Size(232, 16)
        Me.picLogo.TabIndex = 5
        Me.picLogo.TabStop = False
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.label1.Location = New System.Drawing.Point(16, 144)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(0, 12)
        Me.label1.TabIndex = 7
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblDBName
        '
        Me.lblDBName.AutoSize = True
        Me.lblDBName.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.lblDBName.ForeColor = System.Drawing.Color.White
        Me.lblDBName.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDBName.Location = New System.Drawing.Point(248, 16)
        Me.lblDBName.Name = "lblDBName"
        Me.lblDBName.Size = New System.Drawing.Size(22, 12)
        Me.lblDBName.TabIndex = 4
        Me.lblDBName.Text = "for"
        Me.lblDBName.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'pnlSoftName
        '
        Me.pnlSoftName.BackColor = System.Drawing.Color.DimGray
        Me.pnlSoftName.Controls.Add(Me.picLogo)
        Me.pnlSoftName.Controls.Add(Me.lblDBName)
        Me.pnlSoftName.Location = New System.Drawing.Point(16, 16)
        Me.pnlSoftName.Name = "pnlSoftName"
        Me.pnlSoftName.Size = New System.Drawing.Size(376, 48)
        Me.pnlSoftName.TabIndex = 3
        '
        'lblDB
        '
        Me.lblDB.AutoSize = True
        Me.lblDB.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblDB.Location = New System.Drawing.Point(16, 112)
        Me.lblDB.Name = "lblDB"
        Me.lblDB.Size = New System.Drawing.Size(82, 12)
        Me.lblDB.TabIndex = 18
        Me.lblDB.Text = "DB Information"
        '
        'lblVersion
        '
        Me.lblVersion.AutoSize = True
        Me.lblVersion.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblVersion.Location = New System.Drawing.Point(16, 72)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(46, 12)
        Me.lblVersion.TabIndex = 4
        Me.lblVersion.Text = "Version:"
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Dock = System.Windows.Forms.DockStyle.Top
        Me.label2.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.label2.Location = New System.Drawing.Point(0, 12)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(0, 12)
        Me.label2.TabIndex = 11
        '
        'label3
        '
        Me.label3.AutoSize = True
        Me.label3.Dock = System.Windows.Forms.DockStyle.Top
        Me.label3.Font = New System.Drawing.Font("MS UI Gothic", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.World)
        Me.label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.label3.Location = New System.Drawing.Point(0, 0)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(0, 12)
        Me.label3.TabIndex = 10
        '
        'frmAbout
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.CancelButton = Me.cmdOK
        Me.ClientSize = New System.Drawing.Size(408, 207)
        Me.Controls.Add(Me.lblDB)
        Me.Controls.Add(Me.lblDatabase)
        Me.Controls.Add(Me.pnlAbout)
        Me.Controls.Add(Me.lblVersion)
        Me.Controls.Add(Me.pnlSoftName)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.label3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAbout"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "About"
        Me.pnlAbout.ResumeLayout(False)
        Me.pnlAbout.PerformLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSoftName.ResumeLayout(False)
        Me.pnlSoftName.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
