<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCloudComp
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmCloudComp))
        Me.btn_annulla = New System.Windows.Forms.Button()
        Me.BtnCalcNormali = New System.Windows.Forms.Button()
        Me.TxtRaggioDist = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BtnCalcTerreno = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.OpCSF_Flat = New System.Windows.Forms.RadioButton()
        Me.OpCSF_Relief = New System.Windows.Forms.RadioButton()
        Me.OpCSF_Slope = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtCSF_Risol = New System.Windows.Forms.TextBox()
        Me.BtnRiduciNuv = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxtDistMin = New System.Windows.Forms.TextBox()
        Me.BtnFiltroSOR = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxtPtiDitMed = New System.Windows.Forms.TextBox()
        Me.BtnElimDup = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxtDistMinDup = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxtNoiseSfera = New System.Windows.Forms.TextBox()
        Me.BtnFiltroNoise = New System.Windows.Forms.Button()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.PanelNoise = New System.Windows.Forms.Panel()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TxtNoisePunti = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.OpNoiseVicini = New System.Windows.Forms.RadioButton()
        Me.OpNoiseSfera = New System.Windows.Forms.RadioButton()
        Me.lbl_info = New System.Windows.Forms.Label()
        Me.PanelNormali = New System.Windows.Forms.Panel()
        Me.PanelCSF = New System.Windows.Forms.Panel()
        Me.TxtCSF_OffSet = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.LblIstruz = New System.Windows.Forms.Label()
        Me.PanelDuplicati = New System.Windows.Forms.Panel()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.PanelRiduci = New System.Windows.Forms.Panel()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.PanelSOR = New System.Windows.Forms.Panel()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.PanelFine = New System.Windows.Forms.Panel()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.lbl_img = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.PanelC2M_DIST = New System.Windows.Forms.Panel()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TxtDMaxC2M_DIST = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.BtnC2M_DIST = New System.Windows.Forms.Button()
        Me.PanelNoise.SuspendLayout()
        Me.PanelNormali.SuspendLayout()
        Me.PanelCSF.SuspendLayout()
        Me.PanelDuplicati.SuspendLayout()
        Me.PanelRiduci.SuspendLayout()
        Me.PanelSOR.SuspendLayout()
        Me.PanelFine.SuspendLayout()
        Me.PanelC2M_DIST.SuspendLayout()
        Me.SuspendLayout()
        '
        'btn_annulla
        '
        Me.btn_annulla.Image = CType(resources.GetObject("btn_annulla.Image"), System.Drawing.Image)
        Me.btn_annulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_annulla.Location = New System.Drawing.Point(339, 238)
        Me.btn_annulla.Name = "btn_annulla"
        Me.btn_annulla.Size = New System.Drawing.Size(120, 40)
        Me.btn_annulla.TabIndex = 61
        Me.btn_annulla.Text = "C&hiudi"
        Me.btn_annulla.UseVisualStyleBackColor = True
        '
        'BtnCalcNormali
        '
        Me.BtnCalcNormali.Location = New System.Drawing.Point(310, 80)
        Me.BtnCalcNormali.Name = "BtnCalcNormali"
        Me.BtnCalcNormali.Size = New System.Drawing.Size(130, 40)
        Me.BtnCalcNormali.TabIndex = 62
        Me.BtnCalcNormali.Text = "Calcola normali"
        Me.BtnCalcNormali.UseVisualStyleBackColor = True
        '
        'TxtRaggioDist
        '
        Me.TxtRaggioDist.Location = New System.Drawing.Point(245, 9)
        Me.TxtRaggioDist.Name = "TxtRaggioDist"
        Me.TxtRaggioDist.Size = New System.Drawing.Size(87, 20)
        Me.TxtRaggioDist.TabIndex = 63
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(10, 12)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(229, 13)
        Me.Label1.TabIndex = 64
        Me.Label1.Text = "Raggio entro il quale considerare i punti vicini ="
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(103, 37)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(229, 13)
        Me.Label2.TabIndex = 65
        Me.Label2.Text = "( Stimato in base alla distanza media tra i punti )"
        '
        'BtnCalcTerreno
        '
        Me.BtnCalcTerreno.Location = New System.Drawing.Point(310, 80)
        Me.BtnCalcTerreno.Name = "BtnCalcTerreno"
        Me.BtnCalcTerreno.Size = New System.Drawing.Size(130, 40)
        Me.BtnCalcTerreno.TabIndex = 66
        Me.BtnCalcTerreno.Text = "Estrai terreno"
        Me.BtnCalcTerreno.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(10, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(106, 13)
        Me.Label3.TabIndex = 67
        Me.Label3.Text = "Orografia del terreno:"
        '
        'OpCSF_Flat
        '
        Me.OpCSF_Flat.AutoSize = True
        Me.OpCSF_Flat.Checked = True
        Me.OpCSF_Flat.Location = New System.Drawing.Point(16, 33)
        Me.OpCSF_Flat.Name = "OpCSF_Flat"
        Me.OpCSF_Flat.Size = New System.Drawing.Size(61, 17)
        Me.OpCSF_Flat.TabIndex = 68
        Me.OpCSF_Flat.TabStop = True
        Me.OpCSF_Flat.Text = "Pianura"
        Me.OpCSF_Flat.UseVisualStyleBackColor = True
        '
        'OpCSF_Relief
        '
        Me.OpCSF_Relief.AutoSize = True
        Me.OpCSF_Relief.Location = New System.Drawing.Point(106, 33)
        Me.OpCSF_Relief.Name = "OpCSF_Relief"
        Me.OpCSF_Relief.Size = New System.Drawing.Size(56, 17)
        Me.OpCSF_Relief.TabIndex = 69
        Me.OpCSF_Relief.Text = "Collina"
        Me.OpCSF_Relief.UseVisualStyleBackColor = True
        '
        'OpCSF_Slope
        '
        Me.OpCSF_Slope.AutoSize = True
        Me.OpCSF_Slope.Location = New System.Drawing.Point(196, 33)
        Me.OpCSF_Slope.Name = "OpCSF_Slope"
        Me.OpCSF_Slope.Size = New System.Drawing.Size(73, 17)
        Me.OpCSF_Slope.TabIndex = 70
        Me.OpCSF_Slope.Text = "Montagna"
        Me.OpCSF_Slope.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(16, 103)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(156, 13)
        Me.Label4.TabIndex = 72
        Me.Label4.Text = "Maglia griglia di interpolazione ="
        '
        'TxtCSF_Risol
        '
        Me.TxtCSF_Risol.Location = New System.Drawing.Point(188, 100)
        Me.TxtCSF_Risol.Name = "TxtCSF_Risol"
        Me.TxtCSF_Risol.Size = New System.Drawing.Size(87, 20)
        Me.TxtCSF_Risol.TabIndex = 71
        Me.TxtCSF_Risol.Text = "2.0"
        '
        'BtnRiduciNuv
        '
        Me.BtnRiduciNuv.Location = New System.Drawing.Point(310, 80)
        Me.BtnRiduciNuv.Name = "BtnRiduciNuv"
        Me.BtnRiduciNuv.Size = New System.Drawing.Size(130, 40)
        Me.BtnRiduciNuv.TabIndex = 73
        Me.BtnRiduciNuv.Text = "Riduci nuvola"
        Me.BtnRiduciNuv.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(10, 12)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(138, 13)
        Me.Label5.TabIndex = 75
        Me.Label5.Text = "Distanza minima tra i punti ="
        '
        'TxtDistMin
        '
        Me.TxtDistMin.Location = New System.Drawing.Point(152, 9)
        Me.TxtDistMin.Name = "TxtDistMin"
        Me.TxtDistMin.Size = New System.Drawing.Size(87, 20)
        Me.TxtDistMin.TabIndex = 74
        Me.TxtDistMin.Text = "0.5"
        '
        'BtnFiltroSOR
        '
        Me.BtnFiltroSOR.Location = New System.Drawing.Point(310, 80)
        Me.BtnFiltroSOR.Name = "BtnFiltroSOR"
        Me.BtnFiltroSOR.Size = New System.Drawing.Size(130, 40)
        Me.BtnFiltroSOR.TabIndex = 76
        Me.BtnFiltroSOR.Text = "Pulisci nuvola (SOR)"
        Me.BtnFiltroSOR.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(10, 12)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(197, 13)
        Me.Label6.TabIndex = 78
        Me.Label6.Text = "Numero punti per stima distanza media ="
        '
        'TxtPtiDitMed
        '
        Me.TxtPtiDitMed.Location = New System.Drawing.Point(213, 8)
        Me.TxtPtiDitMed.Name = "TxtPtiDitMed"
        Me.TxtPtiDitMed.Size = New System.Drawing.Size(87, 20)
        Me.TxtPtiDitMed.TabIndex = 77
        Me.TxtPtiDitMed.Text = "6"
        '
        'BtnElimDup
        '
        Me.BtnElimDup.Location = New System.Drawing.Point(310, 80)
        Me.BtnElimDup.Name = "BtnElimDup"
        Me.BtnElimDup.Size = New System.Drawing.Size(130, 40)
        Me.BtnElimDup.TabIndex = 79
        Me.BtnElimDup.Text = "Elimina duplicati"
        Me.BtnElimDup.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(10, 12)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(118, 13)
        Me.Label7.TabIndex = 81
        Me.Label7.Text = "Distanza minima punti ="
        '
        'TxtDistMinDup
        '
        Me.TxtDistMinDup.Location = New System.Drawing.Point(134, 9)
        Me.TxtDistMinDup.Name = "TxtDistMinDup"
        Me.TxtDistMinDup.Size = New System.Drawing.Size(87, 20)
        Me.TxtDistMinDup.TabIndex = 80
        Me.TxtDistMinDup.Text = "0.05"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(32, 54)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(76, 13)
        Me.Label8.TabIndex = 84
        Me.Label8.Text = "Raggio sfera ="
        '
        'TxtNoiseSfera
        '
        Me.TxtNoiseSfera.Location = New System.Drawing.Point(114, 51)
        Me.TxtNoiseSfera.Name = "TxtNoiseSfera"
        Me.TxtNoiseSfera.Size = New System.Drawing.Size(87, 20)
        Me.TxtNoiseSfera.TabIndex = 83
        '
        'BtnFiltroNoise
        '
        Me.BtnFiltroNoise.Location = New System.Drawing.Point(310, 80)
        Me.BtnFiltroNoise.Name = "BtnFiltroNoise"
        Me.BtnFiltroNoise.Size = New System.Drawing.Size(130, 40)
        Me.BtnFiltroNoise.TabIndex = 82
        Me.BtnFiltroNoise.Text = "Riduci rumore"
        Me.BtnFiltroNoise.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(207, 54)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(229, 13)
        Me.Label9.TabIndex = 85
        Me.Label9.Text = "( Stimato in base alla distanza media tra i punti )"
        '
        'PanelNoise
        '
        Me.PanelNoise.Controls.Add(Me.Label11)
        Me.PanelNoise.Controls.Add(Me.TxtNoisePunti)
        Me.PanelNoise.Controls.Add(Me.Label10)
        Me.PanelNoise.Controls.Add(Me.OpNoiseVicini)
        Me.PanelNoise.Controls.Add(Me.OpNoiseSfera)
        Me.PanelNoise.Controls.Add(Me.BtnFiltroNoise)
        Me.PanelNoise.Controls.Add(Me.Label9)
        Me.PanelNoise.Controls.Add(Me.TxtNoiseSfera)
        Me.PanelNoise.Controls.Add(Me.Label8)
        Me.PanelNoise.Location = New System.Drawing.Point(9, 65)
        Me.PanelNoise.Name = "PanelNoise"
        Me.PanelNoise.Size = New System.Drawing.Size(450, 130)
        Me.PanelNoise.TabIndex = 86
        Me.PanelNoise.Visible = False
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(10, 9)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(126, 13)
        Me.Label11.TabIndex = 90
        Me.Label11.Text = "METODO DI CALCOLO :"
        '
        'TxtNoisePunti
        '
        Me.TxtNoisePunti.Location = New System.Drawing.Point(117, 104)
        Me.TxtNoisePunti.Name = "TxtNoisePunti"
        Me.TxtNoisePunti.Size = New System.Drawing.Size(87, 20)
        Me.TxtNoisePunti.TabIndex = 88
        Me.TxtNoisePunti.Text = "6"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(32, 107)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(79, 13)
        Me.Label10.TabIndex = 89
        Me.Label10.Text = "Numero punti ="
        '
        'OpNoiseVicini
        '
        Me.OpNoiseVicini.AutoSize = True
        Me.OpNoiseVicini.Location = New System.Drawing.Point(16, 83)
        Me.OpNoiseVicini.Name = "OpNoiseVicini"
        Me.OpNoiseVicini.Size = New System.Drawing.Size(169, 17)
        Me.OpNoiseVicini.TabIndex = 87
        Me.OpNoiseVicini.Text = "Numero massimo di punti vicini"
        Me.OpNoiseVicini.UseVisualStyleBackColor = True
        '
        'OpNoiseSfera
        '
        Me.OpNoiseSfera.AutoSize = True
        Me.OpNoiseSfera.Checked = True
        Me.OpNoiseSfera.Location = New System.Drawing.Point(16, 28)
        Me.OpNoiseSfera.Name = "OpNoiseSfera"
        Me.OpNoiseSfera.Size = New System.Drawing.Size(174, 17)
        Me.OpNoiseSfera.TabIndex = 86
        Me.OpNoiseSfera.TabStop = True
        Me.OpNoiseSfera.Text = "Punti vicini in base alla distanza"
        Me.OpNoiseSfera.UseVisualStyleBackColor = True
        '
        'lbl_info
        '
        Me.lbl_info.BackColor = System.Drawing.Color.Transparent
        Me.lbl_info.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_info.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbl_info.Location = New System.Drawing.Point(65, 17)
        Me.lbl_info.Name = "lbl_info"
        Me.lbl_info.Size = New System.Drawing.Size(390, 32)
        Me.lbl_info.TabIndex = 87
        Me.lbl_info.Text = "Informazioni sul comando ..."
        '
        'PanelNormali
        '
        Me.PanelNormali.Controls.Add(Me.BtnCalcNormali)
        Me.PanelNormali.Controls.Add(Me.TxtRaggioDist)
        Me.PanelNormali.Controls.Add(Me.Label1)
        Me.PanelNormali.Controls.Add(Me.Label2)
        Me.PanelNormali.Location = New System.Drawing.Point(9, 65)
        Me.PanelNormali.Name = "PanelNormali"
        Me.PanelNormali.Size = New System.Drawing.Size(450, 130)
        Me.PanelNormali.TabIndex = 88
        Me.PanelNormali.Visible = False
        '
        'PanelCSF
        '
        Me.PanelCSF.Controls.Add(Me.TxtCSF_OffSet)
        Me.PanelCSF.Controls.Add(Me.Label17)
        Me.PanelCSF.Controls.Add(Me.TxtCSF_Risol)
        Me.PanelCSF.Controls.Add(Me.Label3)
        Me.PanelCSF.Controls.Add(Me.OpCSF_Flat)
        Me.PanelCSF.Controls.Add(Me.OpCSF_Relief)
        Me.PanelCSF.Controls.Add(Me.OpCSF_Slope)
        Me.PanelCSF.Controls.Add(Me.Label4)
        Me.PanelCSF.Controls.Add(Me.BtnCalcTerreno)
        Me.PanelCSF.Location = New System.Drawing.Point(9, 65)
        Me.PanelCSF.Name = "PanelCSF"
        Me.PanelCSF.Size = New System.Drawing.Size(450, 130)
        Me.PanelCSF.TabIndex = 89
        Me.PanelCSF.Visible = False
        '
        'TxtCSF_OffSet
        '
        Me.TxtCSF_OffSet.Location = New System.Drawing.Point(188, 70)
        Me.TxtCSF_OffSet.Name = "TxtCSF_OffSet"
        Me.TxtCSF_OffSet.Size = New System.Drawing.Size(87, 20)
        Me.TxtCSF_OffSet.TabIndex = 73
        Me.TxtCSF_OffSet.Text = "0.5"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(16, 73)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(169, 13)
        Me.Label17.TabIndex = 74
        Me.Label17.Text = "Soglia (altezza) massima di taglio ="
        '
        'LblIstruz
        '
        Me.LblIstruz.BackColor = System.Drawing.SystemColors.Info
        Me.LblIstruz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblIstruz.Location = New System.Drawing.Point(9, 198)
        Me.LblIstruz.Name = "LblIstruz"
        Me.LblIstruz.Size = New System.Drawing.Size(450, 32)
        Me.LblIstruz.TabIndex = 90
        Me.LblIstruz.Text = "Durante l'elaborazione si potrà continuare ad utilizzare il programma.¤Terminato i" & _
    "l calcolo comparirà una finestra di avviso."
        Me.LblIstruz.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PanelDuplicati
        '
        Me.PanelDuplicati.Controls.Add(Me.Label12)
        Me.PanelDuplicati.Controls.Add(Me.BtnElimDup)
        Me.PanelDuplicati.Controls.Add(Me.TxtDistMinDup)
        Me.PanelDuplicati.Controls.Add(Me.Label7)
        Me.PanelDuplicati.Location = New System.Drawing.Point(9, 65)
        Me.PanelDuplicati.Name = "PanelDuplicati"
        Me.PanelDuplicati.Size = New System.Drawing.Size(450, 130)
        Me.PanelDuplicati.TabIndex = 91
        Me.PanelDuplicati.Visible = False
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(10, 37)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(296, 13)
        Me.Label12.TabIndex = 82
        Me.Label12.Text = "( Distanza entro la quale 2 punti sono considerati coincidenti )"
        '
        'PanelRiduci
        '
        Me.PanelRiduci.Controls.Add(Me.Label13)
        Me.PanelRiduci.Controls.Add(Me.BtnRiduciNuv)
        Me.PanelRiduci.Controls.Add(Me.TxtDistMin)
        Me.PanelRiduci.Controls.Add(Me.Label5)
        Me.PanelRiduci.Location = New System.Drawing.Point(9, 65)
        Me.PanelRiduci.Name = "PanelRiduci"
        Me.PanelRiduci.Size = New System.Drawing.Size(450, 130)
        Me.PanelRiduci.TabIndex = 92
        Me.PanelRiduci.Visible = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(10, 37)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(276, 13)
        Me.Label13.TabIndex = 83
        Me.Label13.Text = "( Distanza sotto la quale 2 punti non possono coesistere )"
        '
        'PanelSOR
        '
        Me.PanelSOR.Controls.Add(Me.Label14)
        Me.PanelSOR.Controls.Add(Me.BtnFiltroSOR)
        Me.PanelSOR.Controls.Add(Me.TxtPtiDitMed)
        Me.PanelSOR.Controls.Add(Me.Label6)
        Me.PanelSOR.Location = New System.Drawing.Point(9, 65)
        Me.PanelSOR.Name = "PanelSOR"
        Me.PanelSOR.Size = New System.Drawing.Size(450, 130)
        Me.PanelSOR.TabIndex = 93
        Me.PanelSOR.Visible = False
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(10, 35)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(423, 45)
        Me.Label14.TabIndex = 79
        Me.Label14.Text = "( La distanza media tra i punti sarà utilizzata per stimare statisticamente quali " & _
    "punti appartengono effettivamente alla nuvola e quali sono frutto di erroti di el" & _
    "aborazione e/o rumore )"
        '
        'PanelFine
        '
        Me.PanelFine.Controls.Add(Me.Label16)
        Me.PanelFine.Controls.Add(Me.lbl_img)
        Me.PanelFine.Controls.Add(Me.Label15)
        Me.PanelFine.Location = New System.Drawing.Point(9, 65)
        Me.PanelFine.Name = "PanelFine"
        Me.PanelFine.Size = New System.Drawing.Size(450, 166)
        Me.PanelFine.TabIndex = 94
        Me.PanelFine.Visible = False
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label16.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label16.Location = New System.Drawing.Point(14, 47)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(245, 25)
        Me.Label16.TabIndex = 2
        Me.Label16.Text = "Elaborazione terminata !"
        '
        'lbl_img
        '
        Me.lbl_img.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lbl_img.Image = CType(resources.GetObject("lbl_img.Image"), System.Drawing.Image)
        Me.lbl_img.Location = New System.Drawing.Point(300, 12)
        Me.lbl_img.Name = "lbl_img"
        Me.lbl_img.Size = New System.Drawing.Size(107, 96)
        Me.lbl_img.TabIndex = 1
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.SystemColors.Info
        Me.Label15.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Label15.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label15.Location = New System.Drawing.Point(4, 116)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(442, 45)
        Me.Label15.TabIndex = 0
        Me.Label15.Text = "Chiudere questa finestra (Pulsante 'Chiudi')¤Andare nel menu Nuvole -> Cloud Comp" & _
    "are -> Importa elaborazione"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PanelC2M_DIST
        '
        Me.PanelC2M_DIST.Controls.Add(Me.Label19)
        Me.PanelC2M_DIST.Controls.Add(Me.TxtDMaxC2M_DIST)
        Me.PanelC2M_DIST.Controls.Add(Me.Label18)
        Me.PanelC2M_DIST.Controls.Add(Me.BtnC2M_DIST)
        Me.PanelC2M_DIST.Location = New System.Drawing.Point(9, 65)
        Me.PanelC2M_DIST.Name = "PanelC2M_DIST"
        Me.PanelC2M_DIST.Size = New System.Drawing.Size(450, 130)
        Me.PanelC2M_DIST.TabIndex = 95
        Me.PanelC2M_DIST.Visible = False
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(196, 33)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(237, 13)
        Me.Label19.TabIndex = 81
        Me.Label19.Text = "( 0 per calcolo automatico sui punti della nuvola )"
        '
        'TxtDMaxC2M_DIST
        '
        Me.TxtDMaxC2M_DIST.Location = New System.Drawing.Point(202, 8)
        Me.TxtDMaxC2M_DIST.Name = "TxtDMaxC2M_DIST"
        Me.TxtDMaxC2M_DIST.Size = New System.Drawing.Size(87, 20)
        Me.TxtDMaxC2M_DIST.TabIndex = 79
        Me.TxtDMaxC2M_DIST.Text = "0"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(10, 12)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(186, 13)
        Me.Label18.TabIndex = 80
        Me.Label18.Text = "Distanza massima tra nuvola e DTM ="
        '
        'BtnC2M_DIST
        '
        Me.BtnC2M_DIST.Location = New System.Drawing.Point(310, 80)
        Me.BtnC2M_DIST.Name = "BtnC2M_DIST"
        Me.BtnC2M_DIST.Size = New System.Drawing.Size(130, 40)
        Me.BtnC2M_DIST.TabIndex = 76
        Me.BtnC2M_DIST.Text = "Confronta nuvola con DTM"
        Me.BtnC2M_DIST.UseVisualStyleBackColor = True
        '
        'FrmCloudComp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(465, 283)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbl_info)
        Me.Controls.Add(Me.btn_annulla)
        Me.Controls.Add(Me.PanelFine)
        Me.Controls.Add(Me.PanelC2M_DIST)
        Me.Controls.Add(Me.PanelSOR)
        Me.Controls.Add(Me.PanelRiduci)
        Me.Controls.Add(Me.PanelDuplicati)
        Me.Controls.Add(Me.PanelNormali)
        Me.Controls.Add(Me.PanelCSF)
        Me.Controls.Add(Me.PanelNoise)
        Me.Controls.Add(Me.LblIstruz)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmCloudComp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Elaborazioni con Cloud Compare"
        Me.PanelNoise.ResumeLayout(False)
        Me.PanelNoise.PerformLayout()
        Me.PanelNormali.ResumeLayout(False)
        Me.PanelNormali.PerformLayout()
        Me.PanelCSF.ResumeLayout(False)
        Me.PanelCSF.PerformLayout()
        Me.PanelDuplicati.ResumeLayout(False)
        Me.PanelDuplicati.PerformLayout()
        Me.PanelRiduci.ResumeLayout(False)
        Me.PanelRiduci.PerformLayout()
        Me.PanelSOR.ResumeLayout(False)
        Me.PanelSOR.PerformLayout()
        Me.PanelFine.ResumeLayout(False)
        Me.PanelFine.PerformLayout()
        Me.PanelC2M_DIST.ResumeLayout(False)
        Me.PanelC2M_DIST.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btn_annulla As System.Windows.Forms.Button
    Friend WithEvents BtnCalcNormali As System.Windows.Forms.Button
    Friend WithEvents TxtRaggioDist As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BtnCalcTerreno As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents OpCSF_Flat As System.Windows.Forms.RadioButton
    Friend WithEvents OpCSF_Relief As System.Windows.Forms.RadioButton
    Friend WithEvents OpCSF_Slope As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtCSF_Risol As System.Windows.Forms.TextBox
    Friend WithEvents BtnRiduciNuv As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TxtDistMin As System.Windows.Forms.TextBox
    Friend WithEvents BtnFiltroSOR As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxtPtiDitMed As System.Windows.Forms.TextBox
    Friend WithEvents BtnElimDup As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents TxtDistMinDup As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TxtNoiseSfera As System.Windows.Forms.TextBox
    Friend WithEvents BtnFiltroNoise As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents PanelNoise As System.Windows.Forms.Panel
    Friend WithEvents TxtNoisePunti As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents OpNoiseVicini As System.Windows.Forms.RadioButton
    Friend WithEvents OpNoiseSfera As System.Windows.Forms.RadioButton
    Friend WithEvents lbl_info As System.Windows.Forms.Label
    Friend WithEvents PanelNormali As System.Windows.Forms.Panel
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents PanelCSF As System.Windows.Forms.Panel
    Friend WithEvents LblIstruz As System.Windows.Forms.Label
    Friend WithEvents PanelDuplicati As System.Windows.Forms.Panel
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents PanelRiduci As System.Windows.Forms.Panel
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents PanelSOR As System.Windows.Forms.Panel
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents PanelFine As System.Windows.Forms.Panel
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents lbl_img As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents TxtCSF_OffSet As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents PanelC2M_DIST As System.Windows.Forms.Panel
    Friend WithEvents BtnC2M_DIST As System.Windows.Forms.Button
    Friend WithEvents TxtDMaxC2M_DIST As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Label19 As System.Windows.Forms.Label
End Class
