Imports System.IO

''' <summary>
''' Installation von FenviLor für den aktuellen Benutzer: Zielordner,
''' Programmkopie, Verknüpfungen, Programmsymbol und Ablage der Datenbank.
''' </summary>
Public Module Installation

    Private Const KeyOrdner As String = "Installation.Ordner"
    Private Const ProgrammDatei As String = "FenviLor.exe"

    ''' <summary>Datenbankdatei im Datenordner des Benutzers; sie folgt nicht dem Installationsordner.</summary>
    Public ReadOnly Property DatenbankPfad As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "FenviLor", "FenviLor.db")
        End Get
    End Property

    ''' <summary>Vorschlag für eine Erstinstallation.</summary>
    Public ReadOnly Property StandardZielordner As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Programs", "FenviLor")
        End Get
    End Property

    ''' <summary>Legt den Ordner der Datenbank an; eine vorhandene Datenbank bleibt unverändert.</summary>
    Public Sub DatenbankBereitstellen()
        Directory.CreateDirectory(Path.GetDirectoryName(DatenbankPfad))
    End Sub

    ''' <summary>Ordner der letzten Installation, solange dort noch FenviLor.exe liegt, sonst Nothing.</summary>
    Public Function InstallationsOrdner() As String
        Dim ordner As String = Database.EinstellungLesen(KeyOrdner, "")
        If ordner.Length = 0 OrElse Not File.Exists(Path.Combine(ordner, ProgrammDatei)) Then Return Nothing
        Return ordner
    End Function

    ''' <summary>
    ''' Kopiert das laufende Programm mit allen Dateien neben ihm in den Zielordner
    ''' (über eine ältere Kopie), merkt sich den Ordner und legt die gewünschten Verknüpfungen an.
    ''' </summary>
    Public Sub Installieren(zielordner As String, desktop As Boolean, startmenue As Boolean)
        Dim ziel As String = Path.GetFullPath(zielordner)
        Directory.CreateDirectory(ziel)
        Dim quelle As String = Path.GetDirectoryName(GetType(Installation).Assembly.Location)
        For Each datei In Directory.GetFiles(quelle, "*", SearchOption.AllDirectories)
            Dim kopie As String = Path.Combine(ziel, datei.Substring(quelle.Length).TrimStart(Path.DirectorySeparatorChar))
            Directory.CreateDirectory(Path.GetDirectoryName(kopie))
            File.Copy(datei, kopie, True)
        Next
        Database.EinstellungSchreiben(KeyOrdner, ziel)

        Dim programm As String = Path.Combine(ziel, ProgrammDatei)
        If desktop Then VerknuepfungAnlegen(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), programm)
        ' Ohne Programmordner (Mono unter Linux liefert "") gibt es keine Startmenü-Verknüpfung.
        Dim programme As String = Environment.GetFolderPath(Environment.SpecialFolder.Programs)
        If startmenue AndAlso programme.Length > 0 Then VerknuepfungAnlegen(programme, programm)
    End Sub

    ' Internet-Verknüpfung (.url) statt .lnk, damit kein COM nötig ist.
    Private Sub VerknuepfungAnlegen(ordner As String, programm As String)
        Directory.CreateDirectory(ordner)
        File.WriteAllText(Path.Combine(ordner, "FenviLor.url"),
                          "[InternetShortcut]" & vbCrLf &
                          "URL=" & New Uri(programm).AbsoluteUri & vbCrLf &
                          "IconIndex=0" & vbCrLf &
                          "IconFile=" & programm & vbCrLf)
    End Sub

    ''' <summary>Gibt dem Formular das Programmsymbol.</summary>
    Public Sub IconSetzen(form As Form)
        form.Icon = CType(New ComponentModel.ComponentResourceManager(GetType(FenviLor)).GetObject("$this.Icon"), Icon)
    End Sub

End Module
