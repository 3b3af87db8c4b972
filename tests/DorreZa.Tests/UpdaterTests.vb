Imports System.IO.Ports
Imports System.Threading

<Collection("FenviLor")>
Public Class UpdaterTests

    Public Sub New()
        Umgebung.Deutsch()
    End Sub

    ''' <summary>
    ''' The device's side of the transfer: "{" is echoed, the next "{" gets 21, each packet is
    ''' checked and answered (6, or 21 when gut returns False), EOT ends it. Returns the data.
    ''' </summary>
    Private Shared Function GeraetEmpfaengt(port As SerialPort, Optional gut As Func(Of Integer, Boolean) = Nothing) As Task(Of List(Of Byte))
        Return Task.Run(
            Function()
                Dim daten As New List(Of Byte)
                Dim nummer As Integer = 1
                port.ReadTimeout = 20000
                port.ReadByte()
                port.Write({CByte(123)}, 0, 1)
                Do
                    Dim b = port.ReadByte()
                    If b = 123 Then port.Write({CByte(21)}, 0, 1)
                    If b = 4 Then Return daten
                    If b = 1 Then
                        ' The leading 1 is followed by 131 bytes: number, its complement, 128 data
                        ' bytes and checksum; Read may return fewer, hence the loop.
                        Dim paket(130) As Byte
                        Dim gelesen = 0
                        While gelesen < 131
                            gelesen += port.Read(paket, gelesen, 131 - gelesen)
                        End While
                        Dim summe = paket.Skip(2).Take(128).Sum(Function(x) CInt(x)) Mod 256
                        ' Mod binds tighter than minus, so packet 1 must carry 1 and 254; the
                        ' checksum is the data sum mod 256, and gut can refuse any packet by its
                        ' number.
                        Dim ok = paket(0) = nummer Mod 256 AndAlso paket(1) = 255 - nummer Mod 256 AndAlso paket(130) = summe AndAlso (gut Is Nothing OrElse gut(nummer))
                        If ok Then
                            ' Only accepted packets are kept and advance the number, so a resent
                            ' packet must carry the same number again.
                            daten.AddRange(paket.Skip(2).Take(128))
                            nummer += 1
                        End If
                        port.Write({CByte(If(ok, 6, 21))}, 0, 1)
                    End If
                Loop
            End Function)
    End Function

    Private Shared Function Firmware(laenge As Integer) As String
        Dim datei = Path.Combine(Umgebung.Ordner, $"V_9_{laenge}_4k.bin")
        ' Bytes (i * 7) mod 256, so the received data can be compared byte for byte.
        File.WriteAllBytes(datei, Enumerable.Range(0, laenge).Select(Function(i) CByte((i * 7) Mod 256)).ToArray())
        Return datei
    End Function

    Private Shared Function Aktualisieren(datei As String, gut As Func(Of Integer, Boolean), ByRef empfangen As List(Of Byte)) As String
        ' Without the automatic reader, GeraetEmpfaengt alone reads the device end of the line.
        Using leitung As New Geraeteleitung(automatisch:=False), updater As New KSQupdater(Geraeteleitung.ProgrammPort)
            Umgebung.Zeigen(updater)
            Dim geraet = GeraetEmpfaengt(leitung.Port, gut)
            Umgebung.DialogeBeantworten(datei)
            updater.ucUpdater.B_Update_Starten.PerformClick()
            ' The update has ended once the button reads Starten again and a final message
            ' starting with "Update " shows.
            Umgebung.Warten(Function() updater.ucUpdater.B_Update_Starten.Text = "Starten" AndAlso updater.ucUpdater.TextBox_Message.Text.StartsWith("Update "), 60)
            ' empfangen stays unset when the device side has not finished within 2 s.
            If geraet.Wait(2000) Then empfangen = geraet.Result
            Return updater.ucUpdater.TextBox_Message.Text
        End Using
    End Function

    <Fact>
    Public Sub ChosenFirmwareIsSentPacketByPacket()
        Dim datei = Firmware(300)
        Dim empfangen As List(Of Byte) = Nothing
        ' The second packet arrives broken once and is sent again.
        Dim versuche = 0
        ' n <> 2 short-circuits, so the counter moves only for packet 2: the first try counts 1
        ' and is refused, and the retry counts 2 and passes.
        Assert.Equal("Update erfolgreich abgeschlossen.", Aktualisieren(datei, Function(n) n <> 2 OrElse Interlocked.Increment(versuche) > 1, empfangen))
        Dim gesendet = File.ReadAllBytes(datei)
        ' 300 bytes fill three 128-byte packets, 384 bytes in all, and the last 84 are padding
        ' bytes of 26.
        Assert.Equal(384, empfangen.Count)
        Assert.Equal(gesendet, empfangen.Take(300))
        Assert.All(empfangen.Skip(300), Sub(b) Assert.Equal(26, b))
    End Sub

    <Fact>
    Public Sub TooManyBrokenPacketsAbortTheUpdate()
        Dim empfangen As List(Of Byte) = Nothing
        ' Every packet is refused, so the updater gives up with its too-many-errors message.
        Assert.Equal("Update während der Übertragung abgebrochen (zu viele Fehler).", Aktualisieren(Firmware(256), Function(n) False, empfangen))
    End Sub

End Class
