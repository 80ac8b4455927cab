<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmInputBox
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmInputBox))
        Me.TxtInput = New System.Windows.Forms.TextBox()
        Me.btn_annulla = New System.Windows.Forms.Button()
        Me.btnConf = New System.Windows.Forms.Button()
        Me.lbl_istruz = New System.Windows.Forms.Label()
        Me.BtnIncolla = New System.Windows.Forms.Button()
        Me.BtnCalcolatrice = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TxtInput
        '
        Me.TxtInput.Location = New System.Drawing.Point(6, 150)
        Me.TxtInput.Name = "TxtInput"
        Me.TxtInput.Size = New System.Drawing.Size(505, 20)
        Me.TxtInput.TabIndex = 0
        '
        'btn_annulla
        '
        Me.btn_annulla.Image = CType(resources.GetObject("btn_annulla.Image"), System.Drawing.Image)
        Me.btn_annulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_annulla.Location = New System.Drawing.Point(294, 182)
        Me.btn_annulla.Name = "btn_annulla"
        Me.btn_annulla.Size = New System.Drawing.Size(120, 40)
        Me.btn_annulla.TabIndex = 26
        Me.btn_annulla.Text = "&Annulla"
        Me.btn_annulla.UseVisualStyleBackColor = True
        '
        'btnConf
        '
        Me.btnConf.Image = CType(resources.GetObject("btnConf.Image"), System.Drawing.Image)
        Me.btnConf.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnConf.Location = New System.Drawing.Point(420, 182)
        Me.btnConf.Name = "btnConf"
        Me.btnConf.Size = New System.Drawing.Size(120, 40)
        Me.btnConf.TabIndex = 25
        Me.btnConf.Text = "&Conferma"
        Me.btnConf.UseVisualStyleBackColor = True
        '
        'lbl_istruz
        '
        Me.lbl_istruz.BackColor = System.Drawing.Color.Transparent
        Me.lbl_istruz.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lbl_istruz.ForeColor = System.Drawing.SystemColors.GrayText
        Me.lbl_istruz.Location = New System.Drawing.Point(65, 6)
        Me.lbl_istruz.Name = "lbl_istruz"
        Me.lbl_istruz.Size = New System.Drawing.Size(475, 125)
        Me.lbl_istruz.TabIndex = 110
        Me.lbl_istruz.Text = "Riga 1 ..." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Riga 2 ..." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Riga 3 ..." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Riga 4 ..." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Riga 5 ..." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Riga 6 ..." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Riga 7 ..." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Riga 8 ..."
        '
        'BtnIncolla
        '
        Me.BtnIncolla.Image = CType(resources.GetObject("BtnIncolla.Image"), System.Drawing.Image)
        Me.BtnIncolla.Location = New System.Drawing.Point(514, 147)
        Me.BtnIncolla.Name = "BtnIncolla"
        Me.BtnIncolla.Size = New System.Drawing.Size(26, 26)
        Me.BtnIncolla.TabIndex = 111
        Me.BtnIncolla.UseVisualStyleBackColor = True
        '
        'BtnCalcolatrice
        '
        Me.BtnCalcolatrice.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.BtnCalcolatrice.Image = CType(resources.GetObject("BtnCalcolatrice.Image"), System.Drawing.Image)
        Me.BtnCalcolatrice.Location = New System.Drawing.Point(9, 81)
        Me.BtnCalcolatrice.Name = "BtnCalcolatrice"
        Me.BtnCalcolatrice.Size = New System.Drawing.Size(50, 50)
        Me.BtnCalcolatrice.TabIndex = 112
        Me.BtnCalcolatrice.UseVisualStyleBackColor = True
        '
        'FrmInputBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(544, 227)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnCalcolatrice)
        Me.Controls.Add(Me.BtnIncolla)
        Me.Controls.Add(Me.lbl_istruz)
        Me.Controls.Add(Me.btn_annulla)
        Me.Controls.Add(Me.btnConf)
        Me.Controls.Add(Me.TxtInput)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FrmInputBox"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "FrmInputBox"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtInput As System.Windows.Forms.TextBox
    Friend WithEvents btn_annulla As System.Windows.Forms.Button
    Friend WithEvents btnConf As System.Windows.Forms.Button
    Friend WithEvents lbl_istruz As System.Windows.Forms.Label
    Friend WithEvents BtnIncolla As System.Windows.Forms.Button
    Friend WithEvents BtnCalcolatrice As System.Windows.Forms.Button

End Class
