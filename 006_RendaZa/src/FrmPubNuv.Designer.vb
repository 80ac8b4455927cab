<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPubNuv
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmPubNuv))
        Me.BtnChrome = New System.Windows.Forms.Button()
        Me.TxtFtpURL = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtNomeUte = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtPassword = New System.Windows.Forms.TextBox()
        Me.ListFileUpload = New System.Windows.Forms.ListBox()
        Me.BtnTransfer = New System.Windows.Forms.Button()
        Me.BtnInter = New System.Windows.Forms.Button()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lbl_istruz = New System.Windows.Forms.Label()
        Me.LblFileUpload = New System.Windows.Forms.Label()
        Me.LblInfoPub = New System.Windows.Forms.Label()
        Me.BtnMinimize = New System.Windows.Forms.Button()
        Me.BtnCartella = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LblUrlNuv = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'BtnChrome
        '
        Me.BtnChrome.Image = CType(resources.GetObject("BtnChrome.Image"), System.Drawing.Image)
        Me.BtnChrome.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnChrome.Location = New System.Drawing.Point(387, 67)
        Me.BtnChrome.Name = "BtnChrome"
        Me.BtnChrome.Size = New System.Drawing.Size(180, 40)
        Me.BtnChrome.TabIndex = 0
        Me.BtnChrome.Text = "Visualizza in anteprima"
        Me.BtnChrome.UseVisualStyleBackColor = True
        '
        'TxtFtpURL
        '
        Me.TxtFtpURL.Location = New System.Drawing.Point(143, 67)
        Me.TxtFtpURL.Name = "TxtFtpURL"
        Me.TxtFtpURL.Size = New System.Drawing.Size(238, 20)
        Me.TxtFtpURL.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(9, 70)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(126, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Indirizzo FTP del server ="
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 96)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(76, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "NomeUtente ="
        '
        'TxtNomeUte
        '
        Me.TxtNomeUte.Location = New System.Drawing.Point(143, 93)
        Me.TxtNomeUte.Name = "TxtNomeUte"
        Me.TxtNomeUte.Size = New System.Drawing.Size(238, 20)
        Me.TxtNomeUte.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 122)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(95, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Password utente ="
        '
        'TxtPassword
        '
        Me.TxtPassword.Location = New System.Drawing.Point(143, 119)
        Me.TxtPassword.Name = "TxtPassword"
        Me.TxtPassword.Size = New System.Drawing.Size(238, 20)
        Me.TxtPassword.TabIndex = 5
        '
        'ListFileUpload
        '
        Me.ListFileUpload.FormattingEnabled = True
        Me.ListFileUpload.Location = New System.Drawing.Point(12, 164)
        Me.ListFileUpload.Name = "ListFileUpload"
        Me.ListFileUpload.Size = New System.Drawing.Size(369, 147)
        Me.ListFileUpload.TabIndex = 7
        '
        'BtnTransfer
        '
        Me.BtnTransfer.Image = CType(resources.GetObject("BtnTransfer.Image"), System.Drawing.Image)
        Me.BtnTransfer.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnTransfer.Location = New System.Drawing.Point(387, 164)
        Me.BtnTransfer.Name = "BtnTransfer"
        Me.BtnTransfer.Size = New System.Drawing.Size(180, 40)
        Me.BtnTransfer.TabIndex = 8
        Me.BtnTransfer.Text = "Pubblica"
        Me.BtnTransfer.UseVisualStyleBackColor = True
        '
        'BtnInter
        '
        Me.BtnInter.Image = CType(resources.GetObject("BtnInter.Image"), System.Drawing.Image)
        Me.BtnInter.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnInter.Location = New System.Drawing.Point(572, 164)
        Me.BtnInter.Name = "BtnInter"
        Me.BtnInter.Size = New System.Drawing.Size(115, 40)
        Me.BtnInter.TabIndex = 9
        Me.BtnInter.Text = "Interrompi"
        Me.BtnInter.UseVisualStyleBackColor = True
        Me.BtnInter.Visible = False
        '
        'BtnClose
        '
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClose.Location = New System.Drawing.Point(572, 360)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(115, 40)
        Me.BtnClose.TabIndex = 10
        Me.BtnClose.Text = "C&hiudi"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(9, 148)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(134, 13)
        Me.Label4.TabIndex = 37
        Me.Label4.Text = "Lista trasferimenti in corso :"
        '
        'lbl_istruz
        '
        Me.lbl_istruz.AutoSize = True
        Me.lbl_istruz.BackColor = System.Drawing.Color.Transparent
        Me.lbl_istruz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_istruz.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbl_istruz.Location = New System.Drawing.Point(65, 17)
        Me.lbl_istruz.Name = "lbl_istruz"
        Me.lbl_istruz.Size = New System.Drawing.Size(578, 30)
        Me.lbl_istruz.TabIndex = 38
        Me.lbl_istruz.Text = "Pubblica la nuvola sul tuo sito  Internet via FTP. Inserire indirizzo del server, nome utente" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "e password, poi premere il pulsante 'Pubblica'"
        '
        'LblFileUpload
        '
        Me.LblFileUpload.BackColor = System.Drawing.SystemColors.Info
        Me.LblFileUpload.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblFileUpload.Location = New System.Drawing.Point(12, 314)
        Me.LblFileUpload.Name = "LblFileUpload"
        Me.LblFileUpload.Size = New System.Drawing.Size(369, 18)
        Me.LblFileUpload.TabIndex = 39
        Me.LblFileUpload.Text = "..."
        Me.LblFileUpload.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblInfoPub
        '
        Me.LblInfoPub.BackColor = System.Drawing.SystemColors.Info
        Me.LblInfoPub.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblInfoPub.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblInfoPub.ForeColor = System.Drawing.Color.DarkRed
        Me.LblInfoPub.Location = New System.Drawing.Point(387, 227)
        Me.LblInfoPub.Name = "LblInfoPub"
        Me.LblInfoPub.Size = New System.Drawing.Size(300, 105)
        Me.LblInfoPub.TabIndex = 40
        Me.LblInfoPub.Text = resources.GetString("LblInfoPub.Text")
        Me.LblInfoPub.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblInfoPub.Visible = False
        '
        'BtnMinimize
        '
        Me.BtnMinimize.Image = CType(resources.GetObject("BtnMinimize.Image"), System.Drawing.Image)
        Me.BtnMinimize.Location = New System.Drawing.Point(665, -1)
        Me.BtnMinimize.Name = "BtnMinimize"
        Me.BtnMinimize.Size = New System.Drawing.Size(22, 22)
        Me.BtnMinimize.TabIndex = 41
        Me.BtnMinimize.UseVisualStyleBackColor = True
        '
        'BtnCartella
        '
        Me.BtnCartella.Location = New System.Drawing.Point(572, 67)
        Me.BtnCartella.Name = "BtnCartella"
        Me.BtnCartella.Size = New System.Drawing.Size(115, 40)
        Me.BtnCartella.TabIndex = 42
        Me.BtnCartella.Text = "Cartella dati"
        Me.BtnCartella.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(387, 110)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(272, 26)
        Me.Label5.TabIndex = 43
        Me.Label5.Text = "( N.B: Per una corretta visualizzazione Google Chrome o" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Microsoft Edge NON devono essere già in esecuzione. )"
        '
        'LblUrlNuv
        '
        Me.LblUrlNuv.BackColor = System.Drawing.SystemColors.Info
        Me.LblUrlNuv.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblUrlNuv.Location = New System.Drawing.Point(12, 336)
        Me.LblUrlNuv.Name = "LblUrlNuv"
        Me.LblUrlNuv.Size = New System.Drawing.Size(675, 18)
        Me.LblUrlNuv.TabIndex = 44
        Me.LblUrlNuv.Text = "..."
        Me.LblUrlNuv.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.LblUrlNuv.Visible = False
        '
        'FrmPubNuv
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(695, 408)
        Me.ControlBox = False
        Me.Controls.Add(Me.LblUrlNuv)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.BtnCartella)
        Me.Controls.Add(Me.BtnMinimize)
        Me.Controls.Add(Me.LblInfoPub)
        Me.Controls.Add(Me.LblFileUpload)
        Me.Controls.Add(Me.lbl_istruz)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.BtnInter)
        Me.Controls.Add(Me.BtnTransfer)
        Me.Controls.Add(Me.ListFileUpload)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxtPassword)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtNomeUte)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxtFtpURL)
        Me.Controls.Add(Me.BtnChrome)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "FrmPubNuv"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Pubblica nuvola"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BtnChrome As Button
    Friend WithEvents TxtFtpURL As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label2 As Label
    Friend WithEvents TxtNomeUte As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtPassword As TextBox
    Friend WithEvents ListFileUpload As ListBox
    Friend WithEvents BtnTransfer As Button
    Friend WithEvents BtnInter As Button
    Friend WithEvents BtnClose As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents lbl_istruz As Label
    Friend WithEvents LblFileUpload As Label
    Friend WithEvents LblInfoPub As Label
    Friend WithEvents BtnMinimize As Button
    Friend WithEvents BtnCartella As Button
    Friend WithEvents Label5 As Label
    Friend WithEvents LblUrlNuv As Label
End Class
