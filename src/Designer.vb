' Provides a grid editor for a current profile of up to ten steps, where each step is a current in
' mA held for a duration. An edit first passes through CellValidating, which rejects bad text and
' keeps the cell in edit mode. It then passes through CellEndEdit, which normalises the text and
' calls Aktualisieren. Aktualisieren is the shared refresh path: it rebuilds the step list through
' GetProfil, updates both labels, re-checks the device limit and raises ProfilGeaendert.
' GetProfil, IstGueltig and GrenzePruefen all classify rows through ZeileStatus, so changing what
' counts as empty or valid there changes all three.
Option Strict On
Option Explicit On

Imports System.Globalization

''' <summary>
''' Designer zum Erstellen eines Stromprofils (Schritte Strom/Dauer).
''' Einmal Schritt nutzen heißt konstanter Strom.
''' Jeder Schritt ist ein Rechteck (konstanter Strom ueber die Dauer).
''' Beim Editieren wird der Text auf zulaessige Werte geprueft.
''' </summary>
Partial Public Class Designer

    Inherits UserControl

    ' ------------------------------------------------------------------
    ' Konstanten und Grenzen
    ' ------------------------------------------------------------------

    Public Const MaxSchritte As Integer = 10
    ''' <summary>
    ''' Caps each step's duration in CellValidating and ZeileStatus, and sets the hour clamp in
    ''' TryParseDauer to 10 + 1 = 11 hours.
    ''' </summary>
    Public Shared ReadOnly MaxDauer As TimeSpan = TimeSpan.FromHours(10)

    ''' <summary>
    ''' Allowed current range, checked in both CellValidating and ZeileStatus; setting it does not
    ''' re-check cells already in the grid until the next Aktualisieren.
    ''' </summary>
    Private _minStrom As Decimal = 0D
    Private _maxStrom As Decimal = 99999D
    ''' <summary>
    ''' Number of decimals used whenever current text is written into a cell, including the default
    ''' text from StandardStrom.
    ''' </summary>
    Private _stromDezimalstellen As Integer = 0

    Private Const StandardDauer As String = "00:00:00"

    ''' <summary>
    ''' Default current text, e.g. "0" with zero decimals or "0,00" with two decimals under a German
    ''' culture. ZeileStatus compares raw cell text against this string to spot an untouched row, so
    ''' cells must be formatted the same way.
    ''' </summary>
    Private ReadOnly Property StandardStrom() As String
        Get
            Return 0D.ToString("F" & _stromDezimalstellen, CultureInfo.CurrentCulture)
        End Get
    End Property

    Public Event ProfilGeaendert As EventHandler

    ' Optional gesetzt über GeraeteGrenzeSetzen()
    Private _maxStromGeraetMa As Decimal? = Nothing
    ''' <summary>
    ''' Only GrenzePruefen recomputes this, so it reflects the grid as of the last refresh or the
    ''' last GeraeteGrenzeSetzen call.
    ''' </summary>
    Private _grenzeUeberschritten As Boolean = False

    Public ReadOnly Property GrenzeUeberschritten() As Boolean
        Get
            Return _grenzeUeberschritten
        End Get
    End Property


    ' ------------------------------------------------------------------
    ' Lebenszyklus Designer
    ' ------------------------------------------------------------------
#Region "Lebenszyklus Designer"
    ''' <summary>
    ''' At design time the grid stays unfilled; at run time the control starts with the ten default
    ''' rows.
    ''' </summary>
    Private Sub Designer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If DesignMode Then Exit Sub
        Me.Zuruecksetzen()
    End Sub

    ''' <summary>
    ''' Rebuilds exactly MaxSchritte rows numbered 1 to 10 with default current and 00:00:00, so
    ''' every row starts out empty under ZeileStatus; Aktualisieren then refreshes the labels and
    ''' raises ProfilGeaendert.
    ''' </summary>
    Public Sub Zuruecksetzen()
        dgv.Rows.Clear()
        dgv.Rows.Add(MaxSchritte)
        For i As Integer = 0 To dgv.Rows.Count - 1
            dgv.Rows(i).Cells(colNr.Index).Value = (i + 1).ToString()
            dgv.Rows(i).Cells(colStrom.Index).Value = StandardStrom
            dgv.Rows(i).Cells(colDauer.Index).Value = StandardDauer
            dgv.Rows(i).ErrorText = ""
        Next
        Me.Aktualisieren()
    End Sub
#End Region

    ' ------------------------------------------------------------------
    ' Einstellungen
    ' ------------------------------------------------------------------
#Region "Einstellungen"
    Public Property MinStrom() As Decimal
        Get
            Return _minStrom
        End Get
        Set(value As Decimal)
            _minStrom = value
        End Set
    End Property

    Public Property MaxStrom() As Decimal
        Get
            Return _maxStrom
        End Get
        Set(value As Decimal)
            _maxStrom = value
        End Set
    End Property

    Public Property StromDezimalstellen() As Integer
        Get
            Return _stromDezimalstellen
        End Get
        Set(value As Integer)
            ' Negative input is clamped to 0, so the format string never becomes something like
            ' "F-2".
            _stromDezimalstellen = Math.Max(0, value)
        End Set
    End Property

#End Region

    ' ------------------------------------------------------------------
    ' Profil
    ' ------------------------------------------------------------------
#Region "Profil"
    ''' <summary>
    ''' Sums only the rows that ZeileStatus accepts as valid steps; empty and faulty rows add
    ''' nothing.
    ''' </summary>
    Public ReadOnly Property GesamtDauer() As TimeSpan
        Get
            Dim gesamt As TimeSpan = TimeSpan.Zero
            For Each sch As ProfilSchritt In GetProfil()
                gesamt += sch.Dauer
            Next
            Return gesamt
        End Get
    End Property

    ''' <summary>
    ''' Returns at the first problem found, top to bottom. Any empty row before a valid one is a
    ''' gap: with rows valid, empty, valid, the check fails at row 3. An empty first row followed by
    ''' a valid row fails the same way. Empty rows after the last step are allowed.
    ''' </summary>
    Public Function IstGueltig(ByRef fehler As String) As Boolean
        fehler = ""
        Dim gueltige As Integer = 0
        Dim nachLuecke As Boolean = False
        For i As Integer = 0 To dgv.Rows.Count - 1
            Dim strom As Decimal, dauer As TimeSpan
            Select Case ZeileStatus(dgv.Rows(i), strom, dauer)
                Case 0 ' leer
                    nachLuecke = True
                Case 1 ' gültig
                    If nachLuecke Then
                        fehler = Lokalisierung.Txt(
                            $"Zeile {i + 1}: Zwischen den Schritten dürfen keine leeren Zeilen (Dauer 00:00:00) stehen.",
                            $"Row {i + 1}: There must be no empty rows (duration 00:00:00) between the steps.")
                        Return False
                    End If
                    gueltige += 1
                Case 2 ' Fehler
                    fehler = Lokalisierung.Txt(
                        $"Zeile {i + 1}: Strom oder Dauer ist ungültig.",
                        $"Row {i + 1}: Current or duration is invalid.")
                    Return False
            End Select
        Next
        If gueltige = 0 Then
            fehler = Lokalisierung.Txt(
                "Es muss mindestens ein Schritt mit einer Dauer größer 0 eingegeben werden.",
                "At least one step with a duration greater than 0 must be entered.")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Keeps grid order and skips empty and faulty rows, so a faulty row silently drops out here;
    ''' IstGueltig is the place that reports it.
    ''' </summary>
    Public Function GetProfil() As List(Of ProfilSchritt)
        Dim liste As New List(Of ProfilSchritt)()
        For i As Integer = 0 To dgv.Rows.Count - 1
            Dim strom As Decimal, dauer As TimeSpan
            If ZeileStatus(dgv.Rows(i), strom, dauer) = 1 Then
                liste.Add(New ProfilSchritt(strom, dauer))
            End If
        Next
        Return liste
    End Function

    ''' <summary>
    ''' Passing Nothing removes the device limit and, through GrenzePruefen, clears every yellow
    ''' highlight.
    ''' </summary>
    Public Sub GeraeteGrenzeSetzen(maxStromMa As Decimal?)
        _maxStromGeraetMa = maxStromMa
        GrenzePruefen()
    End Sub

    Private Sub GrenzePruefen()
        _grenzeUeberschritten = False
        For i As Integer = 0 To dgv.Rows.Count - 1
            Dim strom As Decimal, dauer As TimeSpan
            ' Only valid steps are compared: with a limit of 2000, a row of 2500 for 00:05:00 is
            ' flagged, but 2500 for 00:00:00 counts as empty and is not.
            Dim ueber As Boolean = (ZeileStatus(dgv.Rows(i), strom, dauer) = 1) AndAlso
                                   _maxStromGeraetMa IsNot Nothing AndAlso strom > _maxStromGeraetMa.Value
            ' Color.Empty drops the cell's own back colour, so rows under the limit lose an
            ' earlier yellow mark.
            dgv.Rows(i).Cells(colStrom.Index).Style.BackColor = If(ueber, Color.Yellow, Color.Empty)
            If ueber Then _grenzeUeberschritten = True
        Next
    End Sub


    ''' <summary>
    ''' Starts from a reset, so rows beyond the given steps keep their defaults. Steps past
    ''' MaxSchritte are dropped without notice. ProfilGeaendert is raised once by the reset and
    ''' again at the end.
    ''' </summary>
    Public Sub SetProfil(schritte As IEnumerable(Of ProfilSchritt))
        Zuruecksetzen()
        Dim idx As Integer = 0
        For Each sch As ProfilSchritt In schritte
            If idx >= dgv.Rows.Count Then Exit For
            dgv.Rows(idx).Cells(colStrom.Index).Value = sch.Strom.ToString("F" & _stromDezimalstellen, CultureInfo.CurrentCulture)
            dgv.Rows(idx).Cells(colDauer.Index).Value = FormatDauer(sch.Dauer)
            idx += 1
        Next
        Me.Aktualisieren()
    End Sub
#End Region

    ' ------------------------------------------------------------------
    ' DataGridView Eingabeprüfer 
    ' ------------------------------------------------------------------
#Region "DataGridView Eingabeprüfer"
    ''' <summary>
    ''' Setting e.Cancel keeps the cell in edit mode until the text passes; the message goes to the
    ''' row's ErrorText, which is cleared first so an old message does not linger.
    ''' </summary>
    Private Sub dgv_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgv.CellValidating
        If e.RowIndex < 0 Then Exit Sub
        dgv.Rows(e.RowIndex).ErrorText = ""
        Dim eingabe As String = If(e.FormattedValue?.ToString(), "").Trim()
        ' Empty text is accepted here, and CellEndEdit then replaces it with the default value.
        If eingabe.Length = 0 Then Exit Sub

        If e.ColumnIndex = colStrom.Index Then
            Dim wert As Decimal
            If Not Decimal.TryParse(eingabe, NumberStyles.Number, CultureInfo.CurrentCulture, wert) Then
                dgv.Rows(e.RowIndex).ErrorText = Lokalisierung.Txt("Ungültiger Stromwert.", "Invalid current value.")
                e.Cancel = True
            ElseIf wert <> Math.Truncate(wert) Then
                dgv.Rows(e.RowIndex).ErrorText = Lokalisierung.Txt("Bitte ganze mA-Werte eingeben.", "Please enter whole mA values.")
                e.Cancel = True
            ElseIf wert < _minStrom OrElse wert > _maxStrom Then
                dgv.Rows(e.RowIndex).ErrorText = Lokalisierung.Txt(
                    $"Strom muss zwischen {_minStrom} und {_maxStrom} mA liegen.",
                    $"Current must be between {_minStrom} and {_maxStrom} mA.")
                e.Cancel = True
            End If
        ElseIf e.ColumnIndex = colDauer.Index Then
            Dim ts As TimeSpan
            If Not TryParseDauer(eingabe, ts) Then
                dgv.Rows(e.RowIndex).ErrorText = Lokalisierung.Txt("Dauer im Format hh:mm:ss eingeben.", "Enter the duration in the format hh:mm:ss.")
                e.Cancel = True
            ElseIf ts > MaxDauer Then
                dgv.Rows(e.RowIndex).ErrorText = Lokalisierung.Txt("Dauer darf höchstens 10:00:00 betragen.", "Duration must not exceed 10:00:00.")
                e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs after validation, so text that parses is rewritten in canonical form before
    ''' Aktualisieren reads the grid again.
    ''' </summary>
    Private Sub dgv_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgv.CellEndEdit
        If e.RowIndex < 0 Then Exit Sub
        Dim zelle As DataGridViewCell = dgv.Rows(e.RowIndex).Cells(e.ColumnIndex)
        Dim eingabe As String = If(zelle.Value?.ToString(), "").Trim()
        If eingabe.Length = 0 Then
            zelle.Value = If(e.ColumnIndex = colStrom.Index, StandardStrom, StandardDauer)
        ElseIf e.ColumnIndex = colStrom.Index Then
            Dim wert As Decimal
            If Decimal.TryParse(eingabe, NumberStyles.Number, CultureInfo.CurrentCulture, wert) Then
                ' With zero decimals, "1.500" under a German culture parses as 1500, since
                ' NumberStyles.Number allows group separators, and is stored as "1500".
                zelle.Value = wert.ToString("F" & _stromDezimalstellen, CultureInfo.CurrentCulture)
            End If
        ElseIf e.ColumnIndex = colDauer.Index Then
            Dim ts As TimeSpan
            ' Pads each part to two digits, e.g. "1:5:0" becomes "01:05:00".
            If TryParseDauer(eingabe, ts) Then zelle.Value = FormatDauer(ts)
        End If
        Me.Aktualisieren()
    End Sub
#End Region

    '  Buttons 
#Region "Buttons"
    ''' <summary>
    ''' Resets only the current row and does not move the rows below it up, so clearing a middle
    ''' step leaves a gap that IstGueltig then rejects.
    ''' </summary>
    Private Sub btnZeileLoeschen_Click(sender As Object, e As EventArgs) Handles btnZeileLoeschen.Click
        If dgv.CurrentRow Is Nothing Then Exit Sub
        dgv.CurrentRow.Cells(colStrom.Index).Value = StandardStrom
        dgv.CurrentRow.Cells(colDauer.Index).Value = StandardDauer
        dgv.CurrentRow.ErrorText = ""
        Me.Aktualisieren()
    End Sub

    Private Sub btnAlleLoeschen_Click(sender As Object, e As EventArgs) Handles btnAlleLoeschen.Click
        Me.Zuruecksetzen()
    End Sub
#End Region

    ' ------------------------------------------------------------------
    ' Hilfsfunktionen
    ' ------------------------------------------------------------------
#Region "Hilfsfunktionen"

    ''' <summary>
    ''' Adds up the same durations as GesamtDauer, but from a single GetProfil call whose list also
    ''' supplies the step count.
    ''' </summary>
    Private Sub Aktualisieren()
        Dim liste As List(Of ProfilSchritt) = GetProfil()
        Dim gesamt As TimeSpan = TimeSpan.Zero
        For Each s As ProfilSchritt In liste
            gesamt += s.Dauer
        Next
        lblSchritte.Text = Lokalisierung.Txt(
            $"Schritte: {liste.Count} / {MaxSchritte}",
            $"Steps: {liste.Count} / {MaxSchritte}")
        lblGesamt.Text = Lokalisierung.Txt("Gesamtlaufzeit: ", "Total runtime: ") & FormatDauer(gesamt)
        GrenzePruefen()
        RaiseEvent ProfilGeaendert(Me, EventArgs.Empty)
    End Sub

    ''' <summary>Spalten-Header bei Sprachwechsel neu beschriften.</summary>
    Public Sub SpracheAnwenden()
        colStrom.HeaderText = Lokalisierung.Txt("Strom [mA]", "Current [mA]")
        colDauer.HeaderText = Lokalisierung.Txt("Dauer [hh:mm:ss]", "Duration [hh:mm:ss]")
        ' Refreshing here re-renders the label texts in the new language.
        Aktualisieren()
    End Sub

    ''' <summary>
    ''' 0 = leer, 1 = gültig, 2 = Fehler.
    ''' </summary>
    Private Function ZeileStatus(row As DataGridViewRow, ByRef strom As Decimal, ByRef dauer As TimeSpan) As Integer
        ' Outputs are reset first so that callers see 0 and TimeSpan.Zero for any row that is not
        ' a valid step.
        strom = 0D
        dauer = TimeSpan.Zero
        Dim stromText As String = If(row.Cells(colStrom.Index).Value?.ToString(), "").Trim()
        Dim dauerText As String = If(row.Cells(colDauer.Index).Value?.ToString(), "").Trim()
        Dim stromOk As Boolean
        ' An empty current text counts as 0 and as valid without a range check; CellEndEdit
        ' normally replaces empty text with StandardStrom.
        If stromText.Length = 0 Then
            strom = 0D
            stromOk = True
        Else
            stromOk = Decimal.TryParse(stromText, NumberStyles.Number, CultureInfo.CurrentCulture, strom) AndAlso
                      strom = Math.Truncate(strom) AndAlso
                      strom >= _minStrom AndAlso strom <= _maxStrom
        End If
        Dim dauerOk As Boolean
        If dauerText.Length = 0 Then
            dauer = TimeSpan.Zero
            dauerOk = True
        Else
            dauerOk = TryParseDauer(dauerText, dauer) AndAlso dauer <= MaxDauer
        End If
        ' A row left at the default current and 00:00:00 is empty even when MinStrom is above 0.
        If dauerOk AndAlso dauer <= TimeSpan.Zero AndAlso stromText = StandardStrom Then Return 0
        If Not stromOk OrElse Not dauerOk Then Return 2
        ' A row with a correct current but 00:00:00, e.g. "150" with MinStrom 100, is empty rather
        ' than faulty, while "50" in the same case returns 2 at the line above.
        If dauer <= TimeSpan.Zero Then Return 0
        Return 1
    End Function

    Private Shared Function TryParseDauer(text As String, ByRef ts As TimeSpan) As Boolean
        ts = TimeSpan.Zero
        If String.IsNullOrWhiteSpace(text) Then Return False
        ' Needs exactly three colon-separated parts, so "1:30" and "1:00:00:00" fail.
        Dim teile() As String = text.Trim().Split(":"c)
        If teile.Length <> 3 Then Return False
        Dim st As Integer, mi As Integer, se As Integer
        ' Any hours part is accepted, and only the MaxDauer check in the callers rejects it. Hours
        ' beyond MaxDauer count as one hour more than it, so "12:30:00" gives 11:30:00 and a long
        ' hours part cannot overflow the TimeSpan. Minutes and seconds must lie between 0 and 59.
        If Not Integer.TryParse(teile(0), st) OrElse st < 0 Then Return False
        If Not Integer.TryParse(teile(1), mi) OrElse mi < 0 OrElse mi > 59 Then Return False
        If Not Integer.TryParse(teile(2), se) OrElse se < 0 OrElse se > 59 Then Return False
        ts = New TimeSpan(Math.Min(st, CInt(MaxDauer.TotalHours) + 1), mi, se)
        Return True
    End Function

    Private Shared Function FormatDauer(ts As TimeSpan) As String
        ' Hours come from TotalHours rather than the Hours component, so 26 hours 5 minutes prints
        ' as "26:05:00" and a total of 100 hours as "100:00:00".
        Dim st As Integer = CInt(Math.Floor(ts.TotalHours))
        Return $"{st:00}:{ts.Minutes:00}:{ts.Seconds:00}"
    End Function

#End Region

End Class
