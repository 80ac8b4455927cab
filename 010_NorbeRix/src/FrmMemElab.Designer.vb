Imports System.ComponentModel

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMemElab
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMemElab))
        Me.TxtNote = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtTitolo = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.btn_annulla = New System.Windows.Forms.Button()
        Me.btn_sel = New System.Windows.Forms.Button()
        Me.lbl_istruz = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.BtnModif = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TxtNote
        '
        Me.TxtNote.Location = New System.Drawing.Point(117, 91)
        Me.TxtNote.Multiline = True
        Me.TxtNote.Name = "TxtNote"
        Me.TxtNote.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtNote.Size = New System.Drawing.Size(400, 80)
        Me.TxtNote.TabIndex = 79
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 91)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(107, 13)
        Me.Label2.TabIndex = 78
        Me.Label2.Text = "Note supplementari ="
        '
        'TxtTitolo
        '
        Me.TxtTitolo.Location = New System.Drawing.Point(117, 65)
        Me.TxtTitolo.MaxLength = 40
        Me.TxtTitolo.Name = "TxtTitolo"
        Me.TxtTitolo.Size = New System.Drawing.Size(200, 20)
        Me.TxtTitolo.TabIndex = 77
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 68)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(105, 13)
        Me.Label1.TabIndex = 76
        Me.Label1.Text = "Titolo elaborazione ="
        '
        'btn_annulla
        '
        Me.btn_annulla.Image = CType(resources.GetObject("btn_annulla.Image"), System.Drawing.Image)
        Me.btn_annulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_annulla.Location = New System.Drawing.Point(267, 184)
        Me.btn_annulla.Name = "btn_annulla"
        Me.btn_annulla.Size = New System.Drawing.Size(120, 40)
        Me.btn_annulla.TabIndex = 75
        Me.btn_annulla.Text = "A&nnulla"
        Me.btn_annulla.UseVisualStyleBackColor = True
        '
        'btn_sel
        '
        Me.btn_sel.Image = CType(resources.GetObject("btn_sel.Image"), System.Drawing.Image)
        Me.btn_sel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_sel.Location = New System.Drawing.Point(397, 184)
        Me.btn_sel.Name = "btn_sel"
        Me.btn_sel.Size = New System.Drawing.Size(120, 40)
        Me.btn_sel.TabIndex = 74
        Me.btn_sel.Text = "&Archivia"
        Me.btn_sel.UseVisualStyleBackColor = True
        '
        'lbl_istruz
        '
        Me.lbl_istruz.AutoSize = True
        Me.lbl_istruz.BackColor = System.Drawing.Color.Transparent
        Me.lbl_istruz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_istruz.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbl_istruz.Location = New System.Drawing.Point(65, 10)
        Me.lbl_istruz.Name = "lbl_istruz"
        Me.lbl_istruz.Size = New System.Drawing.Size(621, 15)
        Me.lbl_istruz.TabIndex = 73
        Me.lbl_istruz.Text = "Inserire titolo ed eventuali annotazioni relative al calcolo.¤Premere 'Annulla' pe" & _
    "r non archiviare."
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(323, 68)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(94, 13)
        Me.Label3.TabIndex = 80
        Me.Label3.Text = "( max 40 caratteri )"
        '
        'BtnModif
        '
        Me.BtnModif.Image = CType(resources.GetObject("BtnModif.Image"), System.Drawing.Image)
        Me.BtnModif.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnModif.Location = New System.Drawing.Point(397, 184)
        Me.BtnModif.Name = "BtnModif"
        Me.BtnModif.Size = New System.Drawing.Size(120, 40)
        Me.BtnModif.TabIndex = 81
        Me.BtnModif.Text = "&Modifica"
        Me.BtnModif.UseVisualStyleBackColor = True
        '
        'FrmMemElab
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(522, 228)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnModif)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtNote)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtTitolo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btn_annulla)
        Me.Controls.Add(Me.btn_sel)
        Me.Controls.Add(Me.lbl_istruz)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmMemElab"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Archivia elaborazione"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtNote As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtTitolo As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents btn_annulla As Button
    Friend WithEvents btn_sel As Button
    Friend WithEvents lbl_istruz As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents BtnModif As Button
End Class
