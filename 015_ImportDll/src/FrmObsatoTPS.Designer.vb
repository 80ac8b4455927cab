<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmObsatoTPS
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
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmObsatoTPS))
        Me.lbl_istruz = New System.Windows.Forms.Label()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.BtnImpFile = New System.Windows.Forms.Button()
        Me.LblTit1 = New System.Windows.Forms.Label()
        Me.BtnAvanti1 = New System.Windows.Forms.Button()
        Me.ListaTablet = New System.Windows.Forms.ListView()
        Me.BtnGetDevice = New System.Windows.Forms.Button()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.LblJobName = New System.Windows.Forms.Label()
        Me.TxtJobName = New System.Windows.Forms.TextBox()
        Me.BtnRicarica = New System.Windows.Forms.Button()
        Me.BtnImp = New System.Windows.Forms.Button()
        Me.BtnIndietro3 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ListaRilievi = New System.Windows.Forms.ListView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Label3 = New System.Windows.Forms.Label()
        Me.OpElabLib = New System.Windows.Forms.CheckBox()
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.OpCoordTPS = New System.Windows.Forms.CheckBox()
        Me.LabelOpImp = New System.Windows.Forms.Label()
        Me.ListOut = New System.Windows.Forms.ListBox()
        Me.ListOutView = New System.Windows.Forms.ListView()
        Me.LblListRic = New System.Windows.Forms.Label()
        Me.ListStrum = New System.Windows.Forms.ComboBox()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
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
        Me.lbl_istruz.Size = New System.Drawing.Size(466, 30)
        Me.lbl_istruz.TabIndex = 88
        Me.lbl_istruz.Text = "Seleziona la stazione totale o la scheda di memoria contenente i lavori." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "In alternativa importa" & _
    " direttamente il file." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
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
        Me.LblTit1.Text = "Lista delle TPS o memorie collegate"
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
        Me.Panel3.Controls.Add(Me.LblJobName)
        Me.Panel3.Controls.Add(Me.TxtJobName)
        Me.Panel3.Controls.Add(Me.BtnRicarica)
        Me.Panel3.Controls.Add(Me.BtnImp)
        Me.Panel3.Controls.Add(Me.BtnIndietro3)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.ListaRilievi)
        Me.Panel3.Location = New System.Drawing.Point(6, 66)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(450, 300)
        Me.Panel3.TabIndex = 86
        '
        'LblJobName
        '
        Me.LblJobName.AutoSize = True
        Me.LblJobName.Location = New System.Drawing.Point(6, 267)
        Me.LblJobName.Name = "LblJobName"
        Me.LblJobName.Size = New System.Drawing.Size(76, 13)
        Me.LblJobName.TabIndex = 104
        Me.LblJobName.Text = "Nome lavoro ="
        '
        'TxtJobName
        '
        Me.TxtJobName.Location = New System.Drawing.Point(85, 264)
        Me.TxtJobName.MaxLength = 16
        Me.TxtJobName.Name = "TxtJobName"
        Me.TxtJobName.Size = New System.Drawing.Size(127, 20)
        Me.TxtJobName.TabIndex = 104
        '
        'BtnRicarica
        '
        Me.BtnRicarica.Image = CType(resources.GetObject("BtnRicarica.Image"), System.Drawing.Image)
        Me.BtnRicarica.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnRicarica.Location = New System.Drawing.Point(335, 253)
        Me.BtnRicarica.Name = "BtnRicarica"
        Me.BtnRicarica.Size = New System.Drawing.Size(110, 40)
        Me.BtnRicarica.TabIndex = 96
        Me.BtnRicarica.Text = "Ricarica"
        Me.BtnRicarica.UseVisualStyleBackColor = True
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
        'ImageList1
        '
        Me.ImageList1.Images.AddRange(New System.Drawing.Image() {My.Resources.tps1_32})
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "tps1_32")
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label3.Location = New System.Drawing.Point(460, 66)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(290, 18)
        Me.Label3.TabIndex = 93
        Me.Label3.Text = "Modello strumento"
        '
        'OpElabLib
        '
        Me.OpElabLib.AutoSize = True
        Me.OpElabLib.Location = New System.Drawing.Point(466, 204)
        Me.OpElabLib.Name = "OpElabLib"
        Me.OpElabLib.Size = New System.Drawing.Size(283, 17)
        Me.OpElabLib.TabIndex = 98
        Me.OpElabLib.Text = "Elabora automaticamente (senza controllo sulle misure)"
        Me.OpElabLib.UseVisualStyleBackColor = True
        '
        'ImageList2
        '
        Me.ImageList2.Images.AddRange(New System.Drawing.Image() {My.Resources.icona_cube_a_16})
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "icona_cube_a_16")
        '
        'OpCoordTPS
        '
        Me.OpCoordTPS.AutoSize = True
        Me.OpCoordTPS.Location = New System.Drawing.Point(466, 181)
        Me.OpCoordTPS.Name = "OpCoordTPS"
        Me.OpCoordTPS.Size = New System.Drawing.Size(210, 17)
        Me.OpCoordTPS.TabIndex = 99
        Me.OpCoordTPS.Text = "Importa coordinate elaborate dalla TPS"
        Me.OpCoordTPS.UseVisualStyleBackColor = True
        '
        'LabelOpImp
        '
        Me.LabelOpImp.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LabelOpImp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelOpImp.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LabelOpImp.Location = New System.Drawing.Point(460, 154)
        Me.LabelOpImp.Name = "LabelOpImp"
        Me.LabelOpImp.Size = New System.Drawing.Size(290, 18)
        Me.LabelOpImp.TabIndex = 100
        Me.LabelOpImp.Text = "Opzioni di importazione"
        '
        'ListOut
        '
        Me.ListOut.FormattingEnabled = True
        Me.ListOut.Location = New System.Drawing.Point(576, 0)
        Me.ListOut.Name = "ListOut"
        Me.ListOut.Size = New System.Drawing.Size(168, 56)
        Me.ListOut.TabIndex = 103
        Me.ListOut.Visible = False
        '
        'ListOutView
        '
        Me.ListOutView.HideSelection = False
        Me.ListOutView.Location = New System.Drawing.Point(460, 143)
        Me.ListOutView.Name = "ListOutView"
        Me.ListOutView.Size = New System.Drawing.Size(290, 177)
        Me.ListOutView.TabIndex = 108
        Me.ListOutView.UseCompatibleStateImageBehavior = False
        '
        'LblListRic
        '
        Me.LblListRic.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblListRic.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblListRic.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblListRic.Location = New System.Drawing.Point(460, 122)
        Me.LblListRic.Name = "LblListRic"
        Me.LblListRic.Size = New System.Drawing.Size(290, 18)
        Me.LblListRic.TabIndex = 104
        Me.LblListRic.Text = "Lista dei punti da ricaricare"
        '
        'ListStrum
        '
        Me.ListStrum.FormattingEnabled = True
        Me.ListStrum.Location = New System.Drawing.Point(460, 87)
        Me.ListStrum.Name = "ListStrum"
        Me.ListStrum.Size = New System.Drawing.Size(290, 21)
        Me.ListStrum.TabIndex = 109
        '
        'FrmObsatoTPS
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(754, 371)
        Me.ControlBox = False
        Me.Controls.Add(Me.ListStrum)
        Me.Controls.Add(Me.ListOutView)
        Me.Controls.Add(Me.LblListRic)
        Me.Controls.Add(Me.ListOut)
        Me.Controls.Add(Me.LabelOpImp)
        Me.Controls.Add(Me.OpCoordTPS)
        Me.Controls.Add(Me.OpElabLib)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.lbl_istruz)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Name = "FrmObsatoTPS"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Importa rilievo da TPS Obsato"
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbl_istruz As System.Windows.Forms.Label
    Friend WithEvents BtnClose As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents BtnImpFile As System.Windows.Forms.Button
    Friend WithEvents LblTit1 As System.Windows.Forms.Label
    Friend WithEvents BtnAvanti1 As System.Windows.Forms.Button
    Friend WithEvents ListaTablet As System.Windows.Forms.ListView
    Friend WithEvents BtnGetDevice As System.Windows.Forms.Button
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents BtnImp As System.Windows.Forms.Button
    Friend WithEvents BtnIndietro3 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ListaRilievi As System.Windows.Forms.ListView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents OpElabLib As System.Windows.Forms.CheckBox
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents OpCoordTPS As System.Windows.Forms.CheckBox
    Friend WithEvents LabelOpImp As System.Windows.Forms.Label
    Friend WithEvents ListOut As System.Windows.Forms.ListBox
    Friend WithEvents BtnRicarica As System.Windows.Forms.Button
    Friend WithEvents TxtJobName As System.Windows.Forms.TextBox
    Friend WithEvents LblJobName As System.Windows.Forms.Label
    Friend WithEvents ListOutView As System.Windows.Forms.ListView
    Friend WithEvents LblListRic As System.Windows.Forms.Label
    Friend WithEvents ListStrum As System.Windows.Forms.ComboBox
End Class
