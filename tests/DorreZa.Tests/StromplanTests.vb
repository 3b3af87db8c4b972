''' <summary>
''' Runs stored current plans through the main window and the Database layer. The window is driven
''' through its buttons while DialogeBeantworten answers the name box, save message, overwrite and
''' delete questions in order. Each test checks the captions it met and the steps then found in the
''' database. Further tests cover refusing a plan without steps, opening on the most recently saved
''' plan, and names that match regardless of case.
''' </summary>
<Collection("FenviLor")>
Public Class StromplanTests

    Private Shared ReadOnly ZweiSchritte As ProfilSchritt() = {New ProfilSchritt(200D, TimeSpan.FromSeconds(20)), New ProfilSchritt(300D, TimeSpan.FromSeconds(15))}

    Public Sub New()
        Umgebung.Deutsch()
        ' The database outlives each test in the shared collection, so every plan left by an
        ' earlier test is deleted first.
        For Each name In Database.GetProgrammNamen()
            Database.ProgrammLoeschen(name)
        Next
    End Sub

    Private Shared Function Stroeme(name As String) As IEnumerable(Of Decimal)
        Return Database.ProgrammLaden(name).Select(Function(s) s.Strom)
    End Function

    <Fact>
    Public Sub PlansAreCreatedSavedLoadedAndDeletedWithTheirQuestions()
        Using fenster As New FenviLor()
            Umgebung.Zeigen(fenster)
            Dim titel = Umgebung.DialogeBeantworten("Plan A")
            fenster.btnNeu.PerformClick()
            Assert.Equal("Plan A", fenster.cmbProgramme.Text)

            fenster.ucDesigner.SetProfil(ZweiSchritte)
            titel = Umgebung.DialogeBeantworten("OK")
            fenster.btnSpeichern.PerformClick()
            Assert.Equal({"Gespeichert"}, titel)
            Assert.Equal({200D, 300D}, Stroeme("Plan A"))

            titel = Umgebung.DialogeBeantworten("plan a", "OK")
            fenster.btnNeu.PerformClick()
            ' "plan a" differs from the existing name only by case, so the name box is followed by
            ' a refusal message.
            Assert.Equal({"Neuer Stromplan", "Name vergeben"}, titel)

            fenster.ucDesigner.SetProfil({New ProfilSchritt(50D, TimeSpan.FromSeconds(3))})
            ' Answering No to the overwrite question keeps the stored 200 and 300 mA steps.
            titel = Umgebung.DialogeBeantworten("No")
            fenster.btnSpeichern.PerformClick()
            Assert.Equal({"Überschreiben?"}, titel)
            Assert.Equal({200D, 300D}, Stroeme("Plan A"))
            Umgebung.DialogeBeantworten("Yes", "OK")
            fenster.btnSpeichern.PerformClick()
            Assert.Equal({50D}, Stroeme("Plan A"))

            fenster.ucDesigner.Zuruecksetzen()
            fenster.btnLaden.PerformClick()
            Assert.Equal({50D}, fenster.ucDesigner.GetProfil().Select(Function(s) s.Strom))

            titel = Umgebung.DialogeBeantworten("Yes")
            fenster.btnLoeschen.PerformClick()
            Assert.Equal({"Löschen?"}, titel)
            Assert.False(Database.ProgrammExistiert("Plan A"))
            Assert.Equal("", fenster.cmbProgramme.Text)
        End Using
    End Sub

    <Fact>
    Public Sub SavingAnIncompletePlanIsRefused()
        Using fenster As New FenviLor()
            Umgebung.Zeigen(fenster)
            fenster.cmbProgramme.Text = "Leer"
            Dim titel = Umgebung.DialogeBeantworten("OK")
            fenster.btnSpeichern.PerformClick()
            Assert.Equal({"Stromplan unvollständig"}, titel)
            Assert.False(Database.ProgrammExistiert("Leer"))
        End Using
    End Sub

    <Fact>
    Public Sub NewestPlanReturnsAtStart()
        Database.ProgrammSpeichern("Alt", {New ProfilSchritt(10D, TimeSpan.FromSeconds(1))})
        ' Saves Neu more than a second after Alt, and the window must open on the later plan.
        Threading.Thread.Sleep(1100)
        Database.ProgrammSpeichern("Neu", ZweiSchritte)
        Using fenster As New FenviLor()
            Umgebung.Zeigen(fenster)
            Assert.Equal("Neu", fenster.cmbProgramme.Text)
            Assert.Equal({200D, 300D}, fenster.ucDesigner.GetProfil().Select(Function(s) s.Strom))
        End Using
    End Sub

    <Fact>
    Public Sub SavingReplacesStepsAndNamesIgnoreCase()
        Database.ProgrammSpeichern("Test", ZweiSchritte)
        Database.ProgrammSpeichern("test", {New ProfilSchritt(7D, TimeSpan.FromSeconds(2.5))})
        Database.ProgrammSpeichern("anders", ZweiSchritte)

        ' "anders" before "Test" is not ordinal order, which would put the capital T first; the
        ' stored name keeps the spelling of its first save.
        Assert.Equal({"anders", "Test"}, Database.GetProgrammNamen())
        Assert.True(Database.ProgrammExistiert("TEST"))
        Dim schritte = Database.ProgrammLaden("tEsT")
        Assert.Equal({7D}, schritte.Select(Function(s) s.Strom))
        ' 2.5 s comes back as 2 s, so the half second is not kept.
        Assert.Equal(TimeSpan.FromSeconds(2), schritte(0).Dauer)
        ' An unknown name yields an empty list rather than an error.
        Assert.Empty(Database.ProgrammLaden("unbekannt"))

        Database.ProgrammLoeschen("TEST")
        Assert.Equal({"anders"}, Database.GetProgrammNamen())
    End Sub

End Class
