''' <summary>
''' Start: die installierte Kopie öffnet das Hauptfenster, jede andere das Setup.
''' </summary>
Module Programm

    <STAThread>
    Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Lokalisierung.Laden()
        Dim installiert As String = Installation.InstallationsOrdner()
        If installiert IsNot Nothing AndAlso String.Equals(IO.Path.Combine(installiert, "FenviLor.exe"), Application.ExecutablePath,
                                                           StringComparison.OrdinalIgnoreCase) Then
            Application.Run(New FenviLor())
        Else
            ' The setup is a dialog: its Cancel button and Esc close it only when shown modally.
            Using setup As New SetupDialog()
                setup.ShowDialog()
            End Using
        End If
    End Sub

End Module
