<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTAFWeb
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTAFWeb))
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.ListDis = New System.Windows.Forms.ListView()
        Me.lbl_archivio = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ProgBar = New System.Windows.Forms.ProgressBar()
        Me.ListProv = New System.Windows.Forms.ListBox()
        Me.TxtCodeCom = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.ListURL = New System.Windows.Forms.ListBox()
        Me.BtnImpComune = New System.Windows.Forms.Button()
        Me.OpTafRTAA = New System.Windows.Forms.CheckBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btn_edita = New System.Windows.Forms.Button()
        Me.btn_importa = New System.Windows.Forms.Button()
        Me.btn_elimina = New System.Windows.Forms.Button()
        Me.btnDownload = New System.Windows.Forms.Button()
        Me.BtnSelCode = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(332, 22)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(80, 13)
        Me.Label8.TabIndex = 54
        Me.Label8.Text = "Lista Province :"
        '
        'Label7
        '
        Me.Label7.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label7.Location = New System.Drawing.Point(6, 6)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(320, 15)
        Me.Label7.TabIndex = 49
        Me.Label7.Text = " Archivi dei file TAF in memoria"
        '
        'ListDis
        '
        Me.ListDis.HideSelection = False
        Me.ListDis.Location = New System.Drawing.Point(6, 24)
        Me.ListDis.Name = "ListDis"
        Me.ListDis.Size = New System.Drawing.Size(320, 298)
        Me.ListDis.TabIndex = 48
        Me.ListDis.UseCompatibleStateImageBehavior = False
        '
        'lbl_archivio
        '
        Me.lbl_archivio.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.lbl_archivio.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.lbl_archivio.Location = New System.Drawing.Point(335, 6)
        Me.lbl_archivio.Name = "lbl_archivio"
        Me.lbl_archivio.Size = New System.Drawing.Size(200, 15)
        Me.lbl_archivio.TabIndex = 47
        Me.lbl_archivio.Text = "Download da Internet"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(456, 358)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(79, 13)
        Me.Label5.TabIndex = 46
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(332, 358)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(123, 13)
        Me.Label6.TabIndex = 45
        Me.Label6.Text = "Percentuale Completata:"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(450, 345)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 13)
        Me.Label4.TabIndex = 44
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(450, 332)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(85, 13)
        Me.Label3.TabIndex = 43
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(332, 345)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(112, 13)
        Me.Label2.TabIndex = 42
        Me.Label2.Text = "Dimensioni Scaricate: "
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(332, 332)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 13)
        Me.Label1.TabIndex = 41
        Me.Label1.Text = "Dimensioni totali: "
        '
        'ProgBar
        '
        Me.ProgBar.Location = New System.Drawing.Point(335, 305)
        Me.ProgBar.Name = "ProgBar"
        Me.ProgBar.Size = New System.Drawing.Size(200, 20)
        Me.ProgBar.TabIndex = 40
        '
        'ListProv
        '
        Me.ListProv.FormattingEnabled = True
        Me.ListProv.Location = New System.Drawing.Point(335, 38)
        Me.ListProv.Name = "ListProv"
        Me.ListProv.Size = New System.Drawing.Size(200, 212)
        Me.ListProv.TabIndex = 38
        '
        'TxtCodeCom
        '
        Me.TxtCodeCom.Location = New System.Drawing.Point(167, 406)
        Me.TxtCodeCom.MaxLength = 6
        Me.TxtCodeCom.Name = "TxtCodeCom"
        Me.TxtCodeCom.Size = New System.Drawing.Size(55, 20)
        Me.TxtCodeCom.TabIndex = 55
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.BackColor = System.Drawing.Color.Transparent
        Me.Label9.Location = New System.Drawing.Point(12, 410)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(149, 13)
        Me.Label9.TabIndex = 56
        Me.Label9.Text = "Codice Comune da importare :"
        '
        'ListURL
        '
        Me.ListURL.FormattingEnabled = True
        Me.ListURL.Location = New System.Drawing.Point(599, 22)
        Me.ListURL.Name = "ListURL"
        Me.ListURL.Size = New System.Drawing.Size(116, 238)
        Me.ListURL.TabIndex = 57
        Me.ListURL.Visible = False
        '
        'BtnImpComune
        '
        Me.BtnImpComune.Image = CType(resources.GetObject("BtnImpComune.Image"), System.Drawing.Image)
        Me.BtnImpComune.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnImpComune.Location = New System.Drawing.Point(360, 396)
        Me.BtnImpComune.Name = "BtnImpComune"
        Me.BtnImpComune.Size = New System.Drawing.Size(175, 40)
        Me.BtnImpComune.TabIndex = 58
        Me.BtnImpComune.Text = "Importa PF su archivio"
        Me.BtnImpComune.UseVisualStyleBackColor = True
        '
        'OpTafRTAA
        '
        Me.OpTafRTAA.AutoSize = True
        Me.OpTafRTAA.Location = New System.Drawing.Point(15, 377)
        Me.OpTafRTAA.Name = "OpTafRTAA"
        Me.OpTafRTAA.Size = New System.Drawing.Size(215, 17)
        Me.OpTafRTAA.TabIndex = 59
        Me.OpTafRTAA.Text = "Importa TAF regione Trentino Alto Adige"
        Me.OpTafRTAA.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(415, 442)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(120, 40)
        Me.btnClose.TabIndex = 53
        Me.btnClose.Text = "C&hiudi"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btn_edita
        '
        Me.btn_edita.Image = CType(resources.GetObject("btn_edita.Image"), System.Drawing.Image)
        Me.btn_edita.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_edita.Location = New System.Drawing.Point(224, 331)
        Me.btn_edita.Name = "btn_edita"
        Me.btn_edita.Size = New System.Drawing.Size(100, 40)
        Me.btn_edita.TabIndex = 52
        Me.btn_edita.Text = "E&dita"
        Me.btn_edita.UseVisualStyleBackColor = True
        '
        'btn_importa
        '
        Me.btn_importa.Image = CType(resources.GetObject("btn_importa.Image"), System.Drawing.Image)
        Me.btn_importa.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_importa.Location = New System.Drawing.Point(6, 331)
        Me.btn_importa.Name = "btn_importa"
        Me.btn_importa.Size = New System.Drawing.Size(100, 40)
        Me.btn_importa.TabIndex = 51
        Me.btn_importa.Text = "&Carica file"
        Me.btn_importa.UseVisualStyleBackColor = True
        '
        'btn_elimina
        '
        Me.btn_elimina.Image = CType(resources.GetObject("btn_elimina.Image"), System.Drawing.Image)
        Me.btn_elimina.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_elimina.Location = New System.Drawing.Point(116, 331)
        Me.btn_elimina.Name = "btn_elimina"
        Me.btn_elimina.Size = New System.Drawing.Size(100, 40)
        Me.btn_elimina.TabIndex = 50
        Me.btn_elimina.Text = "&Elimina"
        Me.btn_elimina.UseVisualStyleBackColor = True
        '
        'btnDownload
        '
        Me.btnDownload.Image = CType(resources.GetObject("btnDownload.Image"), System.Drawing.Image)
        Me.btnDownload.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnDownload.Location = New System.Drawing.Point(335, 259)
        Me.btnDownload.Name = "btnDownload"
        Me.btnDownload.Size = New System.Drawing.Size(200, 40)
        Me.btnDownload.TabIndex = 39
        Me.btnDownload.Text = "&Scarica file TAF"
        Me.btnDownload.UseVisualStyleBackColor = True
        '
        'BtnSelCode
        '
        Me.BtnSelCode.Location = New System.Drawing.Point(228, 396)
        Me.BtnSelCode.Name = "BtnSelCode"
        Me.BtnSelCode.Size = New System.Drawing.Size(126, 40)
        Me.BtnSelCode.TabIndex = 61
        Me.BtnSelCode.Text = "Seleziona codice"
        Me.BtnSelCode.UseVisualStyleBackColor = True
        '
        'frmTAFWeb
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(542, 488)
        Me.Controls.Add(Me.BtnSelCode)
        Me.Controls.Add(Me.OpTafRTAA)
        Me.Controls.Add(Me.BtnImpComune)
        Me.Controls.Add(Me.ListURL)
        Me.Controls.Add(Me.Label9)
        Me.Controls.Add(Me.TxtCodeCom)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btn_edita)
        Me.Controls.Add(Me.btn_importa)
        Me.Controls.Add(Me.btn_elimina)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.ListDis)
        Me.Controls.Add(Me.lbl_archivio)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgBar)
        Me.Controls.Add(Me.btnDownload)
        Me.Controls.Add(Me.ListProv)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTAFWeb"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Gestione archivi TAF"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label8 As Label
    Friend WithEvents btnClose As Button
    Friend WithEvents btn_edita As Button
    Friend WithEvents btn_importa As Button
    Friend WithEvents btn_elimina As Button
    Friend WithEvents Label7 As Label
    Friend WithEvents ListDis As ListView
    Friend WithEvents lbl_archivio As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents Label1 As Label
    Friend WithEvents ProgBar As ProgressBar
    Friend WithEvents btnDownload As Button
    Friend WithEvents ListProv As ListBox
    Friend WithEvents TxtCodeCom As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents ListURL As ListBox
    Friend WithEvents BtnImpComune As Button
    Friend WithEvents OpTafRTAA As CheckBox
    Friend WithEvents BtnSelCode As Button
End Class
