''' <summary>
''' Drives the main window FenviLor against a simulated device line, Geraeteleitung, on the program
''' port. The tests check connecting, reading device state, refusing a start, running a current plan
''' and aborting a run. Each test reads the frames the window sent with leitung.Gesendet() and the
''' dialog titles that DialogeBeantworten collects, and compares them with the expected ones. The
''' Collection attribute stops xUnit from running these tests in parallel, because they share the
''' stored settings and one port.
''' </summary>
<Collection("FenviLor")>
Public Class VerbindungTests

    ''' <summary>
    ''' xUnit builds a new instance before each test, so every test starts with the German
    ''' environment and Verbindung.Offen set to "1", which makes the window connect on its own at
    ''' start.
    ''' </summary>
    Public Sub New()
        Umgebung.Deutsch()
        Database.EinstellungSchreiben("Verbindung.Port", Geraeteleitung.ProgrammPort)
        Database.EinstellungSchreiben("Verbindung.Offen", "1")
    End Sub

    <Fact>
    Public Sub ConnectionReturnsAtStartPollsReadingsAndShowsTheUnit()
        Using leitung As New Geraeteleitung(typ:="1300", zustaende:="0&1&3&4"), fenster As New FenviLor()
            Umgebung.Zeigen(fenster)
            Dim zustand = fenster.ucZustand
            ' The type number only appears once a first reading has arrived, so the asserts below
            ' only run after the window has read the device.
            Umgebung.Warten(Function() zustand.txtTypnummer.Text = "1300")

            Assert.StartsWith("verbunden (" & Geraeteleitung.ProgrammPort, fenster.lblStatus.Text)
            Assert.Equal("Trennen", fenster.ucVerbindung.btnVerbinden.Text)
            Assert.Contains("!+x?0000000000x", leitung.Gesendet())
            ' The four state codes in the simulated frame, 0&1&3&4, must show in channel order as
            ' these four texts.
            Assert.Equal({"i.O.", "Leitungsbruch", "Kanal aus", "Timer aus"}, {zustand.txtBetriebK1, zustand.txtBetriebK2, zustand.txtBetriebK3, zustand.txtBetriebK4}.Select(Function(t) t.Text))
            ' Only the first three channels are checked for colour.
            Assert.Equal({Color.Green, Color.Red, Color.Gray}, {zustand.txtBetriebK1, zustand.txtBetriebK2, zustand.txtBetriebK3}.Select(Function(t) t.ForeColor))
            Assert.Equal("SN42", zustand.txtSeriennummer.Text)
            Assert.Equal("Der maximal mögliche Strom für das angeschlossene Gerät beträgt 3000 mA, die maximale Ausgangsspannung beträgt 10 V.", zustand.lblGrenzwerte.Text)
            Assert.Equal((3, 21), (zustand.FirmwareHauptversion, zustand.FirmwareMinorversion))
            ' A 1-channel unit leaves channel 1 only, and checks it.
            Assert.False(fenster.chkKanal2.Visible OrElse fenster.chkKanal4.Visible)
            Assert.True(fenster.chkKanal1.Checked)

            ' The same button, now labelled "Trennen", disconnects. The window must then clear the
            ' fields, reset the firmware to (-1, -1), show all channel boxes again and store "0"
            ' so the next start does not connect.
            fenster.ucVerbindung.btnVerbinden.PerformClick()
            Assert.False(fenster.ucVerbindung.IstVerbunden)
            Assert.Equal("getrennt", fenster.lblStatus.Text)
            Assert.Equal("", zustand.txtTypnummer.Text)
            Assert.Equal((-1, -1), (zustand.FirmwareHauptversion, zustand.FirmwareMinorversion))
            Assert.True(fenster.chkKanal4.Visible)
            Assert.Equal("0", Database.EinstellungLesen("Verbindung.Offen"))
        End Using
    End Sub

    <Fact>
    Public Sub OutdatedFirmwareWarnsOnceAndBlocksAStart()
        Using leitung As New Geraeteleitung(firmware:="V_3_19"), fenster As New FenviLor()
            ' The answer list is set up before the window is shown, so the firmware warning raised
            ' at connect is answered and its title recorded.
            Dim titel = Umgebung.DialogeBeantworten("OK")
            Umgebung.Zeigen(fenster)
            Umgebung.Warten(Function() titel.Count = 1)
            Assert.Equal("Firmware veraltet", titel(0))
            Assert.True(fenster.ucZustand.FirmwareIstVeraltet)

            ' With a valid plan and a checked channel, only the firmware check is left to block
            ' the start, and it must warn a second time.
            fenster.ucDesigner.SetProfil({New ProfilSchritt(100D, TimeSpan.FromSeconds(5))})
            fenster.chkKanal1.Checked = True
            titel = Umgebung.DialogeBeantworten("OK")
            fenster.btnStart.PerformClick()
            Umgebung.Warten(Function() titel.Count = 1)
            Assert.Equal("Firmware veraltet", titel(0))
            Assert.False(fenster.ucVerbindung.Laeuft)
            Assert.DoesNotContain(leitung.Gesendet(), Function(b) b.StartsWith("!+5"))

            ' A firmware label that cannot be read forgets the version of the one before.
            leitung.Frame = Geraeteleitung.Messwerte("4035", "V_x", "0&3&0&3")
            ' Once the window takes the new frame, the known version is dropped.
            Umgebung.Warten(Function() Not fenster.ucZustand.FirmwareBekannt)
            Assert.False(fenster.ucZustand.FirmwareIstVeraltet)
            Assert.Equal((-1, -1), (fenster.ucZustand.FirmwareHauptversion, fenster.ucZustand.FirmwareMinorversion))
        End Using
    End Sub

    ' Shows the main window and waits until it is connected and has a first reading.
    Private Shared Sub Verbunden(fenster As FenviLor)
        Umgebung.Zeigen(fenster)
        ' Waiting for both an enabled Start button and a known firmware makes sure a first reading
        ' has been taken.
        Umgebung.Warten(Function() fenster.btnStart.Enabled AndAlso fenster.ucZustand.FirmwareBekannt)
    End Sub

    <Fact>
    Public Sub StartIsRefusedWithoutChannelCompletePlanOrWithinTheDeviceLimit()
        Using leitung As New Geraeteleitung(), fenster As New FenviLor()
            Verbunden(fenster)
            ' With the plan cleared, the second click fails on the plan and not on the channel.
            ' The three OK answers are used one per refusal, in click order.
            fenster.ucDesigner.Zuruecksetzen()
            Dim titel = Umgebung.DialogeBeantworten("OK", "OK", "OK")
            fenster.btnStart.PerformClick()
            fenster.chkKanal1.Checked = True
            fenster.btnStart.PerformClick()
            ' 351 mA is above the limit of the default simulated device, so this third click fails
            ' on the current.
            fenster.ucDesigner.SetProfil({New ProfilSchritt(351D, TimeSpan.FromSeconds(5))})
            fenster.btnStart.PerformClick()
            Assert.Equal({"Kein Kanal", "Stromplan unvollständig", "Höchststrom überschritten"}, titel)
            Assert.False(fenster.ucVerbindung.Laeuft)
            Assert.DoesNotContain(leitung.Gesendet(), Function(b) b.StartsWith("!+5"))
        End Using
    End Sub

    <Fact>
    Public Sub PlanRunsOnTheCheckedChannelsIsStoredAndSwitchesOff()
        Using leitung As New Geraeteleitung(), fenster As New FenviLor()
            Verbunden(fenster)
            fenster.cmbProgramme.Text = "Zweistufig"
            fenster.ucDesigner.SetProfil({New ProfilSchritt(200D, TimeSpan.FromSeconds(2)), New ProfilSchritt(300D, TimeSpan.FromSeconds(3))})
            fenster.chkKanal1.Checked = True
            fenster.chkKanal3.Checked = True

            fenster.btnStart.PerformClick()
            Assert.True(fenster.ucVerbindung.Laeuft)
            Assert.Equal("Stopp", fenster.btnStart.Text)
            ' The longer wait limit allows for the plan, whose steps last five seconds in total.
            Umgebung.Warten(Function() Not fenster.ucVerbindung.Laeuft, 20)

            Assert.Equal({"!+5I0101000200x", "!+5T1010000005x", "!+5I0101000300x", "!+5T1010000003x", "!+5T1010000000x"},
                         leitung.Gesendet().Where(Function(b) b.StartsWith("!+5")))
            Dim lauf = Database.GetLaeufe().First()
            Assert.Equal("Zweistufig", lauf.Name)
            Dim csv = Path.Combine(Umgebung.Ordner, "lauf.csv")
            Database.LaufExportieren(lauf.Id, csv)
            ' A CSV with more than one line holds rows past the first, which means readings were
            ' stored.
            Assert.True(File.ReadAllLines(csv).Length > 1, "no readings stored")
        End Using
    End Sub

    <Fact>
    Public Sub StopEndsTheRunAndWrongConfirmationsAbortIt()
        Using leitung As New Geraeteleitung(), fenster As New FenviLor()
            Verbunden(fenster)
            fenster.ucDesigner.SetProfil({New ProfilSchritt(100D, TimeSpan.FromSeconds(60))})
            fenster.chkKanal2.Checked = True
            fenster.btnStart.PerformClick()
            ' The test waits for the first time frame so that the stop lands in the middle of a
            ' running plan.
            Umgebung.Warten(Function() leitung.Gesendet().Any(Function(b) b.StartsWith("!+5T")))
            ' While a plan runs, the Start button acts as Stopp.
            fenster.btnStart.PerformClick()
            Umgebung.Warten(Function() Not fenster.ucVerbindung.Laeuft)
            Assert.Equal("!+5T0100000000x", leitung.Gesendet().Last(Function(b) b.StartsWith("!+5")))

            ' From now on the simulated device confirms with a wrong answer, so the window must
            ' abort with an "Fehler" dialog.
            leitung.FalscheBestaetigung = "SFALSCHE"
            Dim titel = Umgebung.DialogeBeantworten("OK")
            fenster.btnStart.PerformClick()
            Umgebung.Warten(Function() titel.Count = 1, 20)
            Assert.Equal("Fehler", titel(0))
            Assert.False(fenster.ucVerbindung.Laeuft)
            ' Three tries of the current command, then three of the switch-off.
            Dim strom = "!+5I0010000100x", aus = "!+5T0100000000x"
            ' The first three frames come from the run stopped above, which sent I, then T, then
            ' the switch-off. The six frames after them come from the aborted run.
            Assert.Equal({strom, "!+5T0100000100x", aus, strom, strom, strom, aus, aus, aus}, leitung.Gesendet().Where(Function(b) b.StartsWith("!+5")))
        End Using
    End Sub

End Class
