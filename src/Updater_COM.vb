' Runs a serial firmware update for a device from a Windows Forms dialog and shows highlighted
' status text. The user picks a COM port, then clicks start and picks a .bin file. StarteUpdate
' reads the file, configures SerialPort1 for 9600 baud 8N1 and runs FirmwareUebertragen on a
' worker thread. The worker does a handshake, sends 128-byte checksummed packets and returns a
' result code, which the UI turns into a message. The worker and UI share update_abbrechen (cancel
' request) and aktuellerStatusText, which a one-second timer redraws on the UI thread.
Imports System.IO
Imports System.IO.Ports
Imports System.Threading

Public Class Updater_COM
    ' Globale Variablen SerialPort1
    Friend WithEvents SerialPort1 As New SerialPort("COM1", 9600)

    ''' <summary>
    ''' True while a transfer runs; it makes the start button act as a cancel button.
    ''' </summary>
    Dim update_aktiv As Boolean = False
    ''' <summary>
    ''' Set on the UI thread and polled by the worker in every wait loop and after each packet; it
    ''' ends the transfer with code 99.
    ''' </summary>
    Dim update_abbrechen As Boolean = False
    ''' <summary>
    ''' Number of acknowledged packets; reset to zero at the start of each transfer.
    ''' </summary>
    Dim gutpakete As Integer
    Dim hex_adresse As Byte

    ' Letzter sichtbarer Text, für selektive Aktualisierung
    Private aktuellerStatusText As String = Lokalisierung.Txt("Bitte einen COM-Port auswählen.", "Please select a COM port.")
    ''' <summary>
    ''' Text last drawn into TextBox_Message, so RenderStatus can skip redraws when nothing changed.
    ''' </summary>
    Private letzterAngezeigterText As String = Nothing

    ''' <summary>
    ''' Substrings drawn bold and red by RenderStatus. When two match at the same position, the one
    ''' listed first wins.
    ''' </summary>
    Private ReadOnly hervorhebungen() As String = {"V_X_XX_4k.bin", "V_X_XX_1k.bin", "COM-Port", "COM port", "4-channel", "1-channel", "4 Kanal Gerät", "1 Kanal Gerät"}

    ' Timer
    Private WithEvents StatusTimer As New System.Windows.Forms.Timer With {.Interval = 1000}
    ''' <summary>
    ''' The worker thread only writes aktuellerStatusText; this tick makes the change visible on the
    ''' UI thread about once per second.
    ''' </summary>
    Private Sub StatusTimer_Tick(sender As Object, e As EventArgs) Handles StatusTimer.Tick
        RenderStatus()
    End Sub

    Private Sub Updater_COM_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        RenderStatus()
        ' Start stays disabled until a port is selected in CB_Com_Ports.
        B_Update_Starten.Enabled = False
    End Sub

    Private Sub CB_Com_Ports_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CB_Com_Ports.SelectedIndexChanged
        B_Update_Starten.Enabled = (CB_Com_Ports.SelectedItem IsNot Nothing)

        aktuellerStatusText = Lokalisierung.Txt(" ACHTUNG das Gerät das Upgedatet werden soll muss jetzt ausgeschaltet sein!" & vbCrLf & "Starten Sie jetzt den Update und wählen Sie die aktuelle Firmwaredatei aus. Achtung! für einen 4 Kanal Gerät nutzen sie die Firmware mit V_X_XX_4k.bin für ein 1-Kanal Gerät die Firmware Version V_X_XX_1k.bin.",
                                                "ATTENTION: the device to be updated must be switched off now!" & vbCrLf & "Start the update now and select the current firmware file." & vbCrLf & "Note: for a 4-channel device use the firmware V_X_XX_4k.bin, for a 1-channel device the firmware version V_X_XX_1k.bin.")
        ' The instruction text is long and contains several highlight words, so it is redrawn at
        ' once instead of waiting for the timer.
        RenderStatus()

    End Sub

    Public Sub FuelleComPorts()
        ' Rebuilds the list from the ports the system reports right now.
        CB_Com_Ports.Items.Clear()

        Dim verfügbarePorts() As String = SerialPort.GetPortNames()

        For Each portName As String In verfügbarePorts
            CB_Com_Ports.Items.Add(portName)
        Next
    End Sub

    Public Sub PortAuswaehlen(portName As String)
        ' Only selects a port that is already in the list, so call FuelleComPorts first. A change
        ' of selection runs the SelectedIndexChanged handler, which enables start and shows the
        ' instructions.
        If Not String.IsNullOrEmpty(portName) AndAlso CB_Com_Ports.Items.Contains(portName) Then
            CB_Com_Ports.SelectedItem = portName
        End If
    End Sub

    'Firmware Updater
    Private Function FirmwareUebertragen(port As SerialPort, bytebin() As Byte, Bytebinpakete As Integer, Bytebinpakete_rest As Integer) As Integer
        ' Result and state code: 1 = echo seen, 2 = device ready, 3 = success, 99 = cancelled, 100
        ' = no echo, 101 = no ready byte, 102 = too many packet failures.
        Dim abbruchflag As Integer = 0
        Dim serialbuffer As Integer
        Dim received_byte As Byte
        Dim pointerbin As Integer
        Dim i As Integer
        Dim temp_packet(131) As Byte
        Dim checksumme As Byte
        Dim versuche As Integer
        Dim i_packet As Integer
        Dim packet_pos As Byte
        Dim checksumme1 As Integer
        Dim ladebytes As Byte

        gutpakete = 0
        aktuellerStatusText = Lokalisierung.Txt("Schalten Sie die KSQ-Unit jetzt an", "Switch on the KSQ unit now")

        port.WriteTimeout = 2000
        ' Handshake: send "{" every ~30 ms until the device echoes byte 123 back. About 1000 tries
        ' give roughly half a minute to switch the device on.
        Do While abbruchflag <= 0
            port.Write("{")
            Thread.Sleep(30)
            serialbuffer = port.BytesToRead
            If serialbuffer > 0 Then
                received_byte = port.ReadByte
                ' Drops any further echoes so the next read sees a fresh reply.
                port.DiscardInBuffer()
                If received_byte = 123 Then
                    abbruchflag = 1
                    ' A second "{" answers the echo; the device must then reply with 21.
                    port.Write("{")
                End If
            End If
            If versuche > 1000 Then
                abbruchflag = 100
            End If
            If update_abbrechen = True Then
                abbruchflag = 99
            End If
            versuche += 1
        Loop

        If abbruchflag = 1 Then
            versuche = 0
            ' Waits up to 20 × 100 ms (about 2 s) for byte 21. Any other bytes are read and thrown
            ' away.
            Do While abbruchflag <= 1 'Warte auf Antwortbyte 21
                Thread.Sleep(100)
                serialbuffer = port.BytesToRead
                If serialbuffer > 0 Then
                    received_byte = port.ReadByte
                    port.DiscardInBuffer()
                    If received_byte = 21 Then
                        abbruchflag = 2
                    End If
                End If
                If versuche >= 20 Then
                    abbruchflag = 101
                End If
                If update_abbrechen = True Then
                    abbruchflag = 99
                End If
                versuche += 1
            Loop
            ' Skips the transfer and the end byte and returns the failure or cancel code.
            If abbruchflag <> 2 Then GoTo abbruch

            'Übertragung Starten
            SetzeFortschrittSichtbar(True)
            versuche = 0
            port.WriteTimeout = 2000

            ' Runs one step past the full packets so the final pass can send the remainder packet
            ' or finish. Example: a 5000-byte file gives 39 full packets and a remainder of 8, so
            ' i_packet runs 1 to 40.
            For i_packet = 1 To Bytebinpakete + 1 Step 1
                ' The packet number goes into one byte, so it wraps every 256 packets. Packet 1
                ' gets address 1 and packet 256 gets address 0.
                Select Case i_packet 'Ermittle hex-Adresse ausgehend von i-packet 1..255,256..511,512..767,768..1023
                    'Ladezyklus 1
                    Case 1 To 255
                        hex_adresse = i_packet
                        'Ladezyklus 2
                    Case 256 To 511
                        hex_adresse = i_packet - 256
                        'Ladezyklus 3
                    Case 512 To 767
                        hex_adresse = i_packet - 512
                        'Ladezyklus 4
                    Case 768 To 1023
                        hex_adresse = i_packet - 768
                    Case Else
                        hex_adresse = i_packet Mod 256
                End Select

                ' Frame layout: marker byte 1, address, 255 minus the address, 128 data bytes at
                ' indices 3–130, and a checksum at index 131.
                temp_packet(0) = 1 ' STX
                temp_packet(1) = hex_adresse
                temp_packet(2) = 255 - hex_adresse
                packet_pos = 3

                ' Full packet: copies bytes (i_packet-1)*128 through +127, so packet 2 carries
                ' file bytes 128–255.
                If i_packet < Bytebinpakete + 1 Then 'no Bytebinpakete_rest Packet
                    pointerbin = (i_packet - 1) * 128
                    For i = pointerbin To (i_packet - 1) * 128 + 127
                        temp_packet(packet_pos) = bytebin(i)
                        packet_pos = packet_pos + 1
                    Next
                End If

                If i_packet = Bytebinpakete + 1 Then
                    ' When the length is an exact multiple of 128, the extra pass sends nothing
                    ' and ends with success. An empty file therefore goes straight to the end
                    ' byte.
                    If Bytebinpakete_rest = 0 Then 'ohne rest --> kein weiteres packet
                        abbruchflag = 3
                        Exit For
                    Else 'Bytebinpakete_rest packet vorhanden --> letztes packet
                        pointerbin = (i_packet - 1) * 128 ' addiere anzahl bytes rest
                        For i = pointerbin To (i_packet - 1) * 128 + Bytebinpakete_rest - 1
                            temp_packet(packet_pos) = bytebin(i)
                            packet_pos = packet_pos + 1
                        Next

                        ' Pads the rest of the last packet with 26. With a remainder of 8, file
                        ' bytes fill indices 3–10 and padding starts at index 11.
                        For i = Bytebinpakete_rest To 128
                            temp_packet(i + 3) = 26
                        Next
                        abbruchflag = 3 'Nach dem letzten packet wird Abbruchsflag gesetzt
                    End If
                End If

                'Berechnung Checksumme
                checksumme = 0
                checksumme1 = 0
                ' Checksum is the sum of the 128 data bytes modulo 256, without the three header
                ' bytes. For example, data 200 and 100 with the rest zero gives 300 − 256 = 44.
                For i = 3 To 130
                    checksumme1 = checksumme1 + temp_packet(i)
                    If checksumme1 > 255 Then
                        checksumme1 = checksumme1 - 256
                    End If
                    checksumme = checksumme1
                Next
                temp_packet(131) = checksumme  'Checksumme eingetragen

                port.Write(temp_packet, 0, 132)
                serialbuffer = 0
                ladebytes = 0
                ' Polls for a reply every 10 ms. Since ladebytes counts 0 to 26 before the exit,
                ' it gives up after 27 polls, about 270 ms.
                Do While serialbuffer <= 0
                    Thread.Sleep(10)
                    serialbuffer = port.BytesToRead
                    If ladebytes > 25 Then
                        Exit Do
                    End If
                    ladebytes += 1
                Loop

                If serialbuffer > 0 Then
                    received_byte = port.ReadByte
                    port.DiscardInBuffer()
                Else
                    ' 99 stands in for "no reply", so a missing answer counts as a failed packet
                    ' like any byte other than 6.
                    received_byte = 99
                End If

                If received_byte = 6 Then ' Gutpaket
                    gutpakete += 1
                Else
                    ' Stepping back makes Next resend the same packet. The last packet is also
                    ' resent after a failure, because abbruchflag 3 does not stop the loop by
                    ' itself.
                    i_packet = i_packet - 1 ' Wiederhohen Paket
                    versuche += 1
                End If

                ' versuche is never reset on success, so the limit is 11 failures over the whole
                ' transfer, not per packet.
                If versuche > 10 Then
                    abbruchflag = 102
                    Exit For
                End If

                ' Called from the worker thread. The bar maximum is Bytebinpakete + 1, so on a
                ' retry the value briefly shows the previous packet.
                AktualisiereFortschritt(0, Bytebinpakete + 1, i_packet, $"{i_packet}/{Bytebinpakete}")
                If update_abbrechen = True Then
                    abbruchflag = 99
                    Exit For
                End If
            Next i_packet

            'Übertragung Abschliessen
            If abbruchflag = 3 Then
                ' Only after a successful run, a single byte 4 is sent to close the transfer.
                temp_packet(0) = 4
                port.Write(temp_packet, 0, 1)
            End If
        End If
abbruch:
        Return abbruchflag
    End Function

    Private Sub AktualisiereFortschritt(minimum As Integer,
                                        maximum As Integer,
                                        wert As Integer,
                                        text As String)

        ' Example: text "5/39", value 5 and maximum 40 give "5/39 (5/40)". RenderStatus shows it
        ' on the next timer tick.
        aktuellerStatusText = $"{text} ({wert}/{maximum})"

        If ProgressBar1.InvokeRequired Then
            ProgressBar1.Invoke(Sub()
                                    ProgressBar1.Minimum = minimum
                                    ProgressBar1.Maximum = maximum
                                    ' ProgressBar refuses values outside Minimum..Maximum, so the
                                    ' value is clamped. After a first-packet retry, 0 stays within
                                    ' range.
                                    ProgressBar1.Value = Math.Max(minimum, Math.Min(maximum, wert))
                                End Sub)
        Else
            ProgressBar1.Minimum = minimum
            ProgressBar1.Maximum = maximum
            ProgressBar1.Value = Math.Max(minimum, Math.Min(maximum, wert))
        End If
    End Sub


    Private Sub SetzeFortschrittSichtbar(sichtbar As Boolean)
        If ProgressBar1.InvokeRequired Then
            ' Invoke blocks the worker until the UI thread has applied the change.
            ProgressBar1.Invoke(Sub() ProgressBar1.Visible = sichtbar)
        Else
            ProgressBar1.Visible = sichtbar
        End If
    End Sub

    ' ---------------------------------------------------------------
    '  Text im RTB aktualisieren (Hervorhebungen fett und rot)
    ' ---------------------------------------------------------------
    Private Sub RenderStatus()
        If TextBox_Message.InvokeRequired Then
            ' When called from another thread, it redraws on the UI thread and returns, so the
            ' code below always runs on the UI thread.
            TextBox_Message.Invoke(Sub() RenderStatus())
            Return
        End If

        ' String.Equals also handles Nothing, so the first call with any text always draws.
        If String.Equals(aktuellerStatusText, letzterAngezeigterText) Then Return
        letzterAngezeigterText = aktuellerStatusText

        TextBox_Message.Clear()

        ' Loop: find the earliest highlight word, write the plain text before it, write the word
        ' bold and red, then continue after it.
        Dim text As String = If(aktuellerStatusText, String.Empty)

        While text.Length > 0

            ' nächstes Vorkommen eines Hervorhebungswortes suchen
            Dim ersteMarke As Integer = -1
            Dim treffer As String = Nothing

            For Each wort In hervorhebungen
                Dim pos = text.IndexOf(wort, StringComparison.Ordinal)
                If pos >= 0 Then
                    If ersteMarke = -1 OrElse pos < ersteMarke Then
                        ersteMarke = pos
                        treffer = wort
                    End If
                End If
            Next

            If ersteMarke = -1 Then
                ' kein Wort mehr → Rest normal ausgeben
                AppendFormatted(text, fett:=False, farbe:=TextBox_Message.ForeColor)
                Exit While
            End If

            ' Normalen Text vor dem Treffer ausgeben
            If ersteMarke > 0 Then
                AppendFormatted(text.Substring(0, ersteMarke), fett:=False, farbe:=TextBox_Message.ForeColor)
            End If

            ' Hervorgehobenes Wort ausgeben
            AppendFormatted(treffer, fett:=True, farbe:=Color.Red)

            ' Rest weiterverarbeiten
            text = text.Substring(ersteMarke + treffer.Length)
        End While

    End Sub

    Private Sub AppendFormatted(text As String, fett As Boolean, farbe As Color)
        ' An empty selection at the end makes the font and color below apply to the appended text
        ' only.
        TextBox_Message.SelectionStart = TextBox_Message.TextLength
        TextBox_Message.SelectionLength = 0
        TextBox_Message.SelectionFont = New Font(TextBox_Message.Font, If(fett, FontStyle.Bold, FontStyle.Regular))
        TextBox_Message.SelectionColor = farbe
        TextBox_Message.AppendText(text)
    End Sub

    Private Async Sub B_Update_Starten_Click(sender As Object, e As EventArgs) Handles B_Update_Starten.Click
        ' While a transfer runs, the same button only requests cancellation; the worker sees the
        ' flag at its next check.
        If update_aktiv = True Then
            update_abbrechen = True
            Exit Sub
        End If

        Await StarteUpdate()

    End Sub

    Private Async Function StarteUpdate() As Task

        If CB_Com_Ports.SelectedItem Is Nothing Then
            MessageBox.Show(Lokalisierung.Txt("Kein COM-Port ausgewählt.", "No COM port selected."))
            Exit Function
        End If

        Dim ser_port As SerialPort = SerialPort1
        Dim com As String = CB_Com_Ports.SelectedItem.ToString()

        ' Datei öffnen
        OpenFileDialog1.Filter = Lokalisierung.Txt("Firmware-Datei |*.bin", "Firmware file |*.bin")
        OpenFileDialog1.Title = Lokalisierung.Txt("Firmware-Datei lesen", "Read firmware file")
        OpenFileDialog1.InitialDirectory = FirmwareOnline.FirmwareDownloadOrdner

        If OpenFileDialog1.ShowDialog() <> DialogResult.OK Then Exit Function
        Dim binary_file As String = OpenFileDialog1.FileName

        Dim bytebin As Byte()
        Try
            bytebin = File.ReadAllBytes(binary_file)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Exit Function
        End Try
        ' Integer division and Mod split the file into full 128-byte packets and a remainder that
        ' FirmwareUebertragen pads.
        Dim Bytebinpakete As Integer = bytebin.Length \ 128
        Dim Bytebinpakete_rest As Integer = bytebin.Length Mod 128

        ' Saves the port's state so it can be restored after the update, whatever the outcome.
        Dim wasOpen As Boolean = ser_port.IsOpen
        Dim origBaud As Integer = ser_port.BaudRate
        Dim origName As String = ser_port.PortName

        Try
            If ser_port.IsOpen Then ser_port.Close()

            ser_port.PortName = com
            ser_port.BaudRate = 9600
            ser_port.DataBits = 8
            ser_port.Parity = Parity.None
            ser_port.StopBits = StopBits.One
            ser_port.Handshake = Handshake.None
            ser_port.Open()

        Catch ex As Exception
            ' Fails before update_aktiv is set, so the button and status stay in their idle state.
            MessageBox.Show(New StackTrace(ex, True).ToString & vbCrLf & "-/-" & ex.Message)
            Exit Function
        End Try


        update_abbrechen = False
        update_aktiv = True
        B_Update_Starten.Text = Lokalisierung.Txt("Abbrechen", "Cancel")
        ProgressBar1.Visible = False
        ProgressBar1.Minimum = 0
        ProgressBar1.Value = 0
        aktuellerStatusText = Lokalisierung.Txt("Update wird gestartet...", "Starting update...")
        RenderStatus()
        StatusTimer.Start()

        Dim UpdaterErrorCode As Integer = 0

        Try
            ' The blocking serial loop runs off the UI thread. The code after Await runs back on
            ' the UI thread, so the form controls are used directly there.
            UpdaterErrorCode = Await Task.Run(Function() FirmwareUebertragen(ser_port, bytebin, Bytebinpakete, Bytebinpakete_rest))
        Catch ex As Exception
            MessageBox.Show(New StackTrace(ex, True).ToString & vbCrLf & "-/-" & ex.Message)
            ' Exceptions from the worker, such as write timeouts, are reported as a transmission
            ' failure.
            UpdaterErrorCode = 102
        End Try

        StatusTimer.Stop()

        ' Verbindung wiederherstellen
        Try
            ' Errors while restoring the port are caught and ignored, so the UI reset below always
            ' runs.
            ser_port.Close()
            ser_port.PortName = origName
            ser_port.BaudRate = origBaud
            ser_port.DataBits = 8
            ser_port.Parity = Parity.None
            ser_port.StopBits = StopBits.One
            ser_port.Handshake = Handshake.None
            If wasOpen Then ser_port.Open()
        Catch
        End Try

        update_aktiv = False
        B_Update_Starten.Text = Lokalisierung.Txt("Starten", "Start")
        ProgressBar1.Visible = False

        Dim ergebnisText As String
        ' Only code 3 counts as success; any code not listed shows a general error.
        Select Case UpdaterErrorCode
            Case 3
                ergebnisText = Lokalisierung.Txt("Update erfolgreich abgeschlossen.", "Update completed successfully.")
            Case 99
                ergebnisText = Lokalisierung.Txt("Update durch Benutzer abgebrochen.", "Update cancelled by user.")
            Case 100
                ergebnisText = Lokalisierung.Txt("Update konnte nicht gestartet werden (keine Antwort vom Gerät).", "Update could not be started (no response from device).")
            Case 101
                ergebnisText = Lokalisierung.Txt("Update beim Start abgebrochen (keine Bestätigung vom Gerät).", "Update aborted at start (no confirmation from device).")
            Case 102
                ergebnisText = Lokalisierung.Txt("Update während der Übertragung abgebrochen (zu viele Fehler).", "Update aborted during transmission (too many errors).")
            Case Else
                ergebnisText = Lokalisierung.Txt("Allgemeiner Updatefehler.", "General update error.")
        End Select

        aktuellerStatusText = ergebnisText
        RenderStatus()

    End Function


End Class
