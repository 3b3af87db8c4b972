<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class StromplanChart
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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

    Friend WithEvents lblTitel As Label
    Friend WithEvents chart As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents tlpAchsen As TableLayoutPanel
    Friend WithEvents lblStromMax As Label
    Friend WithEvents trkStromMax As TrackBar
    Friend WithEvents lblSpannungMax As Label
    Friend WithEvents trkSpannungMax As TrackBar

    'HINWEIS: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.lblTitel = New System.Windows.Forms.Label()
        Me.chart = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.tlpAchsen = New System.Windows.Forms.TableLayoutPanel()
        Me.lblStromMax = New System.Windows.Forms.Label()
        Me.trkStromMax = New System.Windows.Forms.TrackBar()
        Me.lblSpannungMax = New System.Windows.Forms.Label()
        Me.trkSpannungMax = New System.Windows.Forms.TrackBar()
        CType(Me.chart, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpAchsen.SuspendLayout()
        CType(Me.trkStromMax, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkSpannungMax, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblTitel
        '
        Me.lblTitel.AutoSize = True
        Me.lblTitel.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitel.Location = New System.Drawing.Point(0, 0)
        Me.lblTitel.Name = "lblTitel"
        Me.lblTitel.Padding = New System.Windows.Forms.Padding(0, 4, 0, 4)
        Me.lblTitel.Size = New System.Drawing.Size(219, 21)
        Me.lblTitel.TabIndex = 0
        Me.lblTitel.Text = "Stromplan (Soll) & Messung (Strom/Spannung)"
        '
        'chart
        '
        Me.chart.BorderlineColor = System.Drawing.Color.LightGray
        Me.chart.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.chart.Location = New System.Drawing.Point(0, 21)
        Me.chart.Name = "chart"
        Me.chart.Size = New System.Drawing.Size(420, 179)
        Me.chart.TabIndex = 1
        '
        'tlpAchsen
        '
        Me.tlpAchsen.ColumnCount = 2
        Me.tlpAchsen.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.tlpAchsen.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpAchsen.Controls.Add(Me.lblStromMax, 0, 0)
        Me.tlpAchsen.Controls.Add(Me.trkStromMax, 1, 0)
        Me.tlpAchsen.Controls.Add(Me.lblSpannungMax, 0, 1)
        Me.tlpAchsen.Controls.Add(Me.trkSpannungMax, 1, 1)
        Me.tlpAchsen.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tlpAchsen.Location = New System.Drawing.Point(0, 200)
        Me.tlpAchsen.Name = "tlpAchsen"
        Me.tlpAchsen.RowCount = 2
        Me.tlpAchsen.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpAchsen.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpAchsen.Size = New System.Drawing.Size(420, 60)
        Me.tlpAchsen.TabIndex = 2
        '
        'lblStromMax
        '
        Me.lblStromMax.AutoSize = True
        Me.lblStromMax.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblStromMax.Location = New System.Drawing.Point(3, 0)
        Me.lblStromMax.Name = "lblStromMax"
        Me.lblStromMax.Size = New System.Drawing.Size(144, 30)
        Me.lblStromMax.TabIndex = 0
        Me.lblStromMax.Text = "Strom-Achse max: 3000 mA"
        Me.lblStromMax.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'trkStromMax
        '
        Me.trkStromMax.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trkStromMax.LargeChange = 1000
        Me.trkStromMax.Location = New System.Drawing.Point(153, 3)
        Me.trkStromMax.Maximum = 50100
        Me.trkStromMax.Minimum = 1000
        Me.trkStromMax.Name = "trkStromMax"
        Me.trkStromMax.Size = New System.Drawing.Size(264, 24)
        Me.trkStromMax.SmallChange = 1000
        Me.trkStromMax.TabIndex = 1
        Me.trkStromMax.TickFrequency = 5000
        Me.trkStromMax.Value = 3000
        '
        'lblSpannungMax
        '
        Me.lblSpannungMax.AutoSize = True
        Me.lblSpannungMax.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblSpannungMax.Location = New System.Drawing.Point(3, 30)
        Me.lblSpannungMax.Name = "lblSpannungMax"
        Me.lblSpannungMax.Size = New System.Drawing.Size(144, 30)
        Me.lblSpannungMax.TabIndex = 2
        Me.lblSpannungMax.Text = "Spannungs-Achse max: 8 V"
        Me.lblSpannungMax.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'trkSpannungMax
        '
        Me.trkSpannungMax.Dock = System.Windows.Forms.DockStyle.Fill
        Me.trkSpannungMax.LargeChange = 1
        Me.trkSpannungMax.Location = New System.Drawing.Point(153, 33)
        Me.trkSpannungMax.Maximum = 11
        Me.trkSpannungMax.Minimum = 2
        Me.trkSpannungMax.Name = "trkSpannungMax"
        Me.trkSpannungMax.Size = New System.Drawing.Size(264, 24)
        Me.trkSpannungMax.TabIndex = 3
        Me.trkSpannungMax.Value = 8
        '
        'StromplanChart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.chart)
        Me.Controls.Add(Me.tlpAchsen)
        Me.Controls.Add(Me.lblTitel)
        Me.Name = "StromplanChart"
        Me.Size = New System.Drawing.Size(420, 260)
        CType(Me.chart, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpAchsen.ResumeLayout(False)
        Me.tlpAchsen.PerformLayout()
        CType(Me.trkStromMax, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkSpannungMax, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
