<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmImpTPad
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmImpTPad))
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
        Me.lbl_istruz = New System.Windows.Forms.Label()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.BtnRicarica = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.BtnImpFile)
        Me.Panel1.Controls.Add(Me.LblTit1)
        Me.Panel1.Controls.Add(Me.BtnAvanti1)
        Me.Panel1.Controls.Add(Me.ListaTablet)
        Me.Panel1.Controls.Add(Me.BtnGetDevice)
        Me.Panel1.Location = New System.Drawing.Point(6, 66)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(450, 270)
        Me.Panel1.TabIndex = 10
        '
        'BtnImpFile
        '
        Me.BtnImpFile.Image = CType(resources.GetObject("BtnImpFile.Image"), System.Drawing.Image)
        Me.BtnImpFile.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnImpFile.Location = New System.Drawing.Point(132, 223)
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
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.BtnIndietro3)
        Me.Panel3.Controls.Add(Me.Label2)
        Me.Panel3.Controls.Add(Me.ListaRilievi)
        Me.Panel3.Controls.Add(Me.BtnRicarica)
        Me.Panel3.Controls.Add(Me.BtnImp)
        Me.Panel3.Location = New System.Drawing.Point(6, 66)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(450, 270)
        Me.Panel3.TabIndex = 13
        '
        'BtnImp
        '
        Me.BtnImp.Image = CType(resources.GetObject("BtnImp.Image"), System.Drawing.Image)
        Me.BtnImp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnImp.Location = New System.Drawing.Point(334, 223)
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
        Me.BtnIndietro3.Location = New System.Drawing.Point(218, 223)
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
        Me.ListaRilievi.Size = New System.Drawing.Size(438, 190)
        Me.ListaRilievi.TabIndex = 0
        Me.ListaRilievi.UseCompatibleStateImageBehavior = False
        '
        'Panel2
        '
        Me.Panel2.Controls.Add(Me.BtnIndietro2)
        Me.Panel2.Controls.Add(Me.BtnAvanti2)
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
        'BtnAvanti2
        '
        Me.BtnAvanti2.Image = CType(resources.GetObject("BtnAvanti2.Image"), System.Drawing.Image)
        Me.BtnAvanti2.ImageAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.BtnAvanti2.Location = New System.Drawing.Point(334, 223)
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
        Me.lbl_istruz.Size = New System.Drawing.Size(298, 30)
        Me.lbl_istruz.TabIndex = 83
        Me.lbl_istruz.Text = "Seleziona la periferica dove è installato TPad" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "o importa direttamente il file"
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
        'BtnRicarica
        '
        Me.BtnRicarica.Image = CType(resources.GetObject("BtnRicarica.Image"), System.Drawing.Image)
        Me.BtnRicarica.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnRicarica.Location = New System.Drawing.Point(334, 223)
        Me.BtnRicarica.Name = "BtnRicarica"
        Me.BtnRicarica.Size = New System.Drawing.Size(110, 40)
        Me.BtnRicarica.TabIndex = 96
        Me.BtnRicarica.Text = "Ricarica"
        Me.BtnRicarica.UseVisualStyleBackColor = True
        '
        'FrmImpTPad
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(460, 391)
        Me.ControlBox = False
        Me.Controls.Add(Me.lbl_istruz)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmImpTPad"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Importa rilievo da TPad"
        Me.Panel1.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents LblTit1 As System.Windows.Forms.Label
    Friend WithEvents BtnAvanti1 As System.Windows.Forms.Button
    Friend WithEvents ListaTablet As System.Windows.Forms.ListView
    Friend WithEvents BtnGetDevice As System.Windows.Forms.Button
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
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents BtnClose As System.Windows.Forms.Button
    Friend WithEvents lbl_istruz As System.Windows.Forms.Label
    Friend WithEvents BtnImpFile As System.Windows.Forms.Button
    Friend WithEvents BtnRicarica As System.Windows.Forms.Button
End Class
