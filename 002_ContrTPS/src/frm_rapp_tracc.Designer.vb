<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frm_rapp_tracc
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    Friend WithEvents btn_elimina As System.Windows.Forms.Button
    Friend WithEvents ListMisTracc As System.Windows.Forms.ListView
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents BtnStampaRapp As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_rapp_tracc))
        Me.btn_elimina = New System.Windows.Forms.Button()
        Me.ListMisTracc = New System.Windows.Forms.ListView()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.BtnStampaRapp = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'btn_elimina
        '
        Me.btn_elimina.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btn_elimina.Image = CType(resources.GetObject("btn_elimina.Image"), System.Drawing.Image)
        Me.btn_elimina.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btn_elimina.Location = New System.Drawing.Point(436, 399)
        Me.btn_elimina.Name = "btn_elimina"
        Me.btn_elimina.Size = New System.Drawing.Size(200, 50)
        Me.btn_elimina.TabIndex = 52
        Me.btn_elimina.Text = "&Elimina picchetti"
        Me.btn_elimina.UseVisualStyleBackColor = True
        '
        'ListMisTracc
        '
        Me.ListMisTracc.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ListMisTracc.Location = New System.Drawing.Point(12, 12)
        Me.ListMisTracc.Name = "ListMisTracc"
        Me.ListMisTracc.Size = New System.Drawing.Size(760, 381)
        Me.ListMisTracc.TabIndex = 51
        Me.ListMisTracc.UseCompatibleStateImageBehavior = False
        '
        'btnClose
        '
        Me.btnClose.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnClose.Image = CType(resources.GetObject("btnClose.Image"), System.Drawing.Image)
        Me.btnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnClose.Location = New System.Drawing.Point(642, 399)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(130, 50)
        Me.btnClose.TabIndex = 54
        Me.btnClose.Text = "C&hiudi"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'BtnStampaRapp
        '
        Me.BtnStampaRapp.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnStampaRapp.Image = CType(resources.GetObject("BtnStampaRapp.Image"), System.Drawing.Image)
        Me.BtnStampaRapp.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnStampaRapp.Location = New System.Drawing.Point(230, 399)
        Me.BtnStampaRapp.Name = "BtnStampaRapp"
        Me.BtnStampaRapp.Size = New System.Drawing.Size(200, 50)
        Me.BtnStampaRapp.TabIndex = 55
        Me.BtnStampaRapp.Text = "&Stampa rapporto"
        Me.BtnStampaRapp.UseVisualStyleBackColor = True
        '
        'frm_rapp_tracc
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(784, 461)
        Me.Controls.Add(Me.BtnStampaRapp)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btn_elimina)
        Me.Controls.Add(Me.ListMisTracc)
        Me.MinimizeBox = False
        Me.Name = "frm_rapp_tracc"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Rapporto tracciamento TPS"
        Me.ResumeLayout(False)

    End Sub

End Class
