<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmLandStar
    Inherits System.Windows.Forms.Form

    Private Libretto As LibrettoMisureTot 'Salvataggio delle misure da lavorare
    ''' <summary>
    ''' EntCAD, StrEstr and ListaLavoriLS are arrays declared without bounds, so they stay Nothing
    ''' until they are sized or assigned; code must check for Nothing before it reads Length or an
    ''' element.
    ''' </summary>
    Private EntCAD() As EntitaCAD 'Salvataggio delle eventuali entità 
    Private StrEstr() As String 'Elenco delle stringhe estratte nel libretto, da stampare anche nella trasformazione
    Private ListaLavoriLS() As MediaDevices.MediaFileInfo
    Private Const teta As Double = 0.0001
    Private _FileTHR As String 'File da importare
    Private _ThpTempDir As String 'TEMP DI thePad
    ''' <summary>
    ''' Until they are assigned, _ElabAuto starts as False, _Modo starts as 0, and each String field
    ''' starts as Nothing.
    ''' </summary>
    Private _ElabAuto As Boolean
    Private _JobImgFolder As String 'Cartella di lavoro dove saranno salvate le immagini
    Private _Modo As Short
    Private _FileCoord As String 'File di coordinate da aggiornare
    Private _FileKML As String

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are released only on explicit disposal; during finalization other
            ' managed objects may already be gone.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Inside Finally so the base form is always disposed, even if a component throws while
            ' disposing.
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmLandStar))
        Me.lbl_istruz = New System.Windows.Forms.Label()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.Panel1 = New System.Windows.Forms.Panel()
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
        Me.OpPuntiLandStar = New System.Windows.Forms.CheckBox()
        Me.OpElimDoppie = New System.Windows.Forms.CheckBox()
        Me.OpElabLib = New System.Windows.Forms.CheckBox()
        Me.OpImpImg = New System.Windows.Forms.CheckBox()
        Me.OpEntCAD = New System.Windows.Forms.CheckBox()
        Me.ListOutView = New System.Windows.Forms.ListView()
        Me.LblOpImpExp = New System.Windows.Forms.Label()
        Me.BtnExpKML = New System.Windows.Forms.Button()
        Me.ListOut = New System.Windows.Forms.ListBox()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.LblInfoRic = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtNomeFileRic = New System.Windows.Forms.TextBox()
        Me.BtnRicarica = New System.Windows.Forms.Button()
        Me.BtnPasso2Ric = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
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
        Me.lbl_istruz.Size = New System.Drawing.Size(431, 30)
        Me.lbl_istruz.TabIndex = 88
        Me.lbl_istruz.Text = "Seleziona la periferica (tablet) dove è installato CHCNAV LandStar" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "o importa direttamente il file"
        '
        'BtnClose
        '
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClose.Location = New System.Drawing.Point(639, 326)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(110, 40)
        Me.BtnClose.TabIndex = 87
        Me.BtnClose.Text = "Annulla"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.BtnExpKML)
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
        Me.ImageList1.Images.AddRange(New System.Drawing.Image() {My.Resources.tablet, My.Resources.disco, My.Resources.rilievo_landstar})
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "tablet")
        Me.ImageList1.Images.SetKeyName(1, "disco")
        Me.ImageList1.Images.SetKeyName(2, "rilievo_landstar")
        '
        'OpPuntiLandStar
        '
        Me.OpPuntiLandStar.AutoSize = True
        Me.OpPuntiLandStar.Location = New System.Drawing.Point(465, 90)
        Me.OpPuntiLandStar.Name = "OpPuntiLandStar"
        Me.OpPuntiLandStar.Size = New System.Drawing.Size(222, 17)
        Me.OpPuntiLandStar.TabIndex = 94
        Me.OpPuntiLandStar.Text = "Importa coordinate elaborate da LandStar"
        Me.OpPuntiLandStar.UseVisualStyleBackColor = True
        '
        'OpElimDoppie
        '
        Me.OpElimDoppie.AutoSize = True
        Me.OpElimDoppie.Location = New System.Drawing.Point(465, 113)
        Me.OpElimDoppie.Name = "OpElimDoppie"
        Me.OpElimDoppie.Size = New System.Drawing.Size(160, 17)
        Me.OpElimDoppie.TabIndex = 95
        Me.OpElimDoppie.Text = "Elimina misure GNSS doppie"
        Me.OpElimDoppie.UseVisualStyleBackColor = True
        '
        'OpElabLib
        '
        Me.OpElabLib.AutoSize = True
        Me.OpElabLib.Location = New System.Drawing.Point(465, 182)
        Me.OpElabLib.Name = "OpElabLib"
        Me.OpElabLib.Size = New System.Drawing.Size(283, 17)
        Me.OpElabLib.TabIndex = 98
        Me.OpElabLib.Text = "Elabora automaticamente (senza controllo sulle misure)"
        Me.OpElabLib.UseVisualStyleBackColor = True
        '
        'OpImpImg
        '
        Me.OpImpImg.AutoSize = True
        Me.OpImpImg.Location = New System.Drawing.Point(465, 136)
        Me.OpImpImg.Name = "OpImpImg"
        Me.OpImpImg.Size = New System.Drawing.Size(189, 17)
        Me.OpImpImg.TabIndex = 99
        Me.OpImpImg.Text = "Importa immagini associate ai punti"
        Me.OpImpImg.UseVisualStyleBackColor = True
        '
        'OpEntCAD
        '
        Me.OpEntCAD.AutoSize = True
        Me.OpEntCAD.Location = New System.Drawing.Point(465, 159)
        Me.OpEntCAD.Name = "OpEntCAD"
        Me.OpEntCAD.Size = New System.Drawing.Size(115, 17)
        Me.OpEntCAD.TabIndex = 100
        Me.OpEntCAD.Text = "Importa entità CAD"
        Me.OpEntCAD.UseVisualStyleBackColor = True
        '
        'ListOutView
        '
        Me.ListOutView.HideSelection = False
        Me.ListOutView.Location = New System.Drawing.Point(460, 86)
        Me.ListOutView.Name = "ListOutView"
        Me.ListOutView.Size = New System.Drawing.Size(290, 234)
        Me.ListOutView.TabIndex = 108
        Me.ListOutView.UseCompatibleStateImageBehavior = False
        '
        'LblOpImpExp
        '
        Me.LblOpImpExp.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblOpImpExp.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblOpImpExp.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblOpImpExp.Location = New System.Drawing.Point(460, 66)
        Me.LblOpImpExp.Name = "LblOpImpExp"
        Me.LblOpImpExp.Size = New System.Drawing.Size(290, 18)
        Me.LblOpImpExp.TabIndex = 107
        Me.LblOpImpExp.Text = "Opzioni di importazione"
        '
        'BtnExpKML
        '
        Me.BtnExpKML.Image = CType(resources.GetObject("BtnExpKML.Image"), System.Drawing.Image)
        Me.BtnExpKML.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnExpKML.Location = New System.Drawing.Point(132, 253)
        Me.BtnExpKML.Name = "BtnExpKML"
        Me.BtnExpKML.Size = New System.Drawing.Size(120, 40)
        Me.BtnExpKML.TabIndex = 93
        Me.BtnExpKML.Text = "Esporta file"
        Me.BtnExpKML.UseVisualStyleBackColor = True
        '
        'ListOut
        '
        Me.ListOut.FormattingEnabled = True
        Me.ListOut.Location = New System.Drawing.Point(618, 1)
        Me.ListOut.Name = "ListOut"
        Me.ListOut.Size = New System.Drawing.Size(132, 56)
        Me.ListOut.TabIndex = 109
        Me.ListOut.Visible = False
        '
        'Panel4
        '
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel4.Controls.Add(Me.LblInfoRic)
        Me.Panel4.Controls.Add(Me.Label4)
        Me.Panel4.Controls.Add(Me.TxtNomeFileRic)
        Me.Panel4.Controls.Add(Me.BtnRicarica)
        Me.Panel4.Controls.Add(Me.BtnPasso2Ric)
        Me.Panel4.Controls.Add(Me.Label3)
        Me.Panel4.Location = New System.Drawing.Point(6, 66)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(450, 300)
        Me.Panel4.TabIndex = 106
        '
        'LblInfoRic
        '
        Me.LblInfoRic.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblInfoRic.Location = New System.Drawing.Point(6, 57)
        Me.LblInfoRic.Name = "LblInfoRic"
        Me.LblInfoRic.Size = New System.Drawing.Size(438, 190)
        Me.LblInfoRic.TabIndex = 98
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 34)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(197, 13)
        Me.Label4.TabIndex = 97
        Me.Label4.Text = "Nome del file da utilizzare per il ricarico ="
        '
        'TxtNomeFileRic
        '
        Me.TxtNomeFileRic.Location = New System.Drawing.Point(209, 30)
        Me.TxtNomeFileRic.MaxLength = 20
        Me.TxtNomeFileRic.Name = "TxtNomeFileRic"
        Me.TxtNomeFileRic.Size = New System.Drawing.Size(150, 20)
        Me.TxtNomeFileRic.TabIndex = 96
        '
        'BtnRicarica
        '
        Me.BtnRicarica.Image = CType(resources.GetObject("BtnRicarica.Image"), System.Drawing.Image)
        Me.BtnRicarica.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnRicarica.Location = New System.Drawing.Point(334, 253)
        Me.BtnRicarica.Name = "BtnRicarica"
        Me.BtnRicarica.Size = New System.Drawing.Size(110, 40)
        Me.BtnRicarica.TabIndex = 95
        Me.BtnRicarica.Text = "Ricarica"
        Me.BtnRicarica.UseVisualStyleBackColor = True
        '
        'BtnPasso2Ric
        '
        Me.BtnPasso2Ric.Image = CType(resources.GetObject("BtnPasso2Ric.Image"), System.Drawing.Image)
        Me.BtnPasso2Ric.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnPasso2Ric.Location = New System.Drawing.Point(218, 253)
        Me.BtnPasso2Ric.Name = "BtnPasso2Ric"
        Me.BtnPasso2Ric.Size = New System.Drawing.Size(110, 40)
        Me.BtnPasso2Ric.TabIndex = 94
        Me.BtnPasso2Ric.Text = "Indietro"
        Me.BtnPasso2Ric.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label3.Location = New System.Drawing.Point(6, 6)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(438, 18)
        Me.Label3.TabIndex = 92
        Me.Label3.Text = "Nome del lavoro da ricaricare"
        '
        'FrmLandStar
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(756, 373)
        Me.ControlBox = False
        Me.Controls.Add(Me.ListOut)
        Me.Controls.Add(Me.ListOutView)
        Me.Controls.Add(Me.LblOpImpExp)
        Me.Controls.Add(Me.OpEntCAD)
        Me.Controls.Add(Me.OpImpImg)
        Me.Controls.Add(Me.OpElabLib)
        Me.Controls.Add(Me.OpElimDoppie)
        Me.Controls.Add(Me.OpPuntiLandStar)
        Me.Controls.Add(Me.lbl_istruz)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.Panel4)
        Me.Name = "FrmLandStar"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Importa rilievo da CHCNAV LandStar"
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' The text is split with a carriage return and a line feed, and AutoSize lets the label grow
    ''' to show both lines.
    ''' </summary>
    Friend WithEvents lbl_istruz As System.Windows.Forms.Label
    ''' <summary>
    ''' BtnClose sits outside the step panels, so it shows on every step. With ControlBox set to
    ''' False the title bar has no close box, so this button is the close control on the form.
    ''' </summary>
    Friend WithEvents BtnClose As System.Windows.Forms.Button
    ''' <summary>
    ''' Panel1 to Panel4 share the same bounds (6,66, 450x300), so each wizard step covers the
    ''' others and their visibility decides which step shows.
    ''' </summary>
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    ''' <summary>
    ''' BtnImpFile and BtnExpKML occupy the same spot in Panel1, so one hides the other when both
    ''' are visible.
    ''' </summary>
    Friend WithEvents BtnImpFile As System.Windows.Forms.Button
    Friend WithEvents LblTit1 As System.Windows.Forms.Label
    Friend WithEvents BtnAvanti1 As System.Windows.Forms.Button
    ''' <summary>
    ''' ListaTablet, ListaMemorie and ListaRilievi set HideSelection to False, so the chosen item
    ''' stays highlighted when focus moves to a button such as Avanti.
    ''' </summary>
    Friend WithEvents ListaTablet As System.Windows.Forms.ListView
    Friend WithEvents BtnGetDevice As System.Windows.Forms.Button
    ''' <summary>
    ''' Panel1 was added to the form first, then Panel3, Panel2 and Panel4, so the z-order follows
    ''' that sequence. If more than one panel is visible, the one added earliest is drawn in front.
    ''' </summary>
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents BtnImp As System.Windows.Forms.Button
    Friend WithEvents BtnIndietro3 As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ListaRilievi As System.Windows.Forms.ListView
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents BtnIndietro2 As System.Windows.Forms.Button
    Friend WithEvents BtnAvanti2 As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ListaMemorie As System.Windows.Forms.ListView
    ''' <summary>
    ''' The images are keyed "tablet", "disco" and "rilievo_landstar" at indices 0, 1 and 2.
    ''' Reordering the AddRange array changes what each index shows but not what each key shows.
    ''' </summary>
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' The option boxes are stacked at y 90, 113, 136, 159 and 182. Their TabIndex values 94, 95,
    ''' 98, 99 and 100 send focus to OpElabLib, the bottom box, before OpImpImg and OpEntCAD.
    ''' </summary>
    Friend WithEvents OpPuntiLandStar As System.Windows.Forms.CheckBox
    Friend WithEvents OpElimDoppie As System.Windows.Forms.CheckBox
    Friend WithEvents OpElabLib As System.Windows.Forms.CheckBox
    Friend WithEvents OpImpImg As System.Windows.Forms.CheckBox
    Friend WithEvents OpEntCAD As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' ListOutView overlaps the area of the import option checkboxes, so it can cover them.
    ''' </summary>
    Friend WithEvents ListOutView As System.Windows.Forms.ListView
    ''' <summary>
    ''' The label matches ListOutView's 290-pixel width and sits just above it at y 66.
    ''' </summary>
    Friend WithEvents LblOpImpExp As System.Windows.Forms.Label
    Friend WithEvents BtnExpKML As System.Windows.Forms.Button
    ''' <summary>
    ''' Hidden at design time; it never shows unless its visibility is changed.
    ''' </summary>
    Friend WithEvents ListOut As System.Windows.Forms.ListBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    ''' <summary>
    ''' The label has no design-time text, so its 438x190 bordered area stays blank until code fills
    ''' it.
    ''' </summary>
    Friend WithEvents LblInfoRic As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    ''' <summary>
    ''' MaxLength caps what the user types at 20 characters, but not text assigned from code.
    ''' </summary>
    Friend WithEvents TxtNomeFileRic As System.Windows.Forms.TextBox
    ''' <summary>
    ''' BtnRicarica and BtnPasso2Ric take the same spots as the Avanti and Indietro buttons of the
    ''' other panels, so forward and back stay in place from step to step.
    ''' </summary>
    Friend WithEvents BtnRicarica As System.Windows.Forms.Button
    Friend WithEvents BtnPasso2Ric As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
End Class
