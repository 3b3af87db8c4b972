Partial Class SetupDialog
    Inherits Form

    Private ReadOnly txtZiel As New TextBox()
    Private ReadOnly chkStartmenue As New CheckBox()
    Private ReadOnly chkDesktop As New CheckBox()
    Private ReadOnly btnInstallieren As New Button()

End Class
