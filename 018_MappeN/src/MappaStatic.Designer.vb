<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MappaStatic
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.LblZoom = New System.Windows.Forms.Label()
        Me.NumZoom = New System.Windows.Forms.NumericUpDown()
        Me.LblDim = New System.Windows.Forms.Label()
        Me.LblFile = New System.Windows.Forms.Label()
        Me.TxtFile = New System.Windows.Forms.TextBox()
        Me.BtnSfoglia = New System.Windows.Forms.Button()
        Me.BtnSalva = New System.Windows.Forms.Button()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        CType(Me.NumZoom, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LblZoom
        '
        Me.LblZoom.AutoSize = True
        Me.LblZoom.Location = New System.Drawing.Point(12, 16)
        Me.LblZoom.Name = "LblZoom"
        Me.LblZoom.Text = "Zoom :"
        '
        'NumZoom
        '
        Me.NumZoom.Location = New System.Drawing.Point(70, 14)
        Me.NumZoom.Name = "NumZoom"
        Me.NumZoom.Size = New System.Drawing.Size(60, 20)
        Me.NumZoom.TabIndex = 0
        '
        'LblDim
        '
        Me.LblDim.AutoSize = True
        Me.LblDim.Location = New System.Drawing.Point(140, 16)
        Me.LblDim.Name = "LblDim"
        Me.LblDim.Text = "0 x 0 pixel"
        '
        'LblFile
        '
        Me.LblFile.AutoSize = True
        Me.LblFile.Location = New System.Drawing.Point(12, 48)
        Me.LblFile.Name = "LblFile"
        Me.LblFile.Text = "File :"
        '
        'TxtFile
        '
        Me.TxtFile.Location = New System.Drawing.Point(70, 45)
        Me.TxtFile.Name = "TxtFile"
        Me.TxtFile.Size = New System.Drawing.Size(300, 20)
        Me.TxtFile.TabIndex = 1
        '
        'BtnSfoglia
        '
        Me.BtnSfoglia.Location = New System.Drawing.Point(376, 43)
        Me.BtnSfoglia.Name = "BtnSfoglia"
        Me.BtnSfoglia.Size = New System.Drawing.Size(30, 23)
        Me.BtnSfoglia.TabIndex = 2
        Me.BtnSfoglia.Text = "..."
        '
        'BtnSalva
        '
        Me.BtnSalva.Location = New System.Drawing.Point(180, 80)
        Me.BtnSalva.Name = "BtnSalva"
        Me.BtnSalva.Size = New System.Drawing.Size(110, 35)
        Me.BtnSalva.TabIndex = 3
        Me.BtnSalva.Text = "Salva"
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Location = New System.Drawing.Point(296, 80)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(110, 35)
        Me.BtnAnnulla.TabIndex = 4
        Me.BtnAnnulla.Text = "Annulla"
        '
        'MappaStatic
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(420, 127)
        Me.Controls.Add(Me.BtnAnnulla)
        Me.Controls.Add(Me.BtnSalva)
        Me.Controls.Add(Me.BtnSfoglia)
        Me.Controls.Add(Me.TxtFile)
        Me.Controls.Add(Me.LblFile)
        Me.Controls.Add(Me.LblDim)
        Me.Controls.Add(Me.NumZoom)
        Me.Controls.Add(Me.LblZoom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MappaStatic"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Immagine statica della mappa"
        CType(Me.NumZoom, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents LblZoom As Label
    Friend WithEvents NumZoom As NumericUpDown
    Friend WithEvents LblDim As Label
    Friend WithEvents LblFile As Label
    Friend WithEvents TxtFile As TextBox
    Friend WithEvents BtnSfoglia As Button
    Friend WithEvents BtnSalva As Button
    Friend WithEvents BtnAnnulla As Button
End Class
