Partial Class FrmXPad
    Inherits System.Windows.Forms.Form

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmXPad))
        Me.lbl_istruz = New System.Windows.Forms.Label()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BtnCreaFile = New System.Windows.Forms.Button()
        Me.BtnImpFile = New System.Windows.Forms.Button()
        Me.LblTit1 = New System.Windows.Forms.Label()
        Me.BtnAvanti1 = New System.Windows.Forms.Button()
        Me.ListaTablet = New System.Windows.Forms.ListView()
        Me.BtnGetDevice = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.BtnImp = New System.Windows.Forms.Button()
        Me.BtnIndietro3 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ListaRilievi = New System.Windows.Forms.ListView()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.BtnIndietro2 = New System.Windows.Forms.Button()
        Me.BtnAvanti2 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ListaMemorie = New System.Windows.Forms.ListView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.LblOpImpExp = New System.Windows.Forms.Label()
        Me.OpPuntiXPad = New System.Windows.Forms.CheckBox()
        Me.OpElimDoppie = New System.Windows.Forms.CheckBox()
        Me.OpEntCAD = New System.Windows.Forms.CheckBox()
        Me.OpSistRif = New System.Windows.Forms.CheckBox()
        Me.OpElabLib = New System.Windows.Forms.CheckBox()
        Me.OpImpImg = New System.Windows.Forms.CheckBox()
        Me.OpImpLL = New System.Windows.Forms.CheckBox()
        Me.ListOutView = New System.Windows.Forms.ListView()
        Me.ListOut = New System.Windows.Forms.ListBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtNomeJob = New System.Windows.Forms.TextBox()
        Me.BtnRicarica = New System.Windows.Forms.Button()
        Me.BtnIndietro4 = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ListCantieri = New System.Windows.Forms.ListView()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.SuspendLayout()
        '
        'lbl_istruz
        '
        Me.lbl_istruz.AutoSize = True
        Me.lbl_istruz.BackColor = System.Drawing.Color.Transparent
        Me.lbl_istruz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_istruz.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbl_istruz.Location = New System.Drawing.Point(65, 10)
        Me.lbl_istruz.Name = "lbl_istruz"
        Me.lbl_istruz.Size = New System.Drawing.Size(349, 30)
        Me.lbl_istruz.TabIndex = 88
        Me.lbl_istruz.Text = "Seleziona la periferica (tablet) dove è installato XPad" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "o importa direttamente il file raw"
        '
        'BtnClose
        '
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClose.Location = New System.Drawing.Point(640, 326)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(110, 40)
        Me.BtnClose.TabIndex = 87
        Me.BtnClose.Text = "Annulla"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.BtnCreaFile)
        Me.Panel1.Controls.Add(Me.BtnImpFile)
        Me.Panel1.Controls.Add(Me.LblTit1)
        Me.Panel1.Controls.Add(Me.BtnAvanti1)
        Me.Panel1.Controls.Add(Me.ListaTablet)
        Me.Panel1.Controls.Add(Me.BtnGetDevice)
        Me.Panel1.Location = New System.Drawing.Point(6, 66)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(450, 300)
        Me.Panel1.TabIndex = 84
        '
        'BtnCreaFile
        '
        Me.BtnCreaFile.Image = CType(resources.GetObject("BtnCreaFile.Image"), System.Drawing.Image)
        Me.BtnCreaFile.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnCreaFile.Location = New System.Drawing.Point(132, 253)
        Me.BtnCreaFile.Name = "BtnCreaFile"
        Me.BtnCreaFile.Size = New System.Drawing.Size(120, 40)
        Me.BtnCreaFile.TabIndex = 92
        Me.BtnCreaFile.Text = "Crea file"
        Me.BtnCreaFile.UseVisualStyleBackColor = True
        '
        'BtnImpFile
        '
        Me.BtnImpFile.Image = CType(resources.GetObject("BtnImpFile.Image"), System.Drawing.Image)
        Me.BtnImpFile.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnImpFile.Location = New System.Drawing.Point(132, 253)
        Me.BtnImpFile.Name = "BtnImpFile"
        Me.BtnImpFile.Size = New System.Drawing.Size(120, 40)
        Me.BtnImpFile.TabIndex = 91
        Me.BtnImpFile.Text = "Importa file"
        Me.BtnImpFile.UseVisualStyleBackColor = True
        '
        'LblTit1
        '
        Me.LblTit1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblTit1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblTit1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblTit1.Location = New System.Drawing.Point(6, 6)
        Me.LblTit1.Name = "LblTit1"
        Me.LblTit1.Size = New System.Drawing.Size(438, 18)
        Me.LblTit1.TabIndex = 90
        Me.LblTit1.Text = "Lista delle periferiche collegate"
        '
        'BtnAvanti1
        '
        Me.BtnAvanti1.Image = CType(resources.GetObject("BtnAvanti1.Image"), System.Drawing.Image)
        Me.BtnAvanti1.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnAvanti1.Location = New System.Drawing.Point(334, 253)
        Me.BtnAvanti1.Name = "BtnAvanti1"
        Me.BtnAvanti1.Size = New System.Drawing.Size(110, 40)
        Me.BtnAvanti1.TabIndex = 6
        Me.BtnAvanti1.Text = "Avanti"
        Me.BtnAvanti1.UseVisualStyleBackColor = True
        '
        'ListaTablet
        '
        Me.ListaTablet.HideSelection = False
        Me.ListaTablet.Location = New System.Drawing.Point(6, 27)
        Me.ListaTablet.Name = "ListaTablet"
        Me.ListaTablet.Size = New System.Drawing.Size(438, 220)
        Me.ListaTablet.TabIndex = 5
        Me.ListaTablet.UseCompatibleStateImageBehavior = False
        '
        'BtnGetDevice
        '
        Me.BtnGetDevice.Image = CType(resources.GetObject("BtnGetDevice.Image"), System.Drawing.Image)
        Me.BtnGetDevice.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnGetDevice.Location = New System.Drawing.Point(6, 253)
        Me.BtnGetDevice.Name = "BtnGetDevice"
        Me.BtnGetDevice.Size = New System.Drawing.Size(120, 40)
        Me.BtnGetDevice.TabIndex = 1
        Me.BtnGetDevice.Text = "Aggiorna"
        Me.BtnGetDevice.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel3.Controls.Add(Me.BtnImp)
        Me.Panel3.Controls.Add(Me.BtnIndietro3)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.ListaRilievi)
        Me.Panel3.Location = New System.Drawing.Point(6, 66)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(450, 300)
        Me.Panel3.TabIndex = 86
        '
        'BtnImp
        '
        Me.BtnImp.Image = CType(resources.GetObject("BtnImp.Image"), System.Drawing.Image)
        Me.BtnImp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnImp.Location = New System.Drawing.Point(334, 253)
        Me.BtnImp.Name = "BtnImp"
        Me.BtnImp.Size = New System.Drawing.Size(110, 40)
        Me.BtnImp.TabIndex = 95
        Me.BtnImp.Text = "Importa"
        Me.BtnImp.UseVisualStyleBackColor = True
        '
        'BtnIndietro3
        '
        Me.BtnIndietro3.Image = CType(resources.GetObject("BtnIndietro3.Image"), System.Drawing.Image)
        Me.BtnIndietro3.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnIndietro3.Location = New System.Drawing.Point(218, 253)
        Me.BtnIndietro3.Name = "BtnIndietro3"
        Me.BtnIndietro3.Size = New System.Drawing.Size(110, 40)
        Me.BtnIndietro3.TabIndex = 94
        Me.BtnIndietro3.Text = "Indietro"
        Me.BtnIndietro3.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label2.Location = New System.Drawing.Point(6, 6)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(438, 18)
        Me.Label2.TabIndex = 92
        Me.Label2.Text = "Lista dei rilievi in memoria"
        '
        'ListaRilievi
        '
        Me.ListaRilievi.HideSelection = False
        Me.ListaRilievi.Location = New System.Drawing.Point(6, 27)
        Me.ListaRilievi.Name = "ListaRilievi"
        Me.ListaRilievi.Size = New System.Drawing.Size(438, 220)
        Me.ListaRilievi.TabIndex = 0
        Me.ListaRilievi.UseCompatibleStateImageBehavior = False
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.BtnIndietro2)
        Me.Panel2.Controls.Add(Me.BtnAvanti2)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.ListaMemorie)
        Me.Panel2.Location = New System.Drawing.Point(6, 66)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(450, 300)
        Me.Panel2.TabIndex = 85
        '
        'BtnIndietro2
        '
        Me.BtnIndietro2.Image = CType(resources.GetObject("BtnIndietro2.Image"), System.Drawing.Image)
        Me.BtnIndietro2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnIndietro2.Location = New System.Drawing.Point(218, 253)
        Me.BtnIndietro2.Name = "BtnIndietro2"
        Me.BtnIndietro2.Size = New System.Drawing.Size(110, 40)
        Me.BtnIndietro2.TabIndex = 93
        Me.BtnIndietro2.Text = "Indietro"
        Me.BtnIndietro2.UseVisualStyleBackColor = True
        '
        'BtnAvanti2
        '
        Me.BtnAvanti2.Image = CType(resources.GetObject("BtnAvanti2.Image"), System.Drawing.Image)
        Me.BtnAvanti2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnAvanti2.Location = New System.Drawing.Point(334, 253)
        Me.BtnAvanti2.Name = "BtnAvanti2"
        Me.BtnAvanti2.Size = New System.Drawing.Size(110, 40)
        Me.BtnAvanti2.TabIndex = 92
        Me.BtnAvanti2.Text = "Avanti"
        Me.BtnAvanti2.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label1.Location = New System.Drawing.Point(6, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(438, 18)
        Me.Label1.TabIndex = 91
        Me.Label1.Text = "Lista delle memorie disponibili"
        '
        'ListaMemorie
        '
        Me.ListaMemorie.HideSelection = False
        Me.ListaMemorie.Location = New System.Drawing.Point(6, 27)
        Me.ListaMemorie.Name = "ListaMemorie"
        Me.ListaMemorie.Size = New System.Drawing.Size(438, 220)
        Me.ListaMemorie.TabIndex = 6
        Me.ListaMemorie.UseCompatibleStateImageBehavior = False
        '
        'ImageList1
        '
        Me.ImageList1.Images.AddRange(New System.Drawing.Image() {My.Resources.tablet, My.Resources.disco, My.Resources.rilievo_x_pad, My.Resources.folder_xpad})
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "tablet")
        Me.ImageList1.Images.SetKeyName(1, "disco")
        Me.ImageList1.Images.SetKeyName(2, "rilievo_x_pad.png")
        Me.ImageList1.Images.SetKeyName(3, "folder_xpad")
        '
        'LblOpImpExp
        '
        Me.LblOpImpExp.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblOpImpExp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblOpImpExp.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblOpImpExp.Location = New System.Drawing.Point(460, 66)
        Me.LblOpImpExp.Name = "LblOpImpExp"
        Me.LblOpImpExp.Size = New System.Drawing.Size(290, 18)
        Me.LblOpImpExp.TabIndex = 93
        Me.LblOpImpExp.Text = "Opzioni di importazione"
        '
        'OpPuntiXPad
        '
        Me.OpPuntiXPad.AutoSize = True
        Me.OpPuntiXPad.Location = New System.Drawing.Point(466, 90)
        Me.OpPuntiXPad.Name = "OpPuntiXPad"
        Me.OpPuntiXPad.Size = New System.Drawing.Size(257, 17)
        Me.OpPuntiXPad.TabIndex = 94
        Me.OpPuntiXPad.Text = "Importa coordinate cartesiane elaborate da XPad"
        Me.OpPuntiXPad.UseVisualStyleBackColor = True
        '
        'OpElimDoppie
        '
        Me.OpElimDoppie.AutoSize = True
        Me.OpElimDoppie.Location = New System.Drawing.Point(466, 136)
        Me.OpElimDoppie.Name = "OpElimDoppie"
        Me.OpElimDoppie.Size = New System.Drawing.Size(160, 17)
        Me.OpElimDoppie.TabIndex = 95
        Me.OpElimDoppie.Text = "Elimina misure GNSS doppie"
        Me.OpElimDoppie.UseVisualStyleBackColor = True
        '
        'OpEntCAD
        '
        Me.OpEntCAD.AutoSize = True
        Me.OpEntCAD.Location = New System.Drawing.Point(466, 159)
        Me.OpEntCAD.Name = "OpEntCAD"
        Me.OpEntCAD.Size = New System.Drawing.Size(115, 17)
        Me.OpEntCAD.TabIndex = 96
        Me.OpEntCAD.Text = "Importa entità CAD"
        Me.OpEntCAD.UseVisualStyleBackColor = True
        '
        'OpSistRif
        '
        Me.OpSistRif.AutoSize = True
        Me.OpSistRif.Location = New System.Drawing.Point(466, 182)
        Me.OpSistRif.Name = "OpSistRif"
        Me.OpSistRif.Size = New System.Drawing.Size(161, 17)
        Me.OpSistRif.TabIndex = 97
        Me.OpSistRif.Text = "Importa sistema di riferimento"
        Me.OpSistRif.UseVisualStyleBackColor = True
        '
        'OpElabLib
        '
        Me.OpElabLib.AutoSize = True
        Me.OpElabLib.Location = New System.Drawing.Point(466, 228)
        Me.OpElabLib.Name = "OpElabLib"
        Me.OpElabLib.Size = New System.Drawing.Size(283, 17)
        Me.OpElabLib.TabIndex = 98
        Me.OpElabLib.Text = "Elabora automaticamente (senza controllo sulle misure)"
        Me.OpElabLib.UseVisualStyleBackColor = True
        '
        'OpImpImg
        '
        Me.OpImpImg.AutoSize = True
        Me.OpImpImg.Location = New System.Drawing.Point(466, 205)
        Me.OpImpImg.Name = "OpImpImg"
        Me.OpImpImg.Size = New System.Drawing.Size(189, 17)
        Me.OpImpImg.TabIndex = 99
        Me.OpImpImg.Text = "Importa immagini associate ai punti"
        Me.OpImpImg.UseVisualStyleBackColor = True
        '
        'OpImpLL
        '
        Me.OpImpLL.AutoSize = True
        Me.OpImpLL.Location = New System.Drawing.Point(466, 113)
        Me.OpImpLL.Name = "OpImpLL"
        Me.OpImpLL.Size = New System.Drawing.Size(202, 17)
        Me.OpImpLL.TabIndex = 100
        Me.OpImpLL.Text = "Importa punti in coordinate Lat. Long."
        Me.OpImpLL.UseVisualStyleBackColor = True
        '
        'ListOutView
        '
        Me.ListOutView.HideSelection = False
        Me.ListOutView.Location = New System.Drawing.Point(460, 86)
        Me.ListOutView.Name = "ListOutView"
        Me.ListOutView.Size = New System.Drawing.Size(290, 234)
        Me.ListOutView.TabIndex = 107
        Me.ListOutView.UseCompatibleStateImageBehavior = False
        '
        'ListOut
        '
        Me.ListOut.FormattingEnabled = True
        Me.ListOut.Location = New System.Drawing.Point(618, 7)
        Me.ListOut.Name = "ListOut"
        Me.ListOut.Size = New System.Drawing.Size(132, 56)
        Me.ListOut.TabIndex = 108
        Me.ListOut.Visible = False
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.Label4)
        Me.Panel4.Controls.Add(Me.TxtNomeJob)
        Me.Panel4.Controls.Add(Me.BtnRicarica)
        Me.Panel4.Controls.Add(Me.BtnIndietro4)
        Me.Panel4.Controls.Add(Me.Label3)
        Me.Panel4.Controls.Add(Me.ListCantieri)
        Me.Panel4.Location = New System.Drawing.Point(6, 66)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(450, 300)
        Me.Panel4.TabIndex = 109
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 267)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(93, 13)
        Me.Label4.TabIndex = 110
        Me.Label4.Text = "Nome del lavoro ="
        '
        'TxtNomeJob
        '
        Me.TxtNomeJob.Location = New System.Drawing.Point(104, 264)
        Me.TxtNomeJob.MaxLength = 20
        Me.TxtNomeJob.Name = "TxtNomeJob"
        Me.TxtNomeJob.Size = New System.Drawing.Size(108, 20)
        Me.TxtNomeJob.TabIndex = 110
        '
        'BtnRicarica
        '
        Me.BtnRicarica.Image = CType(resources.GetObject("BtnRicarica.Image"), System.Drawing.Image)
        Me.BtnRicarica.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnRicarica.Location = New System.Drawing.Point(334, 253)
        Me.BtnRicarica.Name = "BtnRicarica"
        Me.BtnRicarica.Size = New System.Drawing.Size(110, 40)
        Me.BtnRicarica.TabIndex = 97
        Me.BtnRicarica.Text = "Ricarica"
        Me.BtnRicarica.UseVisualStyleBackColor = True
        '
        'BtnIndietro4
        '
        Me.BtnIndietro4.Image = CType(resources.GetObject("BtnIndietro4.Image"), System.Drawing.Image)
        Me.BtnIndietro4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnIndietro4.Location = New System.Drawing.Point(218, 253)
        Me.BtnIndietro4.Name = "BtnIndietro4"
        Me.BtnIndietro4.Size = New System.Drawing.Size(110, 40)
        Me.BtnIndietro4.TabIndex = 96
        Me.BtnIndietro4.Text = "Indietro"
        Me.BtnIndietro4.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label3.Location = New System.Drawing.Point(6, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(438, 18)
        Me.Label3.TabIndex = 90
        Me.Label3.Text = "Lista dei cantieri configurati su X-Pad"
        '
        'ListCantieri
        '
        Me.ListCantieri.HideSelection = False
        Me.ListCantieri.Location = New System.Drawing.Point(6, 27)
        Me.ListCantieri.Name = "ListCantieri"
        Me.ListCantieri.Size = New System.Drawing.Size(438, 220)
        Me.ListCantieri.TabIndex = 5
        Me.ListCantieri.UseCompatibleStateImageBehavior = False
        '
        'FrmXPad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(754, 370)
        Me.ControlBox = False
        Me.Controls.Add(Me.ListOut)
        Me.Controls.Add(Me.ListOutView)
        Me.Controls.Add(Me.OpImpLL)
        Me.Controls.Add(Me.OpImpImg)
        Me.Controls.Add(Me.OpElabLib)
        Me.Controls.Add(Me.OpSistRif)
        Me.Controls.Add(Me.OpEntCAD)
        Me.Controls.Add(Me.OpElimDoppie)
        Me.Controls.Add(Me.OpPuntiXPad)
        Me.Controls.Add(Me.LblOpImpExp)
        Me.Controls.Add(Me.lbl_istruz)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel4)
        Me.Name = "FrmXPad"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Importa rilievo da XPad"
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lbl_istruz As Label
    Friend WithEvents BtnClose As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents BtnImpFile As Button
    Friend WithEvents LblTit1 As Label
    Friend WithEvents BtnAvanti1 As Button
    Friend WithEvents ListaTablet As ListView
    Friend WithEvents BtnGetDevice As Button
    Friend WithEvents Panel3 As Panel
    Friend WithEvents BtnImp As Button
    Friend WithEvents BtnIndietro3 As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents ListaRilievi As ListView
    Friend WithEvents Panel2 As Panel
    Friend WithEvents BtnIndietro2 As Button
    Friend WithEvents BtnAvanti2 As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents ListaMemorie As ListView
    Friend WithEvents ImageList1 As ImageList
    Friend WithEvents LblOpImpExp As Label
    Friend WithEvents OpPuntiXPad As CheckBox
    Friend WithEvents OpElimDoppie As CheckBox
    Friend WithEvents OpEntCAD As CheckBox
    Friend WithEvents OpSistRif As CheckBox
    Friend WithEvents OpElabLib As CheckBox
    Friend WithEvents OpImpImg As CheckBox
    Friend WithEvents OpImpLL As CheckBox
    Friend WithEvents ListOutView As ListView
    Friend WithEvents ListOut As ListBox
    Friend WithEvents Panel4 As Panel
    Friend WithEvents BtnRicarica As Button
    Friend WithEvents BtnIndietro4 As Button
    Friend WithEvents Label3 As Label
    Friend WithEvents ListCantieri As ListView
    Friend WithEvents BtnCreaFile As Button
    Friend WithEvents TxtNomeJob As TextBox
    Friend WithEvents Label4 As Label
End Class
