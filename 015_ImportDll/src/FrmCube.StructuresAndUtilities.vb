' Holds the record types for a survey notebook and a few form helpers that work on the form's
' shared state. The structures nest: LibrettoMisureTot gathers arrays of per-method records
' (total-station stations, alignments, GPS sessions, lat/long, XYZ, levelling and framing points),
' and these use Co3D and Co2D for positions. VerificaDescrizCode walks the form's Libretto of that
' type and normalises every description and code string in place. The translation routines walk
' the form's controls and tool strips recursively and pass each visible text through
' TradGlob.TraduciDaMemoria. BtnExpKML_Click only copies the file named by FileKML to a place the
' user picks.
Imports System.IO
Imports System.IO.Ports
Imports System.Math
Imports System.Drawing.Drawing2D
Imports MediaDevices
Imports System.ComponentModel.DataAnnotations
Imports System.Runtime.Serialization.Formatters.Binary
Imports Newtonsoft.Json

Imports ConfigLib
Imports System.Data.SQLite
Imports Language.Lingue


Partial Public Class FrmCube
    Inherits Form

    ''' <summary>
    ''' Describes one file format with its name, sample file, filter string, id, help folder and
    ''' seven extra option strings; all fields start as Nothing or zero until filled.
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
        Dim OpEsp As Short 'ad uso interno --> valore di controllo per cubi aggiuntivi attivati
        Dim Tipo As Short 'ad uso interno --> 1:file a testo, 2: file binario
    End Structure

    ''' <summary>
    ''' Plain three-component coordinate of Doubles, reused for local positions, base positions, XYZ
    ''' points, GPS baselines and the notebook translation.
    ''' </summary>
    Private Structure Co3D
        Dim x As Double
        Dim y As Double
        Dim z As Double
    End Structure

    ''' <summary>
    ''' Two-component coordinate used for the notebook's false origin and rotation origin.
    ''' </summary>
    Private Structure Co2D
        Dim x As Double
        Dim y As Double
    End Structure

    ''' <summary>
    ''' One GPS point with position, precision, satellite and time data; every field is public, so
    ''' any routine in the form can fill or change it.
    ''' </summary>
    Private Structure PuntoGPS
        Dim Nome As String 'Nome Punto
        Dim Lat As Double
        Dim Lon As Double
        Dim H_Ell As Single
        Dim PosLoc As Co3D
        Dim Descr As String 'Descrizione
        Dim Code As String 'Codice associato con lo stesso formato della libreria
        Dim H_Ant As Single 'Altezza dell'antenna dal piano locale
        ''' <summary>
        ''' The array is not sized here, so it stays Nothing until a reader allocates it; check for
        ''' Nothing before reading the components.
        ''' </summary>
        Dim MatrixVarCov As Single() 'Componenti del vettore varianza-covarianza
        Dim Reference As String 'Riferimento del posizionamento: nome punto o baseline
        Dim PosBase As Co3D 'Posizione della base solo se la base è salvata come punto o rover
        Dim V_Prec As Single 'Precisioni verticali e orizzontali del punto
        Dim H_Prec As Single
        Dim Pdop As Single 'Valori di PDOP e GDOP
        Dim Gdop As Single
        Dim NSat As Short 'Numero di satellite dichiarati nel raccolto
        Dim Qual As Short 'Qualità acquisizione
        Dim DateTime As String 'Data e ora nel formato dd/MM/yyyy-hh:mm:ss.SS
        ''' <summary>
        ''' Worked decode of the bit layout above: TipoPunto = 3 is binary 00011, so b0 = 1 (base),
        ''' b2..b1 = 01 (survey point) and b4..b3 = 00 (not verified); test for 255 before decoding,
        ''' since 255 also has all these bits set.
        ''' </summary>
        Dim TipoPunto As Short 'Tipo di punto --> b0: 0=rover, 1=base ; b2..b1: 00=punto appoggio, 01=punto rilievo, 10=punto generico, 11=nodo rete ; b4..b3: 00=non verificato, 01=punto fix, 11=punto integrato --> 255: PuntoCancellato
        Dim PtoId1 As String 'ID punto se base
        Dim PtoId2 As String 'ID punto se rover
        Dim DataRil As String 'Data rilievo
        Dim OraRil As String 'Ora rilievo
        Dim Risorsa As String 'Nome file sorgente
        Dim Eliminato As Boolean
    End Structure

    Private Structure EntitaCAD 'Per quanto riguarda la grandezza utilizzo geografico e non graduato sessagesimale: il valore delle coordinate X e Y corrisponde ai 
        'gradi in formato real e il valore della Z e' quello dell'altezza sopra l'ellissoide in metri
        'Per quanto concerne AutoCAD:
        'in OrdineVertici: -1: segmento negativo, 1: inizio polilinea, 2: parte intermedia, 3: ultimo vertice
        'Stringa info --> Flag e Layer solo su AutoCAD e cubi aggiuntivi, il colore per tutti e se disponibile il Tipo di Linea
        Dim Tipo As Short 'Tipologia dell'entita': 1: punto, 2: linea, 3: poligonale aperta, 4: poligonale chiusa, 5: area
        ''' <summary>
        ''' Entity key kept as a string, the same type as the point names in ListPoint.
        ''' </summary>
        Dim idEnt As String 'Identificativo della Entita'
        Dim Numv As Short 'Numero dei vertici
        Dim ListPoint() As String 'Lista dei punti
        ''' <summary>
        ''' Following the coding in the comment above, a four-vertex polyline gets 1, 2, 2, 3: one
        ''' start, two intermediate vertices and one last vertex.
        ''' </summary>
        Dim OrdineVertici() As Integer 'Vettore AutoCAD per determinare l'ordine dei punti
        Dim Flag As Short 'vettore di info AutoCAD --> 0: non chiusa, 1: chiusa
        Dim Stri As String 'Stringa di informazione (layer, colore, ...: dipende dal file)
        Dim Layer As String 'Nome del layer
        Dim Colore As Short 'Colore
        Dim TipoLinea As Short 'Tipo di linea
        Dim Dato1 As Single 'Parametro ausiliario, inclinazione nel caso di testi, oppure raggio del cerchio
        Dim Dato2 As Single 'Parametro ausiliario, dimensioni o altezza dei testi
        Dim LayerColor As Short 'Colore preimpostato del Layer --> per vario tipo di contabilizzazioni
        Dim LayerTipoLin As Short 'Tipo di linea del layer
    End Structure

    ''' <summary>
    ''' One total-station setup whose observed points are held in parallel arrays: index j in
    ''' NomePtoRil, AzimPtoRil, ZenPtoRil, DistPtoRil, HPrPtoRil, DescrPtoRil and CodePtoRil all
    ''' refer to the same point, so these arrays must be resized together.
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

    ''' <summary>
    ''' One alignment between PtoStart and PtoEnd with parallel per-point arrays;
    ''' VerificaDescrizCode treats an alignment as present only when PtoStart is not empty.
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

    Private Structure LibrettoXYZ
        Dim NomePtoRil As String
        Dim PosPtoRil As Co3D
        Dim DescrPtoRil As String
        Dim CodePtoRil As String
    End Structure

    ''' <summary>
    ''' One GPS station session; as in LibrettoTPS, every per-point array is indexed by the same j
    ''' as NomePtoRil and must be kept the same length.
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
    ''' One geographic point record holding, in a single entry, what LibrettoGPS spreads over
    ''' parallel arrays.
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

    Private Structure LibrettoInquadramenti
        Dim NomePto As String
        Dim PosPto As Co3D
        Dim DescrPto As String
    End Structure

    Private Structure LibrettoLivell
        Dim NomePtoStaz As String
        Dim NomePtoOss As String
        Dim HLivello As Single
        Dim Lettura As Single
    End Structure

    ''' <summary>
    ''' Root of the survey notebook. VerificaDescrizCode calls GetUpperBound on LibStaz, LibGPS,
    ''' LibAllin, LibXYZ, LibLatLong and Inquadramenti, so those six arrays must be allocated before
    ''' it runs; LibLivell is not touched there.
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
        Dim FattScala As Double
        Dim Traslazione As Co3D
        Dim Rotazione As Double
        Dim FalsaOrigine As Co2D
        Dim OrigRoto As Co2D
    End Structure

    'Variabili generali


    Private Sub VerificaDescrizCode()
        ' Cleans the shared Libretto in place, one section after another. Slot 0 of each array is
        ' skipped because every loop starts at 1, and entries whose key name is empty are left
        ' alone. A missing description gets a default ("Stazione", "Allineamento" or "_"), and
        ' CR/LF pairs, lone CR, lone LF and "|" all become "_", so each value fits on one line and
        ' holds no pipe.
        Dim i As Integer, j As Integer
        Dim upper1, upper2 As Integer
        'verifica l'esistenza della descrizione
        upper1 = Libretto.LibStaz.GetUpperBound(0)
        For i = 1 To upper1
            ' In VB a string compared with Nothing treats Nothing as "", so both unset and empty
            ' station names skip the entry.
            If Libretto.LibStaz(i).NomeStaz <> Nothing Then
                ' IsNothing catches only Nothing, so an empty "" description stays empty rather
                ' than becoming "Stazione"; the Replace calls below then work on either value.
                If IsNothing(Libretto.LibStaz(i).DescrStaz) = True Then Libretto.LibStaz(i).DescrStaz = "Stazione"
                ' vbCrLf is replaced before vbCr and vbLf so that a Windows line break gives one
                ' underscore: "a" & vbCrLf & "b" becomes "a_b", not "a__b".
                Libretto.LibStaz(i).DescrStaz = Libretto.LibStaz(i).DescrStaz.Replace(vbCrLf, "_")
                Libretto.LibStaz(i).DescrStaz = Libretto.LibStaz(i).DescrStaz.Replace(vbCr, "_")
                Libretto.LibStaz(i).DescrStaz = Libretto.LibStaz(i).DescrStaz.Replace(vbLf, "_")
                Libretto.LibStaz(i).DescrStaz = Libretto.LibStaz(i).DescrStaz.Replace("|", "_")
                ' The inner bound comes from NomePtoRil, so DescrPtoRil and CodePtoRil must be
                ' allocated and at least this long for every named station, or the indexing below
                ' fails.
                upper2 = Libretto.LibStaz(i).NomePtoRil.GetUpperBound(0)
                For j = 1 To upper2
                    If Libretto.LibStaz(i).NomePtoRil(j) <> Nothing Then
                        ' Point descriptions and codes default to "_" rather than "", so no field
                        ' is empty after this step.
                        If IsNothing(Libretto.LibStaz(i).DescrPtoRil(j)) = True Then Libretto.LibStaz(i).DescrPtoRil(j) = "_"
                        Libretto.LibStaz(i).DescrPtoRil(j) = Libretto.LibStaz(i).DescrPtoRil(j).Replace(vbCrLf, "_")
                        Libretto.LibStaz(i).DescrPtoRil(j) = Libretto.LibStaz(i).DescrPtoRil(j).Replace(vbCr, "_")
                        Libretto.LibStaz(i).DescrPtoRil(j) = Libretto.LibStaz(i).DescrPtoRil(j).Replace(vbLf, "_")
                        Libretto.LibStaz(i).DescrPtoRil(j) = Libretto.LibStaz(i).DescrPtoRil(j).Replace("|", "_")
                        If IsNothing(Libretto.LibStaz(i).CodePtoRil(j)) = True Then Libretto.LibStaz(i).CodePtoRil(j) = "_"
                        Libretto.LibStaz(i).CodePtoRil(j) = Libretto.LibStaz(i).CodePtoRil(j).Replace(vbCrLf, "_")
                        Libretto.LibStaz(i).CodePtoRil(j) = Libretto.LibStaz(i).CodePtoRil(j).Replace(vbCr, "_")
                        Libretto.LibStaz(i).CodePtoRil(j) = Libretto.LibStaz(i).CodePtoRil(j).Replace(vbLf, "_")
                        Libretto.LibStaz(i).CodePtoRil(j) = Libretto.LibStaz(i).CodePtoRil(j).Replace("|", "_")
                    End If
                Next
            End If
        Next
        ' Same cleaning for GPS sessions, with station description default "Stazione" and
        ' per-point descriptions and codes keyed on NomePtoRil.
        upper1 = Libretto.LibGPS.GetUpperBound(0)
        For i = 1 To upper1
            If Libretto.LibGPS(i).NomeStaz <> Nothing Then
                If IsNothing(Libretto.LibGPS(i).DescrStaz) = True Then Libretto.LibGPS(i).DescrStaz = "Stazione"
                Libretto.LibGPS(i).DescrStaz = Libretto.LibGPS(i).DescrStaz.Replace(vbCrLf, "_")
                Libretto.LibGPS(i).DescrStaz = Libretto.LibGPS(i).DescrStaz.Replace(vbCr, "_")
                Libretto.LibGPS(i).DescrStaz = Libretto.LibGPS(i).DescrStaz.Replace(vbLf, "_")
                Libretto.LibGPS(i).DescrStaz = Libretto.LibGPS(i).DescrStaz.Replace("|", "_")
                upper2 = Libretto.LibGPS(i).NomePtoRil.GetUpperBound(0)
                For j = 1 To upper2
                    If Libretto.LibGPS(i).NomePtoRil(j) <> Nothing Then
                        If IsNothing(Libretto.LibGPS(i).DescrPtoRil(j)) = True Then Libretto.LibGPS(i).DescrPtoRil(j) = "_"
                        Libretto.LibGPS(i).DescrPtoRil(j) = Libretto.LibGPS(i).DescrPtoRil(j).Replace(vbCrLf, "_")
                        Libretto.LibGPS(i).DescrPtoRil(j) = Libretto.LibGPS(i).DescrPtoRil(j).Replace(vbCr, "_")
                        Libretto.LibGPS(i).DescrPtoRil(j) = Libretto.LibGPS(i).DescrPtoRil(j).Replace(vbLf, "_")
                        Libretto.LibGPS(i).DescrPtoRil(j) = Libretto.LibGPS(i).DescrPtoRil(j).Replace("|", "_")
                        If IsNothing(Libretto.LibGPS(i).CodePtoRil(j)) = True Then Libretto.LibGPS(i).CodePtoRil(j) = "_"
                        Libretto.LibGPS(i).CodePtoRil(j) = Libretto.LibGPS(i).CodePtoRil(j).Replace(vbCrLf, "_")
                        Libretto.LibGPS(i).CodePtoRil(j) = Libretto.LibGPS(i).CodePtoRil(j).Replace(vbCr, "_")
                        Libretto.LibGPS(i).CodePtoRil(j) = Libretto.LibGPS(i).CodePtoRil(j).Replace(vbLf, "_")
                        Libretto.LibGPS(i).CodePtoRil(j) = Libretto.LibGPS(i).CodePtoRil(j).Replace("|", "_")
                    End If
                Next
            End If
        Next
        ' Alignments are keyed on PtoStart rather than a station name; the alignment description
        ' defaults to "Allineamento".
        upper1 = Libretto.LibAllin.GetUpperBound(0)
        For i = 1 To upper1
            If Libretto.LibAllin(i).PtoStart <> Nothing Then
                If IsNothing(Libretto.LibAllin(i).DescrAllin) = True Then Libretto.LibAllin(i).DescrAllin = "Allineamento"
                Libretto.LibAllin(i).DescrAllin = Libretto.LibAllin(i).DescrAllin.Replace(vbCrLf, "_")
                Libretto.LibAllin(i).DescrAllin = Libretto.LibAllin(i).DescrAllin.Replace(vbCr, "_")
                Libretto.LibAllin(i).DescrAllin = Libretto.LibAllin(i).DescrAllin.Replace(vbLf, "_")
                Libretto.LibAllin(i).DescrAllin = Libretto.LibAllin(i).DescrAllin.Replace("|", "_")
                upper2 = Libretto.LibAllin(i).NomePtoRil.GetUpperBound(0)
                For j = 1 To upper2
                    If Libretto.LibAllin(i).NomePtoRil(j) <> Nothing Then
                        If IsNothing(Libretto.LibAllin(i).DescrPtoRil(j)) = True Then Libretto.LibAllin(i).DescrPtoRil(j) = "_"
                        Libretto.LibAllin(i).DescrPtoRil(j) = Libretto.LibAllin(i).DescrPtoRil(j).Replace(vbCrLf, "_")
                        Libretto.LibAllin(i).DescrPtoRil(j) = Libretto.LibAllin(i).DescrPtoRil(j).Replace(vbCr, "_")
                        Libretto.LibAllin(i).DescrPtoRil(j) = Libretto.LibAllin(i).DescrPtoRil(j).Replace(vbLf, "_")
                        Libretto.LibAllin(i).DescrPtoRil(j) = Libretto.LibAllin(i).DescrPtoRil(j).Replace("|", "_")
                        If IsNothing(Libretto.LibAllin(i).CodePtoRil(j)) = True Then Libretto.LibAllin(i).CodePtoRil(j) = "_"
                        Libretto.LibAllin(i).CodePtoRil(j) = Libretto.LibAllin(i).CodePtoRil(j).Replace(vbCrLf, "_")
                        Libretto.LibAllin(i).CodePtoRil(j) = Libretto.LibAllin(i).CodePtoRil(j).Replace(vbCr, "_")
                        Libretto.LibAllin(i).CodePtoRil(j) = Libretto.LibAllin(i).CodePtoRil(j).Replace(vbLf, "_")
                        Libretto.LibAllin(i).CodePtoRil(j) = Libretto.LibAllin(i).CodePtoRil(j).Replace("|", "_")
                    End If
                Next
            End If
        Next
        ' XYZ entries hold a single point each, so there is no inner loop; description and code
        ' are cleaned directly.
        upper1 = Libretto.LibXYZ.GetUpperBound(0)
        For i = 1 To upper1
            If Libretto.LibXYZ(i).NomePtoRil <> Nothing Then
                If IsNothing(Libretto.LibXYZ(i).DescrPtoRil) = True Then Libretto.LibXYZ(i).DescrPtoRil = "_"
                Libretto.LibXYZ(i).DescrPtoRil = Libretto.LibXYZ(i).DescrPtoRil.Replace(vbCrLf, "_")
                Libretto.LibXYZ(i).DescrPtoRil = Libretto.LibXYZ(i).DescrPtoRil.Replace(vbCr, "_")
                Libretto.LibXYZ(i).DescrPtoRil = Libretto.LibXYZ(i).DescrPtoRil.Replace(vbLf, "_")
                Libretto.LibXYZ(i).DescrPtoRil = Libretto.LibXYZ(i).DescrPtoRil.Replace("|", "_")
                If IsNothing(Libretto.LibXYZ(i).CodePtoRil) = True Then Libretto.LibXYZ(i).CodePtoRil = "_"
                Libretto.LibXYZ(i).CodePtoRil = Libretto.LibXYZ(i).CodePtoRil.Replace(vbCrLf, "_")
                Libretto.LibXYZ(i).CodePtoRil = Libretto.LibXYZ(i).CodePtoRil.Replace(vbCr, "_")
                Libretto.LibXYZ(i).CodePtoRil = Libretto.LibXYZ(i).CodePtoRil.Replace(vbLf, "_")
                Libretto.LibXYZ(i).CodePtoRil = Libretto.LibXYZ(i).CodePtoRil.Replace("|", "_")
            End If
        Next
        ' Lat/long entries are single points too, cleaned the same way as XYZ.
        upper1 = Libretto.LibLatLong.GetUpperBound(0)
        For i = 1 To upper1
            If Libretto.LibLatLong(i).NomePtoRil <> Nothing Then
                If IsNothing(Libretto.LibLatLong(i).DescrPtoRil) = True Then Libretto.LibLatLong(i).DescrPtoRil = "_"
                Libretto.LibLatLong(i).DescrPtoRil = Libretto.LibLatLong(i).DescrPtoRil.Replace(vbCrLf, "_")
                Libretto.LibLatLong(i).DescrPtoRil = Libretto.LibLatLong(i).DescrPtoRil.Replace(vbCr, "_")
                Libretto.LibLatLong(i).DescrPtoRil = Libretto.LibLatLong(i).DescrPtoRil.Replace(vbLf, "_")
                Libretto.LibLatLong(i).DescrPtoRil = Libretto.LibLatLong(i).DescrPtoRil.Replace("|", "_")
                If IsNothing(Libretto.LibLatLong(i).CodePtoRil) = True Then Libretto.LibLatLong(i).CodePtoRil = "_"
                Libretto.LibLatLong(i).CodePtoRil = Libretto.LibLatLong(i).CodePtoRil.Replace(vbCrLf, "_")
                Libretto.LibLatLong(i).CodePtoRil = Libretto.LibLatLong(i).CodePtoRil.Replace(vbCr, "_")
                Libretto.LibLatLong(i).CodePtoRil = Libretto.LibLatLong(i).CodePtoRil.Replace(vbLf, "_")
                Libretto.LibLatLong(i).CodePtoRil = Libretto.LibLatLong(i).CodePtoRil.Replace("|", "_")
            End If
        Next
        ' Framing points carry only a description, so no code field is cleaned here.
        upper1 = Libretto.Inquadramenti.GetUpperBound(0)
        For i = 1 To upper1
            If Libretto.Inquadramenti(i).NomePto <> Nothing Then
                If IsNothing(Libretto.Inquadramenti(i).DescrPto) = True Then Libretto.Inquadramenti(i).DescrPto = "_"
                Libretto.Inquadramenti(i).DescrPto = Libretto.Inquadramenti(i).DescrPto.Replace(vbCrLf, "_")
                Libretto.Inquadramenti(i).DescrPto = Libretto.Inquadramenti(i).DescrPto.Replace(vbCr, "_")
                Libretto.Inquadramenti(i).DescrPto = Libretto.Inquadramenti(i).DescrPto.Replace(vbLf, "_")
                Libretto.Inquadramenti(i).DescrPto = Libretto.Inquadramenti(i).DescrPto.Replace("|", "_")
            End If
        Next
    End Sub


    ''' <summary>
    ''' Converts a line-type code in place through ByRef. 0 and 1 keep their value, 2→3, 3→4, 4→5,
    ''' and any other input becomes -1; for example TipoL = 2 leaves as 3. The output never takes
    ''' the value 2, and callers must handle -1 as "no match".
    ''' </summary>
    Private Sub CambiaTipolineaCubeDrasanex(ByRef TipoL As Short)
        Select Case TipoL
            Case 0 'Continua
                TipoL = 0
            Case 1 'Invisibile
                TipoL = 1
            Case 2 'Punteggiata
                TipoL = 3
            Case 3 'Tratteggiata
                TipoL = 4
            Case 4 'Punto-Tratteggiato
                TipoL = 5
            Case Else
                TipoL = -1
        End Select
    End Sub

    ''' <summary>
    ''' Exports the KML by copying the existing file at FileKML; nothing is generated here. When
    ''' that file is absent, a translated warning is shown and no dialog opens.
    ''' </summary>
    Private Sub BtnExpKML_Click(sender As Object, e As EventArgs) Handles BtnExpKML.Click
        If File.Exists(FileKML) = False Then
            MessageBox.Show(TradGlob.Traduci("Coordinate geografiche non calcolabili, impossibile generare il file kml", striLingua, "TabMsg"), TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Using saveDialog As New SaveFileDialog
            ' Starts with an empty name so the dialog does not suggest a previous file.
            saveDialog.FileName = ""
            saveDialog.Filter = "File KML Google Earth (*.kml)|*.kml"
            saveDialog.FilterIndex = 0
            If saveDialog.ShowDialog() = DialogResult.OK Then
                ' Checked again because the file may be removed while the dialog is open; in that
                ' case the user's choice is silently dropped.
                If File.Exists(FileKML) = True Then

                    ' The overwrite flag True lets the copy replace a file the user confirmed in
                    ' the dialog; without it File.Copy throws when the target exists.
                    File.Copy(FileKML, saveDialog.FileName, True)

                End If
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Translates the form title, then every control tree through TraduciControlli, then walks the
    ''' form's direct children again for tool strips.
    ''' </summary>
    Private Sub TraduciInterfaccia()
        Me.Text = TradGlob.TraduciDaMemoria(Me.Text)

        TraduciControlli(Me.Controls)

        ' Traduzione dei ToolStrips e ToolStripItems in MenuStrip
        If TypeOf Me Is Form Then

            ' Only the form's direct children are visited here; nested tool strips are reached
            ' through the recursion in TraduciControlli. MenuStrip derives from ToolStrip, so the
            ' main menu matches the first test.
            For Each ctrl As Object In Me.Controls
                If TypeOf ctrl Is ToolStrip Then
                    TraduciToolStrip(CType(ctrl, ToolStrip))
                End If
                If TypeOf ctrl Is ToolStripMenuItem Then
                    TraduciToolStripMenuItems(CType(ctrl, ToolStripMenuItem))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Select Case True runs only the first branch whose type test holds. Only Button, Label,
    ''' CheckBox, RadioButton, TabPage and GroupBox text is translated, so input controls such as
    ''' text boxes keep their content; ToolStrip controls pass their items to TraduciToolStrip.
    ''' </summary>
    Private Sub TraduciControlli(controls As Control.ControlCollection)
        For Each ctrl As Control In controls
            Select Case True
                Case TypeOf ctrl Is Button
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is Label
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is CheckBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is RadioButton
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is TabPage
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is GroupBox
                    ctrl.Text = TradGlob.TraduciDaMemoria(ctrl.Text)
                Case TypeOf ctrl Is ToolStrip
                    TraduciToolStrip(CType(ctrl, ToolStrip)) ' Traduzione specifica per ToolStrip e ToolStripItems
                Case Else
            End Select
            ' Recursion runs for every control with children, whatever branch matched, so buttons
            ' inside a GroupBox or on a TabPage are reached and translated.
            If ctrl.HasChildren = True Then
                TraduciControlli(ctrl.Controls)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Translates the direct items of one tool strip by type. Buttons, labels (including status
    ''' labels, which derive from ToolStripLabel) and drop-down buttons get both Text and
    ''' ToolTipText; other item types such as separators or combo boxes are left as they are.
    ''' </summary>
    Private Sub TraduciToolStrip(toolStrip As ToolStrip)
        For Each item As ToolStripItem In toolStrip.Items
            Select Case True
                Case TypeOf item Is ToolStripButton
                    item.Text = TradGlob.TraduciDaMemoria(item.Text)
                    item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
                Case TypeOf item Is ToolStripLabel
                    item.Text = TradGlob.TraduciDaMemoria(item.Text)
                    item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
                ' Only the menu item's Text is translated at this level; its tooltip is not, while
                ' its sub-items get both through TraduciToolStripMenuItems.
                Case TypeOf item Is ToolStripMenuItem
                    item.Text = TradGlob.TraduciDaMemoria(item.Text)
                    TraduciToolStripMenuItems(CType(item, ToolStripMenuItem))
                Case TypeOf item Is ToolStripDropDownButton
                    item.Text = TradGlob.TraduciDaMemoria(item.Text)
                    item.ToolTipText = TradGlob.TraduciDaMemoria(item.ToolTipText)
                    TraduciToolStripDropDownButton(CType(item, ToolStripDropDownButton))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Translates every drop-down entry of a menu item regardless of type, and recurses once per
    ''' nested submenu level, so a menu three levels deep makes three nested calls.
    ''' </summary>
    Private Sub TraduciToolStripMenuItems(menuItem As ToolStripMenuItem)
        For Each subItem As ToolStripItem In menuItem.DropDownItems
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            ' Ricorsione per sottomenu (ToolStripMenuItem)
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same walk for a drop-down button's entries; nested menus go through
    ''' TraduciToolStripMenuItems, so deeper levels are handled identically for both entry points.
    ''' </summary>
    Private Sub TraduciToolStripDropDownButton(dropDownButton As ToolStripDropDownButton)
        For Each subItem As ToolStripItem In dropDownButton.DropDownItems
            subItem.Text = TradGlob.TraduciDaMemoria(subItem.Text)
            subItem.ToolTipText = TradGlob.TraduciDaMemoria(subItem.ToolTipText)
            ' Ricorsione per sottomenu (ToolStripMenuItem) all'interno di ToolStripDropDownButton
            If TypeOf subItem Is ToolStripMenuItem Then
                TraduciToolStripMenuItems(CType(subItem, ToolStripMenuItem))
            End If
        Next
    End Sub

End Class
