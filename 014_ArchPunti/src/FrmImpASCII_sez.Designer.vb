<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmImpASCII_sez
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmImpASCII_sez))
        Me.btnAnnulla = New System.Windows.Forms.Button()
        Me.lbl_istruz = New System.Windows.Forms.Label()
        Me.btnIndietro = New System.Windows.Forms.Button()
        Me.btnAvanti = New System.Windows.Forms.Button()
        Me.Box0 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.btnEditFile = New System.Windows.Forms.Button()
        Me.btnSelFile = New System.Windows.Forms.Button()
        Me.txt_file = New System.Windows.Forms.TextBox()
        Me.Box1 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txt_riga = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txt_sep = New System.Windows.Forms.TextBox()
        Me.op_sep9 = New System.Windows.Forms.RadioButton()
        Me.op_sep8 = New System.Windows.Forms.RadioButton()
        Me.op_sep7 = New System.Windows.Forms.RadioButton()
        Me.op_sep6 = New System.Windows.Forms.RadioButton()
        Me.op_sep5 = New System.Windows.Forms.RadioButton()
        Me.op_sep4 = New System.Windows.Forms.RadioButton()
        Me.op_sep3 = New System.Windows.Forms.RadioButton()
        Me.op_sep2 = New System.Windows.Forms.RadioButton()
        Me.op_sep1 = New System.Windows.Forms.RadioButton()
        Me.ListElim = New System.Windows.Forms.CheckedListBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Box2 = New System.Windows.Forms.GroupBox()
        Me.ListDati = New System.Windows.Forms.ListView()
        Me.Box3 = New System.Windows.Forms.GroupBox()
        Me.ListDefi = New System.Windows.Forms.ListView()
        Me.ContextMenuPunti = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.NomePuntoToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CoordinataXToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.CoordinataYToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DescrizToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.CancellaToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Box0.SuspendLayout()
        Me.Box1.SuspendLayout()
        Me.Box2.SuspendLayout()
        Me.Box3.SuspendLayout()
        Me.ContextMenuPunti.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnAnnulla
        '
        Me.btnAnnulla.Image = CType(resources.GetObject("btnAnnulla.Image"), System.Drawing.Image)
        Me.btnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAnnulla.Location = New System.Drawing.Point(544, 435)
        Me.btnAnnulla.Name = "btnAnnulla"
        Me.btnAnnulla.Size = New System.Drawing.Size(150, 40)
        Me.btnAnnulla.TabIndex = 11
        Me.btnAnnulla.Text = "A&nnulla"
        Me.btnAnnulla.UseVisualStyleBackColor = True
        '
        'lbl_istruz
        '
        Me.lbl_istruz.BackColor = System.Drawing.Color.Transparent
        Me.lbl_istruz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_istruz.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbl_istruz.Location = New System.Drawing.Point(65, 17)
        Me.lbl_istruz.Name = "lbl_istruz"
        Me.lbl_istruz.Size = New System.Drawing.Size(629, 15)
        Me.lbl_istruz.TabIndex = 10
        Me.lbl_istruz.Text = "Seleziona il file da importare, verifica il contenuto e premi il tasto 'Avanti'"
        '
        'btnIndietro
        '
        Me.btnIndietro.Enabled = False
        Me.btnIndietro.Image = CType(resources.GetObject("btnIndietro.Image"), System.Drawing.Image)
        Me.btnIndietro.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnIndietro.Location = New System.Drawing.Point(232, 435)
        Me.btnIndietro.Name = "btnIndietro"
        Me.btnIndietro.Size = New System.Drawing.Size(150, 40)
        Me.btnIndietro.TabIndex = 8
        Me.btnIndietro.Text = "&Indietro"
        Me.btnIndietro.UseVisualStyleBackColor = True
        '
        'btnAvanti
        '
        Me.btnAvanti.Image = CType(resources.GetObject("btnAvanti.Image"), System.Drawing.Image)
        Me.btnAvanti.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.btnAvanti.Location = New System.Drawing.Point(388, 435)
        Me.btnAvanti.Name = "btnAvanti"
        Me.btnAvanti.Size = New System.Drawing.Size(150, 40)
        Me.btnAvanti.TabIndex = 7
        Me.btnAvanti.Text = "&Avanti"
        Me.btnAvanti.UseVisualStyleBackColor = True
        '
        'Box0
        '
        Me.Box0.Controls.Add(Me.Label4)
        Me.Box0.Controls.Add(Me.btnEditFile)
        Me.Box0.Controls.Add(Me.btnSelFile)
        Me.Box0.Controls.Add(Me.txt_file)
        Me.Box0.Location = New System.Drawing.Point(14, 67)
        Me.Box0.Name = "Box0"
        Me.Box0.Size = New System.Drawing.Size(680, 360)
        Me.Box0.TabIndex = 9
        Me.Box0.TabStop = False
        Me.Box0.Text = "Passo 1 di 4 :"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 32)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(218, 13)
        Me.Label4.TabIndex = 4
        Me.Label4.Text = "Nome e percorso del file ASCII da importare :"
        '
        'btnEditFile
        '
        Me.btnEditFile.Image = CType(resources.GetObject("btnEditFile.Image"), System.Drawing.Image)
        Me.btnEditFile.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnEditFile.Location = New System.Drawing.Point(6, 74)
        Me.btnEditFile.Name = "btnEditFile"
        Me.btnEditFile.Size = New System.Drawing.Size(100, 40)
        Me.btnEditFile.TabIndex = 2
        Me.btnEditFile.Text = "Edita file"
        Me.btnEditFile.UseVisualStyleBackColor = True
        '
        'btnSelFile
        '
        Me.btnSelFile.Location = New System.Drawing.Point(629, 45)
        Me.btnSelFile.Name = "btnSelFile"
        Me.btnSelFile.Size = New System.Drawing.Size(45, 25)
        Me.btnSelFile.TabIndex = 1
        Me.btnSelFile.Text = ". . ."
        Me.btnSelFile.UseVisualStyleBackColor = True
        '
        'txt_file
        '
        Me.txt_file.Location = New System.Drawing.Point(6, 48)
        Me.txt_file.Name = "txt_file"
        Me.txt_file.Size = New System.Drawing.Size(617, 20)
        Me.txt_file.TabIndex = 0
        '
        'Box1
        '
        Me.Box1.Controls.Add(Me.Label3)
        Me.Box1.Controls.Add(Me.txt_riga)
        Me.Box1.Controls.Add(Me.Label2)
        Me.Box1.Controls.Add(Me.txt_sep)
        Me.Box1.Controls.Add(Me.op_sep9)
        Me.Box1.Controls.Add(Me.op_sep8)
        Me.Box1.Controls.Add(Me.op_sep7)
        Me.Box1.Controls.Add(Me.op_sep6)
        Me.Box1.Controls.Add(Me.op_sep5)
        Me.Box1.Controls.Add(Me.op_sep4)
        Me.Box1.Controls.Add(Me.op_sep3)
        Me.Box1.Controls.Add(Me.op_sep2)
        Me.Box1.Controls.Add(Me.op_sep1)
        Me.Box1.Controls.Add(Me.ListElim)
        Me.Box1.Controls.Add(Me.Label1)
        Me.Box1.Location = New System.Drawing.Point(14, 67)
        Me.Box1.Name = "Box1"
        Me.Box1.Size = New System.Drawing.Size(680, 360)
        Me.Box1.TabIndex = 12
        Me.Box1.TabStop = False
        Me.Box1.Text = "Passo 2 di 4 :"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(509, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(238, 13)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Escludi dall'importazione le¤colonne selezionate :"
        '
        'txt_riga
        '
        Me.txt_riga.Location = New System.Drawing.Point(188, 334)
        Me.txt_riga.MaxLength = 4
        Me.txt_riga.Name = "txt_riga"
        Me.txt_riga.Size = New System.Drawing.Size(42, 20)
        Me.txt_riga.TabIndex = 14
        Me.txt_riga.Text = "1"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 337)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(168, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Inizia ad importare i dati dalla riga :"
        '
        'txt_sep
        '
        Me.txt_sep.Location = New System.Drawing.Point(69, 220)
        Me.txt_sep.MaxLength = 1
        Me.txt_sep.Name = "txt_sep"
        Me.txt_sep.Size = New System.Drawing.Size(42, 20)
        Me.txt_sep.TabIndex = 12
        '
        'op_sep9
        '
        Me.op_sep9.AutoSize = True
        Me.op_sep9.Location = New System.Drawing.Point(17, 223)
        Me.op_sep9.Name = "op_sep9"
        Me.op_sep9.Size = New System.Drawing.Size(46, 17)
        Me.op_sep9.TabIndex = 11
        Me.op_sep9.Text = "Altro"
        Me.op_sep9.UseVisualStyleBackColor = True
        '
        'op_sep8
        '
        Me.op_sep8.AutoSize = True
        Me.op_sep8.Location = New System.Drawing.Point(17, 200)
        Me.op_sep8.Name = "op_sep8"
        Me.op_sep8.Size = New System.Drawing.Size(189, 17)
        Me.op_sep8.TabIndex = 10
        Me.op_sep8.Text = "Insieme di spazi (testo incolonnato)"
        Me.op_sep8.UseVisualStyleBackColor = True
        '
        'op_sep7
        '
        Me.op_sep7.AutoSize = True
        Me.op_sep7.Location = New System.Drawing.Point(17, 177)
        Me.op_sep7.Name = "op_sep7"
        Me.op_sep7.Size = New System.Drawing.Size(69, 17)
        Me.op_sep7.TabIndex = 9
        Me.op_sep7.Text = "Spazio ( )"
        Me.op_sep7.UseVisualStyleBackColor = True
        '
        'op_sep6
        '
        Me.op_sep6.AutoSize = True
        Me.op_sep6.Location = New System.Drawing.Point(17, 154)
        Me.op_sep6.Name = "op_sep6"
        Me.op_sep6.Size = New System.Drawing.Size(113, 17)
        Me.op_sep6.TabIndex = 8
        Me.op_sep6.Text = "Tabulazione (TAB)"
        Me.op_sep6.UseVisualStyleBackColor = True
        '
        'op_sep5
        '
        Me.op_sep5.AutoSize = True
        Me.op_sep5.Location = New System.Drawing.Point(17, 131)
        Me.op_sep5.Name = "op_sep5"
        Me.op_sep5.Size = New System.Drawing.Size(83, 17)
        Me.op_sep5.TabIndex = 7
        Me.op_sep5.Text = "Due punti (:)"
        Me.op_sep5.UseVisualStyleBackColor = True
        '
        'op_sep4
        '
        Me.op_sep4.AutoSize = True
        Me.op_sep4.Location = New System.Drawing.Point(17, 108)
        Me.op_sep4.Name = "op_sep4"
        Me.op_sep4.Size = New System.Drawing.Size(101, 17)
        Me.op_sep4.TabIndex = 6
        Me.op_sep4.Text = "Barra inversa (\)"
        Me.op_sep4.UseVisualStyleBackColor = True
        '
        'op_sep3
        '
        Me.op_sep3.AutoSize = True
        Me.op_sep3.Location = New System.Drawing.Point(17, 85)
        Me.op_sep3.Name = "op_sep3"
        Me.op_sep3.Size = New System.Drawing.Size(94, 17)
        Me.op_sep3.TabIndex = 5
        Me.op_sep3.Text = "Barra diviso (/)"
        Me.op_sep3.UseVisualStyleBackColor = True
        '
        'op_sep2
        '
        Me.op_sep2.AutoSize = True
        Me.op_sep2.Location = New System.Drawing.Point(17, 62)
        Me.op_sep2.Name = "op_sep2"
        Me.op_sep2.Size = New System.Drawing.Size(109, 17)
        Me.op_sep2.TabIndex = 4
        Me.op_sep2.Text = "Punto e Virgola (;)"
        Me.op_sep2.UseVisualStyleBackColor = True
        '
        'op_sep1
        '
        Me.op_sep1.AutoSize = True
        Me.op_sep1.Checked = True
        Me.op_sep1.Location = New System.Drawing.Point(17, 39)
        Me.op_sep1.Name = "op_sep1"
        Me.op_sep1.Size = New System.Drawing.Size(69, 17)
        Me.op_sep1.TabIndex = 3
        Me.op_sep1.TabStop = True
        Me.op_sep1.Text = "Virgola (,)"
        Me.op_sep1.UseVisualStyleBackColor = True
        '
        'ListElim
        '
        Me.ListElim.FormattingEnabled = True
        Me.ListElim.Location = New System.Drawing.Point(512, 48)
        Me.ListElim.Name = "ListElim"
        Me.ListElim.Size = New System.Drawing.Size(158, 289)
        Me.ListElim.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 19)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(371, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Imposta il carattere separatore : (carattere che divide i dati su una stessa rig" & _
            "a)"
        '
        'Box2
        '
        Me.Box2.Controls.Add(Me.ListDati)
        Me.Box2.Location = New System.Drawing.Point(14, 67)
        Me.Box2.Name = "Box2"
        Me.Box2.Size = New System.Drawing.Size(680, 360)
        Me.Box2.TabIndex = 13
        Me.Box2.TabStop = False
        Me.Box2.Text = "Passo 3 di 4 :"
        '
        'ListDati
        '
        Me.ListDati.HideSelection = False
        Me.ListDati.Location = New System.Drawing.Point(5, 15)
        Me.ListDati.Name = "ListDati"
        Me.ListDati.Size = New System.Drawing.Size(670, 340)
        Me.ListDati.TabIndex = 0
        Me.ListDati.UseCompatibleStateImageBehavior = False
        '
        'Box3
        '
        Me.Box3.Controls.Add(Me.ListDefi)
        Me.Box3.Location = New System.Drawing.Point(14, 67)
        Me.Box3.Name = "Box3"
        Me.Box3.Size = New System.Drawing.Size(680, 360)
        Me.Box3.TabIndex = 14
        Me.Box3.TabStop = False
        Me.Box3.Text = "Passo 4 di 4 :"
        '
        'ListDefi
        '
        Me.ListDefi.HideSelection = False
        Me.ListDefi.Location = New System.Drawing.Point(5, 15)
        Me.ListDefi.Name = "ListDefi"
        Me.ListDefi.Size = New System.Drawing.Size(670, 340)
        Me.ListDefi.TabIndex = 0
        Me.ListDefi.UseCompatibleStateImageBehavior = False
        '
        'ContextMenuPunti
        '
        Me.ContextMenuPunti.ImageScalingSize = New System.Drawing.Size(20, 20)
        Me.ContextMenuPunti.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.NomePuntoToolStripMenuItem, Me.CoordinataXToolStripMenuItem, Me.CoordinataYToolStripMenuItem, Me.DescrizToolStripMenuItem, Me.ToolStripMenuItem1, Me.CancellaToolStripMenuItem})
        Me.ContextMenuPunti.Name = "ContextMenuPunti"
        Me.ContextMenuPunti.Size = New System.Drawing.Size(143, 120)
        '
        'NomePuntoToolStripMenuItem
        '
        Me.NomePuntoToolStripMenuItem.Name = "NomePuntoToolStripMenuItem"
        Me.NomePuntoToolStripMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.NomePuntoToolStripMenuItem.Text = "Nome punto"
        '
        'CoordinataXToolStripMenuItem
        '
        Me.CoordinataXToolStripMenuItem.Name = "CoordinataXToolStripMenuItem"
        Me.CoordinataXToolStripMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.CoordinataXToolStripMenuItem.Text = "Progressiva"
        '
        'CoordinataYToolStripMenuItem
        '
        Me.CoordinataYToolStripMenuItem.Name = "CoordinataYToolStripMenuItem"
        Me.CoordinataYToolStripMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.CoordinataYToolStripMenuItem.Text = "Quota"
        '
        'DescrizToolStripMenuItem
        '
        Me.DescrizToolStripMenuItem.Name = "DescrizToolStripMenuItem"
        Me.DescrizToolStripMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.DescrizToolStripMenuItem.Text = "Descrizione"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(139, 6)
        '
        'CancellaToolStripMenuItem
        '
        Me.CancellaToolStripMenuItem.Name = "CancellaToolStripMenuItem"
        Me.CancellaToolStripMenuItem.Size = New System.Drawing.Size(142, 22)
        Me.CancellaToolStripMenuItem.Text = "Cancella"
        '
        'FrmImpASCII_sez
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(708, 491)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnAnnulla)
        Me.Controls.Add(Me.lbl_istruz)
        Me.Controls.Add(Me.btnIndietro)
        Me.Controls.Add(Me.btnAvanti)
        Me.Controls.Add(Me.Box0)
        Me.Controls.Add(Me.Box1)
        Me.Controls.Add(Me.Box2)
        Me.Controls.Add(Me.Box3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmImpASCII_sez"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Importa file ASCII su sezione"
        Me.Box0.ResumeLayout(False)
        Me.Box0.PerformLayout()
        Me.Box1.ResumeLayout(False)
        Me.Box1.PerformLayout()
        Me.Box2.ResumeLayout(False)
        Me.Box3.ResumeLayout(False)
        Me.ContextMenuPunti.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnAnnulla As System.Windows.Forms.Button
    Friend WithEvents lbl_istruz As System.Windows.Forms.Label
    Friend WithEvents btnIndietro As System.Windows.Forms.Button
    Friend WithEvents btnAvanti As System.Windows.Forms.Button
    Friend WithEvents Box0 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents btnEditFile As System.Windows.Forms.Button
    Friend WithEvents btnSelFile As System.Windows.Forms.Button
    Friend WithEvents txt_file As System.Windows.Forms.TextBox
    Friend WithEvents Box1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txt_riga As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txt_sep As System.Windows.Forms.TextBox
    Friend WithEvents op_sep9 As System.Windows.Forms.RadioButton
    Friend WithEvents op_sep8 As System.Windows.Forms.RadioButton
    Friend WithEvents op_sep7 As System.Windows.Forms.RadioButton
    Friend WithEvents op_sep6 As System.Windows.Forms.RadioButton
    Friend WithEvents op_sep5 As System.Windows.Forms.RadioButton
    Friend WithEvents op_sep4 As System.Windows.Forms.RadioButton
    Friend WithEvents op_sep3 As System.Windows.Forms.RadioButton
    Friend WithEvents op_sep2 As System.Windows.Forms.RadioButton
    Friend WithEvents op_sep1 As System.Windows.Forms.RadioButton
    Friend WithEvents ListElim As System.Windows.Forms.CheckedListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Box2 As System.Windows.Forms.GroupBox
    Friend WithEvents ListDati As System.Windows.Forms.ListView
    Friend WithEvents Box3 As System.Windows.Forms.GroupBox
    Friend WithEvents ListDefi As System.Windows.Forms.ListView
    Friend WithEvents ContextMenuPunti As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents NomePuntoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CoordinataXToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CoordinataYToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents CancellaToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DescrizToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
