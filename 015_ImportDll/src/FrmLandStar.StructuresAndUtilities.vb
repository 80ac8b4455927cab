' Holds the record types for one survey field book (TPS stations, GPS bases, alignments, lat/long,
' XYZ, levelling and framing points), plus helpers that act on the form's shared Libretto, its
' settings and its controls. Section arrays and per-point arrays are used from index 1, with
' element 0 left as a placeholder: idxStazione creates NomePtoRil(0) for a new station, and every
' loop here starts at 1. VerificaDescrizCode must run only after every section array in Libretto
' is allocated, because it calls GetUpperBound on each one. The translation routines walk the
' control tree recursively, and ToolStrip items are handled separately because they are not
' controls.
Option Strict Off
Option Explicit On

Imports EvreRia.EvreRia

Imports System.Data.SQLite

Imports Language.Lingue.ModGlobalTranslate

Imports ConfigLib.ConfigManager

Partial Public Class FrmLandStar
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Describes one import format: its display name, sample file, file-dialog filter, numeric id,
    ''' help folder and seven free option strings, plus two Short flags whose meanings are given
    ''' only in their trailing comments.
    ''' </summary>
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
        Dim OpEsp As Short 'flag bit a 1 ->doppie solo Punto,doppie solo Stazione,doppie Punto e Stazione,elim. doppie 
        Dim Tipo As Short 'tipo file (1,2,3)

    End Structure

    ''' <summary>
    ''' One GPS point with geographic position, a local position, antenna height, quality figures
    ''' and capture details; Risorsa is what MemorizzaFileRisorse writes out for each point.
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
    ''' Planar coordinate pair kept in Double precision.
    ''' </summary>
    Private Structure Co2D
        Dim x As Double
        Dim y As Double
    End Structure
    ''' <summary>
    ''' Three-dimensional coordinate kept in Double precision; it is used for local positions,
    ''' baselines, geocentric positions and translations.
    ''' </summary>
    Private Structure Co3D
        Dim x As Double
        Dim y As Double
        Dim z As Double
    End Structure

    ''' <summary>
    ''' CAD entity record whose ListPoint holds point references as strings, not as coordinates.
    ''' </summary>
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

    ''' <summary>
    ''' Aggregate of a whole field book; each section is an array of records, walked from index 1 by
    ''' VerificaDescrizCode and idxStazione, followed by transformation and projection settings for
    ''' the GPS data.
    ''' </summary>
    Private Structure LibrettoMisureTot

        'brogliaccio

        'Libretto GPS
        Dim Titolo As String 'titolo spedizione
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
        Dim TipoAltiGPS As Short 'Ellissoidica(0)/slm(1)
        Dim OndulMedia As Single
        Dim FattScala As Double  'per Helmert
        Dim Traslazione As Co3D  'per Helmert
        Dim Rotazione As Double  'per Helmert
        Dim FalsaOrigine As Co2D


    End Structure

    ''' <summary>
    ''' TPS station with parallel per-point arrays: the same index in NomePtoRil, AzimPtoRil,
    ''' ZenPtoRil, DistPtoRil, HPrPtoRil, DescrPtoRil and CodePtoRil refers to the same observed
    ''' point, so the arrays must be resized together.
    ''' </summary>
    Private Structure LibrettoTPS

        Dim NomeStaz As String
        Dim HStaz As Single
        Dim DescrStaz As String
        Dim id As Integer
        Dim idBack As Integer
        Dim OrientBack As Single
        Dim NomePtoRil() As String
        Dim AzimPtoRil() As Single
        Dim ZenPtoRil() As Single
        Dim DistPtoRil() As Single
        Dim HPrPtoRil() As Single
        Dim DescrPtoRil() As String
        Dim CodePtoRil() As String
    End Structure

    ''' <summary>
    ''' GPS base with parallel per-point arrays indexed like NomePtoRil; VerificaDescrizCode relies
    ''' on DescrPtoRil and CodePtoRil being at least as long as NomePtoRil.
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
    ''' Alignment between PtoStart and PtoEnd with parallel per-point arrays; an empty PtoStart
    ''' marks a slot that VerificaDescrizCode skips.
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
    ''' <summary>
    ''' Levelling reading; it has no free-text fields, so VerificaDescrizCode never visits this
    ''' section.
    ''' </summary>
    Private Structure LibrettoLivell

        Dim NomePtoStaz As String
        Dim NomePtoOss As String
        Dim HLivello As Single
        Dim Lettura As Single

    End Structure
    ''' <summary>
    ''' Single geographic point record, one per array element, so it has no inner per-point arrays.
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
    ''' Single point with a Cartesian position, description and code.
    ''' </summary>
    Private Structure LibrettoXYZ

        Dim NomePtoRil As String
        Dim PosPtoRil As Co3D
        Dim DescrPtoRil As String
        Dim CodePtoRil As String

    End Structure
    ''' <summary>
    ''' Framing point with a position and description only.
    ''' </summary>
    Private Structure LibrettoInquadramenti

        Dim NomePto As String
        Dim PosPto As Co3D
        Dim DescrPto As String

    End Structure

    ''' <summary>
    ''' Stores the five option checkboxes as "True"/"False" strings under fixed keys, then persists
    ''' them with SaveFileSetting; the keys must match the ones CaricaOpzioni reads.
    ''' </summary>
    Private Sub SalvaOpzioni()

        SetSettingOnMemory("LandStarOpCoord", OpPuntiLandStar.Checked.ToString.Trim)
        SetSettingOnMemory("LandStarOpDoppie", OpElimDoppie.Checked.ToString.Trim)
        SetSettingOnMemory("LandStarOpImg", OpImpImg.Checked.ToString.Trim)
        SetSettingOnMemory("LandStarOpCAD", OpEntCAD.Checked.ToString.Trim)
        SetSettingOnMemory("LandStarOpElabAuto", OpElabLib.Checked.ToString.Trim)


        SaveFileSetting()

    End Sub

    ''' <summary>
    ''' Restores the checkboxes from settings; missing keys fall back to True, except automatic
    ''' processing, which falls back to False. CBool throws if a stored value is not a valid Boolean
    ''' string.
    ''' </summary>
    Private Sub CaricaOpzioni()

        OpPuntiLandStar.Checked = CBool(GetSetting("LandStarOpCoord", "True"))
        OpElimDoppie.Checked = CBool(GetSetting("LandStarOpDoppie", "True"))
        OpImpImg.Checked = CBool(GetSetting("LandStarOpImg", "True"))
        OpEntCAD.Checked = CBool(GetSetting("LandStarOpCAD", "True"))
        OpElabLib.Checked = CBool(GetSetting("LandStarOpElabAuto", "False"))

    End Sub

    ''' <summary>
    ''' Makes descriptions and codes in every Libretto section non-null and single-line, with no
    ''' pipe characters. A missing station or alignment description gets a default word; a missing
    ''' point description or code becomes "_".
    ''' </summary>
    Private Sub VerificaDescrizCode()

        Dim Nst As Short
        Dim i As Short

        With Libretto
            ' Element 0 is skipped. A Nothing name compares equal to "" in VB, so unnamed stations
            ' are skipped whether the name is Nothing or empty.
            For Nst = 1 To .LibStaz.GetUpperBound(0)
                If .LibStaz(Nst).NomeStaz <> "" Then
                    ' Only Nothing is replaced by the default; an empty description stays empty.
                    If IsNothing(.LibStaz(Nst).DescrStaz) Then
                        .LibStaz(Nst).DescrStaz = "Stazione"
                    End If
                    ' vbCrLf is replaced before vbCr and vbLf so that a CR-LF pair becomes one
                    ' underscore, not two; for example "a" & vbCrLf & "b" gives "a_b".
                    .LibStaz(Nst).DescrStaz = .LibStaz(Nst).DescrStaz.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                    ' The bound comes from NomePtoRil, so DescrPtoRil and CodePtoRil must have at
                    ' least the same upper bound, or indexing them throws.
                    For i = 1 To .LibStaz(Nst).NomePtoRil.GetUpperBound(0)
                        If .LibStaz(Nst).NomePtoRil(i) <> "" Then
                            If IsNothing(.LibStaz(Nst).DescrPtoRil(i)) Then
                                .LibStaz(Nst).DescrPtoRil(i) = "_"
                            End If
                            .LibStaz(Nst).DescrPtoRil(i) = .LibStaz(Nst).DescrPtoRil(i).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                            If IsNothing(.LibStaz(Nst).CodePtoRil(i)) Then
                                .LibStaz(Nst).CodePtoRil(i) = "_"
                            End If
                            .LibStaz(Nst).CodePtoRil(i) = .LibStaz(Nst).CodePtoRil(i).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                        End If
                    Next
                End If
            Next

            ' GPS bases follow the same rules as TPS stations, with the same defaults.
            For Nst = 1 To .LibGPS.GetUpperBound(0)
                If .LibGPS(Nst).NomeStaz <> "" Then
                    If IsNothing(.LibGPS(Nst).DescrStaz) Then
                        .LibGPS(Nst).DescrStaz = "Stazione"
                    End If
                    .LibGPS(Nst).DescrStaz = .LibGPS(Nst).DescrStaz.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                    For i = 1 To .LibGPS(Nst).NomePtoRil.GetUpperBound(0)
                        If .LibGPS(Nst).NomePtoRil(i) <> "" Then
                            If IsNothing(.LibGPS(Nst).DescrPtoRil(i)) Then
                                .LibGPS(Nst).DescrPtoRil(i) = "_"
                            End If
                            .LibGPS(Nst).DescrPtoRil(i) = .LibGPS(Nst).DescrPtoRil(i).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                            If IsNothing(.LibGPS(Nst).CodePtoRil(i)) Then
                                .LibGPS(Nst).CodePtoRil(i) = "_"
                            End If
                            .LibGPS(Nst).CodePtoRil(i) = .LibGPS(Nst).CodePtoRil(i).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                        End If
                    Next
                End If
            Next

            ' Alignments are keyed on PtoStart rather than on a name, and a missing description
            ' defaults to "Allineamento".
            For Nst = 1 To .LibAllin.GetUpperBound(0)
                If .LibAllin(Nst).PtoStart <> "" Then
                    If IsNothing(.LibAllin(Nst).DescrAllin) Then
                        .LibAllin(Nst).DescrAllin = "Allineamento"
                    End If
                    .LibAllin(Nst).DescrAllin = .LibAllin(Nst).DescrAllin.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                    For i = 1 To .LibAllin(Nst).NomePtoRil.GetUpperBound(0)
                        If .LibAllin(Nst).NomePtoRil(i) <> "" Then
                            If IsNothing(.LibAllin(Nst).DescrPtoRil(i)) Then
                                .LibAllin(Nst).DescrPtoRil(i) = "_"
                            End If
                            .LibAllin(Nst).DescrPtoRil(i) = .LibAllin(Nst).DescrPtoRil(i).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                            If IsNothing(.LibAllin(Nst).CodePtoRil(i)) Then
                                .LibAllin(Nst).CodePtoRil(i) = "_"
                            End If
                            .LibAllin(Nst).CodePtoRil(i) = .LibAllin(Nst).CodePtoRil(i).Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                        End If
                    Next
                End If

            Next

            ' XYZ and lat/long sections hold one point per element, so each needs only a single
            ' loop.
            For Nst = 1 To .LibXYZ.GetUpperBound(0)
                If .LibXYZ(Nst).NomePtoRil <> "" Then
                    If IsNothing(.LibXYZ(Nst).DescrPtoRil) Then
                        .LibXYZ(Nst).DescrPtoRil = "_"
                    End If
                    .LibXYZ(Nst).DescrPtoRil = .LibXYZ(Nst).DescrPtoRil.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                    If IsNothing(.LibXYZ(Nst).CodePtoRil) Then
                        .LibXYZ(Nst).CodePtoRil = "_"
                    End If
                    .LibXYZ(Nst).CodePtoRil = .LibXYZ(Nst).CodePtoRil.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                End If
            Next

            For Nst = 1 To .LibLatLong.GetUpperBound(0)
                If .LibLatLong(Nst).NomePtoRil <> "" Then
                    If IsNothing(.LibLatLong(Nst).DescrPtoRil) Then
                        .LibLatLong(Nst).DescrPtoRil = "_"
                    End If
                    .LibLatLong(Nst).DescrPtoRil = .LibLatLong(Nst).DescrPtoRil.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                    If IsNothing(.LibLatLong(Nst).CodePtoRil) Then
                        .LibLatLong(Nst).CodePtoRil = "_"
                    End If
                    .LibLatLong(Nst).CodePtoRil = .LibLatLong(Nst).CodePtoRil.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                End If
            Next
            ' Framing points carry only a description; no code field is cleaned for them.
            For Nst = 1 To .Inquadramenti.GetUpperBound(0)
                If .Inquadramenti(Nst).NomePto <> "" Then
                    If IsNothing(.Inquadramenti(Nst).DescrPto) Then
                        .Inquadramenti(Nst).DescrPto = "_"
                    End If
                    .Inquadramenti(Nst).DescrPto = .Inquadramenti(Nst).DescrPto.Replace(vbCrLf, "_").Replace(vbCr, "_").Replace(vbLf, "_").Replace("|", "_")
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' Reports whether the reader exposes a column named StriRec by reading it and discarding the
    ''' value; the lookup throws for an unknown name, which gives False. Any other exception raised
    ''' by the read also gives False.
    ''' </summary>
    Private Function RecordOK(ByVal dr As SQLiteDataReader, ByVal StriRec As String) As Boolean
        Try
            Dim ch As Object = dr(StriRec)
            Return (True)
        Catch ex As Exception
            Return (False)
        End Try
    End Function

    ''' <summary>
    ''' Writes one line per point that has a non-blank Risorsa, as the name, a Chr(1) separator and
    ''' the resource. It overwrites FileRes and uses the system default encoding.
    ''' </summary>
    Private Sub MemorizzaFileRisorse(ByVal PuntiGPS() As PuntoGPS, ByVal FileRes As String)
        Dim i As Short
        Dim Trovato As Boolean = False
        Using writer As New System.IO.StreamWriter(FileRes, False, System.Text.Encoding.Default)

            ' Index 0 of PuntiGPS is skipped, like the other arrays here.
            For i = 1 To PuntiGPS.GetUpperBound(0)
                With PuntiGPS(i)
                    If Not IsNothing(.Risorsa) AndAlso .Risorsa.Trim <> "" Then
                        writer.WriteLine(.Nome & Chr(1) & .Risorsa)
                        Trovato = True
                    End If
                End With
            Next
            writer.Close()
        End Using

        ' If no point had a resource, the file just created is deleted, so an existing file always
        ' means at least one line was written.
        If Not Trovato AndAlso System.IO.File.Exists(FileRes) Then
            System.IO.File.Delete(FileRes)
        End If

    End Sub

    ''' <summary>
    ''' Exports the KML by copying the already generated FileKML to a path the user picks; nothing
    ''' is computed here.
    ''' </summary>
    Private Sub BtnExpKML_Click(sender As Object, e As EventArgs) Handles BtnExpKML.Click

        ' The file exists only when geographic coordinates could be computed, so a missing file is
        ' reported as a warning and the export stops.
        If Not IO.File.Exists(FileKML) Then
            MessageBox.Show(TradGlob.Traduci("Coordinate geografiche non calcolabili, impossibile generare il file kml", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Using file = New SaveFileDialog
            file.FileName = ""
            file.Filter = "File KML Google Earth (*.kml)|*.kml"
            file.FilterIndex = 0
            ' Existence is checked again after the dialog closes because the file may have been
            ' removed while it was open; the copy overwrites any existing target.
            If file.ShowDialog = Windows.Forms.DialogResult.OK AndAlso IO.File.Exists(FileKML) Then
                IO.File.Copy(FileKML, file.FileName, True)
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Returns True when sqlite_master lists a table with the given name. The name is passed as a
    ''' parameter, not concatenated into the SQL, and the connection must already be open.
    ''' </summary>
    Private Function TableOK(openConnection As SQLiteConnection, tableName As String) As Boolean
        ' Test if a table exists 

        Dim sql As String = "SELECT name FROM sqlite_master WHERE type='table' AND name=@table_name;"
        Using command As New SQLiteCommand(sql, openConnection)
        command.Parameters.AddWithValue("@table_name", tableName)

        ' The state is checked before executing, so a closed connection raises ArgumentException
        ' instead of a provider error.
        If openConnection.State = ConnectionState.Open Then

            Using reader As SQLiteDataReader = command.ExecuteReader()

            ' Any returned row means the table exists; the row's content is not read.
            If reader.HasRows Then
                Return True
            Else
                Return False
            End If

            End Using

        Else

            Throw New ArgumentException("Data.ConnectionState must be open")
        End If
        End Using
    End Function
    ''' <summary>
    ''' Finds a TPS station or appends a new one, returning its index and, through num_punto, the
    ''' upper bound of its point array. The search runs backwards, so the most recently added match
    ''' wins.
    ''' </summary>
    Private Function idxStazione(ByVal NomeStaz As String, ByVal HStaz As Single, ByVal id As Integer, ByRef num_punto As Integer) As Short
        Dim Nst As Short
        Dim Ns As Short
        With Libretto
            For Ns = .LibStaz.GetUpperBound(0) To 1 Step -1
                ' A match needs the same name ignoring case, the same id, and a height within
                ' teta, or a height of -1, which accepts any height. For example, with an existing
                ' "S1" at 1.50 and id 3, ("s1", 1.50, 3) and ("S1", -1, 3) both match, while
                ' ("S1", 1.60, 3) appends a new station when teta is below 0.10.
                If .LibStaz(Ns).NomeStaz.ToUpper = NomeStaz.ToUpper AndAlso .LibStaz(Ns).id = id AndAlso (Math.Abs(.LibStaz(Ns).HStaz - HStaz) < teta Or HStaz = -1) Then
                    idxStazione = Ns
                    ' The existing upper bound is returned, so callers add new observations from
                    ' num_punto + 1.
                    num_punto = .LibStaz(Ns).NomePtoRil.GetUpperBound(0)

                    Exit Function
                End If
            Next
            'Inserimento nuova stazione 
            Nst = .LibStaz.GetUpperBound(0) + 1
            ' On the new element only NomePtoRil is allocated below; the other per-point arrays
            ' stay Nothing until the caller sizes them.
            ReDim Preserve .LibStaz(Nst)
            .LibStaz(Nst).NomeStaz = NomeStaz
            .LibStaz(Nst).DescrStaz = "TPS"
            .LibStaz(Nst).id = id
            .LibStaz(Nst).HStaz = HStaz
            idxStazione = Nst
            ' Creates the index-0 placeholder, so an empty station reports num_punto = 0.
            ReDim .LibStaz(Nst).NomePtoRil(0)
            'viene comunque inserito un punto fasullo array
            num_punto = 0
        End With
    End Function

    ''' <summary>
    ''' Translates the window title, then every control recursively, then goes over the form's
    ''' top-level ToolStrips for their items.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        ' Traduco il titolo della form usato come titolo della finestra
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        ' Ricorsione sui controlli per tradurre tutto
        TraduciControlli(Me.Controls)

        If TypeOf Me Is System.Windows.Forms.Form Then
            ' Ricorsione sui toolbars per tradurli
            ' Traduzione toolstrip
            For Each ts As Object In Me.Controls
                If TypeOf ts Is System.Windows.Forms.ToolStrip Then
                    TraduciToolStrip(CType(ts, System.Windows.Forms.ToolStrip))
                End If
                If TypeOf ts Is System.Windows.Forms.ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(ts, System.Windows.Forms.ToolStripMenuItem))
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Traduce i controlli
    ''' </summary>
    ''' <param name="controls"></param>
    ''' <remarks></remarks>
    Private Sub TraduciControlli(ByVal controls As System.Windows.Forms.Control.ControlCollection)
        ' Ricorsione sui controlli per tradurre tutto
        For Each ctrl As Control In controls
            ' Select Case True runs the first case whose test holds. MenuStrip and StatusStrip
            ' derive from ToolStrip, so they take the ToolStrip case; controls of other types,
            ' such as text boxes, keep their text.
            Select Case True
                Case TypeOf ctrl Is System.Windows.Forms.Button
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is System.Windows.Forms.Label
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is System.Windows.Forms.CheckBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is System.Windows.Forms.RadioButton
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is System.Windows.Forms.TabPage
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is System.Windows.Forms.GroupBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is System.Windows.Forms.ToolStrip
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                Case Else

            End Select
            ' Recursion happens after the control's own text, so containers such as GroupBox,
            ' TabPage and Panel have their children translated too.
            If ctrl.HasChildren Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Traduce i tootlstrip
    ''' </summary>
    ''' <param name="toolStrip"></param>
    ''' <remarks></remarks>
    Private Sub TraduciToolStrip(ByVal toolStrip As System.Windows.Forms.ToolStrip)
        For Each tsi As System.Windows.Forms.ToolStripItem In toolStrip.Items
            ' ToolStripStatusLabel derives from ToolStripLabel and is handled here. Items of other
            ' kinds, such as split buttons or combo boxes, are left as they are.
            If TypeOf tsi Is System.Windows.Forms.ToolStripButton OrElse TypeOf tsi Is System.Windows.Forms.ToolStripLabel Then
                tsi.Text = TradGlob.TraduciDaMemoria(tsi.Text)
                tsi.ToolTipText = TradGlob.TraduciDaMemoria(tsi.ToolTipText)
            ElseIf TypeOf tsi Is System.Windows.Forms.ToolStripMenuItem Then
                tsi.Text = TradGlob.TraduciDaMemoria(tsi.Text)
                ' The menu item's own text is set here; its subitems are handled recursively by
                ' TraduciToolStripMenuItems.
                TraduciToolStripMenuItems(CType(tsi, System.Windows.Forms.ToolStripMenuItem))
            ElseIf TypeOf tsi Is System.Windows.Forms.ToolStripDropDownButton Then
                tsi.Text = TradGlob.TraduciDaMemoria(tsi.Text)
                tsi.ToolTipText = TradGlob.TraduciDaMemoria(tsi.ToolTipText)
                TraduciToolStripDropDownButton(CType(tsi, System.Windows.Forms.ToolStripDropDownButton))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Traduce i ToolStripMenuItems, funziona ricorsivamente 
    ''' </summary>
    ''' <param name="menuItem"></param>
    ''' <remarks></remarks>
    Private Sub TraduciToolStripMenuItems(ByVal menuItem As System.Windows.Forms.ToolStripMenuItem)
        ' Ricorsione sulle voci di menù
        For Each tsi As System.Windows.Forms.ToolStripItem In menuItem.DropDownItems
            ' Every dropdown item has its text and tooltip translated, but only menu items are
            ' descended into; this handles menus of any depth.
            tsi.Text = TradGlob.TraduciDaMemoria(tsi.Text)
            tsi.ToolTipText = TradGlob.TraduciDaMemoria(tsi.ToolTipText)
            If TypeOf tsi Is System.Windows.Forms.ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(tsi, System.Windows.Forms.ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Traduce i ToolStripDropDownButton, funziona ricorsivamente 
    ''' </summary>
    ''' <param name="dropDownButton"></param>
    ''' <remarks></remarks>
    Private Sub TraduciToolStripDropDownButton(ByVal dropDownButton As System.Windows.Forms.ToolStripDropDownButton)
        ' Ricorsione sulle voci di menù
        For Each tsi As System.Windows.Forms.ToolStripItem In dropDownButton.DropDownItems
            ' Covers the first dropdown level and passes deeper menu levels to
            ' TraduciToolStripMenuItems.
            tsi.Text = TradGlob.TraduciDaMemoria(tsi.Text)
            tsi.ToolTipText = TradGlob.TraduciDaMemoria(tsi.ToolTipText)
            If TypeOf tsi Is System.Windows.Forms.ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(tsi, System.Windows.Forms.ToolStripMenuItem))
            End If
        Next
    End Sub
End Class
