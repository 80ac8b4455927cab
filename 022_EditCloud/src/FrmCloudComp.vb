' Runs one point-cloud operation through the external CloudCompare executable and reports whether
' it produced a result. The caller fills the public fields and then shows the form. Load reads
' TipoCalc to reveal one parameter panel and seeds the radius boxes from DistMedPti. Each run
' button checks its text box, builds a command line around FileLasInput, starts the tool and
' blocks until it exits; if FileLasOutput then exists, the run counts as a success, every panel is
' hidden and PanelFine is shown. Theme colours come from ConfigManager settings, and control texts
' are translated once in the constructor.
Imports System.Windows.Forms
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports ConfigLib
Imports System.IO
Imports Language.Lingue

''' <summary>
''' Besides the controls, the only state is the public inputs and the language code; each run method
''' works on locals read from the current text boxes, so nothing carries over from one button press
''' to the next.
''' </summary>
Public Class FrmCloudComp


    'Dichiarazione delle variabili pubbliche che vengono impostate dal chiamante
    Public FileLasInput As String           'file las (input)
    ''' <summary>
    ''' Never passed to the tool: it is only the path tested after the tool exits, so it must match
    ''' the name the tool writes for a run to count as a success; the DTM comparison with a maximum
    ''' distance instead moves its own output onto this path.
    ''' </summary>
    Public FileLasOutput As String          'file las (output)
    ''' <summary>
    ''' Opened as the second input of the DTM comparison, after the cloud in FileLasInput.
    ''' </summary>
    Public FileObjInput As String           'file obj (input),  serve solo per confronto nuvola DTM
    ''' <summary>
    ''' Used as the process file name; if it cannot be started, Process.Start throws and the run
    ''' method's catch shows the error message.
    ''' </summary>
    Public CloudCompareEXE As String        'Eseguibile di Cloud Compare
    ''' <summary>
    ''' Values 1 to 7 each select one parameter panel in Load; any other value shows a generic
    ''' caption and no panel.
    ''' </summary>
    Public TipoCalc As Short                'tipo di elaborazione da fare
    ''' <summary>
    ''' Seeds both radius text boxes at load, formatted with two decimals and a dot.
    ''' </summary>
    Public DistMedPti As Single             'Distanza media tra punti della nuvola

    ''' <summary>
    ''' Read once when the instance is created, with ITA as fallback, and passed to every Traduci
    ''' call for captions and message boxes.
    ''' </summary>
    Private striLingua As String = ConfigManager.GetSetting("Language", "ITA")



    ''' <summary>
    ''' InitializeComponent must run first, because TraduciInterfaccia rewrites the Text of the
    ''' controls it creates.
    ''' </summary>
    Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        'Traduzione dell'interfaccia nella lingua dell'utente
        TraduciInterfaccia()

    End Sub

    ''' <summary>
    ''' Runs once before first display, so TipoCalc and DistMedPti must already hold the caller's
    ''' values here.
    ''' </summary>
    Private Sub FrmCloudComp_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.BackColor = GetColorTheme(1)

        ' The difference between outer and client size is the frame thickness on each axis, which
        ' lets the form be sized from the client position of btn_annulla.
        Dim hScroll As Short = (Me.Width - Me.ClientRectangle.Width)
        Dim vScroll As Short = (Me.Height - Me.ClientRectangle.Height)
        Const MyPadding As Short = 6

        ' Example: btn_annulla at Left 300 with Width 90 and a 16-pixel frame difference gives
        ' Width 300 + 90 + 16 + 6 = 412, so the client area is 396 wide and the button's right
        ' edge sits 6 pixels inside it.
        Me.Width = btn_annulla.Left + btn_annulla.Width + hScroll + MyPadding
        Me.Height = btn_annulla.Top + btn_annulla.Height + vScroll + MyPadding

        ' Both boxes start at the average spacing; MyOutFormat forces a dot, which Val expects
        ' when the run methods read the text back.
        TxtRaggioDist.Text = MyOutFormat(DistMedPti, "0.00")
        TxtNoiseSfera.Text = MyOutFormat(DistMedPti, "0.00")

        ' Only the panel that matches TipoCalc is made visible; this block does not touch the
        ' other panels.
        Select Case TipoCalc
            Case 1 'calcolo delle normali
                lbl_info.Text = TradGlob.Traduci("Calcolo delle normali", striLingua, "TabMsg")
                PanelNormali.Visible = True
            Case 2 'calcolo terreno con CSF
                ' Two translated lines are joined with vbCrLf, so the caption breaks at a fixed
                ' point inside the header band.
                lbl_info.Text = TradGlob.Traduci("Estrazione del terreno con il metodo CSF", striLingua, "TabMsg") & vbCrLf & TradGlob.Traduci("( Cloth Simulation Filter )", striLingua, "TabMsg")
                PanelCSF.Visible = True
            Case 3 'riduzione numero punti in nuvola
                lbl_info.Text = TradGlob.Traduci("Riduzione numero punti della nuvola con", striLingua, "TabMsg") & vbCrLf & TradGlob.Traduci("impostazione della distanza minima", striLingua, "TabMsg")
                PanelRiduci.Visible = True
            Case 4 'eliminazione punti anomali SOR (Statistical Outlier Removal)
                lbl_info.Text = TradGlob.Traduci("Eliminazione punti anomali tramite analisi", striLingua, "TabMsg") & vbCrLf & TradGlob.Traduci("statistica dei punti vicini (SOR)", striLingua, "TabMsg")
                PanelSOR.Visible = True
            Case 5 'Elimina punti duplicati
                lbl_info.Text = TradGlob.Traduci("Eliminazione punti duplicati", striLingua, "TabMsg")
                PanelDuplicati.Visible = True
            Case 6 'riduzione rumore
                lbl_info.Text = TradGlob.Traduci("Riduzione del rumore", striLingua, "TabMsg")
                PanelNoise.Visible = True
            Case 7 'confronto nuvola DTM
                lbl_info.Text = TradGlob.Traduci("Confronto nuvola DTM", striLingua, "TabMsg")
                PanelC2M_DIST.Visible = True

            ' Unknown codes still get a caption, but no panel is made visible.
            Case Else
                lbl_info.Text = TradGlob.Traduci("Elaborazione con Cloud Compare", striLingua, "TabMsg")
        End Select

    End Sub
    ''' <summary>
    ''' Repaints the header band, the bottom gradient and the top border on every paint, reading the
    ''' theme colours from configuration through GetColorTheme each time.
    ''' </summary>
    Private Sub FrmCloudComp_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        Using bwBrush As New SolidBrush(GetColorTheme(2))

            ' The band is 60 pixels tall and spans the full client width; lbl_info takes the same
            ' colour so it blends into the band rather than showing the form background.
            e.Graphics.FillRectangle(bwBrush, 0, 0, Me.ClientRectangle.Width, 60)
            lbl_info.BackColor = bwBrush.Color
            lbl_info.ForeColor = GetColorTheme(4)
            ' The 48 by 48 icon placed at (10,4) ends at y 52, leaving 8 pixels of band below it.
            e.Graphics.DrawImage(My.Resources.cc_calc, 10, 4, 48, 48)

        End Using

        '########### GRADIENT BACKGROUND PANEL BOTTOM ###############
        Dim R_Pannello As Rectangle = New Rectangle(0, btn_annulla.Top - 6, _
                                                    ClientRectangle.Width, _
                                                    ClientRectangle.Height - btn_annulla.Top + 6)
        ' The rectangle starts 6 pixels above btn_annulla and reaches the client bottom; at 90
        ' degrees the gradient runs top to bottom, from the form background to the band colour.
        Using _Brush As New LinearGradientBrush(R_Pannello, BackColor, GetColorTheme(2), 90.0F, False)
            e.Graphics.FillRectangle(_Brush, R_Pannello)
        End Using

        'Draw Line Form
        Using myPen As New Pen(Color.DarkGray, 1)
            ' One-pixel dark grey line along the top edge of the client area.
            e.Graphics.DrawLine(myPen, 0, 0, ClientRectangle.Width, 0)
        End Using


    End Sub

    ''' <summary>
    ''' Each run button only forwards to its worker method; validation, the process launch and the
    ''' result check all live there.
    ''' </summary>
    Private Sub BtnCalcNormali_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCalcNormali.Click
        CreaFileNormali()
    End Sub

    Private Sub BtnCalcTerreno_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnCalcTerreno.Click
        TrovaTerrenoCSF()
    End Sub

    Private Sub BtnRiduciNuv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRiduciNuv.Click
        RiduciPuntiNuvola()
    End Sub

    Private Sub BtnFiltroSOR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFiltroSOR.Click
        ApplicaFiltroSOR()
    End Sub

    Private Sub BtnElimDup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnElimDup.Click
        EliminaPuntiDuplicati()
    End Sub

    Private Sub BtnFiltroNoise_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFiltroNoise.Click
        ApplicaRiduzioneRumore()
    End Sub

    Private Sub BtnC2M_DIST_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnC2M_DIST.Click
        ConfrontoNuvolaDTM()
    End Sub

    Private Sub btn_annulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_annulla.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Maps a theme slot (1 window background, 2 header band, 3 label background, 4 label text) to
    ''' a colour parsed from an R,G,B setting string; any other slot yields black, and any parse or
    ''' range failure yields gray.
    ''' </summary>
    Private Function GetColorTheme(ByVal TypeC As Short) As Color
        Try
            Dim valore As String
            Dim R As Short
            Dim G As Short
            Dim B As Short

            Select Case TypeC
                Case 1
                    valore = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    valore = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    valore = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    valore = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case Else
                    valore = "0,0,0"
            End Select


            valore = valore.Trim
            ' The string is split on its first and last comma. For 218,222,230 the first comma is
            ' at 3, so R = 218; the last is at 7, so G is taken from index 4 with length 7 - 3 - 1
            ' = 3, giving 222; B is everything after index 7, giving 230.
            R = CInt(valore.Substring(0, valore.IndexOf(",")))
            G = CInt(valore.Substring(valore.IndexOf(",") + 1, valore.LastIndexOf(",") - valore.IndexOf(",") - 1))
            B = CInt(valore.Substring(valore.LastIndexOf(",") + 1))

            ' Color.FromArgb rejects components outside 0 to 255, and a string with fewer than two
            ' commas makes Substring throw; both cases end in the catch.
            Return Color.FromArgb(R, G, B)
        Catch ex As Exception
            Return Color.Gray
        End Try

    End Function

    ''' <summary>
    ''' Formats with a VB pattern under the current culture, then turns every comma into a dot so
    ''' the text does not depend on the decimal separator; a non-zero Campo pads with trailing
    ''' spaces up to that width and never truncates. Example: 1.5 with 0.00 under an Italian culture
    ''' gives 1,50, returned as 1.50, and with Campo 6 as 1.50 followed by two spaces.
    ''' </summary>
    Private Function MyOutFormat(ByVal MyValue As Object, ByVal MyDecimal As String, Optional ByVal Campo As Integer = 0) As String
        Dim stringTemp As String
        stringTemp = Format(MyValue, MyDecimal)
        stringTemp = stringTemp.Replace(",", ".")
        If Campo <> 0 Then
            If stringTemp.Length < Campo Then
                stringTemp = stringTemp + Space(Campo - stringTemp.Length)
            End If
        End If
        MyOutFormat = stringTemp
    End Function

    ''' <summary>
    ''' Called only from the success branches, leaving PanelFine as the one visible result view;
    ''' LblIstruz is hidden together with the panels.
    ''' </summary>
    Private Sub NascondiPannelli()
        PanelCSF.Visible = False
        PanelDuplicati.Visible = False
        PanelNoise.Visible = False
        PanelNormali.Visible = False
        PanelRiduci.Visible = False
        PanelSOR.Visible = False
        PanelC2M_DIST.Visible = False
        LblIstruz.Visible = False
    End Sub

    ''' <summary>
    ''' Computes normals with the given radius and saves the cloud with them. Val accepts only a dot
    ''' as decimal separator and stops at the first character it cannot read, so 0,5 becomes 0.5
    ''' after the replace, while text such as abc gives 0 and is rejected before any process starts.
    ''' </summary>
    Private Sub CreaFileNormali()
        Dim RaggioForti As Single
        RaggioForti = Val(TxtRaggioDist.Text.Replace(",", "."))
        If RaggioForti <= 0 Then
            MessageBox.Show(TradGlob.Traduci("Raggio non valido", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Try
            ' Set before the blocking wait, because the UI thread handles no messages until the
            ' tool exits.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim startInfo As New System.Diagnostics.ProcessStartInfo

            'Parametri cloud compare 005
            startInfo.FileName = CloudCompareEXE
            ' In order: open the quoted input with automatic global shift, export as LAS without
            ' timestamped names, save automatically, compute octree normals with the radius,
            ' convert the normals to HSV colours and save. Single.ToString follows the current
            ' culture, so the replace turns 0,5 into 0.5 on the command line.
            startInfo.Arguments = " -O -GLOBAL_SHIFT AUTO " & Convert.ToChar(34) & FileLasInput & Convert.ToChar(34) & " -C_EXPORT_FMT LAS -NO_TIMESTAMP -AUTO_SAVE ON -OCTREE_NORMALS " & RaggioForti.ToString.Trim.Replace(",", ".") & " -NORMALS_TO_HSV -SAVE_CLOUDS"

            startInfo.WindowStyle = ProcessWindowStyle.Normal
            Dim StartProcess As Process = System.Diagnostics.Process.Start(startInfo)
            ' Blocks the UI thread until the tool exits, so the form neither repaints nor responds
            ' in the meantime.
            StartProcess.WaitForExit() 'attendi la fine del software prima di proseguire
            ' HasExited is true once WaitForExit returns, so success is decided by the file check
            ' alone.
            If StartProcess.HasExited = True Then
                ' ok, il programma è stato eseguito
                If System.IO.File.Exists(FileLasOutput) = True Then
                    'ok, il file è stato creato
                    NascondiPannelli()
                    PanelFine.Visible = True
                Else
                    MessageBox.Show(TradGlob.Traduci("Errore nella creazione delle normali", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                End If
            End If

            ' Close and then Dispose release the process handle; the tool itself has already
            ' exited.
            StartProcess.Close()
            StartProcess.Dispose()

        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            ' The translated prefix and the exception text are joined with no separator.
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Extracts ground points with the cloth simulation filter. The scene type comes from the three
    ''' radio buttons and falls back to RELIEF when none is checked; the cloth resolution and the
    ''' classification threshold must both be strictly positive.
    ''' </summary>
    Private Sub TrovaTerrenoCSF()
        Dim TipoOrograf As String
        If OpCSF_Flat.Checked = True Then
            'pianura
            TipoOrograf = "FLAT"
        ElseIf OpCSF_Relief.Checked = True Then
            'collina
            TipoOrograf = "RELIEF"
        ElseIf OpCSF_Slope.Checked = True Then
            'montagna
            TipoOrograf = "SLOPE"
        Else
            TipoOrograf = "RELIEF"
        End If

        Dim Risoluzione As Single
        ' Read through Val on the comma-to-dot text, so 0,5 and 0.5 both give 0.5, and empty or
        ' unreadable text gives 0 and is rejected.
        Risoluzione = Val(TxtCSF_Risol.Text.Replace(",", "."))
        If Risoluzione <= 0 Then
            MessageBox.Show(TradGlob.Traduci("Maglia griglia non valida", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim SogliaTaglio As Single
        ' Checked separately so each invalid field gets its own message, and both checks finish
        ' before any process starts.
        SogliaTaglio = Val(TxtCSF_OffSet.Text.Replace(",", "."))
        If SogliaTaglio <= 0 Then
            MessageBox.Show(TradGlob.Traduci("Soglia di taglio non valida", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim startInfo As New System.Diagnostics.ProcessStartInfo

            'Parametri cloud compare 005
            startInfo.FileName = CloudCompareEXE
            ' Example: SLOPE with resolution 0.5 and threshold 0.3 appends -CSF -SCENES SLOPE
            ' -CLOTH_RESOLUTION 0.5 -CLASS_THRESHOLD 0.3 -EXPORT_GROUND after the shared open and
            ' export options.
            startInfo.Arguments = " -O -GLOBAL_SHIFT AUTO " & Convert.ToChar(34) & FileLasInput & Convert.ToChar(34) & " -C_EXPORT_FMT LAS -NO_TIMESTAMP -CSF -SCENES " & TipoOrograf & " -CLOTH_RESOLUTION " & Risoluzione.ToString.Trim.Replace(",", ".") & " -CLASS_THRESHOLD " & SogliaTaglio.ToString.Trim.Replace(",", ".") & " -EXPORT_GROUND"

            startInfo.WindowStyle = ProcessWindowStyle.Normal
            Dim StartProcess As Process = System.Diagnostics.Process.Start(startInfo)
            StartProcess.WaitForExit() 'attendi la fine del software prima di proseguire
            If StartProcess.HasExited = True Then
                ' ok, il programma è stato eseguito
                If System.IO.File.Exists(FileLasOutput) = True Then
                    'ok, il file è stato creato
                    NascondiPannelli()
                    PanelFine.Visible = True
                Else
                    MessageBox.Show(TradGlob.Traduci("Errore nella ricerca dei punti del terreno", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                End If
            End If

            StartProcess.Close()
            StartProcess.Dispose()

        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Subsamples the cloud with the SPATIAL method, passing the minimum distance typed by the
    ''' user; zero, negative or unreadable text is rejected before any process starts.
    ''' </summary>
    Private Sub RiduciPuntiNuvola()
        Dim distanza As Single
        distanza = Val(TxtDistMin.Text.Replace(",", "."))
        If distanza <= 0 Then
            MessageBox.Show(TradGlob.Traduci("Distanza minima non valida", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim startInfo As New System.Diagnostics.ProcessStartInfo

            'Parametri cloud compare 005
            startInfo.FileName = CloudCompareEXE
            ' Example: a distance of 0.25 makes the command end in -SS SPATIAL 0.25.
            startInfo.Arguments = " -O -GLOBAL_SHIFT AUTO " & Convert.ToChar(34) & FileLasInput & Convert.ToChar(34) & " -C_EXPORT_FMT LAS -NO_TIMESTAMP -SS SPATIAL " & distanza.ToString.Trim.Replace(",", ".")

            startInfo.WindowStyle = ProcessWindowStyle.Normal
            Dim StartProcess As Process = System.Diagnostics.Process.Start(startInfo)
            StartProcess.WaitForExit() 'attendi la fine del software prima di proseguire
            If StartProcess.HasExited = True Then
                ' ok, il programma è stato eseguito
                If System.IO.File.Exists(FileLasOutput) = True Then
                    'ok, il file è stato creato
                    NascondiPannelli()
                    PanelFine.Visible = True
                Else
                    MessageBox.Show(TradGlob.Traduci("Errore nella riduzione dei punti", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                End If
            End If

            StartProcess.Close()
            StartProcess.Dispose()

        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Removes statistical outliers, passing the neighbour count from TxtPtiDitMed and a fixed
    ''' second value of 1 to the -SOR option.
    ''' </summary>
    Private Sub ApplicaFiltroSOR()
        Dim ptiDist As Integer
        ' Val returns a Double and Convert.ToInt32 rounds halves to the even integer, so 3.5
        ' becomes 4 and 2.5 becomes 2; any result of 2 or less is rejected, which makes 3 the
        ' smallest count accepted.
        ptiDist = Convert.ToInt32(Val(TxtPtiDitMed.Text.Replace(",", ".")))
        If ptiDist <= 2 Then
            MessageBox.Show(TradGlob.Traduci("Numero punti non corretto (minimo 2)", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim startInfo As New System.Diagnostics.ProcessStartInfo

            'Parametri cloud compare 005
            startInfo.FileName = CloudCompareEXE
            ' For 6 neighbours the command ends in -SOR 6 1; the replace changes nothing for an
            ' integer but keeps the same pattern as the other builders.
            startInfo.Arguments = " -O -GLOBAL_SHIFT AUTO " & Convert.ToChar(34) & FileLasInput & Convert.ToChar(34) & " -C_EXPORT_FMT LAS -NO_TIMESTAMP -SOR " & ptiDist.ToString.Trim.Replace(",", ".") & " 1"

            startInfo.WindowStyle = ProcessWindowStyle.Normal
            Dim StartProcess As Process = System.Diagnostics.Process.Start(startInfo)
            StartProcess.WaitForExit() 'attendi la fine del software prima di proseguire
            If StartProcess.HasExited = True Then
                ' ok, il programma è stato eseguito
                If System.IO.File.Exists(FileLasOutput) = True Then
                    'ok, il file è stato creato
                    NascondiPannelli()
                    PanelFine.Visible = True
                Else
                    MessageBox.Show(TradGlob.Traduci("Errore nell'applicazione del filtro SOR", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                End If
            End If

            StartProcess.Close()
            StartProcess.Dispose()

        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Passes the distance from TxtDistMinDup to the -RDP option and then saves the clouds; zero,
    ''' negative or unreadable text stops before the process starts.
    ''' </summary>
    Private Sub EliminaPuntiDuplicati()
        Dim ptiDist As Single
        ptiDist = Val(TxtDistMinDup.Text.Replace(",", "."))
        If ptiDist <= 0 Then
            MessageBox.Show(TradGlob.Traduci("Distanza minima non corretta", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim startInfo As New System.Diagnostics.ProcessStartInfo

            'Parametri cloud compare 005
            startInfo.FileName = CloudCompareEXE
            ' Example: 0.01 yields -RDP 0.01 -SAVE_CLOUDS after the shared open and export
            ' options.
            startInfo.Arguments = " -O -GLOBAL_SHIFT AUTO " & Convert.ToChar(34) & FileLasInput & Convert.ToChar(34) & " -C_EXPORT_FMT LAS -NO_TIMESTAMP -RDP " & ptiDist.ToString.Trim.Replace(",", ".") & " -SAVE_CLOUDS"

            startInfo.WindowStyle = ProcessWindowStyle.Normal
            Dim StartProcess As Process = System.Diagnostics.Process.Start(startInfo)
            StartProcess.WaitForExit() 'attendi la fine del software prima di proseguire
            If StartProcess.HasExited = True Then
                ' ok, il programma è stato eseguito
                If System.IO.File.Exists(FileLasOutput) = True Then
                    'ok, il file è stato creato
                    NascondiPannelli()
                    PanelFine.Visible = True
                Else
                    MessageBox.Show(TradGlob.Traduci("Errore nell'eliminazione dei punti duplicati", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                End If
            End If

            StartProcess.Close()
            StartProcess.Dispose()

        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Builds the -NOISE option in one of two neighbourhood modes, RADIUS with a distance from
    ''' TxtNoiseSfera or KNN with a neighbour count from TxtNoisePunti, followed by the fixed tokens
    ''' REL 1.0 RIP.
    ''' </summary>
    Private Sub ApplicaRiduzioneRumore()
        Dim modoVicini As String = ""       'RADIUS oppure KNN
        Dim parametro As String = ""        'distanza raggio oppure numero punti
        Dim R_Temp As Single                'distanza raggio
        Dim K_Temp As Integer               'numero punti

        ' Both options sit in PanelNoise and OpNoiseSfera starts checked, so exactly one is
        ' checked. modoVicini picks the tool's neighbour mode, and parametro carries either the radius
        ' or the count.
        If OpNoiseSfera.Checked = True Then
            'Si seleziona numero punti in base al raggio
            modoVicini = "RADIUS"
            ' The radius is written into parametro before the check, but a rejected value exits
            ' before parametro is used.
            R_Temp = Val(TxtNoiseSfera.Text.Replace(",", "."))
            parametro = R_Temp.ToString.Trim.Replace(",", ".")
            If R_Temp <= 0 Then
                MessageBox.Show(TradGlob.Traduci("Raggio di ricerca dei punti non valido", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        ' Tested on its own rather than as an else branch, so a checked KNN option overrides the
        ' RADIUS values; with neither option checked, modoVicini and parametro stay empty.
        If OpNoiseVicini.Checked = True Then
            'si seleziona solo numero punti
            modoVicini = "KNN"
            ' Same rounding as the SOR count: 2.5 becomes 2 and is rejected, so 3 is the smallest
            ' count accepted.
            K_Temp = Convert.ToInt32(Val(TxtNoisePunti.Text.Replace(",", ".")))
            parametro = K_Temp.ToString.Trim.Replace(",", ".")
            If K_Temp <= 2 Then
                MessageBox.Show(TradGlob.Traduci("Numero punti non corretto (minimo 2)", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim startInfo As New System.Diagnostics.ProcessStartInfo

            'Parametri cloud compare 005
            startInfo.FileName = CloudCompareEXE
            ' Example: radius 0.2 gives -NOISE RADIUS 0.2 REL 1.0 RIP, and eight neighbours give
            ' -NOISE KNN 8 REL 1.0 RIP.
            startInfo.Arguments = " -O -GLOBAL_SHIFT AUTO " & Convert.ToChar(34) & FileLasInput & Convert.ToChar(34) & " -C_EXPORT_FMT LAS -NO_TIMESTAMP -NOISE " & modoVicini & " " & parametro & " REL 1.0 RIP"  'RIP = rimuovi punti chiamati noise, chiara l'opzione di mantenere solo i punti validi con "-NOISE_KEEP"

            startInfo.WindowStyle = ProcessWindowStyle.Normal
            Dim StartProcess As Process = System.Diagnostics.Process.Start(startInfo)
            StartProcess.WaitForExit() 'attendi la fine del software prima di proseguire
            If StartProcess.HasExited = True Then
                ' ok, il programma è stato eseguito
                If System.IO.File.Exists(FileLasOutput) = True Then
                    'ok, il file è stato creato
                    NascondiPannelli()
                    PanelFine.Visible = True
                Else
                    MessageBox.Show(TradGlob.Traduci("Errore nella riduzione del rumore", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                End If
            End If

            StartProcess.Close()
            StartProcess.Dispose()

        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    ''' <summary>
    ''' Computes cloud-to-mesh distances by opening both files in one tool run, the cloud first and
    ''' the OBJ second, and keeps the distances as a scalar field, because the conversion to RGB is
    ''' switched off.
    ''' </summary>
    Private Sub ConfrontoNuvolaDTM()

        'Se distanza massima è 0 allora confronto fino alla distanza massima tra i punti della nuvola
        'altrimenti ignora le distanze maggiori della soglia indicata
        'ATTENZIONE: creerebbe nuvole troppo grandi se la distanza è troppo grande. 

        Dim distanza As Single
        distanza = Val(TxtDMaxC2M_DIST.Text.Replace(",", "."))
        ' Unlike the other runs, zero passes this check; only negative values are rejected.
        If distanza < 0 Then
            MessageBox.Show(TradGlob.Traduci("Distanza massima non valida", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim NomeOutput As String
            Dim startInfo As New System.Diagnostics.ProcessStartInfo

            'Parametri cloud compare 005
            startInfo.FileName = CloudCompareEXE
            ' The two branches differ only in the -MAX_DIST option and in the file name expected
            ' afterwards.
            If distanza = 0 Then
                startInfo.Arguments = " -O -GLOBAL_SHIFT AUTO " & Convert.ToChar(34) & FileLasInput & Convert.ToChar(34) & " -O -GLOBAL_SHIFT AUTO " & Convert.ToChar(34) & FileObjInput & Convert.ToChar(34) & " -C_EXPORT_FMT LAS -NO_TIMESTAMP -AUTO_SAVE ON -C2M_DIST -SF_CONVERT_TO_RGB FALSE"
                NomeOutput = FileLasOutput
            Else
                startInfo.Arguments = " -O -GLOBAL_SHIFT AUTO " & Convert.ToChar(34) & FileLasInput & Convert.ToChar(34) & " -O -GLOBAL_SHIFT AUTO " & Convert.ToChar(34) & FileObjInput & Convert.ToChar(34) & " -C_EXPORT_FMT LAS -NO_TIMESTAMP -AUTO_SAVE ON -C2M_DIST -MAX_DIST " & distanza.ToString.Trim.Replace(",", ".") & " -SF_CONVERT_TO_RGB FALSE"
                ' With a cap, the expected output sits in the folder of FileLasOutput under a name
                ' built from the distance; for 2.5 it is
                ' cclastemp_C2M_DIST_MAX_DIST_2.5_SF_CONVERT_TO_RGB.las, so the distance text here
                ' must match the one in the arguments exactly.
                NomeOutput = Path.GetDirectoryName(FileLasOutput) & "\" & "cclastemp_C2M_DIST_MAX_DIST_" & distanza.ToString.Trim.Replace(",", ".") & "_SF_CONVERT_TO_RGB.las"
            End If

            startInfo.WindowStyle = ProcessWindowStyle.Normal
            Dim StartProcess As Process = System.Diagnostics.Process.Start(startInfo)
            StartProcess.WaitForExit() 'attendi la fine del software prima di proseguire
            If StartProcess.HasExited = True Then
                ' ok, il programma è stato eseguito
                If System.IO.File.Exists(NomeOutput) = True Then
                    'ok, il file è stato creato
                    If NomeOutput.ToLower <> FileLasOutput.ToLower Then
                        'file temporaneo rinominato cambiando il nome
                        If File.Exists(FileLasOutput) = True Then
                            'cancella il file esistente
                            File.Delete(FileLasOutput)
                        End If
                        ' File.Move throws when the target already exists, which is why any
                        ' previous FileLasOutput is deleted first; the lower-case comparison above
                        ' keeps the same path written in different case from being treated as a
                        ' rename.
                        File.Move(NomeOutput, FileLasOutput)
                        File.Delete(NomeOutput)
                    End If

                    ' Reached both when no rename was needed and after a successful rename; a
                    ' failing delete or move throws into the catch, and the panels stay as they
                    ' were.
                    NascondiPannelli()
                    PanelFine.Visible = True

                Else
                    MessageBox.Show(TradGlob.Traduci("Errore nel confronto nuvola DTM", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                End If
            End If

            StartProcess.Close()
            StartProcess.Dispose()

        Catch ex As Exception
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

#Region "Traduzione interfaccia"
    ''' <summary>
    ''' Translates the form title and, through TraduciControlli, every control text in the tree; the
    ''' loop below looks only at the top-level controls and hands any ToolStrip to TraduciToolStrip.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        ' Traduci il titolo della Form
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        ' Traduci i controlli della Form, inclusi i controlli annidati
        TraduciControlli(Me.Controls)

        If TypeOf Me Is Form Then
            ' Traduci i controlli dinamici nel ContextMenuStrip
            For Each ctrl As Object In Me.Controls
                If TypeOf (ctrl) Is ToolStrip Then
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                End If

                If TypeOf (ctrl) Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(ctrl, ToolStripMenuItem))
                End If


            Next
        End If
    End Sub

    ''' <summary>
    ''' Walks the control tree depth-first. Each listed control type gets its Text replaced with the
    ''' in-memory translation, and any control with children is descended into whatever its type, so
    ''' labels inside panels and group boxes are reached.
    ''' </summary>
    Private Sub TraduciControlli(ByVal controls As Control.ControlCollection)
        For Each ctrl As Control In controls
            Select Case True
                ' Select Case True takes the first TypeOf that matches; CheckBox and RadioButton
                ' need their own cases because they derive from ButtonBase rather than Button,
                ' while MenuStrip and StatusStrip fall into the ToolStrip case as subclasses.
                Case TypeOf (ctrl) Is Button
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)

                Case TypeOf (ctrl) Is Label
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)

                Case TypeOf (ctrl) Is CheckBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)

                Case TypeOf (ctrl) Is RadioButton
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)

                Case TypeOf (ctrl) Is TabPage
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)

                Case TypeOf (ctrl) Is GroupBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)

                Case TypeOf (ctrl) Is ToolStrip
                    TraduciToolStrip(CType(ctrl, ToolStrip))

                ' Text boxes and other unlisted types keep their designer text.
                Case Else
            End Select

            ' Se il controllo ha controlli annidati, traducili ricorsivamente
            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles three item kinds: buttons and labels (status labels included, as they derive from
    ''' ToolStripLabel) get text and tooltip, menu items get text and then their whole submenu tree,
    ''' and drop-down buttons get text, tooltip and their drop-down entries; other item kinds are
    ''' left as they are.
    ''' </summary>
    Private Sub TraduciToolStrip(ByVal toolStrip As ToolStrip)
        For Each item As ToolStripItem In toolStrip.Items
            If TypeOf (item) Is ToolStripButton OrElse TypeOf (item) Is ToolStripLabel Then
                ' Traduci i pulsanti e le etichette direttamente
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf (item) Is ToolStripMenuItem Then
                ' Traduci il testo del menu principale
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                ' Traduci i sottomenu del menu principale
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            ElseIf TypeOf (item) Is ToolStripDropDownButton Then
                ' Traduci il testo della ToolStripDropDownButton
                item.Text = TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
                ' Traduci i sottomenu del menu della ToolStripDropDownButton
                TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Recurses into each submenu that is itself a ToolStripMenuItem, so nesting of any depth is
    ''' translated; separators and other entries get only their own text and tooltip.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        For Each subItem As ToolStripItem In menuItem.DropDownItems
            ' Traduci il testo del sottomenu
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            ' Se il sottomenu ha altri sottomenu, traducili ricorsivamente
            If TypeOf (subItem) Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Works like the menu walk one level up: each drop-down entry is translated, and menu entries
    ''' go on into TraduciToolStripMenuItems for the deeper levels.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        For Each subItem As ToolStripItem In dropDownButton.DropDownItems
            ' Traduci il testo del sottomenu
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            ' Se il sottomenu è un ToolStripMenuItem, traduci ricorsivamente i sottomenu di questo sottomenu
            If TypeOf (subItem) Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub
#End Region

End Class
