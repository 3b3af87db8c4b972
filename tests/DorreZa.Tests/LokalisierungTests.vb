''' <summary>
''' Checks switching the display language at run time. Choosing English on the state panel
''' retranslates texts across the window's panels and is stored, so a new window opens in English,
''' and switching back restores German. A second test applies Lokalisierung to plain labels and
''' expects known texts to translate both ways while unknown ones stay as they are.
''' </summary>
<Collection("FenviLor")>
Public Class LokalisierungTests

    <Fact>
    Public Sub EnglishAndBackRetranslatesEveryPanelAndIsRemembered()
        Umgebung.Deutsch()
        Using fenster As New FenviLor()
            Umgebung.Zeigen(fenster)
            fenster.ucZustand.rbEnglisch.Checked = True
            ' The chart label is compared only up to its first colon.
            Assert.Equal({"New current plan", "Delete 10 oldest runs", "Refresh ports", "Type no.:", "Current [mA]", "Current [mA]", "Current axis max"},
                         {fenster.btnNeu.Text, fenster.ucExport.btnAelteste10Loeschen.Text, fenster.ucVerbindung.btnRefresh.Text, fenster.ucZustand.lblTypnummer.Text,
                          fenster.ucDesigner.colStrom.HeaderText, fenster.ucChart.chart.ChartAreas(0).AxisY.Title, fenster.ucChart.lblStromMax.Text.Split(":"c)(0)})
        End Using
        Using fenster As New FenviLor()
            Umgebung.Zeigen(fenster)
            ' A fresh window starts in English, read back from the stored setting.
            Assert.True(fenster.ucZustand.rbEnglisch.Checked)
            Assert.Equal("Start current plan on KSQ unit", fenster.btnStart.Text)
            fenster.ucZustand.rbDeutsch.Checked = True
            Assert.Equal({"Neuer Stromplan", "Ports aktualisieren", "Strom [mA]", "Aktuellen Stromplan auf KSQ-Unit starten"},
                         {fenster.btnNeu.Text, fenster.ucVerbindung.btnRefresh.Text, fenster.ucChart.chart.ChartAreas(0).AxisY.Title, fenster.btnStart.Text})
        End Using
        Assert.Equal("de", Database.EinstellungLesen("Anzeige.Sprache"))
    End Sub

    <Fact>
    Public Sub TableTranslatesKnownTextsThereAndBack()
        Umgebung.Deutsch()
        Dim bekannt As New Label() With {.Text = "Speichern"}
        Dim unbekannt As New Label() With {.Text = "Sonstwas"}
        Dim panel As New Panel()
        panel.Controls.AddRange({bekannt, unbekannt})

        Lokalisierung.AktuelleSprache = AnzeigeSprache.Englisch
        Lokalisierung.Anwenden(panel)
        Assert.Equal({"Save", "Sonstwas"}, {bekannt.Text, unbekannt.Text})
        ' Applying English again leaves "Save" unchanged instead of altering text that is already
        ' translated.
        Lokalisierung.Anwenden(panel)
        Assert.Equal("Save", bekannt.Text)
        Lokalisierung.AktuelleSprache = AnzeigeSprache.Deutsch
        Lokalisierung.Anwenden(panel)
        Assert.Equal({"Speichern", "Sonstwas"}, {bekannt.Text, unbekannt.Text})
    End Sub

End Class
