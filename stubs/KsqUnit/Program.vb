' Stand-in for the KSQ unit, a constant-current source with up to four channels. It answers
' on a serial port as the program expects: readings, current and time commands, and the
' firmware transfer. Options:
'   --port PATH          device end of the serial line (default /tmp/ksq-geraet)
'   --typ NUMMER         type number (default 4035, a 4-channel unit; 1300 is a 1-channel unit)
'   --firmware LABEL     firmware label (default V_3_21)
'   --leitungsbruch K    channel K (1-4) is in open circuit
'   --firmware-datei F   where a received firmware is written (default /tmp/ksq-firmware.bin)
Imports System.IO
Imports System.IO.Ports
Imports System.Text

Module Program

    Private Const LastOhm As Double = 2.0

    Private Class Kanal
        Public StromMa As Integer
        Public Ende As Date?
        Public Ah As Double
        Public Leitungsbruch As Boolean
    End Class

    Private ReadOnly Kanaele As Kanal() = {New Kanal(), New Kanal(), New Kanal(), New Kanal()}
    Private _letzteMessung As Date = Date.Now
    Private _typ As String = "4035"
    Private _firmware As String = "V_3_21"
    Private _firmwareDatei As String = "/tmp/ksq-firmware.bin"

    Sub Main(args As String())
        Dim portName = "/tmp/ksq-geraet"
        For i = 0 To args.Length - 2 Step 2
            Select Case args(i)
                Case "--port" : portName = args(i + 1)
                Case "--typ" : _typ = args(i + 1)
                Case "--firmware" : _firmware = args(i + 1)
                Case "--leitungsbruch" : Kanaele(Integer.Parse(args(i + 1)) - 1).Leitungsbruch = True
                Case "--firmware-datei" : _firmwareDatei = args(i + 1)
            End Select
        Next
        Using port As New SerialPort(portName, 19200) With {.Encoding = Encoding.ASCII, .ReadTimeout = SerialPort.InfiniteTimeout}
            port.Open()
            Console.WriteLine($"KSQ unit stand-in on {portName}: type {_typ}, firmware {_firmware}")
            Do
                Dim b As Integer = port.ReadByte()
                If b = AscW("!"c) Then
                    BefehlBearbeiten(port, "!" & Lesen(port, 14))
                ElseIf b = AscW("{"c) Then
                    FirmwareEmpfangen(port)
                End If
            Loop
        End Using
    End Sub

    Private Function Lesen(port As SerialPort, anzahl As Integer) As String
        Dim sb As New StringBuilder()
        While sb.Length < anzahl
            sb.Append(ChrW(port.ReadByte()))
        End While
        Return sb.ToString()
    End Function

    ' Every command is 15 characters: "!+x?0000000000x", "!+5I0<flags><mA>x", "!+5T<flags><hhmmss>x".
    Private Sub BefehlBearbeiten(port As SerialPort, befehl As String)
        Console.WriteLine("< " & befehl)
        Messen()
        If befehl.StartsWith("!+x?") Then
            port.Write(Messwerte())
            Return
        End If
        Dim flags As String
        If befehl.StartsWith("!+5I0") Then
            flags = befehl.Substring(5, 4)
            For k = 0 To 3
                If flags(k) = "1"c Then Kanaele(k).StromMa = Integer.Parse(befehl.Substring(9, 5))
            Next
        ElseIf befehl.StartsWith("!+5T") Then
            flags = befehl.Substring(4, 4)
            Dim wert = befehl.Substring(8, 6)
            Dim dauer As New TimeSpan(Integer.Parse(wert.Substring(0, 2)), Integer.Parse(wert.Substring(2, 2)), Integer.Parse(wert.Substring(4, 2)))
            For k = 0 To 3
                If flags(k) = "1"c Then Kanaele(k).Ende = Date.Now + dauer
            Next
        Else
            Return
        End If
        port.Write("S" & befehl.Substring(0, befehl.Length - 1) & "E")
    End Sub

    Private Function Liefert(k As Kanal) As Boolean
        Return k.Ende.HasValue AndAlso k.Ende.Value > Date.Now AndAlso Not k.Leitungsbruch
    End Function

    ' Adds up the Ah delivered since the last reading.
    Private Sub Messen()
        Dim stunden = (Date.Now - _letzteMessung).TotalHours
        _letzteMessung = Date.Now
        For Each k In Kanaele
            If Liefert(k) Then k.Ah += k.StromMa / 1000.0 * stunden
        Next
    End Sub

    Private Function Messwerte() As String
        Dim felder(33) As String
        For i = 0 To 33
            felder(i) = "0"
        Next
        felder(0) = "#"
        felder(1) = _typ
        felder(23) = "31.5"
        felder(28) = "SN" & _typ & "-0042"
        For k = 0 To 3
            Dim kanal = Kanaele(k)
            Dim strom = If(Liefert(kanal), kanal.StromMa, 0)
            felder(2 + k) = strom.ToString()
            felder(11 + k) = (strom / 1000.0 * LastOhm).ToString("0.00", Globalization.CultureInfo.InvariantCulture)
            felder(16 + k) = kanal.Ah.ToString("0.0000", Globalization.CultureInfo.InvariantCulture)
            Dim zustand As Integer
            If Not kanal.Ende.HasValue Then
                zustand = 3
            ElseIf kanal.Ende.Value <= Date.Now Then
                zustand = 4
            Else
                zustand = If(kanal.Leitungsbruch, 1, 0)
            End If
            felder(29 + k) = zustand.ToString()
        Next
        felder(33) = _firmware & "$"
        Return String.Join("&", felder)
    End Function

    ' Firmware transfer: "{" is echoed, the next "{" gets 21, then 132-byte packets
    ' (STX 1, number, 255 - number, 128 data bytes, sum of the data mod 256) until EOT 4.
    Private Sub FirmwareEmpfangen(port As SerialPort)
        Console.WriteLine("firmware transfer requested")
        port.Write({CByte(123)}, 0, 1)
        Dim daten As New List(Of Byte)
        Dim erwartet As Byte = 1
        Do
            Dim b As Integer = port.ReadByte()
            If b = 123 Then
                port.Write({CByte(21)}, 0, 1)
            ElseIf b = 4 Then
                ' The last packet is padded with 26 after the end of the file.
                While daten.Count > 0 AndAlso daten(daten.Count - 1) = 26
                    daten.RemoveAt(daten.Count - 1)
                End While
                File.WriteAllBytes(_firmwareDatei, daten.ToArray())
                Console.WriteLine($"firmware received: {daten.Count} bytes in {_firmwareDatei}")
                Return
            ElseIf b = 1 Then
                Dim paket(130) As Byte
                Dim gelesen = 0
                While gelesen < paket.Length
                    gelesen += port.Read(paket, gelesen, paket.Length - gelesen)
                End While
                Dim summe = 0
                For i = 2 To 129
                    summe += paket(i)
                Next
                If paket(0) = erwartet AndAlso paket(1) = 255 - erwartet AndAlso paket(130) = summe Mod 256 Then
                    daten.AddRange(paket.Skip(2).Take(128))
                    erwartet = CByte((erwartet + 1) Mod 256)
                    port.Write({CByte(6)}, 0, 1)
                Else
                    port.Write({CByte(21)}, 0, 1)
                End If
            End If
        Loop
    End Sub

End Module
