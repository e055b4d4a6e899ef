Partial Class OptionsPanel
    Inherits System.Windows.Forms.UserControl


    Private txtMaxPoints As System.Windows.Forms.TextBox
    Private txtInterval As System.Windows.Forms.TextBox
    Private rdoTimeSeries As System.Windows.Forms.RadioButton
    Private lblMaxPoints As System.Windows.Forms.Label
    Private lblInterval As System.Windows.Forms.Label
    Private lblViewType As System.Windows.Forms.Label
    Private chkAntiAlias As System.Windows.Forms.CheckBox
    Private pnlViewType As System.Windows.Forms.Panel
    Private rdoLatest As System.Windows.Forms.RadioButton

    Private Sub InitializeComponent()
        Me.lblInterval = New System.Windows.Forms.Label
        Me.txtInterval = New System.Windows.Forms.TextBox
        Me.lblMaxPoints = New System.Windows.Forms.Label
        Me.txtMaxPoints = New System.Windows.Forms.TextBox
        Me.lblViewType = New System.Windows.Forms.Label
        Me.pnlViewType = New System.Windows.Forms.Panel
        Me.rdoTimeSeries = New System.Windows.Forms.RadioButton
        Me.rdoLatest = New System.Windows.Forms.RadioButton
        Me.chkAntiAlias = New System.Windows.Forms.CheckBox
        Me.pnlViewType.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblInterval
        '
        Me.lblInterval.Location = New System.Drawing.Point(0, 2)
        Me.lblInterval.Name = "lblInterval"
        Me.lblInterval.Size = New System.Drawing.Size(112, 16)
        Me.lblInterval.Text = "更新間隔(秒)"
        '
        'txtInterval
        '
        Me.txtInterval.Location = New System.Drawing.Point(120, 0)
        Me.txtInterval.Name = "txtInterval"
        Me.txtInterval.Size = New System.Drawing.Size(64, 19)
        Me.txtInterval.TabIndex = 1
        '
        'lblMaxPoints
        '
        Me.lblMaxPoints.Location = New System.Drawing.Point(0, 26)
        Me.lblMaxPoints.Name = "lblMaxPoints"
        Me.lblMaxPoints.Size = New System.Drawing.Size(112, 16)
        Me.lblMaxPoints.Text = "X軸の点数"
        '
        'txtMaxPoints
        '
        Me.txtMaxPoints.Location = New System.Drawing.Point(120, 24)
        Me.txtMaxPoints.Name = "txtMaxPoints"
        Me.txtMaxPoints.Size = New System.Drawing.Size(64, 19)
        Me.txtMaxPoints.TabIndex = 2
        '
        'lblViewType
        '
        Me.lblViewType.Location = New System.Drawing.Point(0, 50)
        Me.lblViewType.Name = "lblViewType"
        Me.lblViewType.Size = New System.Drawing.Size(112, 16)
        Me.lblViewType.Text = "表示方法"
        '
        'rdoTimeSeries
        '
        Me.rdoTimeSeries.Location = New System.Drawing.Point(0, 0)
        Me.rdoTimeSeries.Name = "rdoTimeSeries"
        Me.rdoTimeSeries.Size = New System.Drawing.Size(72, 20)
        Me.rdoTimeSeries.TabIndex = 3
        Me.rdoTimeSeries.Text = "時系列"
        '
        'rdoLatest
        '
        Me.rdoLatest.Location = New System.Drawing.Point(80, 0)
        Me.rdoLatest.Name = "rdoLatest"
        Me.rdoLatest.Size = New System.Drawing.Size(72, 20)
        Me.rdoLatest.TabIndex = 4
        Me.rdoLatest.Text = "最新"
        '
        'pnlViewType
        '
        Me.pnlViewType.Controls.Add(Me.rdoTimeSeries)
        Me.pnlViewType.Controls.Add(Me.rdoLatest)
        Me.pnlViewType.Location = New System.Drawing.Point(120, 48)
        Me.pnlViewType.Name = "pnlViewType"
        Me.pnlViewType.Size = New System.Drawing.Size(160, 20)
        '
        'chkAntiAlias
        '
        Me.chkAntiAlias.Location = New System.Drawing.Point(0, 72)
        Me.chkAntiAlias.Name = "chkAntiAlias"
        Me.chkAntiAlias.Size = New System.Drawing.Size(184, 20)
        Me.chkAntiAlias.TabIndex = 5
        Me.chkAntiAlias.Text = "アンチエイリアス"
        '
        'OptionsPanel
        '
        Me.Controls.Add(Me.lblInterval)
        Me.Controls.Add(Me.txtInterval)
        Me.Controls.Add(Me.lblMaxPoints)
        Me.Controls.Add(Me.txtMaxPoints)
        Me.Controls.Add(Me.lblViewType)
        Me.Controls.Add(Me.pnlViewType)
        Me.Controls.Add(Me.chkAntiAlias)
        Me.Name = "OptionsPanel"
        Me.Size = New System.Drawing.Size(288, 92)
        Me.pnlViewType.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
