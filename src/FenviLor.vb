''' <summary>
''' Main window that ties the connection, plan designer, chart, status and export controls together,
''' stores settings and plans through Database, and checks the device firmware against a minimum
''' version and an online list. Measurement messages from the connection control flow through
''' Verbindung_MesswerteEmpfangen to the chart, status view, export and, during a run, the database.
''' _laufId and _laufStart are set when a run starts and cleared when it stops. The firmware flags
''' are cleared on every disconnect so the next connection is checked again. Startup order matters:
''' settings are restored before the change events that write them back are subscribed.
''' </summary>
Public Class FenviLor

    ''' <summary>
    ''' Stays Nothing until the background load started in FenviLor_Load finishes. While it is
    ''' Nothing the online comparison is skipped and tried again on later messages. Looked up by the
    ''' section keys "1k" and "4k".
    ''' </summary>
    Private _neuesteFirmwareVersionen As Dictionary(Of String, FirmwareOnline.FirmwareVersion)

    ''' <summary>
    ''' Settings key for the last used serial port, written on every connection change.
    ''' </summary>
    Private Const KeyPort As String = "Verbindung.Port"
    ''' <summary>
    ''' Settings key holding "1" if the connection was open at the last change and "0" if not;
    ''' startup reconnects only on "1".
    ''' </summary>
    Private Const KeyOffen As String = "Verbindung.Offen"

    ''' <summary>
    ''' Id of the database run being recorded; 0 means no run is open, and every check and reset
    ''' keys on that value.
    ''' </summary>
    Private _laufId As Long = 0
    ''' <summary>
    ''' Reference time for the elapsed seconds stored with each measurement of the current run.
    ''' </summary>
    Private _laufStart As Date
    ''' <summary>
    ''' Makes the minimum-version check run once per connection; cleared on disconnect.
    ''' </summary>
    Private _firmwareGeprueft As Boolean = False
    ''' <summary>
    ''' Makes the online version comparison run once per connection; cleared on disconnect.
    ''' </summary>
    Private _firmwareUpdateHinweisGezeigt As Boolean = False
    ''' <summary>
    ''' Last firmware button state (0 default, 1 up to date, 2 newer online), kept so
    ''' SpracheAnwenden can translate the button text again.
    ''' </summary>
    Private _firmwareButtonZustand As Integer = 0

    Private Const KeyChartStromMax As String = "Chart.StromAchseMax"
    Private Const KeyChartSpannungMax As String = "Chart.SpannungAchseMax"
    ''' <summary>
    ''' Default current axis maximum, used when no value is stored or the stored value is blank.
    ''' </summary>
    Private Const StandardStromAchseMax As Integer = 3000
    Private Const StandardSpannungAchseMax As Integer = 8

    ''' <summary>
    ''' Whether the last device type seen was single-channel, so channel 1 is pre-checked only when
    ''' that mode begins.
    ''' </summary>
    Private _einKanalModusAktiv As Boolean = False

    ''' <summary>
    ''' Database.Initialize must run first because the program list, the latest plan, the axis
    ''' limits and the connection settings all read from it.
    ''' </summary>
    Private Sub FenviLor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Installation.IconSetzen(Me)            ' Desktop-Icon + lokales Programmsymbol
        Database.Initialize()
        Lokalisierung.Laden()                  ' Spracheinstellung bucht Texte um
        ProgrammListeAktualisieren()
        NeuestenStromplanLaden()
        ' The connection control asks for the plan through this callback; a Nothing result means
        ' the start was refused and a message was already shown.
        ucVerbindung.StromplanProvider =
            Function() AktuellerStromplanHolen()

        AddHandler ucDesigner.ProfilGeaendert, AddressOf Designer_ProfilGeaendert
        ucChart.StromplanSetzen(ucDesigner.GetProfil())
        ' Restored before AchsenGeaendert is subscribed, so no change event raised while the
        ' stored limits are applied reaches Chart_AchsenGeaendert.
        AchsenGrenzenWiederherstellen()
        AddHandler ucChart.AchsenGeaendert, AddressOf Chart_AchsenGeaendert

        AddHandler ucVerbindung.LaufGestartet, AddressOf Verbindung_LaufGestartet
        AddHandler ucVerbindung.MesswerteEmpfangen, AddressOf Verbindung_MesswerteEmpfangen
        AddHandler ucVerbindung.LaufZustandGeaendert, AddressOf Verbindung_LaufZustandGeaendert

        ' Runs before VerbindungGeaendert is handled, so an automatic reconnect at startup does
        ' not rewrite the settings it just read. The status is refreshed explicitly on the next
        ' lines instead.
        VerbindungWiederherstellen()
        AddHandler ucVerbindung.VerbindungGeaendert, AddressOf Verbindung_ZustandGeaendert
        AddHandler ucVerbindung.FirmwareUpdateAngefordert, AddressOf Verbindung_FirmwareUpdateAngefordert
        VerbindungUiAktualisieren()

        SpracheAnwenden()                       ' UI an die aktuelle Sprache anpassen
        AddHandler Lokalisierung.SpracheGeaendert, Sub() SpracheAnwenden()

        ' Not awaited, so the form opens without waiting for the network; the result lands in
        ' _neuesteFirmwareVersionen later.
        Call FirmwareOnlinePruefungStartenAsync() 'prüft online, ob es ein neues Update gibt
    End Sub

    Private Sub FenviLor_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ucExport.AufzeichnungBeenden()          ' aktive Aufzeichnung sauber schließen
    End Sub

    ''' <summary>
    ''' After the form-wide pass, each control renews its own runtime texts. The state-dependent
    ''' texts (status label, start button, firmware button) are rebuilt from current state, because
    ''' their content depends on connection and firmware status.
    ''' </summary>
    Private Sub SpracheAnwenden()
        Lokalisierung.Anwenden(Me)
        ucZustand.SprachwahlSynchronisieren()   ' Firmware-Zustandstext (z. B. "neueste Version")
        ucVerbindung.SpracheAnwenden()          ' Verbindungstexte + Port-Liste inkl. Sprachpräfix
        ucDesigner.SpracheAnwenden()            ' Profiltabelle neu beschriften (Stromzeilen)
        ucChart.SpracheAnwenden()
        ucZustand.SpracheAnwenden()
        VerbindungUiAktualisieren()             ' Labels + Start-Button neu bestücken
        FirmwareButtonSetzen(_firmwareButtonZustand) ' Update-Button-Text neu übersetzen
    End Sub

    ''' <summary>
    ''' Returns the checked channels as 1-based numbers in ascending order. For example, with
    ''' channels 1 and 3 checked it returns {1, 3}. It returns an empty array when none are checked,
    ''' which btnStart_Click rejects.
    ''' </summary>
    Private Function AktiveKanaele() As Integer()
        Dim liste As New List(Of Integer)
        If chkKanal1.Checked Then liste.Add(1)
        If chkKanal2.Checked Then liste.Add(2)
        If chkKanal3.Checked Then liste.Add(3)
        If chkKanal4.Checked Then liste.Add(4)
        Return liste.ToArray()
    End Function

    ''' <summary>
    ''' When a run ends, the chart marker is hidden, the open database run is closed and the export
    ''' control is detached. The _laufId &gt; 0 guard keeps a repeated stop event from closing a run
    ''' twice.
    ''' </summary>
    Private Sub Verbindung_LaufZustandGeaendert(sender As Object, e As EventArgs)
        VerbindungUiAktualisieren()
        If Not ucVerbindung.Laeuft Then
            ucChart.MarkerAusblenden()
            If _laufId > 0 Then
                Database.LaufBeenden(_laufId)
                _laufId = 0
                ucExport.StromplanLaufId = 0
                ucExport.ListeAktualisieren()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The start button doubles as stop. During a run it is always enabled. Otherwise it needs a
    ''' connection. The channel boxes are locked while running so the selection cannot change under
    ''' an active run.
    ''' </summary>
    Private Sub VerbindungUiAktualisieren()
        lblStatus.Text = ucVerbindung.StatusText
        lblStatus.ForeColor = If(ucVerbindung.IstVerbunden, Color.Green, Color.Firebrick)
        ucExport.VerbindungAktualisieren(ucVerbindung.IstVerbunden)

        If ucVerbindung.Laeuft Then
            btnStart.Text = Lokalisierung.Txt("Stopp", "Stop")
            btnStart.Enabled = True
            KanaeleAktivieren(False)
        Else
            btnStart.Text = Lokalisierung.Txt("Aktuellen Stromplan auf KSQ-Unit starten",
                                             "Start current plan on KSQ unit")
            btnStart.Enabled = ucVerbindung.IstVerbunden
            KanaeleAktivieren(True)
        End If
    End Sub

    Private Sub KanaeleAktivieren(an As Boolean)
        chkKanal1.Enabled = an
        chkKanal2.Enabled = an
        chkKanal3.Enabled = an
        chkKanal4.Enabled = an
    End Sub

    ''' <summary>
    ''' The state is stored before the text is set so a language switch can repeat the call. Any
    ''' value other than 1 or 2, including 0, gives the fixed untranslated text.
    ''' </summary>
    Private Sub FirmwareButtonSetzen(zustand As Integer)
        _firmwareButtonZustand = zustand
        Select Case zustand
            Case 1 ' Firmware aktuell
                ucVerbindung.FirmwareUpdateText = Lokalisierung.Txt(
                    "KSQ Updater - Firmware aktuell",
                    "KSQ Updater - firmware up to date")
            Case 2 ' neuere Firmware online
                ucVerbindung.FirmwareUpdateText = Lokalisierung.Txt(
                    "KSQupdater - neue Firmwareversion verfügbar",
                    "KSQupdater - new firmware version available")
            Case Else
                ucVerbindung.FirmwareUpdateText = "KSQ Firmware Update"
        End Select
    End Sub

    ''' <summary>
    ''' The port list is refreshed first so the stored port can be matched against ports present
    ''' now. Reading AusgewaehlterPort back shows whether the assignment took. For example, a stored
    ''' "COM3" with only COM4 present reads back differently, so no connection is attempted.
    ''' </summary>
    Private Sub VerbindungWiederherstellen()
        ucVerbindung.PortsAktualisieren()
        Dim gemerkterPort As String = Database.EinstellungLesen(KeyPort, "")
        Dim portVorhanden = False
        If Not String.IsNullOrEmpty(gemerkterPort) Then
            ucVerbindung.AusgewaehlterPort = gemerkterPort
            portVorhanden = (ucVerbindung.AusgewaehlterPort = gemerkterPort)
        End If
        ' Beginn Verbindung wiederherstellen
        If Database.EinstellungLesen(KeyOffen, "0") = "1" Then
            ' verbinden
            If portVorhanden Then
                ucVerbindung.Verbinden(True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the port and the open flag on every change so the next start can restore them. On
    ''' disconnect it clears everything tied to the device: status view, current limit, both
    ''' firmware flags, the button state and the single-channel layout.
    ''' </summary>
    Private Sub Verbindung_ZustandGeaendert(sender As Object, e As EventArgs)
        Database.EinstellungSchreiben(KeyPort, ucVerbindung.AusgewaehlterPort)
        Database.EinstellungSchreiben(KeyOffen, If(ucVerbindung.IstVerbunden, "1", "0"))
        VerbindungUiAktualisieren()
        If Not ucVerbindung.IstVerbunden Then
            ucZustand.Leeren()
            ucDesigner.GeraeteGrenzeSetzen(Nothing)
            _firmwareGeprueft = False
            _firmwareUpdateHinweisGezeigt = False
            FirmwareButtonSetzen(0)
            ' A Nothing type number matches no device type, so all four channel boxes become
            ' visible again.
            KanalCheckboxenAktualisieren(Nothing)
        End If
    End Sub

    Private Sub Designer_ProfilGeaendert(sender As Object, e As EventArgs)
        ucChart.StromplanSetzen(ucDesigner.GetProfil())
    End Sub

    ''' <summary>
    ''' A missing or blank setting keeps the default. A non-blank value that Integer.TryParse cannot
    ''' read leaves 0, because TryParse sets its output to zero when parsing fails.
    ''' </summary>
    Private Sub AchsenGrenzenWiederherstellen()
        Dim strom As Integer = StandardStromAchseMax
        Dim strStrom As String = Database.EinstellungLesen(KeyChartStromMax, "")
        If Not String.IsNullOrWhiteSpace(strStrom) Then Integer.TryParse(strStrom, strom)

        Dim spannung As Integer = StandardSpannungAchseMax
        Dim strSpannung As String = Database.EinstellungLesen(KeyChartSpannungMax, "")
        If Not String.IsNullOrWhiteSpace(strSpannung) Then Integer.TryParse(strSpannung, spannung)

        ucChart.StromAchseMax = strom
        ucChart.SpannungAchseMax = spannung
    End Sub
    ''' <summary>
    ''' Writes both axis limits whenever the chart reports a change; AchsenGrenzenWiederherstellen
    ''' reads them back at the next start.
    ''' </summary>
    Private Sub Chart_AchsenGeaendert(sender As Object, e As EventArgs)
        Database.EinstellungSchreiben(KeyChartStromMax, ucChart.StromAchseMax.ToString())
        Database.EinstellungSchreiben(KeyChartSpannungMax, ucChart.SpannungAchseMax.ToString())
    End Sub


    ''' <summary>
    ''' Resets the chart series to the channels checked now and records the start time. It opens a
    ''' database run under the plan name shown in the combo box, and the export control gets that
    ''' id.
    ''' </summary>
    Private Sub Verbindung_LaufGestartet(sender As Object, e As EventArgs)
        ucChart.MesswerteReset(AktiveKanaele())
        ucChart.MarkerAnzeigen()
        _laufStart = DateTime.Now
        ' Lauf zum aktuellen Programm-Eintrag anlegen
        _laufId = Database.LaufBeginnen(cmbProgramme.Text.Trim())
        ucExport.StromplanLaufId = _laufId
    End Sub

    ''' <summary>
    ''' The status view is updated before the firmware checks below because they read
    ''' FirmwareBekannt and the version from it.
    ''' </summary>
    Private Sub Verbindung_MesswerteEmpfangen(sender As Object, e As KSQverbindung.MesswerteEventArgs)
        ucChart.MesswerteHinzufuegen(ChartWerteAufbereiten(e, e.Strom),
                                     ChartWerteAufbereiten(e, e.Spannung),
                                     BetriebszustaendeAufbereiten(e), ucVerbindung.Laeuft)
        ucZustand.Anzeigen(e)
        ucExport.MesswerteEmpfangen(e.Werte)      ' Übergabe der Messwerte an den Export
        ' Runs on the first message that carries a known firmware version and never again for this
        ' connection.
        If Not _firmwareGeprueft AndAlso ucZustand.FirmwareBekannt Then
            _firmwareGeprueft = True ' nur einmal vergleichen
            If ucZustand.FirmwareIstVeraltet Then FirmwareWarnungAnzeigen() 'Hinweis auf veraltete Firmware anzeigen
        End If

        ' Needs both the device version and the downloaded list. If either is missing, later
        ' messages retry. The flag is set inside FirmwareOnlineVergleichen only once a matching
        ' section is found.
        If Not _firmwareUpdateHinweisGezeigt AndAlso ucZustand.FirmwareBekannt AndAlso _neuesteFirmwareVersionen IsNot Nothing Then
            FirmwareOnlineVergleichen(e.Feld(1))
        End If

        ' Field 1 is used as the device type number. The current limit and the channel layout
        ' follow it on every message.
        GeraeteGrenzeAktualisieren(e.Feld(1))
        KanalCheckboxenAktualisieren(e.Feld(1))
        ' Stores a measurement only while a run is active and open in the database. The time is
        ' seconds since the start, for example 2.5 for a message 2500 ms in.
        If ucVerbindung.Laeuft AndAlso _laufId > 0 Then
            Dim zeit As Double = (DateTime.Now - _laufStart).TotalSeconds
            Database.MessungSpeichern(_laufId, zeit, e.Werte)
        End If
    End Sub


    ''' <summary>
    ''' Always returns four values, one per channel, with 0 for channels missing from werte. Fields
    ''' 29 to 32 hold the operating states of channels 1 to 4. A state of 3 or 4 forces the plotted
    ''' value to 0, and an unreadable state keeps the value. Example: werte {1.2, 0.8} with field 29
    ''' = "3" gives {0, 0.8, 0, 0}.
    ''' </summary>
    Private Shared Function ChartWerteAufbereiten(e As KSQverbindung.MesswerteEventArgs, werte As Double()) As Double()
        Dim roh(3) As Double
        For i = 0 To 3
            Dim wert As Double = If(werte IsNot Nothing AndAlso i < werte.Length, werte(i), 0)
            Dim betriebszustand As Integer
            If Integer.TryParse(e.Feld(29 + i).Trim(), betriebszustand) Then
                If betriebszustand = 3 OrElse betriebszustand = 4 Then wert = 0
            End If
            roh(i) = wert
        Next
        Return roh
    End Function


    ''' <summary>
    ''' Reads the same fields 29 to 32 as ChartWerteAufbereiten and returns -1 for any field that is
    ''' not an integer.
    ''' </summary>
    Private Shared Function BetriebszustaendeAufbereiten(e As KSQverbindung.MesswerteEventArgs) As Integer()
        Dim ergebnis(3) As Integer
        For i = 0 To 3
            Dim zustand As Integer
            ergebnis(i) = If(Integer.TryParse(e.Feld(29 + i).Trim(), zustand), zustand, -1)
        Next
        Return ergebnis
    End Function


    ''' <summary>
    ''' The checks run in order: outdated firmware, incomplete plan, device limit exceeded. The
    ''' first failure shows its message and returns Nothing, which stops the start.
    ''' </summary>
    Private Function AktuellerStromplanHolen() As List(Of ProfilSchritt)
        If ucZustand.FirmwareBekannt AndAlso ucZustand.FirmwareIstVeraltet Then
            ' veraltete Firmware -> starten ist zu gefährlich, erst updaten
            FirmwareWarnungAnzeigen()
            Return Nothing
        End If
        Dim validierung As String = Nothing
        If Not ucDesigner.IstGueltig(validierung) Then
            MessageBox.Show(validierung, Lokalisierung.Txt("Stromplan unvollständig", "Current plan incomplete"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return Nothing
        End If
        If ucDesigner.GrenzeUeberschritten Then
            ' mind. ein Schritt überschreitet die Obergrenze 
            MessageBox.Show(Lokalisierung.Txt(
                                "Der Stromplan kann nicht gestartet werden: An mindestens einem Schritt wird " &
                                "der für dieses Gerät zulässige Höchststrom überschritten (gelb markiert).",
                                "The current plan cannot be started: at least one step exceeds " &
                                "the maximum current permitted for this device (marked yellow)."),
                Lokalisierung.Txt("Höchststrom überschritten", "Maximum current exceeded"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return Nothing
        End If
        Return ucDesigner.GetProfil()
    End Function


    ''' <summary>
    ''' An unknown type number gives no value and removes the limit in the designer.
    ''' </summary>
    Private Sub GeraeteGrenzeAktualisieren(typnummer As String)
        Dim typ = Geraetetypen.GrenzeFuerTyp(typnummer)
        If typ.HasValue Then
            ' MaxStromA (in A, z.B. 3) wird in mA (z.B. 3000) umgerechnet.
            ucDesigner.GeraeteGrenzeSetzen(typ.Value.MaxStromA * 1000D)
        Else
            ucDesigner.GeraeteGrenzeSetzen(Nothing)
        End If
    End Sub


    ''' <summary>
    ''' Single-channel mode applies only when the type is known and reports one channel; unknown
    ''' types show all four boxes. Channels 2 to 4 are unchecked on every message in that mode.
    ''' Channel 1 is checked only on entering it, so a user who unchecks it is not overridden by the
    ''' next message.
    ''' </summary>
    Private Sub KanalCheckboxenAktualisieren(typnummer As String)
        Dim typ = Geraetetypen.GrenzeFuerTyp(typnummer)
        Dim einKanal As Boolean = typ.HasValue AndAlso typ.Value.Kanaele = 1

        chkKanal2.Visible = Not einKanal
        chkKanal3.Visible = Not einKanal
        chkKanal4.Visible = Not einKanal

        If einKanal Then
            chkKanal2.Checked = False
            chkKanal3.Checked = False
            chkKanal4.Checked = False
            If Not _einKanalModusAktiv Then
                chkKanal1.Checked = True   ' nur beim Aktivieren vorbelegen, damit die Auswahl weiter per Hand veränderbar bleibt
            End If
        End If
        _einKanalModusAktiv = einKanal
    End Sub

    ''' <summary>
    ''' Versions are shown as V_major_minor. For example, major 1 and minor 4 become "V_1_4".
    ''' </summary>
    Private Sub FirmwareWarnungAnzeigen()
        Dim aktuell As String = String.Format("V_{0}_{1}", ucZustand.FirmwareHauptversion, ucZustand.FirmwareMinorversion)
        Dim erforderlich As String = String.Format("V_{0}_{1}", Zustandsuebersicht.FirmwareMindestHauptversion,
                                                   Zustandsuebersicht.FirmwareMindestMinorversion)
        MessageBox.Show(Me, Lokalisierung.Txt(
                            "Die Firmwareversion des angeschlossenen Geräts (" & aktuell & ") ist veraltet " &
                            "und muss aktualisiert werden." & vbCrLf & vbCrLf &
                            "Mindestens erforderliche Version: " & erforderlich & vbCrLf & vbCrLf &
                            "Ein Stromplan kann erst nach einem erfolgreichen Firmware-Update gestartet werden. " &
                            "Das Update kann über den Button ""KSQ Firmware Update"" gestartet werden.",
                            "The firmware version of the connected device (" & aktuell & ") is outdated " &
                            "and must be updated." & vbCrLf & vbCrLf &
                            "Minimum required version: " & erforderlich & vbCrLf & vbCrLf &
                            "A current plan can only be started after a successful firmware update. " &
                            "The update can be started with the ""KSQ Firmware Update"" button."),
            Lokalisierung.Txt("Firmware veraltet", "Firmware outdated"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>
    ''' The port is released before the updater dialog opens, because the updater gets the same port
    ''' name. The connection is reopened afterwards only if it was open before. Using disposes the
    ''' dialog once it closes.
    ''' </summary>
    Private Sub KSQupdaterOeffnen()
        Dim warOffen As Boolean = ucVerbindung.IstVerbunden
        Dim portName As String = ucVerbindung.AusgewaehlterPort

        If warOffen Then ucVerbindung.Trennen()

        Using updater As New KSQupdater(portName)
            updater.ShowDialog(Me)
        End Using

        ' nach Update: Verbindung wiederherstellen
        If warOffen Then ucVerbindung.Verbinden(True)
    End Sub

    ''' <summary>
    ''' Single-channel devices are compared against section "1k" and all others against "4k". An
    ''' unknown type or a missing section returns without setting the flag, so the comparison is
    ''' retried. A newer online version gives button state 2, otherwise state 1.
    ''' </summary>
    Private Sub FirmwareOnlineVergleichen(typnummer As String)
        Dim typ = Geraetetypen.GrenzeFuerTyp(typnummer)
        If Not typ.HasValue Then Exit Sub

        Dim sektion = If(typ.Value.Kanaele = 1, "1k", "4k")
        Dim online As FirmwareOnline.FirmwareVersion
        If _neuesteFirmwareVersionen.TryGetValue(sektion, online) Then
            _firmwareUpdateHinweisGezeigt = True ' nur einmaliger Vergleich
            Dim lokal = New FirmwareOnline.FirmwareVersion(ucZustand.FirmwareHauptversion, ucZustand.FirmwareMinorversion)
            FirmwareButtonSetzen(If(online.IstNeuerAls(lokal), 2, 1)) ' 1 = aktuell, 2 = neuere online
        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the combo list from the database inside BeginUpdate/EndUpdate. If auswahl is not
    ''' among the names, it is still shown as text.
    ''' </summary>
    Private Sub ProgrammListeAktualisieren(Optional auswahl As String = Nothing)
        Dim namen = Database.GetProgrammNamen()
        cmbProgramme.BeginUpdate()
        cmbProgramme.Items.Clear()
        cmbProgramme.Items.AddRange(namen.ToArray())
        cmbProgramme.EndUpdate()
        If auswahl IsNot Nothing Then
            cmbProgramme.SelectedItem = auswahl
            If cmbProgramme.SelectedIndex < 0 Then cmbProgramme.Text = auswahl
        End If
    End Sub

    ''' <summary>
    ''' Loads the plan whose name Database.GetNeuesterProgrammName returns into the designer and
    ''' shows that name. An empty or Nothing name leaves the designer unchanged.
    ''' </summary>
    Private Sub NeuestenStromplanLaden()
        Dim name As String = Database.GetNeuesterProgrammName()
        If Not String.IsNullOrEmpty(name) Then
            ucDesigner.SetProfil(Database.ProgrammLaden(name))
            cmbProgramme.SelectedItem = name
            If cmbProgramme.SelectedIndex < 0 Then cmbProgramme.Text = name
        End If
    End Sub

    ''' <summary>
    ''' InputBox returns an empty string on Cancel, which ends here after trimming. The new name is
    ''' only placed in the combo box; nothing is stored until btnSpeichern_Click.
    ''' </summary>
    Private Sub btnNeu_Click(sender As Object, e As EventArgs) Handles btnNeu.Click
        Dim name As String = InputBox(Lokalisierung.Txt("Name für den neuen Stromplan:", "Name for the new current plan:"),
            Lokalisierung.Txt("Neuer Stromplan", "New current plan")).Trim()
        If name.Length = 0 Then Exit Sub
        If Database.ProgrammExistiert(name) Then
            MessageBox.Show(Lokalisierung.Txt(
                "Ein Stromplan """ & name & """ existiert bereits. Bitte einen anderen Namen wählen.",
                "A current plan """ & name & """ already exists. Please choose a different name."),
                Lokalisierung.Txt("Name vergeben", "Name already taken"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If
        ' zurücksetzen -> zeile anlegen
        ucDesigner.Zuruecksetzen()
        cmbProgramme.Text = name
        ucDesigner.Focus()
    End Sub

    ''' <summary>
    ''' The combo text must name a stored plan; free text that matches none is rejected.
    ''' </summary>
    Private Sub btnLaden_Click(sender As Object, e As EventArgs) Handles btnLaden.Click
        Dim key As String = cmbProgramme.Text.Trim()

        If key.Length = 0 OrElse Not Database.ProgrammExistiert(key) Then
            MessageBox.Show(Lokalisierung.Txt(
                                "Bitte einen gespeicherten Stromplan aus der Liste auswählen.",
                                "Please select a saved current plan from the list."),
                Lokalisierung.Txt("Kein Stromplan gewählt", "No current plan selected"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If

        ucDesigner.SetProfil(Database.ProgrammLaden(key))   ' lädt Schritte und prüft sie gegen die Grenze
    End Sub

    ''' <summary>
    ''' The steps run in order: name present, plan valid, overwrite confirmed if the name exists.
    ''' Only then is the plan saved, and the list is reloaded with that name selected.
    ''' </summary>
    Private Sub btnSpeichern_Click(sender As Object, e As EventArgs) Handles btnSpeichern.Click

        Dim key As String = cmbProgramme.Text.Trim()
        If key.Length = 0 Then
            MessageBox.Show(Lokalisierung.Txt(
                                "Bitte einen Namen für den Stromplan eingeben (Button ""Neuer Stromplan"").",
                                "Please enter a name for the current plan (button ""New current plan"")."),
                Lokalisierung.Txt("Name fehlt", "Name missing"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            cmbProgramme.Focus()
            Exit Sub
        End If
        Dim validierung As String = Nothing
        If Not ucDesigner.IstGueltig(validierung) Then
            MessageBox.Show(validierung, Lokalisierung.Txt("Stromplan unvollständig", "Current plan incomplete"),
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        If Database.ProgrammExistiert(key) Then
            If MessageBox.Show(Lokalisierung.Txt(
                                   "Ein Stromplan """ & key & """ existiert bereits. Überschreiben?",
                                   "A current plan """ & key & """ already exists. Overwrite?"),
                Lokalisierung.Txt("Überschreiben?", "Overwrite?"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then
                Exit Sub
            End If
        End If
        Database.ProgrammSpeichern(key, ucDesigner.GetProfil())
        ProgrammListeAktualisieren(key)
        MessageBox.Show(Lokalisierung.Txt("Stromplan """ & key & """ gespeichert.",
                                          "Current plan """ & key & """ saved."),
            Lokalisierung.Txt("Gespeichert", "Saved"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
    End Sub

    ''' <summary>
    ''' After confirmation the plan is removed and the list reloaded with an empty selection; the
    ''' designer keeps its current steps.
    ''' </summary>
    Private Sub btnLoeschen_Click(sender As Object, e As EventArgs) Handles btnLoeschen.Click
        Dim key As String = cmbProgramme.Text.Trim()
        If key.Length = 0 OrElse Not Database.ProgrammExistiert(key) Then
            MessageBox.Show(Lokalisierung.Txt(
                                "Bitte einen gespeicherten Stromplan aus der Liste auswählen.",
                                "Please select a saved current plan from the list."),
                Lokalisierung.Txt("Kein Stromplan gewählt", "No current plan selected"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If
        If MessageBox.Show(Lokalisierung.Txt(
                               "Stromplan """ & key & """ wirklich löschen?",
                               "Really delete current plan """ & key & """?"),
            Lokalisierung.Txt("Löschen?", "Delete?"), MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> DialogResult.Yes Then
            Exit Sub
        End If
        Database.ProgrammLoeschen(key)
        cmbProgramme.Text = ""
        ProgrammListeAktualisieren()
    End Sub

    Private Sub ucVerbindung_Load(sender As Object, e As EventArgs) Handles ucVerbindung.Load

    End Sub

    ''' <summary>
    ''' The result is assigned after the await; until then the field keeps its previous value,
    ''' Nothing at startup.
    ''' </summary>
    Private Async Function FirmwareOnlinePruefungStartenAsync() As Task
        _neuesteFirmwareVersionen = Await FirmwareOnline.NeuesteVersionenLadenAsync()
    End Function

    ''' <summary>
    ''' Async Sub because it is an event handler. A click during a run stops it. Otherwise it needs
    ''' a connection and at least one checked channel before the start is handed to the connection
    ''' control.
    ''' </summary>
    Private Async Sub btnStart_Click(sender As Object, e As EventArgs) Handles btnStart.Click
        If ucVerbindung.Laeuft Then
            ucVerbindung.Stoppen()
            Exit Sub
        End If
        If Not ucVerbindung.IstVerbunden Then
            MessageBox.Show(Lokalisierung.Txt("Bitte zuerst mit der KSQ-Unit verbinden.",
                                              "Please connect to the KSQ unit first."),
                Lokalisierung.Txt("Nicht verbunden", "Not connected"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If
        Dim kanaele() As Integer = AktiveKanaele()
        If kanaele.Length = 0 Then
            MessageBox.Show(Lokalisierung.Txt("Bitte mindestens einen Kanal auswählen.",
                                              "Please select at least one channel."),
                Lokalisierung.Txt("Kein Kanal", "No channel"), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End If

        Await ucVerbindung.StromplanStartenAsync(kanaele)
    End Sub

    ''' <summary>
    ''' The updater opens even if the user declined the download, because the download method just
    ''' returns in that case.
    ''' </summary>
    Private Async Sub Verbindung_FirmwareUpdateAngefordert(sender As Object, e As EventArgs)
        'aktuelle Firmware vom Server laden & in Ordner legen
        Await FirmwareHerunterladenVorUpdateAsync()
        'aufruf KSQupdater:
        KSQupdaterOeffnen()
    End Sub


    ''' <summary>
    ''' Asks before downloading and shows the target folder from
    ''' FirmwareOnline.FirmwareDownloadOrdner.
    ''' </summary>
    Private Async Function FirmwareHerunterladenVorUpdateAsync() As Task
        ' Download nur nach Bestätigung durch den Benutzer

        Dim antwort = MessageBox.Show(Me, Lokalisierung.Txt(
                                          "Es wird jetzt die aktuelle Firmware vom Server heruntergeladen und im Ordner" &
                                          vbCrLf & FirmwareOnline.FirmwareDownloadOrdner & vbCrLf & vbCrLf &
                                          "gespeichert. Windows kann dabei eine Sicherheitsabfrage anzeigen, die bitte " &
                                          "bestätigt werden muss." & vbCrLf & vbCrLf &
                                          "Jetzt herunterladen?",
                                          "The current firmware will now be downloaded from the server and saved in the folder" &
                                          vbCrLf & FirmwareOnline.FirmwareDownloadOrdner & vbCrLf & vbCrLf &
                                          "Windows may display a security prompt, which must be confirmed." & vbCrLf & vbCrLf &
                                          "Download now?"),
            Lokalisierung.Txt("Firmware herunterladen", "Download firmware"), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        ' Any answer other than Yes skips the download.
        If antwort <> DialogResult.Yes Then Exit Function

        Await FirmwareOnline.AktuelleFirmwareHerunterladenAsync()

    End Function

End Class
