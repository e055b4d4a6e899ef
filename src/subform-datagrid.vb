''' <summary>
''' Supplies DataGrid column styles for the legend grids. RightAlignedColumn draws values formatted
''' and right aligned, PlainColumn is the stock text column, and ColorIndicatorColumn draws a dash
''' in the chart color of its row. ColorIndicatorColumn takes the row's color value modulo the
''' palette length, the same rule PollingPlotForm uses for line colors, so each legend dash matches
''' its line.
''' </summary>
Friend Class RightAlignedColumn
    Inherits System.Windows.Forms.DataGridTextBoxColumn

    Friend Sub New()
        TextBox.BackColor = AppConfig.SelectionColor
    End Sub

    Protected Overrides Sub Edit(ByVal source As System.Windows.Forms.CurrencyManager, _
                               ByVal rowNum As Integer, _
                               ByVal bounds As Rectangle, _
                               ByVal [readOnly] As Boolean, _
                               ByVal instantText As String, _
                               ByVal cellIsVisible As Boolean)

        ' After the base class places the edit box, its text is aligned right to match the painted
        ' cells, and nulls are edited as empty text.
        MyBase.Edit(source, rowNum, bounds, [readOnly], instantText, cellIsVisible)

        TextBox.TextAlign = HorizontalAlignment.Right
        Me.NullText = ""

    End Sub

    Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, _
    ByVal bounds As System.Drawing.Rectangle, _
    ByVal source As System.Windows.Forms.CurrencyManager, _
    ByVal rowNum As Integer, _
    ByVal backBrush As System.Drawing.Brush, _
    ByVal foreBrush As System.Drawing.Brush, _
    ByVal alignToRight As Boolean)

        Dim boundsF As RectangleF
        Dim sf As StringFormat
        Dim CellValue As String
        CellValue = FormatCellValue(Me.GetColumnValueAtRow(source, rowNum))

        sf = New StringFormat

        ' 右揃えにする
        sf.Alignment = StringAlignment.Far

        ' NoWrap keeps long values on one line; Far alignment puts them at the right edge of the
        ' cell.
        sf.FormatFlags = StringFormatFlags.NoWrap

        ' バックブラシで矩形を描く
        g.FillRectangle(backBrush, bounds)

        boundsF = New RectangleF(bounds.X, _
                        bounds.Y, _
                        bounds.Width, _
                        bounds.Height)

        ' Shrinking by 1 pixel on the left and right and 2 on the top and bottom keeps the text
        ' off the cell borders.
        boundsF.Inflate(-1, -2)

        ' セル内に文字を描く
        g.DrawString(CellValue, Me.DataGridTableStyle.DataGrid.Font, foreBrush, boundsF, sf)

        sf.Dispose()

    End Sub

    ''' <summary>
    ''' The cell text: NullText for a null value, otherwise the value in the column's Format.
    ''' </summary>
    Private Function FormatCellValue(ByVal value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then Return Me.NullText
        ' With Format "n", a Double such as 90.8333 prints with group separators and the culture's
        ' default decimal places, for example 90.83.
        If TypeOf value Is IFormattable AndAlso Me.Format <> "" Then
            Return CType(value, IFormattable).ToString(Me.Format, Me.FormatInfo)
        End If
        Return value.ToString()
    End Function
End Class

Friend Class PlainColumn
    Inherits System.Windows.Forms.DataGridTextBoxColumn

    Friend Sub New()
    End Sub
End Class

''' <summary>色をセット</summary>
Friend Class ColorIndicatorColumn
    Inherits System.Windows.Forms.DataGridTextBoxColumn

    Friend Sub New()
        MappingName = "color"
        HeaderText = ""
        Alignment = HorizontalAlignment.Center
        ' The edit box is disabled and read only, so the indicator cell cannot be typed into.
        TextBox.Enabled = False
        TextBox.ReadOnly = True
        TextBox.BackColor = AppConfig.SelectionColor
    End Sub

    Friend Sub New(ByVal grid As DataGrid)

        Me.New()
        Dim gra As Graphics = grid.CreateGraphics()
        ' The width fits one dash and a space in the grid's font.
        Me.Width = Convert.ToInt32(Math.Ceiling(gra.MeasureString("－ ", grid.Font).Width))
        gra.Dispose()
    End Sub

    Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, _
    ByVal bounds As System.Drawing.Rectangle, _
    ByVal source As System.Windows.Forms.CurrencyManager, _
    ByVal rowNum As Integer, _
    ByVal backBrush As System.Drawing.Brush, _
    ByVal foreBrush As System.Drawing.Brush, _
    ByVal alignToRight As Boolean)

        ' The passed-in brush is replaced, so the Dispose below frees only this new SolidBrush. A
        ' color value of 9 with an eight-entry palette would pick entry 1.
        foreBrush = New SolidBrush(ColorTranslator.FromHtml(AppConfig.ChartColors( _
        GetColumnValueAtRow(source, rowNum) Mod AppConfig.ChartColors.Length)))
        TextBox.Text = "－"
        PaintText(g, bounds, "－", backBrush, foreBrush, alignToRight)
        foreBrush.Dispose()
    End Sub

End Class
