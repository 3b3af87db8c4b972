' Stand-in for System.Windows.Forms.DataVisualization.Charting under Mono, whose own copy
' throws NotImplementedException. It holds only what StromplanChart uses and draws plainly:
' each series as a line against its axis, the strip lines as bands and a few X labels.
Imports System.Collections.ObjectModel
Imports System.ComponentModel

Namespace Global.System.Windows.Forms.DataVisualization.Charting

    Public Enum ChartDashStyle
        NotSet
        Dash
        Dot
        Solid
    End Enum

    Public Enum AxisEnabled
        Auto
        [True]
    End Enum

    Public Enum AxisType
        Primary
        Secondary
    End Enum

    Public Enum SeriesChartType
        Line
    End Enum

    Public Enum MarkerStyle
        None
        Circle
        Diamond
    End Enum

    Public Enum Docking
        Bottom
    End Enum

    Public Class FormatNumberEventArgs
        Inherits EventArgs
        Public Sub New(value As Double, format As String)
            Me.Value = value
            Me.Format = format
            ' Here LocalizedValue starts as the plain ToString of the value and Format is ignored;
            ' the library chart fills it with the value already formatted by the label format.
            LocalizedValue = value.ToString()
        End Sub
        Public ReadOnly Property Value As Double
        Public ReadOnly Property Format As String
        Public Property LocalizedValue As String
    End Class

    Public Class NamedCollection(Of T)
        Inherits Collection(Of T)
        Private ReadOnly _name As Func(Of T, String)
        Friend Sub New(name As Func(Of T, String))
            _name = name
        End Sub
        Public Overloads Function IndexOf(name As String) As Integer
            For i = 0 To Count - 1
                If _name(Items(i)) = name Then Return i
            Next
            Return -1
        End Function
        Default Public Overloads ReadOnly Property Item(name As String) As T
            Get
                Dim i = IndexOf(name)
                If i < 0 Then Throw New ArgumentException("No element named " & name)
                Return Items(i)
            End Get
        End Property
    End Class

    Public Class DataPoint
        Public Sub New(x As Double, y As Double)
            XValue = x
            YValues = {y}
        End Sub
        Public Property XValue As Double
        Public Property YValues As Double()
    End Class

    Public Class DataPointCollection
        Inherits Collection(Of DataPoint)
        Public Sub AddXY(x As Object, y As Object)
            Add(New DataPoint(Convert.ToDouble(x), Convert.ToDouble(y)))
        End Sub
    End Class

    Public Class Series
        Public Sub New(name As String)
            Me.Name = name
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property Points As New DataPointCollection()
        Public Property ChartType As SeriesChartType
        Public Property BorderWidth As Integer = 1
        Public Property BorderDashStyle As ChartDashStyle = ChartDashStyle.Solid
        Public Property Color As Color = Color.Empty
        Public Property YAxisType As AxisType
        Public Property MarkerStyle As MarkerStyle
        Public Property MarkerSize As Integer
        Public Property LegendText As String
    End Class

    Public Class StripLine
        Public Property BackColor As Color
        Public Property StripWidth As Double
        Public Property IntervalOffset As Double
        Public Property ToolTip As String
    End Class

    Public Class LabelStyle
        Public Property Format As String = ""
    End Class

    Public Class Grid
        Public Property LineColor As Color = Color.Black
        Public Property Enabled As Boolean = True
    End Class

    Public Class Axis
        Public Property Title As String = ""
        Public Property Minimum As Double = Double.NaN
        Public Property Maximum As Double = Double.NaN
        Public Property Enabled As AxisEnabled
        Public ReadOnly Property LabelStyle As New LabelStyle()
        Public ReadOnly Property MajorGrid As New Grid()
        Public ReadOnly Property StripLines As New Collection(Of StripLine)()
    End Class

    Public Class ChartArea
        Public Sub New(name As String)
            Me.Name = name
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property AxisX As New Axis()
        Public ReadOnly Property AxisY As New Axis()
        Public ReadOnly Property AxisY2 As New Axis()
    End Class

    Public Class Legend
        Public Sub New(name As String)
            Me.Name = name
        End Sub
        Public ReadOnly Property Name As String
        Public Property Docking As Docking
        Public Property Font As Font
    End Class

    Public Class Chart
        Inherits Control
        Implements ISupportInitialize

        Public Event FormatNumber As EventHandler(Of FormatNumberEventArgs)

        Public ReadOnly Property ChartAreas As New NamedCollection(Of ChartArea)(Function(a) a.Name)
        Public ReadOnly Property Series As New NamedCollection(Of Series)(Function(s) s.Name)
        Public ReadOnly Property Legends As New NamedCollection(Of Legend)(Function(l) l.Name)
        Public Property BorderlineColor As Color
        Public Property BorderlineDashStyle As ChartDashStyle

        Public Sub New()
            DoubleBuffered = True
            BackColor = Color.White
            ' The program changes points and strips without telling the chart, so it redraws itself.
            Dim zeichnen As New Timer() With {.Interval = 1000}
            AddHandler zeichnen.Tick, Sub() Invalidate()
            AddHandler HandleCreated, Sub() zeichnen.Start()
            AddHandler Disposed, Sub() zeichnen.Dispose()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        ''' <summary>
        ''' Only the first chart area is drawn, and legends, markers, grid lines and strip tooltips
        ''' are never shown, unlike the library chart.
        ''' </summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics
            If BorderlineDashStyle <> ChartDashStyle.NotSet Then
                Using rand As New Pen(BorderlineColor)
                    g.DrawRectangle(rand, 0, 0, Width - 1, Height - 1)
                End Using
            End If
            If ChartAreas.Count = 0 Then Return
            Dim ca = ChartAreas(0)
            Dim feld As New Rectangle(60, 24, Math.Max(1, Width - 120), Math.Max(1, Height - 60))
            ' The X range runs from the axis Minimum (0 when unset) to the largest X value, and at
            ' least to 1. AxisX.Maximum is ignored, whereas the library chart uses a set Maximum.
            Dim xMax As Double = 1
            For Each s In Series
                For Each p In s.Points
                    xMax = Math.Max(xMax, p.XValue)
                Next
            Next
            Dim xMin As Double = If(Double.IsNaN(ca.AxisX.Minimum), 0, ca.AxisX.Minimum)
            Dim px = Function(x As Double) CSng(feld.Left + (x - xMin) / Math.Max(xMax - xMin, 0.000001) * feld.Width)

            For Each sl In ca.AxisX.StripLines
                If sl.StripWidth <= 0 Then Continue For
                Using pinsel As New SolidBrush(sl.BackColor)
                    Dim links = Math.Max(feld.Left, px(sl.IntervalOffset))
                    Dim rechts = Math.Min(feld.Right, px(sl.IntervalOffset + sl.StripWidth))
                    If rechts > links Then g.FillRectangle(pinsel, links, feld.Top, rechts - links, feld.Height)
                End Using
            Next
            g.DrawRectangle(Pens.Gray, feld)

            For Each s In Series
                Dim achse = If(s.YAxisType = AxisType.Secondary, ca.AxisY2, ca.AxisY)
                Dim yMin As Double = If(Double.IsNaN(achse.Minimum), 0, achse.Minimum)
                ' An unset Y maximum gives a range of 1 above the minimum, where the library chart
                ' scales to the data. Values outside the range are pinned to its edge.
                Dim yMax As Double = If(Double.IsNaN(achse.Maximum), yMin + 1, achse.Maximum)
                Dim py = Function(y As Double) CSng(feld.Bottom - (Math.Min(Math.Max(y, yMin), yMax) - yMin) / Math.Max(yMax - yMin, 0.000001) * feld.Height)
                If s.Points.Count < 2 Then Continue For
                Using stift As New Pen(If(s.Color.IsEmpty, FarbeFuer(Series.IndexOf(s.Name)), s.Color), s.BorderWidth)
                    If s.BorderDashStyle = ChartDashStyle.Dot Then stift.DashStyle = Drawing2D.DashStyle.Dot
                    If s.BorderDashStyle = ChartDashStyle.Dash Then stift.DashStyle = Drawing2D.DashStyle.Dash
                    g.DrawLines(stift, s.Points.Select(Function(p) New PointF(px(p.XValue), py(p.YValues(0)))).ToArray())
                End Using
            Next

            For i = 0 To 4
                Dim x = xMin + (xMax - xMin) * i / 4
                Dim args As New FormatNumberEventArgs(x, ca.AxisX.LabelStyle.Format)
                RaiseEvent FormatNumber(Me, args)
                g.DrawString(args.LocalizedValue, Font, Brushes.Black, px(x) - 20, feld.Bottom + 4)
            Next
            g.DrawString(ca.AxisX.Title, Font, Brushes.Black, feld.Left + feld.Width \ 2 - 30, feld.Bottom + 20)
            g.DrawString(ca.AxisY.Title & " " & ca.AxisY.Maximum, Font, Brushes.Black, 4, 4)
            g.DrawString(ca.AxisY2.Title & " " & ca.AxisY2.Maximum, Font, Brushes.Black, feld.Right - 60, 4)
        End Sub

        Private Shared Function FarbeFuer(index As Integer) As Color
            Dim farben = {Color.RoyalBlue, Color.OrangeRed, Color.SeaGreen, Color.DarkOrchid}
            Return farben(Math.Abs(index) Mod farben.Length)
        End Function
    End Class

End Namespace
