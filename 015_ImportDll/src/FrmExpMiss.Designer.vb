<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmExpMiss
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmExpMiss))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LblTit1 = New System.Windows.Forms.Label()
        Me.BtnAvanti1 = New System.Windows.Forms.Button()
        Me.ListaTablet = New System.Windows.Forms.ListView()
        Me.BtnGetDevice = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.BtnIndietro2 = New System.Windows.Forms.Button()
        Me.BtnCarica = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ListaMemorie = New System.Windows.Forms.ListView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.lbl_istruz = New System.Windows.Forms.Label()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.BtnCfg = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BtnCfg)
        Me.Panel1.Controls.Add(Me.LblTit1)
        Me.Panel1.Controls.Add(Me.BtnAvanti1)
        Me.Panel1.Controls.Add(Me.ListaTablet)
        Me.Panel1.Controls.Add(Me.BtnGetDevice)
        Me.Panel1.Location = New System.Drawing.Point(6, 66)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(450, 270)
        Me.Panel1.TabIndex = 10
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
        Me.BtnAvanti1.Location = New System.Drawing.Point(334, 223)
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
        Me.ListaTablet.Size = New System.Drawing.Size(438, 190)
        Me.ListaTablet.TabIndex = 5
        Me.ListaTablet.UseCompatibleStateImageBehavior = False
        '
        'BtnGetDevice
        '
        Me.BtnGetDevice.Image = CType(resources.GetObject("BtnGetDevice.Image"), System.Drawing.Image)
        Me.BtnGetDevice.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnGetDevice.Location = New System.Drawing.Point(6, 223)
        Me.BtnGetDevice.Name = "BtnGetDevice"
        Me.BtnGetDevice.Size = New System.Drawing.Size(120, 40)
        Me.BtnGetDevice.TabIndex = 1
        Me.BtnGetDevice.Text = "Aggiorna"
        Me.BtnGetDevice.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.BtnIndietro2)
        Me.Panel2.Controls.Add(Me.BtnCarica)
        Me.Panel2.Controls.Add(Me.Label1)
        Me.Panel2.Controls.Add(Me.ListaMemorie)
        Me.Panel2.Location = New System.Drawing.Point(6, 66)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(450, 270)
        Me.Panel2.TabIndex = 12
        '
        'BtnIndietro2
        '
        Me.BtnIndietro2.Image = CType(resources.GetObject("BtnIndietro2.Image"), System.Drawing.Image)
        Me.BtnIndietro2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnIndietro2.Location = New System.Drawing.Point(218, 223)
        Me.BtnIndietro2.Name = "BtnIndietro2"
        Me.BtnIndietro2.Size = New System.Drawing.Size(110, 40)
        Me.BtnIndietro2.TabIndex = 93
        Me.BtnIndietro2.Text = "Indietro"
        Me.BtnIndietro2.UseVisualStyleBackColor = True
        '
        'BtnCarica
        '
        Me.BtnCarica.Image = CType(resources.GetObject("BtnCarica.Image"), System.Drawing.Image)
        Me.BtnCarica.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnCarica.Location = New System.Drawing.Point(334, 223)
        Me.BtnCarica.Name = "BtnCarica"
        Me.BtnCarica.Size = New System.Drawing.Size(110, 40)
        Me.BtnCarica.TabIndex = 92
        Me.BtnCarica.Text = "Carica"
        Me.BtnCarica.UseVisualStyleBackColor = True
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
        Me.ListaMemorie.Size = New System.Drawing.Size(438, 190)
        Me.ListaMemorie.TabIndex = 6
        Me.ListaMemorie.UseCompatibleStateImageBehavior = False
        '
        'ImageList1
        '
        Me.ImageList1.Images.AddRange(New System.Drawing.Image() {My.Resources.tablet, My.Resources.disco, My.Resources.rilievo_t_pad})
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "tablet")
        Me.ImageList1.Images.SetKeyName(1, "disco")
        Me.ImageList1.Images.SetKeyName(2, "rilievo_t_pad")
        '
        'lbl_istruz
        '
        Me.lbl_istruz.AutoSize = True
        Me.lbl_istruz.BackColor = System.Drawing.Color.Transparent
        Me.lbl_istruz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_istruz.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbl_istruz.Location = New System.Drawing.Point(65, 10)
        Me.lbl_istruz.Name = "lbl_istruz"
        Me.lbl_istruz.Size = New System.Drawing.Size(355, 30)
        Me.lbl_istruz.TabIndex = 83
        Me.lbl_istruz.Text = "Seleziona la periferica dove è installato Autel Explorer" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e premi 'Avanti'"
        '
        'BtnClose
        '
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClose.Location = New System.Drawing.Point(346, 342)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(110, 40)
        Me.BtnClose.TabIndex = 14
        Me.BtnClose.Text = "Annulla"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'BtnCfg
        '
        Me.BtnCfg.Image = CType(resources.GetObject("BtnCfg.Image"), System.Drawing.Image)
        Me.BtnCfg.Location = New System.Drawing.Point(132, 223)
        Me.BtnCfg.Name = "BtnCfg"
        Me.BtnCfg.Size = New System.Drawing.Size(40, 40)
        Me.BtnCfg.TabIndex = 91
        Me.BtnCfg.UseVisualStyleBackColor = True
        '
        'FrmExpMiss
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(460, 391)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbl_istruz)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmExpMiss"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Esporta missione su tablet"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LblTit1 As System.Windows.Forms.Label
    Friend WithEvents BtnAvanti1 As System.Windows.Forms.Button
    Friend WithEvents ListaTablet As System.Windows.Forms.ListView
    Friend WithEvents BtnGetDevice As System.Windows.Forms.Button
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents BtnIndietro2 As System.Windows.Forms.Button
    Friend WithEvents BtnCarica As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ListaMemorie As System.Windows.Forms.ListView
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents BtnClose As System.Windows.Forms.Button
    Friend WithEvents lbl_istruz As System.Windows.Forms.Label
    Friend WithEvents BtnCfg As System.Windows.Forms.Button
End Class
