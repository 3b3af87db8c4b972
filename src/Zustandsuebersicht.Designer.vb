<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Zustandsuebersicht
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblTypnummer = New System.Windows.Forms.Label()
        Me.lblAhK1 = New System.Windows.Forms.Label()
        Me.lblAhK2 = New System.Windows.Forms.Label()
        Me.lblAhK3 = New System.Windows.Forms.Label()
        Me.lblAhK4 = New System.Windows.Forms.Label()
        Me.lblTemperatur = New System.Windows.Forms.Label()
        Me.lblSeriennummer = New System.Windows.Forms.Label()
        Me.lblBetriebK1 = New System.Windows.Forms.Label()
        Me.lblBetriebK2 = New System.Windows.Forms.Label()
        Me.lblBetriebK3 = New System.Windows.Forms.Label()
        Me.lblBetriebK4 = New System.Windows.Forms.Label()
        Me.lblFirmware = New System.Windows.Forms.Label()
        Me.lblGrenzwerte = New System.Windows.Forms.Label()
        Me.rbDeutsch = New System.Windows.Forms.RadioButton()
        Me.rbEnglisch = New System.Windows.Forms.RadioButton()
        Me.txtTypnummer = New System.Windows.Forms.TextBox()
        Me.txtAhK1 = New System.Windows.Forms.TextBox()
        Me.txtAhK2 = New System.Windows.Forms.TextBox()
        Me.txtAhK3 = New System.Windows.Forms.TextBox()
        Me.txtAhK4 = New System.Windows.Forms.TextBox()
        Me.txtTemperatur = New System.Windows.Forms.TextBox()
        Me.txtSeriennummer = New System.Windows.Forms.TextBox()
        Me.txtBetriebK1 = New System.Windows.Forms.TextBox()
        Me.txtBetriebK2 = New System.Windows.Forms.TextBox()
        Me.txtBetriebK3 = New System.Windows.Forms.TextBox()
        Me.txtBetriebK4 = New System.Windows.Forms.TextBox()
        Me.txtFirmware = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'lblTypnummer
        '
        Me.lblTypnummer.AutoSize = True
        Me.lblTypnummer.Location = New System.Drawing.Point(12, 15)
        Me.lblTypnummer.Name = "lblTypnummer"
        Me.lblTypnummer.Size = New System.Drawing.Size(65, 13)
        Me.lblTypnummer.TabIndex = 0
        Me.lblTypnummer.Text = "Typnummer:"
        '
        'lblAhK1
        '
        Me.lblAhK1.AutoSize = True
        Me.lblAhK1.Location = New System.Drawing.Point(169, 15)
        Me.lblAhK1.Name = "lblAhK1"
        Me.lblAhK1.Size = New System.Drawing.Size(64, 13)
        Me.lblAhK1.TabIndex = 2
        Me.lblAhK1.Text = "AH Kanal 1:"
        '
        'lblAhK2
        '
        Me.lblAhK2.AutoSize = True
        Me.lblAhK2.Location = New System.Drawing.Point(169, 39)
        Me.lblAhK2.Name = "lblAhK2"
        Me.lblAhK2.Size = New System.Drawing.Size(64, 13)
        Me.lblAhK2.TabIndex = 4
        Me.lblAhK2.Text = "AH Kanal 2:"
        '
        'lblAhK3
        '
        Me.lblAhK3.AutoSize = True
        Me.lblAhK3.Location = New System.Drawing.Point(169, 65)
        Me.lblAhK3.Name = "lblAhK3"
        Me.lblAhK3.Size = New System.Drawing.Size(64, 13)
        Me.lblAhK3.TabIndex = 6
        Me.lblAhK3.Text = "AH Kanal 3:"
        '
        'lblAhK4
        '
        Me.lblAhK4.AutoSize = True
        Me.lblAhK4.Location = New System.Drawing.Point(169, 93)
        Me.lblAhK4.Name = "lblAhK4"
        Me.lblAhK4.Size = New System.Drawing.Size(64, 13)
        Me.lblAhK4.TabIndex = 8
        Me.lblAhK4.Text = "AH Kanal 4:"
        '
        'lblTemperatur
        '
        Me.lblTemperatur.AutoSize = True
        Me.lblTemperatur.Location = New System.Drawing.Point(12, 93)
        Me.lblTemperatur.Name = "lblTemperatur"
        Me.lblTemperatur.Size = New System.Drawing.Size(69, 13)
        Me.lblTemperatur.TabIndex = 10
        Me.lblTemperatur.Text = "Temp. innen:"
        '
        'lblSeriennummer
        '
        Me.lblSeriennummer.AutoSize = True
        Me.lblSeriennummer.Location = New System.Drawing.Point(12, 38)
        Me.lblSeriennummer.Name = "lblSeriennummer"
        Me.lblSeriennummer.Size = New System.Drawing.Size(77, 13)
        Me.lblSeriennummer.TabIndex = 12
        Me.lblSeriennummer.Text = "Seriennummer:"
        '
        'lblBetriebK1
        '
        Me.lblBetriebK1.AutoSize = True
        Me.lblBetriebK1.Location = New System.Drawing.Point(313, 17)
        Me.lblBetriebK1.Name = "lblBetriebK1"
        Me.lblBetriebK1.Size = New System.Drawing.Size(101, 13)
        Me.lblBetriebK1.TabIndex = 14
        Me.lblBetriebK1.Text = "Betriebszustand K1:"
        '
        'lblBetriebK2
        '
        Me.lblBetriebK2.AutoSize = True
        Me.lblBetriebK2.Location = New System.Drawing.Point(313, 41)
        Me.lblBetriebK2.Name = "lblBetriebK2"
        Me.lblBetriebK2.Size = New System.Drawing.Size(101, 13)
        Me.lblBetriebK2.TabIndex = 16
        Me.lblBetriebK2.Text = "Betriebszustand K2:"
        '
        'lblBetriebK3
        '
        Me.lblBetriebK3.AutoSize = True
        Me.lblBetriebK3.Location = New System.Drawing.Point(313, 67)
        Me.lblBetriebK3.Name = "lblBetriebK3"
        Me.lblBetriebK3.Size = New System.Drawing.Size(101, 13)
        Me.lblBetriebK3.TabIndex = 18
        Me.lblBetriebK3.Text = "Betriebszustand K3:"
        '
        'lblBetriebK4
        '
        Me.lblBetriebK4.AutoSize = True
        Me.lblBetriebK4.Location = New System.Drawing.Point(313, 93)
        Me.lblBetriebK4.Name = "lblBetriebK4"
        Me.lblBetriebK4.Size = New System.Drawing.Size(101, 13)
        Me.lblBetriebK4.TabIndex = 20
        Me.lblBetriebK4.Text = "Betriebszustand K4:"
        '
        'lblFirmware
        '
        Me.lblFirmware.AutoSize = True
        Me.lblFirmware.Location = New System.Drawing.Point(12, 65)
        Me.lblFirmware.Name = "lblFirmware"
        Me.lblFirmware.Size = New System.Drawing.Size(52, 13)
        Me.lblFirmware.TabIndex = 22
        Me.lblFirmware.Text = "Firmware:"
        '
        'lblGrenzwerte
        '
        Me.lblGrenzwerte.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.lblGrenzwerte.Location = New System.Drawing.Point(15, 119)
        Me.lblGrenzwerte.Name = "lblGrenzwerte"
        Me.lblGrenzwerte.Size = New System.Drawing.Size(292, 40)
        Me.lblGrenzwerte.TabIndex = 24
        '
        'rbDeutsch
        '
        Me.rbDeutsch.AutoSize = True
        Me.rbDeutsch.Location = New System.Drawing.Point(18, 174)
        Me.rbDeutsch.Name = "rbDeutsch"
        Me.rbDeutsch.Size = New System.Drawing.Size(65, 17)
        Me.rbDeutsch.TabIndex = 25
        Me.rbDeutsch.TabStop = True
        Me.rbDeutsch.Text = "Deutsch"
        Me.rbDeutsch.UseVisualStyleBackColor = True
        '
        'rbEnglisch
        '
        Me.rbEnglisch.AutoSize = True
        Me.rbEnglisch.Location = New System.Drawing.Point(89, 174)
        Me.rbEnglisch.Name = "rbEnglisch"
        Me.rbEnglisch.Size = New System.Drawing.Size(59, 17)
        Me.rbEnglisch.TabIndex = 26
        Me.rbEnglisch.TabStop = True
        Me.rbEnglisch.Text = "English"
        Me.rbEnglisch.UseVisualStyleBackColor = True
        '
        'txtTypnummer
        '
        Me.txtTypnummer.Location = New System.Drawing.Point(95, 10)
        Me.txtTypnummer.Name = "txtTypnummer"
        Me.txtTypnummer.ReadOnly = True
        Me.txtTypnummer.Size = New System.Drawing.Size(57, 20)
        Me.txtTypnummer.TabIndex = 1
        Me.txtTypnummer.Tag = "1"
        '
        'txtAhK1
        '
        Me.txtAhK1.Location = New System.Drawing.Point(239, 12)
        Me.txtAhK1.Name = "txtAhK1"
        Me.txtAhK1.ReadOnly = True
        Me.txtAhK1.Size = New System.Drawing.Size(57, 20)
        Me.txtAhK1.TabIndex = 3
        Me.txtAhK1.Tag = "16"
        '
        'txtAhK2
        '
        Me.txtAhK2.Location = New System.Drawing.Point(239, 38)
        Me.txtAhK2.Name = "txtAhK2"
        Me.txtAhK2.ReadOnly = True
        Me.txtAhK2.Size = New System.Drawing.Size(57, 20)
        Me.txtAhK2.TabIndex = 5
        Me.txtAhK2.Tag = "17"
        '
        'txtAhK3
        '
        Me.txtAhK3.Location = New System.Drawing.Point(239, 64)
        Me.txtAhK3.Name = "txtAhK3"
        Me.txtAhK3.ReadOnly = True
        Me.txtAhK3.Size = New System.Drawing.Size(57, 20)
        Me.txtAhK3.TabIndex = 7
        Me.txtAhK3.Tag = "18"
        '
        'txtAhK4
        '
        Me.txtAhK4.Location = New System.Drawing.Point(239, 90)
        Me.txtAhK4.Name = "txtAhK4"
        Me.txtAhK4.ReadOnly = True
        Me.txtAhK4.Size = New System.Drawing.Size(57, 20)
        Me.txtAhK4.TabIndex = 9
        Me.txtAhK4.Tag = "19"
        '
        'txtTemperatur
        '
        Me.txtTemperatur.Location = New System.Drawing.Point(95, 90)
        Me.txtTemperatur.Name = "txtTemperatur"
        Me.txtTemperatur.ReadOnly = True
        Me.txtTemperatur.Size = New System.Drawing.Size(57, 20)
        Me.txtTemperatur.TabIndex = 11
        Me.txtTemperatur.Tag = "23"
        '
        'txtSeriennummer
        '
        Me.txtSeriennummer.Location = New System.Drawing.Point(95, 36)
        Me.txtSeriennummer.Name = "txtSeriennummer"
        Me.txtSeriennummer.ReadOnly = True
        Me.txtSeriennummer.Size = New System.Drawing.Size(57, 20)
        Me.txtSeriennummer.TabIndex = 13
        Me.txtSeriennummer.Tag = "28"
        '
        'txtBetriebK1
        '
        Me.txtBetriebK1.Location = New System.Drawing.Point(420, 15)
        Me.txtBetriebK1.Name = "txtBetriebK1"
        Me.txtBetriebK1.ReadOnly = True
        Me.txtBetriebK1.Size = New System.Drawing.Size(57, 20)
        Me.txtBetriebK1.TabIndex = 15
        Me.txtBetriebK1.Tag = "29"
        '
        'txtBetriebK2
        '
        Me.txtBetriebK2.Location = New System.Drawing.Point(420, 41)
        Me.txtBetriebK2.Name = "txtBetriebK2"
        Me.txtBetriebK2.ReadOnly = True
        Me.txtBetriebK2.Size = New System.Drawing.Size(57, 20)
        Me.txtBetriebK2.TabIndex = 17
        Me.txtBetriebK2.Tag = "30"
        '
        'txtBetriebK3
        '
        Me.txtBetriebK3.Location = New System.Drawing.Point(420, 65)
        Me.txtBetriebK3.Name = "txtBetriebK3"
        Me.txtBetriebK3.ReadOnly = True
        Me.txtBetriebK3.Size = New System.Drawing.Size(57, 20)
        Me.txtBetriebK3.TabIndex = 19
        Me.txtBetriebK3.Tag = "31"
        '
        'txtBetriebK4
        '
        Me.txtBetriebK4.Location = New System.Drawing.Point(420, 93)
        Me.txtBetriebK4.Name = "txtBetriebK4"
        Me.txtBetriebK4.ReadOnly = True
        Me.txtBetriebK4.Size = New System.Drawing.Size(57, 20)
        Me.txtBetriebK4.TabIndex = 21
        Me.txtBetriebK4.Tag = "32"
        '
        'txtFirmware
        '
        Me.txtFirmware.Location = New System.Drawing.Point(95, 62)
        Me.txtFirmware.Name = "txtFirmware"
        Me.txtFirmware.ReadOnly = True
        Me.txtFirmware.Size = New System.Drawing.Size(57, 20)
        Me.txtFirmware.TabIndex = 23
        Me.txtFirmware.Tag = "33"
        '
        'Zustandsuebersicht
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.rbEnglisch)
        Me.Controls.Add(Me.rbDeutsch)
        Me.Controls.Add(Me.lblGrenzwerte)
        Me.Controls.Add(Me.txtFirmware)
        Me.Controls.Add(Me.txtBetriebK2)
        Me.Controls.Add(Me.txtTemperatur)
        Me.Controls.Add(Me.txtAhK2)
        Me.Controls.Add(Me.txtBetriebK4)
        Me.Controls.Add(Me.txtBetriebK1)
        Me.Controls.Add(Me.txtAhK4)
        Me.Controls.Add(Me.txtAhK1)
        Me.Controls.Add(Me.txtBetriebK3)
        Me.Controls.Add(Me.txtSeriennummer)
        Me.Controls.Add(Me.txtAhK3)
        Me.Controls.Add(Me.txtTypnummer)
        Me.Controls.Add(Me.lblFirmware)
        Me.Controls.Add(Me.lblBetriebK2)
        Me.Controls.Add(Me.lblTemperatur)
        Me.Controls.Add(Me.lblAhK2)
        Me.Controls.Add(Me.lblBetriebK4)
        Me.Controls.Add(Me.lblBetriebK1)
        Me.Controls.Add(Me.lblAhK4)
        Me.Controls.Add(Me.lblAhK1)
        Me.Controls.Add(Me.lblBetriebK3)
        Me.Controls.Add(Me.lblSeriennummer)
        Me.Controls.Add(Me.lblAhK3)
        Me.Controls.Add(Me.lblTypnummer)
        Me.Name = "Zustandsuebersicht"
        Me.Size = New System.Drawing.Size(502, 220)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblTypnummer As System.Windows.Forms.Label
    Friend WithEvents lblAhK1 As System.Windows.Forms.Label
    Friend WithEvents lblAhK2 As System.Windows.Forms.Label
    Friend WithEvents lblAhK3 As System.Windows.Forms.Label
    Friend WithEvents lblAhK4 As System.Windows.Forms.Label
    Friend WithEvents lblTemperatur As System.Windows.Forms.Label
    Friend WithEvents lblSeriennummer As System.Windows.Forms.Label
    Friend WithEvents lblBetriebK1 As System.Windows.Forms.Label
    Friend WithEvents lblBetriebK2 As System.Windows.Forms.Label
    Friend WithEvents lblBetriebK3 As System.Windows.Forms.Label
    Friend WithEvents lblBetriebK4 As System.Windows.Forms.Label
    Friend WithEvents lblFirmware As System.Windows.Forms.Label
    Friend WithEvents lblGrenzwerte As System.Windows.Forms.Label
    Friend WithEvents rbDeutsch As System.Windows.Forms.RadioButton
    Friend WithEvents rbEnglisch As System.Windows.Forms.RadioButton
    Friend WithEvents txtTypnummer As System.Windows.Forms.TextBox
    Friend WithEvents txtAhK1 As System.Windows.Forms.TextBox
    Friend WithEvents txtAhK2 As System.Windows.Forms.TextBox
    Friend WithEvents txtAhK3 As System.Windows.Forms.TextBox
    Friend WithEvents txtAhK4 As System.Windows.Forms.TextBox
    Friend WithEvents txtTemperatur As System.Windows.Forms.TextBox
    Friend WithEvents txtSeriennummer As System.Windows.Forms.TextBox
    Friend WithEvents txtBetriebK1 As System.Windows.Forms.TextBox
    Friend WithEvents txtBetriebK2 As System.Windows.Forms.TextBox
    Friend WithEvents txtBetriebK3 As System.Windows.Forms.TextBox
    Friend WithEvents txtBetriebK4 As System.Windows.Forms.TextBox
    Friend WithEvents txtFirmware As System.Windows.Forms.TextBox
End Class
