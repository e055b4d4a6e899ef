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

End Class
