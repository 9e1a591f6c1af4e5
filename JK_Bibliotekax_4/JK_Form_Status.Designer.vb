<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JK_Form_Status
    Inherits System.Windows.Forms.Form

    Friend WithEvents TB_Opis As System.Windows.Forms.TextBox
    Friend WithEvents Button_OK As System.Windows.Forms.Button

    Private Sub InitializeComponent()
        Me.TB_Opis = New System.Windows.Forms.TextBox()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TB_Opis
        '
        Me.TB_Opis.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TB_Opis.Location = New System.Drawing.Point(12, 12)
        Me.TB_Opis.Multiline = True
        Me.TB_Opis.Name = "TB_Opis"
        Me.TB_Opis.ReadOnly = True
        Me.TB_Opis.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TB_Opis.Size = New System.Drawing.Size(460, 200)
        Me.TB_Opis.TabStop = False
        '
        'Button_OK
        '
        Me.Button_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_OK.Location = New System.Drawing.Point(397, 222)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(75, 27)
        Me.Button_OK.Text = "OK"
        '
        'JK_Form_Status
        '
        Me.AcceptButton = Me.Button_OK
        Me.ClientSize = New System.Drawing.Size(484, 261)
        Me.Controls.Add(Me.TB_Opis)
        Me.Controls.Add(Me.Button_OK)
        Me.Name = "JK_Form_Status"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Status"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
