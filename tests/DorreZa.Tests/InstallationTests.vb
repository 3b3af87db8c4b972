''' <summary>
''' Exercises installation end to end by launching the built and the installed program under Mono
''' and waiting for their windows with xdotool. The build copy must open the setup window, and its
''' Cancel button must end it, while a copy installed with Installation.Installieren opens the main
''' window. Further tests check the installed files, the reported installation folder, the desktop
''' shortcut, and that the setup dialog refuses a blank folder.
''' </summary>
<Collection("FenviLor")>
Public Class InstallationTests

    Private Shared Function FensterErscheint(programm As Process, titel As String, Optional danach As String = "") As Boolean
        ' xdotool blocks until a visible window of that process has exactly this title, because
        ' the pattern is anchored with ^ and $; timeout ends the search after 60 s with a non-zero
        ' exit code, and danach chains further xdotool commands on the window found.
        Dim suche = Process.Start(New ProcessStartInfo("timeout", $"60 xdotool search --sync --onlyvisible --pid {programm.Id} --name ""^{titel}$"" {danach}") With {.UseShellExecute = False, .RedirectStandardOutput = True})
        suche.WaitForExit()
        Return suche.ExitCode = 0
    End Function

    Private Shared Function Starten(exe As String) As Process
        Return Process.Start(New ProcessStartInfo("mono", """" & exe & """") With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
    End Function

    <Fact>
    Public Sub BuildOpensSetupAndInstalledCopyOpensMainWindow()
        ' The setup follows the stored language, and its Cancel button ends the program.
        Database.EinstellungSchreiben("Anzeige.Sprache", "en")
        Dim build = Starten(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "FenviLor.exe"))
        Try
            Assert.True(FensterErscheint(build, "FenviLor - Setup"))
            ' The Cancel button is found as a window of its own and clicked 5 pixels into it.
            Assert.True(FensterErscheint(build, "Cancel", "mousemove --window %1 5 5 click 1"))
            Assert.True(build.WaitForExit(10000))
        Finally
            ' Kills the program only when an assertion failed before it ended.
            If Not build.HasExited Then build.Kill()
        End Try

        Dim ziel = Path.Combine(Umgebung.Ordner, "start")
        Installation.Installieren(ziel, False, False)
        Dim installiert = Starten(Path.Combine(ziel, "FenviLor.exe"))
        Try
            Assert.True(FensterErscheint(installiert, "FenviLor"))
        Finally
            installiert.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub InstallCopiesProgramRecordsFolderAndMakesShortcut()
        Dim ziel = Path.Combine(Umgebung.Ordner, "programme", "FenviLor")
        Installation.Installieren(ziel, True, True)

        For Each datei In {"FenviLor.exe", "System.Data.SQLite.dll", "libe_sqlite3.so"}
            Assert.True(File.Exists(Path.Combine(ziel, datei)), datei)
        Next
        Assert.Equal(ziel, Installation.InstallationsOrdner())
        Dim verknuepfung = File.ReadAllText(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory), "FenviLor.url"))
        Assert.Contains("URL=file://" & ziel & "/FenviLor.exe", verknuepfung)

        ' An installation whose program is gone is no installation any more.
        File.Delete(Path.Combine(ziel, "FenviLor.exe"))
        Assert.Null(Installation.InstallationsOrdner())
    End Sub

    <Fact>
    Public Sub SetupRefusesAnEmptyFolder()
        Using dialog As New SetupDialog()
            Umgebung.Zeigen(dialog)
            ' A single space must count as no folder.
            dialog.Controls.OfType(Of TextBox)().Single().Text = " "
            Dim titel = Umgebung.DialogeBeantworten("OK")
            dialog.AcceptButton.PerformClick()
            Assert.Equal({"Zielordner fehlt"}, titel)
            Assert.True(dialog.Visible)
        End Using
    End Sub

End Class
