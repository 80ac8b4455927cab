Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_info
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_info))
        Me.lbl_istruz = New System.Windows.Forms.Label()
        Me.lbl_oggetto = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lbl_lib = New System.Windows.Forms.Label()
        Me.lbl_prop = New System.Windows.Forms.Label()
        Me.lbl_rel = New System.Windows.Forms.Label()
        Me.lbl_cens = New System.Windows.Forms.Label()
        Me.lbl_lib_stato = New System.Windows.Forms.Label()
        Me.lbl_prop_stato = New System.Windows.Forms.Label()
        Me.lbl_rel_stato = New System.Windows.Forms.Label()
        Me.lbl_cens_stato = New System.Windows.Forms.Label()
        Me.lbl_emp = New System.Windows.Forms.Label()
        Me.lbl_emp_stato = New System.Windows.Forms.Label()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.lbl_info_lib = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lbl_istruz
        '
        Me.lbl_istruz.AutoSize = True
        Me.lbl_istruz.BackColor = System.Drawing.Color.Transparent
        Me.lbl_istruz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_istruz.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbl_istruz.Location = New System.Drawing.Point(60, 12)
        Me.lbl_istruz.Name = "lbl_istruz"
        Me.lbl_istruz.Size = New System.Drawing.Size(390, 15)
        Me.lbl_istruz.TabIndex = 65
        Me.lbl_istruz.Text = "Informazioni sullo stato del tipo di aggiornamento Catastale"
        '
        'lbl_oggetto
        '
        Me.lbl_oggetto.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lbl_oggetto.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.lbl_oggetto.Location = New System.Drawing.Point(6, 65)
        Me.lbl_oggetto.Name = "lbl_oggetto"
        Me.lbl_oggetto.Size = New System.Drawing.Size(200, 15)
        Me.lbl_oggetto.TabIndex = 66
        Me.lbl_oggetto.Text = "OGGETTO"
        Me.lbl_oggetto.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label1.Location = New System.Drawing.Point(230, 65)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(250, 15)
        Me.Label1.TabIndex = 67
        Me.Label1.Text = "STATO"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_lib
        '
        Me.lbl_lib.AutoSize = True
        Me.lbl_lib.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_lib.Location = New System.Drawing.Point(12, 100)
        Me.lbl_lib.Name = "lbl_lib"
        Me.lbl_lib.Size = New System.Drawing.Size(129, 13)
        Me.lbl_lib.TabIndex = 68
        Me.lbl_lib.Text = "- Libretto delle misure"
        '
        'lbl_prop
        '
        Me.lbl_prop.AutoSize = True
        Me.lbl_prop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_prop.Location = New System.Drawing.Point(12, 170)
        Me.lbl_prop.Name = "lbl_prop"
        Me.lbl_prop.Size = New System.Drawing.Size(166, 13)
        Me.lbl_prop.TabIndex = 69
        Me.lbl_prop.Text = "- Proposta di aggiornamento"
        '
        'lbl_rel
        '
        Me.lbl_rel.AutoSize = True
        Me.lbl_rel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_rel.Location = New System.Drawing.Point(12, 205)
        Me.lbl_rel.Name = "lbl_rel"
        Me.lbl_rel.Size = New System.Drawing.Size(117, 13)
        Me.lbl_rel.TabIndex = 70
        Me.lbl_rel.Text = "- Relazione tecnica"
        '
        'lbl_cens
        '
        Me.lbl_cens.AutoSize = True
        Me.lbl_cens.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_cens.Location = New System.Drawing.Point(12, 240)
        Me.lbl_cens.Name = "lbl_cens"
        Me.lbl_cens.Size = New System.Drawing.Size(118, 13)
        Me.lbl_cens.TabIndex = 71
        Me.lbl_cens.Text = "- Modello censuario"
        '
        'lbl_lib_stato
        '
        Me.lbl_lib_stato.BackColor = System.Drawing.Color.Lime
        Me.lbl_lib_stato.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_lib_stato.Location = New System.Drawing.Point(230, 100)
        Me.lbl_lib_stato.Name = "lbl_lib_stato"
        Me.lbl_lib_stato.Size = New System.Drawing.Size(250, 15)
        Me.lbl_lib_stato.TabIndex = 72
        Me.lbl_lib_stato.Text = "Elaborato"
        Me.lbl_lib_stato.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_prop_stato
        '
        Me.lbl_prop_stato.BackColor = System.Drawing.Color.Yellow
        Me.lbl_prop_stato.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_prop_stato.Location = New System.Drawing.Point(230, 169)
        Me.lbl_prop_stato.Name = "lbl_prop_stato"
        Me.lbl_prop_stato.Size = New System.Drawing.Size(250, 15)
        Me.lbl_prop_stato.TabIndex = 73
        Me.lbl_prop_stato.Text = "Elaborata e NON Confermata"
        Me.lbl_prop_stato.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_rel_stato
        '
        Me.lbl_rel_stato.BackColor = System.Drawing.Color.Red
        Me.lbl_rel_stato.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_rel_stato.Location = New System.Drawing.Point(230, 204)
        Me.lbl_rel_stato.Name = "lbl_rel_stato"
        Me.lbl_rel_stato.Size = New System.Drawing.Size(250, 15)
        Me.lbl_rel_stato.TabIndex = 74
        Me.lbl_rel_stato.Text = "NON inserita"
        Me.lbl_rel_stato.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_cens_stato
        '
        Me.lbl_cens_stato.BackColor = System.Drawing.Color.Lime
        Me.lbl_cens_stato.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_cens_stato.Location = New System.Drawing.Point(230, 239)
        Me.lbl_cens_stato.Name = "lbl_cens_stato"
        Me.lbl_cens_stato.Size = New System.Drawing.Size(250, 15)
        Me.lbl_cens_stato.TabIndex = 75
        Me.lbl_cens_stato.Text = "Inserito"
        Me.lbl_cens_stato.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lbl_emp
        '
        Me.lbl_emp.AutoSize = True
        Me.lbl_emp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_emp.Location = New System.Drawing.Point(12, 135)
        Me.lbl_emp.Name = "lbl_emp"
        Me.lbl_emp.Size = New System.Drawing.Size(114, 13)
        Me.lbl_emp.TabIndex = 76
        Me.lbl_emp.Text = "- Estratto di mappa"
        '
        'lbl_emp_stato
        '
        Me.lbl_emp_stato.BackColor = System.Drawing.Color.Lime
        Me.lbl_emp_stato.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_emp_stato.Location = New System.Drawing.Point(230, 133)
        Me.lbl_emp_stato.Name = "lbl_emp_stato"
        Me.lbl_emp_stato.Size = New System.Drawing.Size(250, 15)
        Me.lbl_emp_stato.TabIndex = 77
        Me.lbl_emp_stato.Text = "Inserito"
        Me.lbl_emp_stato.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'btnClose
        '
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(360, 275)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(120, 41)
        Me.btnClose.TabIndex = 64
        Me.btnClose.Text = "C&hiudi"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lbl_info_lib
        '
        Me.lbl_info_lib.AutoSize = True
        Me.lbl_info_lib.BackColor = System.Drawing.Color.Transparent
        Me.lbl_info_lib.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_info_lib.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbl_info_lib.Location = New System.Drawing.Point(60, 33)
        Me.lbl_info_lib.Name = "lbl_info_lib"
        Me.lbl_info_lib.Size = New System.Drawing.Size(115, 15)
        Me.lbl_info_lib.TabIndex = 78
        Me.lbl_info_lib.Text = "Informazioni libretto"
        '
        'frm_info
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(487, 319)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbl_info_lib)
        Me.Controls.Add(Me.lbl_emp_stato)
        Me.Controls.Add(Me.lbl_emp)
        Me.Controls.Add(Me.lbl_cens_stato)
        Me.Controls.Add(Me.lbl_rel_stato)
        Me.Controls.Add(Me.lbl_prop_stato)
        Me.Controls.Add(Me.lbl_lib_stato)
        Me.Controls.Add(Me.lbl_cens)
        Me.Controls.Add(Me.lbl_rel)
        Me.Controls.Add(Me.lbl_prop)
        Me.Controls.Add(Me.lbl_lib)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lbl_oggetto)
        Me.Controls.Add(Me.lbl_istruz)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frm_info"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Informazioni libretto Pregeo"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbl_istruz As Label
    Friend WithEvents btnClose As Button
    Friend WithEvents lbl_oggetto As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents lbl_lib As Label
    Friend WithEvents lbl_prop As Label
    Friend WithEvents lbl_rel As Label
    Friend WithEvents lbl_cens As Label
    Friend WithEvents lbl_lib_stato As Label
    Friend WithEvents lbl_prop_stato As Label
    Friend WithEvents lbl_rel_stato As Label
    Friend WithEvents lbl_cens_stato As Label
    Friend WithEvents lbl_emp As Label
    Friend WithEvents lbl_emp_stato As Label
    Friend WithEvents lbl_info_lib As Label
End Class
