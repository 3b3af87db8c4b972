Public Class Zustandsuebersicht

    ''' <summary>Index des ersten Kanal-Betriebszustands.</summary>
    Private Const BetriebIndexVon As Integer = 29
    ''' <summary>Index des letzten Kanal-Betriebszustands.</summary>
    Private Const BetriebIndexBis As Integer = 32
    ''' <summary>Index der Firmware-Bezeichnung.</summary>
    Private Const FirmwareIndex As Integer = 33
    ''' <summary>Firmware-Hauptversion, die für eine aktuelle Firmware mindestens nötig ist.</summary>
    Public Const FirmwareMindestHauptversion As Integer = 3
    ''' <summary>Nebenversion, die bei der Mindest-Hauptversion mindestens nötig ist.</summary>
    Public Const FirmwareMindestMinorversion As Integer = 20

    ''' <summary>
    ''' Stays False until a firmware label has been parsed successfully.
    ''' </summary>
    Private _firmwareBekannt As Boolean = False
    Private _firmwareVeraltet As Boolean = False
    Private _firmwareHauptversion As Integer = -1
    Private _firmwareMinorversion As Integer = -1
    ' Letzter angezeigter Datensatz, um die Anzeige nach einem Sprachwechsel
    ' wieder aufbauen zu können.
    Private _letzteDaten As KSQverbindung.MesswerteEventArgs
    ' Schutz gegen rekursive Events beim Synchronisieren der Sprach-Radiobuttons.
    Private _radioSynchronisiert As Boolean = False

    ''' <summary>Gibt an, ob die aktuell angeschlossene Firmware geprüft werden konnte.</summary>
    Public ReadOnly Property FirmwareBekannt() As Boolean
        Get
            Return _firmwareBekannt
        End Get
    End Property

    ''' <summary>Gibt an, ob die aktuell angeschlossene (bekannte) Firmware älter
    ''' als Version 3.20 ist.</summary>
    Public ReadOnly Property FirmwareIstVeraltet() As Boolean
        Get
            Return _firmwareVeraltet
        End Get
    End Property

    ''' <summary>Erkannte Firmware-Hauptversion der aktuell angeschlossenen
    ''' (bekannten) Firmware, sonst -1.</summary>
    Public ReadOnly Property FirmwareHauptversion() As Integer
        Get
            Return _firmwareHauptversion
        End Get
    End Property

    ''' <summary>Erkannte Firmware-Nebenversion der aktuell angeschlossenen
    ''' (bekannten) Firmware, sonst -1.</summary>
    Public ReadOnly Property FirmwareMinorversion() As Integer
        Get
            Return _firmwareMinorversion
        End Get
    End Property

    ''' <summary>Setzt die Sprach-Radiobuttons anhand der globalen Einstellung,
    ''' ohne dabei einen Sprachwechsel auszulösen.</summary>
    Public Sub SprachwahlSynchronisieren()
        ' Setting Checked raises CheckedChanged on both buttons. The flag stops the handlers from
        ' writing the language back into Lokalisierung.
        _radioSynchronisiert = True
        rbDeutsch.Checked = Not Lokalisierung.IstEnglisch
        rbEnglisch.Checked = Lokalisierung.IstEnglisch
        _radioSynchronisiert = False
    End Sub

    Private Sub rbDeutsch_CheckedChanged(sender As Object, e As EventArgs) Handles rbDeutsch.CheckedChanged
        If Not _radioSynchronisiert AndAlso rbDeutsch.Checked Then
            Lokalisierung.AktuelleSprache = AnzeigeSprache.Deutsch
        End If
    End Sub

    Private Sub rbEnglisch_CheckedChanged(sender As Object, e As EventArgs) Handles rbEnglisch.CheckedChanged
        If Not _radioSynchronisiert AndAlso rbEnglisch.Checked Then
            Lokalisierung.AktuelleSprache = AnzeigeSprache.Englisch
        End If
    End Sub

    ''' <summary>Baut die Anzeige nach einem Sprachwechsel mit den zuletzt
    ''' angezeigten Werten neu auf (namentlich die Betriebszustände).</summary>
    Public Sub SpracheAnwenden()
        If _letzteDaten IsNot Nothing Then
            ' Anzeigen is run again because the state texts and the limit sentence are produced in
            ' the current language only while displaying.
            Anzeigen(_letzteDaten)
        End If
    End Sub

    Public Sub Anzeigen(ByVal daten As KSQverbindung.MesswerteEventArgs)
        If daten Is Nothing Then Exit Sub
        ' Werte werden anhand ihres Index (nicht ihrer Reihenfolge) zugeordnet
        _letzteDaten = daten

        ' Fields are matched by the numeric Tag of each TextBox, not by control order. Tags 29 to
        ' 32 are channel states and get translated text and colour.
        FelderAnwenden(Me, Sub(tb As TextBox, index As Integer)
                               If index >= BetriebIndexVon AndAlso index <= BetriebIndexBis Then
                                   Dim text As String = ""
                                   Dim farbe As Color = SystemColors.WindowText
                                   ' BetriebszustandFormatieren sets text and colour in every
                                   ' branch, so these initial values are always replaced.
                                   BetriebszustandFormatieren(daten.Feld(index), text, farbe)
                                   tb.Text = text
                                   tb.ForeColor = farbe
                               Else
                                   tb.Text = daten.Feld(index)
                               End If
                           End Sub)

        ' Grenzwerte des Geräts anzeigen (Feld 1 ist die Typnummer)
        GrenzwerteAnzeigen(daten.Feld(1))

        ' Firmware-Version auswerten
        FirmwareAuswerten(daten.Feld(FirmwareIndex))
    End Sub

    ''' <summary>Wertet die Firmware-Bezeichnung (Teile durch "_" getrennt, der zweite
    ''' Teil ist die Haupt-, der dritte die Nebenversion) aus und setzt die
    ''' Firmware-Versionseigenschaften.</summary>
    Private Sub FirmwareAuswerten(ByVal bezeichnung As String)
        ' A missing label becomes "", which splits into one part and is rejected below. Part 0 is
        ' not evaluated.
        Dim teile() As String = (If(bezeichnung, "")).Trim().Split("_"c)
        ' Reset first, so a label that cannot be read leaves no version of the previous device.
        _firmwareVeraltet = False
        _firmwareHauptversion = -1
        _firmwareMinorversion = -1
        Dim hauptversion As Integer
        If teile.Length < 3 OrElse _
           Not Integer.TryParse(teile(1), hauptversion) Then
            _firmwareBekannt = False
            Exit Sub
        End If
        ' Auf die Nebenversion kann ein Zusatz folgen;
        ' deshalb nur die führenden Ziffern auswerten.
        Dim nebenversion As Integer
        ' Only the leading digits count, so "20rc" gives 20. A part starting with a non-digit
        ' yields an empty string, fails to parse and leaves the firmware unknown.
        If Not Integer.TryParse(New String(teile(2).TakeWhile(AddressOf Char.IsDigit).ToArray()), _
                                nebenversion) Then
            _firmwareBekannt = False
            Exit Sub
        End If
        _firmwareHauptversion = hauptversion
        _firmwareMinorversion = nebenversion
        _firmwareBekannt = True
        ' True when the major version is below 3, or it is 3 and the minor is below 20. For
        ' example "x_3_19b" is outdated, while "x_3_20" and "x_4_0" are not.
        _firmwareVeraltet = (hauptversion <= FirmwareMindestHauptversion) _
                            AndAlso (hauptversion <> FirmwareMindestHauptversion OrElse nebenversion < FirmwareMindestMinorversion)
    End Sub

    Private Sub GrenzwerteAnzeigen(ByVal typnummer As String)
        ' Strom- und Spannungsgrenze der angeschlossenen Peripherie
        Dim grenze As Geraetetypen.GeraetetypInfo? = Geraetetypen.GrenzeFuerTyp(typnummer)
        If grenze.HasValue Then
            ' Amps to milliamps, e.g. 0.35 A becomes 350 mA. The format "0" rounds to a whole
            ' number.
            Dim maxStromMA As Decimal = grenze.Value.MaxStromA * 1000D
            lblGrenzwerte.Text = _
                Lokalisierung.Txt( _
                    String.Format("Der maximal mögliche Strom für das angeschlossene Gerät beträgt {0:0} mA, ", maxStromMA) & _
                        String.Format("die maximale Ausgangsspannung beträgt {0} V.", grenze.Value.MaxSpannungV), _
                    String.Format("The maximum possible current for the connected device is {0:0} mA, ", maxStromMA) & _
                        String.Format("the maximum output voltage is {0} V.", grenze.Value.MaxSpannungV))
        Else
            ' An unknown type number leaves the limit text empty.
            lblGrenzwerte.Text = ""
        End If
    End Sub

    ''' <summary>Leert alle Wertefelder der Übersicht.</summary>
    Public Sub Leeren()
        FelderAnwenden(Me, Sub(tb As TextBox, index As Integer)
                               tb.Text = ""
                               tb.ForeColor = SystemColors.WindowText
                           End Sub)
        lblGrenzwerte.Text = ""
        _firmwareBekannt = False
        ' No label resets the firmware versions and the outdated flag as well.
        FirmwareAuswerten(Nothing)
        ' With no stored data, SpracheAnwenden draws nothing until the next Anzeigen.
        _letzteDaten = Nothing
    End Sub

    ''' <summary>Bereitet einen Betriebszustand (0 bis 4) sprachabhängig und farblich auf.</summary>
    Private Shared Sub BetriebszustandFormatieren(ByVal wert As String, _
                                                  ByRef text As String, ByRef farbe As Color)
        Select Case wert.Trim()
            Case "0"
                text = Lokalisierung.Txt("i.O.", "OK")
                farbe = Color.Green
            Case "1"
                text = Lokalisierung.Txt("Leitungsbruch", "Open circuit")
                farbe = Color.Red
            Case "2"
                text = Lokalisierung.Txt("unbelegt", "unused")
                farbe = SystemColors.WindowText
            Case "3"
                text = Lokalisierung.Txt("Kanal aus", "Channel off")
                farbe = Color.Gray
            Case "4"
                text = Lokalisierung.Txt("Timer aus", "Timer off")
                farbe = Color.Gray
            ' Unknown state codes are shown unchanged in the default colour.
            Case Else
                text = wert
                farbe = SystemColors.WindowText
        End Select
    End Sub

    Private Shared Sub FelderAnwenden(ByVal container As Control, ByVal aktion As Action(Of TextBox, Integer))
        ' Recurses into child containers, so tagged fields inside panels or group boxes are also
        ' reached.
        For Each control As Control In container.Controls
            Dim tb As TextBox = TryCast(control, TextBox)
            If tb IsNot Nothing AndAlso tb.Tag IsNot Nothing Then
                Dim index As Integer
                ' Text boxes without a tag or with a non-numeric tag are skipped.
                If Integer.TryParse(tb.Tag.ToString(), index) Then
                    aktion.Invoke(tb, index)
                End If
            End If
            If control.HasChildren Then
                FelderAnwenden(control, aktion)
            End If
        Next
    End Sub

End Class
