Imports System.Data.SQLite
Imports System.Globalization
Imports System.IO
Imports System.Text

''' <summary>
''' Datenbankzugriff für FenviLor (SQLite).
'''
''' Der Pfad der Datenbankdatei kommt aus dem Installationsmodul
''' (siehe Installation.DatenbankPfad). Die Tabellen werden beim ersten Zugriff
''' automatisch angelegt.
'''
''' Verwendete Pakete: System.Data.SQLite (SQLiteConnection, SQLiteCommand,
''' SQLiteDataReader, SQLiteTransaction).
''' </summary>
Public Module Database

    Private _initialisiert As Boolean = False

    ' Pfad zur Datenbankdatei (aus dem Installationsmodul).
    Public ReadOnly Property DbPath As String
        Get
            Return Installation.DatenbankPfad
        End Get
    End Property

    ' Verbindungstext: "Data Source=...;Version=3;" ist das Standardformat
    ' für SQLite. Version=3 = SQLite-Dateiformat Version 3.
    Public ReadOnly Property ConnectionString As String
        Get
            Return $"Data Source={DbPath};Version=3;"
        End Get
    End Property

    ''' <summary>
    ''' Stellt die Datenbank und ihre Tabellen bereit (legt sie ggf. an).
    ''' Wird automatisch beim ersten Zugriff ausgeführt.
    ''' "CREATE TABLE IF NOT EXISTS" legt die Tabelle nur an, wenn sie noch
    ''' nicht existiert – so ist die Initialisierung immer sicher wiederholbar.
    ''' </summary>
    Public Sub Initialize()
        ' The flag is set only after the work is done, so if setup throws, the next call retries.
        If _initialisiert Then Return

        ' Datenbank über das Installationsmodul bereitstellen.
        Installation.DatenbankBereitstellen()

        ' Datei anlegen, falls sie noch nicht existiert.
        If Not File.Exists(DbPath) Then
            SQLiteConnection.CreateFile(DbPath)
        End If

        Using con As New SQLiteConnection(ConnectionString)
            con.Open()
            Using cmd As New SQLiteCommand(con)
                cmd.CommandText =
                    "CREATE TABLE IF NOT EXISTS Programm (" &
                    "  Id        INTEGER PRIMARY KEY AUTOINCREMENT," &
                    "  Name      TEXT NOT NULL UNIQUE COLLATE NOCASE," &
                    "  Geaendert TEXT NOT NULL);" &
                    "CREATE TABLE IF NOT EXISTS ProgrammSchritt (" &
                    "  Id            INTEGER PRIMARY KEY AUTOINCREMENT," &
                    "  ProgrammId    INTEGER NOT NULL," &
                    "  Reihenfolge   INTEGER NOT NULL," &
                    "  Strom         TEXT NOT NULL," &
                    "  DauerSekunden INTEGER NOT NULL," &
                    "  FOREIGN KEY (ProgrammId) REFERENCES Programm(Id) ON DELETE CASCADE);" &
                    "CREATE TABLE IF NOT EXISTS Einstellung (" &
                    "  Schluessel TEXT PRIMARY KEY," &
                    "  Wert       TEXT);" &
                    "CREATE TABLE IF NOT EXISTS Lauf (" &
                    "  Id    INTEGER PRIMARY KEY AUTOINCREMENT," &
                    "  Name  TEXT," &
                    "  Start TEXT NOT NULL," &
                    "  Ende  TEXT);" &
                    "CREATE TABLE IF NOT EXISTS Messung (" &
                    "  Id            INTEGER PRIMARY KEY AUTOINCREMENT," &
                    "  LaufId        INTEGER NOT NULL," &
                    "  Zeitpunkt     TEXT NOT NULL," &
                    "  SekundeImLauf REAL NOT NULL," &
                    "  Typnummer     TEXT," &
                    "  Strom1 REAL, Strom2 REAL, Strom3 REAL, Strom4 REAL," &
                    "  Spannung1 REAL, Spannung2 REAL, Spannung3 REAL, Spannung4 REAL," &
                    "  Betrieb1 TEXT, Betrieb2 TEXT, Betrieb3 TEXT, Betrieb4 TEXT," &
                    "  Temperatur    TEXT," &
                    "  Rohdaten      TEXT," &
                    "  FOREIGN KEY (LaufId) REFERENCES Lauf(Id) ON DELETE CASCADE);"
                cmd.ExecuteNonQuery()
            End Using

            ' Fehlende Spalten nachträglich ergänzen.
            ' Hintergrund: Die Tabelle Lauf bekam später eine Spalte für den
            ' Profilnamen. "CREATE TABLE IF NOT EXISTS" legt bestehende
            ' Tabellen NICHT um – darum muss die Spalte hier nachgezogen
            ' werden, sonst existiert sie in älteren Datenbanken nicht.
            SpalteErgaenzen(con, "Lauf", "Name", "TEXT")
        End Using
        _initialisiert = True
    End Sub

    ' Ergänzt eine Spalte in einer bereits bestehenden Tabelle,
    ' falls sie nicht schon vorhanden ist.
    Private Sub SpalteErgaenzen(con As SQLiteConnection, tabelle As String,
                                spalte As String, typ As String)
        Dim vorhanden = False
        ' PRAGMA table_info listet die Spalten einer Tabelle auf.
        Using cmd As New SQLiteCommand($"PRAGMA table_info({tabelle})", con)
            Using rdr As SQLiteDataReader = cmd.ExecuteReader()
                While rdr.Read()
                    ' Spalte 1 = Name der Spalte.
                    If String.Equals(rdr.GetValue(1).ToString(), spalte,
                                     StringComparison.OrdinalIgnoreCase) Then
                        vorhanden = True
                        Exit While
                    End If
                End While
            End Using
        End Using

        ' SQLite fills the added column with NULL for existing rows, which is why readers of
        ' Lauf.Name check for DBNull.
        If Not vorhanden Then
            Using cmd As New SQLiteCommand(
                    $"ALTER TABLE {tabelle} ADD COLUMN {spalte} {typ}", con)
                cmd.ExecuteNonQuery()
            End Using
        End If
    End Sub

    ' ======================================================================
    ' Verbindung
    ' ======================================================================

    ' Öffnet eine neue Verbindung. Aufrufer ist verantwortlich, sie per Using zu schließen.
    ' Die Datenbank wird dabei ggf. angelegt.
    Public Function OpenConnection() As SQLiteConnection
        ' Every connection goes through Initialize, so the tables exist before any command runs.
        ' After the first call this costs only the flag check.
        Initialize()
        Dim con As New SQLiteConnection(ConnectionString)
        con.Open()
        Return con
    End Function

    ' ======================================================================
    ' Messläufe / Messdaten
    ' ======================================================================

    ' Legt einen neuen Mess-Lauf an und gibt dessen Id zurück.
    ' Optional bekommt der Lauf einen Namen (z.B. den eines Profils).
    Public Function LaufBeginnen(name As String) As Long
        Using con = OpenConnection()
            Using cmd = con.CreateCommand()
                ' last_insert_rowid() runs in the same command on the same connection, so it
                ' returns the Id of the row inserted here.
                cmd.CommandText = "INSERT INTO Lauf (Name, Start) VALUES (@n, @s); SELECT last_insert_rowid();"
                ' Nothing is stored as "", so only rows written before the Name column was added
                ' have NULL there.
                cmd.Parameters.AddWithValue("@n", If(name, ""))
                ' The fixed-width, 24-hour local format sorts correctly as text.
                ' LaufEintrag.ToString parses it back.
                cmd.Parameters.AddWithValue("@s", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
                Return Convert.ToInt64(cmd.ExecuteScalar())
            End Using
        End Using
    End Function

    ' Beendet einen Lauf durch Setzen des Endzeitpunkts.
    Public Sub LaufBeenden(laufId As Long)
        Using con = OpenConnection()
            Using cmd = con.CreateCommand()
                cmd.CommandText = "UPDATE Lauf SET Ende = @e WHERE Id = @id"
                cmd.Parameters.AddWithValue("@e", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
                cmd.Parameters.AddWithValue("@id", laufId)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' Fügt eine Zeile gültiger Messdaten in die Datenbank ein.
    ' Erwartet wird die Zeile als Zeichenfeld (bereits vom Parser geliefert),
    ' damit die Datenbank-Schicht das gleiche Protokoll wie der Parser versteht.
    Public Sub MessungSpeichern(laufId As Long, sekunde As Double, werte As String())
        ' Each row opens its own connection and commits on its own, so rows saved before a failure
        ' are kept.
        Using con = OpenConnection()
            Using cmd = con.CreateCommand()
                cmd.CommandText =
                    "INSERT INTO Messung (LaufId, Zeitpunkt, SekundeImLauf, Typnummer, " &
                    " Strom1, Strom2, Strom3, Strom4, Spannung1, Spannung2, Spannung3, Spannung4, " &
                    " Betrieb1, Betrieb2, Betrieb3, Betrieb4, Temperatur, Rohdaten) VALUES " &
                    "(@lauf, @zeit, @sek, @typ, @s1, @s2, @s3, @s4, @u1, @u2, @u3, @u4, " &
                    " @b1, @b2, @b3, @b4, @temp, @roh)"
                cmd.Parameters.AddWithValue("@lauf", laufId)
                cmd.Parameters.AddWithValue("@zeit", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
                cmd.Parameters.AddWithValue("@sek", sekunde)
                ' These are the field positions of the parser's protocol: 1 is the type number,
                ' 2–5 the currents, 11–14 the voltages, 23 the temperature and 29–32 the status
                ' values. A short array does not throw. For example, 20 fields still fill the
                ' currents and voltages, but the temperature and status values are stored as "".
                cmd.Parameters.AddWithValue("@typ", Feld(werte, 1))
                cmd.Parameters.AddWithValue("@s1", FeldZahl(werte, 2))
                cmd.Parameters.AddWithValue("@s2", FeldZahl(werte, 3))
                cmd.Parameters.AddWithValue("@s3", FeldZahl(werte, 4))
                cmd.Parameters.AddWithValue("@s4", FeldZahl(werte, 5))
                cmd.Parameters.AddWithValue("@u1", FeldZahl(werte, 11))
                cmd.Parameters.AddWithValue("@u2", FeldZahl(werte, 12))
                cmd.Parameters.AddWithValue("@u3", FeldZahl(werte, 13))
                cmd.Parameters.AddWithValue("@u4", FeldZahl(werte, 14))
                cmd.Parameters.AddWithValue("@b1", Feld(werte, 29))
                cmd.Parameters.AddWithValue("@b2", Feld(werte, 30))
                cmd.Parameters.AddWithValue("@b3", Feld(werte, 31))
                cmd.Parameters.AddWithValue("@b4", Feld(werte, 32))
                cmd.Parameters.AddWithValue("@temp", Feld(werte, 23))
                cmd.Parameters.AddWithValue("@roh", "")
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' Kleine Hilfsfunktion: Gibt das i-te Feld der Werte zurück oder "".
    Private Function Feld(werte As String(), index As Integer) As String
        If werte IsNot Nothing AndAlso index >= 0 AndAlso index < werte.Length Then
            Return werte(index)
        End If
        Return ""
    End Function

    ' Wandelt einen Zahlenstring in eine Zahl, sonst DBNull.
    Private Function FeldZahl(werte As String(), index As Integer) As Object
        Dim s As Double
        ' An empty, blank or unreadable field becomes DBNull, so the column stays NULL instead of
        ' 0. NumberStyles.Any allows thousands separators, so with the invariant culture "1.5" is
        ' read as 1.5 but "1,5" is read as 15.
        If Double.TryParse(Feld(werte, index).Trim(), NumberStyles.Any, CultureInfo.InvariantCulture, s) Then
            Return s
        End If
        Return DBNull.Value
    End Function

    ' ======================================================================
    ' Einstellungen (Schlüssel/Wert)
    ' ======================================================================

    ' Liest eine Einstellung. Liefert "standard", falls noch nicht gesetzt.
    Public Function EinstellungLesen(schluessel As String, Optional standard As String = Nothing) As String
        Using con = OpenConnection()
            Using cmd = con.CreateCommand()
                cmd.CommandText = "SELECT Wert FROM Einstellung WHERE Schluessel = @k"
                cmd.Parameters.AddWithValue("@k", schluessel)
                Dim ergebnis As Object = cmd.ExecuteScalar()
                ' ExecuteScalar gives Nothing when the key is missing and DBNull when Wert is
                ' NULL, and both return standard. A value saved as "" is returned as "", not as
                ' standard.
                If ergebnis Is Nothing OrElse ergebnis Is DBNull.Value Then
                    Return standard
                End If
                Return ergebnis.ToString()
            End Using
        End Using
    End Function

    ' Schreibt eine Einstellung (legt sie an oder überschreibt sie).
    Public Sub EinstellungSchreiben(schluessel As String, wert As String)
        Using con = OpenConnection()
            Using cmd = con.CreateCommand()
                ' OR REPLACE replaces the row when the key already exists. Schluessel has no
                ' NOCASE collation, so "Port" and "port" are separate settings.
                cmd.CommandText = "INSERT OR REPLACE INTO Einstellung (Schluessel, Wert) VALUES (@k, @v)"
                cmd.Parameters.AddWithValue("@k", schluessel)
                cmd.Parameters.AddWithValue("@v", If(wert, ""))
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ' ======================================================================
    ' Profile
    ' ======================================================================

    ' Liefert alle vorhandenen Profilnamen sortiert.
    Public Function GetProgrammNamen() As List(Of String)
        Dim result As New List(Of String)()
        Using con = OpenConnection()
            Using cmd = con.CreateCommand()
                ' The sort uses the same case folding as the UNIQUE constraint on Name.
                cmd.CommandText = "SELECT Name FROM Programm ORDER BY Name COLLATE NOCASE"
                Using rdr As SQLiteDataReader = cmd.ExecuteReader()
                    While rdr.Read()
                        result.Add(rdr.GetString(0))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ' Sucht das zuletzt gespeicherte (neueste) Profil.
    Public Function GetNeuesterProgrammName() As String
        Using con = OpenConnection()
            Using cmd = con.CreateCommand()
                ' Geaendert ist der Zeitstempel (YYYY-MM-DD HH:MM:SS) der letzten
                ' Speicherung; absteigend sortiert liefert LIMIT 1 das neueste Profil.
                cmd.CommandText = "SELECT Name FROM Programm ORDER BY Geaendert DESC, Id DESC LIMIT 1"
                Dim ergebnis As Object = cmd.ExecuteScalar()
                If ergebnis Is Nothing OrElse ergebnis Is DBNull.Value Then Return Nothing
                Return ergebnis.ToString()
            End Using
        End Using
    End Function

    ' Prüft, ob ein Profil mit diesem Namen existiert.
    Public Function ProgrammExistiert(name As String) As Boolean
        Using con = OpenConnection()
            Using cmd = con.CreateCommand()
                ' NOCASE makes "Test" and "TEST" the same profile. It folds ASCII letters only, so
                ' "Ä" and "ä" stay different.
                cmd.CommandText = "SELECT COUNT(*) FROM Programm WHERE Name = @n COLLATE NOCASE"
                cmd.Parameters.AddWithValue("@n", name)
                Return Convert.ToInt64(cmd.ExecuteScalar()) > 0
            End Using
        End Using
    End Function

    ' Speichert ein Profil mit seinen Schritten. Vorhandene Schritte werden ersetzt.
    Public Sub ProgrammSpeichern(name As String, schritte As IEnumerable(Of ProfilSchritt))
        ' One timestamp is taken for the whole save.
        Dim jetzt As String = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss")
        Using con = OpenConnection()
            ' If any step fails, the transaction is disposed without Commit and rolled back, so
            ' the old steps remain.
            Using trans = con.BeginTransaction()
                Dim programmId As Long
                ' Programm anlegen oder aktualisieren.
                Using cmd = con.CreateCommand()
                    cmd.Transaction = trans
                    cmd.CommandText = "SELECT Id FROM Programm WHERE Name = @n COLLATE NOCASE"
                    cmd.Parameters.AddWithValue("@n", name)
                    Dim vorhanden As Object = cmd.ExecuteScalar()
                    If vorhanden IsNot Nothing AndAlso vorhanden IsNot DBNull.Value Then
                        programmId = Convert.ToInt64(vorhanden)
                    Else
                        ' -1 means not found. AUTOINCREMENT ids start at 1, so a real Id is never
                        ' negative.
                        programmId = -1
                    End If
                End Using

                ' Only Geaendert is updated, so the stored spelling of the name is kept. Saving
                ' "test" over "Test" leaves it as "Test".
                If programmId >= 0 Then
                    ' Bestehendes Profil: Zeitstempel anpassen, alte Schritte löschen.
                    Using cmd = con.CreateCommand()
                        cmd.Transaction = trans
                        cmd.CommandText = "UPDATE Programm SET Geaendert = @g WHERE Id = @id"
                        cmd.Parameters.AddWithValue("@g", jetzt)
                        cmd.Parameters.AddWithValue("@id", programmId)
                        cmd.ExecuteNonQuery()
                    End Using
                    Using cmd = con.CreateCommand()
                        cmd.Transaction = trans
                        cmd.CommandText = "DELETE FROM ProgrammSchritt WHERE ProgrammId = @id"
                        cmd.Parameters.AddWithValue("@id", programmId)
                        cmd.ExecuteNonQuery()
                    End Using
                Else
                    ' Neues Profil anlegen.
                    Using cmd = con.CreateCommand()
                        cmd.Transaction = trans
                        cmd.CommandText = "INSERT INTO Programm (Name, Geaendert) VALUES (@n, @g); SELECT last_insert_rowid();"
                        cmd.Parameters.AddWithValue("@n", name)
                        cmd.Parameters.AddWithValue("@g", jetzt)
                        programmId = Convert.ToInt64(cmd.ExecuteScalar())
                    End Using
                End If

                ' Schritte anhängen.
                Dim reihenfolge As Integer = 0
                ' An empty sequence saves a profile without steps. An exception while enumerating
                ' rolls back the whole save.
                For Each schritt In schritte
                    Using cmd = con.CreateCommand()
                        cmd.Transaction = trans
                        cmd.CommandText = "INSERT INTO ProgrammSchritt (ProgrammId, Reihenfolge, Strom, DauerSekunden) VALUES (@p, @r, @s, @d)"
                        cmd.Parameters.AddWithValue("@p", programmId)
                        cmd.Parameters.AddWithValue("@r", reihenfolge)
                        ' Strom is stored as invariant text and read back with Decimal.Parse, so
                        ' the value does not depend on the UI culture.
                        cmd.Parameters.AddWithValue("@s", schritt.Strom.ToString(CultureInfo.InvariantCulture))
                        ' CLng rounds to the nearest whole second, with halves going to even: 1.4
                        ' s becomes 1, 1.5 s becomes 2 and 2.5 s becomes 2.
                        cmd.Parameters.AddWithValue("@d", CLng(schritt.Dauer.TotalSeconds))
                        cmd.ExecuteNonQuery()
                    End Using
                    reihenfolge += 1
                Next

                trans.Commit()
            End Using
        End Using
    End Sub

    ' Lädt ein Profil anhand seines Namens und liefert seine Schritte zurück.
    Public Function ProgrammLaden(name As String) As List(Of ProfilSchritt)
        Dim result As New List(Of ProfilSchritt)()
        Using con = OpenConnection()
            Using cmd = con.CreateCommand()
                ' An unknown name returns an empty list, just like a profile with no steps.
                cmd.CommandText = "SELECT s.Strom, s.DauerSekunden FROM ProgrammSchritt s JOIN Programm p ON p.Id = s.ProgrammId WHERE p.Name = @n COLLATE NOCASE ORDER BY s.Reihenfolge"
                cmd.Parameters.AddWithValue("@n", name)
                Using rdr As SQLiteDataReader = cmd.ExecuteReader()
                    While rdr.Read()
                        ' Decimal.Parse throws if Strom is not invariant decimal text, which is
                        ' the format ProgrammSpeichern writes.
                        Dim wert As Decimal = Decimal.Parse(rdr.GetValue(0).ToString(), CultureInfo.InvariantCulture)
                        Dim dauer As Long = Convert.ToInt64(rdr.GetValue(1))
                        result.Add(New ProfilSchritt(wert, TimeSpan.FromSeconds(dauer)))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ' Löscht ein Profil (Name eindeutig, KEIN Undo).
    Public Sub ProgrammLoeschen(name As String)
        Using con = OpenConnection()
            Using trans = con.BeginTransaction()
                ' Erst Schritte entfernen, sonst verletzt es die
                ' Fremdschlüssel-Einschränkung (ON DELETE CASCADE ist zwar gesetzt,
                ' aber SQLite nutzt CASCADE nicht automatisch; explizites Löschen
                ' ist sicherer).
                Dim programmId As Long = -1
                Using cmd = con.CreateCommand()
                    cmd.Transaction = trans
                    cmd.CommandText = "SELECT Id FROM Programm WHERE Name = @n COLLATE NOCASE"
                    cmd.Parameters.AddWithValue("@n", name)
                    Dim v As Object = cmd.ExecuteScalar()
                    If v IsNot Nothing AndAlso v IsNot DBNull.Value Then programmId = Convert.ToInt64(v)
                End Using
                If programmId >= 0 Then
                    Using cmd = con.CreateCommand()
                        cmd.Transaction = trans
                        cmd.CommandText = "DELETE FROM ProgrammSchritt WHERE ProgrammId = @id"
                        cmd.Parameters.AddWithValue("@id", programmId)
                        cmd.ExecuteNonQuery()
                    End Using
                    Using cmd = con.CreateCommand()
                        cmd.Transaction = trans
                        cmd.CommandText = "DELETE FROM Programm WHERE Id = @id"
                        cmd.Parameters.AddWithValue("@id", programmId)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
                trans.Commit()
            End Using
        End Using
    End Sub

    ' Beschreibt einen gespeicherten Lauf für die Lauf-Auswahl.
    ' Name ist das Profil (kann leer sein) und erscheint im Anzeigetext.
    Public Class LaufEintrag
        Public ReadOnly Id As Long
        Public ReadOnly Start As String
        Public ReadOnly Name As String
        Public Sub New(id As Long, start As String, name As String)
            Me.Id = id
            Me.Start = start
            Me.Name = name
        End Sub
        Public Overrides Function ToString() As String
            ' Anzeige des Starts im 24-Stunden-Format (CultureInfo.InvariantCulture)
            Dim anzeigeStart As String = Start
            Dim datum As DateTime
            ' If Start cannot be parsed, the raw stored text is shown unchanged.
            If DateTime.TryParse(Start, CultureInfo.InvariantCulture, DateTimeStyles.None, datum) Then
                ' Hyphens in the time are needed because ':' is not allowed in Windows file names
                ' and would be replaced by "_" below.
                anzeigeStart = datum.ToString("yyyy-MM-dd HH-mm-ss")
            End If
            Dim ausgabeText As String = $"{Id} - {anzeigeStart} - {Name}"

            ' Zeichen, die in Dateinamen ungültig sind, durch "_" ersetzen.
            For Each c In Path.GetInvalidFileNameChars
                ' Any character from GetInvalidFileNameChars becomes "_". For example, a name
                ' "A/B" is shown as "A_B".
                ausgabeText = ausgabeText.Replace(c, "_"c)
            Next
            Return ausgabeText
        End Function
    End Class

    ' Alle vorhandenen Läufe (ohne Messwerte), neueste zuerst.
    Public Function GetLaeufe() As List(Of LaufEintrag)
        Dim result As New List(Of LaufEintrag)()
        Using con = OpenConnection()
            Using cmd = con.CreateCommand()
                ' AUTOINCREMENT never reuses ids, so Id order is insertion order and does not
                ' depend on the Start text.
                cmd.CommandText = "SELECT Id, Start, Name FROM Lauf ORDER BY Id DESC"
                Using rdr As SQLiteDataReader = cmd.ExecuteReader()
                    While rdr.Read()
                        ' Name ist nachträglich ergänzt und kann bei älteren
                        ' Datenbanken noch leer sein – darum prüfen wir auf DBNull.
                        Dim name As String = If(rdr.IsDBNull(2), "", rdr.GetString(2))
                        ' Start is NOT NULL in the schema, so GetString(1) does not meet DBNull
                        ' here.
                        result.Add(New LaufEintrag(rdr.GetInt64(0), rdr.GetString(1), name))
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ' Liefert bis zu "anzahl" der ältesten vorhandenen Läufe,
    ' ohne die Läufe, deren Ids in ausgenommeneIds stehen.
    Public Function GetAeltesteLaeufe(anzahl As Integer, ausgenommeneIds As IEnumerable(Of Long)) As List(Of LaufEintrag)
        ' A Nothing argument makes the HashSet constructor throw. An anzahl of 0 or less returns
        ' an empty list.
        Dim ausgenommen As New HashSet(Of Long)(ausgenommeneIds)
        Dim result As New List(Of LaufEintrag)()
        Using con = OpenConnection()
            Using cmd = con.CreateCommand()
                ' Aufsteigend sortiert (älteste zuerst), danach die ersten
                ' Einträge, die nicht ausgenommen sind.
                cmd.CommandText = "SELECT Id, Start, Name FROM Lauf ORDER BY Id ASC"
                Using rdr As SQLiteDataReader = cmd.ExecuteReader()
                    ' Reading stops as soon as anzahl entries have been collected.
                    While rdr.Read() AndAlso result.Count < anzahl
                        If Not ausgenommen.Contains(rdr.GetInt64(0)) Then
                            Dim name As String = If(rdr.IsDBNull(2), "", rdr.GetString(2))
                            result.Add(New LaufEintrag(rdr.GetInt64(0), rdr.GetString(1), name))
                        End If
                    End While
                End Using
            End Using
        End Using
        Return result
    End Function

    ' Löscht eine Auswahl von Läufen inklusive aller ihrer (verknüpften) Messwerte.
    Public Sub LaeufeLoeschen(ids As IEnumerable(Of Long))
        Using con = OpenConnection()
            Using trans = con.BeginTransaction()
                For Each id In ids
                    ' Measurements are deleted before their run, in the same order as in
                    ' ProgrammLoeschen. Ids that do not exist affect no rows. The single
                    ' transaction deletes either all requested runs or none.
                    For Each sql In {"DELETE FROM Messung WHERE LaufId = @id",
                                     "DELETE FROM Lauf WHERE Id = @id"}
                        Using cmd = con.CreateCommand()
                            cmd.Transaction = trans
                            cmd.CommandText = sql
                            cmd.Parameters.AddWithValue("@id", id)
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                Next
                trans.Commit()
            End Using
        End Using
    End Sub

    ' Exportiert alle Messwerte eines Laufs als CSV-Datei.
    ' Trennzeichen ist das Semikolon (";").
    Public Sub LaufExportieren(laufId As Long, dateipfad As String)
        ' Den Namen (Profil) enthält der Lauf, nicht die Messung.
        Dim spalten = {"Zeitpunkt", "SekundeImLauf", "Typnummer",
                       "Strom1", "Strom2", "Strom3", "Strom4",
                       "Spannung1", "Spannung2", "Spannung3", "Spannung4",
                       "Betrieb1", "Betrieb2", "Betrieb3", "Betrieb4",
                       "Temperatur"}
        Dim sep As String = ";"

        ' False overwrites an existing file. The file is created before the query, so it exists
        ' even if reading fails. Encoding.UTF8 writes a byte order mark.
        Using sw As New StreamWriter(dateipfad, False, Encoding.UTF8)
            ' The header is written even when the run has no measurements.
            sw.WriteLine(String.Join(sep, spalten))
            Using con = OpenConnection()
                Using cmd = con.CreateCommand()
                    ' The same array builds both the header and the SELECT, so the column order
                    ' always matches the header.
                    cmd.CommandText = $"SELECT {String.Join(", ", spalten)} FROM Messung WHERE LaufId = @id ORDER BY Id"
                    cmd.Parameters.AddWithValue("@id", laufId)
                    Using rdr As SQLiteDataReader = cmd.ExecuteReader()
                        ' The buffer is reused for every row. Every slot is overwritten each time,
                        ' so no value carries over.
                        Dim zeile(spalten.Length - 1) As String
                        While rdr.Read()
                            For i = 0 To spalten.Length - 1
                                ' Numbers follow the current culture: 1.5 is written as "1,5"
                                ' under German settings. The semicolon separator keeps that
                                ' decimal comma from splitting a field.
                                zeile(i) = If(rdr.IsDBNull(i), "",
                                    Convert.ToString(rdr.GetValue(i), CultureInfo.CurrentCulture))
                            Next
                            sw.WriteLine(String.Join(sep, zeile))
                        End While
                    End Using
                End Using
            End Using
        End Using
    End Sub

End Module
