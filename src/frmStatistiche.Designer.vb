<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStatistiche
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnEstrai = New System.Windows.Forms.Button
        Me.cmbAnno = New System.Windows.Forms.ComboBox
        Me.txtStat = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnStampa = New System.Windows.Forms.Button
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbPiatta = New System.Windows.Forms.ComboBox
        Me.chkEntrate = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'btnEstrai
        '
        Me.btnEstrai.Location = New System.Drawing.Point(106, 293)
        Me.btnEstrai.Name = "btnEstrai"
        Me.btnEstrai.Size = New System.Drawing.Size(75, 23)
        Me.btnEstrai.TabIndex = 0
        Me.btnEstrai.Text = "ESTRAI"
        Me.btnEstrai.UseVisualStyleBackColor = True
        '
        'cmbAnno
        '
        Me.cmbAnno.FormattingEnabled = True
        Me.cmbAnno.Location = New System.Drawing.Point(190, 29)
        Me.cmbAnno.Name = "cmbAnno"
        Me.cmbAnno.Size = New System.Drawing.Size(63, 21)
        Me.cmbAnno.TabIndex = 1
        '
        'txtStat
        '
        Me.txtStat.Location = New System.Drawing.Point(26, 56)
        Me.txtStat.Multiline = True
        Me.txtStat.Name = "txtStat"
        Me.txtStat.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtStat.Size = New System.Drawing.Size(227, 221)
        Me.txtStat.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(190, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(38, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "ANNO"
        '
        'btnStampa
        '
        Me.btnStampa.Location = New System.Drawing.Point(187, 293)
        Me.btnStampa.Name = "btnStampa"
        Me.btnStampa.Size = New System.Drawing.Size(66, 23)
        Me.btnStampa.TabIndex = 7
        Me.btnStampa.Text = "STAMPA"
        Me.btnStampa.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(23, 13)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(83, 13)
        Me.Label2.TabIndex = 9
        Me.Label2.Text = "PIATTAFORMA"
        '
        'cmbPiatta
        '
        Me.cmbPiatta.FormattingEnabled = True
        Me.cmbPiatta.Location = New System.Drawing.Point(26, 29)
        Me.cmbPiatta.Name = "cmbPiatta"
        Me.cmbPiatta.Size = New System.Drawing.Size(121, 21)
        Me.cmbPiatta.TabIndex = 8
        '
        'chkEntrate
        '
        Me.chkEntrate.AutoSize = True
        Me.chkEntrate.Location = New System.Drawing.Point(26, 298)
        Me.chkEntrate.Name = "chkEntrate"
        Me.chkEntrate.Size = New System.Drawing.Size(60, 17)
        Me.chkEntrate.TabIndex = 10
        Me.chkEntrate.Text = "Entrate"
        Me.chkEntrate.UseVisualStyleBackColor = True
        '
        'frmStatistiche
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(282, 342)
        Me.Controls.Add(Me.chkEntrate)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cmbPiatta)
        Me.Controls.Add(Me.btnStampa)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtStat)
        Me.Controls.Add(Me.cmbAnno)
        Me.Controls.Add(Me.btnEstrai)
        Me.Name = "frmStatistiche"
        Me.Text = "Statistiche"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnEstrai As System.Windows.Forms.Button
    Friend WithEvents cmbAnno As System.Windows.Forms.ComboBox
    Friend WithEvents txtStat As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnStampa As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbPiatta As System.Windows.Forms.ComboBox
    Friend WithEvents chkEntrate As System.Windows.Forms.CheckBox

End Class
