<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FenviLor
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

    Friend WithEvents tlp_Bottom As TableLayoutPanel
    Friend WithEvents ucChart As StromplanChart
    Friend WithEvents ucDesigner As Designer
    Friend WithEvents ucVerbindung As KSQverbindung
    Friend WithEvents ucZustand As Zustandsuebersicht
    Friend WithEvents btnNeu As Button
    Friend WithEvents cmbProgramme As ComboBox
    Friend WithEvents btnLaden As Button
    Friend WithEvents btnSpeichern As Button
    Friend WithEvents btnLoeschen As Button
    Friend WithEvents lblKanaele As Label
    Friend WithEvents chkKanal1 As CheckBox
    Friend WithEvents chkKanal2 As CheckBox
    Friend WithEvents chkKanal3 As CheckBox
    Friend WithEvents chkKanal4 As CheckBox
    Friend WithEvents lblStatus As Label
    Friend WithEvents btnStart As Button
    Friend WithEvents ucExport As Datenexport

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FenviLor))
        Me.tlp_Bottom = New System.Windows.Forms.TableLayoutPanel()
        Me.btnStart = New System.Windows.Forms.Button()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.chkKanal4 = New System.Windows.Forms.CheckBox()
        Me.chkKanal3 = New System.Windows.Forms.CheckBox()
        Me.chkKanal2 = New System.Windows.Forms.CheckBox()
        Me.chkKanal1 = New System.Windows.Forms.CheckBox()
        Me.lblKanaele = New System.Windows.Forms.Label()
        Me.btnLoeschen = New System.Windows.Forms.Button()
        Me.btnSpeichern = New System.Windows.Forms.Button()
        Me.btnLaden = New System.Windows.Forms.Button()
        Me.cmbProgramme = New System.Windows.Forms.ComboBox()
        Me.btnNeu = New System.Windows.Forms.Button()
        Me.GroupBox_Stromplan = New System.Windows.Forms.GroupBox()
        Me.Groupbox_Datenexport = New System.Windows.Forms.GroupBox()
        Me.tpl_TOP = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.tbl_all = New System.Windows.Forms.TableLayoutPanel()
        Me.Panel_all_top = New System.Windows.Forms.Panel()
        Me.Panel_all_bottom = New System.Windows.Forms.Panel()
        Me.ucExport = New DorreZa.Datenexport()
        Me.ucVerbindung = New DorreZa.KSQverbindung()
        Me.ucZustand = New DorreZa.Zustandsuebersicht()
        Me.ucDesigner = New DorreZa.Designer()
        Me.ucChart = New DorreZa.StromplanChart()
        Me.tlp_Bottom.SuspendLayout()
        Me.GroupBox_Stromplan.SuspendLayout()
        Me.Groupbox_Datenexport.SuspendLayout()
        Me.tpl_TOP.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.tbl_all.SuspendLayout()
        Me.Panel_all_top.SuspendLayout()
        Me.Panel_all_bottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlp_Bottom
        '
        Me.tlp_Bottom.ColumnCount = 2
        Me.tlp_Bottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 360.0!))
        Me.tlp_Bottom.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_Bottom.Controls.Add(Me.ucDesigner, 0, 0)
        Me.tlp_Bottom.Controls.Add(Me.ucChart, 1, 0)
        Me.tlp_Bottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlp_Bottom.Location = New System.Drawing.Point(0, 0)
        Me.tlp_Bottom.Name = "tlp_Bottom"
        Me.tlp_Bottom.RowCount = 1
        Me.tlp_Bottom.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlp_Bottom.Size = New System.Drawing.Size(1216, 729)
        Me.tlp_Bottom.TabIndex = 1
        '
        'btnStart
        '
        Me.btnStart.Enabled = False
        Me.btnStart.Location = New System.Drawing.Point(6, 110)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(345, 30)
        Me.btnStart.TabIndex = 11
        Me.btnStart.Text = "Aktuellen Stromplan auf KSQ-Unit starten"
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.ForeColor = System.Drawing.Color.Firebrick
        Me.lblStatus.Location = New System.Drawing.Point(8, 178)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(46, 13)
        Me.lblStatus.TabIndex = 12
        Me.lblStatus.Text = "getrennt"
        '
        'chkKanal4
        '
        Me.chkKanal4.AutoSize = True
        Me.chkKanal4.Location = New System.Drawing.Point(285, 159)
        Me.chkKanal4.Name = "chkKanal4"
        Me.chkKanal4.Size = New System.Drawing.Size(62, 17)
        Me.chkKanal4.TabIndex = 10
        Me.chkKanal4.Text = "Kanal 4"
        Me.chkKanal4.UseVisualStyleBackColor = True
        '
        'chkKanal3
        '
        Me.chkKanal3.AutoSize = True
        Me.chkKanal3.Location = New System.Drawing.Point(194, 159)
        Me.chkKanal3.Name = "chkKanal3"
        Me.chkKanal3.Size = New System.Drawing.Size(62, 17)
        Me.chkKanal3.TabIndex = 9
        Me.chkKanal3.Text = "Kanal 3"
        Me.chkKanal3.UseVisualStyleBackColor = True
        '
        'chkKanal2
        '
        Me.chkKanal2.AutoSize = True
        Me.chkKanal2.Location = New System.Drawing.Point(103, 159)
        Me.chkKanal2.Name = "chkKanal2"
        Me.chkKanal2.Size = New System.Drawing.Size(62, 17)
        Me.chkKanal2.TabIndex = 8
        Me.chkKanal2.Text = "Kanal 2"
        Me.chkKanal2.UseVisualStyleBackColor = True
        '
        'chkKanal1
        '
        Me.chkKanal1.AutoSize = True
        Me.chkKanal1.Location = New System.Drawing.Point(12, 159)
        Me.chkKanal1.Name = "chkKanal1"
        Me.chkKanal1.Size = New System.Drawing.Size(62, 17)
        Me.chkKanal1.TabIndex = 7
        Me.chkKanal1.Text = "Kanal 1"
        Me.chkKanal1.UseVisualStyleBackColor = True
        '
        'lblKanaele
        '
        Me.lblKanaele.AutoSize = True
        Me.lblKanaele.Location = New System.Drawing.Point(9, 143)
        Me.lblKanaele.Name = "lblKanaele"
        Me.lblKanaele.Size = New System.Drawing.Size(80, 13)
        Me.lblKanaele.TabIndex = 6
        Me.lblKanaele.Text = "Kanal Auswahl:"
        '
        'btnLoeschen
        '
        Me.btnLoeschen.Location = New System.Drawing.Point(255, 16)
        Me.btnLoeschen.Name = "btnLoeschen"
        Me.btnLoeschen.Size = New System.Drawing.Size(96, 27)
        Me.btnLoeschen.TabIndex = 5
        Me.btnLoeschen.Text = "Löschen"
        Me.btnLoeschen.UseVisualStyleBackColor = True
        '
        'btnSpeichern
        '
        Me.btnSpeichern.Location = New System.Drawing.Point(135, 16)
        Me.btnSpeichern.Name = "btnSpeichern"
        Me.btnSpeichern.Size = New System.Drawing.Size(107, 27)
        Me.btnSpeichern.TabIndex = 4
        Me.btnSpeichern.Text = "Speichern"
        Me.btnSpeichern.UseVisualStyleBackColor = True
        '
        'btnLaden
        '
        Me.btnLaden.Location = New System.Drawing.Point(6, 49)
        Me.btnLaden.Name = "btnLaden"
        Me.btnLaden.Size = New System.Drawing.Size(126, 27)
        Me.btnLaden.TabIndex = 3
        Me.btnLaden.Text = "Laden"
        Me.btnLaden.UseVisualStyleBackColor = True
        '
        'cmbProgramme
        '
        Me.cmbProgramme.FormattingEnabled = True
        Me.cmbProgramme.Location = New System.Drawing.Point(135, 53)
        Me.cmbProgramme.Name = "cmbProgramme"
        Me.cmbProgramme.Size = New System.Drawing.Size(216, 21)
        Me.cmbProgramme.TabIndex = 2
        '
        'btnNeu
        '
        Me.btnNeu.Location = New System.Drawing.Point(6, 16)
        Me.btnNeu.Name = "btnNeu"
        Me.btnNeu.Size = New System.Drawing.Size(126, 27)
        Me.btnNeu.TabIndex = 0
        Me.btnNeu.Text = "Neuer Stromplan"
        Me.btnNeu.UseVisualStyleBackColor = True
        '
        'GroupBox_Stromplan
        '
        Me.GroupBox_Stromplan.Controls.Add(Me.btnLoeschen)
        Me.GroupBox_Stromplan.Controls.Add(Me.lblStatus)
        Me.GroupBox_Stromplan.Controls.Add(Me.btnStart)
        Me.GroupBox_Stromplan.Controls.Add(Me.chkKanal4)
        Me.GroupBox_Stromplan.Controls.Add(Me.btnSpeichern)
        Me.GroupBox_Stromplan.Controls.Add(Me.chkKanal3)
        Me.GroupBox_Stromplan.Controls.Add(Me.chkKanal2)
        Me.GroupBox_Stromplan.Controls.Add(Me.btnNeu)
        Me.GroupBox_Stromplan.Controls.Add(Me.chkKanal1)
        Me.GroupBox_Stromplan.Controls.Add(Me.btnLaden)
        Me.GroupBox_Stromplan.Controls.Add(Me.lblKanaele)
        Me.GroupBox_Stromplan.Controls.Add(Me.cmbProgramme)
        Me.GroupBox_Stromplan.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox_Stromplan.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox_Stromplan.Name = "GroupBox_Stromplan"
        Me.GroupBox_Stromplan.Size = New System.Drawing.Size(354, 455)
        Me.GroupBox_Stromplan.TabIndex = 0
        Me.GroupBox_Stromplan.TabStop = False
        Me.GroupBox_Stromplan.Text = "Stromplan"
        '
        'Groupbox_Datenexport
        '
        Me.Groupbox_Datenexport.Controls.Add(Me.ucExport)
        Me.Groupbox_Datenexport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Groupbox_Datenexport.Location = New System.Drawing.Point(0, 0)
        Me.Groupbox_Datenexport.Name = "Groupbox_Datenexport"
        Me.Groupbox_Datenexport.Size = New System.Drawing.Size(294, 455)
        Me.Groupbox_Datenexport.TabIndex = 1
        Me.Groupbox_Datenexport.TabStop = False
        Me.Groupbox_Datenexport.Text = "Datenerfassung + Export"
        '
        'tpl_TOP
        '
        Me.tpl_TOP.ColumnCount = 5
        Me.tpl_TOP.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 360.0!))
        Me.tpl_TOP.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 300.0!))
        Me.tpl_TOP.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 250.0!))
        Me.tpl_TOP.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tpl_TOP.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.tpl_TOP.Controls.Add(Me.Panel1, 0, 0)
        Me.tpl_TOP.Controls.Add(Me.Panel2, 1, 0)
        Me.tpl_TOP.Controls.Add(Me.Panel3, 2, 0)
        Me.tpl_TOP.Controls.Add(Me.Panel4, 3, 0)
        Me.tpl_TOP.Controls.Add(Me.Panel5, 4, 0)
        Me.tpl_TOP.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tpl_TOP.Location = New System.Drawing.Point(0, 0)
        Me.tpl_TOP.Name = "tpl_TOP"
        Me.tpl_TOP.RowCount = 1
        Me.tpl_TOP.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 461.0!))
        Me.tpl_TOP.Size = New System.Drawing.Size(1216, 230)
        Me.tpl_TOP.TabIndex = 2
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.GroupBox_Stromplan)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(3, 3)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(354, 455)
        Me.Panel1.TabIndex = 2
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.Groupbox_Datenexport)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(363, 3)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(294, 455)
        Me.Panel2.TabIndex = 3
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.ucVerbindung)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(663, 3)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(244, 455)
        Me.Panel3.TabIndex = 4
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.ucZustand)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(913, 3)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(250, 455)
        Me.Panel4.TabIndex = 5
        '
        'Panel5
        '
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(1169, 3)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(44, 455)
        Me.Panel5.TabIndex = 6
        '
        'tbl_all
        '
        Me.tbl_all.ColumnCount = 1
        Me.tbl_all.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tbl_all.Controls.Add(Me.Panel_all_top, 0, 0)
        Me.tbl_all.Controls.Add(Me.Panel_all_bottom, 0, 1)
        Me.tbl_all.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbl_all.Location = New System.Drawing.Point(0, 0)
        Me.tbl_all.Name = "tbl_all"
        Me.tbl_all.RowCount = 2
        Me.tbl_all.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 236.0!))
        Me.tbl_all.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tbl_all.Size = New System.Drawing.Size(1222, 971)
        Me.tbl_all.TabIndex = 3
        '
        'Panel_all_top
        '
        Me.Panel_all_top.Controls.Add(Me.tpl_TOP)
        Me.Panel_all_top.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_all_top.Location = New System.Drawing.Point(3, 3)
        Me.Panel_all_top.Name = "Panel_all_top"
        Me.Panel_all_top.Size = New System.Drawing.Size(1216, 230)
        Me.Panel_all_top.TabIndex = 0
        '
        'Panel_all_bottom
        '
        Me.Panel_all_bottom.Controls.Add(Me.tlp_Bottom)
        Me.Panel_all_bottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel_all_bottom.Location = New System.Drawing.Point(3, 239)
        Me.Panel_all_bottom.Name = "Panel_all_bottom"
        Me.Panel_all_bottom.Size = New System.Drawing.Size(1216, 729)
        Me.Panel_all_bottom.TabIndex = 1
        '
        'ucExport
        '
        Me.ucExport.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucExport.Location = New System.Drawing.Point(3, 16)
        Me.ucExport.Name = "ucExport"
        Me.ucExport.Size = New System.Drawing.Size(288, 436)
        Me.ucExport.TabIndex = 4
        '
        'ucVerbindung
        '
        Me.ucVerbindung.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucVerbindung.FirmwareUpdateText = "KSQ Firmware Update"
        Me.ucVerbindung.Location = New System.Drawing.Point(0, 0)
        Me.ucVerbindung.Name = "ucVerbindung"
        Me.ucVerbindung.Size = New System.Drawing.Size(244, 455)
        Me.ucVerbindung.TabIndex = 1
        '
        'ucZustand
        '
        Me.ucZustand.Dock = System.Windows.Forms.DockStyle.Top
        Me.ucZustand.Location = New System.Drawing.Point(0, 0)
        Me.ucZustand.Name = "ucZustand"
        Me.ucZustand.Size = New System.Drawing.Size(250, 220)
        Me.ucZustand.TabIndex = 0
        '
        'ucDesigner
        '
        Me.ucDesigner.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucDesigner.Location = New System.Drawing.Point(3, 3)
        Me.ucDesigner.MaxStrom = New Decimal(New Integer() {99999, 0, 0, 0})
        Me.ucDesigner.MinStrom = New Decimal(New Integer() {0, 0, 0, 0})
        Me.ucDesigner.Name = "ucDesigner"
        Me.ucDesigner.Size = New System.Drawing.Size(354, 723)
        Me.ucDesigner.StromDezimalstellen = 0
        Me.ucDesigner.TabIndex = 0
        '
        'ucChart
        '
        Me.ucChart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ucChart.Location = New System.Drawing.Point(363, 3)
        Me.ucChart.Name = "ucChart"
        Me.ucChart.Size = New System.Drawing.Size(850, 723)
        Me.ucChart.SpannungAchseMax = 8
        Me.ucChart.StromAchseMax = 3000
        Me.ucChart.TabIndex = 3
        '
        'FenviLor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1222, 971)
        Me.Controls.Add(Me.tbl_all)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(780, 800)
        Me.Name = "FenviLor"
        Me.Text = "FenviLor"
        Me.tlp_Bottom.ResumeLayout(False)
        Me.GroupBox_Stromplan.ResumeLayout(False)
        Me.GroupBox_Stromplan.PerformLayout()
        Me.Groupbox_Datenexport.ResumeLayout(False)
        Me.tpl_TOP.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.tbl_all.ResumeLayout(False)
        Me.Panel_all_top.ResumeLayout(False)
        Me.Panel_all_bottom.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox_Stromplan As GroupBox
    Friend WithEvents Groupbox_Datenexport As GroupBox
    Friend WithEvents tpl_TOP As TableLayoutPanel
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents Panel3 As Panel
    Friend WithEvents Panel4 As Panel
    Friend WithEvents tbl_all As TableLayoutPanel
    Friend WithEvents Panel_all_top As Panel
    Friend WithEvents Panel_all_bottom As Panel
    Friend WithEvents Panel5 As Panel
End Class
