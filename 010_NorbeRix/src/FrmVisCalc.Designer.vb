<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmVisCalc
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmVisCalc))
        Me.ListElab = New System.Windows.Forms.ListView()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.btnAnnulla = New System.Windows.Forms.Button()
        Me.BtnVisCalc = New System.Windows.Forms.Button()
        Me.BtnElimElab = New System.Windows.Forms.Button()
        Me.LblNote = New System.Windows.Forms.Label()
        Me.BtnModifElab = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ListElab
        '
        Me.ListElab.HideSelection = False
        Me.ListElab.Location = New System.Drawing.Point(9, 25)
        Me.ListElab.Name = "ListElab"
        Me.ListElab.Size = New System.Drawing.Size(520, 216)
        Me.ListElab.TabIndex = 38
        Me.ListElab.UseCompatibleStateImageBehavior = False
        '
        'Label18
        '
        Me.Label18.BackColor = System.Drawing.SystemColors.ControlDarkDark
        Me.Label18.ForeColor = System.Drawing.SystemColors.ControlLightLight
        Me.Label18.Location = New System.Drawing.Point(9, 9)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(520, 15)
        Me.Label18.TabIndex = 37
        Me.Label18.Text = "Lista delle elaborazioni salvate"
        '
        'btnAnnulla
        '
        Me.btnAnnulla.Image = CType(resources.GetObject("btnAnnulla.Image"), System.Drawing.Image)
        Me.btnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnAnnulla.Location = New System.Drawing.Point(535, 279)
        Me.btnAnnulla.Name = "btnAnnulla"
        Me.btnAnnulla.Size = New System.Drawing.Size(150, 45)
        Me.btnAnnulla.TabIndex = 39
        Me.btnAnnulla.Text = "&Chiudi"
        Me.btnAnnulla.UseVisualStyleBackColor = True
        '
        'BtnVisCalc
        '
        Me.BtnVisCalc.Image = CType(resources.GetObject("BtnVisCalc.Image"), System.Drawing.Image)
        Me.BtnVisCalc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnVisCalc.Location = New System.Drawing.Point(535, 27)
        Me.BtnVisCalc.Name = "BtnVisCalc"
        Me.BtnVisCalc.Size = New System.Drawing.Size(150, 45)
        Me.BtnVisCalc.TabIndex = 81
        Me.BtnVisCalc.Text = "&Visualizza"
        Me.BtnVisCalc.UseVisualStyleBackColor = True
        '
        'BtnElimElab
        '
        Me.BtnElimElab.Image = CType(resources.GetObject("BtnElimElab.Image"), System.Drawing.Image)
        Me.BtnElimElab.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnElimElab.Location = New System.Drawing.Point(535, 129)
        Me.BtnElimElab.Name = "BtnElimElab"
        Me.BtnElimElab.Size = New System.Drawing.Size(150, 45)
        Me.BtnElimElab.TabIndex = 82
        Me.BtnElimElab.Text = "&Elimina"
        Me.BtnElimElab.UseVisualStyleBackColor = True
        '
        'LblNote
        '
        Me.LblNote.BackColor = System.Drawing.SystemColors.Info
        Me.LblNote.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblNote.Location = New System.Drawing.Point(9, 244)
        Me.LblNote.Name = "LblNote"
        Me.LblNote.Size = New System.Drawing.Size(520, 80)
        Me.LblNote.TabIndex = 83
        '
        'BtnModifElab
        '
        Me.BtnModifElab.Image = CType(resources.GetObject("BtnModifElab.Image"), System.Drawing.Image)
        Me.BtnModifElab.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnModifElab.Location = New System.Drawing.Point(535, 78)
        Me.BtnModifElab.Name = "BtnModifElab"
        Me.BtnModifElab.Size = New System.Drawing.Size(150, 45)
        Me.BtnModifElab.TabIndex = 84
        Me.BtnModifElab.Text = "&Modifica"
        Me.BtnModifElab.UseVisualStyleBackColor = True
        '
        'FrmVisCalc
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(693, 336)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnModifElab)
        Me.Controls.Add(Me.LblNote)
        Me.Controls.Add(Me.BtnElimElab)
        Me.Controls.Add(Me.BtnVisCalc)
        Me.Controls.Add(Me.btnAnnulla)
        Me.Controls.Add(Me.ListElab)
        Me.Controls.Add(Me.Label18)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmVisCalc"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Archivio elaborazioni"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListElab As System.Windows.Forms.ListView
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents btnAnnulla As System.Windows.Forms.Button
    Friend WithEvents BtnVisCalc As System.Windows.Forms.Button
    Friend WithEvents BtnElimElab As Button
    Friend WithEvents LblNote As Label
    Friend WithEvents BtnModifElab As Button
End Class
