Imports System.Reflection
Imports System.Windows.Forms.DataVisualization.Charting

<Collection("FenviLor")>
Public Class ChartTests

    ''' <summary>
    ''' Renders each point as "x:y" so whole series compare as string arrays.
    ''' </summary>
    Private Shared Function Punkte(serie As Series) As IEnumerable(Of String)
        Return serie.Points.Select(Function(p) $"{p.XValue}:{p.YValues(0)}")
    End Function

    <Fact>
    Public Sub PlanIsDrawnAsStepCurveAndLabelsReadAsHoursMinutesSeconds()
        Using uc As New StromplanChart(), form = Umgebung.Zeigen(uc)
            uc.StromplanSetzen({New ProfilSchritt(200D, TimeSpan.FromSeconds(20)), New ProfilSchritt(300D, TimeSpan.FromSeconds(15))})
            ' A step curve repeats each level at its start and end time: 200 for 0–20 s, then a
            ' vertical jump at 20 to 300 until 20+15 = 35.
            Assert.Equal({"0:200", "20:200", "20:300", "35:300"}, Punkte(uc.chart.Series("Stromplan")))

            ' 90061 s = 25·3600 + 60 + 1, so hours run past 24 instead of wrapping. The handler is
            ' private and found by name through reflection, so renaming it breaks this test.
            Dim beschriftung As New FormatNumberEventArgs(90061, "hms")
            GetType(StromplanChart).GetMethod("Chart_FormatNumber", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(uc, {uc.chart, beschriftung})
            Assert.Equal("25:01:01", beschriftung.LocalizedValue)
        End Using
    End Sub

    <Fact>
    Public Sub OpenCircuitOnARunningChannelOpensABandThatGrows()
        Using uc As New StromplanChart(), form = Umgebung.Zeigen(uc)
            uc.StromplanSetzen({New ProfilSchritt(200D, TimeSpan.FromSeconds(100))})
            uc.MesswerteReset({1, 3})
            uc.MarkerAnzeigen()
            Dim baender = uc.chart.ChartAreas(0).AxisX.StripLines
            Dim fehler = Function() baender.Where(Function(b) b.ToolTip IsNot Nothing).ToList()

            ' Channel 2 is not part of the run, and nothing counts while no plan runs.
            uc.MesswerteHinzufuegen({200, 0, 200, 0}, {0.4, 0, 0.4, 0}, {0, 1, 0, 3}, True)
            uc.MesswerteHinzufuegen({200, 0, 200, 0}, {0.4, 0, 0.4, 0}, {1, 0, 0, 3}, False)
            Assert.Empty(fehler())
            ' Channel 1 counts as part of the run, so both readings add a point even though no
            ' plan ran for the second.
            Assert.Equal(2, uc.chart.Series("Strom 1").Points.Count)

            uc.MesswerteHinzufuegen({0, 0, 200, 0}, {0, 0, 0.4, 0}, {1, 0, 0, 3}, True)
            Dim band = fehler().Single()
            ' The open circuit on channel 1 opens a band 0.5 wide at once.
            Assert.Equal(0.5, band.StripWidth)
            Threading.Thread.Sleep(1200)
            uc.MesswerteHinzufuegen({0, 0, 200, 0}, {0, 0, 0.4, 0}, {1, 0, 0, 3}, True)
            ' After 1.2 s the same band object is widened, not replaced, so its width tracks the
            ' fault's running time.
            Assert.Same(band, fehler().Single())
            Assert.InRange(band.StripWidth, 1.1, 3.0)

            ' A fault that ends and returns gets a band of its own; a reset takes all bands away.
            uc.MesswerteHinzufuegen({200, 0, 200, 0}, {0.4, 0, 0.4, 0}, {0, 0, 0, 3}, True)
            uc.MesswerteHinzufuegen({0, 0, 200, 0}, {0, 0, 0.4, 0}, {1, 0, 0, 3}, True)
            Assert.Equal(2, fehler().Count)
            ' The one band without a tooltip must have a positive width.
            Assert.True(baender.Single(Function(b) b.ToolTip Is Nothing).StripWidth > 0)
            uc.MesswerteReset({1})
            Assert.Empty(fehler())
            Assert.Equal(0, uc.chart.Series("Strom 1").Points.Count)
        End Using
    End Sub

    <Fact>
    Public Sub AxisLimitsAreRememberedForTheNextStart()
        Using fenster As New FenviLor()
            Umgebung.Zeigen(fenster)
            fenster.ucChart.StromAchseMax = 5000
            fenster.ucChart.SpannungAchseMax = 4
        End Using
        Using fenster As New FenviLor()
            Umgebung.Zeigen(fenster)
            Assert.Equal(5000, fenster.ucChart.StromAchseMax)
            ' The values set on the first window must come back in a new one, and the voltage
            ' limit must reach the secondary Y axis.
            Assert.Equal(4.0, fenster.ucChart.chart.ChartAreas(0).AxisY2.Maximum)
        End Using
    End Sub

End Class
