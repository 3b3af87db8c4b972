' Draws a chart of four channels: a stepped current plan, the measured currents and voltages, a
' moving position marker, and red strips over time spans in which a channel reports a fault. The
' Load handler builds the chart area, the series and the marker, so the public methods do nothing
' useful before it has run. StromplanSetzen fills the plan series and stores its total duration,
' which sets the widths of the marker and the fault strips. MesswerteReset clears the measured
' data and sets the channels checked for faults. MesswerteHinzufuegen then appends samples timed
' from the first call after a reset. The two trackbars set the axis maxima and raise
' AchsenGeaendert.
Imports System.Windows.Forms.DataVisualization.Charting

''' <summary>
''' Profilschritt: Strom und Dauer eines Abschnitts im Stromplan
''' </summary>
Public Structure ProfilSchritt
    ''' <summary>
    ''' Strom is plotted against the left axis, which is labelled in mA, and Dauer moves the plan's
    ''' x position forward by its TotalSeconds.
    ''' </summary>
    Public Strom As Decimal
    Public Dauer As TimeSpan
    Public Sub New(strom As Decimal, dauer As TimeSpan)
        Me.Strom = strom
        Me.Dauer = dauer
    End Sub
End Structure

''' <summary>
''' Diagramm für Stromplan und Messwerte der Kanäle 1..4 mit Fehler-Anzeige
''' (rote Streifen, solange ein Kanal im Fehlerzustand ist).
''' </summary>
Public Class StromplanChart

    Private Shared ReadOnly StromplanFarbe As Color = Color.FromArgb(130, 200, 130)
    ''' <summary>
    ''' Uses the plan colour's RGB with alpha 128, so the marker strip shows the curves behind it.
    ''' </summary>
    Private Shared ReadOnly MarkerFarbe As Color = Color.FromArgb(128, StromplanFarbe.R, StromplanFarbe.G, StromplanFarbe.B)
    Private Shared ReadOnly FehlerFarbe As Color = Color.FromArgb(128, 255, 90, 90)
    ''' <summary>
    ''' Step size used by trkStromMax_Scroll to snap the slider value.
    ''' </summary>
    Private Const StromSchritt As Integer = 1000   ' Schrittweite der Strom-Achse in mA

    ''' <summary>
    ''' Stays Nothing until the first sample after a reset arrives. Every x value is in seconds
    ''' relative to this time.
    ''' </summary>
    Private _messStart As Date?       ' Beginn der laufenden Messung
    Private _marker As StripLine       ' aktuelle Zeit-Position der laufenden Messung
    ''' <summary>
    ''' Stays 0 until StromplanSetzen has run. The marker and the fault strips then fall back to
    ''' their fixed minimum widths.
    ''' </summary>
    Private _gesamtSekunden As Double    ' Gesamtdauer des Stromplans
    Private _markerSichtbar As Boolean  ' Marker anzeigen oder nicht
    Private _chartArea As ChartArea      ' Strom/Spannungs-Achsen

    ' aktive Stromkanäle für die Fehler-Prüfung
    Private _aktiveKanaele As New HashSet(Of Integer)
    ' aktuell offene Fehler-Linie je Kanal (Index 0..3)
    Private ReadOnly _fehlerAktiv(3) As StripLine
    ''' <summary>
    ''' X position where each channel's open strip began, using the same 0..3 index as _fehlerAktiv.
    ''' A Nothing entry in _fehlerAktiv means that channel has no open strip.
    ''' </summary>
    Private ReadOnly _fehlerStart(3) As Double
    ''' <summary>
    ''' Keeps every fault strip created since the last reset, closed ones included, so that
    ''' MesswerteReset can remove them all from the axis.
    ''' </summary>
    Private ReadOnly _fehlerLinien As New List(Of StripLine)

    ''' <summary>
    ''' Wird ausgelöst, wenn der Nutzer die Achsen-Skalierung ändert
    ''' </summary>
    Public Event AchsenGeaendert As EventHandler

    ''' <summary>
    ''' Mindestbreite einer Fehler-Linie, damit sie im Diagramm sichtbar bleibt
    ''' </summary>
    Private ReadOnly Property FehlerMindestbreite As Double
        Get
            If _gesamtSekunden > 0 Then
                ' Example: a 3600 s plan gives 18 s. A 60 s plan gives 0.3 s, which is raised to
                ' 0.5 s.
                Return Math.Max(_gesamtSekunden * 0.005, 0.5)
            End If
            Return 0.5
        End Get
    End Property

    Public Property StromAchseMax As Integer
        Get
            Return trkStromMax.Value
        End Get
        Set(value As Integer)
            ' The value is clamped because TrackBar.Value throws when set outside
            ' Minimum..Maximum. Setting it runs ValueChanged, which updates the axis and raises
            ' AchsenGeaendert.
            trkStromMax.Value = Math.Max(trkStromMax.Minimum, Math.Min(trkStromMax.Maximum, value))
        End Set
    End Property

    Public Property SpannungAchseMax As Integer
        Get
            Return trkSpannungMax.Value
        End Get
        Set(value As Integer)
            trkSpannungMax.Value = Math.Max(trkSpannungMax.Minimum, Math.Min(trkSpannungMax.Maximum, value))
        End Set
    End Property

    Private Sub StromplanChart_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Skipped in the designer so that the chart content is only built at run time.
        If Me.DesignMode Then Exit Sub
        ChartInitialisieren()
    End Sub

    ''' <summary>
    ''' These names are the keys used to look up series. The visible names come from LegendText in
    ''' SpracheAnwenden.
    ''' </summary>
    Private Shared Function StromSerie(kanal As Integer) As String
        Return "Strom " & kanal
    End Function

    Private Shared Function SpannungSerie(kanal As Integer) As String
        Return "Spannung " & kanal
    End Function

    Private Sub ChartInitialisieren()
        chart.ChartAreas.Clear()
        chart.Series.Clear()
        chart.Legends.Clear()

        Dim ca As New ChartArea("ca")
        ca.AxisX.Title = "Zeit [h:m:s]"
        ca.AxisX.Minimum = 0
        ' "hms" is not a .NET format. It is a tag that Chart_FormatNumber recognises and replaces
        ' with hours:minutes:seconds.
        ca.AxisX.LabelStyle.Format = "hms"
        ca.AxisX.MajorGrid.LineColor = Color.Gainsboro

        ca.AxisY.Title = "Strom [mA]"     ' links
        ca.AxisY.Minimum = 0
        ca.AxisY.Maximum = trkStromMax.Value
        ca.AxisY.MajorGrid.LineColor = Color.Gainsboro

        ca.AxisY2.Title = "Spannung [V]"   ' rechts
        ca.AxisY2.Enabled = AxisEnabled.True
        ca.AxisY2.Minimum = 0
        ca.AxisY2.Maximum = trkSpannungMax.Value
        ca.AxisY2.MajorGrid.Enabled = False        ' kein eigenes Raster für die Spannungs-Achse

        chart.ChartAreas.Add(ca)
        _chartArea = ca

        AddHandler chart.FormatNumber, AddressOf Chart_FormatNumber

        ' Streifen-Marker für die aktuelle Zeit-Position der laufenden Messung
        _marker = New StripLine With {
            .BackColor = MarkerFarbe,
            .StripWidth = 0
        }
        ca.AxisX.StripLines.Add(_marker)

        Dim leg As New Legend("leg") With {
            .Docking = Docking.Bottom,
            .Font = New Font(Me.Font.FontFamily, 7.0!)
        }
        chart.Legends.Add(leg)

        ' Stromplan: grünlich und punktiert
        chart.Series.Add(New Series("Stromplan") With {
            .ChartType = SeriesChartType.Line, .BorderWidth = 3, .BorderDashStyle = ChartDashStyle.Dot,
            .Color = StromplanFarbe, .YAxisType = AxisType.Primary
        })

        ' Messung der Ströme 1..4 auf der linken Achse
        For i As Integer = 1 To 4
            chart.Series.Add(New Series(StromSerie(i)) With {
                .ChartType = SeriesChartType.Line, .BorderWidth = 3, .MarkerStyle = MarkerStyle.Circle, .MarkerSize = 5,
                .YAxisType = AxisType.Primary
            })
        Next

        ' Messung der Spannungen 1..4 gestrichelt auf der rechten Achse
        For i As Integer = 1 To 4
            chart.Series.Add(New Series(SpannungSerie(i)) With {
                .ChartType = SeriesChartType.Line, .BorderWidth = 3, .BorderDashStyle = ChartDashStyle.Dash, .MarkerStyle = MarkerStyle.Diamond, .MarkerSize = 5,
                .YAxisType = AxisType.Secondary
            })
        Next

        ' Called last because it needs _chartArea and the series to exist.
        SpracheAnwenden()
    End Sub

    ''' <summary>
    ''' Setzt die Texte von Beschriftungen, Achsen und Legende in der aktuellen Sprache
    ''' </summary>
    Public Sub SpracheAnwenden()
        lblStromMax.Text = Lokalisierung.Txt($"Strom-Achse max: {trkStromMax.Value} mA", $"Current axis max: {trkStromMax.Value} mA")
        lblSpannungMax.Text = Lokalisierung.Txt($"Spannungs-Achse max: {trkSpannungMax.Value} V", $"Voltage axis max: {trkSpannungMax.Value} V")
        ' The labels above are set even before the chart is built. Only the axis and legend texts
        ' need the chart area.
        If _chartArea Is Nothing Then Exit Sub

        _chartArea.AxisX.Title = Lokalisierung.Txt("Zeit [h:m:s]", "Time [h:m:s]")
        _chartArea.AxisY.Title = Lokalisierung.Txt("Strom [mA]", "Current [mA]")
        _chartArea.AxisY2.Title = Lokalisierung.Txt("Spannung [V]", "Voltage [V]")

        If chart.Series.IndexOf("Stromplan") >= 0 Then chart.Series("Stromplan").LegendText = Lokalisierung.Txt("Stromplan", "Current plan")
        For i As Integer = 1 To 4
            If chart.Series.IndexOf(StromSerie(i)) >= 0 Then chart.Series(StromSerie(i)).LegendText = Lokalisierung.Txt("Strom ", "Current ") & i
            If chart.Series.IndexOf(SpannungSerie(i)) >= 0 Then chart.Series(SpannungSerie(i)).LegendText = Lokalisierung.Txt("Spannung ", "Voltage ") & i
        Next
    End Sub

    ' Die Strom-Achse ist in 1000er-Stufen (plus ganz oben das Maximum) verstellbar
    Private Sub trkStromMax_Scroll(sender As Object, e As EventArgs) Handles trkStromMax.Scroll
        Dim wert As Integer = trkStromMax.Value
        ' Example with Maximum 20000: 19600 is at least 19500 and snaps to 20000. Below that, CInt
        ' rounds half to even, so 2400 becomes 2000, 2500 becomes 2000 and 3500 becomes 4000.
        If wert >= trkStromMax.Maximum - StromSchritt \ 2 Then   ' unmittelbar am oberen Ende
            wert = trkStromMax.Maximum
        Else
            wert = CInt(wert / StromSchritt) * StromSchritt
            wert = Math.Max(trkStromMax.Minimum, Math.Min(wert, trkStromMax.Maximum))
        End If
        If wert <> trkStromMax.Value Then trkStromMax.Value = wert   ' löst ValueChanged aus
    End Sub

    Private Sub trkStromMax_ValueChanged(sender As Object, e As EventArgs) Handles trkStromMax.ValueChanged
        lblStromMax.Text = Lokalisierung.Txt($"Strom-Achse max: {trkStromMax.Value} mA", $"Current axis max: {trkStromMax.Value} mA")
        If _chartArea IsNot Nothing Then _chartArea.AxisY.Maximum = trkStromMax.Value
        ' Raised both for slider moves and for changes made through StromAchseMax.
        RaiseEvent AchsenGeaendert(Me, EventArgs.Empty)
    End Sub

    Private Sub trkSpannungMax_ValueChanged(sender As Object, e As EventArgs) Handles trkSpannungMax.ValueChanged
        lblSpannungMax.Text = Lokalisierung.Txt($"Spannungs-Achse max: {trkSpannungMax.Value} V", $"Voltage axis max: {trkSpannungMax.Value} V")
        If _chartArea IsNot Nothing Then _chartArea.AxisY2.Maximum = trkSpannungMax.Value
        RaiseEvent AchsenGeaendert(Me, EventArgs.Empty)
    End Sub

    Private Sub Chart_FormatNumber(sender As Object, e As FormatNumberEventArgs)
        If e.Format = "hms" Then
            ' e.Value is the x position in seconds. Hours come from TotalHours so they do not wrap
            ' at 24: for example 90061 s is shown as 25:01:01.
            Dim ts As TimeSpan = TimeSpan.FromSeconds(e.Value)
            Dim stunden As Integer = CInt(Math.Floor(ts.TotalHours))
            e.LocalizedValue = $"{stunden}:{ts.Minutes:00}:{ts.Seconds:00}"
        End If
    End Sub

    ''' <summary>
    ''' Stellt die Stromplan-Kurve (Soll, Schritt-Diagramm) dar und merkt die Gesamtdauer
    ''' </summary>
    Public Sub StromplanSetzen(schritte As IEnumerable(Of ProfilSchritt))
        If chart.Series.IndexOf("Stromplan") < 0 Then Exit Sub
        Dim s As Series = chart.Series("Stromplan")
        s.Points.Clear()
        Dim sek As Double = 0
        ' Each step adds two points with the same current, at its start and at its end, and the
        ' next step starts at the same x. This draws a step curve. Example: (500 mA, 10 s) then
        ' (1000 mA, 5 s) gives (0,500), (10,500), (10,1000), (15,1000) and a total of 15 s. An
        ' empty sequence leaves the series empty and the total at 0.
        For Each schritt In schritte
            s.Points.AddXY(sek, CDbl(schritt.Strom))
            sek += schritt.Dauer.TotalSeconds
            s.Points.AddXY(sek, CDbl(schritt.Strom))
        Next
        _gesamtSekunden = sek
    End Sub

    ''' <summary>
    ''' Löscht die Messkurven und Fehler-Linien und setzt die aktiven Kanäle
    ''' </summary>
    Public Sub MesswerteReset(Optional kanaele As Integer() = Nothing)
        ' The next sample therefore starts again at x = 0.
        _messStart = Nothing
        If _marker IsNot Nothing Then _marker.StripWidth = 0

        For kanal As Integer = 1 To 4
            If chart.Series.IndexOf(StromSerie(kanal)) >= 0 Then chart.Series(StromSerie(kanal)).Points.Clear()
            If chart.Series.IndexOf(SpannungSerie(kanal)) >= 0 Then chart.Series(SpannungSerie(kanal)).Points.Clear()
        Next
        If _chartArea IsNot Nothing Then
            For Each fs In _fehlerLinien
                _chartArea.AxisX.StripLines.Remove(fs)
            Next
        End If
        _fehlerLinien.Clear()
        For kanal As Integer = 0 To 3
            _fehlerAktiv(kanal) = Nothing
            _fehlerStart(kanal) = 0
        Next
        ' Channel numbers here are 1-based. Passing Nothing gives an empty set, so no fault strips
        ' are drawn until a reset names some channels.
        _aktiveKanaele = New HashSet(Of Integer)(If(kanaele, New Integer() {}))
    End Sub

    ''' <summary>
    ''' Fügt einen Messwert (Ströme/Spannungen) je Kanal hinzu. Die Fehler-Anzeige (roter Streifen)
    ''' wird geführt, solange der Stromplan läuft, der Kanal aktiv ist und sein Betriebszustand 1 ist.
    ''' </summary>
    Public Sub MesswerteHinzufuegen(strom() As Double, spannung() As Double, Optional betriebszustand() As Integer = Nothing, Optional stromplanLaeuft As Boolean = False)
        If chart.Series.IndexOf(StromSerie(1)) < 0 Then Exit Sub
        ' The first sample after a reset sets the start time and so lands at x = 0.
        If Not _messStart.HasValue Then _messStart = Date.Now

        Dim sek As Double = (Date.Now - _messStart.Value).TotalSeconds
        MarkerAktualisieren(sek)

        For i As Integer = 0 To 3
            ' Shorter arrays leave the missing channels without a point for this time, and
            ' elements beyond the fourth are ignored.
            If strom IsNot Nothing AndAlso i < strom.Length Then chart.Series(StromSerie(i + 1)).Points.AddXY(sek, strom(i))
            If spannung IsNot Nothing AndAlso i < spannung.Length Then chart.Series(SpannungSerie(i + 1)).Points.AddXY(sek, spannung(i))
        Next

        For kanal As Integer = 0 To 3
            ' kanal is 0-based while _aktiveKanaele holds 1-based numbers, hence kanal + 1. A
            ' fault strip is only drawn or extended when all of these conditions hold for this
            ' sample.
            If stromplanLaeuft AndAlso _aktiveKanaele.Contains(kanal + 1) AndAlso betriebszustand IsNot Nothing AndAlso kanal < betriebszustand.Length AndAlso betriebszustand(kanal) = 1 Then
                FehlerLinieAktualisieren(kanal, sek)
            Else
                ' The strip stays in _fehlerLinien and on the axis. If the fault returns, a new
                ' strip is started.
                _fehlerAktiv(kanal) = Nothing              ' Anzeige stoppen; die Linie bleibt stehen
            End If
        Next
    End Sub

    ''' <summary>
    ''' Führt pro Kanal eine zusammenhängende Fehler-Linie, die wächst,
    ''' solange der Fehler anhält
    ''' </summary>
    Private Sub FehlerLinieAktualisieren(kanal As Integer, sekunden As Double)
        If _chartArea Is Nothing Then Exit Sub

        ' A new strip starts at the minimum width, so a fault seen in only one sample is still
        ' visible.
        If _fehlerAktiv(kanal) Is Nothing Then
            _fehlerStart(kanal) = sekunden
            Dim sl As New StripLine With {
                .BackColor = FehlerFarbe,
                .StripWidth = FehlerMindestbreite,
                .IntervalOffset = sekunden,
                .ToolTip = Lokalisierung.Txt("Leitungsbruch", "Open circuit")
            }
            _chartArea.AxisX.StripLines.Add(sl)
            _fehlerLinien.Add(sl)
            _fehlerAktiv(kanal) = sl
        Else
            ' Linie bis zur aktuellen Zeit verlängern
            _fehlerAktiv(kanal).StripWidth = Math.Max(sekunden - _fehlerStart(kanal), FehlerMindestbreite)
        End If
    End Sub

    Private Sub MarkerAktualisieren(sekunden As Double)
        If _marker Is Nothing Then Exit Sub
        If Not _markerSichtbar Then
            _marker.StripWidth = 0
            Exit Sub
        End If
        ' Breite: 1 % der Gesamtdauer, mindestens 1 s
        Dim breite As Double = If(_gesamtSekunden > 0, Math.Max(_gesamtSekunden * 0.01, 1), 1)
        _marker.StripWidth = breite
        _marker.IntervalOffset = Math.Max(0, sekunden - breite / 2)
    End Sub

    Public Sub MarkerAnzeigen()
        ' Only sets the flag. The marker appears with the next MesswerteHinzufuegen call.
        _markerSichtbar = True
    End Sub

    Public Sub MarkerAusblenden()
        _markerSichtbar = False
        ' The width is reset here so the marker disappears at once, without waiting for the next
        ' sample.
        If _marker IsNot Nothing Then _marker.StripWidth = 0
    End Sub

End Class
