<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Datenexport
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblLauf As System.Windows.Forms.Label
    Friend WithEvents cmbLauf As System.Windows.Forms.ComboBox
    Friend WithEvents btnExport As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Designer
    'It can be modified using the Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblLauf           = New System.Windows.Forms.Label()
        Me.cmbLauf           = New System.Windows.Forms.ComboBox()
        Me.btnExport         = New System.Windows.Forms.Button()
        Me.btnManuelleAufzeichnung = New System.Windows.Forms.Button()
        Me.tb_manuell_aufzeichnung = New System.Windows.Forms.TextBox()
        Me.Label1            = New System.Windows.Forms.Label()
        Me.btnAelteste10Loeschen = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblLauf
        '
        Me.lblLauf.Anchor   = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLauf.AutoSize = True
        Me.lblLauf.Location = New System.Drawing.Point(3, 84)
        Me.lblLauf.Name     = "lblLauf"
        Me.lblLauf.Size     = New System.Drawing.Size(148, 13)
        Me.lblLauf.TabIndex = 0
        Me.lblLauf.Text     = "Datensatz in CSV exportieren:"
        '
        'cmbLauf
        '
        Me.cmbLauf.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbLauf.FormattingEnabled = True
        Me.cmbLauf.Location  = New System.Drawing.Point(3, 100)
        Me.cmbLauf.Name      = "cmbLauf"
        Me.cmbLauf.Size      = New System.Drawing.Size(271, 21)
        Me.cmbLauf.TabIndex  = 1
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(3, 127)
        Me.btnExport.Name     = "btnExport"
        Me.btnExport.Size     = New System.Drawing.Size(271, 27)
        Me.btnExport.TabIndex = 2
        Me.btnExport.Text     = "Datenexport"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'btnManuelleAufzeichnung
        '
        Me.btnManuelleAufzeichnung.Location = New System.Drawing.Point(3, 3)
        Me.btnManuelleAufzeichnung.Name     = "btnManuelleAufzeichnung"
        Me.btnManuelleAufzeichnung.Size     = New System.Drawing.Size(271, 27)
        Me.btnManuelleAufzeichnung.TabIndex = 3
        Me.btnManuelleAufzeichnung.Text     = "Manuelle Aufzeichnung"
        Me.btnManuelleAufzeichnung.UseVisualStyleBackColor = True
        '
        'tb_manuell_aufzeichnung
        '
        Me.tb_manuell_aufzeichnung.Location = New System.Drawing.Point(3, 49)
        Me.tb_manuell_aufzeichnung.Name     = "tb_manuell_aufzeichnung"
        Me.tb_manuell_aufzeichnung.Size     = New System.Drawing.Size(271, 20)
        Me.tb_manuell_aufzeichnung.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.Anchor   = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(3, 33)
        Me.Label1.Name     = "Label1"
        Me.Label1.Size     = New System.Drawing.Size(192, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text     = "Bezeichnung manuelle Datenerfassung"
        '
        'btnAelteste10Loeschen
        '
        Me.btnAelteste10Loeschen.Location = New System.Drawing.Point(3, 160)
        Me.btnAelteste10Loeschen.Name     = "btnAelteste10Loeschen"
        Me.btnAelteste10Loeschen.Size     = New System.Drawing.Size(271, 27)
        Me.btnAelteste10Loeschen.TabIndex = 6
        Me.btnAelteste10Loeschen.Text     = "Älteste 10 Läufe löschen"
        Me.btnAelteste10Loeschen.UseVisualStyleBackColor = True
        '
        'Datenexport
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btnAelteste10Loeschen)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.tb_manuell_aufzeichnung)
        Me.Controls.Add(Me.btnManuelleAufzeichnung)
        Me.Controls.Add(Me.lblLauf)
        Me.Controls.Add(Me.cmbLauf)
        Me.Controls.Add(Me.btnExport)
        Me.Name = "Datenexport"
        Me.Size = New System.Drawing.Size(287, 204)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents btnManuelleAufzeichnung As Button
    Friend WithEvents tb_manuell_aufzeichnung As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents btnAelteste10Loeschen As Button
End Class
