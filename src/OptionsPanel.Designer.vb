Partial Class OptionsPanel
    Inherits System.Windows.Forms.UserControl


    Private spin_edit_timeout As System.Windows.Forms.TextBox
    Private track_bar_interval As System.Windows.Forms.TextBox
    Private radio_button_psql_result_display_type_doesnt_side_by_side As System.Windows.Forms.RadioButton
    Private label2_ As System.Windows.Forms.Label
    Private label1_ As System.Windows.Forms.Label
    Private label3_ As System.Windows.Forms.Label
    Private chkPreserveCaseInPSQL As System.Windows.Forms.CheckBox
    Private panel1_ As System.Windows.Forms.Panel
    Private radio_button_psql_result_display_type_is_side_by_side As System.Windows.Forms.RadioButton

    Private Sub InitializeComponent()
        Me.label1_ = New System.Windows.Forms.Label
        Me.track_bar_interval = New System.Windows.Forms.TextBox
        Me.label2_ = New System.Windows.Forms.Label
        Me.spin_edit_timeout = New System.Windows.Forms.TextBox
        Me.label3_ = New System.Windows.Forms.Label
        Me.panel1_ = New System.Windows.Forms.Panel
        Me.radio_button_psql_result_display_type_doesnt_side_by_side = New System.Windows.Forms.RadioButton
        Me.radio_button_psql_result_display_type_is_side_by_side = New System.Windows.Forms.RadioButton
        Me.chkPreserveCaseInPSQL = New System.Windows.Forms.CheckBox
        Me.panel1_.SuspendLayout()
        Me.SuspendLayout()
        '
        'label1_
        '
        Me.label1_.Location = New System.Drawing.Point(0, 2)
        Me.label1_.Name = "label1_"
        Me.label1_.Size = New System.Drawing.Size(112, 16)
        Me.label1_.Text = "更新間隔(秒)"
        '
        'track_bar_interval
        '
        Me.track_bar_interval.Location = New System.Drawing.Point(120, 0)
        Me.track_bar_interval.Name = "track_bar_interval"
        Me.track_bar_interval.Size = New System.Drawing.Size(64, 19)
        Me.track_bar_interval.TabIndex = 1
        '
        'label2_
        '
        Me.label2_.Location = New System.Drawing.Point(0, 26)
        Me.label2_.Name = "label2_"
        Me.label2_.Size = New System.Drawing.Size(112, 16)
        Me.label2_.Text = "X軸の点数"
        '
        'spin_edit_timeout
        '
        Me.spin_edit_timeout.Location = New System.Drawing.Point(120, 24)
        Me.spin_edit_timeout.Name = "spin_edit_timeout"
        Me.spin_edit_timeout.Size = New System.Drawing.Size(64, 19)
        Me.spin_edit_timeout.TabIndex = 2
        '
        'label3_
        '
        Me.label3_.Location = New System.Drawing.Point(0, 50)
        Me.label3_.Name = "label3_"
        Me.label3_.Size = New System.Drawing.Size(112, 16)
        Me.label3_.Text = "表示方法"
        '
        'radio_button_psql_result_display_type_doesnt_side_by_side
        '
        Me.radio_button_psql_result_display_type_doesnt_side_by_side.Location = New System.Drawing.Point(0, 0)
        Me.radio_button_psql_result_display_type_doesnt_side_by_side.Name = "radio_button_psql_result_display_type_doesnt_side_by_side"
        Me.radio_button_psql_result_display_type_doesnt_side_by_side.Size = New System.Drawing.Size(72, 20)
        Me.radio_button_psql_result_display_type_doesnt_side_by_side.TabIndex = 3
        Me.radio_button_psql_result_display_type_doesnt_side_by_side.Text = "時系列"
        '
        'radio_button_psql_result_display_type_is_side_by_side
        '
        Me.radio_button_psql_result_display_type_is_side_by_side.Location = New System.Drawing.Point(80, 0)
        Me.radio_button_psql_result_display_type_is_side_by_side.Name = "radio_button_psql_result_display_type_is_side_by_side"
        Me.radio_button_psql_result_display_type_is_side_by_side.Size = New System.Drawing.Size(72, 20)
        Me.radio_button_psql_result_display_type_is_side_by_side.TabIndex = 4
        Me.radio_button_psql_result_display_type_is_side_by_side.Text = "最新"
        '
        'panel1_
        '
        Me.panel1_.Controls.Add(Me.radio_button_psql_result_display_type_doesnt_side_by_side)
        Me.panel1_.Controls.Add(Me.radio_button_psql_result_display_type_is_side_by_side)
        Me.panel1_.Location = New System.Drawing.Point(120, 48)
        Me.panel1_.Name = "panel1_"
        Me.panel1_.Size = New System.Drawing.Size(160, 20)
        '
        'chkPreserveCaseInPSQL
        '
        Me.chkPreserveCaseInPSQL.Location = New System.Drawing.Point(0, 72)
        Me.chkPreserveCaseInPSQL.Name = "chkPreserveCaseInPSQL"
        Me.chkPreserveCaseInPSQL.Size = New System.Drawing.Size(184, 20)
        Me.chkPreserveCaseInPSQL.TabIndex = 5
        Me.chkPreserveCaseInPSQL.Text = "アンチエイリアス"
        '
        'OptionsPanel
        '
        Me.Controls.Add(Me.label1_)
        Me.Controls.Add(Me.track_bar_interval)
        Me.Controls.Add(Me.label2_)
        Me.Controls.Add(Me.spin_edit_timeout)
        Me.Controls.Add(Me.label3_)
        Me.Controls.Add(Me.panel1_)
        Me.Controls.Add(Me.chkPreserveCaseInPSQL)
        Me.Name = "OptionsPanel"
        Me.Size = New System.Drawing.Size(288, 92)
        Me.panel1_.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
