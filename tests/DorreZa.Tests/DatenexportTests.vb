''' <summary>
''' Tests recording, CSV export and run deletion in the data export view against the real database.
''' The FenviLor collection makes xUnit run these tests one after another with the other classes of
''' that collection, which share the same database and settings. Before each test the constructor
''' switches to German, deletes every stored run, shows the view, marks it connected and feeds it
''' one reading. Dispose closes the form.
''' </summary>
<Collection("FenviLor")>
Public Class DatenexportTests
    Implements IDisposable

    Private ReadOnly _export As New Datenexport()
    Private ReadOnly _form As Form
    ''' <summary>
    ''' A 4035 reading whose four channel states are 0, 3, 0 and 3, split into fields as the device
    ''' sends them.
    ''' </summary>
    Private ReadOnly _werte As String() = Geraeteleitung.Messwerte("4035", "V_3_21", "0&3&0&3").Split("&"c)

    Public Sub New()
        Umgebung.Deutsch()
        Database.LaeufeLoeschen(Database.GetLaeufe().Select(Function(l) l.Id))
        _form = Umgebung.Zeigen(_export)
        _export.VerbindungAktualisieren(True)
        _export.MesswerteEmpfangen(_werte)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _form.Dispose()
    End Sub

    <Fact>
    Public Sub ManualRecordingStoresANamedRunThatExportsAsCsv()
        _export.tb_manuell_aufzeichnung.Text = "Probe"
        _export.btnManuelleAufzeichnung.PerformClick()
        Assert.True(_export.AufzeichnungLaeuft)
        _export.btnManuelleAufzeichnung.PerformClick()
        Assert.False(_export.AufzeichnungLaeuft)

        Dim lauf = DirectCast(_export.cmbLauf.SelectedItem, Database.LaufEintrag)
        Assert.EndsWith(" Probe", lauf.Name)
        Dim csv = Path.Combine(Umgebung.Ordner, "export.csv")
        Dim titel = Umgebung.DialogeBeantworten(csv, "OK")
        _export.btnExport.PerformClick()
        Assert.Equal("Export abgeschlossen", titel.Last())

        Dim zeilen = File.ReadAllLines(csv)
        Assert.Equal("Zeitpunkt;SekundeImLauf;Typnummer;Strom1;Strom2;Strom3;Strom4;Spannung1;Spannung2;Spannung3;Spannung4;Betrieb1;Betrieb2;Betrieb3;Betrieb4;Temperatur", zeilen(0))
        Assert.Equal(2, zeilen.Length)
        ' The first two columns hold time values and are skipped. The rest follow the header:
        ' type, four currents, four voltages, the four states from the reading and the temperature
        ' 31.5, with decimal points.
        Assert.Equal("4035;200;0;200;0;0.4;0;0.4;0;0;3;0;3;31.5", String.Join(";", zeilen(1).Split(";"c).Skip(2)))
    End Sub

    <Fact>
    Public Sub AFailedWriteEndsTheRecordingWithAMessage()
        ' Reconnected, the recording starts before the first reading, which is then written at once.
        _export.VerbindungAktualisieren(False)
        _export.VerbindungAktualisieren(True)
        _export.btnManuelleAufzeichnung.PerformClick()
        Dim db = Installation.DatenbankPfad
        ' Moving the database away makes the next write fail. Finally removes any file created in
        ' the meantime before restoring the original; File.Delete does nothing when no file is
        ' there.
        File.Move(db, db & ".weg")
        Try
            Dim titel = Umgebung.DialogeBeantworten("OK")
            _export.MesswerteEmpfangen(_werte)
            Assert.Equal({"Fehler"}, titel)
            Assert.False(_export.AufzeichnungLaeuft)
        Finally
            File.Delete(db)
            File.Move(db & ".weg", db)
        End Try
    End Sub

    <Fact>
    Public Sub DeletingTheOldestRunsAsksFirstAndKeepsTheRunningOnes()
        Dim alt = {Database.LaufBeginnen("L1"), Database.LaufBeginnen("L2"), Database.LaufBeginnen("L3")}
        _export.StromplanLaufId = alt(1)
        _export.btnManuelleAufzeichnung.PerformClick()
        ' Runs given as exclusions are skipped: L2, the plan's run, drops out. The id 99, which
        ' matches no run, changes nothing.
        Assert.Equal({"L1", "L3"}, Database.GetAeltesteLaeufe(2, {alt(1), 99L}).Select(Function(l) l.Name))
        Assert.Equal({"L1"}, Database.GetAeltesteLaeufe(1, {}).Select(Function(l) l.Name))

        Dim titel = Umgebung.DialogeBeantworten("No")
        _export.btnAelteste10Loeschen.PerformClick()
        Assert.Equal({"Älteste Läufe löschen"}, titel)
        ' Answering No keeps L1–L3 and the manual recording started above.
        Assert.Equal(4, Database.GetLaeufe().Count)

        Umgebung.DialogeBeantworten("Yes")
        _export.btnAelteste10Loeschen.PerformClick()
        Assert.Equal({alt(1)}, Database.GetLaeufe().Select(Function(l) l.Id).Where(Function(id) id <= alt(2)))
        ' Only L2 and the still-running manual recording are left.
        Assert.Equal(2, _export.cmbLauf.Items.Count)
        _export.AufzeichnungBeenden()
    End Sub

    <Fact>
    Public Sub ShortOrUnreadableReadingsLeaveTheirColumnsEmpty()
        Dim lauf = Database.LaufBeginnen("kurz")
        Database.MessungSpeichern(lauf, 1.5, {"#", "4035", "", " 7 ", "viel"})
        Dim csv = Path.Combine(Umgebung.Ordner, "kurz.csv")
        Database.LaufExportieren(lauf, csv)
        ' Fields are read per column: the empty field and "viel" give empty cells, " 7 " is
        ' trimmed to 7, and every column past the fifth field stays empty.
        Assert.Equal("1.5;4035;;7;;;;;;;;;;;", String.Join(";", File.ReadAllLines(csv)(1).Split(";"c).Skip(1)))
    End Sub

End Class
