<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Designer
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
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.tlpMain = New System.Windows.Forms.TableLayoutPanel()
        Me.dgv = New System.Windows.Forms.DataGridView()
        Me.colNr = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStrom = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDauer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pnlUnten = New System.Windows.Forms.Panel()
        Me.btnAlleLoeschen = New System.Windows.Forms.Button()
        Me.btnZeileLoeschen = New System.Windows.Forms.Button()
        Me.lblGesamt = New System.Windows.Forms.Label()
        Me.lblSchritte = New System.Windows.Forms.Label()
        Me.tlpMain.SuspendLayout()
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlUnten.SuspendLayout()
        Me.SuspendLayout()
        '
        'tlpMain
        '
        Me.tlpMain.ColumnCount = 1
        Me.tlpMain.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.Controls.Add(Me.dgv, 0, 0)
        Me.tlpMain.Controls.Add(Me.pnlUnten, 0, 1)
        Me.tlpMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tlpMain.Location = New System.Drawing.Point(0, 0)
        Me.tlpMain.Name = "tlpMain"
        Me.tlpMain.Padding = New System.Windows.Forms.Padding(8)
        Me.tlpMain.RowCount = 2
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpMain.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 92.0!))
        Me.tlpMain.Size = New System.Drawing.Size(360, 400)
        Me.tlpMain.TabIndex = 0
        '
        'dgv
        '
        Me.dgv.AllowUserToAddRows = False
        Me.dgv.AllowUserToDeleteRows = False
        Me.dgv.AllowUserToResizeRows = False
        Me.dgv.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgv.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colNr, Me.colStrom, Me.colDauer})
        Me.dgv.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgv.Location = New System.Drawing.Point(11, 11)
        Me.dgv.MultiSelect = False
        Me.dgv.Name = "dgv"
        Me.dgv.RowHeadersVisible = False
        Me.dgv.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgv.Size = New System.Drawing.Size(338, 286)
        Me.dgv.TabIndex = 0
        '
        'colNr
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        Me.colNr.DefaultCellStyle = DataGridViewCellStyle1
        Me.colNr.FillWeight = 14.0!
        Me.colNr.HeaderText = "#"
        Me.colNr.Name = "colNr"
        Me.colNr.ReadOnly = True
        '
        'colStrom
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.colStrom.DefaultCellStyle = DataGridViewCellStyle2
        Me.colStrom.FillWeight = 43.0!
        Me.colStrom.HeaderText = "Strom [mA]"
        Me.colStrom.Name = "colStrom"
        '
        'colDauer
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Me.colDauer.DefaultCellStyle = DataGridViewCellStyle3
        Me.colDauer.FillWeight = 43.0!
        Me.colDauer.HeaderText = "Dauer [hh:mm:ss]"
        Me.colDauer.Name = "colDauer"
        '
        'pnlUnten
        '
        Me.pnlUnten.Controls.Add(Me.btnAlleLoeschen)
        Me.pnlUnten.Controls.Add(Me.btnZeileLoeschen)
        Me.pnlUnten.Controls.Add(Me.lblGesamt)
        Me.pnlUnten.Controls.Add(Me.lblSchritte)
        Me.pnlUnten.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pnlUnten.Location = New System.Drawing.Point(11, 303)
        Me.pnlUnten.Name = "pnlUnten"
        Me.pnlUnten.Size = New System.Drawing.Size(338, 86)
        Me.pnlUnten.TabIndex = 1
        '
        'btnAlleLoeschen
        '
        Me.btnAlleLoeschen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAlleLoeschen.Location = New System.Drawing.Point(201, 10)
        Me.btnAlleLoeschen.Name = "btnAlleLoeschen"
        Me.btnAlleLoeschen.Size = New System.Drawing.Size(130, 28)
        Me.btnAlleLoeschen.TabIndex = 3
        Me.btnAlleLoeschen.Text = "Alle leeren"
        Me.btnAlleLoeschen.UseVisualStyleBackColor = True
        '
        'btnZeileLoeschen
        '
        Me.btnZeileLoeschen.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnZeileLoeschen.Location = New System.Drawing.Point(201, 44)
        Me.btnZeileLoeschen.Name = "btnZeileLoeschen"
        Me.btnZeileLoeschen.Size = New System.Drawing.Size(130, 28)
        Me.btnZeileLoeschen.TabIndex = 2
        Me.btnZeileLoeschen.Text = "Zeile leeren"
        Me.btnZeileLoeschen.UseVisualStyleBackColor = True
        '
        'lblGesamt
        '
        Me.lblGesamt.AutoSize = True
        Me.lblGesamt.Location = New System.Drawing.Point(3, 40)
        Me.lblGesamt.Name = "lblGesamt"
        Me.lblGesamt.Size = New System.Drawing.Size(124, 13)
        Me.lblGesamt.TabIndex = 1
        Me.lblGesamt.Text = "Gesamtlaufzeit: 00:00:00"
        '
        'lblSchritte
        '
        Me.lblSchritte.AutoSize = True
        Me.lblSchritte.Location = New System.Drawing.Point(3, 12)
        Me.lblSchritte.Name = "lblSchritte"
        Me.lblSchritte.Size = New System.Drawing.Size(78, 13)
        Me.lblSchritte.TabIndex = 0
        Me.lblSchritte.Text = "Schritte: 0 / 10"
        '
        'Designer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlpMain)
        Me.Name = "Designer"
        Me.Size = New System.Drawing.Size(360, 400)
        Me.tlpMain.ResumeLayout(False)
        CType(Me.dgv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlUnten.ResumeLayout(False)
        Me.pnlUnten.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tlpMain As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents dgv As System.Windows.Forms.DataGridView
    Friend WithEvents colNr As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStrom As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDauer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pnlUnten As System.Windows.Forms.Panel
    Friend WithEvents lblSchritte As System.Windows.Forms.Label
    Friend WithEvents lblGesamt As System.Windows.Forms.Label
    Friend WithEvents btnZeileLoeschen As System.Windows.Forms.Button
    Friend WithEvents btnAlleLoeschen As System.Windows.Forms.Button
End Class
