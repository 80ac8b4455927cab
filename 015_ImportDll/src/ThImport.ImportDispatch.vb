' Imports a survey instrument's data file by picking a parser from the name of the active format,
' then writing the result file and closing the form if that parser succeeds.
' ImportaFileStrumentale reads ElencoFormati(FormatoAttivo).NomeFormato and passes the file path
' to one Importa_* function, each returning a Boolean. A False result calls ErroreScarico and
' leaves at once, so nothing is written. A format name with no Case shows a translated warning and
' also leaves. Only a successful parser lets control reach CreaFileTHR(FileTHR) and Close. Several
' format names share one parser, often with a label string as the second argument to tell them
' apart.
Imports System.Data.SqlClient
Imports Microsoft.Ajax.Utilities
Imports System.IO
Imports System.Data.SqlTypes
Imports ThPhotoImage
Imports Newtonsoft.Json.Linq
Imports System.Data.SQLite
Imports NorbeRix.ThDrawManager
Imports NorbeRix
Imports MediaDevices
Imports System.Xml
Imports System.Data.OleDb
Imports EvreRia.ThDataGridView
Imports Language.Lingue

Partial Public Class ThImport
    Inherits Form


    ''' <summary>
    ''' Routes FileStrum to the parser for the configured format. FormatoAttivo must already select
    ''' an entry of ElencoFormati, because its NomeFormato drives the whole Select Case. Every
    ''' branch follows the same contract: the parser returns True on success, and False stops the
    ''' method before the result file is written or the form is closed.
    ''' </summary>
    Private Sub ImportaFileStrumentale(ByVal FileStrum As String)

        Dim PosizSep As Integer
        Dim BSameName As Boolean
        Dim s As String
        Dim i As Integer


        ' Set before any parser runs, because parsing a large file can take a while. Only the Case
        ' Else branch sets the cursor back, and it does so before its message box.
        Cursor.Current = Cursors.WaitCursor
        ' Cleared before dispatch so that a value left by an earlier import does not carry into
        ' the parser chosen below.
        NumProcGuidata = 0

        ' The format name is matched as a whole string against each Case, so it must agree exactly
        ' with the text of a Case. For example, "Leica GSI codifica a 16 caratteri" selects
        ' Importa_LeicaGSI16, while a name differing by one character falls through to Case Else.
        Select Case ElencoFormati(FormatoAttivo).NomeFormato
            ' The second argument is a label passed to the shared parser. The same
            ' Importa_Carlson_RW5 is reached again for the Obsato SurvCE entry with a different
            ' label.
            Case "Carlson SurvCE formato rw5"
                If Not Importa_Carlson_RW5(FileStrum, "Carlson SurvCE rw5") Then
                    ' ErroreScarico and Exit Sub share one line, so a failed parse always skips
                    ' CreaFileTHR and Close below.
                    ErroreScarico() : Exit Sub
                End If

            ' Importa_Sokkia_SDR33 also serves "Trimble GPS formato SDR" and "Kolida KTS formato
            ' txt", which differ only in the label string.
            Case "Sokkia formato SDR33 sdr"
                If Not Importa_Sokkia_SDR33(FileStrum, "Sokkia SDR33") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Sokkia formato SDR2x sdr"
                If Not Importa_Sokkia_SDR2x(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Leica GSI codifica a 8 caratteri"
                If Not Importa_LeicaGSI8(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            ' The 16-character GSI parser is also used for the Galileo TS GSI entry just below.
            ' Each case needs its own branch because each NomeFormato is a separate string.
            Case "Leica GSI codifica a 16 caratteri"
                If Not Importa_LeicaGSI16(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Galileo serie TS formato GSI"
                If Not Importa_LeicaGSI16(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            ' Both Leica .cst entries, LGO and system 900/1200/Viva, go to
            ' Importa_LeicaLGO_Drasanex with identical arguments.
            Case "Leica Geo Office (LGO) con file formato (.cst)"
                If Not Importa_LeicaLGO_Drasanex(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Leica system 900/1200/Leica Viva con file formato (.cst)"
                If Not Importa_LeicaLGO_Drasanex(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            ' The Ruide txt entry below reuses this Nikon raw parser, unlike the Nivo series,
            ' which has its own Importa_Nikon_rawNivo.
            Case "Nikon Raw Data Format (estensione raw)"
                If Not Importa_Nikon_raw(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Ruide Raw Data Format (estensione txt)"
                If Not Importa_Nikon_raw(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Nikon Raw Data Format serie Nivo (estensione raw)"
                If Not Importa_Nikon_rawNivo(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Nikon DTM serie 700 (diretto)"
                If Not Importa_Nikon_DTM700_diretto(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Trimble formato dc versione 6/10"
                If Not Importa_Trimble_dcv6(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            ' Importa_FieldGeniusContr_raw is shared by Navcom, MicroSurvey and the Obsato
            ' FieldGenius entry. Only the label passed as the second argument changes.
            Case "Navcom FieldGenius Controller formato raw"
                If Not Importa_FieldGeniusContr_raw(FileStrum, "Navcom") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "MicroSurvey FieldGenius formato raw"
                If Not Importa_FieldGeniusContr_raw(FileStrum, "Microsurvey FieldGenius") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Zeiss (Trimble) formato M5"
                If Not Importa_TrimbleZeiss_M5(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Pentax R100/300 (scarico diretto)"
                If Not Importa_Pentax_r100300_dir(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Pentax R100/300 (file txt)"
                If Not Importa_Pentax_r300file(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Foif RTS/OTS (prima serie)"
                If Not Importa_Foif_RTS_OTS(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Foif RTS/OTS (seconda serie)"
                If Not Importa_Foif_RTS_OTS_2(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            ' Importa_Obsato_gsi also handles "Sanding formato GSI", which is told apart only by
            ' its "Sanding GSI" label.
            Case "Obsato formato GSI"
                If Not Importa_Obsato_gsi(FileStrum, "Obsato GSI") Then
                    ErroreScarico() : Exit Sub
                End If

            ' The same GEO parser is reached again for "Trimble serie 3600 (CU 600)".
            Case "Trimble, Geodat, Geotronics GEO"
                If Not Importa_Geotronics_GEO(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            ' Importa_Topcon_GTS700 also takes the "South NTS" and "Galileo TPS" labels from the
            ' South NTS and Galileo TXT entries.
            Case "Topcon GTS 500/700/800"
                If Not Importa_Topcon_GTS700(FileStrum, "Topcon GTS") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "PF Cad GPS Kit (estensione pgp)"
                If Not Importa_PFCAD_GPSKit(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Trimble 3300 ; Zeiss Elta R45/55"
                If Not Importa_Trimble3300(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Topcon GTS formato lbc (estensione lbc)"
                If Not Importa_Topcon_lbc(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Topcon Geotop formato mm2"
                If Not Importa_Topcon_mm2(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Nikon DTM formato fld"
                If Not Importa_Nikon_DTM_fld(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            ' Importa_Topcon_mm3 is reused for "Microgeo ReVo mm3", which passes its own label.
            Case "Topcon Geopro formato mm3"
                If Not Importa_Topcon_mm3(FileStrum, "Topcon mm3 (xml)") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Keytop GPS formato stl"
                If Not Importa_Keytop_stl(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Zeiss Elta Psion formato ovd"
                If Not Importa_Zeiss_Elta_OVD(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Nikon Registra formato PRE"
                If Not Importa_NikonRegistra_pre(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Leica GSI serie TCR 800/TCA/TCM"
                If Not Importa_Leica_TCR800_gsi(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            ' The Leica TPS/TCR frt entry goes to the Geomax Zoom TPS parser. The Geomax Zoom
            ' entry further down calls it with the "Geomax Zoom" label.
            Case "Leica TPS/TCR (file formato frt)"
                If Not Importa_Geomax_Zoom_TPS(FileStrum, "Leica TPS/TCR") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Nikon DTM formato MG"
                If Not Importa_Nikon_MG_DTM400(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Topcon GPT/GTS standard"
                If Not Importa_Topcon_GPT_GTS(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Pentax formato R115N"
                If Not Importa_Pentax_R115(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Pentax formato SQC"
                If Not Importa_Pentax_SQC(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Sokkia Psion ReDa II"
                If Not Importa_Sokkia_REDA2(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Sokkia formato SRG"
                If Not Importa_Sokkia_SRG(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Zeiss (Trimble) formato R5"
                If Not Importa_Zeiss_R5(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Pentax Serie 800"
                If Not Importa_Pentax800(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Topcon FC100 Controller formato txt (Hyper+)"
                If Not Importa_Topcon_FC100_txt(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Promark3 GPS (Fabbrini)"
                If Not Importa_Promark3(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Sokkia GPS controller SDR+ (txt)"
                If Not Importa_SokkiaGPS_sdr(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Tripod Data System formato raw (Promark, Navcom)"
                If Not Importa_TDS_raw(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            ' Importa_LeicaHEXML takes no label, so the Land XML and Sanding SmartRTK xml entries
            ' that also call it cannot be told apart inside the parser by an argument.
            Case "Leica HEXML (estensione xml)"
                If Not Importa_LeicaHEXML(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Land XML (basi, stazioni, punti e grafica)"
                If Not Importa_LeicaHEXML(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Trimble serie 3600 (CU 600)"
                If Not Importa_Geotronics_GEO(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Sanding formato GSI"
                If Not Importa_Obsato_gsi(FileStrum, "Sanding GSI") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Trimble GPS formato SDR"
                If Not Importa_Sokkia_SDR33(FileStrum, "Trimble GPS") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Trimble JobXML (misure e coordinate)"
                If Not Importa_TrimbleXML(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "HI Targhet csv (HI Road)"
                If Not Importa_HiTarghetCSV(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Foif RTS serie 100"
                If Not Importa_Foif_RTS_100(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Foif RTS serie 300"
                If Not Importa_Foif_RTS_300(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Geomax ZGP GPS file txt (file formato frt)"
                ' The function is called by this name exactly as declared, and it is distinct from
                ' Importa_Geomax_Zoom_TPS used for the Geomax frt TPS entry.
                If Not Importa_Geoamx_ZGP(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            ' Importa_Kolida_SurvX also serves "Foif SurPad formato csv" with the "Foif SurPad"
            ' label.
            Case "Kolida SurvX formato csv"
                If Not Importa_Kolida_SurvX(FileStrum, "Kolida SurvX csv") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Geomax Zoom TPS (file formato frt)"
                If Not Importa_Geomax_Zoom_TPS(FileStrum, "Geomax Zoom") Then
                    ErroreScarico() : Exit Sub
                End If

            ' Keytop GTS and Kolida CTS txt share Importa_Keytop_GTS and differ only by label.
            Case "Keytop GTS formato txt"
                If Not Importa_Keytop_GTS(FileStrum, "Keytop GTS") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Kolida CTS formato txt"
                If Not Importa_Keytop_GTS(FileStrum, "Kolida CTS") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Foif SurPad formato csv"
                If Not Importa_Kolida_SurvX(FileStrum, "Foif SurPad") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Google Earth KML"
                If Not Importa_GoogleKML(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Sokkia SET formato SCR2"
                If Not Importa_SokkiaSRC2(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            ' The same database parser handles "Sanding ArcSurv file .data" with the "Sanding
            ' ArcSurv" label.
            Case "Kolida KSurvey file .data"
                If Not Importa_KSurveydatabase(FileStrum, "Kolida KSurvey") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Obsato TPS R35 / R2Plus W (SurvCE)"
                ' Obsato R35 / R2Plus W has two entries, one per field software. Each goes to the
                ' parser for that software's file type (SurvCE rw5 or FieldGenius raw).
                If Not Importa_Carlson_RW5(FileStrum, "Obsato R35 / R2Plus W") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Obsato TPS R35 / R2Plus W (FieldGenius)"
                If Not Importa_FieldGeniusContr_raw(FileStrum, "Obsato TPS R35 / R2Plus W") Then
                    ErroreScarico() : Exit Sub
                End If

            ' South NTS goes to the Topcon GTS parser, whereas "South serie N" below has its own
            ' Importa_South_N.
            Case "South serie NTS"
                If Not Importa_Topcon_GTS700(FileStrum, "South NTS") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "South serie N"
                If Not Importa_South_N(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Kolida KTS formato txt"
                If Not Importa_Sokkia_SDR33(FileStrum, "Kolida KTS") Then
                    ErroreScarico() : Exit Sub
                End If

            ' The two Alpha-Geo entries go to different parsers, Importa_AlphaGeoDatabase_SD and
            ' Importa_AlphaGeoDatabase_PD, according to the file type named in the format.
            Case "Alpha-Geo SurPro file SD"
                If Not Importa_AlphaGeoDatabase_SD(FileStrum, "Alpha-Geo SurPro SD") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Leica/Wild file wld"
                If Not Importa_Leica_Wild_wld(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Sanding SmartRTK xml"
                If Not Importa_LeicaHEXML(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Galileo serie TS formato TXT"
                If Not Importa_Topcon_GTS700(FileStrum, "Galileo TPS") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Alpha-Geo SurPro 6.x file PD"
                If Not Importa_AlphaGeoDatabase_PD(FileStrum, "Alpha-Geo SurPro PD") Then
                    ErroreScarico() : Exit Sub
                End If

            ' e-Survey has two entries with separate parsers: Importa_ESurveyDatabase_PD for PD
            ' files and Importa_ESurveyE3L for .mes files.
            Case "e-Survey Surpad file PD"
                If Not Importa_ESurveyDatabase_PD(FileStrum, "e-Survey Surpad file PD") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Analist ProTrack file anls"
                If Not Importa_ProTrak_Anls(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Sanding ArcSurv file .data"
                If Not Importa_KSurveydatabase(FileStrum, "Sanding ArcSurv") Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Topcon MagNet xml (estensione .mxl)"
                If Not Importa_MagNetXML(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "e-Survey E3L file .mes"
                If Not Importa_ESurveyE3L(FileStrum) Then
                    ErroreScarico() : Exit Sub
                End If

            Case "Microgeo ReVo mm3"
                If Not Importa_Topcon_mm3(FileStrum, "Microgeo ReVo mm3 (xml)") Then
                    ErroreScarico() : Exit Sub
                End If

            ' Reached for any format name without a matching Case. In that situation no parser
            ' runs and NumProcGuidata stays at zero.
            Case Else
                ' Restored before the modal message box, so that the wait cursor is not shown
                ' while the user reads the warning.
                Cursor.Current = Cursors.Default
                ' The message joins a translated prefix, the raw format name and a closing
                ' parenthesis. Only the prefix and the caption go through TradGlob.Traduci with
                ' striLingua and the "TabMsg" table. The format name is shown untranslated.
                MessageBox.Show(TradGlob.Traduci("Operazione di scarico non supportata per il formato dati configurato (", striLingua, "TabMsg") & ElencoFormati(FormatoAttivo).NomeFormato & ")",
                              TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Leaving here keeps the form open and writes no result file, the same outcome as
                ' a failed parser, but without calling ErroreScarico.
                Exit Sub

        End Select

        ' Reached only after a matched parser returned True. FileTHR is not assigned in this
        ' method, so it must already hold the target path when the import starts.
        CreaFileTHR(FileTHR)
        ' The form closes only after CreaFileTHR returns. On any failure or unsupported format the
        ' method exits earlier, so the form stays open.
        Close()

    End Sub

End Class
