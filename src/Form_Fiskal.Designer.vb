<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_Fiskal
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents TSL_Status As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents TSP1 As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents DGV_DOK_Paragon As System.Windows.Forms.DataGridView
    Friend WithEvents Label_ParOpis As System.Windows.Forms.Label
    Friend WithEvents Label_Paragon As System.Windows.Forms.Label
    Friend WithEvents Label_kolejne As System.Windows.Forms.Label
    Friend WithEvents Button_Anuluj As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents AxThermalLib1 As AxTHERMALLIBLib.AxThermalLib

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TSL_Status = New System.Windows.Forms.ToolStripStatusLabel()
        Me.TSP1 = New System.Windows.Forms.ToolStripProgressBar()
        Me.DGV_DOK_Paragon = New System.Windows.Forms.DataGridView()
        Me.Label_ParOpis = New System.Windows.Forms.Label()
        Me.Label_Paragon = New System.Windows.Forms.Label()
        Me.Label_kolejne = New System.Windows.Forms.Label()
        Me.Button_Anuluj = New System.Windows.Forms.Button()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.AxThermalLib1 = New AxTHERMALLIBLib.AxThermalLib()
        Me.StatusStrip1.SuspendLayout()
        CType(Me.DGV_DOK_Paragon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSL_Status, Me.TSP1})
        Me.StatusStrip1.Name = "StatusStrip1"
        '
        'TSL_Status
        '
        Me.TSL_Status.Name = "TSL_Status"
        Me.TSL_Status.Text = "Gotowy"
        '
        'TSP1
        '
        Me.TSP1.Name = "TSP1"
        Me.TSP1.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        Me.TSP1.Visible = False
        '
        'DGV_DOK_Paragon
        '
        Me.DGV_DOK_Paragon.AllowUserToAddRows = False
        Me.DGV_DOK_Paragon.AllowUserToDeleteRows = False
        Me.DGV_DOK_Paragon.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DGV_DOK_Paragon.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.DGV_DOK_Paragon.Location = New System.Drawing.Point(12, 45)
        Me.DGV_DOK_Paragon.Name = "DGV_DOK_Paragon"
        Me.DGV_DOK_Paragon.ReadOnly = True
        Me.DGV_DOK_Paragon.Size = New System.Drawing.Size(600, 300)
        '
        'Label_ParOpis
        '
        Me.Label_ParOpis.AutoSize = True
        Me.Label_ParOpis.Location = New System.Drawing.Point(12, 60)
        Me.Label_ParOpis.Name = "Label_ParOpis"
        Me.Label_ParOpis.Text = "Fiskalizacja dokumentu numer:"
        Me.Label_ParOpis.Visible = False
        '
        'Label_Paragon
        '
        Me.Label_Paragon.AutoSize = True
        Me.Label_Paragon.Location = New System.Drawing.Point(200, 60)
        Me.Label_Paragon.Name = "Label_Paragon"
        Me.Label_Paragon.Visible = False
        '
        'Label_kolejne
        '
        Me.Label_kolejne.AutoSize = True
        Me.Label_kolejne.Location = New System.Drawing.Point(12, 15)
        Me.Label_kolejne.Name = "Label_kolejne"
        '
        'Button_Anuluj
        '
        Me.Button_Anuluj.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Anuluj.Location = New System.Drawing.Point(492, 10)
        Me.Button_Anuluj.Name = "Button_Anuluj"
        Me.Button_Anuluj.Size = New System.Drawing.Size(120, 27)
        Me.Button_Anuluj.Text = "Anuluj paragon"
        '
        'Timer1
        '
        Me.Timer1.Interval = 30000
        '
        'AxThermalLib1
        '
        Me.AxThermalLib1.Name = "AxThermalLib1"
        Me.AxThermalLib1.Visible = False
        '
        'Form_Fiskal
        '
        Me.ClientSize = New System.Drawing.Size(624, 380)
        Me.Controls.Add(Me.Label_Paragon)
        Me.Controls.Add(Me.Label_ParOpis)
        Me.Controls.Add(Me.DGV_DOK_Paragon)
        Me.Controls.Add(Me.Label_kolejne)
        Me.Controls.Add(Me.Button_Anuluj)
        Me.Controls.Add(Me.AxThermalLib1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Name = "Form_Fiskal"
        Me.Text = "JK Fiskalizator POSNET"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        CType(Me.DGV_DOK_Paragon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
