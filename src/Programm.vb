''' <summary>
''' Start: die installierte Kopie öffnet das Hauptfenster, jede andere das Setup.
''' </summary>
Module Programm

    <STAThread>
    Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)
        Dim installiert As String = Installation.InstallationsOrdner()
        If installiert IsNot Nothing AndAlso String.Equals(IO.Path.Combine(installiert, "FenviLor.exe"), Application.ExecutablePath,
                                                           StringComparison.OrdinalIgnoreCase) Then
            Application.Run(New FenviLor())
        Else
            Application.Run(New SetupDialog())
        End If
    End Sub

End Module
