''' <summary>
''' Fenster fürs Firmware-Update.
''' Wir kapseln <see cref="Updater_COM"/> in einem eigenen Form.
''' </summary>
Public Class KSQupdater
    Private ReadOnly _vorausgewaehlterPort As String   ' kann Nothing sein

    Public Sub New()
        ' Opens without a preselected port.
        Me.New(Nothing)
    End Sub

    Public Sub New(vorausgewaehlterPort As String)
        InitializeComponent()
        _vorausgewaehlterPort = vorausgewaehlterPort
    End Sub

    Private Sub KSQupdater_Load(sender As Object, e As EventArgs) Handles Me.Load
        Installation.IconSetzen(Me)
        Lokalisierung.Anwenden(Me)

        ' ComPort-Liste neu aufbauen und gewünschten Port vorauswählen
        ucUpdater.FuelleComPorts()
        ' Runs after FuelleComPorts so the port is chosen from the freshly built list; the value
        ' may be Nothing.
        ucUpdater.PortAuswaehlen(_vorausgewaehlterPort)
    End Sub
End Class
