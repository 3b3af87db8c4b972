''' <summary>
''' Grenzwerte der bekannten KSQ-Gerätetypen, nach der Typnummer (Feld 1 der Messwerte).
''' </summary>
Public Module Geraetetypen

    Public Structure GeraetetypInfo
        ''' <summary>Höchststrom je Kanal in A.</summary>
        Public MaxStromA As Decimal
        ''' <summary>Höchste Ausgangsspannung in V.</summary>
        Public MaxSpannungV As Decimal
        ''' <summary>Anzahl der Kanäle (1 oder 4).</summary>
        Public Kanaele As Integer
    End Structure

    Private ReadOnly Typen As New Dictionary(Of String, GeraetetypInfo) From {
        {"1300", New GeraetetypInfo With {.MaxStromA = 3D, .MaxSpannungV = 10D, .Kanaele = 1}},
        {"4035", New GeraetetypInfo With {.MaxStromA = 0.35D, .MaxSpannungV = 8D, .Kanaele = 4}}
    }

    ''' <summary>Grenzwerte zur Typnummer; Nothing für eine unbekannte oder leere Typnummer.</summary>
    Public Function GrenzeFuerTyp(typnummer As String) As GeraetetypInfo?
        Dim info As GeraetetypInfo
        If typnummer IsNot Nothing AndAlso Typen.TryGetValue(typnummer.Trim(), info) Then Return info
        Return Nothing
    End Function

End Module
