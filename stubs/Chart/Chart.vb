' Stand-in for System.Windows.Forms.DataVisualization.Charting (the WinForms Chart control): chart areas, legends and
' series of X/Y points, drawn as a simple line, point or column plot scaled to the axis Minimum/Maximum (or to the data
' when those are not set).
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace System.Windows.Forms.DataVisualization.Charting

    Public Enum SeriesChartType
        Point = 0
        FastPoint = 1
        Line = 3
        FastLine = 6
        Column = 10
    End Enum

    Public Enum IntervalAutoMode
        FixedCount = 0
        VariableCount = 1
    End Enum

    Public MustInherit Class ChartNamedElement
        Public Property Name As String = ""
    End Class

    ''' <summary>A list of named chart elements, reachable by index or by name.</summary>
    Public Class ChartNamedElementCollection(Of T As ChartNamedElement)
        Inherits Collection(Of T)

        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                For Each e As T In Me
                    If e.Name = name Then Return e
                Next
                Throw New ArgumentException("No chart element named '" & name & "'.")
            End Get
        End Property

        Public Overloads Function IndexOf(name As String) As Integer
            For i As Integer = 0 To Count - 1
                If Me(i).Name = name Then Return i
            Next
            Return -1
        End Function
    End Class

    Public Class Axis
        ''' <summary>NaN: taken from the data.</summary>
        Public Property Minimum As Double = Double.NaN
        ''' <summary>NaN: taken from the data.</summary>
        Public Property Maximum As Double = Double.NaN
        ''' <summary>
        ''' Stored but never read here; the real control uses it to choose label intervals.
        ''' </summary>
        Public Property IntervalAutoMode As IntervalAutoMode = IntervalAutoMode.FixedCount
    End Class

    Public Class ChartArea
        Inherits ChartNamedElement
        Public ReadOnly Property AxisX As New Axis()
        Public ReadOnly Property AxisY As New Axis()
    End Class

    Public Class Legend
        Inherits ChartNamedElement
    End Class

    Public Class DataPoint
        Public Property XValue As Double
        Public Property YValues As Double()
        Public Sub New(xValue As Double, yValue As Double)
            Me.XValue = xValue
            YValues = New Double() {yValue}
        End Sub
    End Class

    ''' <summary>The points of a series; each change repaints the chart unless updates are suspended.</summary>
    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)

        Private ReadOnly _series As Series
        Private _suspended As Integer

        Friend Sub New(series As Series)
            _series = series
        End Sub

        Public Function AddXY(xValue As Double, yValue As Double) As Integer
            Add(New DataPoint(xValue, yValue))
            Return Count - 1
        End Function

        Public Sub SuspendUpdates()
            _suspended += 1
        End Sub

        Public Sub ResumeUpdates()
            If _suspended > 0 Then _suspended -= 1
            _series.Repaint()
        End Sub

        Private Sub Changed()
            If _suspended = 0 Then _series.Repaint()
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As DataPoint)
            MyBase.InsertItem(index, item)
            Changed()
        End Sub
        Protected Overrides Sub SetItem(index As Integer, item As DataPoint)
            MyBase.SetItem(index, item)
            Changed()
        End Sub
        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            Changed()
        End Sub
        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            Changed()
        End Sub
    End Class

    Public Class Series
        Inherits ChartNamedElement
        Friend Owner As Chart
        Public Property ChartArea As String = ""
        Public Property Legend As String = ""
        ''' <summary>
        ''' New series draw as lines in this stub, while in the real control ChartType defaults to
        ''' Column.
        ''' </summary>
        Public Property ChartType As SeriesChartType = SeriesChartType.Line
        Public Property Color As Color = Color.Empty
        Public Property IsXValueIndexed As Boolean
        Public Property YValuesPerPoint As Integer = 1
        Public ReadOnly Property Points As DataPointCollection

        Public Sub New()
            Points = New DataPointCollection(Me)
        End Sub

        Friend Sub Repaint()
            If Owner IsNot Nothing Then Owner.Repaint()
        End Sub
    End Class

    Public Class SeriesCollection
        Inherits ChartNamedElementCollection(Of Series)
        Private ReadOnly _chart As Chart
        Friend Sub New(chart As Chart)
            _chart = chart
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As Series)
            item.Owner = _chart
            MyBase.InsertItem(index, item)
            _chart.Repaint()
        End Sub
    End Class

    Public Class ChartAreaCollection
        Inherits ChartNamedElementCollection(Of ChartArea)
    End Class

    Public Class LegendCollection
        Inherits ChartNamedElementCollection(Of Legend)
    End Class

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        ''' <summary>
        ''' Series without their own Color take these five colours in turn by index, not the real
        ''' control's default palette.
        ''' </summary>
        Private Shared ReadOnly Palette As Color() = {Color.SteelBlue, Color.OrangeRed, Color.SeaGreen, Color.DarkOrchid, Color.Goldenrod}

        Public ReadOnly Property ChartAreas As New ChartAreaCollection()
        Public ReadOnly Property Legends As New LegendCollection()
        Public ReadOnly Property Series As SeriesCollection
        ''' <summary>
        ''' DataSource is only stored, and nothing here binds it to series as the real control's
        ''' data binding does.
        ''' </summary>
        Public Property DataSource As Object
        Public Property SuppressExceptions As Boolean

        Public Sub New()
            Series = New SeriesCollection(Me)
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
            BackColor = Color.White
        End Sub

        ''' <summary>
        ''' Does nothing in this stub, while the real control holds back its updates between
        ''' BeginInit and EndInit.
        ''' </summary>
        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Repaint()
        End Sub

        ''' <summary>Axis ranges not fixed by Minimum/Maximum follow the data at every paint, so this only repaints.</summary>
        Public Sub ResetAutoValues()
            Repaint()
        End Sub

        Friend Sub Repaint()
            If InvokeRequired Then
                If IsHandleCreated Then BeginInvoke(New MethodInvoker(AddressOf Invalidate))
            Else
                Invalidate()
            End If
        End Sub

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g As Graphics = e.Graphics
            g.Clear(BackColor)
            If ChartAreas.Count = 0 Then Return

            ' legend entries: series whose Legend names a legend of this chart
            Dim legendSeries As New List(Of Integer)
            For i As Integer = 0 To Series.Count - 1
                If Legends.IndexOf(Series(i).Legend) >= 0 Then legendSeries.Add(i)
            Next
            Dim legendWidth As Integer = 0
            For Each i As Integer In legendSeries
                legendWidth = Math.Max(legendWidth, CInt(g.MeasureString(Series(i).Name, Font).Width) + 30)
            Next

            ' chart areas share the control top to bottom
            Dim areaHeight As Integer = ClientSize.Height \ ChartAreas.Count
            For a As Integer = 0 To ChartAreas.Count - 1
                Dim area As New Rectangle(0, a * areaHeight, ClientSize.Width - legendWidth, areaHeight)
                DrawArea(g, ChartAreas(a), a = 0, area)
            Next

            Dim y As Integer = 10
            For Each i As Integer In legendSeries
                Using b As New SolidBrush(SeriesColor(i))
                    g.FillRectangle(b, ClientSize.Width - legendWidth + 5, y + 3, 12, 8)
                End Using
                g.DrawString(Series(i).Name, Font, Brushes.Black, ClientSize.Width - legendWidth + 20, y)
                y += Font.Height + 4
            Next
        End Sub

        Private Function SeriesColor(i As Integer) As Color
            If Series(i).Color <> Color.Empty Then Return Series(i).Color
            Return Palette(i Mod Palette.Length)
        End Function

        Private Shared Function XOf(s As Series, index As Integer) As Double
            If s.IsXValueIndexed Then Return index
            Return s.Points(index).XValue
        End Function

        Private Sub DrawArea(g As Graphics, chartArea As ChartArea, isFirst As Boolean, bounds As Rectangle)
            ' the series of this area (a series with no area name goes to the first one)
            Dim members As New List(Of Integer)
            For i As Integer = 0 To Series.Count - 1
                If Series(i).ChartArea = chartArea.Name OrElse (isFirst AndAlso Series(i).ChartArea = "") Then members.Add(i)
            Next

            ' data ranges
            Dim xMin As Double = Double.MaxValue, xMax As Double = Double.MinValue
            Dim yMin As Double = Double.MaxValue, yMax As Double = Double.MinValue
            For Each i As Integer In members
                Dim s As Series = Series(i)
                For p As Integer = 0 To s.Points.Count - 1
                    Dim x As Double = XOf(s, p), yv As Double = s.Points(p).YValues(0)
                    xMin = Math.Min(xMin, x) : xMax = Math.Max(xMax, x)
                    yMin = Math.Min(yMin, yv) : yMax = Math.Max(yMax, yv)
                Next
            Next
            If xMin > xMax Then xMin = 0 : xMax = 1
            If yMin > yMax Then yMin = 0 : yMax = 1
            If Not Double.IsNaN(chartArea.AxisX.Minimum) Then xMin = chartArea.AxisX.Minimum
            If Not Double.IsNaN(chartArea.AxisX.Maximum) Then xMax = chartArea.AxisX.Maximum
            If Not Double.IsNaN(chartArea.AxisY.Minimum) Then yMin = chartArea.AxisY.Minimum
            If Not Double.IsNaN(chartArea.AxisY.Maximum) Then yMax = chartArea.AxisY.Maximum
            If xMax <= xMin Then xMax = xMin + 1
            If yMax <= yMin Then yMax = yMin + 1

            ' plot rectangle and axes with their end values
            Dim yMaxText As String = yMax.ToString("G6"), yMinText As String = yMin.ToString("G6")
            Dim left As Integer = bounds.Left + CInt(Math.Max(g.MeasureString(yMaxText, Font).Width, g.MeasureString(yMinText, Font).Width)) + 8
            Dim plot As New Rectangle(left, bounds.Top + 10, bounds.Right - left - 10, bounds.Height - 20 - Font.Height)
            If plot.Width < 2 OrElse plot.Height < 2 Then Return
            g.DrawLine(Pens.Black, plot.Left, plot.Top, plot.Left, plot.Bottom)
            g.DrawLine(Pens.Black, plot.Left, plot.Bottom, plot.Right, plot.Bottom)
            g.DrawLine(Pens.LightGray, plot.Left, plot.Top, plot.Right, plot.Top)
            g.DrawString(yMaxText, Font, Brushes.Black, bounds.Left + 2, plot.Top - Font.Height \ 2)
            g.DrawString(yMinText, Font, Brushes.Black, bounds.Left + 2, plot.Bottom - Font.Height \ 2)
            g.DrawString(xMin.ToString("G6"), Font, Brushes.Black, plot.Left, plot.Bottom + 2)
            Dim xMaxText As String = xMax.ToString("G6")
            g.DrawString(xMaxText, Font, Brushes.Black, plot.Right - g.MeasureString(xMaxText, Font).Width, plot.Bottom + 2)

            Dim state = g.Save()
            g.SetClip(New Rectangle(plot.Left, plot.Top, plot.Width + 1, plot.Height + 1))
            For Each i As Integer In members
                Dim s As Series = Series(i)
                If s.Points.Count = 0 Then Continue For
                Dim pts(s.Points.Count - 1) As PointF
                For p As Integer = 0 To s.Points.Count - 1
                    pts(p) = New PointF(CSng(plot.Left + (XOf(s, p) - xMin) / (xMax - xMin) * plot.Width),
                                        CSng(plot.Bottom - (s.Points(p).YValues(0) - yMin) / (yMax - yMin) * plot.Height))
                Next
                Using pen As New Pen(SeriesColor(i), 2), brush As New SolidBrush(SeriesColor(i))
                    Select Case s.ChartType
                        Case SeriesChartType.Point, SeriesChartType.FastPoint
                            For Each pt As PointF In pts
                                g.FillEllipse(brush, pt.X - 3, pt.Y - 3, 6, 6)
                            Next
                        Case SeriesChartType.Column
                            Dim w As Single = Math.Max(1.0F, CSng(plot.Width / Math.Max(1, s.Points.Count) * 0.8))
                            For Each pt As PointF In pts
                                g.FillRectangle(brush, pt.X - w / 2, Math.Min(pt.Y, plot.Bottom), w, Math.Abs(plot.Bottom - pt.Y))
                            Next
                        Case Else
                            If pts.Length = 1 Then
                                g.FillEllipse(brush, pts(0).X - 2, pts(0).Y - 2, 4, 4)
                            Else
                                g.DrawLines(pen, pts)
                            End If
                    End Select
                End Using
            Next
            g.Restore(state)
        End Sub
    End Class

End Namespace
