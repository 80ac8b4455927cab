' Declares the value types the form uses for points, observation records and format descriptions,
' and holds form code that saves and restores option checkboxes, writes the raw export, flags
' deleted points and translates the interface. Esporta_XPadRaw reads the comma-separated lines in
' ListOut and the settings in the shared Libretto. It writes a header block, then a
' coordinate-system block chosen by Libretto.TipoTrasfGPS, then one PNT record per line.
' SegnaPuntoEliminato works on the same Libretto, marking matching entries instead of removing
' them. The translation routines walk the control tree and tool strips recursively, replacing each
' text with what TradGlob.TraduciDaMemoria returns; CaricaOpzioni and SalvaOpzioni must use the
' same configuration keys.
Imports System.IO

Partial Public Class FrmXPad
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Point record with coordinates, local and base positions, precision figures and survey
    ''' metadata. Because it is a Structure, assigning it copies the scalar fields, but MatrixVarCov
    ''' is an array reference, so both copies share one array until it is reassigned.
    ''' </summary>
    Private Structure PuntoGPS
        Dim Nome As String
        Dim Lat As Double
        Dim Lon As Double
        Dim H_Ell As Single
        Dim PosLoc As Co3D
        Dim Descr As String
        Dim Code As String
        Dim H_Ant As Single
        Dim MatrixVarCov() As Single
        Dim Reference As String
        Dim PosBase As Co3D
        Dim V_Prec As Single
        Dim H_Prec As Single
        Dim Pdop As Single
        Dim Gdop As Single
        Dim NSat As Short
        Dim Qual As Short
        Dim DateTime As String
        Dim TipoPunto As Short
        Dim PtoId1 As String
        Dim PtoId2 As String
        Dim DataRil As String
        Dim OraRil As String
        Dim Risorsa As String
    End Structure

    ''' <summary>
    ''' Plain three-coordinate value whose fields start at zero when a variable is declared; Co2D
    ''' below is the two-coordinate counterpart used for FalsaOrigine.
    ''' </summary>
    Private Structure Co3D
        Dim x As Double
        Dim y As Double
        Dim z As Double
    End Structure
    Private Structure Co2D
        Dim x As Double
        Dim y As Double
    End Structure
    ''' <summary>
    ''' One flat record per point with latitude, longitude and ellipsoidal height;
    ''' SegnaPuntoEliminato marks it deleted through DescrPtoRil and CodePtoRil.
    ''' </summary>
    Private Structure LibrettoLatLong
        Dim NomePtoRil As String
        Dim LatPtoRil As Double
        Dim LongPtoRil As Double
        Dim HEllPtoRil As Single
        Dim HAnt As Single
        Dim DescrPtoRil As String
        Dim CodePtoRil As String
        Dim PDop As Single
        Dim GDop As Single
        Dim HPrec As Single
        Dim VPrec As Single
        Dim Matrice As String
        Dim NSat As Short
        Dim Qual As Short
        Dim DataRil As String
        Dim OraRil As String
    End Structure
    ''' <summary>
    ''' Station-level fields followed by parallel arrays with one slot per observed point.
    ''' SegnaPuntoEliminato uses the same index j for NomePtoRil, DescrPtoRil and CodePtoRil, so the
    ''' last two need at least the bounds of NomePtoRil whenever points are added.
    ''' </summary>
    Private Structure LibrettoGPS
        Dim NomeStaz As String
        Dim HBase As Single
        Dim DescrStaz As String
        Dim Geocentriche As Co3D
        Dim DataInizio As String
        Dim OraInizio As String
        Dim DataFine As String
        Dim OraFine As String
        Dim Base_RTK As Boolean
        Dim Mono_Doppia As Boolean
        Dim NomePtoRil() As String
        Dim BaselinePtoRil() As Co3D
        Dim HAntenna() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
        Dim Matrice() As String
        Dim Pdop() As Single
        Dim Gdop() As Single
        Dim Hprec() As Single
        Dim Vprec() As Single
        Dim NSat() As Short
        Dim Qual() As Short
        Dim DataRil() As String
        Dim OraRil() As String
    End Structure
    ''' <summary>
    ''' Same layout as LibrettoGPS, with angle and distance arrays in place of baselines;
    ''' NomePtoRil, DescrPtoRil and CodePtoRil are indexed together and need matching bounds.
    ''' </summary>
    Private Structure LibrettoTPS
        Dim NomeStaz As String
        Dim HStaz As Single
        Dim DescrStaz As String
        Dim NomePtoRil() As String
        Dim AzimPtoRil() As Single
        Dim ZenPtoRil() As Single
        Dim DistPtoRil() As Single
        Dim HPrPtoRil() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
    End Structure
    Private Structure LibrettoXYZ
        Dim NomePtoRil As String
        Dim PosPtoRil As Co3D
        Dim DescrPtoRil As String
        Dim CodePtoRil As String
    End Structure
    ''' <summary>
    ''' NomePtoRil, Distanza, Squadro, DescrPtoRil and CodePtoRil are parallel arrays sharing one
    ''' index per point.
    ''' </summary>
    Private Structure LibrettoAllin
        Dim PtoStart As String
        Dim PtoEnd As String
        Dim AngCorr As Single
        Dim DescrAllin As String
        Dim Strumentale As Boolean
        Dim NomePtoRil() As String
        Dim Distanza() As Single
        Dim Squadro() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
    End Structure
    Private Structure LibrettoLivell
        Dim NomePtoStaz As String
        Dim NomePtoOss As String
        Dim HLivello As Single
        Dim Lettura As Single
    End Structure
    Private Structure LibrettoInquadramenti
        Dim NomePto As String
        Dim PosPto As Co3D
        Dim DescrPto As String
    End Structure
    ''' <summary>
    ''' Aggregate of every record array plus the transformation settings. Esporta_XPadRaw reads
    ''' TipoTrasfGPS, TipoAltiGPS, FusoUTM, Param1 and Param2. SegnaPuntoEliminato reads and updates
    ''' LibLatLong, LibXYZ, LibGPS and LibStaz.
    ''' </summary>
    Private Structure LibrettoMisureTot
        Dim Titolo As String
        Dim Annotazioni As String
        Dim LibGPS() As LibrettoGPS
        Dim LibStaz() As LibrettoTPS
        Dim LibAllin() As LibrettoAllin
        Dim LibLatLong() As LibrettoLatLong
        Dim LibXYZ() As LibrettoXYZ
        Dim LibLivell() As LibrettoLivell
        Dim Inquadramenti() As LibrettoInquadramenti
        Dim DataOra As String
        Dim TipoTrasfGPS As Short
        Dim Param1 As Double
        Dim Param2 As Double
        Dim Param3 As Double
        Dim Param4 As Double
        Dim Param5 As Double
        Dim Param6 As Double
        Dim Param7 As Double
        Dim FusoUTM As Short
        Dim RifGPS As Short
        Dim TipoAltiGPS As Short
        Dim OndulMedia As Single
        Dim FattScala As Single
        Dim Traslazione As Co3D
        Dim Rotazione As Double
        Dim FalsaOrigine As Co2D

    End Structure
    Private Structure EntitaCAD
        Dim Tipo As Short
        Dim idEnt As String
        Dim Numv As Short
        Dim ListPoint() As String
        Dim Flag As Short
        Dim Stri As String
        Dim Layer As String
        Dim Colore As Short
        Dim TipoLinea As Short
        Dim Dato1 As Single
        Dim Dato2 As Single
    End Structure

    Private Structure Formati
        Dim NomeFormato As String
        Dim FileEsempio As String
        Dim Filter As String
        Dim id As Short
        Dim DirHelp As String
        Dim OpAgg1 As String
        Dim OpAgg2 As String
        Dim OpAgg3 As String
        Dim OpAgg4 As String
        Dim OpAgg5 As String
        Dim OpAgg6 As String
        Dim OpAgg7 As String
        Dim OpEsp As Short
        Dim Tipo As Short
    End Structure

#Region "Opzioni"


    ''' <summary>
    ''' Each checkbox state is stored as the text True or False from Boolean.ToString, which CBool
    ''' in CaricaOpzioni parses back. The values are first placed in memory one by one, and the
    ''' single SaveFileSetting call comes last to write them together.
    ''' </summary>
    Private Sub SalvaOpzioni()
        ConfigLib.ConfigManager.SetSettingOnMemory("XPadOpCoord", OpPuntiXPad.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("XPadOpImpLL", OpImpLL.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("XPadOpDoppie", OpElimDoppie.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("XPadOpCAD", OpEntCAD.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("XPadOpSR", OpSistRif.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("XPadOpImg", OpImpImg.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SetSettingOnMemory("XPadOpElabAuto", OpElabLib.Checked.ToString.Trim)
        ConfigLib.ConfigManager.SaveFileSetting()
    End Sub

    ''' <summary>
    ''' Restores the checkboxes from the keys SalvaOpzioni writes. A missing key falls back to its
    ''' default string, so every option starts checked except OpElabLib. A stored value that CBool
    ''' cannot parse raises an InvalidCastException.
    ''' </summary>
    Private Sub CaricaOpzioni()
        OpPuntiXPad.Checked = CBool(ConfigLib.ConfigManager.GetSetting("XPadOpCoord", "True"))
        OpImpLL.Checked = CBool(ConfigLib.ConfigManager.GetSetting("XPadOpImpLL", "True"))
        OpElimDoppie.Checked = CBool(ConfigLib.ConfigManager.GetSetting("XPadOpDoppie", "True"))
        OpEntCAD.Checked = CBool(ConfigLib.ConfigManager.GetSetting("XPadOpCAD", "True"))
        OpSistRif.Checked = CBool(ConfigLib.ConfigManager.GetSetting("XPadOpSR", "True"))
        OpImpImg.Checked = CBool(ConfigLib.ConfigManager.GetSetting("XPadOpImg", "True"))
        OpElabLib.Checked = CBool(ConfigLib.ConfigManager.GetSetting("XPadOpElabAuto", "False"))
    End Sub

#End Region

    ''' <summary>
    ''' Writes the file FileStrum from the lines in ListOut, with JobName placed in the header. It
    ''' returns True after the file is closed and any reference-system notice has been shown. On any
    ''' exception it resets the cursor, shows the error text and returns False, so callers must test
    ''' the result instead of catching. The False argument makes the StreamWriter overwrite an
    ''' existing file.
    ''' </summary>
    Private Function Esporta_XPadRaw(ByVal FileStrum As String, ByVal JobName As String) As Boolean
        Try
            Dim i As Integer
            Dim StrLeggi As String

            Dim CogeoCentrale As Co3D
            Dim SistRifCreato As Boolean = False

            'Preparo lo strumetale per la creazione del file XPad
            Using SW As New StreamWriter(FileStrum, False, System.Text.Encoding.Default)
                For i = 1 To ListOut.Items.Count
                    StrLeggi = ListOut.Items.Item(i - 1).ToString
                    estrai(",", StrLeggi, 8)

                    CogeoCentrale.x = CogeoCentrale.x + Val(StrEstr(1))
                    CogeoCentrale.y = CogeoCentrale.y + Val(StrEstr(2))
                    CogeoCentrale.z = CogeoCentrale.z + Val(StrEstr(3))
                Next
                CogeoCentrale.x = CogeoCentrale.x / ListOut.Items.Count
                CogeoCentrale.y = CogeoCentrale.y / ListOut.Items.Count
                CogeoCentrale.z = CogeoCentrale.z / ListOut.Items.Count

                'Prima intestazione Standard
                SW.WriteLine("JOB,FV1.0,DT" & Format(Now, "yyyy-MM-dd") & ",HM" & Format(Now, "HH:mm:ss") & ",NM" & JobName & ",CR,NTPunti esportati da " & ConfigLib.ConfigManager.GetSetting("AppName", "Drasanex"))
                SW.WriteLine("UNM,ANGON,DSMETER,SL%,LLGRAD")
                SW.WriteLine("DEC,AN4,CD3,EL3,DS3,AR2,SL2,LL12")
                SW.WriteLine("CRD,NON,ETE,ELZ,OREN")
                ' Values 1, 2, 3, 5 and 10 write a coordinate system and set SistRifCreato; 0 and
                ' any other value write only LOC,HZNONE,VTWGS84. In the system-writing branches,
                ' TipoAltiGPS 3 or 4 switches the LOC line to VTGEOID and adds a GED line at the
                ' end of the block.
                Select Case Libretto.TipoTrasfGPS
                    Case 0
                        SW.WriteLine("LOC,HZNONE,VTWGS84")
                    Case 1
                        'Fattore di scala
                        SistRifCreato = True
                        If Libretto.TipoAltiGPS = 3 Or Libretto.TipoAltiGPS = 4 Then
                            SW.WriteLine("LOC,HZSINGLE,VTGEOID")
                        Else
                            SW.WriteLine("LOC,HZSINGLE,VTWGS84")
                        End If
                        ' Param1 and Param2 go out as LT and LN through MyOutFormat with a
                        ' twelve-decimal pattern; the height and the local offsets are fixed at
                        ' zero.
                        SW.WriteLine("L1P,GPORIGSR,LT" & MyOutFormat(Libretto.Param1, "0.000000000000", 0) & _
                                     ",LN" & MyOutFormat(Libretto.Param2, "0.000000000000", 0) & _
                                     ",HT0.00,LPORIGSR,NO0.00,ET0.00,EL0.00")
                        If Libretto.TipoAltiGPS = 3 Or Libretto.TipoAltiGPS = 4 Then
                            SW.WriteLine("GED,NMITALY-2008")
                        End If
                    ' The fuse number from Libretto.FusoUTM feeds both the LCS name and the
                    ' longitude computed below; every other value in the LCS, DAT and ELL lines is
                    ' constant text.
                    Case 2 'TM WGS84 (Italia)
                        SistRifCreato = True
                        If Libretto.TipoAltiGPS = 3 Or Libretto.TipoAltiGPS = 4 Then
                            SW.WriteLine("LOC,HZCOORDSYS,VTGEOID")
                        Else
                            SW.WriteLine("LOC,HZCOORDSYS,VTWGS84")
                        End If
                        'NMUTM 33, PJ TM, DMWGS84, EPWGS84, LT0, LN0.157079, FN500000.0000, FE0.0000, SC0.999600000000
                        Dim lat, [long] As Double 'lata e longitudine di riferimento
                        ' The longitude is written in radians: fuse 33 gives 33 * 6 - 183 = 15
                        ' degrees, 15 * PI / 180 ≈ 0.261799, and fuse 32 gives 9 degrees, about
                        ' 0.157080. The latitude is always 0.
                        [long] = ((Libretto.FusoUTM * 6) - 183) * Math.PI / 180
                        lat = 0
                        ' FusoUTM.ToString.Trim puts the bare fuse number into the name, so fuse
                        ' 32 gives NMUTM 32.
                        SW.WriteLine("LCS,NMUTM " & Libretto.FusoUTM.ToString.Trim & _
                                     ",PJTM,DMWGS84,EPWGS84,LT" & MyOutFormat(lat, "0.000000000000", 0) & _
                                     ",LN" & MyOutFormat([long], "0.000000000000", 0) & _
                                     ",FN500000.0000,FE0.0000,SC0.999600000000")
                        SW.WriteLine("DAT,NMWGS84,SX0.000000000000,SY0.000000000000,SZ0.000000000000,RX0.000000000,RY0.000000000,RZ0.000000000,SC0.000000,DTMOL,PX0,000000,PY0,000000,PZ0,000000")
                        SW.WriteLine("ELL,NMWGS84,SA6378137.000000,IF298.257223563000")
                        If Libretto.TipoAltiGPS = 3 Or Libretto.TipoAltiGPS = 4 Then
                            SW.WriteLine("GED,NMITALY-2008")
                        End If
                    ' Cases 3, 5 and 10 share one block. Only FusoUTM chooses between the two
                    ' fixed Gauss-Boaga definitions, and the DAT and ELL lines after them are
                    ' identical for both.
                    Case 3, 5, 10  'Molodensky che è proiezione Gauss Boga
                        SistRifCreato = True
                        If Libretto.TipoAltiGPS = 3 Or Libretto.TipoAltiGPS = 4 Then
                            SW.WriteLine("LOC,HZCOORDSYS,VTGEOID")
                        Else
                            SW.WriteLine("LOC,HZCOORDSYS,VTWGS84")
                        End If
                        ' Only fuse 33 or 34 selects the East definition. Fuse 32, or any other
                        ' value including 0 from an unset field, falls through to West.
                        If Libretto.FusoUTM = 33 Or Libretto.FusoUTM = 34 Then
                            'East Fuse Gauss-Boaga
                            SW.WriteLine("LCS,NMEast Fuse Gauss-Boaga,PJTM,DMROMA40 - ITALY," & _
                                         "EPINTERNATIONAL,LT0.157079632679,LN0.261799387799,FN2520000.0000,FE0.0000,SC0.999600000000")
                        Else
                            'West Fuse Gauss-Boaga
                            SW.WriteLine("LCS,NMWest Fuse Gauss-Boaga,PJTM,DMROMA40 - ITALY," & _
                                        "EPINTERNATIONAL,LT0.209439510239,LN0.157079632679,FN1500000.0000,FE0.0000,SC0.999600000000")
                        End If
                        SW.WriteLine("DAT,NMROMA40 - ITALY,SX-87.0,SY-98.0,SZ-121.0,RX0.000000000,RY0.000000000,RZ0.000000000,SC0.000000,DTMOL,PX0,000000,PY0,000000,PZ0,000000")
                        SW.WriteLine("ELL,NMINTERNATIONAL,SA6378388.000000000,IF297.000000000000")
                        If Libretto.TipoAltiGPS = 3 Or Libretto.TipoAltiGPS = 4 Then
                            SW.WriteLine("GED,NMITALY-2008")
                        End If
                    Case Else
                        SW.WriteLine("LOC,HZNONE,VTWGS84")
                End Select
                ' Fixed record written after every coordinate-system branch, just before the point
                ' records.
                SW.WriteLine("RED,SLN,AE0.000,CSN,SF1.000")
                ' Second pass over ListOut. After estrai splits a line on commas, StrEstr(0) is
                ' the name, 1 goes to ET, 2 to NO, 3 to EL, 4 to the note, 5 and 6 to LT and LN,
                ' and 7 to HT. For example, P1,1000.5,2000.25,10.1,... starts
                ' PNT,NMP1,CD,NO2000.25,ET1000.5,EL10.1.
                For i = 1 To ListOut.Items.Count
                    StrLeggi = ListOut.Items.Item(i - 1).ToString
                    estrai(",", StrLeggi, 8)
                    ' Field 5 decides whether geographic values are written. When it is empty, LT
                    ' and LN are written with no value, but HT still carries field 7.
                    If StrEstr(5) <> "" Then
                        ' Commas in the note become underscores, so the note cannot add fields to
                        ' the comma-separated PNT record; name and coordinate fields are written
                        ' as they are.
                        SW.WriteLine("PNT,NM" & StrEstr(0) & ",CD,NO" & StrEstr(2) & ",ET" & StrEstr(1) & ",EL" & StrEstr(3) & ",LT" & StrEstr(5) & ",LN" & StrEstr(6) & ",HT" & StrEstr(7) & ",TPIMPORT,NT" & StrEstr(4).Replace(",", "_"))
                    Else
                        SW.WriteLine("PNT,NM" & StrEstr(0) & ",CD,NO" & StrEstr(2) & ",ET" & StrEstr(1) & ",EL" & StrEstr(3) & ",LT,LN,HT" & StrEstr(7) & ",TPIMPORT,NT" & StrEstr(4).Replace(",", "_"))
                    End If
                Next
            End Using
            ' The notice appears after the Using block has closed the file, and only for the
            ' branches that wrote a coordinate system.
            If SistRifCreato Then
                MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Nel file è stato inserito anche il sistema di riferimento ricavato dal libretto. Verificare nel controller la correttezza dello stesso e, se necessario, apportare le dovute modifiche", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Creazione sistema riferimento", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            Return True
        Catch ex As Exception
            ' The cursor is reset only on failure; the success path leaves Cursor.Current as it
            ' was.
            Cursor.Current = Cursors.Default
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore nella creazione del file di ricarico ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Flags every entry named NomeP, not only the first, by setting its description to Eliminato
    ''' and its code to CANC. The entry and its coordinates stay in place. Names are compared with =
    ''' and are not trimmed.
    ''' </summary>
    Private Sub SegnaPuntoEliminato(ByVal NomeP As String)
        Dim i, j As Short
        ' Each array is scanned from index 1 to its upper bound, so slot 0 is never checked, and
        ' an array with only slot 0 gives no iterations.
        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(i).NomePtoRil = NomeP Then
                Libretto.LibLatLong(i).DescrPtoRil = "Eliminato"
                Libretto.LibLatLong(i).CodePtoRil = "CANC"
            End If
        Next
        ' LibXYZ entries are flagged only while OpPuntiXPad is checked; the other arrays are
        ' flagged whatever the options.
        If OpPuntiXPad.Checked Then
            For i = 1 To Libretto.LibXYZ.GetUpperBound(0)
                If Libretto.LibXYZ(i).NomePtoRil = NomeP Then
                    Libretto.LibXYZ(i).DescrPtoRil = "Eliminato"
                    Libretto.LibXYZ(i).CodePtoRil = "CANC"
                End If
            Next
        End If
        ' Stations with a blank NomeStaz are skipped and their point arrays are not read. NomeStaz
        ' must not be Nothing, or the Trim call fails.
        For i = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(i).NomeStaz.Trim <> "" Then
                For j = 1 To Libretto.LibGPS(i).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(i).NomePtoRil(j) = NomeP Then
                        Libretto.LibGPS(i).DescrPtoRil(j) = "Eliminato"
                        Libretto.LibGPS(i).CodePtoRil(j) = "CANC"
                    End If
                Next
            End If
        Next
        For i = 1 To Libretto.LibStaz.GetUpperBound(0)
            If Libretto.LibStaz(i).NomeStaz.Trim <> "" Then
                For j = 1 To Libretto.LibStaz(i).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibStaz(i).NomePtoRil(j) = NomeP Then
                        Libretto.LibStaz(i).DescrPtoRil(j) = "Eliminato"
                        Libretto.LibStaz(i).CodePtoRil(j) = "CANC"
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Translates the form title, then every control recursively, then each ToolStrip or menu item
    ''' placed directly in the form's Controls.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        Me.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(Me.Text)
        TraduciControlli(Me.Controls)
        If TypeOf Me Is Form Then
            For Each oggetto As Object In Me.Controls
                If TypeOf oggetto Is ToolStrip Then TraduciToolStrip(CType(oggetto, ToolStrip))
                If TypeOf oggetto Is ToolStripMenuItem Then TraduciToolStripMenuItems(CType(oggetto, ToolStripMenuItem))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Select Case True runs the first Case whose type test holds, so each control is translated at
    ''' most once, and unlisted types keep their text. The recursion below runs for every control
    ''' with children, whatever its type, so controls inside panels and tab pages are reached too.
    ''' </summary>
    Private Sub TraduciControlli(controls As Control.ControlCollection)
        For Each ctrl As Control In controls
            Select Case True
                Case TypeOf ctrl Is Button
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is Label
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is CheckBox
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is RadioButton
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is TabPage
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is GroupBox
                    ctrl.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is ToolStrip
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                Case Else

            End Select
            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Buttons and labels get text and tooltip. Menu items get text and then their drop-down tree,
    ''' and drop-down buttons get text, tooltip and their items. Any other item type, such as a
    ''' separator or text box, is left as it is.
    ''' </summary>
    Private Sub TraduciToolStrip(toolStrip As ToolStrip)
        For Each item As ToolStripItem In toolStrip.Items
            If TypeOf item Is ToolStripButton OrElse TypeOf item Is ToolStripLabel Then
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            ElseIf TypeOf item Is ToolStripMenuItem Then
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            ElseIf TypeOf item Is ToolStripDropDownButton Then
                item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
                item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
                TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Depth-first walk of a menu. Every drop-down item, separators included, gets its text and
    ''' tooltip translated, and nested menu items recurse to any depth.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As ToolStripMenuItem)
        For Each item As ToolStripItem In menuItem.DropDownItems
            item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles the first level under a drop-down button the same way as TraduciToolStripMenuItems
    ''' and passes deeper menu levels to that method.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As ToolStripDropDownButton)
        For Each item As ToolStripItem In dropDownButton.DropDownItems
            item.Text = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.Text)
            item.ToolTipText = Language.Lingue.ModGlobalTranslate.TradGlob.TraduciDaMemoria(item.ToolTipText)
            If TypeOf item Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
            End If
        Next
    End Sub

End Class
