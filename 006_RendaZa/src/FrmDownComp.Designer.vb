<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmDownComp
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmDownComp))
        Me.lbl_istruz = New System.Windows.Forms.Label()
        Me.BtnDownload = New System.Windows.Forms.Button()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ProgBar = New System.Windows.Forms.ProgressBar()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.LblAvvio = New System.Windows.Forms.Label()
        Me.LblNomeComp = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lbl_istruz
        '
        Me.lbl_istruz.AutoSize = True
        Me.lbl_istruz.BackColor = System.Drawing.Color.Transparent
        Me.lbl_istruz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_istruz.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbl_istruz.Location = New System.Drawing.Point(87, 12)
        Me.lbl_istruz.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lbl_istruz.Name = "lbl_istruz"
        Me.lbl_istruz.Size = New System.Drawing.Size(521, 18)
        Me.lbl_istruz.TabIndex = 4
        Me.lbl_istruz.Text = "Procedura per il download e l'installazione dei componenti aggiuntivi"
        '
        'BtnDownload
        '
        Me.BtnDownload.Image = CType(resources.GetObject("BtnDownload.Image"), System.Drawing.Image)
        Me.BtnDownload.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnDownload.Location = New System.Drawing.Point(16, 137)
        Me.BtnDownload.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BtnDownload.Name = "BtnDownload"
        Me.BtnDownload.Size = New System.Drawing.Size(333, 49)
        Me.BtnDownload.TabIndex = 6
        Me.BtnDownload.Text = "Scarica ed installa componente"
        Me.BtnDownload.UseVisualStyleBackColor = True
        '
        'BtnClose
        '
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClose.Location = New System.Drawing.Point(689, 138)
        Me.BtnClose.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(160, 49)
        Me.BtnClose.TabIndex = 7
        Me.BtnClose.Text = "Chiudi"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(363, 170)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(154, 16)
        Me.Label6.TabIndex = 49
        Me.Label6.Text = "Percentuale Completata:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(363, 154)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(140, 16)
        Me.Label2.TabIndex = 48
        Me.Label2.Text = "Dimensioni Scaricate: "
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(363, 138)
        Me.Label1.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(111, 16)
        Me.Label1.TabIndex = 47
        Me.Label1.Text = "Dimensioni totali: "
        '
        'ProgBar
        '
        Me.ProgBar.Location = New System.Drawing.Point(16, 86)
        Me.ProgBar.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.ProgBar.Name = "ProgBar"
        Me.ProgBar.Size = New System.Drawing.Size(833, 25)
        Me.ProgBar.TabIndex = 46
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(535, 170)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(105, 16)
        Me.Label5.TabIndex = 52
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(527, 154)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(113, 16)
        Me.Label4.TabIndex = 51
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(527, 138)
        Me.Label3.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(113, 16)
        Me.Label3.TabIndex = 50
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LblAvvio
        '
        Me.LblAvvio.AutoSize = True
        Me.LblAvvio.BackColor = System.Drawing.SystemColors.Info
        Me.LblAvvio.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblAvvio.ForeColor = System.Drawing.Color.IndianRed
        Me.LblAvvio.Location = New System.Drawing.Point(271, 89)
        Me.LblAvvio.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LblAvvio.Name = "LblAvvio"
        Me.LblAvvio.Size = New System.Drawing.Size(280, 18)
        Me.LblAvvio.TabIndex = 53
        Me.LblAvvio.Text = "Attendere l'avvio dell'installazione ..."
        Me.LblAvvio.Visible = False
        '
        'LblNomeComp
        '
        Me.LblNomeComp.AutoSize = True
        Me.LblNomeComp.BackColor = System.Drawing.Color.White
        Me.LblNomeComp.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.8!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblNomeComp.ForeColor = System.Drawing.Color.Blue
        Me.LblNomeComp.Location = New System.Drawing.Point(87, 40)
        Me.LblNomeComp.Name = "LblNomeComp"
        Me.LblNomeComp.Size = New System.Drawing.Size(113, 29)
        Me.LblNomeComp.TabIndex = 54
        Me.LblNomeComp.Text = "InkScape"
        '
        'FrmDownComp
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(865, 202)
        Me.ControlBox = False
        Me.Controls.Add(Me.LblNomeComp)
        Me.Controls.Add(Me.LblAvvio)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ProgBar)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.BtnDownload)
        Me.Controls.Add(Me.lbl_istruz)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Margin = New System.Windows.Forms.Padding(4, 4, 4, 4)
        Me.Name = "FrmDownComp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Installazione componenti aggiuntivi"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lbl_istruz As System.Windows.Forms.Label
    Friend WithEvents BtnDownload As System.Windows.Forms.Button
    Friend WithEvents BtnClose As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ProgBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents LblAvvio As Label
    Friend WithEvents LblNomeComp As Label
End Class
