Imports System.Globalization

''' <summary>
''' Verwaltet die Anzeigesprache von FenviLor (Deutsch oder Englisch).
''' 
''' Die Oberfläche ist in Deutsch gesetzt UND enthält die jeweils übersetzten
''' Texte gleich als zweiten Wert eines Txt(deutsch, englisch)-Aufrufs. Die
''' Sprachumschaltung passiert daher zentral über die Übersetzungstabelle
''' <see cref="Uebersetzungen"/> in <see cref="Anwenden"/>; gleichzeitig
''' gesetzte Texte liefert <see cref="Txt"/> passend.
''' 
''' Die Auswahl wird in der Datenbank persistiert (<see cref="Database"/>).
''' </summary>
Public Module Lokalisierung
    Private Const KeySprache As String = "Anzeige.Sprache"

    ''' <summary>
    ''' German is the default until Laden or SystemsprachePruefen runs; neither of them raises
    ''' SpracheGeaendert.
    ''' </summary>
    Private _sprache As AnzeigeSprache = AnzeigeSprache.Deutsch

    Public Event SpracheGeaendert As EventHandler

    Public Property AktuelleSprache As AnzeigeSprache
        Get
            Return _sprache
        End Get
        Set(value As AnzeigeSprache)
            ' Setting the current value again neither writes the setting nor raises the event.
            If value = _sprache Then Return
            _sprache = value
            ' A failed database write is ignored; the new language still takes effect and the
            ' event is still raised.
            Try
                Database.EinstellungSchreiben(KeySprache, If(value = AnzeigeSprache.Englisch, "en", "de"))
            Catch
            End Try
            ' The sender is Nothing because a module has no instance.
            RaiseEvent SpracheGeaendert(Nothing, EventArgs.Empty)
        End Set
    End Property

    Public ReadOnly Property IstEnglisch As Boolean
        Get
            Return _sprache = AnzeigeSprache.Englisch
        End Get
    End Property

    ''' <summary>Gespeicherte Einstellung laden; einmalig beim Start aufrufen.</summary>
    Public Sub Laden()
        ' A missing key reads as an empty string. Like any value other than en or de, it falls
        ' back to the Windows UI culture.
        Select Case Database.EinstellungLesen(KeySprache, "")
            Case "en" : _sprache = AnzeigeSprache.Englisch
            Case "de" : _sprache = AnzeigeSprache.Deutsch
            Case Else : SystemsprachePruefen()
        End Select
    End Sub

    ''' <summary>Wählt die Anzeigesprache anhand der Windows-UI-Kultur.</summary>
    Public Sub SystemsprachePruefen()
        ' Only German maps to German; any other UI language, such as French, gives English.
        _sprache = If(CultureInfo.CurrentUICulture.TwoLetterISOLanguageName = "de",
                      AnzeigeSprache.Deutsch, AnzeigeSprache.Englisch)
    End Sub

    ''' <summary>Liefert den Text passend zur aktuellen Anzeigesprache.</summary>
    Public Function Txt(deutsch As String, englisch As String) As String
        ' The language is chosen at call time, so a text built earlier keeps its language after a
        ' switch.
        Return If(IstEnglisch, englisch, deutsch)
    End Function

    ''' <summary>
    ''' Wendet die Übersetzungstabelle rekursiv auf alle sichtbaren und
    ''' unsichtbaren Steuerelemente des Bildschirms an. Kann beliebig oft
    ''' aufgerufen werden. So reicht es, nach dem Laden der Maske einen Aufruf
    ''' zu platzieren, sofern die Steuerelemente in der Maske selbst stehen und
    ''' keine programmatisch einzeln geänderten Texte enthalten.
    ''' </summary>
    ''' <param name="wurzel">Wurzel-Steuerelement der Rekursion.</param>
    Public Sub Anwenden(wurzel As Control)
        Dim deutsch As String = Nothing
        ' The remembered German text is checked first. After a switch to English the control shows
        ' the English text, which is not a key, so without this switching back to German would
        ' fail.
        If Originale.TryGetValue(wurzel, deutsch) Then
            wurzel.Text = Uebersetzen(deutsch)
        ElseIf Uebersetzungen.ContainsKey(wurzel.Text) Then
            Originale(wurzel) = wurzel.Text
            wurzel.Text = Uebersetzen(wurzel.Text)
        End If
        For Each child As Control In wurzel.Controls
            Anwenden(child)
        Next
    End Sub

    Private Function Uebersetzen(deutsch As String) As String
        Dim ergebnis As String
        If Not IstEnglisch Then
            ergebnis = deutsch
        Else
            Dim englisch As String = Nothing
            ' A German text missing from the table is shown unchanged.
            ergebnis = If(Uebersetzungen.TryGetValue(deutsch, englisch), englisch, deutsch)
        End If
        Return ergebnis
    End Function

    ''' <summary>Übersetzungen für eine einfache Ersetzung ausgewählter fester Texte.</summary>
    Private ReadOnly Uebersetzungen As New Dictionary(Of String, String) From {
        {"Stromplan", "Current plan"},
        {"Neuer Stromplan", "New current plan"},
        {"Speichern", "Save"},
        {"Löschen", "Delete"},
        {"Laden", "Load"},
        {"Aktuellen Stromplan auf KSQ-Unit starten", "Start current plan on KSQ unit"},
        {"Kanal Auswahl:", "Channel selection:"},
        {"Kanal 1", "Channel 1"},
        {"Kanal 2", "Channel 2"},
        {"Kanal 3", "Channel 3"},
        {"Kanal 4", "Channel 4"},
        {"getrennt", "disconnected"},
        {"Datenexport", "Data export"},
        {"Lauf:", "Run:"},
        {"Manuelle Aufzeichnung", "Manual recording"},
        {"Älteste 10 Läufe löschen", "Delete 10 oldest runs"},
        {"Bezeichnung manuelle Datenerfassung", "Name of manual recording"},
        {"Datensatz in CSV exportieren:", "Export dataset to CSV:"},
        {"Serieller Port:", "Serial port:"},
        {"Ports aktualisieren", "Refresh ports"},
        {"Verbinden mit KSQ-Unit", "Connect to KSQ unit"},
        {"Trennen", "Disconnect"},
        {"Alle leeren", "Clear all"},
        {"Zeile leeren", "Clear row"},
        {"Stromplan (Soll) & Messung (Strom/Spannung)", "Current plan (target) && measurement (current/voltage)"},
        {"Typnummer:", "Type no.:"},
        {"Seriennummer:", "Serial no.:"},
        {"Temp. innen:", "Temp. inside:"},
        {"AH Kanal 1:", "Ah channel 1:"},
        {"AH Kanal 2:", "Ah channel 2:"},
        {"AH Kanal 3:", "Ah channel 3:"},
        {"AH Kanal 4:", "Ah channel 4:"},
        {"Betriebszustand K1:", "Operating state C1:"},
        {"Betriebszustand K2:", "Operating state C2:"},
        {"Betriebszustand K3:", "Operating state C3:"},
        {"Betriebszustand K4:", "Operating state C4:"},
        {"Starten", "Start"},
        {"Abbrechen", "Cancel"}
    }

    ''' <summary>Deutsche Originaltexte je Steuerelement, damit die Übersetzung wiederholt angewendet werden kann.</summary>
    Private ReadOnly Originale As New Dictionary(Of Control, String)

End Module

Public Enum AnzeigeSprache
    Deutsch
    Englisch
End Enum
