<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_CalcStaz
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_CalcStaz))
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.BtnOk = New System.Windows.Forms.Button()
        Me.ListMis = New System.Windows.Forms.ListView()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.BtnAggMis = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtNomeStaz = New System.Windows.Forms.TextBox()
        Me.TxtH_Staz = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BtnElimMis = New System.Windows.Forms.Button()
        Me.LblNomeLib = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ListDescriz = New System.Windows.Forms.ComboBox()
        Me.SuspendLayout()
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAnnulla.Image = CType(resources.GetObject("BtnAnnulla.Image"), System.Drawing.Image)
        Me.BtnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAnnulla.Location = New System.Drawing.Point(480, 316)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(170, 50)
        Me.BtnAnnulla.TabIndex = 102
        Me.BtnAnnulla.Text = "&Annulla"
        Me.BtnAnnulla.UseVisualStyleBackColor = True
        '
        'BtnOk
        '
        Me.BtnOk.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnOk.Image = CType(resources.GetObject("BtnOk.Image"), System.Drawing.Image)
        Me.BtnOk.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnOk.Location = New System.Drawing.Point(656, 316)
        Me.BtnOk.Name = "BtnOk"
        Me.BtnOk.Size = New System.Drawing.Size(170, 50)
        Me.BtnOk.TabIndex = 101
        Me.BtnOk.Text = "&Calcola stazione"
        Me.BtnOk.UseVisualStyleBackColor = True
        '
        'ListMis
        '
        Me.ListMis.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListMis.Location = New System.Drawing.Point(6, 57)
        Me.ListMis.Name = "ListMis"
        Me.ListMis.Size = New System.Drawing.Size(820, 230)
        Me.ListMis.TabIndex = 100
        Me.ListMis.UseCompatibleStateImageBehavior = False
        '
        'Label17
        '
        Me.Label17.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label17.Location = New System.Drawing.Point(6, 36)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(820, 18)
        Me.Label17.TabIndex = 99
        Me.Label17.Text = " Lista delle misure per il calcolo della stazione"
        '
        'BtnAggMis
        '
        Me.BtnAggMis.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAggMis.Image = CType(resources.GetObject("BtnAggMis.Image"), System.Drawing.Image)
        Me.BtnAggMis.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAggMis.Location = New System.Drawing.Point(6, 316)
        Me.BtnAggMis.Name = "BtnAggMis"
        Me.BtnAggMis.Size = New System.Drawing.Size(170, 50)
        Me.BtnAggMis.TabIndex = 103
        Me.BtnAggMis.Text = "Aggiungi misura"
        Me.BtnAggMis.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(6, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(128, 20)
        Me.Label1.TabIndex = 104
        Me.Label1.Text = "Nome stazione ="
        '
        'TxtNomeStaz
        '
        Me.TxtNomeStaz.BackColor = System.Drawing.SystemColors.Info
        Me.TxtNomeStaz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtNomeStaz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtNomeStaz.Location = New System.Drawing.Point(140, 5)
        Me.TxtNomeStaz.MaxLength = 20
        Me.TxtNomeStaz.Name = "TxtNomeStaz"
        Me.TxtNomeStaz.Size = New System.Drawing.Size(180, 26)
        Me.TxtNomeStaz.TabIndex = 105
        '
        'TxtH_Staz
        '
        Me.TxtH_Staz.BackColor = System.Drawing.SystemColors.Info
        Me.TxtH_Staz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxtH_Staz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtH_Staz.Location = New System.Drawing.Point(418, 5)
        Me.TxtH_Staz.MaxLength = 20
        Me.TxtH_Staz.Name = "TxtH_Staz"
        Me.TxtH_Staz.Size = New System.Drawing.Size(100, 26)
        Me.TxtH_Staz.TabIndex = 107
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(326, 9)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(86, 20)
        Me.Label2.TabIndex = 106
        Me.Label2.Text = "H. strum. ="
        '
        'BtnElimMis
        '
        Me.BtnElimMis.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnElimMis.Image = CType(resources.GetObject("BtnElimMis.Image"), System.Drawing.Image)
        Me.BtnElimMis.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnElimMis.Location = New System.Drawing.Point(182, 316)
        Me.BtnElimMis.Name = "BtnElimMis"
        Me.BtnElimMis.Size = New System.Drawing.Size(170, 50)
        Me.BtnElimMis.TabIndex = 108
        Me.BtnElimMis.Text = "Elimina misura"
        Me.BtnElimMis.UseVisualStyleBackColor = True
        '
        'LblNomeLib
        '
        Me.LblNomeLib.AutoSize = True
        Me.LblNomeLib.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblNomeLib.Location = New System.Drawing.Point(6, 293)
        Me.LblNomeLib.Name = "LblNomeLib"
        Me.LblNomeLib.Size = New System.Drawing.Size(187, 18)
        Me.LblNomeLib.TabIndex = 110
        Me.LblNomeLib.Text = "Libretto delle misure attivo :"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(524, 9)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(79, 20)
        Me.Label3.TabIndex = 111
        Me.Label3.Text = "Descriz. ="
        '
        'ListDescriz
        '
        Me.ListDescriz.BackColor = System.Drawing.SystemColors.Info
        Me.ListDescriz.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListDescriz.FormattingEnabled = True
        Me.ListDescriz.Location = New System.Drawing.Point(609, 5)
        Me.ListDescriz.Name = "ListDescriz"
        Me.ListDescriz.Size = New System.Drawing.Size(215, 28)
        Me.ListDescriz.TabIndex = 112
        '
        'frm_CalcStaz
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(833, 373)
        Me.ControlBox = False
        Me.Controls.Add(Me.ListDescriz)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.LblNomeLib)
        Me.Controls.Add(Me.BtnElimMis)
        Me.Controls.Add(Me.TxtH_Staz)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxtNomeStaz)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.BtnAggMis)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.Controls.Add(Me.BtnOk)
        Me.Controls.Add(Me.ListMis)
        Me.Controls.Add(Me.Label17)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frm_CalcStaz"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Calcola posizione stazione celerimetrica"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnAnnulla As System.Windows.Forms.Button
    Friend WithEvents BtnOk As System.Windows.Forms.Button
    Friend WithEvents ListMis As System.Windows.Forms.ListView
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents BtnAggMis As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtNomeStaz As System.Windows.Forms.TextBox
    Friend WithEvents TxtH_Staz As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents BtnElimMis As System.Windows.Forms.Button
    Friend WithEvents LblNomeLib As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ListDescriz As System.Windows.Forms.ComboBox
End Class
