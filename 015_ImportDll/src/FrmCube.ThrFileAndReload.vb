' Serializes the in-memory field book held in Libretto into the tagged text file FileTHR, saves
' and restores seven checkbox options through ConfigManager, and prepares and uploads point files
' to a chosen media device. CreaFilePerCube reads the ListOut lines, writes a cartesian temp file
' in ThpTempDir and, when coordinates are present, a geocentric one. It reports that choice
' through its ByRef SiLL flag. RicaricaSuCube takes the flag and uploads only the temp files that
' exist, so CreaFilePerCube has to run first. Both methods build file names from TxtNomeFileRic
' and share the StrEstr fields filled by estrai.
Imports System.IO
Imports MediaDevices
Imports ConfigLib
Imports Language

Partial Public Class FrmCube
    Inherits Form

#Region "Dichiarazione variabili"
#End Region

#Region "Controlli"
#End Region


#Region "Creazione del file thr contenente il libretto di campagna"

    ''' <summary>
    ''' Writes every section as a "#tag#" line followed by values or pipe-separated records in a
    ''' fixed order. Every numeric value goes through ToString and then a comma-to-dot replace, so
    ''' an Italian-culture 0,9996 is written as 0.9996 whatever the current culture. Exceptions from
    ''' writing are not caught here and pass to the caller.
    ''' </summary>
    Private Sub CreaFileTHR()

        ' Loop counters reused across all sections; strRiga holds one record before it is written.
        Dim lngNumStaz As Integer
        Dim lngNumPti As Integer
        Dim strRiga As String
        ' Passing False overwrites any existing FileTHR instead of appending, and the text uses
        ' the platform default encoding.
        Using SW As New StreamWriter(FileTHR, False, System.Text.Encoding.Default)

            With SW
                .WriteLine("#titolo#")
                .WriteLine(Libretto.Titolo)
                .WriteLine("#loc#")
                ' These header values are constants and do not come from Libretto.
                .WriteLine("Nessuna")
                .WriteLine("#tipo#")
                .WriteLine("IZ")
                .WriteLine("#angoli#")
                .WriteLine("CENT")
                .WriteLine("#note#")
                ' Line breaks in the notes become Chr(1), so multi-line notes stay on the single
                ' line that follows the tag.
                .WriteLine(Libretto.Annotazioni.Replace(vbNewLine, Chr(1)))

                ' The 17 lines after this tag are positional, with four setting values and then
                ' thirteen numbers, so inserting or reordering one shifts the meaning of every
                ' later line.
                .WriteLine("#rifgps#")
                .WriteLine(Libretto.TipoTrasfGPS.ToString.Trim)
                .WriteLine(Libretto.TipoAltiGPS.ToString.Trim)
                .WriteLine(Libretto.RifGPS.ToString.Trim)
                .WriteLine(Libretto.FusoUTM.ToString.Trim)

                ' The comma replace gives a culture-independent decimal point; the same pattern
                ' repeats for each number below.
                .WriteLine(Libretto.OndulMedia.ToString.Trim.Replace(",", "."))
                .WriteLine(Libretto.FattScala.ToString.Trim.Replace(",", "."))
                .WriteLine(Libretto.Traslazione.x.ToString.Trim.Replace(",", "."))
                .WriteLine(Libretto.Traslazione.y.ToString.Trim.Replace(",", "."))
                .WriteLine(Libretto.Traslazione.z.ToString.Trim.Replace(",", "."))
                .WriteLine(Libretto.Rotazione.ToString.Trim.Replace(",", "."))
                .WriteLine(Libretto.Param1.ToString.Trim.Replace(",", "."))
                .WriteLine(Libretto.Param2.ToString.Trim.Replace(",", "."))
                .WriteLine(Libretto.Param3.ToString.Trim.Replace(",", "."))
                .WriteLine(Libretto.Param4.ToString.Trim.Replace(",", "."))
                .WriteLine(Libretto.Param5.ToString.Trim.Replace(",", "."))
                .WriteLine(Libretto.Param6.ToString.Trim.Replace(",", "."))
                .WriteLine(Libretto.Param7.ToString.Trim.Replace(",", "."))

                .WriteLine("#falsaorigine#")
                .WriteLine(Libretto.FalsaOrigine.x.ToString.Trim.Replace(",", "."))
                .WriteLine(Libretto.FalsaOrigine.y.ToString.Trim.Replace(",", "."))
                .WriteLine("#origineroto#")
                .WriteLine(Libretto.OrigRoto.x.ToString.Trim.Replace(",", "."))
                .WriteLine(Libretto.OrigRoto.y.ToString.Trim.Replace(",", "."))

                ' Indexes start at 1, so element 0 of each array is never written. Entries whose
                ' name is empty or Nothing are skipped, because VB treats Nothing as equal to "".
                For lngNumStaz = 1 To Libretto.LibStaz.GetUpperBound(0)
                    If Libretto.LibStaz(lngNumStaz).NomeStaz <> "" Then
                        .WriteLine("#stazione#")
                        .WriteLine(Libretto.LibStaz(lngNumStaz).NomeStaz)
                        .WriteLine(Libretto.LibStaz(lngNumStaz).HStaz.ToString.Trim.Replace(",", "."))
                        .WriteLine(Libretto.LibStaz(lngNumStaz).DescrStaz)
                        For lngNumPti = 1 To Libretto.LibStaz(lngNumStaz).NomePtoRil.GetUpperBound(0)
                            If Libretto.LibStaz(lngNumStaz).NomePtoRil(lngNumPti) <> "" Then
                                ' Record layout is name|azimuth|zenith|distance|prism
                                ' height|description|code|, with a trailing pipe after the last
                                ' field.
                                strRiga = Libretto.LibStaz(lngNumStaz).NomePtoRil(lngNumPti) & "|" & Libretto.LibStaz(lngNumStaz).AzimPtoRil(lngNumPti).ToString.Trim.Replace(",", ".") & "|" &
                                          Libretto.LibStaz(lngNumStaz).ZenPtoRil(lngNumPti).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibStaz(lngNumStaz).DistPtoRil(lngNumPti).ToString.Trim.Replace(",", ".") & "|" &
                                          Libretto.LibStaz(lngNumStaz).HPrPtoRil(lngNumPti).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibStaz(lngNumStaz).DescrPtoRil(lngNumPti) & "|" & Libretto.LibStaz(lngNumStaz).CodePtoRil(lngNumPti) & "|"
                                .WriteLine(strRiga)
                            End If
                        Next
                    End If
                Next
                ' GPS stations reuse lngNumStaz; each non-empty station writes its header lines
                ' and then one record for each named point.
                For lngNumStaz = 1 To Libretto.LibGPS.GetUpperBound(0)
                    If Libretto.LibGPS(lngNumStaz).NomeStaz <> "" Then
                        .WriteLine("#stazione_gps#")
                        .WriteLine(Libretto.LibGPS(lngNumStaz).NomeStaz)
                        .WriteLine(Libretto.LibGPS(lngNumStaz).Geocentriche.x.ToString.Trim.Replace(",", "."))
                        .WriteLine(Libretto.LibGPS(lngNumStaz).Geocentriche.y.ToString.Trim.Replace(",", "."))
                        .WriteLine(Libretto.LibGPS(lngNumStaz).Geocentriche.z.ToString.Trim.Replace(",", "."))
                        .WriteLine(Libretto.LibGPS(lngNumStaz).HBase.ToString.Trim.Replace(",", "."))
                        .WriteLine(Libretto.LibGPS(lngNumStaz).DescrStaz)
                        ' The Boolean flags are written as text tokens: Base_RTK True gives "BAS",
                        ' otherwise "RTK"; Mono_Doppia True gives "L1", otherwise "L2".
                        If Libretto.LibGPS(lngNumStaz).Base_RTK Then
                            .WriteLine("BAS")
                        Else
                            .WriteLine("RTK")
                        End If
                        If Libretto.LibGPS(lngNumStaz).Mono_Doppia Then
                            .WriteLine("L1")
                        Else
                            .WriteLine("L2")
                        End If
                        ' The PDOP label and the 3.0 value are fixed and do not come from the
                        ' station data.
                        .WriteLine("PDOP")
                        .WriteLine("3.0")
                        .WriteLine(Libretto.LibGPS(lngNumStaz).DataInizio)
                        .WriteLine(Libretto.LibGPS(lngNumStaz).OraInizio)
                        .WriteLine(Libretto.LibGPS(lngNumStaz).DataFine)
                        .WriteLine(Libretto.LibGPS(lngNumStaz).OraFine)

                        For lngNumPti = 1 To Libretto.LibGPS(lngNumStaz).NomePtoRil.GetUpperBound(0)
                            If Libretto.LibGPS(lngNumStaz).NomePtoRil(lngNumPti) <> "" Then
                                ' IsNothing is tested before Trim because Trim on Nothing would
                                ' throw. A missing or blank date is replaced with today's date,
                                ' and the value is stored back into Libretto, so the in-memory
                                ' field book is changed as a side effect of writing.
                                If IsNothing(Libretto.LibGPS(lngNumStaz).DataRil(lngNumPti)) Then
                                    Libretto.LibGPS(lngNumStaz).DataRil(lngNumPti) = Format(Now, "dd/MM/yyyy")
                                ElseIf Libretto.LibGPS(lngNumStaz).DataRil(lngNumPti).Trim = "" Then
                                    Libretto.LibGPS(lngNumStaz).DataRil(lngNumPti) = Format(Now, "dd/MM/yyyy")
                                End If
                                ' Same rule for the time: a missing or blank value becomes the
                                ' current HH:mm:ss and is kept in Libretto.
                                If IsNothing(Libretto.LibGPS(lngNumStaz).OraRil(lngNumPti)) Then
                                    Libretto.LibGPS(lngNumStaz).OraRil(lngNumPti) = Format(Now, "HH:mm:ss")
                                ElseIf Libretto.LibGPS(lngNumStaz).OraRil(lngNumPti).Trim = "" Then
                                    Libretto.LibGPS(lngNumStaz).OraRil(lngNumPti) = Format(Now, "HH:mm:ss")
                                End If
                                ' Sixteen fields in this order: name, baseline x/y/z, antenna
                                ' height, description, code, Matrice, Pdop, Gdop, Hprec, Vprec,
                                ' NSat, Qual, date, time. The quality values go through
                                ' MyOutFormat with explicit patterns instead of the comma replace.
                                strRiga = Libretto.LibGPS(lngNumStaz).NomePtoRil(lngNumPti) & "|" & Libretto.LibGPS(lngNumStaz).BaselinePtoRil(lngNumPti).x.ToString.Trim.Replace(",", ".") & "|" &
                                          Libretto.LibGPS(lngNumStaz).BaselinePtoRil(lngNumPti).y.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibGPS(lngNumStaz).BaselinePtoRil(lngNumPti).z.ToString.Trim.Replace(",", ".") & "|" &
                                          Libretto.LibGPS(lngNumStaz).HAntenna(lngNumPti).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibGPS(lngNumStaz).DescrPtoRil(lngNumPti) & "|" & Libretto.LibGPS(lngNumStaz).CodePtoRil(lngNumPti) & "|" &
                                          Libretto.LibGPS(lngNumStaz).Matrice(lngNumPti) & "|" & MyOutFormat(Libretto.LibGPS(lngNumStaz).Pdop(lngNumPti), "0.000") & "|" & MyOutFormat(Libretto.LibGPS(lngNumStaz).Gdop(lngNumPti), "0.000") & "|" &
                                          MyOutFormat(Libretto.LibGPS(lngNumStaz).Hprec(lngNumPti), "0.0000") & "|" & MyOutFormat(Libretto.LibGPS(lngNumStaz).Vprec(lngNumPti), "0.0000") & "|" & MyOutFormat(Libretto.LibGPS(lngNumStaz).NSat(lngNumPti), "0") & "|" &
                                          MyOutFormat(Libretto.LibGPS(lngNumStaz).Qual(lngNumPti), "0") & "|" & Libretto.LibGPS(lngNumStaz).DataRil(lngNumPti) & "|" & Libretto.LibGPS(lngNumStaz).OraRil(lngNumPti) & "|"
                                .WriteLine(strRiga)

                            End If
                        Next
                    End If
                Next

                ' Alignments are selected by a non-empty PtoStart rather than by a name field.
                For lngNumStaz = 1 To Libretto.LibAllin.GetUpperBound(0)
                    If Libretto.LibAllin(lngNumStaz).PtoStart <> "" Then
                        .WriteLine("#allineamento#")
                        ' The header record is allin|start point|end point|angle correction|.
                        .WriteLine("allin|" & Libretto.LibAllin(lngNumStaz).PtoStart & "|" & Libretto.LibAllin(lngNumStaz).PtoEnd & "|" &
                                   Libretto.LibAllin(lngNumStaz).AngCorr.ToString.Trim.Replace(",", ".") & "|")
                        ' A Strumentale alignment is marked only by the "*S*" prefix on its
                        ' description line.
                        If Libretto.LibAllin(lngNumStaz).Strumentale Then
                            .WriteLine("*S*" & Libretto.LibAllin(lngNumStaz).DescrAllin)
                        Else
                            .WriteLine(Libretto.LibAllin(lngNumStaz).DescrAllin)
                        End If
                        For lngNumPti = 1 To Libretto.LibAllin(lngNumStaz).NomePtoRil.GetUpperBound(0)
                            If Libretto.LibAllin(lngNumStaz).NomePtoRil(lngNumPti) <> "" Then
                                ' Each point record is name|distance|Squadro|description|code|.
                                strRiga = Libretto.LibAllin(lngNumStaz).NomePtoRil(lngNumPti) & "|" & Libretto.LibAllin(lngNumStaz).Distanza(lngNumPti).ToString.Trim.Replace(",", ".") & "|" &
                                          Libretto.LibAllin(lngNumStaz).Squadro(lngNumPti).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibAllin(lngNumStaz).DescrPtoRil(lngNumPti) & "|" & Libretto.LibAllin(lngNumStaz).CodePtoRil(lngNumPti) & "|"
                                .WriteLine(strRiga)

                            End If
                        Next
                    End If
                Next

                ' Unlike stations, each known point writes its own "#passnoto#" tag before a
                ' single record, so the tag repeats for every point.
                For lngNumPti = 1 To Libretto.LibXYZ.GetUpperBound(0)
                    If Libretto.LibXYZ(lngNumPti).NomePtoRil <> "" Then
                        .WriteLine("#passnoto#")
                        ' Record layout is name|x|y|z|description|code|.
                        strRiga = Libretto.LibXYZ(lngNumPti).NomePtoRil & "|" & Libretto.LibXYZ(lngNumPti).PosPtoRil.x.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibXYZ(lngNumPti).PosPtoRil.y.ToString.Trim.Replace(",", ".") & "|" &
                              Libretto.LibXYZ(lngNumPti).PosPtoRil.z.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibXYZ(lngNumPti).DescrPtoRil & "|" & Libretto.LibXYZ(lngNumPti).CodePtoRil & "|"
                        .WriteLine(strRiga)
                    End If
                Next

                ' Points with latitude and longitude also get one tag each, and a missing date or
                ' time is stamped into Libretto as in the GPS section.
                For lngNumPti = 1 To Libretto.LibLatLong.GetUpperBound(0)
                    If Libretto.LibLatLong(lngNumPti).NomePtoRil <> "" Then
                        .WriteLine("#passll#")
                        If IsNothing(Libretto.LibLatLong(lngNumPti).DataRil) Then
                            Libretto.LibLatLong(lngNumPti).DataRil = Format(Now, "dd/MM/yyyy")
                        ElseIf Libretto.LibLatLong(lngNumPti).DataRil.Trim = "" Then
                            Libretto.LibLatLong(lngNumPti).DataRil = Format(Now, "dd/MM/yyyy")
                        End If
                        If IsNothing(Libretto.LibLatLong(lngNumPti).OraRil) Then
                            Libretto.LibLatLong(lngNumPti).OraRil = Format(Now, "HH:mm:ss")
                        ElseIf Libretto.LibLatLong(lngNumPti).OraRil.Trim = "" Then
                            Libretto.LibLatLong(lngNumPti).OraRil = Format(Now, "HH:mm:ss")
                        End If
                        ' Here PDop, NSat and Qual use ToString with the comma replace instead of
                        ' MyOutFormat, so their digits can differ from those in the GPS station
                        ' records.
                        strRiga = Libretto.LibLatLong(lngNumPti).NomePtoRil & "|" & Libretto.LibLatLong(lngNumPti).LatPtoRil.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(lngNumPti).LongPtoRil.ToString.Trim.Replace(",", ".") & "|" &
                              Libretto.LibLatLong(lngNumPti).HEllPtoRil.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(lngNumPti).HAnt.ToString.Trim.Replace(",", ".") & "|" &
                              Libretto.LibLatLong(lngNumPti).DescrPtoRil & "|" & Libretto.LibLatLong(lngNumPti).CodePtoRil & "|" & Libretto.LibLatLong(lngNumPti).PDop.ToString.Trim.Replace(",", ".") & "|" &
                              Libretto.LibLatLong(lngNumPti).HPrec.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(lngNumPti).VPrec.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(lngNumPti).GDop.ToString.Trim.Replace(",", ".") & "|" &
                              Libretto.LibLatLong(lngNumPti).NSat.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(lngNumPti).Matrice & "|" & Libretto.LibLatLong(lngNumPti).Qual.ToString.Trim.Replace(",", ".") & "|" &
                              Libretto.LibLatLong(lngNumPti).DataRil & "|" & Libretto.LibLatLong(lngNumPti).OraRil & "|"
                        .WriteLine(strRiga)
                    End If
                Next

                ' Levelling rows are kept or skipped based on NomePtoOss, the observed point, not
                ' on the station name.
                For lngNumPti = 1 To Libretto.LibLivell.GetUpperBound(0)
                    If Libretto.LibLivell(lngNumPti).NomePtoOss <> "" Then
                        .WriteLine("#livello#")
                        strRiga = Libretto.LibLivell(lngNumPti).NomePtoStaz & "|" & Libretto.LibLivell(lngNumPti).HLivello.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLivell(lngNumPti).NomePtoOss & "|" &
                            Libretto.LibLivell(lngNumPti).Lettura.ToString.Trim.Replace(",", ".") & "|"
                        .WriteLine(strRiga)
                    End If
                Next
                ' Each framing point produces two records: "#ptorxy#" with x and y, then "#ptorz#"
                ' with z, both repeating the name and description.
                For lngNumPti = 1 To Libretto.Inquadramenti.GetUpperBound(0)
                    If Libretto.Inquadramenti(lngNumPti).NomePto <> "" Then
                        .WriteLine("#ptorxy#")
                        strRiga = Libretto.Inquadramenti(lngNumPti).NomePto & "|" & Libretto.Inquadramenti(lngNumPti).PosPto.x.ToString.Trim.Replace(",", ".") & "|" & Libretto.Inquadramenti(lngNumPti).PosPto.y.ToString.Trim.Replace(",", ".") & "|" & Libretto.Inquadramenti(lngNumPti).DescrPto & "|"
                        .WriteLine(strRiga)
                        .WriteLine("#ptorz#")
                        strRiga = Libretto.Inquadramenti(lngNumPti).NomePto & "|" & Libretto.Inquadramenti(lngNumPti).PosPto.z.ToString.Trim.Replace(",", ".") & "|" & Libretto.Inquadramenti(lngNumPti).DescrPto & "|"
                        .WriteLine(strRiga)

                    End If
                Next
                ' The file always ends with this fixed origin record of zeros.
                .WriteLine("#origine#")
                .WriteLine("|0|0|0|")
                .Close()
            End With
        End Using
        ' Reached only after a successful write, because an exception leaves the method before
        ' this line.
        Cursor.Current = Cursors.Default

    End Sub
#End Region

#Region "Salvataggio delle opzioni dell'utente"
    ''' <summary>
    ''' Stores the seven checkbox states as "True"/"False" strings in memory, then writes them to
    ''' the settings file in one SaveFileSetting call. The key names must match those read in
    ''' CaricaOpzioni.
    ''' </summary>
    Private Sub SalvaOpzioni()

        ConfigManager.SetSettingOnMemory("CubeOpCoord", OpPuntiCube.Checked.ToString.Trim)
        ConfigManager.SetSettingOnMemory("CubeOpDoppie", OpElimDoppie.Checked.ToString.Trim)
        ConfigManager.SetSettingOnMemory("CubeOpCAD", OpEntCAD.Checked.ToString.Trim)
        ConfigManager.SetSettingOnMemory("CubeOpSR", OpSistRif.Checked.ToString.Trim)
        ConfigManager.SetSettingOnMemory("CubeOpImg", OpImpImg.Checked.ToString.Trim)
        ConfigManager.SetSettingOnMemory("CubeOpElabAuto", OpElabLib.Checked.ToString.Trim)
        ConfigManager.SetSettingOnMemory("CubeOpInter", OpInterMis.Checked.ToString.Trim)
        ConfigManager.SaveFileSetting()

    End Sub
#End Region

#Region "Caricamento delle opzioni dell'utente"
    ''' <summary>
    ''' Restores the checkboxes from the same keys. A missing key defaults to "True", except
    ''' CubeOpElabAuto, which defaults to "False". CBool throws InvalidCastException if a stored
    ''' value is not a Boolean string.
    ''' </summary>
    Private Sub CaricaOpzioni()

        OpPuntiCube.Checked = CBool(ConfigManager.GetSetting("CubeOpCoord", "True"))
        OpElimDoppie.Checked = CBool(ConfigManager.GetSetting("CubeOpDoppie", "True"))
        OpEntCAD.Checked = CBool(ConfigManager.GetSetting("CubeOpCAD", "True"))
        OpSistRif.Checked = CBool(ConfigManager.GetSetting("CubeOpSR", "True"))
        OpImpImg.Checked = CBool(ConfigManager.GetSetting("CubeOpImg", "True"))
        OpElabLib.Checked = CBool(ConfigManager.GetSetting("CubeOpElabAuto", "False"))
        OpInterMis.Checked = CBool(ConfigManager.GetSetting("CubeOpInter", "True"))

    End Sub
#End Region

#Region "Creazione del file di punti sul tablet"

    ''' <summary>
    ''' Returns False without writing anything when no reload name is given, and False after showing
    ''' a message if writing fails. SiLL is set by reference before the Try, so the caller gets it
    ''' even on failure.
    ''' </summary>
    Private Function CreaFilePerCube(ByRef SiLL As Boolean) As Boolean
        Dim StrApp As String
        Dim xx As Integer
        ' The name is checked first because RicaricaSuCube uses it to build every remote file
        ' name.
        If TxtNomeFileRic.Text.Trim = "" Then
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Inserire il nome del file di ricarico", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' Only the first ListOut line decides whether coordinates are present. If its sixth field
        ' is "45.1", Val returns 45.1 and SiLL becomes True; a value of "0", an empty field or a
        ' non-numeric field gives 0 and SiLL becomes False. An empty ListOut throws here, outside
        ' the Try.
        StrApp = ListOut.Items.Item(0).ToString
        ' The line is split on commas, and the fields are then read from StrEstr.
        Call estrai(",", StrApp, 8)
        If Val(StrEstr(5)) <> 0 Then
            SiLL = True
        Else
            SiLL = False
        End If
        Try
            'Scrittura su file cartesiane tablet
            Dim FileOutTax As String = ThpTempDir & "\cubeespxyz.tmp"
            If File.Exists(FileOutTax) Then File.Delete(FileOutTax)
            Using SW As New StreamWriter(FileOutTax, False, System.Text.Encoding.Default)
                ' xx runs from 1 to Count and reads item xx - 1, which maps it onto the zero-based
                ' ListBox indexes.
                For xx = 1 To ListOut.Items.Count
                    StrApp = ListOut.Items.Item(xx - 1).ToString
                    Call estrai(",", StrApp, 5)
                    ' Only the first five fields are rejoined with commas; any further fields are
                    ' dropped from the cartesian file.
                    StrApp = StrEstr(0) & "," & StrEstr(1) & "," & StrEstr(2) & "," & StrEstr(3) & "," & StrEstr(4)
                    SW.WriteLine(StrApp)
                Next
            End Using
            'Scrittura su file Latitudine e longitudine tablet
            If SiLL Then
                ' The geocentric file repeats every ListOut line with fields 6 to 8 converted;
                ' name and fifth field stay as they are.
                Dim CalcoloGPS As New CalcGPS
                Dim FileOutGeo As String = ThpTempDir & "\cubeespllq.tmp"
                Dim CoordLat As Double
                Dim CoordLong As Double
                Dim CoordH As Double
                Dim CoordGeoC As Co3D
                If File.Exists(FileOutGeo) Then File.Delete(FileOutGeo)
                Using SW As New StreamWriter(FileOutGeo, False, System.Text.Encoding.Default)
                    For xx = 1 To ListOut.Items.Count
                        StrApp = ListOut.Items.Item(xx - 1).ToString
                        Call estrai(",", StrApp, 5)
                        CoordLat = Val(StrEstr(5))
                        CoordLong = Val(StrEstr(6))
                        CoordH = Val(StrEstr(7))
                        ' Converts latitude, longitude and height into geocentric X, Y, Z, which
                        ' replace fields 2 to 4 in the output, written with four decimals.
                        Call CalcoloGPS.GeograficheToGeocentriche(CoordLat, CoordLong, CoordH, 3,
                                                                  CoordGeoC.x, CoordGeoC.y, CoordGeoC.z)
                        StrApp = StrEstr(0) & "," & MyOutFormat(CoordGeoC.x, "0.0000") & "," & MyOutFormat(CoordGeoC.y, "0.0000") & "," & MyOutFormat(CoordGeoC.z, "0.0000") & "," & StrEstr(4)
                        SW.WriteLine(StrApp)
                    Next
                End Using
            End If
        Catch ex As Exception
            ' ex.Message is appended to the translated text. Returning False tells the caller not
            ' to go on to the upload.
            Call MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nel ricarico ", striLingua, "TabMsg") + ex.Message,
                                 Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        ''Tutto proceduto bene, si torna true
        Return True
    End Function
#End Region

#Region "Ricarico dei file aggiuntivi delle misure su tablet"

    ''' <summary>
    ''' Sets the wait cursor, opens the device whose friendly name matches the first selected
    ''' ListaTablet item, and uploads the temp files under the selected memory's input folder. If no
    ''' device matches, First throws; the Catch handles that like any other error and returns False.
    ''' </summary>
    Private Function RicaricaSuCube(ByVal SiLL As Boolean) As Boolean
        Dim DirOutGeo As String
        Dim DirOutCart As String
        Cursor.Current = Cursors.WaitCursor
        Try

            'Sezione dichiarativa
            Using device = MediaDevice.GetDevices.First(Function(d) d.FriendlyName = ListaTablet.SelectedItems.Item(0).Text)
                ' The connection must be open before any FileExists, DeleteFile or UploadFile call
                ' on the device.
                device.Connect()

                DirOutCart = ThpTempDir & "\cubeespxyz.tmp"
                If File.Exists(DirOutCart) Then
                    ' For memory "M1", the default CubeInput value and reload name "Lavoro1", the
                    ' target is "\M1" followed by that folder, then "\Lavoro1_cartesiane.txt".
                    Dim DirInCart As String = "\" & ListaMemorie.SelectedItems.Item(0).Text & ConfigManager.GetSetting("CubeInput", "\ObsatoCube\Input") & "\" & TxtNomeFileRic.Text.Trim & "_cartesiane.txt"
                    'Azzeramento file se gia esistente 
                    If device.FileExists(DirInCart) Then device.DeleteFile(DirInCart)
                    ' Any device copy with the same name is deleted first, so this upload replaces
                    ' it. The local temp file is opened for reading and streamed to the device.
                    Using fs = New FileStream(DirOutCart, FileMode.Open)
                        device.UploadFile(fs, DirInCart)
                    End Using

                End If
                'Ricarico file geocentriche
                If SiLL Then
                    ' The geocentric file is uploaded only when SiLL is True, with a
                    ' "_geocentriche.txt" suffix on the same base name.
                    DirOutGeo = ThpTempDir & "\cubeespllq.tmp"
                    If File.Exists(DirOutGeo) Then
                        Dim DirInGeo As String = "\" & ListaMemorie.SelectedItems.Item(0).Text & ConfigManager.GetSetting("CubeInput", "\ObsatoCube\Input") & "\" & TxtNomeFileRic.Text.Trim & "_geocentriche.txt"
                        'Azzeramento file se gia esistente 
                        If device.FileExists(DirInGeo) Then device.DeleteFile(DirInGeo)
                        Using fs = New FileStream(DirOutGeo, FileMode.Open)
                            device.UploadFile(fs, DirInGeo)
                        End Using

                    End If
                    'Ricarico KML con punti inquadramento allineamenti
                    If File.Exists(FileKML) Then
                        ' The KML file goes under the same folder and base name with a ".kml"
                        ' extension, and only inside the SiLL branch.
                        Dim DirInGeo As String = "\" & ListaMemorie.SelectedItems.Item(0).Text & ConfigManager.GetSetting("CubeInput", "\ObsatoCube\Input") & "\" & TxtNomeFileRic.Text.Trim & ".kml"
                        'Azzeramento file se gia esistente 
                        If device.FileExists(DirInGeo) Then device.DeleteFile(DirInGeo)
                        Using fs = New FileStream(FileKML, FileMode.Open)
                            device.UploadFile(fs, DirInGeo)
                        End Using
                    End If
                End If

                ' Disconnects explicitly on the success path; on an exception, the Using block
                ' still disposes the device.
                device.Disconnect()
            End Using
        Catch ex As Exception
            ' The cursor is reset here only on the error path, before the warning box is shown.
            Cursor.Current = Cursors.Default
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nel ricarico del lavoro ", striLingua, "TabMsg") & ex.Message,
                            Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try

        Return True

    End Function

#End Region

End Class
