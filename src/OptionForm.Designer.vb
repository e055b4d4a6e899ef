Partial Friend Class OptionForm
    Inherits System.Windows.Forms.Form

    Private cmdOK As System.Windows.Forms.Button
    Private grpList As System.Windows.Forms.GroupBox
    Private cmdCancel As System.Windows.Forms.Button
    Private txtFont As System.Windows.Forms.TextBox
    Private cmdFontExt As System.Windows.Forms.Button
    Private lblFont As System.Windows.Forms.Label
    Private dlgFont As System.Windows.Forms.FontDialog
    Private grpGraph As System.Windows.Forms.GroupBox

    ' メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    ' Windows フォーム デザイナを使用して変更できます。
    ' コード エディタを使って変更しないでください。
    Private Sub InitializeComponent()
        Me.grpGraph = New System.Windows.Forms.GroupBox
        Me.dlgFont = New System.Windows.Forms.FontDialog
        Me.lblFont = New System.Windows.Forms.Label
        Me.cmdFontExt = New System.Windows.Forms.Button
        Me.txtFont = New System.Windows.Forms.TextBox
        Me.cmdCancel = New System.Windows.Forms.Button
        Me.grpList = New System.Windows.Forms.GroupBox
        Me.cmdOK = New System.Windows.Forms.Button
        Me.grpList.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpGraph
        '
        Me.grpGraph.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpGraph.Location = New System.Drawing.Point(16, 8)
        Me.grpGraph.Name = "grpGraph"
        Me.grpGraph.Size = New System.Drawing.Size(314, 112)
        Me.grpGraph.TabIndex = 5
        Me.grpGraph.TabStop = False
        Me.grpGraph.Text = "グラフ"
        '
        'dlgFont
        '
        Me.dlgFont.AllowScriptChange = False
        Me.dlgFont.AllowVerticalFonts = False
        Me.dlgFont.ShowEffects = False
        '
        'lblFont
        '
        Me.lblFont.Location = New System.Drawing.Point(16, 16)
        Me.lblFont.Name = "lblFont"
        Me.lblFont.Size = New System.Drawing.Size(96, 16)
        Me.lblFont.TabIndex = 1
        Me.lblFont.Text = "フォント(&F)"
        Me.lblFont.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmdFontExt
        '
        Me.cmdFontExt.Font = New System.Drawing.Font("MS UI Gothic", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.cmdFontExt.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdFontExt.Location = New System.Drawing.Point(280, 16)
        Me.cmdFontExt.Name = "cmdFontExt"
        Me.cmdFontExt.Size = New System.Drawing.Size(19, 19)
        Me.cmdFontExt.TabIndex = 3
        Me.cmdFontExt.Text = "..."
        '
        'txtFont
        '
        Me.txtFont.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.txtFont.Location = New System.Drawing.Point(120, 16)
        Me.txtFont.Name = "txtFont"
        Me.txtFont.ReadOnly = True
        Me.txtFont.Size = New System.Drawing.Size(160, 19)
        Me.txtFont.TabIndex = 4
        Me.txtFont.TabStop = False
        Me.txtFont.Text = "MS UI Gothic, 9pt"
        '
        'cmdCancel
        '
        Me.cmdCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdCancel.Location = New System.Drawing.Point(248, 184)
        Me.cmdCancel.Name = "cmdCancel"
        Me.cmdCancel.TabIndex = 999
        Me.cmdCancel.Text = "&Cancel"
        '
        'grpList
        '
        Me.grpList.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpList.Controls.Add(Me.txtFont)
        Me.grpList.Controls.Add(Me.cmdFontExt)
        Me.grpList.Controls.Add(Me.lblFont)
        Me.grpList.Location = New System.Drawing.Point(16, 128)
        Me.grpList.Name = "grpList"
        Me.grpList.Size = New System.Drawing.Size(314, 48)
        Me.grpList.TabIndex = 8
        Me.grpList.TabStop = False
        Me.grpList.Text = "リスト"
        '
        'cmdOK
        '
        Me.cmdOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.cmdOK.Location = New System.Drawing.Point(168, 184)
        Me.cmdOK.Name = "cmdOK"
        Me.cmdOK.TabIndex = 998
        Me.cmdOK.Text = "&OK"
        AddHandler Me.cmdOK.Click, AddressOf cmdOK_Click
        '
        'frmOption
        '
        Me.AcceptButton = Me.cmdOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(346, 215)
        Me.Controls.Add(Me.grpList)
        Me.Controls.Add(Me.cmdCancel)
        Me.Controls.Add(Me.cmdOK)
        Me.Controls.Add(Me.grpGraph)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmOption"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "オプション"
        AddHandler Me.Closing, AddressOf frmOption_Closing
        AddHandler Me.HelpRequested, AddressOf frmOption_HelpRequested
        Me.grpList.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
