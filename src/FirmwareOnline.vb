Imports System.Configuration
Imports System.IO
Imports System.Net

''' <summary>
''' Firmware auf dem Server: neueste Versionen je Gerätesektion ("1k" = 1-Kanal-,
''' "4k" = 4-Kanal-Gerät) und Download der aktuellen Firmwaredateien.
''' Die Serveradresse steht in App.config (appSettings "FirmwareServer").
''' </summary>
Public Module FirmwareOnline

    ''' <summary>Versionsliste auf dem Server: Sektionen [1k]/[4k] mit Version=V_X_XX und Datei=….bin.</summary>
    Private Const VersionsListe As String = "versionen.txt"

    ''' <summary>
    ''' Immutable version number built from the two numeric parts of a label like V_3_22 and
    ''' compared part by part; only IstNeuerAls and Lesen give it meaning.
    ''' </summary>
    Public Class FirmwareVersion
        Public ReadOnly Hauptversion As Integer
        Public ReadOnly Minorversion As Integer

        Public Sub New(hauptversion As Integer, minorversion As Integer)
            Me.Hauptversion = hauptversion
            Me.Minorversion = minorversion
        End Sub

        ''' <summary>
        ''' Compares the minor parts as whole numbers, not as decimal digits: 3.22 against 3.9 has
        ''' equal main versions, then 22 &gt; 9 gives True. Equal versions give False both ways.
        ''' </summary>
        Public Function IstNeuerAls(andere As FirmwareVersion) As Boolean
            If Hauptversion <> andere.Hauptversion Then Return Hauptversion > andere.Hauptversion
            Return Minorversion > andere.Minorversion
        End Function

        ''' <summary>Liest "V_3_22"; Nothing, wenn die Bezeichnung nicht passt.</summary>
        Public Shared Function Lesen(bezeichnung As String) As FirmwareVersion
            ' A label of Nothing makes Trim throw here. Only the second and third parts are read:
            ' "V_3_22_b" gives 3.22, "V_3" has two parts and gives Nothing, and the text before
            ' the first underscore is never checked.
            Dim teile() As String = bezeichnung.Trim().Split("_"c)
            Dim haupt, minor As Integer
            If teile.Length < 3 OrElse Not Integer.TryParse(teile(1), haupt) OrElse Not Integer.TryParse(teile(2), minor) Then Return Nothing
            Return New FirmwareVersion(haupt, minor)
        End Function
    End Class

    ''' <summary>Ordner des Benutzers, in dem die Firmwaredateien abgelegt werden.</summary>
    Public ReadOnly Property FirmwareDownloadOrdner As String
        Get
            ' Same base folder as the database in Installation, with a Firmware subfolder.
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "FenviLor", "Firmware")
        End Get
    End Property

    Private ReadOnly Property ServerAdresse As Uri
        Get
            ' Read on every use, so App.config changes need no restart. A missing setting makes
            ' the Uri constructor throw, which both public methods catch. When a relative name is
            ' resolved against this base, a base path without a trailing slash loses its last
            ' segment.
            Return New Uri(ConfigurationManager.AppSettings("FirmwareServer"))
        End Get
    End Property

    ''' <summary>Sektion → Schlüssel → Wert der Versionsliste.</summary>
    Private Async Function VersionsListeLadenAsync() As Task(Of Dictionary(Of String, Dictionary(Of String, String)))
        ' Section and key names are matched without regard to case, so [4K] and [4k] are the same
        ' section.
        Dim sektionen As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
        Dim aktuelle As Dictionary(Of String, String) = Nothing
        Using client As New WebClient()
            Dim text As String = Await client.DownloadStringTaskAsync(New Uri(ServerAdresse, VersionsListe))
            ' Splitting on CR and LF separately with empty entries removed handles both CRLF and
            ' LF files. A blank line of spaces trims to "" and matches neither branch.
            For Each zeile In text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(z) z.Trim())
                If zeile.StartsWith("[") AndAlso zeile.EndsWith("]") Then
                    aktuelle = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                    ' A repeated section header replaces the earlier section with a fresh, empty
                    ' one. Keys are taken only after a first header, so lines before it are
                    ' dropped.
                    sektionen(zeile.Substring(1, zeile.Length - 2).Trim()) = aktuelle
                ElseIf aktuelle IsNot Nothing AndAlso zeile.Contains("=") Then
                    ' The line is cut at its first "=", so "Datei=a=b.bin" gives key Datei and
                    ' value "a=b.bin". A repeated key keeps its last value.
                    aktuelle(zeile.Substring(0, zeile.IndexOf("="c)).Trim()) = zeile.Substring(zeile.IndexOf("="c) + 1).Trim()
                End If
            Next
        End Using
        Return sektionen
    End Function

    ''' <summary>Neueste Version je Sektion; Nothing, wenn der Server oder die Liste nicht lesbar ist.</summary>
    Public Async Function NeuesteVersionenLadenAsync() As Task(Of Dictionary(Of String, FirmwareVersion))
        ' Any failure, from the network, the config or the parsing, ends in Nothing. A caller can
        ' therefore tell a failed check (Nothing) from a list without readable versions (an empty
        ' dictionary).
        Try
            Dim ergebnis As New Dictionary(Of String, FirmwareVersion)()
            For Each sektion In Await VersionsListeLadenAsync()
                Dim wert As String = Nothing
                ' Sections without a Version key, or whose label Lesen rejects, are left out
                ' rather than failing the whole result.
                If Not sektion.Value.TryGetValue("Version", wert) Then Continue For
                Dim version = FirmwareVersion.Lesen(wert)
                If version IsNot Nothing Then ergebnis(sektion.Key) = version
            Next
            Return ergebnis
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>Lädt die aktuelle Firmwaredatei jeder Sektion in den FirmwareDownloadOrdner; ein Fehler wird gemeldet.</summary>
    Public Async Function AktuelleFirmwareHerunterladenAsync() As Task
        Try
            ' Created before the list is fetched, so the folder exists even if the download fails.
            Directory.CreateDirectory(FirmwareDownloadOrdner)
            For Each sektion In Await VersionsListeLadenAsync()
                Dim datei As String = Nothing
                If Not sektion.Value.TryGetValue("Datei", datei) Then Continue For
                Using client As New WebClient()
                    ' GetFileName drops any folder part of the Datei value, so every file lands
                    ' directly in the download folder. A failing download stops the loop, and
                    ' files already fetched stay in place.
                    Await client.DownloadFileTaskAsync(New Uri(ServerAdresse, datei), Path.Combine(FirmwareDownloadOrdner, Path.GetFileName(datei)))
                End Using
            Next
        Catch ex As Exception
            ' The exception text is appended to both language variants.
            MessageBox.Show(Lokalisierung.Txt($"Die Firmware konnte nicht heruntergeladen werden:{vbCrLf}{ex.Message}",
                                              $"The firmware could not be downloaded:{vbCrLf}{ex.Message}"),
                            Lokalisierung.Txt("Firmware herunterladen", "Download firmware"),
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Function

End Module
