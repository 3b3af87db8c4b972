''' <summary>
''' Drives the Designer control through its grid the way a user does, on a form shown for each test,
''' and restores the thread culture afterwards. Eingeben opens a cell's editor, types and ends the
''' edit, so the control's own validation decides whether input is accepted, and Schritt requires
''' both the current and the duration of a row to pass. The tests then read back the step counter,
''' the total time label, the profile from GetProfil, the over-limit marking after
''' GeraeteGrenzeSetzen, the row error texts of refused input, and the verdict and message of
''' IstGueltig.
''' </summary>
<Collection("FenviLor")>
Public Class DesignerTests
    Implements IDisposable

    Private ReadOnly _designer As New Designer()
    Private ReadOnly _form As Form
    ''' <summary>
    ''' Captured at construction so Dispose can put back the culture that
    ''' RefusedInputsNameTheirReason switches to de-DE.
    ''' </summary>
    Private ReadOnly _kultur As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture

    Public Sub New()
        Umgebung.Deutsch()
        _form = Umgebung.Zeigen(_designer)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _form.Dispose()
        Threading.Thread.CurrentThread.CurrentCulture = _kultur
    End Sub

    ' Types a value into a cell as a user does; returns False when the grid refuses it.
    Private Function Eingeben(zeile As Integer, spalte As DataGridViewColumn, text As String) As Boolean
        _designer.dgv.CurrentCell = _designer.dgv.Rows(zeile).Cells(spalte.Index)
        _designer.dgv.BeginEdit(True)
        _designer.dgv.EditingControl.Text = text
        Dim angenommen = _designer.dgv.EndEdit()
        ' A refused EndEdit leaves the cell in edit mode with the rejected text; cancelling
        ' restores the old value, so the next call starts from a clean cell.
        If Not angenommen Then _designer.dgv.CancelEdit()
        Return angenommen
    End Function

    Private Sub Schritt(zeile As Integer, strom As String, dauer As String)
        Assert.True(Eingeben(zeile, _designer.colStrom, strom))
        Assert.True(Eingeben(zeile, _designer.colDauer, dauer))
    End Sub

    <Fact>
    Public Sub StepsAreTypedCountedAndMarkedOverTheDeviceLimit()
        Schritt(0, "200", "0:0:20")
        Schritt(1, "300", "00:00:15")

        Assert.Equal("Schritte: 2 / 10", _designer.lblSchritte.Text)
        Assert.Equal("Gesamtlaufzeit: 00:00:35", _designer.lblGesamt.Text)
        ' The entry 0:0:20 is stored back with two digits per field, and 20 s plus 15 s gives the
        ' 00:00:35 total checked above.
        Assert.Equal("00:00:20", _designer.dgv.Rows(0).Cells(_designer.colDauer.Index).Value)
        Assert.Equal({200D, 300D}, _designer.GetProfil().Select(Function(s) s.Strom))

        ' With a limit of 250 mA only the 300 mA step is over it, so only that row's current cell
        ' turns yellow.
        _designer.GeraeteGrenzeSetzen(250D)
        Assert.True(_designer.GrenzeUeberschritten)
        Assert.Equal(Color.Yellow, _designer.dgv.Rows(1).Cells(_designer.colStrom.Index).Style.BackColor)
        Assert.Equal(Color.Empty, _designer.dgv.Rows(0).Cells(_designer.colStrom.Index).Style.BackColor)

        _designer.dgv.CurrentCell = _designer.dgv.Rows(1).Cells(0)
        ' Deleting the 300 mA row leaves only the 200 mA step, which is under the limit, so the
        ' over-limit flag clears.
        _designer.btnZeileLoeschen.PerformClick()
        Assert.Equal(1, _designer.GetProfil().Count)
        Assert.False(_designer.GrenzeUeberschritten)

        _designer.btnAlleLoeschen.PerformClick()
        Assert.Empty(_designer.GetProfil())
        Assert.Equal("Gesamtlaufzeit: 00:00:00", _designer.lblGesamt.Text)
    End Sub

    <Fact>
    Public Sub RefusedInputsNameTheirReason()
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        ' Under de-DE "1,5" parses as 1.5, so it is refused as a fraction rather than as an
        ' invalid value; each refusal overwrites the row's ErrorText.
        For Each fall In {({"1,5", "Bitte ganze mA-Werte eingeben."}), ({"100000", "Strom muss zwischen 0 und 99999 mA liegen."}), ({"viel", "Ungültiger Stromwert."})}
            Assert.False(Eingeben(0, _designer.colStrom, fall(0)), fall(0))
            Assert.Equal(fall(1), _designer.dgv.Rows(0).ErrorText)
        Next
        For Each fall In {({"1:30", "Dauer im Format hh:mm:ss eingeben."}), ({"00:60:00", "Dauer im Format hh:mm:ss eingeben."}), ({"10:00:01", "Dauer darf höchstens 10:00:00 betragen."})}
            Assert.False(Eingeben(0, _designer.colDauer, fall(0)), fall(0))
            Assert.Equal(fall(1), _designer.dgv.Rows(0).ErrorText)
        Next
        Assert.True(Eingeben(0, _designer.colDauer, "10:00:00"))
        Assert.Equal("", _designer.dgv.Rows(0).ErrorText)
    End Sub

    <Fact>
    Public Sub PlanIsValidOnlyWithStepsAndNoGaps()
        Dim fehler As String = Nothing
        Assert.False(_designer.IstGueltig(fehler))
        Assert.Equal("Es muss mindestens ein Schritt mit einer Dauer größer 0 eingegeben werden.", fehler)

        _designer.SetProfil({New ProfilSchritt(100D, TimeSpan.FromSeconds(5)), New ProfilSchritt(0D, TimeSpan.Zero), New ProfilSchritt(200D, TimeSpan.FromSeconds(5))})
        Assert.False(_designer.IstGueltig(fehler))
        ' Row 2 holds 0 mA and no duration between two filled rows, and the message names row 3,
        ' the first step after that gap.
        Assert.StartsWith("Zeile 3: Zwischen den Schritten", fehler)

        _designer.SetProfil({New ProfilSchritt(100D, TimeSpan.FromSeconds(5)), New ProfilSchritt(200D, TimeSpan.FromSeconds(5))})
        Assert.True(_designer.IstGueltig(fehler))
        ' A step over 10 hours that reached the grid without the editor is an error, not a gap.
        _designer.dgv.Rows(4).Cells(_designer.colDauer.Index).Value = "11:00:00"
        Assert.False(_designer.IstGueltig(fehler))
        Assert.Equal("Zeile 5: Strom oder Dauer ist ungültig.", fehler)

        ' With a lowest current above 0, the unused rows at 0 mA stay empty rows.
        _designer.MinStrom = 50D
        _designer.SetProfil({New ProfilSchritt(100D, TimeSpan.FromSeconds(5))})
        Assert.True(_designer.IstGueltig(fehler), fehler)
    End Sub

End Class
