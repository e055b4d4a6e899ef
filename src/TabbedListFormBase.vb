Partial MustInherit Class TabbedListFormBase
	Inherits ListFormBase
	Protected _tabControl As System.Windows.Forms.TabControl
	Private splSql As System.Windows.Forms.Splitter
	Friend Sub New(ByVal sett As AppConfig.GraphRequest)
		MyBase.New(sett)

		' This runs after the base constructor has loaded the list, so subclasses can add tab
		' pages only after this point.
		Me.InitializeTabs()
		'SQLの設定
		Me._tabControl.Size = New System.Drawing.Size(292, Me.Size.Height * 0.25)
	End Sub

	''' <summary>
	''' The tab control is docked below the grid, with the splitter splSql between them.
	''' </summary>
	Private Sub InitializeTabs()
		Me._tabControl = New System.Windows.Forms.TabControl
		Me._tabControl.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.splSql = New System.Windows.Forms.Splitter
		Me.splSql.Dock = System.Windows.Forms.DockStyle.Bottom
		Me.Controls.Add(Me.splSql)
		Me.Controls.Add(Me._tabControl)
		' The filling grid is docked last, into the space the others leave.
		Me._grid.BringToFront()
	End Sub

End Class

''' <summary>
''' A page holding a read-only, docked, multiline text box for SQL text.
''' </summary>
Class SqlTextTabPage
	Inherits TabPage
	Friend _sqlTextBox As TextBox

	Friend Sub New(ByVal name As String)
		MyBase.New(name)
		Me._sqlTextBox = New TextBox
		Me._sqlTextBox.Multiline = True
		Me._sqlTextBox.ReadOnly = True
		Me._sqlTextBox.Dock = DockStyle.Fill
		Me._sqlTextBox.ScrollBars = ScrollBars.Vertical
		Me.Controls.Add(Me._sqlTextBox)
	End Sub
End Class
