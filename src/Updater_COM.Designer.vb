<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Updater_COM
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.B_Update_Starten = New System.Windows.Forms.Button()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.Label_Update = New System.Windows.Forms.Label()
        Me.GroupBox_Update = New System.Windows.Forms.GroupBox()
        Me.TextBox_Message = New System.Windows.Forms.RichTextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CB_Com_Ports = New System.Windows.Forms.ComboBox()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.GroupBox_Update.SuspendLayout()
        Me.SuspendLayout()
        '
        'B_Update_Starten
        '
        Me.B_Update_Starten.Location = New System.Drawing.Point(90, 44)
        Me.B_Update_Starten.Name = "B_Update_Starten"
        Me.B_Update_Starten.Size = New System.Drawing.Size(411, 23)
        Me.B_Update_Starten.TabIndex = 0
        Me.B_Update_Starten.Text = "Starten"
        Me.B_Update_Starten.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(9, 298)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(492, 23)
        Me.ProgressBar1.TabIndex = 1
        Me.ProgressBar1.Visible = False
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'Label_Update
        '
        Me.Label_Update.AutoSize = True
        Me.Label_Update.Location = New System.Drawing.Point(6, 70)
        Me.Label_Update.Name = "Label_Update"
        Me.Label_Update.Size = New System.Drawing.Size(37, 13)
        Me.Label_Update.TabIndex = 3
        Me.Label_Update.Text = "Status"
        '
        'GroupBox_Update
        '
        Me.GroupBox_Update.Controls.Add(Me.TextBox_Message)
        Me.GroupBox_Update.Controls.Add(Me.Label2)
        Me.GroupBox_Update.Controls.Add(Me.Label1)
        Me.GroupBox_Update.Controls.Add(Me.CB_Com_Ports)
        Me.GroupBox_Update.Controls.Add(Me.ProgressBar1)
        Me.GroupBox_Update.Controls.Add(Me.Label_Update)
        Me.GroupBox_Update.Controls.Add(Me.B_Update_Starten)
        Me.GroupBox_Update.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox_Update.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox_Update.Name = "GroupBox_Update"
        Me.GroupBox_Update.Size = New System.Drawing.Size(507, 327)
        Me.GroupBox_Update.TabIndex = 4
        Me.GroupBox_Update.TabStop = False
        Me.GroupBox_Update.Text = "Start Firmware Update"
        '
        'TextBox_Message
        '
        Me.TextBox_Message.Location = New System.Drawing.Point(9, 87)
        Me.TextBox_Message.Name = "TextBox_Message"
        Me.TextBox_Message.Size = New System.Drawing.Size(492, 205)
        Me.TextBox_Message.TabIndex = 7
        Me.TextBox_Message.Text = ""
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(87, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Firmware Update"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 30)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "COM - Port"
        '
        'CB_Com_Ports
        '
        Me.CB_Com_Ports.FormattingEnabled = True
        Me.CB_Com_Ports.Location = New System.Drawing.Point(9, 46)
        Me.CB_Com_Ports.Name = "CB_Com_Ports"
        Me.CB_Com_Ports.Size = New System.Drawing.Size(75, 21)
        Me.CB_Com_Ports.TabIndex = 4
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(61, 4)
        '
        'Updater_COM
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GroupBox_Update)
        Me.Name = "Updater_COM"
        Me.Size = New System.Drawing.Size(507, 327)
        Me.GroupBox_Update.ResumeLayout(False)
        Me.GroupBox_Update.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents B_Update_Starten As Button
    Friend WithEvents ProgressBar1 As ProgressBar
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents Label_Update As Label
    Public WithEvents GroupBox_Update As GroupBox
    Friend WithEvents CB_Com_Ports As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents TextBox_Message As RichTextBox
    Friend WithEvents ContextMenuStrip1 As ContextMenuStrip
End Class
