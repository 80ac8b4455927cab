' Event handlers for an import/export form that moves survey data between files or instruments and
' the program. On load, the form sizes itself around the close button, applies theme colours, runs
' the loading routines in a fixed order, and uses Modo to keep either the download tab or the
' reload tab. Picking an entry in ListFormat calls DeterminaFormatoAttivo to set FormatoAttivo.
' The import, export, reload and help buttons then all read ElencoFormati(FormatoAttivo). Settings
' are loaded during Load and saved again in FormClosed, and both interrupt buttons only set the
' shared Interrompi flag.
Imports System.IO
Imports ConfigLib.ConfigManager
Imports Language.Lingue
Imports NorbeRix

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Region " Variabili privata "

Public Property FileTHR As String
''' <summary>
''' Read in ThImport_Load, so it must be set before the form is shown. A value of 1 removes the
''' reload tab, 2 removes the download tab and hides both import buttons, and any other value keeps
''' both tabs.
''' </summary>
Public Property Modo As Short
''' <summary>
''' BtnRicarica_Click joins this with "\strumout.tmp", so a trailing backslash here would give a
''' doubled separator.
''' </summary>
Public Property ThpTempDir As String
''' <summary>
''' Handed to ShowEditor when a format's help is a file.
''' </summary>
Public Property ThpResDir As String

Public Property FileOut As String
Public Property FileSR As String
Public Property NomeLavoro As String = ""

Public Property NumProcGuidata As Short
Public Property VerPers As Short
    
        ''' <summary>
        ''' A field initializer, so it is read once per instance before the constructor body runs,
        ''' with "ITA" as the default. Every TradGlob.Traduci call in this form uses it as the
        ''' target language.
        ''' </summary>
        Dim striLingua As String = GetSetting("Language", "ITA")

#End Region

#Region " Dichiarazioni dati Drasanex "

    ''' <summary>
    ''' ReadOnly, so the port object created with the form is never replaced.
    ''' </summary>
    Private ReadOnly PortCOM As New System.IO.Ports.SerialPort()

#End Region

#Region " Initializzazioni "

    ''' <summary>
    ''' InitializeComponent must run first because ImpostaInterfaccia and TraduciInterfaccia work on
    ''' the controls it creates.
    ''' </summary>
    Public Sub New()

        ' La chiamata è richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        ImpostaInterfaccia()
        TraduciInterfaccia()

    End Sub

    Private Sub ThImport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim DifferenzaLarghezza As Short
        Dim DifferenzaAltezza As Short
        Dim BordoDestro As Integer
        Dim BordoBasso As Integer

        ' True only while this handler runs; it is reset as the last step of Load.
        OnLoadForm = True
        BackColor = GetColorTheme(1)

        '-------------------------------------------
        '   Determinazione dimensioni della form
        '-------------------------------------------
        DifferenzaLarghezza = Width - ClientRectangle.Width
        ' The difference between outer and client size is the border and title thickness, added
        ' back so the client area ends 6 px past the close button. Example: BtnClose.Left 500,
        ' Width 80 and a width difference of 16 give Width = 500 + 80 + 16 + 6 = 602.
        DifferenzaAltezza = Height - ClientRectangle.Height
        BordoDestro = BtnClose.Left + BtnClose.Width + DifferenzaLarghezza + 6
        BordoBasso = BtnClose.Top + BtnClose.Height + DifferenzaAltezza + 6
        Width = BordoDestro
        Height = BordoBasso

        '--------------------------------------
        '   Visualizzazione labels in colore
        '--------------------------------------
        LblTit1.BackColor = GetColorTheme(3)
        LblOpForm.BackColor = GetColorTheme(3)
        LblTit2.BackColor = GetColorTheme(3)
        LblTit3.BackColor = GetColorTheme(3)
        LblTit4.BackColor = GetColorTheme(3)
        LblTit5.BackColor = GetColorTheme(3)
        LblTit6.BackColor = GetColorTheme(3)

        '-----------------------------------------
        '   Determinazione titolo della finestra 
        '-----------------------------------------
        Text = GetSetting("AppName", "Drasanex") & " " & "Import/Export"

        '--------------------------------------
        '   Inizializzazioni per lista profili
        '--------------------------------------
        ListProfili.View = View.Details
        ListProfili.FullRowSelect = True
        ListProfili.GridLines = True
        ListProfili.MultiSelect = False
        ' Two translated headers with widths of 200 and 150 pixels, for the profile name and its
        ' date and time.
        ListProfili.Columns.Add(TradGlob.Traduci("Nome profilo", striLingua, "TabMsg"), 200, HorizontalAlignment.Left)
        ListProfili.Columns.Add(TradGlob.Traduci("Data e Ora", striLingua, "TabMsg"), 150, HorizontalAlignment.Left)

        '---------------------------------------------
        '   Popolazione delle liste a video (Formato)
        '---------------------------------------------
        PopolaForm()

        '------------------------------------
        '   Lettura elenco formati disponibili 
        '------------------------------------
        CaricaFormati()

        '-----------------------------------------------
        '   Lettura originale dati da apparecchiatura
        '-----------------------------------------------
        CaricaStrumenti()

        '-----------------------------------------------
        '           Caricamento delle impostazioni 
        '-----------------------------------------------
        CaricaImpostazioni()

        ' Runs after CaricaImpostazioni, so the tab removal acts on the already loaded interface.
        ' Export mode also loads the station coordinates and the reference system.
        Select Case Modo
            Case 1 ' Import
                ' Import mode keeps only the download tab.
                TabImport.TabPages.Remove(TabRicarico)
            Case 2 ' Export
                ' Export mode keeps only the reload tab and hides both ways of importing.
                TabImport.TabPages.Remove(TabScarico)
                BtnImpFile.Visible = False
                BtnProcGuid.Visible = False

                ' Caricamento materiale sulla stazione nei formati supportati in uscita
                CaricaCoordinateDaTracciare()
                CaricaSistemaRiferimento()
        End Select

        ' Caricamento profiili certificati
        CaricaProfiliStrumento()

        ' Reached only if every loading call above returns normally.
        OnLoadForm = False

    End Sub


    ''' <summary>
    ''' Shown fires after Load has finished and the window is visible, so the format list is
    ''' filtered by the brand chosen during loading, passed in lower case.
    ''' </summary>
    Private Sub ThImport_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        PopolaListaFormati(ListMarche.Text.ToLower)
    End Sub

    Private Sub ThImport_Paint(sender As Object,
                                     e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Dim Rect As Rectangle
        ' The band starts 6 px above the close button and runs to the bottom of the client area,
        ' matching the 6 px margin set in Load.
        Rect = New Rectangle(0, BtnClose.Top - 6, ClientRectangle.Width, ClientRectangle.Height - BtnClose.Top + 6)
        ' An angle of 90 degrees makes the gradient vertical, going from BackColor at the top of
        ' the band to theme colour 2 at the bottom.
        Using LBrush As New System.Drawing.Drawing2D.LinearGradientBrush(Rect, BackColor, GetColorTheme(2), 90, False)
            e.Graphics.FillRectangle(LBrush, Rect)
        End Using
        Using Pn As New Pen(Color.DarkGray, 1)
            ' One dark gray line along the top edge of the client area.
            e.Graphics.DrawLine(Pn, 0, 0, ClientRectangle.Width, 0)
        End Using
    End Sub

    ''' <summary>
    ''' Every way of closing ends here, including BtnClose, so settings are saved whichever way the
    ''' form is closed.
    ''' </summary>
    Private Sub ThImport_FormClosed(sender As Object,
                                        e As FormClosedEventArgs) Handles Me.FormClosed
        ' Salvataggio delle impostazioni del programma
        SalvaImpostazioni()
    End Sub

    Private Sub BtnClose_Click(sender As Object,
                               e As EventArgs) Handles BtnClose.Click
        Close()
    End Sub

    Private Sub Timer_Tick(sender As Object,
                                e As EventArgs) Handles Timer.Tick
        ' Adds one per tick whatever the timer interval is.
        Secondi += 1
    End Sub

#End Region

#Region " Importazione da File "

    Private Sub BtnImpFile_Click(sender As Object, e As EventArgs) Handles BtnImpFile.Click
        Dim FileName As String

        ' Tipo 2 marks an output-only format, which cannot be imported.
        If ElencoFormati(FormatoAttivo).Tipo = 2 Then
            MessageBox.Show(TradGlob.Traduci("Operazione di importazione dati non supportata per il formato dati configurato (", striLingua, "TabMsg") & ElencoFormati(FormatoAttivo).NomeFormato & ")", TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Using OpenDlg As New OpenFileDialog
            OpenDlg.FileName = ""
            ' The file filter comes from the active format, so only that format's extensions are
            ' offered.
            OpenDlg.Filter = ElencoFormati(FormatoAttivo).Filter
            OpenDlg.FilterIndex = 0
            If OpenDlg.ShowDialog = DialogResult.OK Then
                FileName = OpenDlg.FileName()
                ' Nothing is imported when the dialog is cancelled.
                ImportaFileStrumentale(FileName)
            End If
        End Using
    End Sub


    ''' <summary>
    ''' Only raises the flag; it does not stop anything itself.
    ''' </summary>
    Private Sub BtnInterr_Click(sender As Object, e As EventArgs) Handles BtnInterr.Click
        ' Richiesta interruzione immediata processo di download/upload per il ricevitore GPS
        Interrompi = True
    End Sub

    Private Sub ListFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListFormat.SelectedIndexChanged
        ' Running bottom edge used to stack the visible option checkboxes below LblOpForm.
        Dim LastBottom As Integer

        '-------------------------------------------------------------------
        '   Attribuzione variabili formato attivo in base a selezione fatta 
        '-------------------------------------------------------------------
        LastBottom = LblOpForm.Top + LblOpForm.Height + 2
        ' The format is looked up by the text of the selected item, so the list text must match
        ' what DeterminaFormatoAttivo expects.
        DeterminaFormatoAttivo(ListFormat.Items(ListFormat.SelectedIndex).ToString)

        '------------------------------------------------------
        '   Visibilita' o meno del pulsante di help sul formato
        '------------------------------------------------------
        If ElencoFormati(FormatoAttivo).DirHelp <> "" Then
            ' The help button is shown only when the format has a help path.
            BtnHelp.Visible = True
        Else
            BtnHelp.Visible = False
        End If

        '-------------------------------------------------------------------------------------
        '   In base al formato scelto, verifichiamo le opzioni di esportazione e ricarico 
        '   per visualizzare o meno le opzioni presenti in interfaccia grafica
        '-------------------------------------------------------------------------------------
        If ElencoFormati(FormatoAttivo).OpAgg1 <> "" Then
            ' Each option with a non-empty text is placed at LastBottom, and LastBottom then moves
            ' down by its height plus 1. Options with empty text are hidden and take no space, so
            ' visible ones pack together in order 1 to 7. Example: LblOpForm Top 100 and Height 20
            ' give 122; OpAgg1 of height 17 goes at 122 and the next visible option at 140.
            OpAgg1.Text = ElencoFormati(FormatoAttivo).OpAgg1
            OpAgg1.Visible = True
            OpAgg1.Top = LastBottom
            LastBottom += OpAgg1.Height + 1
        Else
            OpAgg1.Visible = False
        End If
        If ElencoFormati(FormatoAttivo).OpAgg2 <> "" Then
            OpAgg2.Text = ElencoFormati(FormatoAttivo).OpAgg2
            OpAgg2.Visible = True
            OpAgg2.Top = LastBottom
            LastBottom += OpAgg2.Height + 1
        Else
            OpAgg2.Visible = False
        End If
        If ElencoFormati(FormatoAttivo).OpAgg3 <> "" Then
            OpAgg3.Text = ElencoFormati(FormatoAttivo).OpAgg3
            OpAgg3.Visible = True
            OpAgg3.Top = LastBottom
            LastBottom += OpAgg3.Height + 1
        Else
            OpAgg3.Visible = False
        End If
        If ElencoFormati(FormatoAttivo).OpAgg4 <> "" Then
            OpAgg4.Text = ElencoFormati(FormatoAttivo).OpAgg4
            OpAgg4.Visible = True
            OpAgg4.Top = LastBottom
            LastBottom += OpAgg4.Height + 1
        Else
            OpAgg4.Visible = False
        End If
        If ElencoFormati(FormatoAttivo).OpAgg5 <> "" Then
            OpAgg5.Text = ElencoFormati(FormatoAttivo).OpAgg5
            OpAgg5.Visible = True
            OpAgg5.Top = LastBottom
            LastBottom += OpAgg5.Height + 1
        Else
            OpAgg5.Visible = False
        End If
        If ElencoFormati(FormatoAttivo).OpAgg6 <> "" Then
            OpAgg6.Text = ElencoFormati(FormatoAttivo).OpAgg6
            OpAgg6.Visible = True
            OpAgg6.Top = LastBottom
            LastBottom += OpAgg6.Height + 1
        Else
            OpAgg6.Visible = False
        End If
        If ElencoFormati(FormatoAttivo).OpAgg7 <> "" Then
            OpAgg7.Text = ElencoFormati(FormatoAttivo).OpAgg7
            OpAgg7.Visible = True
            OpAgg7.Top = LastBottom
            LastBottom += OpAgg7.Height + 1
        Else
            OpAgg7.Visible = False
        End If

        ' The "none" label appears only when all seven option texts are empty.
        If ElencoFormati(FormatoAttivo).OpAgg1 = "" And ElencoFormati(FormatoAttivo).OpAgg2 = "" And ElencoFormati(FormatoAttivo).OpAgg3 = "" And ElencoFormati(FormatoAttivo).OpAgg4 = "" And ElencoFormati(FormatoAttivo).OpAgg5 = "" And ElencoFormati(FormatoAttivo).OpAgg6 = "" And ElencoFormati(FormatoAttivo).OpAgg7 = "" Then
            LblNessuna.Visible = True
        Else
            LblNessuna.Visible = False
        End If

        ' OpEsp 0 allows export to file only, 1 allows both export and reload plus the XY-invert
        ' and description options, and 2 allows reload only. Any other value leaves these controls
        ' as they were.
        If ElencoFormati(FormatoAttivo).OpEsp = 0 Then
            OpInvertXY.Visible = False
            OpDescr.Visible = False
            BtnRicarica.Enabled = False
            BtnEspFile.Enabled = True
        ElseIf ElencoFormati(FormatoAttivo).OpEsp = 1 Then
            OpInvertXY.Visible = True
            OpDescr.Visible = True
            BtnRicarica.Enabled = True
            BtnEspFile.Enabled = True
        ElseIf ElencoFormati(FormatoAttivo).OpEsp = 2 Then
            OpInvertXY.Visible = False
            OpDescr.Visible = False
            BtnRicarica.Enabled = True
            BtnEspFile.Enabled = False
        End If

        '----------------------------------------------------
        '   Inizializzazione grafica del tipo di formato
        '----------------------------------------------------
        Select Case ElencoFormati(FormatoAttivo).Tipo
            ' Tipo also drives the guards in the import handler (which refuses 2) and the export
            ' handler (which refuses 0).
            Case 0 ' Solo ingresso
                '----------------------------------------------------------------------
                '   Formato utilizzato in sola ingresso in fase di relizzazione/rilievo
                '----------------------------------------------------------------------
                LblInOut.Text = TradGlob.Traduci("(solo ingresso)", striLingua, "TabMsg")
                LblInOut.Image = My.Resources.formato_in
            Case 1 ' Doppio senso
                '-------------------------------------------------------------------------------
                '   Formato utilizzato in doppio senso sia in ingresso sia in uscita
                '-------------------------------------------------------------------------------
                LblInOut.Text = TradGlob.Traduci("(ingresso e uscita)", striLingua, "TabMsg")
                LblInOut.Image = My.Resources.formato_in_out
            Case 2 ' Solo Uscita
                '-------------------------------------------------------------------
                '   Formato utilizzato per il tracciamento ed in fase di stampa
                '-------------------------------------------------------------------
                LblInOut.Text = TradGlob.Traduci("(solo uscita)", striLingua, "TabMsg")
                LblInOut.Image = My.Resources.formato_out
        End Select

        '-----------------------------------------------------------------
        '   Accomodamento logo marca apparecchiatura
        '-----------------------------------------------------------------
        If ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Carlson") Then
            ' Case-sensitive prefix tests on the format name, checked in this order; the first
            ' match picks the logo.
            LblLogo.Image = My.Resources.logo_carlson
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Foif") Then
            LblLogo.Image = My.Resources.logo_foif
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Geomax") Then
            LblLogo.Image = My.Resources.logo_geomax
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Google") Then
            LblLogo.Image = My.Resources.logo_google_earth
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("HI T") Then
            LblLogo.Image = My.Resources.logo_hi_targhet
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Keytop") Then
            LblLogo.Image = My.Resources.logo_keytop
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Kolida") Then
            LblLogo.Image = My.Resources.logo_kolida
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Leica") Then
            LblLogo.Image = My.Resources.logo_leica
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("MicroSurvey") Then
            LblLogo.Image = My.Resources.logo_microsurvey
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Navcom") Then
            LblLogo.Image = My.Resources.logo_navcom
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Nikon") Then
            LblLogo.Image = My.Resources.logo_nikon
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Pentax") Then
            LblLogo.Image = My.Resources.logo_pentax
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Sanding") Then
            LblLogo.Image = My.Resources.logo_sanding
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Sokkia") Then
            LblLogo.Image = My.Resources.logo_sokkia
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Obsato") Then
            LblLogo.Image = My.Resources.logo_obsato
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Topcon") Then
            LblLogo.Image = My.Resources.logo_topcon
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Trimble") Then
            LblLogo.Image = My.Resources.logo_trimble
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Zeiss") Then
            LblLogo.Image = My.Resources.logo_zeiss
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Tersus") Then
            LblLogo.Image = My.Resources.logo_tersus
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Ruide") Then
            LblLogo.Image = My.Resources.logo_ruide
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("GEC Software") Then
            LblLogo.Image = My.Resources.logo_gec
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("South") Then
            LblLogo.Image = My.Resources.logo_south
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("CHCNAV") Then
            LblLogo.Image = My.Resources.logo_chcnav
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Galileo") Then
            LblLogo.Image = My.Resources.logo_galileo
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("Alpha-Geo") Then
            LblLogo.Image = My.Resources.logo_alpha_geo
        ElseIf ElencoFormati(FormatoAttivo).NomeFormato.StartsWith("e-Survey") Then
            LblLogo.Image = My.Resources.logo_e_survey
        Else
            ' Any name that matches none of the prefixes gets the blank logo.
            LblLogo.Image = My.Resources.logo_bianco
        End If

        ' The format name is shown as stored, untranslated.
        LblFormato.Text = ElencoFormati(FormatoAttivo).NomeFormato

        ' Only in import mode: a format with a guided procedure shows BtnProcGuid in place of
        ' BtnImpFile. In export mode both buttons stay hidden from Load.
        If Modo = 1 Then
            If ElencoFormati(FormatoAttivo).ProceduraGuidata Then
                BtnProcGuid.Visible = True
                BtnImpFile.Visible = False
            Else
                BtnProcGuid.Visible = False
                BtnImpFile.Visible = True
            End If
        End If
    End Sub

#End Region

#Region " Esporta su file "

    Private Sub BtnEspFile_Click(sender As Object, e As EventArgs) Handles BtnEspFile.Click
        Dim FileName As String

        ' Tipo 0 marks an input-only format, which cannot be written out.
        If ElencoFormati(FormatoAttivo).Tipo = 0 Then
            MessageBox.Show(TradGlob.Traduci("Operazione di ricarico non supportata per il formato dati configurato (", striLingua, "TabMsg") & ElencoFormati(FormatoAttivo).NomeFormato & ")", TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Using SaveDlg As New SaveFileDialog
            SaveDlg.FileName = ""
            SaveDlg.Filter = ElencoFormati(FormatoAttivo).Filter
            SaveDlg.FilterIndex = 0
            If SaveDlg.ShowDialog = DialogResult.OK Then
                FileName = SaveDlg.FileName()
                ' Nothing is exported when the dialog is cancelled.
                EsportaFileStrumentale(FileName)
            End If
        End Using
    End Sub

#End Region

#Region " Ricarica Stazione "

    ''' <summary>
    ''' Sets the same Interrompi flag as BtnInterr, so either tab can request a stop.
    ''' </summary>
    Private Sub BtnInterrOut_Click(sender As Object, e As EventArgs) Handles BtnInterrOut.Click
        ' Richiesta interruzione immediata processo di download/upload per il ricevitore GPS
        Interrompi = True
    End Sub

    Private Sub BtnRicarica_Click(sender As Object, e As EventArgs) Handles BtnRicarica.Click
        Dim FileStrum As String

        ' A fixed name, so every reload reuses and overwrites the same temporary file.
        FileStrum = ThpTempDir & "\strumout.tmp"

        RicaricaSuStrumento(FileStrum)

    End Sub


#End Region

#Region " Help del formato "

    ''' <summary>
    ''' The help path is the common application data folder plus a fixed folder name, with the
    ''' format's DirHelp appended directly. Example: a DirHelp of "\Help\Fmt" gives
    ''' ...\DrasanexN\Help\Fmt, so DirHelp must begin with a separator.
    ''' </summary>
    Private Sub BtnHelp_Click(sender As Object, e As EventArgs) Handles BtnHelp.Click
        Dim DirHelp As String
        Dim Posiz As Drawing.Point

        ' Determinazione directory formato
        DirHelp = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\" & "DrasanexN" & ElencoFormati(FormatoAttivo).DirHelp

        ' A file opens in ShowEditor and a folder opens in the platform's file browser. If the
        ' path is neither, the click does nothing and shows no message.
        If File.Exists(DirHelp) Then
            ' Richiesta visualizzazione da editor
            Using Visualizza As New ShowEditor
                Visualizza.ThpResDir = ThpResDir
                ' Posiz is never assigned, so the editor receives the default point (0, 0).
                Visualizza.VisualizzaEditor(DirHelp, 6, Posiz, 0, 0)
                Cursor = Cursors.Default
            End Using
        ElseIf Directory.Exists(DirHelp) Then
            ' xdg-open is used on Unix and explorer.exe everywhere else, with the folder path as
            ' the argument.
            System.Diagnostics.Process.Start(If(Environment.OSVersion.Platform = PlatformID.Unix, "xdg-open", "explorer.exe"), DirHelp)
        End If

    End Sub

#End Region

End Class
