<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDisMap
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDisMap))
        Me.TxtLocGoogle = New System.Windows.Forms.TextBox()
        Me.BtnClose = New System.Windows.Forms.Button()
        Me.BtnFinLocGoogle = New System.Windows.Forms.Button()
        Me.BtnReloadGoogle = New System.Windows.Forms.Button()
        Me.BtnFindCAD = New System.Windows.Forms.Button()
        Me.BtnZoomRil = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'TxtLocGoogle
        '
        Me.TxtLocGoogle.Location = New System.Drawing.Point(273, 10)
        Me.TxtLocGoogle.Name = "TxtLocGoogle"
        Me.TxtLocGoogle.Size = New System.Drawing.Size(250, 20)
        Me.TxtLocGoogle.TabIndex = 122
        Me.TxtLocGoogle.Text = "Inserire località"
        '
        'BtnClose
        '
        Me.BtnClose.Image = CType(resources.GetObject("BtnClose.Image"), System.Drawing.Image)
        Me.BtnClose.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnClose.Location = New System.Drawing.Point(949, 616)
        Me.BtnClose.Name = "BtnClose"
        Me.BtnClose.Size = New System.Drawing.Size(175, 46)
        Me.BtnClose.TabIndex = 123
        Me.BtnClose.Text = "C&hiudi"
        Me.BtnClose.UseVisualStyleBackColor = True
        '
        'BtnFinLocGoogle
        '
        Me.BtnFinLocGoogle.Image = CType(resources.GetObject("BtnFinLocGoogle.Image"), System.Drawing.Image)
        Me.BtnFinLocGoogle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnFinLocGoogle.Location = New System.Drawing.Point(145, 7)
        Me.BtnFinLocGoogle.Name = "BtnFinLocGoogle"
        Me.BtnFinLocGoogle.Size = New System.Drawing.Size(120, 26)
        Me.BtnFinLocGoogle.TabIndex = 121
        Me.BtnFinLocGoogle.Text = "Cerca località"
        Me.BtnFinLocGoogle.UseVisualStyleBackColor = True
        '
        'BtnReloadGoogle
        '
        Me.BtnReloadGoogle.Image = CType(resources.GetObject("BtnReloadGoogle.Image"), System.Drawing.Image)
        Me.BtnReloadGoogle.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnReloadGoogle.Location = New System.Drawing.Point(11, 7)
        Me.BtnReloadGoogle.Name = "BtnReloadGoogle"
        Me.BtnReloadGoogle.Size = New System.Drawing.Size(120, 26)
        Me.BtnReloadGoogle.TabIndex = 120
        Me.BtnReloadGoogle.Text = "Ricarica"
        Me.BtnReloadGoogle.UseVisualStyleBackColor = True
        '
        'BtnFindCAD
        '
        Me.BtnFindCAD.Image = CType(resources.GetObject("BtnFindCAD.Image"), System.Drawing.Image)
        Me.BtnFindCAD.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnFindCAD.Location = New System.Drawing.Point(949, 41)
        Me.BtnFindCAD.Name = "BtnFindCAD"
        Me.BtnFindCAD.Size = New System.Drawing.Size(175, 46)
        Me.BtnFindCAD.TabIndex = 124
        Me.BtnFindCAD.Text = "&Esporta disegno"
        Me.BtnFindCAD.UseVisualStyleBackColor = True
        '
        'BtnZoomRil
        '
        Me.BtnZoomRil.Image = CType(resources.GetObject("BtnZoomRil.Image"), System.Drawing.Image)
        Me.BtnZoomRil.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnZoomRil.Location = New System.Drawing.Point(537, 7)
        Me.BtnZoomRil.Name = "BtnZoomRil"
        Me.BtnZoomRil.Size = New System.Drawing.Size(120, 26)
        Me.BtnZoomRil.TabIndex = 125
        Me.BtnZoomRil.Text = "Zoom su rilievo"
        Me.BtnZoomRil.UseVisualStyleBackColor = True
        '
        'frmDisMap
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(1132, 667)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnZoomRil)
        Me.Controls.Add(Me.BtnFindCAD)
        Me.Controls.Add(Me.BtnClose)
        Me.Controls.Add(Me.TxtLocGoogle)
        Me.Controls.Add(Me.BtnFinLocGoogle)
        Me.Controls.Add(Me.BtnReloadGoogle)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmDisMap"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Crea disegno su mappa"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents BtnClose As Button
    Friend WithEvents TxtLocGoogle As TextBox
    Friend WithEvents BtnFinLocGoogle As Button
    Friend WithEvents BtnReloadGoogle As Button
    Friend WithEvents BtnFindCAD As Button
    Friend WithEvents BtnZoomRil As Button
End Class
