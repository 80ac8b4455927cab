<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frm_MisInt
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frm_MisInt))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPtoA = New System.Windows.Forms.TabPage()
        Me.BtnMisA = New System.Windows.Forms.Button()
        Me.BtnSelA = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtDislA = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxtDistA = New System.Windows.Forms.TextBox()
        Me.LblPtoA = New System.Windows.Forms.Label()
        Me.TabPtoB = New System.Windows.Forms.TabPage()
        Me.BtnMisB = New System.Windows.Forms.Button()
        Me.BtnSelB = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtDislB = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxtDistB = New System.Windows.Forms.TextBox()
        Me.LblPtoB = New System.Windows.Forms.Label()
        Me.BtnCalc = New System.Windows.Forms.Button()
        Me.BtnAnnulla = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabPtoA.SuspendLayout()
        Me.TabPtoB.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPtoA)
        Me.TabControl1.Controls.Add(Me.TabPtoB)
        Me.TabControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(6, 6)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(626, 140)
        Me.TabControl1.TabIndex = 0
        '
        'TabPtoA
        '
        Me.TabPtoA.Controls.Add(Me.BtnMisA)
        Me.TabPtoA.Controls.Add(Me.BtnSelA)
        Me.TabPtoA.Controls.Add(Me.Label2)
        Me.TabPtoA.Controls.Add(Me.TxtDislA)
        Me.TabPtoA.Controls.Add(Me.Label1)
        Me.TabPtoA.Controls.Add(Me.TxtDistA)
        Me.TabPtoA.Controls.Add(Me.LblPtoA)
        Me.TabPtoA.Location = New System.Drawing.Point(4, 29)
        Me.TabPtoA.Name = "TabPtoA"
        Me.TabPtoA.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPtoA.Size = New System.Drawing.Size(618, 107)
        Me.TabPtoA.TabIndex = 0
        Me.TabPtoA.Text = "Punto A"
        Me.TabPtoA.UseVisualStyleBackColor = True
        '
        'BtnMisA
        '
        Me.BtnMisA.Image = CType(resources.GetObject("BtnMisA.Image"), System.Drawing.Image)
        Me.BtnMisA.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnMisA.Location = New System.Drawing.Point(488, 46)
        Me.BtnMisA.Name = "BtnMisA"
        Me.BtnMisA.Size = New System.Drawing.Size(120, 50)
        Me.BtnMisA.TabIndex = 6
        Me.BtnMisA.Text = "Misura"
        Me.BtnMisA.UseVisualStyleBackColor = True
        '
        'BtnSelA
        '
        Me.BtnSelA.Image = CType(resources.GetObject("BtnSelA.Image"), System.Drawing.Image)
        Me.BtnSelA.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnSelA.Location = New System.Drawing.Point(362, 46)
        Me.BtnSelA.Name = "BtnSelA"
        Me.BtnSelA.Size = New System.Drawing.Size(120, 50)
        Me.BtnSelA.TabIndex = 5
        Me.BtnSelA.Text = "Seleziona"
        Me.BtnSelA.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 73)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(118, 20)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Dislivello da P ="
        '
        'TxtDislA
        '
        Me.TxtDislA.Location = New System.Drawing.Point(176, 70)
        Me.TxtDislA.Name = "TxtDislA"
        Me.TxtDislA.Size = New System.Drawing.Size(180, 26)
        Me.TxtDislA.TabIndex = 3
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 41)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(121, 20)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Distanza da P ="
        '
        'TxtDistA
        '
        Me.TxtDistA.Location = New System.Drawing.Point(176, 38)
        Me.TxtDistA.Name = "TxtDistA"
        Me.TxtDistA.Size = New System.Drawing.Size(180, 26)
        Me.TxtDistA.TabIndex = 1
        '
        'LblPtoA
        '
        Me.LblPtoA.BackColor = System.Drawing.SystemColors.Info
        Me.LblPtoA.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblPtoA.Location = New System.Drawing.Point(6, 6)
        Me.LblPtoA.Name = "LblPtoA"
        Me.LblPtoA.Size = New System.Drawing.Size(350, 25)
        Me.LblPtoA.TabIndex = 0
        Me.LblPtoA.Text = "Seleziona / Misura punto A ..."
        Me.LblPtoA.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPtoB
        '
        Me.TabPtoB.Controls.Add(Me.BtnMisB)
        Me.TabPtoB.Controls.Add(Me.BtnSelB)
        Me.TabPtoB.Controls.Add(Me.Label3)
        Me.TabPtoB.Controls.Add(Me.TxtDislB)
        Me.TabPtoB.Controls.Add(Me.Label4)
        Me.TabPtoB.Controls.Add(Me.TxtDistB)
        Me.TabPtoB.Controls.Add(Me.LblPtoB)
        Me.TabPtoB.Location = New System.Drawing.Point(4, 29)
        Me.TabPtoB.Name = "TabPtoB"
        Me.TabPtoB.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPtoB.Size = New System.Drawing.Size(618, 107)
        Me.TabPtoB.TabIndex = 1
        Me.TabPtoB.Text = "Punto B"
        Me.TabPtoB.UseVisualStyleBackColor = True
        '
        'BtnMisB
        '
        Me.BtnMisB.Image = CType(resources.GetObject("BtnMisB.Image"), System.Drawing.Image)
        Me.BtnMisB.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnMisB.Location = New System.Drawing.Point(488, 46)
        Me.BtnMisB.Name = "BtnMisB"
        Me.BtnMisB.Size = New System.Drawing.Size(120, 50)
        Me.BtnMisB.TabIndex = 13
        Me.BtnMisB.Text = "Misura"
        Me.BtnMisB.UseVisualStyleBackColor = True
        '
        'BtnSelB
        '
        Me.BtnSelB.Image = CType(resources.GetObject("BtnSelB.Image"), System.Drawing.Image)
        Me.BtnSelB.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnSelB.Location = New System.Drawing.Point(362, 46)
        Me.BtnSelB.Name = "BtnSelB"
        Me.BtnSelB.Size = New System.Drawing.Size(120, 50)
        Me.BtnSelB.TabIndex = 12
        Me.BtnSelB.Text = "Seleziona"
        Me.BtnSelB.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 73)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(118, 20)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "Dislivello da P ="
        '
        'TxtDislB
        '
        Me.TxtDislB.Location = New System.Drawing.Point(176, 70)
        Me.TxtDislB.Name = "TxtDislB"
        Me.TxtDislB.Size = New System.Drawing.Size(180, 26)
        Me.TxtDislB.TabIndex = 10
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 41)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(121, 20)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Distanza da P ="
        '
        'TxtDistB
        '
        Me.TxtDistB.Location = New System.Drawing.Point(176, 38)
        Me.TxtDistB.Name = "TxtDistB"
        Me.TxtDistB.Size = New System.Drawing.Size(180, 26)
        Me.TxtDistB.TabIndex = 8
        '
        'LblPtoB
        '
        Me.LblPtoB.BackColor = System.Drawing.SystemColors.Info
        Me.LblPtoB.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblPtoB.Location = New System.Drawing.Point(6, 6)
        Me.LblPtoB.Name = "LblPtoB"
        Me.LblPtoB.Size = New System.Drawing.Size(350, 25)
        Me.LblPtoB.TabIndex = 7
        Me.LblPtoB.Text = "Seleziona / Misura punto B ..."
        Me.LblPtoB.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BtnCalc
        '
        Me.BtnCalc.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCalc.Image = CType(resources.GetObject("BtnCalc.Image"), System.Drawing.Image)
        Me.BtnCalc.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnCalc.Location = New System.Drawing.Point(482, 152)
        Me.BtnCalc.Name = "BtnCalc"
        Me.BtnCalc.Size = New System.Drawing.Size(150, 50)
        Me.BtnCalc.TabIndex = 98
        Me.BtnCalc.Text = "&Calcola"
        Me.BtnCalc.UseVisualStyleBackColor = True
        '
        'BtnAnnulla
        '
        Me.BtnAnnulla.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnAnnulla.Image = CType(resources.GetObject("BtnAnnulla.Image"), System.Drawing.Image)
        Me.BtnAnnulla.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.BtnAnnulla.Location = New System.Drawing.Point(326, 152)
        Me.BtnAnnulla.Name = "BtnAnnulla"
        Me.BtnAnnulla.Size = New System.Drawing.Size(150, 50)
        Me.BtnAnnulla.TabIndex = 99
        Me.BtnAnnulla.Text = "&Annulla"
        Me.BtnAnnulla.UseVisualStyleBackColor = True
        '
        'frm_MisInt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.ClientSize = New System.Drawing.Size(639, 210)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnAnnulla)
        Me.Controls.Add(Me.BtnCalc)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frm_MisInt"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Punto nascosto per intersezione"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPtoA.ResumeLayout(False)
        Me.TabPtoA.PerformLayout()
        Me.TabPtoB.ResumeLayout(False)
        Me.TabPtoB.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPtoA As System.Windows.Forms.TabPage
    Friend WithEvents TabPtoB As System.Windows.Forms.TabPage
    Friend WithEvents BtnMisA As System.Windows.Forms.Button
    Friend WithEvents BtnSelA As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxtDislA As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxtDistA As System.Windows.Forms.TextBox
    Friend WithEvents LblPtoA As System.Windows.Forms.Label
    Friend WithEvents BtnMisB As System.Windows.Forms.Button
    Friend WithEvents BtnSelB As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TxtDislB As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TxtDistB As System.Windows.Forms.TextBox
    Friend WithEvents LblPtoB As System.Windows.Forms.Label
    Friend WithEvents BtnCalc As System.Windows.Forms.Button
    Friend WithEvents BtnAnnulla As System.Windows.Forms.Button
End Class
