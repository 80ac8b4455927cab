<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTxtEditor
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
    'Non modificarla utilizzando l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTxtEditor))
        Me.btnClose = New System.Windows.Forms.Button()
        Me.TextBox = New System.Windows.Forms.RichTextBox()
        Me.LblRows = New System.Windows.Forms.Label()
        Me.OpRighe = New System.Windows.Forms.CheckBox()
        Me.BtnSalva = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(636, 509)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(120, 40)
        Me.btnClose.TabIndex = 37
        Me.btnClose.Text = "C&hiudi"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'TextBox
        '
        Me.TextBox.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox.Font = New System.Drawing.Font("Courier New", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.TextBox.Location = New System.Drawing.Point(98, 3)
        Me.TextBox.Name = "TextBox"
        Me.TextBox.Size = New System.Drawing.Size(660, 500)
        Me.TextBox.TabIndex = 38
        Me.TextBox.Text = vbLf & vbLf & vbLf
        Me.TextBox.WordWrap = False
        '
        'LblRows
        '
        Me.LblRows.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.LblRows.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.LblRows.Location = New System.Drawing.Point(4, 3)
        Me.LblRows.Name = "LblRows"
        Me.LblRows.Size = New System.Drawing.Size(88, 500)
        Me.LblRows.TabIndex = 40
        '
        'OpRighe
        '
        Me.OpRighe.AutoSize = True
        Me.OpRighe.Location = New System.Drawing.Point(12, 522)
        Me.OpRighe.Name = "OpRighe"
        Me.OpRighe.Size = New System.Drawing.Size(142, 17)
        Me.OpRighe.TabIndex = 41
        Me.OpRighe.Text = "Visualizza i numeri di riga"
        Me.OpRighe.UseVisualStyleBackColor = True
        '
        'BtnSalva
        '
        Me.BtnSalva.Image = CType(resources.GetObject("BtnSalva.Image"), System.Drawing.Image)
        Me.BtnSalva.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnSalva.Location = New System.Drawing.Point(510, 509)
        Me.BtnSalva.Name = "BtnSalva"
        Me.BtnSalva.Size = New System.Drawing.Size(120, 40)
        Me.BtnSalva.TabIndex = 42
        Me.BtnSalva.Text = "&Salva"
        Me.BtnSalva.UseVisualStyleBackColor = True
        '
        'frmTxtEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(759, 551)
        Me.Controls.Add(Me.BtnSalva)
        Me.Controls.Add(Me.OpRighe)
        Me.Controls.Add(Me.LblRows)
        Me.Controls.Add(Me.TextBox)
        Me.Controls.Add(Me.btnClose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.Name = "frmTxtEditor"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Editor di testi"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents TextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents LblRows As System.Windows.Forms.Label
    Friend WithEvents OpRighe As System.Windows.Forms.CheckBox
    Friend WithEvents BtnSalva As System.Windows.Forms.Button
End Class
