' Drives a serial link to a multi-channel current source unit. The user picks and opens a port, a
' timer then polls measurement lines, and a current plan can be run step by step on selected
' channels. All port traffic passes through SchreibenUndLesen under one lock, so background polls
' and plan commands never interleave on the wire. Poll replies framed by '#' and '$' are split at
' '&' into MesswerteEventArgs and raised as MesswerteEmpfangen. A plan needs StromplanProvider set
' and an open port, sends current and remaining-time commands that must be echoed back, and zeroes
' the time on its channels however it ends.
Imports System.Text
Imports System.Threading

Public Class KSQverbindung

    ' -------------------------------------------------------------------
    '  PROTOKOLLWERTE
    ' -------------------------------------------------------------------

    Public Const BaudRate As Integer = 19200
    ''' <summary>
    ''' Used as the wait between retries and after every confirmed command, so each command takes at
    ''' least this long.
    ''' </summary>
    Public Const PauseMs As Integer = 500
    ''' <summary>
    ''' Total budget for one reply, not per character; SchreibenUndLesen checks it between
    ''' single-character reads.
    ''' </summary>
    Public Const AntwortTimeoutMs As Integer = 2000

    ' Sende-/Wiederholversuche bei fehlgeschlagener Bestätigung.
    Public Const MaxVersuche As Integer = 3

    ''' <summary>
    ''' If a previous poll is still running, MesswerteAbfragenAsync returns at once, so slow replies
    ''' drop ticks rather than queue them.
    ''' </summary>
    Private Async Sub timerPoll_Tick(sender As Object, e As EventArgs) Handles timerPoll.Tick
        Await MesswerteAbfragenAsync()
    End Sub
    Public Event MesswerteEmpfangen As EventHandler(Of MesswerteEventArgs)

    ''' <summary>
    ''' Werte keeps the split fields including the framing, so Werte(0) starts with '#' and the last
    ''' field ends with '$'; Strom comes from fields 2 to 5 and Spannung from fields 11 to 14.
    ''' </summary>
    Public Class MesswerteEventArgs
        Inherits EventArgs

        ''' <summary>Vollständige Datenzeile, '$' am Ende, alle Felder als Text.</summary>
        Public ReadOnly Werte() As String

        ''' <summary>Strom je Kanal.</summary>
        Public ReadOnly Strom() As Double

        ''' <summary>Spannung je Kanal.</summary>
        Public ReadOnly Spannung() As Double

        Public Sub New(werte() As String, strom() As Double, spannung() As Double)
            Me.Werte = werte
            Me.Strom = strom
            Me.Spannung = spannung
        End Sub

        ''' <summary>Roher Feldtext an Position index (ohne Kommaumrechnung).</summary>
        Public Function Feld(index As Integer) As String
            ' An index out of range or a missing array yields an empty string instead of an
            ' exception.
            If Werte IsNot Nothing AndAlso index >= 0 AndAlso index < Werte.Length Then
                Return Werte(index)
            End If
            Return ""
        End Function
    End Class
    Public Event LaufGestartet As EventHandler

    ' Meldet Start und Ende eines Stromplans.
    Public Event LaufZustandGeaendert As EventHandler
    Private _StromplanProvider As Func(Of List(Of ProfilSchritt))

    ' Liefert den auszuführenden Stromplan. Muss vor StromplanStartenAsync
    ' gesetzt sein.
    <System.ComponentModel.Browsable(False),
     System.ComponentModel.DesignerSerializationVisibility(
         System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property StromplanProvider As Func(Of List(Of ProfilSchritt))
        Get
            Return _StromplanProvider
        End Get
        Set(value As Func(Of List(Of ProfilSchritt)))
            _StromplanProvider = value
        End Set
    End Property
    Public Event VerbindungGeaendert As EventHandler

    Public ReadOnly Property IstVerbunden As Boolean
        Get
            Return serialPort IsNot Nothing AndAlso serialPort.IsOpen
        End Get
    End Property

    ''' <summary>Vom Anwender im Port-Dropdown gewählter Port (ohne Verbindungsaufbau).</summary>
    <System.ComponentModel.Browsable(False),
     System.ComponentModel.DesignerSerializationVisibility(
         System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property AusgewaehlterPort As String
        Get
            Return If(TryCast(cmbPorts.SelectedItem, String), "")
        End Get
        Set(value As String)
            ' Values not in the current list are ignored, so the list must be filled
            ' (PortsAktualisieren) before a saved port name is restored.
            If Not String.IsNullOrEmpty(value) AndAlso cmbPorts.Items.Contains(value) Then
                cmbPorts.SelectedItem = value
            End If
        End Set
    End Property

    Public ReadOnly Property Laeuft As Boolean
        Get
            Return _laeuft
        End Get
    End Property

    ''' <summary>Fertiger Status-Text zur Anzeige (Verbindungszustand).</summary>
    Public ReadOnly Property StatusText As String
        Get
            ' Reflects only the connection state, not whether a plan is running.
            Dim verbindung As String
            If IstVerbunden Then
                verbindung = Lokalisierung.Txt(
                    $"verbunden ({serialPort.PortName}, {BaudRate} Baud)",
                    $"connected ({serialPort.PortName}, {BaudRate} baud)")
            Else
                verbindung = Lokalisierung.Txt("getrennt", "disconnected")
            End If
            Return verbindung
        End Get
    End Property

    Private Sub KSQverbindung_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Skipped in the designer so no ports are enumerated at design time.
        If DesignMode Then Return
        PortsAktualisieren()
        StatusAnzeigen()
    End Sub

    ''' <summary>Listet alle aktuell verfügbaren seriellen Ports in der Auswahl.</summary>
    Public Sub PortsAktualisieren()
        ' Clearing the list drops the selection, so it is remembered and restored; if that port is
        ' gone the first port is chosen, and with no ports nothing is selected.
        Dim bisherigerPort = TryCast(cmbPorts.SelectedItem, String)

        cmbPorts.BeginUpdate()
        cmbPorts.Items.Clear()
        ' Plain string ordering, so for example "COM10" sorts before "COM2".
        For Each p In IO.Ports.SerialPort.GetPortNames().OrderBy(Function(n) n)
            cmbPorts.Items.Add(p)
        Next
        cmbPorts.EndUpdate()

        If bisherigerPort IsNot Nothing AndAlso cmbPorts.Items.Contains(bisherigerPort) Then
            cmbPorts.SelectedItem = bisherigerPort
        ElseIf cmbPorts.Items.Count > 0 Then
            cmbPorts.SelectedIndex = 0
        End If
    End Sub

    Private Sub btnRefresh_Click(sender As Object, e As EventArgs) Handles btnRefresh.Click
        PortsAktualisieren()
    End Sub

    Private Sub cmbPorts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPorts.SelectedIndexChanged
        ' Fires on a mere selection change as well, although no connection is made here.
        RaiseEvent VerbindungGeaendert(Me, EventArgs.Empty)
    End Sub

    Private Sub btnVerbinden_Click(sender As Object, e As EventArgs) Handles btnVerbinden.Click
        ' One button toggles between connecting and disconnecting.
        If IstVerbunden Then
            Trennen()
        Else
            Verbinden()
        End If
    End Sub
    Public Event FirmwareUpdateAngefordert As EventHandler

    Private Sub btnFirmwareUpdate_Click(sender As Object, e As EventArgs) Handles btnFirmwareUpdate.Click
        RaiseEvent FirmwareUpdateAngefordert(Me, EventArgs.Empty)
    End Sub

    ''' <summary>Beschriftung des Firmware-Update-Schalters (spracheabhängig vom Eigentümer gesetzt).</summary>
    Public Property FirmwareUpdateText As String
        Get
            Return btnFirmwareUpdate.Text
        End Get
        Set(value As String)
            btnFirmwareUpdate.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Öffnet den seriellen Port, aktiviert die Abfrageschleife und versucht
    ''' sofort eine erste Messwerte-Abfrage.
    ''' </summary>
    ''' <returns>True bei erfolgreicher Verbindung.</returns>
    Public Function Verbinden(Optional leise As Boolean = False) As Boolean
        Dim portName = TryCast(cmbPorts.SelectedItem, String)
        If String.IsNullOrEmpty(portName) Then
            If Not leise Then
                MessageBox.Show(Lokalisierung.Txt("Bitte einen seriellen Port auswählen.", "Please select a serial port."),
                                Lokalisierung.Txt("Kein Port", "No port"),
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Return False
        End If

        Try
            ' All line settings are applied before Open, because Open uses them.
            serialPort.PortName = portName
            serialPort.BaudRate = BaudRate
            ' Format: 8 Datenbits, keine Parität, 1 Stopbit.
            serialPort.DataBits = 8
            serialPort.Parity = IO.Ports.Parity.None
            serialPort.StopBits = IO.Ports.StopBits.One
            serialPort.Handshake = IO.Ports.Handshake.None
            serialPort.Encoding = Encoding.ASCII
            ' Damit ReadChar() einzelne Zeichen holen kann, ohne zu hängen.
            serialPort.ReadTimeout = 200
            serialPort.WriteTimeout = 1000

            ' Open throws if the port is missing or busy; the catch below turns that into a
            ' message unless leise is set.
            serialPort.Open()
            timerPoll.Start()
            ' Not awaited: the first poll runs in the background, and its errors are swallowed
            ' inside MesswerteAbfragenAsync.
            MesswerteAbfragenAsync()
        Catch ex As Exception
            If Not leise Then
                MessageBox.Show(Lokalisierung.Txt($"Verbindung fehlgeschlagen:{vbCrLf}{ex.Message}",
                                                  $"Connection failed:{vbCrLf}{ex.Message}"),
                                Lokalisierung.Txt("Fehler", "Error"),
                                MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try

        StatusAnzeigen()
        RaiseEvent VerbindungGeaendert(Me, EventArgs.Empty)
        ' Reports the real port state, so it is False after any failure in the Try block.
        Return IstVerbunden
    End Function

    Public Sub Trennen()
        ' The timer is stopped first so no new poll starts on a closing port; errors while closing
        ' are ignored.
        timerPoll.Stop()
        Try
            If serialPort.IsOpen Then serialPort.Close()
        Catch
        End Try
        StatusAnzeigen()
        RaiseEvent VerbindungGeaendert(Me, EventArgs.Empty)
    End Sub
    Public Sub Stoppen()
        ' Only cancels a running plan; polling is unaffected, and with no plan running _cts is
        ' Nothing and the call does nothing.
        _cts?.Cancel()
    End Sub
    Private _laeuft As Boolean
    Private _cts As CancellationTokenSource
    ''' <summary>
    ''' Guard against overlapping polls; set and cleared in MesswerteAbfragenAsync before and after
    ''' the await.
    ''' </summary>
    Private _abfrageLaeuft As Boolean
    ''' <summary>
    ''' Shared by every call of SchreibenUndLesen, so a plan command waits for a running poll and
    ''' the reverse.
    ''' </summary>
    Private ReadOnly _portLock As New Object()
    ''' <summary>
    ''' Discards stale input, writes the command, then collects characters until endzeichen, which
    ''' is kept in the result, or until the deadline. Whatever arrived is returned, possibly partial
    ''' or empty, so callers must validate it. It blocks, so callers run it through Task.Run.
    ''' </summary>
    Private Function SchreibenUndLesen(befehl As String, endzeichen As Char) As String
        SyncLock _portLock
            Try
                serialPort.DiscardInBuffer()
            Catch
            End Try

            serialPort.Write(befehl)

            Dim sb As New StringBuilder()
            ' ReadChar-Timeout wird geworfen; gezählt wird die Gesamtzeit.
            Dim endzeit As Integer = Environment.TickCount + AntwortTimeoutMs
            Do While Environment.TickCount <= endzeit
                Try
                    Dim z = serialPort.ReadChar()
                    sb.Append(ChrW(z))
                    If ChrW(z) = endzeichen Then Exit Do
                Catch ex As TimeoutException
                    ' kein Zeichen im Puffer; warten bis Gesamttimeout greift.
                End Try
            Loop

            Return sb.ToString()
        End SyncLock
    End Function

    ''' <summary>
    ''' Channel numbers 1 to 4 map to indices 0 to 3; other numbers are ignored and duplicates are
    ''' harmless, e.g. {1, 3, 3} gives True, False, True, False.
    ''' </summary>
    Private Shared Function KanalFlags(kanaele As Integer()) As Boolean()
        Dim flags(3) As Boolean
        For Each k In kanaele
            If k >= 1 AndAlso k <= 4 Then flags(k - 1) = True
        Next
        Return flags
    End Function

    ' (1) = ausgewählt, (0) = frei.
    Private Shared Function FlagsAus(ausgewaehlt As Boolean()) As String
        ' Example: True, False, True, False becomes "1010".
        Dim sb As New StringBuilder(4)
        For i As Integer = 0 To 3
            sb.Append(If(ausgewaehlt(i), "1"c, "0"c))
        Next
        Return sb.ToString()
    End Function
    Private Shared Function BefehlIAlle(ausgewaehlt As Boolean(), mA As Integer) As String
        ' Current is zero-padded to five digits, e.g. flags "1010" and 250 mA give
        ' "!+5I0101000250x".
        Return $"!+5I0{FlagsAus(ausgewaehlt)}{mA:D5}x"
    End Function

    Private Shared Function BefehlTAlle(ausgewaehlt As Boolean(), wert6 As String) As String
        ' Example: flags "1010" and time "013005" give "!+5T1010013005x".
        Return $"!+5T{FlagsAus(ausgewaehlt)}{wert6}x"
    End Function

    ''' <summary>
    ''' Gesamtzeit eines Stromplans (Summe aller Schrittdauern).
    ''' </summary>
    Private Shared Function Gesamtzeit(schritte As List(Of ProfilSchritt)) As TimeSpan
        Dim summe As TimeSpan = TimeSpan.Zero
        For Each s In schritte
            summe += s.Dauer
        Next
        Return summe
    End Function

    ' Zeit als 6-stelliges Feld hhmmss; die Stunden sind auf 99 begrenzt.
    Private Shared Function ZeitAlsWert(zeit As TimeSpan) As String
        ' Negative times become zero; hours come from TotalHours so days are counted in, and
        ' fractions of a second are dropped, e.g. 1:30:05 gives "013005" and 120 hours gives
        ' "990000".
        If zeit < TimeSpan.Zero Then zeit = TimeSpan.Zero
        Dim stunden As Integer = Math.Min(99, CInt(Math.Floor(zeit.TotalHours)))
        Return $"{stunden:D2}{zeit.Minutes:D2}{zeit.Seconds:D2}"
    End Function
    Private Function GeraetewerteLesen() As MesswerteEventArgs
        ' Up to MaxVersuche polls with PauseMs between them; Thread.Sleep is acceptable because
        ' this runs on a pool thread. Returns Nothing when every attempt fails.
        For versuch As Integer = 1 To MaxVersuche
            Try
                ' Fixed poll command; the reply is read up to its closing '$'.
                Dim daten = MesswerteParsen(SchreibenUndLesen("!+x?0000000000x", "$"c))
                If daten IsNot Nothing Then Return daten
            Catch ex As Exception
                ' Falsche Antwort/Leitungsfehler: weiter mit dem nächsten Versuch.
            End Try
            If versuch < MaxVersuche Then Thread.Sleep(PauseMs)
        Next
        Return Nothing
    End Function
    Private Shared Function MesswerteParsen(antwort As String) As MesswerteEventArgs
        If String.IsNullOrEmpty(antwort) Then Return Nothing

        ' Anything before the first '#' or after the last '$' is ignored, which drops leftovers on
        ' the line.
        Dim anfang = antwort.IndexOf("#"c)
        Dim ende = antwort.LastIndexOf("$"c)
        If anfang < 0 OrElse ende <= anfang Then Return Nothing

        Dim felder = antwort.Substring(anfang, ende - anfang + 1).Split("&"c)
        ' Field indices up to 14 are used, but a shorter reply is treated as incomplete and
        ' rejected.
        If felder.Length < 34 Then Return Nothing   ' Teilantwort: Messwerte zu kurz

        ' A field that does not parse as a number becomes 0 rather than failing the whole reply.
        Dim strom = {FeldZahl(felder, 2), FeldZahl(felder, 3), FeldZahl(felder, 4), FeldZahl(felder, 5)}
        Dim spannung = {FeldZahl(felder, 11), FeldZahl(felder, 12), FeldZahl(felder, 13), FeldZahl(felder, 14)}

        Return New MesswerteEventArgs(felder, strom, spannung)
    End Function

    Private Shared Function FeldZahl(werte() As String, index As Integer) As Double
        If index < 0 OrElse index >= werte.Length Then Return 0
        Dim wert As Double
        ' Invariant culture, so '.' is the decimal separator regardless of the PC's language
        ' settings.
        If Double.TryParse(werte(index).Trim(), Globalization.NumberStyles.Any,
                           Globalization.CultureInfo.InvariantCulture, wert) Then
            Return wert
        End If
        Return 0
    End Function

    ' Schaltet die Schutz-Oberfläche "Ablauf läuft" ein/aus und meldet den Zustand.
    Private Sub LaufModusSetzen(laeuft As Boolean)
        ' Port selection and connect/disconnect are locked during a plan so the link cannot change
        ' mid-run.
        _laeuft = laeuft
        cmbPorts.Enabled = Not laeuft
        btnRefresh.Enabled = Not laeuft
        btnVerbinden.Enabled = Not laeuft
        RaiseEvent LaufZustandGeaendert(Me, EventArgs.Empty)
    End Sub

    ' Aktualisiert den Verbinden-Schalter anhand des Verbindungszustands.
    Private Sub StatusAnzeigen()
        btnVerbinden.Text = If(IstVerbunden,
            Lokalisierung.Txt("Trennen", "Disconnect"),
            Lokalisierung.Txt("Verbinden mit KSQ-Unit", "Connect to KSQ unit"))
    End Sub

    ''' <summary>Aktualisiert die angezeigten Texte nach Sprachwechsel.</summary>
    Public Sub SpracheAnwenden()
        StatusAnzeigen()
    End Sub

    ' Fragt die Messwerte im Hintergrund ab; überlappende Abfragen werden übersprungen.
    Private Async Function MesswerteAbfragenAsync() As Task
        ' Skips when not connected or when a poll is still in progress.
        If Not IstVerbunden OrElse _abfrageLaeuft Then Return
        _abfrageLaeuft = True
        Try
            ' The blocking read runs off the UI thread; after the await the event is raised on the
            ' caller's context, the UI thread for the timer and Verbinden.
            Dim daten As MesswerteEventArgs = Await Task.Run(Function() GeraetewerteLesen())
            If daten IsNot Nothing Then
                RaiseEvent MesswerteEmpfangen(Me, daten)
            End If
        Catch
        Finally
            _abfrageLaeuft = False
        End Try
    End Function

    ''' <summary>Startet den vom StromplanProvider gelieferten Stromplan auf den angegebenen Kanälen.</summary>
    Public Async Function StromplanStartenAsync(kanaele As Integer()) As Task
        ' Returns silently if a plan is already running, the port is closed, no channels are given
        ' or no provider is set.
        If _laeuft OrElse Not IstVerbunden OrElse kanaele Is Nothing OrElse kanaele.Length = 0 OrElse StromplanProvider Is Nothing Then Return
        Dim schritte As List(Of ProfilSchritt) = StromplanProvider.Invoke()
        If schritte Is Nothing OrElse schritte.Count = 0 Then Return
        Await StromplanAusfuehren(schritte, kanaele)
    End Function

    Private Async Function StromplanAusfuehren(schritte As List(Of ProfilSchritt), kanaele As Integer()) As Task
        ' Stored in the field so Stoppen can cancel this run.
        _cts = New CancellationTokenSource()
        Dim token As CancellationToken = _cts.Token
        Dim fehler As String = Nothing
        Dim ausgewaehlt As Boolean() = KanalFlags(kanaele)
        Dim gesamt As TimeSpan = Gesamtzeit(schritte)

        LaufModusSetzen(True)
        RaiseEvent LaufGestartet(Me, EventArgs.Empty)

        Try
            Dim vergangen As TimeSpan = TimeSpan.Zero
            ' -1 never matches a rounded current, so the first step always sends its commands.
            Dim letzterStrom As Integer = -1
            For Each schritt In schritte
                token.ThrowIfCancellationRequested()
                ' Rounded to whole mA with .NET's default rounding (to even), so 2.5 becomes 2.
                ' For steps of 100, 100 and 200 mA, commands are sent only for the first and third
                ' step.
                Dim mA As Integer = Convert.ToInt32(Math.Round(schritt.Strom))
                ' Strom und Restzeit nur senden, wenn sich der Strom ändert.
                If mA <> letzterStrom Then
                    Await SendeBefehlAsync(BefehlIAlle(ausgewaehlt, mA), token)
                    ' Sends the remaining plan time, e.g. a 30-minute plan after 10 minutes sends
                    ' "002000"; the time spent on commands is not counted in vergangen.
                    Await SendeBefehlAsync(BefehlTAlle(ausgewaehlt, ZeitAlsWert(gesamt - vergangen)), token)
                    letzterStrom = mA
                End If
                ' Cancellation during the wait throws, which ends the loop at once via the
                ' OperationCanceledException handler.
                Await Task.Delay(schritt.Dauer, token)
                vergangen += schritt.Dauer
            Next
        Catch ex As OperationCanceledException
            ' Vom Anwender abgebrochen.
        Catch ex As Exception
            ' Other errors, such as a command failing all retries, are kept and shown only after
            ' cleanup.
            fehler = ex.Message
        End Try

        ' Reached on normal end, cancellation and error; it uses CancellationToken.None, so a
        ' cancelled run still zeroes the time.
        Await AbschaltenAsync(ausgewaehlt)

        LaufModusSetzen(False)
        StatusAnzeigen()
        ' Cleared after disposal so a later Stoppen does nothing.
        _cts.Dispose()
        _cts = Nothing

        ' Only real errors are reported; a cancellation by the user shows no message.
        If fehler IsNot Nothing Then
            MessageBox.Show(Lokalisierung.Txt($"Ablauf abgebrochen:{vbCrLf}{fehler}",
                                              $"Run aborted:{vbCrLf}{fehler}"),
                            Lokalisierung.Txt("Fehler", "Error"),
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Function

    ' Setzt die Zeit der ausgewählten Kanäle auf 000000; Fehler werden ignoriert.
    Private Async Function AbschaltenAsync(ausgewaehlt As Boolean()) As Task
        Try
            ' Errors are ignored so shutdown cannot stop the cleanup that follows.
            Await SendeBefehlAsync(BefehlTAlle(ausgewaehlt, "000000"), CancellationToken.None)
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Sendet einen Befehl und erwartet die Bestätigung "S&lt;Befehl ohne x&gt;E".
    ''' </summary>
    Private Async Function SendeBefehlAsync(befehl As String, token As CancellationToken) As Task
        ' The expected echo drops the trailing 'x' and wraps the rest in 'S' and 'E', e.g.
        ' "!+5T1010000000x" expects "S!+5T1010000000E".
        Dim ohneEnde As String = befehl.Substring(0, befehl.Length - 1)
        Dim erwartet As String = "S" & ohneEnde & "E"
        Dim letzterFehler As String = Lokalisierung.Txt("keine Antwort", "no response")

        For versuch As Integer = 1 To MaxVersuche
            token.ThrowIfCancellationRequested()
            Try
                ' Reads up to the first 'E', which ends the expected echo.
                Dim antwort As String = Await Task.Run(Function() SchreibenUndLesen(befehl, "E"c))
                If antwort = erwartet Then
                    ' The pause after success can also be cancelled, which ends a plan promptly.
                    Await Task.Delay(PauseMs, token)
                    Return
                End If
                letzterFehler = Lokalisierung.Txt($"unerwartete Bestätigung ""{antwort}"" (erwartet ""{erwartet}"")",
                                                  $"unexpected confirmation ""{antwort}"" (expected ""{erwartet}"")")
            Catch ex As OperationCanceledException
                ' Cancellation is passed on, not treated as a failed attempt to retry.
                Throw
            Catch ex As Exception
                letzterFehler = ex.Message
            End Try
            If versuch < MaxVersuche Then
                Await Task.Delay(PauseMs, token)
            End If
        Next

        ' Carries the last error text; StromplanAusfuehren catches it, ends the run and shows the
        ' message.
        Throw New Exception(Lokalisierung.Txt($"Befehl ""{befehl}"" nach {MaxVersuche} Versuchen fehlgeschlagen: {letzterFehler}",
                                              $"Command ""{befehl}"" failed after {MaxVersuche} attempts: {letzterFehler}"))
    End Function

End Class
