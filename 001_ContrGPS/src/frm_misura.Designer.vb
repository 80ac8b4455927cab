<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_misura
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_misura))
        Me.BtnForza = New System.Windows.Forms.Button()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.ProgBar = New System.Windows.Forms.ProgressBar()
        Me.LblInfo = New System.Windows.Forms.Label()
        Me.LblPrec = New System.Windows.Forms.Label()
        Me.lbl_fix = New System.Windows.Forms.Label()
        Me.LbPdop = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'BtnForza
        '
        Me.BtnForza.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnForza.Image = CType(resources.GetObject("BtnForza.Image"), System.Drawing.Image)
        Me.BtnForza.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnForza.Location = New System.Drawing.Point(238, 154)
        Me.BtnForza.Name = "BtnForza"
        Me.BtnForza.Size = New System.Drawing.Size(180, 50)
        Me.BtnForza.TabIndex = 0
        Me.BtnForza.Text = "Forza misura"
        Me.BtnForza.UseVisualStyleBackColor = True
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAnnulla.Image = CType(resources.GetObject("BtnAnnulla.Image"), System.Drawing.Image)
        Me.BtnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAnnulla.Location = New System.Drawing.Point(6, 154)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(180, 50)
        Me.BtnAnnulla.TabIndex = 1
        Me.BtnAnnulla.Text = "Annulla misura"
        Me.BtnAnnulla.UseVisualStyleBackColor = True
        '
        'ProgBar
        '
        Me.ProgBar.Location = New System.Drawing.Point(6, 118)
        Me.ProgBar.Name = "ProgBar"
        Me.ProgBar.Size = New System.Drawing.Size(412, 30)
        Me.ProgBar.TabIndex = 2
        '
        'LblInfo
        '
        Me.LblInfo.BackColor = System.Drawing.SystemColors.Info
        Me.LblInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblInfo.Location = New System.Drawing.Point(6, 6)
        Me.LblInfo.Name = "LblInfo"
        Me.LblInfo.Size = New System.Drawing.Size(412, 24)
        Me.LblInfo.TabIndex = 93
        Me.LblInfo.Text = "Misura in corso ..."
        Me.LblInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LblPrec
        '
        Me.LblPrec.AutoSize = True
        Me.LblPrec.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPrec.Location = New System.Drawing.Point(6, 62)
        Me.LblPrec.Name = "LblPrec"
        Me.LblPrec.Size = New System.Drawing.Size(92, 20)
        Me.LblPrec.TabIndex = 94
        Me.LblPrec.Text = "Precisione"
        '
        'lbl_fix
        '
        Me.lbl_fix.AutoSize = True
        Me.lbl_fix.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_fix.Location = New System.Drawing.Point(6, 36)
        Me.lbl_fix.Name = "lbl_fix"
        Me.lbl_fix.Size = New System.Drawing.Size(43, 20)
        Me.lbl_fix.TabIndex = 95
        Me.lbl_fix.Text = "RTK"
        '
        'LbPdop
        '
        Me.LbPdop.AutoSize = True
        Me.LbPdop.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LbPdop.Location = New System.Drawing.Point(6, 88)
        Me.LbPdop.Name = "LbPdop"
        Me.LbPdop.Size = New System.Drawing.Size(46, 20)
        Me.LbPdop.TabIndex = 96
        Me.LbPdop.Text = "DOP"
        '
        'frm_misura
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(424, 210)
        Me.ControlBox = False
        Me.Controls.Add(Me.LbPdop)
        Me.Controls.Add(Me.lbl_fix)
        Me.Controls.Add(Me.LblPrec)
        Me.Controls.Add(Me.LblInfo)
        Me.Controls.Add(Me.ProgBar)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.Controls.Add(Me.BtnForza)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frm_misura"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Misura"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnForza As System.Windows.Forms.Button
    Friend WithEvents BtnAnnulla As System.Windows.Forms.Button
    Friend WithEvents ProgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents LblInfo As System.Windows.Forms.Label
    Friend WithEvents LblPrec As System.Windows.Forms.Label
    Friend WithEvents lbl_fix As System.Windows.Forms.Label
    Friend WithEvents LbPdop As System.Windows.Forms.Label
End Class
