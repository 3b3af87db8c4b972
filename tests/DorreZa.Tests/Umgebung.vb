Imports System.IO.Ports
Imports System.Text
Imports System.Threading

''' <summary>
''' All test classes share this collection: they run one after another, with the database,
''' the firmware folder and the desktop in a temporary folder instead of the user's own.
''' </summary>
<CollectionDefinition("FenviLor")>
Public Class FenviLorSammlung
    Implements ICollectionFixture(Of Umgebung)
End Class

Public Class Umgebung
    Public Shared ReadOnly Ordner As String = Path.Combine(Path.GetTempPath(), "fenvilor-tests-" & Guid.NewGuid().ToString("N"))

    Shared Sub New()
        Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(Ordner, "daten"))
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Path.Combine(Ordner, "desktop"))
    End Sub

    ''' <summary>German texts, as the program shows them after the user chose German.</summary>
    Public Shared Sub Deutsch()
        Database.EinstellungSchreiben("Anzeige.Sprache", "de")
        Lokalisierung.AktuelleSprache = AnzeigeSprache.Deutsch
    End Sub

    ''' <summary>Pumps the message loop until the condition holds, for at most the given time.</summary>
    Public Shared Sub Warten(bedingung As Func(Of Boolean), Optional sekunden As Double = 10)
        Dim ende = Date.Now.AddSeconds(sekunden)
        While Not bedingung() AndAlso Date.Now < ende
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Assert.True(bedingung(), "condition not met in time")
    End Sub

    ''' <summary>Shows a form as the program does, with the Windows Forms synchronization context.</summary>
    Public Shared Function Zeigen(form As Form) As Form
        SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
        form.Show()
        Application.DoEvents()
        Return form
    End Function

    Public Shared Function Zeigen(steuerelement As Control) As Form
        Dim form As New Form() With {.Width = 900, .Height = 700}
        steuerelement.Dock = DockStyle.Fill
        form.Controls.Add(steuerelement)
        Return Zeigen(form)
    End Function

    ''' <summary>
    ''' Answers the next message boxes and input boxes as a user would: the button with the given
    ''' text, or for an input box or file dialog the text to type, or Schließen to close it. Returns the captions of the dialogs answered.
    ''' </summary>
    Public Shared Function DialogeBeantworten(ParamArray antworten As String()) As List(Of String)
        Dim offen As New Queue(Of String)(antworten)
        Dim titel As New List(Of String)
        Dim bekannt As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form)())
        Dim timer As New System.Windows.Forms.Timer() With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                Dim dialog = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) Not bekannt.Contains(f) AndAlso f.Visible AndAlso f.Modal)
                If dialog Is Nothing OrElse offen.Count = 0 Then
                    If offen.Count = 0 Then timer.Stop()
                    Return
                End If
                bekannt.Add(dialog)
                titel.Add(dialog.Text)
                Dim antwort = offen.Dequeue()
                If antwort = "Schließen" Then
                    dialog.Close()
                    Return
                End If
                Dim eingabe = Alle(dialog).FirstOrDefault(Function(c) TypeOf c Is TextBox OrElse (TypeOf c Is ComboBox AndAlso DirectCast(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown))
                If eingabe IsNot Nothing Then
                    eingabe.Text = antwort
                    DirectCast(dialog.AcceptButton, Button).PerformClick()
                Else
                    Alle(dialog).OfType(Of Button)().First(Function(b) b.Text.Replace("&", "") = antwort).PerformClick()
                End If
            End Sub
        timer.Start()
        Return titel
    End Function

    Public Shared Function Alle(wurzel As Control) As IEnumerable(Of Control)
        Return wurzel.Controls.Cast(Of Control)().SelectMany(Function(c) {c}.Concat(Alle(c)))
    End Function
End Class

''' <summary>
''' The test's own end of a serial line: the program sees /dev/ttyUSB9, the test holds the
''' device end, answers readings with Frame and confirms current and time commands. Every
''' command the program sent is kept in Befehle.
''' </summary>
Public Class Geraeteleitung
    Implements IDisposable

    Public Const ProgrammPort As String = "/dev/ttyUSB9"
    Public ReadOnly Befehle As New List(Of String)
    Public Property Frame As String
    ''' <summary>Turns the confirmation of a command into this text when set.</summary>
    Public Property FalscheBestaetigung As String
    Public ReadOnly Port As SerialPort
    Private ReadOnly _socat As Process
    Private ReadOnly _leser As Thread
    Private _aktiv As Boolean = True

    Public Sub New(Optional typ As String = "4035", Optional firmware As String = "V_3_21", Optional zustaende As String = "0&3&0&3", Optional automatisch As Boolean = True)
        Frame = Geraeteleitung.Messwerte(typ, firmware, zustaende)
        Dim geraet = Path.Combine(Umgebung.Ordner, "geraet-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Umgebung.Ordner)
        _socat = Process.Start(New ProcessStartInfo("socat", $"pty,raw,echo=0,link={ProgrammPort} pty,raw,echo=0,link={geraet}") With {.UseShellExecute = False})
        Umgebung.Warten(Function() File.Exists(ProgrammPort) AndAlso File.Exists(geraet), 5)
        Port = New SerialPort(geraet, 19200) With {.Encoding = Encoding.ASCII, .ReadTimeout = 200}
        Port.Open()
        If automatisch Then
            _leser = New Thread(AddressOf Bedienen) With {.IsBackground = True}
            _leser.Start()
        End If
    End Sub

    ''' <summary>A reading frame: 34 fields, type in 1, currents 2-5, voltages 11-14, states 29-32, firmware in 33.</summary>
    Public Shared Function Messwerte(typ As String, firmware As String, zustaende As String) As String
        Return $"#&{typ}&200&0&200&0&0&0&0&0&0&0.4&0&0.4&0&0&0.001&0&0.001&0&0&0&0&31.5&0&0&0&0&SN42&{zustaende}&{firmware}$"
    End Function

    Private Sub Bedienen()
        Dim sb As New StringBuilder()
        While _aktiv
            Dim z As Integer
            Try
                z = Port.ReadChar()
            Catch ex As TimeoutException
                Continue While
            Catch
                Return
            End Try
            If z = AscW("!"c) Then sb.Clear()
            sb.Append(ChrW(z))
            If sb.Length = 15 AndAlso sb(0) = "!"c Then
                Dim befehl = sb.ToString()
                SyncLock Befehle
                    Befehle.Add(befehl)
                End SyncLock
                Port.Write(If(befehl.StartsWith("!+x?"), Frame, If(FalscheBestaetigung, "S" & befehl.Substring(0, 14) & "E")))
                sb.Clear()
            End If
        End While
    End Sub

    Public Function Gesendet() As List(Of String)
        SyncLock Befehle
            Return Befehle.ToList()
        End SyncLock
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _aktiv = False
        _leser?.Join(1000)
        Port.Close()
        ' SIGTERM lets socat remove its links.
        If Not _socat.HasExited Then Process.Start("kill", _socat.Id.ToString()).WaitForExit()
        _socat.WaitForExit()
    End Sub
End Class
