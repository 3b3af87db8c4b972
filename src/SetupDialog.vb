''' <summary>
''' Setup-Dialog für die Windows-Installation: fragt Zielordner und
''' Verknüpfungen ab und erledigt die Kopie per
''' <see cref="Installation.Installieren"/>.
''' </summary>
Public Class SetupDialog

    ''' <summary>
    ''' Each Txt call picks the German or English text once, at construction, from the current
    ''' display language, and no handler for SpracheGeaendert is attached, so a later language
    ''' switch leaves an open dialog's texts unchanged.
    ''' </summary>
    Public Sub New()
        Text = Lokalisierung.Txt("FenviLor - Setup", "FenviLor - Setup")
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(500, 308)
        Installation.IconSetzen(Me)

        ' Eine ggf. bereits vorhandene Installation vorausfüllen -
        ' die Oberfläche erkennt den Aktualisierungsfall so von selbst.
        Dim bisherigerOrdner = Installation.InstallationsOrdner()

        Dim lblTitel As New Label() With {
            .Text = "FenviLor",
            .Font = New Font(Font.FontFamily, 14, FontStyle.Bold),
            .Location = New Point(16, 14),
            .AutoSize = True}

        ' The update notice is added on a second line only when InstallationsOrdner returned a
        ' folder; otherwise an empty string is appended and the intro stays one sentence.
        Dim lblIntro As New Label() With {
            .Text = Lokalisierung.Txt($"Dieses Setup installiert FenviLor {Application.ProductVersion} für den aktuellen Windows-Benutzer.",
                                     $"This setup installs FenviLor {Application.ProductVersion} for the current Windows user.") &
                If(bisherigerOrdner IsNot Nothing,
                   vbCrLf & Lokalisierung.Txt("Eine vorhandene Installation wird aktualisiert.", "An existing installation will be updated."), ""),
            .Location = New Point(16, 46),
            .Size = New Size(468, 40)}

        Dim lblZiel As New Label() With {
            .Text = Lokalisierung.Txt("Zielordner:", "Destination folder:"),
            .Location = New Point(16, 98),
            .AutoSize = True}
        txtZiel.Location = New Point(16, 118)
        txtZiel.Size = New Size(380, 22)
        ' The two-argument If returns the existing installation folder when it is not Nothing,
        ' else the default target folder, so an update goes into the same place unless the user
        ' changes it.
        txtZiel.Text = If(bisherigerOrdner, Installation.StandardZielordner)
        Dim btnDurchsuchen As New Button() With {
            .Text = Lokalisierung.Txt("Durchsuchen...", "Browse..."),
            .Location = New Point(404, 116),
            .Size = New Size(80, 26)}
        AddHandler btnDurchsuchen.Click, AddressOf Durchsuchen

        chkStartmenue.Text = Lokalisierung.Txt("Verknüpfung im Startmenü anlegen", "Create Start menu shortcut")
        chkStartmenue.Checked = True
        chkStartmenue.Location = New Point(16, 154)
        chkStartmenue.AutoSize = True
        chkDesktop.Text = Lokalisierung.Txt("Verknüpfung auf dem Desktop anlegen", "Create desktop shortcut")
        chkDesktop.Checked = True
        chkDesktop.Location = New Point(16, 178)
        chkDesktop.AutoSize = True

        Dim lblDatenbank As New Label() With {
            .Text = Lokalisierung.Txt($"Die Datenbank (Stromprogramme, Messdaten) wird hier angelegt:{vbCrLf}{Installation.DatenbankPfad}{vbCrLf}Eine bereits vorhandene Datenbank bleibt unverändert.",
                                     $"The database (current plans, measurement data) will be created here:{vbCrLf}{Installation.DatenbankPfad}{vbCrLf}An existing database is left unchanged."),
            .Location = New Point(16, 208),
            .Size = New Size(468, 44)}

        btnInstallieren.Text = Lokalisierung.Txt("Installieren", "Install")
        btnInstallieren.Location = New Point(310, 270)
        btnInstallieren.Size = New Size(84, 28)
        AddHandler btnInstallieren.Click, AddressOf InstallierenKlick
        ' Because its DialogResult is Cancel, a click closes the modal dialog with that result
        ' without a handler; as CancelButton it also answers the Escape key.
        Dim btnAbbrechen As New Button() With {
            .Text = Lokalisierung.Txt("Abbrechen", "Cancel"),
            .Location = New Point(404, 270),
            .Size = New Size(84, 28),
            .DialogResult = DialogResult.Cancel}

        Controls.AddRange(New Control() {lblTitel, lblIntro, lblZiel, txtZiel, btnDurchsuchen,
                                         chkStartmenue, chkDesktop, lblDatenbank, btnInstallieren, btnAbbrechen})
        ' Enter triggers InstallierenKlick through AcceptButton, so the same empty-folder check
        ' applies to the keyboard.
        AcceptButton = btnInstallieren
        CancelButton = btnAbbrechen
    End Sub

    Private Sub Durchsuchen(sender As Object, e As EventArgs)
        Using ordnerDialog As New FolderBrowserDialog()
            ordnerDialog.Description = Lokalisierung.Txt("Zielordner für FenviLor wählen",
                                                        "Select the destination folder for FenviLor")
            ' The browser opens at whatever the text field currently holds, so it starts in the
            ' prefilled or previously chosen folder.
            ordnerDialog.SelectedPath = txtZiel.Text
            If ordnerDialog.ShowDialog(Me) = DialogResult.OK Then
                txtZiel.Text = ordnerDialog.SelectedPath
            End If
        End Using
    End Sub

    Private Sub InstallierenKlick(sender As Object, e As EventArgs)
        ' Whitespace-only input counts as empty; the path is trimmed before it is passed to
        ' Installieren and before the executable path is built.
        If String.IsNullOrWhiteSpace(txtZiel.Text) Then
            MessageBox.Show(Me, Lokalisierung.Txt("Bitte einen Zielordner angeben.", "Please enter a destination folder."),
                            Lokalisierung.Txt("Zielordner fehlt", "Destination folder missing"),
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If

        Try
            ' The button is disabled and the wait cursor set before the call; Installieren runs on
            ' the UI thread, so the form stays blocked until it returns or throws.
            btnInstallieren.Enabled = False
            Cursor = Cursors.WaitCursor
            Installation.Installieren(txtZiel.Text.Trim(), chkDesktop.Checked, chkStartmenue.Checked)
        Catch ex As Exception
            ' On failure, cursor and button are restored and the dialog stays open, letting the
            ' user change the folder and retry; the exception message is shown in both language
            ' variants.
            Cursor = Cursors.Default
            btnInstallieren.Enabled = True
            MessageBox.Show(Me, Lokalisierung.Txt($"Installation fehlgeschlagen:{vbCrLf}{ex.Message}",
                                                  $"Installation failed:{vbCrLf}{ex.Message}"),
                            Lokalisierung.Txt("Fehler", "Error"),
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End Try
        ' Reached only when Installieren returned without an exception.
        Cursor = Cursors.Default

        If MessageBox.Show(Me, Lokalisierung.Txt($"FenviLor wurde installiert.{vbCrLf}{vbCrLf}Jetzt starten?",
                                                 $"FenviLor has been installed.{vbCrLf}{vbCrLf}Start now?"),
                           Lokalisierung.Txt("Installation abgeschlossen", "Installation completed"),
                           MessageBoxButtons.YesNo, MessageBoxIcon.Information) = DialogResult.Yes Then
            ' GetFullPath turns a relative entry into an absolute one against the current
            ' directory; for example " C:\Apps\FenviLor " is trimmed and becomes
            ' C:\Apps\FenviLor\FenviLor.exe.
            Process.Start(IO.Path.Combine(IO.Path.GetFullPath(txtZiel.Text.Trim()), "FenviLor.exe"))
        End If
        ' OK is set whether or not the user chose to start the program, so the caller sees a
        ' successful installation in both cases.
        DialogResult = DialogResult.OK
        Close()
    End Sub

End Class
