''' <summary>
''' Export-Panel für Messläufe. Zeichnet Läufe manuell auf, löscht die ältesten
''' Läufe und exportiert Läufe als CSV.
''' </summary>
Public Class Datenexport

    ' ── Constants ────────────────────────────────────────────────────────────
    Private Const AufzeichnungIntervallMs As Integer = 10000   ' Zeitabstand der DB-Schreibvorgänge [ms]
    Private Const MaxDatenAlterSekunden As Double = 8          ' Wie lange alte Werte bei ausgefallenem ESP gültig bleiben
    Private Const AnzahlZuLoeschen As Integer = 10             ' Anzahl der auf einmal zu löschenden Läufe

    ' ── Controls ─────────────────────────────────────────────────────────────
    ' (located in Datenexport.Designer.vb)

    ' ── Members ──────────────────────────────────────────────────────────────
    Private WithEvents _aufzeichnungTimer As New Timer() With {.Interval = AufzeichnungIntervallMs}
    ''' <summary>
    ''' Id of the run currently being recorded; 0 means no recording, and AufzeichnungLaeuft is
    ''' derived from this field alone.
    ''' </summary>
    Private _aufzeichnungLaufId As Long = 0
    ''' <summary>
    ''' Reference time for the elapsed-seconds value stored with each measurement.
    ''' </summary>
    Private _aufzeichnungStart As DateTime
    ''' <summary>
    ''' Stays False after a start until one row is actually written, so that MesswerteEmpfangen
    ''' writes immediately when the first usable values arrive.
    ''' </summary>
    Private _ersterDatensatzGeschrieben As Boolean = False
    Private _letzteWerte As String() = Nothing          ' zuletzt von der MCU empfangene Messwerte
    Private _letzterEmpfang As DateTime = DateTime.MinValue  ' Zeitpunkt des letzten MCU-Empfangs
    ''' <summary>
    ''' Backing field for StromplanLaufId; a value above 0 protects that run from the delete button.
    ''' </summary>
    Private _StromplanLaufId As Long

    ''' <summary>Liefert True, wenn gerade aufgezeichnet wird.</summary>
    Public ReadOnly Property AufzeichnungLaeuft As Boolean
        Get
            ' A run id from the database counts as recording only if it is positive.
            Return _aufzeichnungLaufId > 0
        End Get
    End Property

    ''' <summary>
    ''' Wird aufgerufen, sobald die Verbindung zur MCU hergestellt oder
    ''' abgebaut wird. Eine laufende Aufzeichnung endet dabei automatisch.
    ''' </summary>
    Public Sub VerbindungAktualisieren(verbunden As Boolean)
        ' When the connection drops, the recording ends and the cached values are cleared, so that
        ' stale values from before the drop cannot be written into a later run.
        If Not verbunden Then
            AufzeichnungBeenden()
            _letzteWerte = Nothing
        End If
        ' The record button is usable only while connected; Datenexport_Load disables it until the
        ' first call here.
        btnManuelleAufzeichnung.Enabled = verbunden
    End Sub

    ''' <summary>
    ''' Wird mit jedem vom ESP empfangenen Datensatz aufgerufen. Die Werte
    ''' werden zwischengespeichert und vom Aufzeichnungs-Timer in die DB geschrieben.
    ''' </summary>
    Public Sub MesswerteEmpfangen(werte As String())
        _letzteWerte = werte
        _letzterEmpfang = DateTime.Now

        ' Direkt nach dem Start sofort, danach per Timer.
        If AufzeichnungLaeuft AndAlso Not _ersterDatensatzGeschrieben Then
            AufzeichnungSchreiben()
        End If
    End Sub

    Private Sub btnManuelleAufzeichnung_Click(sender As Object, e As EventArgs) Handles btnManuelleAufzeichnung.Click
        If AufzeichnungLaeuft Then
            AufzeichnungBeenden()
        Else
            AufzeichnungStarten()
        End If
    End Sub

    Private Sub AufzeichnungStarten()
        _aufzeichnungStart = DateTime.Now

        ' Invariant culture keeps the dots and colon fixed, e.g. a start at 14:07 on 5 March with
        ' text "Test" gives "05.03. 14:07 Test".
        Dim laufName As String = _aufzeichnungStart.ToString("dd.MM. HH:mm", System.Globalization.CultureInfo.InvariantCulture)
        Dim zusatz As String = tb_manuell_aufzeichnung.Text.Trim()
        If zusatz.Length > 0 Then laufName &= " " & zusatz

        ' If the database call throws, the id stays 0, so nothing counts as recording and the
        ' timer is never started.
        Try
            _aufzeichnungLaufId = Database.LaufBeginnen(laufName)
        Catch ex As Exception
            _aufzeichnungLaufId = 0
            MessageBox.Show(Lokalisierung.Txt(
                $"Aufzeichnung konnte nicht gestartet werden: {ex.Message}",
                $"Recording could not be started: {ex.Message}"),
                Lokalisierung.Txt("Fehler", "Error"),
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try

        ' Flag zurücksetzen, damit der erste Datensatz beim Start sofort
        ' geschrieben werden kann und von Anfang an keine Werte verpasst werden.
        _ersterDatensatzGeschrieben = False

        btnManuelleAufzeichnung.BackColor = Color.LightGreen
        tb_manuell_aufzeichnung.Enabled = False

        ' Immediate first write; if no values have arrived yet or they are older than 8 s, nothing
        ' is written and the flag stays False.
        AufzeichnungSchreiben()
        _aufzeichnungTimer.Start()
    End Sub

    Public Sub AufzeichnungBeenden()
        ' Returns at once when idle, so the disconnect path, the button and the write-error path
        ' can all call it without checking first.
        If Not AufzeichnungLaeuft Then Return

        _aufzeichnungTimer.Stop()
        Dim abgeschlossenerLaufId As Long = _aufzeichnungLaufId
        ' The id is cleared before the database call, so the run counts as ended locally even if
        ' LaufBeenden throws, whose errors are ignored below.
        _aufzeichnungLaufId = 0
        btnManuelleAufzeichnung.UseVisualStyleBackColor = True
        tb_manuell_aufzeichnung.Enabled = True

        Try
            Database.LaufBeenden(abgeschlossenerLaufId)
        Catch
        End Try

        ' Liste neu laden und den soeben abgeschlossenen Lauf auswählen
        ' (z. B. um ihn sofort zu exportieren).
        Try
            ListeAktualisieren()
        Catch
            ' An unreadable database is not reported here: the run has ended locally, and a failed
            ' write shows its own message.
            Return
        End Try
        ' Selects the just-finished run if the refreshed list contains it; otherwise the selection
        ' restored by ListeAktualisieren remains.
        For i = 0 To cmbLauf.Items.Count - 1
            If DirectCast(cmbLauf.Items(i), Database.LaufEintrag).Id = abgeschlossenerLaufId Then
                cmbLauf.SelectedIndex = i
                Exit For
            End If
        Next
    End Sub

    Private Sub _aufzeichnungTimer_Tick(sender As Object, e As EventArgs) Handles _aufzeichnungTimer.Tick
        AufzeichnungSchreiben()
    End Sub

    Private Sub AufzeichnungSchreiben()
        ' Skips the write when idle or when no values have been received since connecting.
        If Not AufzeichnungLaeuft OrElse _letzteWerte Is Nothing Then Return

        ' With a 10 s timer and an 8 s limit, a tick writes only if a record arrived in the last 8
        ' s, e.g. the last receipt 9 s ago means this tick writes nothing.
        Dim alter As Double = (DateTime.Now - _letzterEmpfang).TotalSeconds
        If alter > MaxDatenAlterSekunden Then Return

        Try
            ' The time column is seconds since start, e.g. a tick 20 s after AufzeichnungStarten
            ' stores about 20.0.
            Database.MessungSpeichern(_aufzeichnungLaufId, (DateTime.Now - _aufzeichnungStart).TotalSeconds, _letzteWerte)
            _ersterDatensatzGeschrieben = True
        Catch ex As Exception
            ' Ending first stops the timer and clears the id, so further ticks while the modal
            ' error box is open do not try to write again.
            AufzeichnungBeenden()
            MessageBox.Show(Lokalisierung.Txt(
                $"Aufzeichnung abgebrochen: {ex.Message}",
                $"Recording aborted: {ex.Message}"),
                Lokalisierung.Txt("Fehler", "Error"),
                MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub Datenexport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' In the designer the database is not touched.
        If DesignMode Then Return

        btnManuelleAufzeichnung.Enabled = False
        ListeAktualisieren()
    End Sub

    ''' <summary>Liest die Läufe aus der DB und füllt die Auswahl-Liste neu.</summary>
    Public Sub ListeAktualisieren()
        ' The selection is remembered by Id, because the list is cleared and refilled with new
        ' entries.
        Dim ausgewaehlteId As Long? = Nothing
        Dim laufAktuell = TryCast(cmbLauf.SelectedItem, Database.LaufEintrag)
        If laufAktuell IsNot Nothing Then ausgewaehlteId = laufAktuell.Id

        ' BeginUpdate/EndUpdate suppress redrawing while all entries are replaced.
        cmbLauf.BeginUpdate()
        cmbLauf.Items.Clear()
        For Each lauf In Database.GetLaeufe()
            cmbLauf.Items.Add(lauf)
        Next
        cmbLauf.EndUpdate()

        ' Vorherige Auswahl wiederherstellen, sofern möglich
        If ausgewaehlteId.HasValue Then
            ' If the previously selected run no longer exists, for example after deleting, no
            ' entry is selected.
            For i = 0 To cmbLauf.Items.Count - 1
                If DirectCast(cmbLauf.Items(i), Database.LaufEintrag).Id = ausgewaehlteId.Value Then
                    cmbLauf.SelectedIndex = i
                    Exit For
                End If
            Next
        End If
    End Sub

    Public Property StromplanLaufId As Long
        Get
            Return _StromplanLaufId
        End Get
        Set(value As Long)
            _StromplanLaufId = value
        End Set
    End Property

    Private Sub btnAelteste10Loeschen_Click(sender As Object, e As EventArgs) Handles btnAelteste10Loeschen.Click
        ' Laufende Aufzeichnung (aufzeichnungLaufId) und Stromplan-Lauf (StromplanLaufId) nicht löschen.
        Dim nichtLoeschen As New List(Of Long)()
        ' The running recording and the power-plan run are excluded from the candidates; 0 is
        ' never added because only positive ids count.
        If Me.AufzeichnungLaeuft Then nichtLoeschen.Add(_aufzeichnungLaufId)
        If Me.StromplanLaufId > 0 Then nichtLoeschen.Add(Me.StromplanLaufId)

        ' Up to AnzahlZuLoeschen (10) runs are requested, skipping the ids in nichtLoeschen, so
        ' fewer than 10 may come back.
        Dim aelteste As List(Of Database.LaufEintrag) = Database.GetAeltesteLaeufe(AnzahlZuLoeschen, nichtLoeschen)

        If aelteste.Count = 0 Then
            MessageBox.Show(Lokalisierung.Txt("Es sind keine Läufe zum Löschen vorhanden.", "There are no runs to delete."),
                            Lokalisierung.Txt("Löschen", "Delete"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        ' Each run to be deleted is listed on its own line, indented by two spaces, so the user
        ' sees exactly which ones go.
        Dim bestaetigung As String = String.Join(vbCrLf, aelteste.Select(Function(l) "  " & l.ToString()))
        If MessageBox.Show(Lokalisierung.Txt(
            $"ACHTUNG: Die {aelteste.Count} ältesten Läufe werden mit allen Messdaten unwiderruflich aus der Datenbank gelöscht:{vbCrLf}{vbCrLf}{bestaetigung}{vbCrLf}{vbCrLf}Exportieren Sie wichtige Läufe vorher als CSV-Datei.{vbCrLf}Wirklich löschen?",
            $"WARNING: The {aelteste.Count} oldest runs will be permanently deleted from the database, including all measurement data:{vbCrLf}{vbCrLf}{bestaetigung}{vbCrLf}{vbCrLf}Export important runs as a CSV file first.{vbCrLf}Really delete?"),
            Lokalisierung.Txt("Älteste Läufe löschen", "Delete oldest runs"),
            MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) <> DialogResult.Yes Then
            Return
        End If

        Try
            Database.LaeufeLoeschen(aelteste.Select(Function(l) l.Id))
        Catch ex As Exception
            MessageBox.Show(Lokalisierung.Txt($"Löschen fehlgeschlagen: {ex.Message}", $"Delete failed: {ex.Message}"),
                            Lokalisierung.Txt("Fehler", "Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        ' The list is reloaded even after a failed delete, so it shows whatever is actually left
        ' in the database.
        ListeAktualisieren()
    End Sub

    Private Sub btnExport_Click(sender As Object, e As EventArgs) Handles btnExport.Click
        ' TryCast yields Nothing when no entry is selected, which is answered with a hint instead
        ' of an exception.
        Dim lauf = TryCast(cmbLauf.SelectedItem, Database.LaufEintrag)
        If lauf Is Nothing Then
            MessageBox.Show(Lokalisierung.Txt("Bitte einen Lauf aus der Liste auswählen.", "Please select a run from the list."),
                            Lokalisierung.Txt("Kein Lauf gewählt", "No run selected"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Using dlg As New SaveFileDialog()
            dlg.Filter = Lokalisierung.Txt("CSV-Dateien (*.csv)|*.csv|Alle Dateien (*.*)|*.*", "CSV files (*.csv)|*.csv|All files (*.*)|*.*")
            dlg.DefaultExt = "csv"
            ' The default file name is the run's display text plus ".csv".
            dlg.FileName = lauf.ToString() & ".csv"
            If dlg.ShowDialog() <> DialogResult.OK Then Exit Sub

            Try
                ' The database layer writes the chosen run's data to the chosen path; any error is
                ' shown instead of being propagated.
                Database.LaufExportieren(lauf.Id, dlg.FileName)
                MessageBox.Show(Lokalisierung.Txt($"Lauf ""{lauf}"" wurde exportiert.", $"Run ""{lauf}"" was exported."),
                                Lokalisierung.Txt("Export abgeschlossen", "Export completed"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            Catch ex As Exception
                MessageBox.Show(Lokalisierung.Txt($"Export fehlgeschlagen: {ex.Message}", $"Export failed: {ex.Message}"),
                                Lokalisierung.Txt("Fehler", "Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Using
    End Sub


    Private Sub Groupbox_Datenexport_Enter(sender As Object, e As EventArgs)

    End Sub
End Class
