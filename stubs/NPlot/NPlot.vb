' Stand-in for the NPlot charting library, which no package registry serves. It holds only the
' members this program calls: it paints each line plot as a polyline of its DataTable column over
' the axes' world range, and the vertical position line; no ticks, labels or legend.
Imports System.Drawing
Imports System.Windows.Forms

Namespace NPlot

    ''' <summary>What a plot surface draws inside its plot area.</summary>
    Public Interface IDrawable
        Sub Draw(ByVal g As Graphics, ByVal area As Rectangle, ByVal xAxis As Axis, ByVal yAxis As Axis)
    End Interface

    ''' <summary>The world range an axis maps onto the plot area.</summary>
    Public Class Axis
        Public WorldMin As Double = 0
        Public WorldMax As Double = 1

        Friend Function ToPixel(ByVal value As Double, ByVal low As Integer, ByVal high As Integer) As Single
            If WorldMax = WorldMin Then Return low
            Return CSng(low + (value - WorldMin) * (high - low) / (WorldMax - WorldMin))
        End Function
    End Class

    ''' <summary>
    ''' A line through the rows of a DataTable: Y from the column OrdinateData names, X from the
    ''' column AbscissaData names, or the row index when it names none.
    ''' </summary>
    Public Class LinePlot
        Implements IDrawable

        Public DataSource As Object
        Public OrdinateData As Object
        Public AbscissaData As Object
        Public Pen As New Pen(Color.Black)

        Public Property Color() As Color
            Get
                Return Pen.Color
            End Get
            Set(ByVal value As Color)
                Pen.Color = value
            End Set
        End Property

        Public Sub Draw(ByVal g As Graphics, ByVal area As Rectangle, ByVal xAxis As Axis, ByVal yAxis As Axis) Implements IDrawable.Draw
            Dim table As DataTable = CType(DataSource, DataTable)
            Dim points As New List(Of PointF)
            For i As Integer = 0 To table.Rows.Count - 1
                Dim row As DataRow = table.Rows(i)
                Dim x As Object = If(AbscissaData Is Nothing, CObj(i), row(CStr(AbscissaData)))
                Dim y As Object = row(CStr(OrdinateData))
                If Not IsDBNull(x) AndAlso Not IsDBNull(y) Then
                    points.Add(New PointF(xAxis.ToPixel(Convert.ToDouble(x), area.Left, area.Right), _
                                          yAxis.ToPixel(Convert.ToDouble(y), area.Bottom, area.Top)))
                End If
            Next
            If points.Count > 1 Then g.DrawLines(Pen, points.ToArray())
        End Sub
    End Class

    ''' <summary>A vertical line across the plot area at AbscissaValue.</summary>
    Public Class VerticalLine
        Implements IDrawable

        Public AbscissaValue As Double
        Public Pen As New Pen(Color.Black)

        Public Sub Draw(ByVal g As Graphics, ByVal area As Rectangle, ByVal xAxis As Axis, ByVal yAxis As Axis) Implements IDrawable.Draw
            Dim x As Single = xAxis.ToPixel(AbscissaValue, area.Left, area.Right)
            g.DrawLine(Pen, x, area.Top, x, area.Bottom)
        End Sub
    End Class

End Namespace

Namespace NPlot.Windows

    ''' <summary>A control that frames its plot area and draws what was added to it.</summary>
    Public Class PlotSurface2D
        Inherits Control

        Public ReadOnly XAxis1 As New Axis
        Public ReadOnly YAxis1 As New Axis
        Public SmoothingMode As Drawing2D.SmoothingMode
        Private ReadOnly drawables As New List(Of IDrawable)

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or _
                     ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
        End Sub

        Public Sub Add(ByVal item As IDrawable)
            drawables.Add(item)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            e.Graphics.SmoothingMode = SmoothingMode
            Dim area As New Rectangle(8, 8, Math.Max(1, Width - 17), Math.Max(1, Height - 17))
            e.Graphics.DrawRectangle(Pens.Gray, area)
            For Each item As IDrawable In drawables
                item.Draw(e.Graphics, area, XAxis1, YAxis1)
            Next
        End Sub
    End Class

End Namespace
