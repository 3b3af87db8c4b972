<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class KSQverbindung
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    Friend WithEvents grp As System.Windows.Forms.GroupBox
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents cmbPorts As System.Windows.Forms.ComboBox
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents btnVerbinden As System.Windows.Forms.Button
    Friend WithEvents btnFirmwareUpdate As System.Windows.Forms.Button
    Friend WithEvents serialPort As System.IO.Ports.SerialPort
    Friend WithEvents timerPoll As System.Windows.Forms.Timer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.grp = New System.Windows.Forms.GroupBox()
        Me.btnFirmwareUpdate = New System.Windows.Forms.Button()
        Me.btnVerbinden = New System.Windows.Forms.Button()
        Me.btnRefresh = New System.Windows.Forms.Button()
        Me.cmbPorts = New System.Windows.Forms.ComboBox()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.serialPort = New System.IO.Ports.SerialPort(Me.components)
        Me.timerPoll = New System.Windows.Forms.Timer(Me.components)
        Me.grp.SuspendLayout()
        Me.SuspendLayout()
        '
        'grp
        '
        Me.grp.Controls.Add(Me.btnFirmwareUpdate)
        Me.grp.Controls.Add(Me.btnVerbinden)
        Me.grp.Controls.Add(Me.btnRefresh)
        Me.grp.Controls.Add(Me.cmbPorts)
        Me.grp.Controls.Add(Me.lblPort)
        Me.grp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.grp.Location = New System.Drawing.Point(0, 0)
        Me.grp.Name = "grp"
        Me.grp.Padding = New System.Windows.Forms.Padding(8)
        Me.grp.Size = New System.Drawing.Size(360, 156)
        Me.grp.TabIndex = 0
        Me.grp.TabStop = False
        Me.grp.Text = "KSQ-Unit"
        '
        'btnFirmwareUpdate
        '
        Me.btnFirmwareUpdate.Location = New System.Drawing.Point(14, 103)
        Me.btnFirmwareUpdate.Name = "btnFirmwareUpdate"
        Me.btnFirmwareUpdate.Size = New System.Drawing.Size(212, 45)
        Me.btnFirmwareUpdate.TabIndex = 4
        Me.btnFirmwareUpdate.Text = "KSQ Firmware Update"
        Me.btnFirmwareUpdate.UseVisualStyleBackColor = True
        '
        'btnVerbinden
        '
        Me.btnVerbinden.Location = New System.Drawing.Point(134, 45)
        Me.btnVerbinden.Name = "btnVerbinden"
        Me.btnVerbinden.Size = New System.Drawing.Size(92, 54)
        Me.btnVerbinden.TabIndex = 3
        Me.btnVerbinden.Text = "Verbinden mit KSQ-Unit"
        Me.btnVerbinden.UseVisualStyleBackColor = True
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(14, 45)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(109, 54)
        Me.btnRefresh.TabIndex = 2
        Me.btnRefresh.Text = "Ports aktualisieren"
        Me.btnRefresh.UseVisualStyleBackColor = True
        '
        'cmbPorts
        '
        Me.cmbPorts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPorts.FormattingEnabled = True
        Me.cmbPorts.Location = New System.Drawing.Point(86, 21)
        Me.cmbPorts.Name = "cmbPorts"
        Me.cmbPorts.Size = New System.Drawing.Size(140, 21)
        Me.cmbPorts.TabIndex = 1
        '
        'lblPort
        '
        Me.lblPort.AutoSize = True
        Me.lblPort.Location = New System.Drawing.Point(11, 21)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(69, 13)
        Me.lblPort.TabIndex = 0
        Me.lblPort.Text = "Serieller Port:"
        '
        'timerPoll
        '
        Me.timerPoll.Interval = 2000
        '
        'KSQverbindung
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grp)
        Me.Name = "KSQverbindung"
        Me.Size = New System.Drawing.Size(360, 156)
        Me.grp.ResumeLayout(False)
        Me.grp.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
