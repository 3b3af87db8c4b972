<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KSQupdater
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ucUpdater As Updater_COM

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        ucUpdater = New Updater_COM()
        SuspendLayout()
        ' 
        ' ucUpdater
        ' 
        ucUpdater.Dock = DockStyle.Fill
        ucUpdater.Location = New Point(0, 0)
        ucUpdater.Name = "ucUpdater"
        ucUpdater.Size = New Size(507, 327)
        ucUpdater.TabIndex = 0
        ' 
        ' KSQupdater
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(507, 327)
        Controls.Add(ucUpdater)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "KSQupdater"
        StartPosition = FormStartPosition.CenterParent
        Text = "KSQupdater"
        ResumeLayout(False)
    End Sub

End Class
