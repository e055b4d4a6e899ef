''' <summary>
''' Base for list windows that run one query and show its rows in a read-only grid under a toolbar
''' with a refresh button. The constructor builds the controls and opens the reader from the
''' /sqls/list/category/subject/ path. It then has the subclass create columns and styles in
''' DefineColumns and fills the table through AddSeriesRow, once per reader row. Only after that
''' does it bind the grid to a view of the table. Refresh runs the command again, refills the rows,
''' and calls the overridable RefreshDetails hook.
''' </summary>
MustInherit Class ListFormBase
	Inherits MonitorFormBase
	Private tbForm As System.Windows.Forms.ToolBar
	Private tbRefresh As System.Windows.Forms.ToolBarButton
	Protected _grid As System.Windows.Forms.DataGrid
	Protected _resultTable As New System.Data.DataTable("result")
	Protected _resultView As New System.Data.DataView(Me._resultTable)
	Protected _gridTableStyle As New System.Windows.Forms.DataGridTableStyle

	Friend Sub New(ByVal sett As AppConfig.GraphRequest)
		MyBase.New(sett)

		Me.InitializeControls()
		Try
			Me._grid.Font = AppConfig.GridFont
			Me._grid.HeaderFont = AppConfig.GridFont
			Me.tbForm.ImageList = AppConfig.IconList
			Me.tbRefresh.ImageIndex = AppConfig.RefreshImage

			Me.MdiParent = AppConfig.MainForm
			'リストのXMLのパスを求める。
			Dim itemPath As String = "/sqls/list/" + Me.Target.Category + "/" + Me.Target.Subject + "/"
			Me.OpenReader(itemPath)

			'リスト取得
			Me._gridTableStyle.RowHeadersVisible = False
			' This must equal the DataTable name "result" so the grid applies this style and its
			' column styles to the bound view.
			Me._gridTableStyle.MappingName = "result"
			Me._gridTableStyle.SelectionBackColor = AppConfig.SelectionColor
			Me._gridTableStyle.SelectionForeColor = Color.Black
			Me.LoadList()
			' Bound after the rows are in: under Mono a grid that is bound while rows are added
			' before it is shown scrolls its first row out of sight.
			Me._grid.DataSource = Me._resultView

			' Without a license the refresh button is disabled, so the list keeps the rows loaded
			' at construction.
			If Not AppConfig.CheckLicense() Then
				Me.tbRefresh.Enabled = False
			End If
		Catch ex As Exception
			Call AppConfig.ShowError(ex, "")
		End Try
	End Sub

	Private Sub InitializeControls()
		Me._grid = New System.Windows.Forms.DataGrid
		Me.tbRefresh = New System.Windows.Forms.ToolBarButton
		Me.tbForm = New System.Windows.Forms.ToolBar
		CType(Me._grid, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
		'
		'dgList
		'
		Me._grid.BorderStyle = System.Windows.Forms.BorderStyle.None
		Me._grid.CaptionVisible = False
		Me._grid.DataMember = ""
		Me._grid.Dock = System.Windows.Forms.DockStyle.Fill
		Me._grid.HeaderFont = New System.Drawing.Font("MS UI Gothic", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
		Me._grid.HeaderForeColor = System.Drawing.SystemColors.ControlText
		Me._grid.Location = New System.Drawing.Point(0, 26)
		Me._grid.Name = "dgList"
		Me._grid.ReadOnly = True
		Me._grid.Size = New System.Drawing.Size(440, 315)
		Me._grid.TabIndex = 5
		AddHandler Me._grid.Paint, AddressOf Me.OnGridPaint
		'
		'tbRefresh
		'
		Me.tbRefresh.Tag = "refresh"
		Me.tbRefresh.ToolTipText = "更新"
		'
		'tbForm
		'
		Me.tbForm.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
		Me.tbForm.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.tbRefresh})
		Me.tbForm.Divider = False
		Me.tbForm.DropDownArrows = True
		Me.tbForm.Location = New System.Drawing.Point(0, 0)
		Me.tbForm.Name = "tbForm"
		Me.tbForm.ShowToolTips = True
		Me.tbForm.Size = New System.Drawing.Size(440, 26)
		Me.tbForm.TabIndex = 4
		AddHandler Me.tbForm.ButtonClick, AddressOf Me.OnToolBarButtonClick
		'
		'frmList
		'
		Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
		Me.ClientSize = New System.Drawing.Size(440, 341)
		Me.Controls.Add(Me._grid)
		Me.Controls.Add(Me.tbForm)
		Me.Name = "frmList"
		CType(Me._grid, System.ComponentModel.ISupportInitialize).EndInit()
		Me.ResumeLayout(False)

	End Sub

	Private Sub LoadList()
		Try
			Me.DefineColumns()
			' DefineColumns must run before FillRows, because AddSeriesRow writes into the columns
			' it creates.
			Me._grid.TableStyles.Add(Me._gridTableStyle)
			Me.FillRows()
		Catch ex As Exception
			Call AppConfig.ShowError(ex, "")
		End Try
	End Sub

	Private Sub OnToolBarButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs)
		Dim buttonTag As String = e.Button.Tag.ToString

		'Toolbarの項目チェック
		Select Case buttonTag
			Case "refresh"
				' FillRows closed and cleared the previous reader, so a new one is executed. The
				' old rows are cleared first so the refill doesn't duplicate them.
				Me.Reader = Me.Command.ExecuteReader
				Me._resultTable.Rows.Clear()
				Me.FillRows()
				Me.RefreshDetails()
				Me._grid.Focus()

		End Select
	End Sub

	Private Sub FillRows()
		With Me.Reader
			Try
				' The overrides shown ignore these fixed arguments and read every value from
				' Me.Reader.
				While .Read
					Me.AddSeriesRow(0, "")
				End While
			Finally
				' Because this is in Finally, the reader is closed even if AddSeriesRow throws.
				' Reader stays Nothing until refresh executes the command again.
				.Close()
				Me.Reader = Nothing
			End Try
		End With
	End Sub

	Friend Overridable Sub RefreshDetails()
	End Sub

	Private Sub OnGridPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
		If Me._resultTable.Rows.Count > 0 Then
			' The current row is reselected on every repaint so it stays highlighted. This is
			' skipped when the table is empty.
			Me._grid.Select(Me._grid.CurrentCell.RowNumber)
		End If
	End Sub
End Class
