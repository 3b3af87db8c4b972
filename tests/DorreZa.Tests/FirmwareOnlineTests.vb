Imports System.Net.Sockets

<Collection("FenviLor")>
Public Class FirmwareOnlineTests
    Implements IDisposable

    Private ReadOnly _serverOrdner As String = Path.Combine(Umgebung.Ordner, "server")
    Private _server As Process

    Public Sub New()
        Umgebung.Deutsch()
        Directory.CreateDirectory(_serverOrdner)
        ' Two sections, each with a version and a file name; the newest-version lookup reads one
        ' entry per section and turns V_3_22 into 3.22.
        File.WriteAllText(Path.Combine(_serverOrdner, "versionen.txt"), "[1k]" & vbLf & "Version=V_3_22" & vbLf & "Datei=V_3_22_1k.bin" & vbLf & "[4k]" & vbLf & "Version=V_3_23" & vbLf & "Datei=V_3_23_4k.bin" & vbLf)
        File.WriteAllBytes(Path.Combine(_serverOrdner, "V_3_22_1k.bin"), {1, 2, 3})
        File.WriteAllBytes(Path.Combine(_serverOrdner, "V_3_23_4k.bin"), {4, 0, 5, 6})
    End Sub

    ' The firmware server on this machine, at the address in the test's App.config.
    Private Sub ServerStarten()
        ' Serves the folder over HTTP on loopback port 8766 with Python's built-in server, with
        ' its output redirected away from the test log.
        _server = Process.Start(New ProcessStartInfo("python3", $"-m http.server 8766 --bind 127.0.0.1 --directory ""{_serverOrdner}""") With {.UseShellExecute = False, .RedirectStandardError = True, .RedirectStandardOutput = True})
        ' Polls a TCP connect until the server listens, so no request goes to a port that is not
        ' open yet.
        Umgebung.Warten(Function()
                            Try
                                Using verbindung As New TcpClient("127.0.0.1", 8766)
                                    Return True
                                End Using
                            Catch
                                Return False
                            End Try
                        End Function)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If _server IsNot Nothing AndAlso Not _server.HasExited Then _server.Kill()
        ' _server is Nothing when a test never started it; waiting for the exit lets the next test
        ' bind port 8766 again.
        _server?.WaitForExit()
    End Sub

    Private Shared Function Ergebnis(Of T)(aufgabe As Task(Of T)) As T
        ' Polls with the message loop running instead of blocking on Result, and reads Result only
        ' after the task has finished.
        Umgebung.Warten(Function() aufgabe.IsCompleted, 20)
        Return aufgabe.Result
    End Function

    <Fact>
    Public Sub UpdateButtonTellsWhetherANewerFirmwareIsOnline()
        ServerStarten()
        ' The line reports firmware V_3_21, older than both server versions, or V_3_23, equal to
        ' the 4k version, and the button text must say which.
        For Each fall In {({"V_3_21", "KSQupdater - neue Firmwareversion verfügbar"}), ({"V_3_23", "KSQ Updater - Firmware aktuell"})}
            Database.EinstellungSchreiben("Verbindung.Port", Geraeteleitung.ProgrammPort)
            Database.EinstellungSchreiben("Verbindung.Offen", "1")
            ' The line is created first, so its port link exists when the window opens the stored
            ' port; Using disposes the two in reverse order.
            Using leitung As New Geraeteleitung(firmware:=fall(0)), fenster As New FenviLor()
                Umgebung.Zeigen(fenster)
                Umgebung.Warten(Function() fenster.ucVerbindung.FirmwareUpdateText <> "KSQ Firmware Update")
                Assert.Equal(fall(1), fenster.ucVerbindung.FirmwareUpdateText)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub NewestVersionsAreReadPerSectionAndNothingWithoutServer()
        ' Nothing listens yet, so the lookup yields Nothing instead of throwing.
        Assert.Null(Ergebnis(FirmwareOnline.NeuesteVersionenLadenAsync()))
        ServerStarten()
        Dim versionen = Ergebnis(FirmwareOnline.NeuesteVersionenLadenAsync())
        Assert.Equal({"1k:3.22", "4k:3.23"}, versionen.Select(Function(v) $"{v.Key}:{v.Value.Hauptversion}.{v.Value.Minorversion}").OrderBy(Function(s) s))

        Dim v3_21 As New FirmwareOnline.FirmwareVersion(3, 21)
        Assert.True(versionen("4k").IstNeuerAls(v3_21))
        ' The major version is compared first: 4.0 is newer than 3.99 but not the other way round,
        ' and equal versions are not newer.
        Assert.False(v3_21.IstNeuerAls(New FirmwareOnline.FirmwareVersion(3, 21)))
        Assert.True(New FirmwareOnline.FirmwareVersion(4, 0).IstNeuerAls(New FirmwareOnline.FirmwareVersion(3, 99)))
        Assert.False(New FirmwareOnline.FirmwareVersion(3, 99).IstNeuerAls(New FirmwareOnline.FirmwareVersion(4, 0)))
    End Sub

    <Fact>
    Public Sub DownloadFillsTheFirmwareFolderThenTheUpdaterOpens()
        ServerStarten()
        Using fenster As New FenviLor()
            Umgebung.Zeigen(fenster)
            ' Answers Yes to the download question, then closes the updater window that opens
            ' afterwards.
            Dim titel = Umgebung.DialogeBeantworten("Yes", "Schließen")
            fenster.ucVerbindung.btnFirmwareUpdate.PerformClick()
            Umgebung.Warten(Function() titel.Count = 2)
            Assert.Equal({"Firmware herunterladen", "KSQupdater"}, titel)
            Assert.Equal(File.ReadAllBytes(Path.Combine(_serverOrdner, "V_3_23_4k.bin")), File.ReadAllBytes(Path.Combine(FirmwareOnline.FirmwareDownloadOrdner, "V_3_23_4k.bin")))
            Assert.True(File.Exists(Path.Combine(FirmwareOnline.FirmwareDownloadOrdner, "V_3_22_1k.bin")))

            ' Without the server the download says so, and the updater opens all the same.
            Dispose()
            ' With the server stopped, the download question is followed by a second box with the
            ' same caption, answered OK, before the updater opens.
            titel = Umgebung.DialogeBeantworten("Yes", "OK", "Schließen")
            fenster.ucVerbindung.btnFirmwareUpdate.PerformClick()
            Umgebung.Warten(Function() titel.Count = 3)
            Assert.Equal({"Firmware herunterladen", "Firmware herunterladen", "KSQupdater"}, titel)
        End Using
    End Sub

End Class
