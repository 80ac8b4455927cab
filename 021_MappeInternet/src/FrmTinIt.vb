' A dialog for choosing a TinItaly DEM file (GeoTIFF or zip) and the X and Y grid steps of the DTM
' to build from it. The button handlers gather input, and GeneraDTM checks it and resolves the tif
' path, extracting a zip into ThpTempDir when needed. On success it fills FileDEM, PassoX and
' PassoY, sets Annulla to False and closes, so the caller reads these properties after the dialog
' returns. The caller must set ThpTempDir before a zip is confirmed, and theme colours come from
' the user's registry settings through GetColorTheme.
Imports System.Drawing.Drawing2D
Imports System.IO

Public Class FrmTinIt

    ''' <summary>
    ''' Folder that zips are extracted into; the tif path in FileDEM is built from it.
    ''' </summary>
    Property ThpTempDir As String
    Property FileDEM As String
    Property PassoX As Single
    Property PassoY As Single
    ''' <summary>
    ''' True when the dialog is closed with btnClose and False only after GeneraDTM has passed every
    ''' check.
    ''' </summary>
    Property Annulla As Boolean

#Region " PROPRIETA' "

#End Region

#Region " EVENTI DEL FORM "

    Private Sub FrmTinIt_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.BackColor = GetColorTheme(1)

        ' ridimensiona il form in base ai controlli 
        Dim dx As Short = Me.Width - Me.ClientRectangle.Width
        ' dx and dy are the border and title bar sizes, added so that btnClose ends 6 pixels
        ' inside the client area.
        Dim dy As Short = Me.Height - Me.ClientRectangle.Height
        Me.Width = btnClose.Left + btnClose.Width + dx + 6
        Me.Height = btnClose.Top + btnClose.Height + dy + 6
    End Sub

    Private Sub FrmTinIt_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Using brshTopb As New SolidBrush(GetColorTheme(2))
            ' The band starts at x 224 and is 60 pixels high, and lbl_istruz takes the same colour
            ' so that it blends into the band.
            e.Graphics.FillRectangle(brshTopb, 224, 0, Me.ClientRectangle.Width - 224, 60) 'sfondo angolo alto
            lbl_istruz.BackColor = brshTopb.Color
            lbl_istruz.ForeColor = GetColorTheme(4)
        End Using

        Using pnr = New Pen(Drawing.Color.DarkGray, 1)
            e.Graphics.DrawLine(pnr, 0, 0, Me.ClientRectangle.Width, 0)  'linea bordo se titlebar non c'è
        End Using
    End Sub

#End Region

#Region " EVENTI COMANDI "

    Private Sub btnSelFile_Click(sender As Object, e As EventArgs) Handles btnSelFile.Click
        ' selezione file DEM TinItaly (tif o zip) da utilizzare
        Dim SelFILE = New OpenFileDialog
        SelFILE.FileName = ""
        SelFILE.Filter = "File GeoTIFF o zip|*.tif;*.tiff;*.zip|" &
                         "File GeoTIFF (*.tif)|*.tif;*.tiff|" &
                         "File compressi ZIP (*.zip)|*.zip"
        ' The label text serves as both the chosen path and the "nothing selected" placeholder
        ' that GeneraDTM tests for.
        If SelFILE.ShowDialog = DialogResult.OK Then
            LblFileDEM.Text = SelFILE.FileName
        End If
        SelFILE.Dispose()
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Annulla = True
        Me.Close()
    End Sub

    Private Sub BtnElabDTM_Click(sender As Object, e As EventArgs) Handles BtnElabDTM.Click
        'Elaborazione
        GeneraDTM()
    End Sub

    Private Sub BtnWEB_Click(sender As Object, e As EventArgs) Handles BtnWEB10.Click
        Process.Start(My.Settings.URLtinitaly_down10)
    End Sub

    Private Sub BtnWEB11_Click(sender As Object, e As EventArgs) Handles BtnWEB11.Click
        Process.Start(My.Settings.URLtinitaly_down11)
    End Sub

    Private Sub lblMappa_Click(sender As Object, e As EventArgs) Handles lblMappa.Click
        Process.Start(My.Settings.URLtinitaly)
    End Sub

    'Controlla i dati inseriti, prepara il file DEM e chiude il form
    Private Sub GeneraDTM()
        'Controllo file selezionato
        If LblFileDEM.Text = "Seleziona il file DEM..." Then
            ' This literal must match the label's initial text, or the missing-file check never
            ' fires.
            MessageBox.Show("Selezionare il file DEM da utilizzare per la creazione del DTM", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        'Controllo il valore del passo X del DTM 
        If Val(TxtPassoX.Text.Replace(",", ".")) <= 0 Then
            MessageBox.Show("Inserire un passo X maggiore di zero", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        'Controllo il valore del passo Y del DTM 
        If Val(TxtPassoY.Text.Replace(",", ".")) <= 0 Then
            MessageBox.Show("Inserire un passo Y maggiore di zero", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        'Estraggo zip in direcotry
        Dim nFile As String = LblFileDEM.Text
        Try
            If nFile.ToLower.EndsWith(".zip") Then
                ' ExtractToDirectory throws if a file it would write already exists in ThpTempDir,
                ' and the Catch below turns that into the warning.
                System.IO.Compression.ZipFile.ExtractToDirectory(nFile, ThpTempDir)
                ' The zip name keeps its casing. For "C:\Dati\Area.zip" this gives "Area", and the
                ' tif is expected at ThpTempDir\Area\Area.tif.
                nFile = Path.GetFileNameWithoutExtension(nFile)
                FileDEM = ThpTempDir & "\" & nFile & "\" & nFile & ".tif"
                If Not File.Exists(FileDEM) Then
                    MessageBox.Show("Problema nella decompressione del file zip. Estrarre il file tif manualmente e poi selezionarlo", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Exit Sub
                End If
            Else
                FileDEM = LblFileDEM.Text
            End If
        Catch ex As Exception
            MessageBox.Show("Problema nella decompressione del file zip. Estrarre il file tif manualmente e poi selezionarlo", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try

        ' This uses the same conversion as the checks, so both values are above zero. Val returns
        ' a Double, which is narrowed to Single here.
        PassoX = Val(TxtPassoX.Text.Replace(",", "."))
        PassoY = Val(TxtPassoY.Text.Replace(",", "."))

        ' Annulla is set before Close so the caller sees a confirmed result once the dialog
        ' returns.
        Annulla = False
        Me.Close()
    End Sub

#End Region

#Region " FUNZIONI & PROCEDURE "

    ''' <summary>
    ''' Returns a theme colour from an "R,G,B" string read with GetSetting, or from the built-in
    ''' default when no value is stored. TypeC values 1 to 4 select the setting, and any other value
    ''' gives black.
    ''' </summary>
    Private Function GetColorTheme(TypeC As Short) As Color
        Try
            Dim strTmp As String
            Select Case TypeC
                Case 1
                    strTmp = GetSetting("drasanexN", "temigraf", "ClrSfondoWin", "218,222,230")
                Case 2
                    strTmp = GetSetting("drasanexN", "temigraf", "ClrSfondoTb", "47,57,71")
                Case 3
                    strTmp = GetSetting("drasanexN", "temigraf", "ClrSfondoLbl", "47,57,71")
                Case 4
                    strTmp = GetSetting("drasanexN", "temigraf", "ClrTextLbl", "255,255,255")
                Case Else
                    strTmp = "0,0,0"
            End Select
            strTmp = strTmp.Trim()
            ' The text is split at the first and last comma, so "47,57,71" gives 47, 57 and 71. A
            ' string with one comma, a non-numeric part or a component outside 0 to 255 throws,
            ' and the colour falls back to Gray.
            Dim R As Short = CInt(strTmp.Substring(0, strTmp.IndexOf(",")))
            Dim G As Short = CInt(strTmp.Substring(strTmp.IndexOf(",") + 1, strTmp.LastIndexOf(",") - strTmp.IndexOf(",") - 1))
            Dim B As Short = CInt(strTmp.Substring(strTmp.LastIndexOf(",") + 1))
            Return Color.FromArgb(R, G, B)
        Catch ex As Exception
            Return Color.Gray
        End Try
    End Function

#End Region

End Class
