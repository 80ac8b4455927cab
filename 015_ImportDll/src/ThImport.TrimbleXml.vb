Option Strict Off
Option Explicit On

Imports System.IO
Imports ConfigLib
Imports Language

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Region "Normal"

    ''' <summary>
    ''' Streams a job XML file and fills Libretto, EntCAD and the point list used for media links,
    ''' then post-processes and writes the temporary CAD and resource files. Returns True when at
    ''' least one station, base, alignment, lat/long or grid point was collected. Returns False
    ''' after a translated message when parsing throws or nothing usable was collected.
    ''' </summary>
    Private Function Importa_TrimbleXML(FileStrum As String) As Boolean
        '
        '=================================================================
        '****************  PRINCIPALE DI IMPORTAZIONE **********************
        '=================================================================
        '
        Dim IndGps As Short                 ' misura GPS corrente sulla base
        ' Height of the target from the latest TargetRecord. Every Circle observation read
        ' afterwards copies it into HPrPtoRil. It keeps its value across records until another
        ' TargetHeight is read.
        Dim AltezzaTarget As Single         ' altezza prisma
        ' Receives X, Y and Z only when an ECEF or RTXECEF block became a lat/long point
        ' (TipoLib(1) = 8). The three values are converted together when that block closes. The
        ' structure is never cleared, so a block that lacks one axis reuses that axis from the
        ' previous block.
        Dim OggBasePRil As Co3D             ' coordinate geocentriche del punto
        ' Code for what the next text node holds. A start tag sets it, the Text branch dispatches
        ' on it, and many end tags, every whitespace node and any unlisted element put it back to
        ' 0 so that stray text is ignored. The values 1 to 66 have meaning only inside this
        ' method.
        Dim XtipoCod As Short
        ' Holds the LocalSite origin northing delta in x and the easting delta in y. After parsing
        ' they serve only as a nonzero test for the UTM translation.
        Dim PuntiCooordVrsProg As Co2D
        ' Index of the CAD entity that StartPoint, EndPoint and OtherPointOnArc write into. Each
        ' line or arc Name sets it to the entity just appended, so those vertex names must follow
        ' their Name.
        Dim IndCad As Short                 ' entità CAD corrente
        ' UTM coordinates of the project location, filled by GeograficheToUTM and then scaled into
        ' the translation.
        Dim CoordUTM As Co2D
        Dim ritorno As Boolean
        Dim TitoloLib As String                   ' titolo del libretto
        ' Receives "Data e ora = " followed by the job TimeStamp. It stays empty when JOBFile has
        ' no TimeStamp, so the notes then begin with an empty line before the file name.
        Dim st1 As String
        ' Number of stations opened by StationName text. It is one of the five counters tested at
        ' the end to decide whether anything usable was imported.
        Dim IndStaz As Short                'staz
        ' Current base index. This method never assigns it after start-up; it is passed to
        ' TrovaBaseTrimble with each ReferenceRecord PointName. Baseline writes, quality writes
        ' and the Method checks all use LibGPS(IndBase).
        Dim IndBase As Short                'base
        ' Last alignment index. An intersection resets it from the upper bound of LibAllin before
        ' appending two alignments, and TrovaIndiceAllineamento receives it for FromABaseline
        ' points.
        Dim IndAllin As Short               'allin
        Dim IndLatLong As Short             'latlong
        ' Last grid point index. It is forced back to 0 after parsing when OpAgg2 is off, which
        ' takes grid points out of the emptiness test.
        Dim IndXYZ As Short                 'Punti xyz
        ' Last framing entry. Each GridPointName inside a CalibrationPointRecord adds one.
        Dim IndInquadr As Short             'Punti con inquadramento
        ' Last levelling entry. It grows with an intersection and with each nonzero FromABaseline
        ' vertical offset.
        Dim IndLivell As Short              'Punti Livel
        ' Index of the current station's latest observation. StationName resets it to 0, and each
        ' Circle in a point record adds one.
        Dim IndPtoStaz As Short             'punti battuti dalla stazione
        ' Count of PointRecord ID attributes, and the last used PuntiRil index. Every write to
        ' PuntiRil goes to this slot.
        Dim IndPunto As Short               'punti rilevati
        ' One entry per PointRecord ID, filled alongside Libretto while TipoLib(0) is 3. It goes
        ' to AssociaRisorsaConID and MemorizzaFileRisorse. OpAgg2 never clears it, and it is not
        ' counted in the emptiness test.
        Dim PuntiRil() As PuntoGPS
        ' Single CalcGPS object. It converts ECEF to geographic coordinates, finds the UTM zone,
        ' projects to UTM and is passed to TrovaBaseTrimble.
        Dim oggorig As New CalcGPS
        ' Name of the current point. Closing a record does not reset it, so a record with no Name
        ' element labels its entries with the name read in the previous record.
        Dim nomepasso As String
        ' Description of the current point. Like the name, it carries over to following records
        ' until a Code, Description1 or Description2 replaces it.
        Dim desstazpasso As String
        ' Code stored with every new entry: the upper case of the description, or #DEL# after a
        ' Deleted element reading true.
        Dim operbase As String
        ' Holds the job date as text, as dd-MM-yyyy when the date parses. It goes with OraRif to
        ' TrovaBaseTrimble.
        Dim Altezzarif As String
        ' Job time: the part of the JOBFile TimeStamp after the T.
        Dim OraRif As String
        ' PointOne and PointTwo of a FromABaseline computation, kept as text. DistanceOne later
        ' uses them to find the alignment and its length.
        Dim AngoloAllin1, AngoloAllin2 As String
        ' VCV values of QualityControl2 in slots 1 to 6. They are never cleared, so a block
        ' lacking one element reuses that element from the previous block.
        Dim Param(6) As Single
        ' Only slots 0 and 1 are used. Slot 0 is the record kind: 1 FieldBook, 2 units, 3
        ' PointRecord, 4 antenna, 5 reference, 6 Point, 7 projection, 8 vertical adjustment, 9
        ' coordinate system, 10 station, 11 target. Slot 1 is the block inside it: 1 grid, 2
        ' WGS84, 3 ECEF deltas, 4 precision, 5 and 6 quality control, 7 entered data, 8 and 9
        ' ECEF, 10 projection, 11 local site, 12 line, 13 arc, 14 circle, 15 tilt device, 16
        ' features.
        Dim TipoLib(4) As Short
        Dim word1 As String
        ' RecordID of the latest MediaFileRecord, used when that record's FileName arrives.
        Dim NomeRisorsa As String
        ' Latitude in degrees as read, kept only long enough to convert it to radians.
        Dim LatGradi As Double
        Dim LonGradi As Double
        ' Antenna height from the latest ReducedHeight. It is not reset per record, so later ECEF
        ' and ECEFDeltas entries take it until another AntennaRecord changes it. WGS84 entries
        ' start with 0 instead.
        Dim AltezzaPF As Single
        Dim i1 As Integer
        ' Per-record permissions for quality values. ECEFDeltas or a baseline ECEF raises the GPS
        ' flags, and WGS84 or a lat/long ECEF raises the LL flags. Each pair is lowered when its
        ' own quality block closes, and all of them when the PointRecord ends.
        Dim FlgQc1GPS, FlgQc1LL, FlgPrecGPS, FlgPrecLL, FlgQc2GPS, FlgQc2LL As Boolean
        ' Entered-data computation: 0 none, 1 DistanceDistanceIntersection, 2 FromABaseline. A
        ' Method inside EnteredData sets it, and closing EnteredData clears it.
        Dim Sotto_TipoLib As Short
        Dim TroveraiXY As Boolean
        ' Slot within an alignment's point arrays. It is 1 for both intersection alignments, and
        ' one past the current upper bound for a FromABaseline point.
        Dim IndPtoAllin As Short
        ' Becomes 1 for a Transverse Mercator or UTM projection. Only then does UnitaAzimGPS
        ' choose a transformation after parsing.
        Dim codsist As Short = 0
        ' Project location latitude in radians. Zero counts as absent when the ORIGSR point is
        ' built.
        Dim xtm As Double = 0
        ' Project location longitude in radians. It also picks the UTM zone for the translation.
        Dim ytm As Double = 0
        ' Project location height as read. It becomes the ellipsoidal height of every ORIGSR point
        ' added after parsing.
        Dim scaltm As Single = 0
        ' Ground scale factor. The initial 1 applies when the file has no GroundScaleFactor.
        Dim fattscalaUTM As Double = 1
        ' Height mode, from the vertical adjustment Type or the geoid name: 0, 1, 3, 4 or 6. After
        ' parsing each maps to the same TipoAltiGPS value.
        Dim ModOnduGPS As Short = 0
        ' Mean undulation, the negated ConstantAdjustment. It reaches Libretto only in mode 1.
        Dim ondulGPSMedio As Single = 0
        ' Set from SystemName: 0 for an empty name, 2 for the UTM names, 3 for the Rome 1940
        ' system. After parsing it selects the transformation.
        Dim UnitaAzimGPS As Short = 0
        ' Quality class of the latest SurveyMethod. It is not reset per record, so entries created
        ' before any SurveyMethod in a record take the previous record's class.
        Dim qualgps As Short = 0
        ' Central latitude of the projection in radians. When nonzero, together with the central
        ' longitude, it yields a second ORIGSR point.
        Dim xgridorig As Double = 0
        Dim ygridorig As Double = 0
        ' Date of the current point record, taken from its TimeStamp attribute. A record without
        ' one keeps the previous record's date.
        Dim dataRil1 As String
        Dim oraRil1 As String
        ' Names of tilt-compensated points, held in slots 1 to ConteggioNomiSistUsr. They go to
        ' the duplicate removal and to both tilt corrections.
        Dim IndiviPtiTilt() As String
        ' Number of tilt names stored. Zero skips both calls to ModificaCoordinatePuntiTilt.
        Dim ConteggioNomiSistUsr As Integer
        ' Set by a Type inside LocalSite. The UTM translation is computed only when this is set.
        Dim FlgCalcolaTMVRS As Boolean = False
        ' Prism constant of the latest TargetRecord, added to every EDM distance read afterwards.
        Dim descrofftarg As Single = 0
        ' Last used EntCAD index. Zero at the end means no line or arc was read, and no CAD file
        ' is written.
        Dim icadp As Short
        ' Element-name stack indexed 1 to 20 by depth, used to check the parent of the element
        ' whose text is being read. Nesting deeper than 20 open elements indexes past the array
        ' and ends the import through the Catch.
        Dim nodes(20) As String
        ' Number of open non-empty elements; nodes(depth) is the innermost of them.
        Dim depth As Short
        ' Reader over the file path. It is closed in the Catch, and on the normal path after the
        ' transformation settings are made.
        Dim xmlreader As New System.Xml.XmlTextReader(FileStrum)
        ' With no resolver, the reader does not fetch external DTDs or entities referenced by the
        ' file.
        xmlreader.XmlResolver = Nothing
        ' UTM zone found from the project location longitude, also stored as FusoUTM.
        Dim Fuso As Short
        '
        ' inizializzazione variabili
        IndStaz = 0
        IndBase = 0
        IndAllin = 0
        IndLatLong = 0
        IndXYZ = 0
        IndInquadr = 0
        IndLivell = 0
        IndPtoStaz = 0
        IndPunto = 0
        icadp = 0
        ' Every collection is reset to a single unused slot 0. Entries are stored from index 1,
        ' and each Ind counter holds the last used index.
        ReDim EntCAD(icadp)
        ' Only the Libretto arrays are emptied here. Scalar settings such as TipoAltiGPS, FusoUTM,
        ' Traslazione, FattScala and Param1 to Param4 keep earlier values unless the steps after
        ' parsing set them again.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        ' Title used when JOBFile has no jobName attribute at all.
        TitoloLib = "Trimble JobXML"
        st1 = ""
        '
        nomepasso = "NON_TROVATO"
        desstazpasso = "nn"

        ' Matches the upper case of the default description "nn".
        operbase = "NN"
        ' Empty until a MediaFileRecord supplies a RecordID.
        NomeRisorsa = ""
        '
        AltezzaPF = 0
        ' Job and point date and time default to the moment of import when the file carries no
        ' TimeStamp.
        Altezzarif = Format(Now, "dd-MM-yyyy")
        OraRif = Format(Now, "HH:mm")
        dataRil1 = Format(Now, "dd-MM-yyyy")
        oraRil1 = Format(Now, "HH:mm")

        FlgQc1GPS = False
        FlgQc1LL = False
        FlgQc2GPS = False
        FlgQc2LL = False
        FlgPrecGPS = False
        FlgPrecLL = False
        ' No entered-data computation is active at start.
        Sotto_TipoLib = 0
        TroveraiXY = False
        AngoloAllin1 = ""
        AngoloAllin2 = ""
        ReDim PuntiRil(0)
        ' Slot 0 stays unused here too; tilt names are stored from 1.
        ReDim IndiviPtiTilt(0)
        ConteggioNomiSistUsr = 0
        '
        For i1 = 1 To 20
            ' Slot 0 of nodes is never filled, since the root element is pushed at depth 1.
            nodes(i1) = ""
        Next
        depth = 0

        ' Reading and every text handler run inside this Try. The steps after it run only when the
        ' whole file was read without an exception.
        Try
            ' Read returns False at the end of the file, which is the only normal way out of the
            ' loop.
            While xmlreader.Read()

                ' This is a state machine. A start tag sets the record kind in TipoLib(0) and the
                ' block inside it in TipoLib(1), and sets XtipoCod to say what the next text node
                ' holds. The Text branch stores that value, and end tags clear the context. A
                ' child element is acted on only when the enclosing context matches, so the same
                ' name (Name, Type, X, StartPoint) means different things in different records.
                Select Case xmlreader.NodeType
                    '
                    Case System.Xml.XmlNodeType.Element
                        '
                        If xmlreader.IsEmptyElement = False Then
                            ' Empty elements such as <Name/> produce no EndElement. Pushing them
                            ' would leave the stack one level too deep for each one.
                            depth = depth + 1
                            nodes(depth) = xmlreader.Name
                        End If
                        '
                        Select Case xmlreader.Name
                            '
                            Case Is = "JOBFile"
                                If xmlreader.HasAttributes = False Then
                                    Exit Select
                                End If
                                ' Visits every attribute of the element. The next Read then moves
                                ' on from the element as usual.
                                While xmlreader.MoveToNextAttribute
                                    Select Case xmlreader.Name
                                        '
                                        Case Is = "jobName"
                                            word1 = xmlreader.Value
                                            TitoloLib = word1
                                            '
                                            If TitoloLib = "" Then
                                                ' A jobName that is present but empty falls back to
                                                ' Trimble XML. A missing attribute leaves the
                                                ' initial Trimble JobXML.
                                                TitoloLib = "Trimble XML"
                                            End If
                                            '
                                        Case Is = "TimeStamp"
                                            word1 = xmlreader.Value              ' 2012-01-19T11:20:47.717Z
                                            ' st1 keeps the raw timestamp text for the notes.
                                            st1 = "Data e ora = " + word1
                                            ' The date is everything before "T" and the time
                                            ' everything after it, zone suffix included. Without a
                                            ' "T", IndexOf returns -1 and Substring throws into
                                            ' the Catch. A date that IsDate cannot parse under the
                                            ' current culture is kept as raw text.
                                            Altezzarif = word1.Substring(0, word1.IndexOf("T"))
                                            If IsDate(Altezzarif) Then
                                                Altezzarif = Format(Convert.ToDateTime(Altezzarif), "dd-MM-yyyy")
                                            End If
                                            ' For 2012-01-19T11:20:47.717Z the date part
                                            ' 2012-01-19 becomes 19-01-2012 when IsDate accepts
                                            ' it. The time kept is 11:20:47.717Z, with
                                            ' milliseconds and zone suffix.
                                            OraRif = word1.Substring(word1.IndexOf("T") + 1)
                                    End Select
                                End While
                                '
                            Case Is = "FieldBook"
                                ' No branch tests for 1. Records inside FieldBook overwrite it,
                                ' and their end tags set 0 rather than restoring 1.
                                TipoLib(0) = 1
                                '
                            Case Is = "UnitsRecord"
                                ' AngleUnits and LatitudeLongitudeUnits are recognised only while
                                ' this record is open.
                                TipoLib(0) = 2
                                '
                            Case Is = "AngleUnits"
                                If TipoLib(0) <> 2 Then
                                    Exit Select
                                End If
                                XtipoCod = 1
                                '
                            Case Is = "LatitudeLongitudeUnits"
                                If TipoLib(0) <> 2 Then
                                    Exit Select
                                End If
                                XtipoCod = 2
                                '
                            Case Is = "ProjectionRecord"
                                ' Projection and LocalSite are recognised only while this is 7.
                                TipoLib(0) = 7
                                '
                            Case Is = "VerticalAdjustmentRecord"
                                ' The vertical adjustment Type, ConstantAdjustment and GeoidName
                                ' are read only while this is 8.
                                TipoLib(0) = 8
                                '
                            Case Is = "CoordinateSystemRecord"
                                ' SystemName is read only inside this record.
                                TipoLib(0) = 9
                                '
                            Case Is = "Projection"
                                If TipoLib(0) <> 7 Then
                                    Exit Select
                                End If
                                ' Marks the projection block, so that its Type gives the
                                ' projection kind (code 38).
                                TipoLib(1) = 10
                                '
                            Case Is = "LocalSite"
                                If TipoLib(0) <> 7 Then
                                    Exit Select
                                End If
                                ' Marks the local-site block. The project location, ground scale
                                ' and origin deltas are read only here.
                                TipoLib(1) = 11
                                '
                            Case Is = "ProjectLocationLatitude"
                                If TipoLib(1) <> 11 Then
                                    Exit Select
                                End If
                                ' The text is read as degrees and stored in xtm as radians.
                                XtipoCod = 39
                                '
                            Case Is = "ProjectLocationLongitude"
                                If TipoLib(1) <> 11 Then
                                    Exit Select
                                End If
                                XtipoCod = 40
                                '
                            Case Is = "ProjectLocationHeight"
                                If TipoLib(1) <> 11 Then
                                    Exit Select
                                End If
                                XtipoCod = 41
                                '
                            Case Is = "GroundScaleFactor"
                                If TipoLib(1) <> 11 Then
                                    Exit Select
                                End If
                                ' The factor is stored as read; it enters only the translation.
                                XtipoCod = 42
                                '
                            Case Is = "ProjectionOriginNorthingDelta"
                                If TipoLib(1) <> 11 Then
                                    Exit Select
                                End If
                                ' The northing delta goes to PuntiCooordVrsProg.x, and the easting
                                ' delta (code 65) to y.
                                XtipoCod = 64
                                '
                            Case Is = "ProjectionOriginEastingDelta"
                                If TipoLib(1) <> 11 Then
                                    Exit Select
                                End If
                                XtipoCod = 65
                                '
                            Case Is = "Type"
                                ' Type is read by context: projection type, vertical adjustment
                                ' type, or tilt device type. Inside LocalSite it only enables the
                                ' VRS translation computed after parsing.
                                If TipoLib(1) = 10 Then
                                    XtipoCod = 38
                                End If
                                '
                                If TipoLib(0) = 8 Then
                                    XtipoCod = 43
                                End If
                                '
                                If TipoLib(1) = 15 Then
                                    XtipoCod = 62
                                End If
                                '
                                If TipoLib(1) = 11 Then
                                    ' Any Type inside LocalSite sets this, whatever its text.
                                    FlgCalcolaTMVRS = True
                                End If
                                '
                            Case Is = "ConstantAdjustment"
                                If TipoLib(0) <> 8 Then
                                    Exit Select
                                End If
                                XtipoCod = 44
                                '
                            Case Is = "GeoidName"
                                If TipoLib(0) <> 8 Then
                                    Exit Select
                                End If
                                XtipoCod = 63
                                '
                            Case Is = "SystemName"
                                If TipoLib(0) <> 9 Then
                                    Exit Select
                                End If
                                XtipoCod = 45
                                '
                            Case Is = "PointRecord"            ' si lavora su un punto
                                ' Attributes are read whether or not OpAgg1 is on, so the record
                                ' date, time and PuntiRil entry exist for every record with an ID.
                                If xmlreader.HasAttributes Then
                                    While xmlreader.MoveToNextAttribute
                                        Select Case xmlreader.Name
                                            Case Is = "TimeStamp"
                                                word1 = xmlreader.Value              ' 2012-01-19T11:20:47.717Z
                                                ' Records with a timestamp get their date as
                                                ' dd-MM-yyyy, the same format as the default taken
                                                ' from Now.
                                                dataRil1 = word1.Substring(0, word1.IndexOf("T"))
                                                If IsDate(dataRil1) Then
                                                    dataRil1 = Format(Convert.ToDateTime(dataRil1), "dd-MM-yyyy")
                                                End If
                                                oraRil1 = word1.Substring(word1.IndexOf("T") + 1)
                                            Case Is = "ID"
                                                word1 = xmlreader.Value
                                                ' A PuntiRil entry exists only for a PointRecord
                                                ' with an ID attribute. Index 0 stays unused, and
                                                ' the IndPunto > 0 checks guard writes made before
                                                ' the first one.
                                                IndPunto = IndPunto + 1
                                                ReDim Preserve PuntiRil(IndPunto)
                                                PuntiRil(IndPunto).PtoId1 = word1
                                        End Select
                                    End While
                                End If
                                ' With OpAgg1 off, TipoLib(0) is not set to 3, so every child of
                                ' the PointRecord is ignored. The ID attribute has already added a
                                ' PuntiRil entry.
                                If Not OpAgg1.Checked Then
                                    Exit Select
                                End If
                                ' From here on, the record's children are read under point-record
                                ' rules.
                                TipoLib(0) = 3
                                '
                            Case Is = "Point"                  ' si lavora su un punto
                                ' Point elements are not gated by OpAgg1. Their children fill
                                ' Libretto but never PuntiRil, because every PuntiRil write
                                ' requires TipoLib(0) = 3.
                                TipoLib(0) = 6
                                '
                            Case Is = "Name"                   ' legge/scrive il nome punto (Id Punto)
                                ' Inside Features, TipoLib(1) is 16, so feature names do not
                                ' replace the point name.
                                If ((TipoLib(0) = 3) Or (TipoLib(0) = 6)) And Not (TipoLib(1) = 16) Then
                                    ' A point name needs record kind 3 or 6. In a line or arc
                                    ' record the same element names the CAD entity instead (codes
                                    ' 48 and 51).
                                    XtipoCod = 3
                                End If
                                If TipoLib(1) = 12 And Not (TipoLib(1) = 16) Then
                                    XtipoCod = 48
                                End If
                                If TipoLib(1) = 13 And Not (TipoLib(1) = 16) Then
                                    XtipoCod = 51
                                End If
                                '
                            Case Is = "Features"
                                If TipoLib(0) = 3 Or TipoLib(0) = 6 Then
                                    TipoLib(1) = 16
                                End If
                                '
                            Case Is = "Code"                  ' legge/scrive il codice descrizione
                                If TipoLib(0) = 3 Or TipoLib(0) = 6 Then
                                    ' Unlike Name, Code is read even inside Features, so a feature
                                    ' code replaces the point's description and code.
                                    XtipoCod = 4
                                End If
                                '
                            Case Is = "Method"
                                If TipoLib(0) <> 3 Then
                                    Exit Select
                                End If
                                ' Outside EnteredData, a Method is the survey method. It can turn
                                ' the ECEF position into a baseline or mark a tilt point.
                                XtipoCod = 5
                                ' Method inside EnteredData is read as a computation method (code
                                ' 26). Anywhere else in the point record it is an observation
                                ' method (code 5).
                                If TipoLib(1) <> 7 Then
                                    Exit Select
                                End If
                                XtipoCod = 26
                                '
                            Case Is = "DeviceAxisOrientation"
                                If TipoLib(0) <> 3 Then
                                    Exit Select
                                End If
                                ' Inside this block, a Type names the tilt device (code 62).
                                TipoLib(1) = 15
                                '
                            Case Is = "Grid", "ComputedGrid"
                                ' Both grid kinds create an XYZ entry, so a record holding both
                                ' gets two entries with the same name.
                                If (TipoLib(0) = 3 Or TipoLib(0) = 6) Then
                                    ' Name, description and code are copied when the entry is
                                    ' created, so they must be read before the Grid block. The
                                    ' coordinate branches copy them again with each value.
                                    IndXYZ = IndXYZ + 1
                                    ReDim Preserve Libretto.LibXYZ(IndXYZ)
                                    Libretto.LibXYZ(IndXYZ).NomePtoRil = nomepasso
                                    Libretto.LibXYZ(IndXYZ).DescrPtoRil = desstazpasso
                                    Libretto.LibXYZ(IndXYZ).CodePtoRil = operbase
                                    ' North, East and Elevation act only while this is 1, so they
                                    ' write to the entry just created.
                                    TipoLib(1) = 1
                                    ' The same values go to PuntiRil, which AssociaRisorsaConID
                                    ' and the resource file use.
                                    If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                        PuntiRil(IndPunto).Nome = nomepasso
                                        PuntiRil(IndPunto).Descr = desstazpasso
                                        PuntiRil(IndPunto).Code = operbase
                                    End If
                                End If
                                '
                            Case Is = "North"
                                If TipoLib(1) <> 1 Then
                                    Exit Select
                                End If
                                XtipoCod = 6
                                '
                            Case Is = "East"
                                If TipoLib(1) <> 1 Then
                                    Exit Select
                                End If
                                XtipoCod = 7
                                '
                            Case Is = "Elevation"
                                If TipoLib(1) <> 1 Then
                                    Exit Select
                                End If
                                XtipoCod = 8
                                '
                            Case Is = "WGS84"
                                If (TipoLib(0) = 3 Or TipoLib(0) = 6) Then
                                    ' Each WGS84 block appends a new lat/long entry for the
                                    ' current name.
                                    IndLatLong = IndLatLong + 1
                                    ReDim Preserve Libretto.LibLatLong(IndLatLong)
                                    Libretto.LibLatLong(IndLatLong).NomePtoRil = nomepasso
                                    Libretto.LibLatLong(IndLatLong).DescrPtoRil = desstazpasso
                                    Libretto.LibLatLong(IndLatLong).CodePtoRil = operbase
                                    '
                                    Libretto.LibLatLong(IndLatLong).HAnt = 0
                                    ' A new lat/long entry starts with zero antenna height and a
                                    ' zero covariance list; QualityControl2 replaces the list if
                                    ' present.
                                    Libretto.LibLatLong(IndLatLong).Matrice = "0,0,0,0,0,0"
                                    ' qualgps comes from the latest SurveyMethod. SurveyMethod
                                    ' must precede WGS84 for this record's own quality to reach
                                    ' the entry; otherwise the previous record's value is used.
                                    Libretto.LibLatLong(IndLatLong).Qual = qualgps
                                    '
                                    TipoLib(1) = 2
                                    '
                                    FlgQc1LL = True
                                    ' These let the Precision and quality blocks that follow in
                                    ' this record write to this lat/long entry.
                                    FlgQc2LL = True
                                    FlgPrecLL = True
                                    If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                        PuntiRil(IndPunto).Nome = nomepasso
                                        PuntiRil(IndPunto).Descr = desstazpasso
                                        PuntiRil(IndPunto).Code = operbase
                                    End If
                                End If
                                '
                            Case Is = "Latitude"
                                If TipoLib(1) <> 2 Then
                                    Exit Select
                                End If
                                XtipoCod = 9
                                '
                            Case Is = "Longitude"
                                If TipoLib(1) <> 2 Then
                                    Exit Select
                                End If
                                XtipoCod = 10
                                '
                            Case Is = "Height"
                                If TipoLib(1) <> 2 Then
                                    Exit Select
                                End If
                                XtipoCod = 11
                                '
                            Case Is = "AntennaRecord"
                                ' ReducedHeight counts only inside an antenna record.
                                TipoLib(0) = 4
                                '
                            Case Is = "ReducedHeight"
                                If TipoLib(0) <> 4 Then
                                    Exit Select
                                End If
                                XtipoCod = 12
                                '
                            Case Is = "ReferenceRecord"
                                ' PointName counts only inside a reference record, where it names
                                ' a base.
                                TipoLib(0) = 5
                                '
                            Case Is = "StationRecord"
                                TipoLib(0) = 10
                                '
                            Case Is = "TargetRecord"
                                TipoLib(0) = 11
                                '
                            Case Is = "PointName"
                                If TipoLib(0) <> 5 Then
                                    Exit Select
                                End If
                                XtipoCod = 13
                                '
                            Case Is = "StationName"
                                If TipoLib(0) <> 10 Then
                                    Exit Select
                                End If
                                XtipoCod = 55

                            Case Is = "TheodoliteHeight"
                                If TipoLib(0) <> 10 Then
                                    Exit Select
                                End If
                                XtipoCod = 56

                            Case Is = "TargetHeight"
                                If TipoLib(0) <> 11 Then
                                    Exit Select
                                End If
                                XtipoCod = 59

                            ' Each Circle in a point record adds one observation to the current
                            ' station.
                            Case Is = "Circle"
                                If TipoLib(0) <> 3 Then
                                    Exit Select
                                End If
                                TipoLib(1) = 14
                                IndPtoStaz = IndPtoStaz + 1
                                ' The seven observation arrays of a station grow together, so one
                                ' index addresses the same observation in all of them.
                                ReDim Preserve Libretto.LibStaz(IndStaz).NomePtoRil(IndPtoStaz)
                                ReDim Preserve Libretto.LibStaz(IndStaz).AzimPtoRil(IndPtoStaz)
                                ReDim Preserve Libretto.LibStaz(IndStaz).ZenPtoRil(IndPtoStaz)
                                ReDim Preserve Libretto.LibStaz(IndStaz).HPrPtoRil(IndPtoStaz)
                                ReDim Preserve Libretto.LibStaz(IndStaz).DistPtoRil(IndPtoStaz)
                                ReDim Preserve Libretto.LibStaz(IndStaz).DescrPtoRil(IndPtoStaz)
                                ReDim Preserve Libretto.LibStaz(IndStaz).CodePtoRil(IndPtoStaz)
                                Libretto.LibStaz(IndStaz).NomePtoRil(IndPtoStaz) = nomepasso
                                ' Target height comes from the latest TargetRecord, and name,
                                ' description and code from the current record, so those must be
                                ' read before Circle. The observation joins station IndStaz;
                                ' before any StationName it goes to slot 0.
                                Libretto.LibStaz(IndStaz).HPrPtoRil(IndPtoStaz) = AltezzaTarget
                                Libretto.LibStaz(IndStaz).DescrPtoRil(IndPtoStaz) = desstazpasso
                                Libretto.LibStaz(IndStaz).CodePtoRil(IndPtoStaz) = operbase
                                '
                            Case Is = "Deleted"
                                If TipoLib(0) <> 3 Then
                                    Exit Select
                                End If
                                ' The text decides whether later entries of this record carry the
                                ' deletion mark.
                                XtipoCod = 66
                                '
                            Case Is = "HorizontalCircle"  ' legge/scrive le letture serv.
                                If Not (TipoLib(0) = 3 And TipoLib(1) = 14) Then
                                    Exit Select
                                End If
                                ' Angles and distance are read only inside Circle, so they belong
                                ' to the observation Circle just added.
                                XtipoCod = 57

                            Case Is = "VerticalCircle"  ' legge/scrive le letture serv.
                                If Not (TipoLib(0) = 3 And TipoLib(1) = 14) Then
                                    Exit Select
                                End If
                                XtipoCod = 58

                            Case Is = "EDMDistance"  ' legge/scrive le letture serv.
                                If Not (TipoLib(0) = 3 And TipoLib(1) = 14) Then
                                    Exit Select
                                End If
                                XtipoCod = 60

                            Case Is = "SurveyMethod"  ' legge tipi ril
                                If TipoLib(0) <> 3 Then
                                    Exit Select
                                End If
                                XtipoCod = 61
                                '
                            Case Is = "ECEFDeltas"
                                If TipoLib(0) <> 3 Then
                                    Exit Select
                                End If
                                ' Adds a measurement on base IndBase. Before a ReferenceRecord has
                                ' named a base, this is slot 0.
                                IndGps = IndGps + 1
                                ' All fourteen arrays of the base grow together, so slot IndGps
                                ' addresses one measurement in every array. In this method IndGps
                                ' is only ever incremented, and it goes to TrovaBaseTrimble with
                                ' IndBase.
                                ReDim Preserve Libretto.LibGPS(IndBase).NomePtoRil(IndGps)
                                ReDim Preserve Libretto.LibGPS(IndBase).BaselinePtoRil(IndGps)
                                ReDim Preserve Libretto.LibGPS(IndBase).HAntenna(IndGps)
                                ReDim Preserve Libretto.LibGPS(IndBase).CodePtoRil(IndGps)
                                ReDim Preserve Libretto.LibGPS(IndBase).DescrPtoRil(IndGps)
                                ReDim Preserve Libretto.LibGPS(IndBase).Matrice(IndGps)
                                ReDim Preserve Libretto.LibGPS(IndBase).Pdop(IndGps)
                                ReDim Preserve Libretto.LibGPS(IndBase).Gdop(IndGps)
                                ReDim Preserve Libretto.LibGPS(IndBase).Hprec(IndGps)
                                ReDim Preserve Libretto.LibGPS(IndBase).Vprec(IndGps)
                                ReDim Preserve Libretto.LibGPS(IndBase).NSat(IndGps)
                                ReDim Preserve Libretto.LibGPS(IndBase).Qual(IndGps)
                                ReDim Preserve Libretto.LibGPS(IndBase).DataRil(IndGps)
                                ReDim Preserve Libretto.LibGPS(IndBase).OraRil(IndGps)
                                Libretto.LibGPS(IndBase).NomePtoRil(IndGps) = nomepasso
                                Libretto.LibGPS(IndBase).HAntenna(IndGps) = AltezzaPF
                                Libretto.LibGPS(IndBase).CodePtoRil(IndGps) = operbase
                                Libretto.LibGPS(IndBase).DescrPtoRil(IndGps) = desstazpasso
                                Libretto.LibGPS(IndBase).DataRil(IndGps) = dataRil1
                                Libretto.LibGPS(IndBase).OraRil(IndGps) = oraRil1
                                Libretto.LibGPS(IndBase).Matrice(IndGps) = "0,0,0,0,0,0"
                                ' PDOP and GDOP start at 3 and the matrix at zeros until quality
                                ' blocks in the same record overwrite them.
                                Libretto.LibGPS(IndBase).Pdop(IndGps) = 3
                                Libretto.LibGPS(IndBase).Gdop(IndGps) = 3
                                Libretto.LibGPS(IndBase).Qual(IndGps) = qualgps
                                '
                                TipoLib(1) = 3
                                ' These let the Precision and quality blocks of this record update
                                ' the measurement just added.
                                FlgQc1GPS = True
                                FlgQc2GPS = True
                                FlgPrecGPS = True

                            Case Is = "ECEF", "RTXECEF"
                                If TipoLib(0) <> 3 Then
                                    Exit Select
                                End If
                                ' TroveraiXY is set only by a Method of GpsRTKQuickMark or
                                ' GpsStaticObservation read while a base exists, so Method must
                                ' come before ECEF in the record. In that case the ECEF position
                                ' becomes a baseline measurement on the current base. Otherwise it
                                ' becomes a lat/long point, converted when ECEF closes.
                                If TroveraiXY Then   'esiste la possibilità che ci siano due punti uguali
                                    ' Same layout as an ECEFDeltas measurement. Here the baseline
                                    ' components come from absolute X, Y and Z under TipoLib(1) =
                                    ' 9.
                                    IndGps = IndGps + 1
                                    ReDim Preserve Libretto.LibGPS(IndBase).NomePtoRil(IndGps)
                                    ReDim Preserve Libretto.LibGPS(IndBase).BaselinePtoRil(IndGps)
                                    ReDim Preserve Libretto.LibGPS(IndBase).HAntenna(IndGps)
                                    ReDim Preserve Libretto.LibGPS(IndBase).CodePtoRil(IndGps)
                                    ReDim Preserve Libretto.LibGPS(IndBase).DescrPtoRil(IndGps)
                                    ReDim Preserve Libretto.LibGPS(IndBase).Matrice(IndGps)
                                    ReDim Preserve Libretto.LibGPS(IndBase).Pdop(IndGps)
                                    ReDim Preserve Libretto.LibGPS(IndBase).Gdop(IndGps)
                                    ReDim Preserve Libretto.LibGPS(IndBase).Hprec(IndGps)
                                    ReDim Preserve Libretto.LibGPS(IndBase).Vprec(IndGps)
                                    ReDim Preserve Libretto.LibGPS(IndBase).NSat(IndGps)
                                    ReDim Preserve Libretto.LibGPS(IndBase).Qual(IndGps)
                                    ReDim Preserve Libretto.LibGPS(IndBase).DataRil(IndGps)
                                    ReDim Preserve Libretto.LibGPS(IndBase).OraRil(IndGps)
                                    Libretto.LibGPS(IndBase).NomePtoRil(IndGps) = nomepasso
                                    Libretto.LibGPS(IndBase).HAntenna(IndGps) = AltezzaPF
                                    Libretto.LibGPS(IndBase).CodePtoRil(IndGps) = operbase
                                    Libretto.LibGPS(IndBase).DescrPtoRil(IndGps) = desstazpasso
                                    Libretto.LibGPS(IndBase).DataRil(IndGps) = dataRil1
                                    Libretto.LibGPS(IndBase).OraRil(IndGps) = oraRil1
                                    Libretto.LibGPS(IndBase).Matrice(IndGps) = "0,0,0,0,0,0"
                                    Libretto.LibGPS(IndBase).Pdop(IndGps) = 3
                                    Libretto.LibGPS(IndBase).Gdop(IndGps) = 3
                                    Libretto.LibGPS(IndBase).Qual(IndGps) = qualgps
                                    '
                                    TipoLib(1) = 9
                                    FlgQc1GPS = True
                                    FlgQc2GPS = True
                                    FlgPrecGPS = True
                                Else  'non esiste la possibilità che ci siano due punti uguali
                                    IndLatLong = IndLatLong + 1
                                    ReDim Preserve Libretto.LibLatLong(IndLatLong)
                                    Libretto.LibLatLong(IndLatLong).NomePtoRil = nomepasso
                                    Libretto.LibLatLong(IndLatLong).DescrPtoRil = desstazpasso
                                    Libretto.LibLatLong(IndLatLong).CodePtoRil = operbase
                                    '
                                    Libretto.LibLatLong(IndLatLong).HAnt = AltezzaPF
                                    Libretto.LibLatLong(IndLatLong).Matrice = "0,0,0,0,0,0"
                                    Libretto.LibLatLong(IndLatLong).Qual = qualgps

                                    Libretto.LibLatLong(IndLatLong).DataRil = dataRil1
                                    Libretto.LibLatLong(IndLatLong).OraRil = oraRil1
                                    Libretto.LibLatLong(IndLatLong).PDop = 3
                                    Libretto.LibLatLong(IndLatLong).GDop = 3
                                    '
                                    TipoLib(1) = 8
                                    '
                                    FlgQc1LL = True
                                    ' Quality blocks of this record may now update this lat/long
                                    ' entry.
                                    FlgQc2LL = True
                                    FlgPrecLL = True
                                End If
                                '
                            Case Is = "DeltaX"
                                ' DeltaX, DeltaY and DeltaZ act only inside ECEFDeltas, and they
                                ' are stored as read, already relative to the base.
                                If TipoLib(1) <> 3 Then
                                    Exit Select
                                End If
                                XtipoCod = 14
                                '
                            Case Is = "DeltaY"
                                If TipoLib(1) <> 3 Then
                                    Exit Select
                                End If
                                XtipoCod = 15

                            Case Is = "DeltaZ"
                                If TipoLib(1) <> 3 Then
                                    Exit Select
                                End If
                                XtipoCod = 16

                            Case Is = "Precision"
                                If TipoLib(0) <> 3 Then
                                    Exit Select
                                End If
                                ' Horizontal and Vertical act only inside this block.
                                TipoLib(1) = 4
                                '
                            Case Is = "Horizontal"
                                If TipoLib(1) <> 4 Then
                                    Exit Select
                                End If
                                XtipoCod = 17

                            Case Is = "Vertical"
                                If TipoLib(1) <> 4 Then
                                    Exit Select
                                End If
                                XtipoCod = 18

                            Case Is = "QualityControl1"
                                If TipoLib(0) <> 3 Then
                                    Exit Select
                                End If
                                ' PDOP, GDOP and NumberOfSatellites act only inside this block.
                                TipoLib(1) = 5
                                '
                            Case Is = "PDOP"
                                If TipoLib(1) <> 5 Then
                                    Exit Select
                                End If
                                XtipoCod = 19
                                '
                            Case Is = "GDOP"
                                If TipoLib(1) <> 5 Then
                                    Exit Select
                                End If
                                XtipoCod = 46
                                '
                            Case Is = "NumberOfSatellites"
                                If TipoLib(1) <> 5 Then
                                    Exit Select
                                End If
                                XtipoCod = 47

                            Case Is = "QualityControl2"
                                If TipoLib(0) <> 3 Then
                                    Exit Select
                                End If
                                ' The six VCV elements act only inside this block and are joined
                                ' into one list when it closes.
                                TipoLib(1) = 6
                                '
                            Case Is = "VCVxx"
                                If TipoLib(1) <> 6 Then
                                    Exit Select
                                End If
                                ' xx goes to Param(1), then xy, xz, yy, yz and zz to Param(2)
                                ' through Param(6), the upper triangle row by row.
                                XtipoCod = 20
                                '
                            Case Is = "VCVxy"
                                If TipoLib(1) <> 6 Then
                                    Exit Select
                                End If
                                XtipoCod = 21
                                '
                            Case Is = "VCVxz"
                                If TipoLib(1) <> 6 Then
                                    Exit Select
                                End If
                                XtipoCod = 22
                                '
                            Case Is = "VCVyy"
                                If TipoLib(1) <> 6 Then
                                    Exit Select
                                End If
                                XtipoCod = 23
                                '
                            Case Is = "VCVyz"
                                If TipoLib(1) <> 6 Then
                                    Exit Select
                                End If
                                XtipoCod = 24
                                '
                            Case Is = "VCVzz"
                                If TipoLib(1) <> 6 Then
                                    Exit Select
                                End If
                                XtipoCod = 25
                                '
                            Case Is = "EnteredData"
                                If TipoLib(0) <> 3 Then
                                    Exit Select
                                End If
                                ' Inside this block, Method selects the computation, and PointOne
                                ' through VerticalOffset feed it.
                                TipoLib(1) = 7
                                '
                            Case Is = "PointOne"
                                ' And binds tighter than Or. The test therefore passes inside
                                ' EnteredData during an intersection, or whenever Sotto_TipoLib is
                                ' 2.
                                If Not (TipoLib(1) = 7 And Sotto_TipoLib = 1 Or Sotto_TipoLib = 2) Then
                                    Exit Select
                                End If
                                XtipoCod = 27
                                '
                            Case Is = "PointTwo"
                                If Not (TipoLib(1) = 7 And Sotto_TipoLib = 1 Or Sotto_TipoLib = 2) Then
                                    Exit Select
                                End If
                                XtipoCod = 28
                                '
                            Case Is = "DistanceOne"
                                If Not (TipoLib(1) = 7 And Sotto_TipoLib = 1 Or Sotto_TipoLib = 2) Then
                                    Exit Select
                                End If
                                XtipoCod = 29
                                '
                            Case Is = "DistanceTwo"
                                If Not (TipoLib(1) = 7 And Sotto_TipoLib = 1 Or Sotto_TipoLib = 2) Then
                                    Exit Select
                                End If
                                XtipoCod = 30
                                '
                            Case Is = "VerticalOffset"
                                If Not (TipoLib(1) = 7 And Sotto_TipoLib = 1 Or Sotto_TipoLib = 2) Then
                                    Exit Select
                                End If
                                XtipoCod = 31
                                '
                            Case Is = "X"
                                If TipoLib(1) = 8 Then
                                    XtipoCod = 32
                                End If

                                If TipoLib(1) = 9 Then
                                    XtipoCod = 35
                                End If
                                '
                            Case Is = "Y"
                                If TipoLib(1) = 8 Then
                                    XtipoCod = 33
                                Else
                                    If TipoLib(1) = 9 Then
                                        XtipoCod = 36
                                    End If
                                End If
                                '
                            Case Is = "Z"
                                If TipoLib(1) = 8 Then
                                    XtipoCod = 34
                                Else
                                    If TipoLib(1) = 9 Then
                                        XtipoCod = 37
                                    End If
                                End If
                                '
                            Case Is = "LineRecord"
                                ' Line and arc records are not gated by TipoLib(0). Slot 1 alone
                                ' routes their Name, StartPoint and EndPoint.
                                TipoLib(1) = 12
                                '
                            Case Is = "StartPoint"
                                If TipoLib(1) = 12 Then
                                    XtipoCod = 49
                                End If

                                If TipoLib(1) = 13 Then
                                    XtipoCod = 52
                                End If
                                '
                            Case Is = "EndPoint"
                                If TipoLib(1) = 12 Then
                                    XtipoCod = 50
                                End If

                                If TipoLib(1) = 13 Then
                                    XtipoCod = 53
                                End If
                                '
                            Case Is = "OtherPointOnArc"
                                If TipoLib(1) <> 13 Then
                                    Exit Select
                                End If
                                XtipoCod = 54

                            Case Is = "ArcRecord"
                                TipoLib(1) = 13
                            ' An unlisted element clears any pending code. A listed element whose
                            ' context test fails leaves XtipoCod as it was.
                            Case Else
                                XtipoCod = 0
                                '
                        End Select
                        '
                    Case System.Xml.XmlNodeType.Text
                        '
                        Select Case XtipoCod
                            '
                            Case Is = 1
                                word1 = xmlreader.Value
                                If word1 = "DMSDegrees" OrElse word1 = "DecimalDegrees" OrElse word1 = "Gons" Then
                                End If

                            Case Is = 2
                                word1 = xmlreader.Value
                                If word1 = "DMSDegrees" OrElse word1 = "DecimalDegrees" Then
                                End If

                            Case Is = 3                  ' legge/scrive il nome punto (Id Punto)
                                nomepasso = xmlreader.Value.Trim
                                If nomepasso = "" Then
                                    nomepasso = "NON_TROVATO"
                                End If

                            Case Is = 4                  ' legge/scrive il codice descrizione
                                desstazpasso = xmlreader.Value.Trim
                                If desstazpasso = "" Then
                                    desstazpasso = "nn"
                                End If
                                ' SistemaDescrizione is called with the description before the
                                ' code is derived from it.
                                SistemaDescrizione(desstazpasso)
                                ' The code is the description in upper case, so wall gives WALL.
                                ' This also replaces a #DEL# mark.
                                operbase = desstazpasso.ToUpper()

                            Case Is = 5
                                word1 = xmlreader.Value
                                ' A quick-mark or static method sends the ECEF block to the
                                ' baseline branch only when a base already exists.
                                If word1 = "GpsRTKQuickMark" Then
                                    If IndBase > 0 Then
                                        TroveraiXY = True
                                    End If
                                ElseIf word1 = "GpsStaticObservation" Then
                                    If IndBase > 0 Then
                                        TroveraiXY = True
                                    End If
                                ElseIf word1 = "GpsTiltCompensatedPoint" Then
                                    ConteggioNomiSistUsr = ConteggioNomiSistUsr + 1
                                    ReDim Preserve IndiviPtiTilt(ConteggioNomiSistUsr)
                                    ' Tilt-compensated points are listed by name for
                                    ' ModificaCoordinatePuntiTilt after parsing, so the point name
                                    ' must already have been read.
                                    IndiviPtiTilt(ConteggioNomiSistUsr) = nomepasso
                                End If

                            ' Grid coordinates act only after Grid set TipoLib(1) to 1, so IndXYZ
                            ' is the entry just created.
                            Case Is = 6
                                word1 = xmlreader.Value
                                Libretto.LibXYZ(IndXYZ).NomePtoRil = nomepasso
                                Libretto.LibXYZ(IndXYZ).DescrPtoRil = desstazpasso
                                Libretto.LibXYZ(IndXYZ).CodePtoRil = operbase
                                ' North is stored in y and East in x.
                                Libretto.LibXYZ(IndXYZ).PosPtoRil.y = Val(word1)

                                If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                    PuntiRil(IndPunto).PosLoc.y = Val(word1)
                                End If

                            Case Is = 7
                                word1 = xmlreader.Value
                                Libretto.LibXYZ(IndXYZ).NomePtoRil = nomepasso
                                Libretto.LibXYZ(IndXYZ).DescrPtoRil = desstazpasso
                                Libretto.LibXYZ(IndXYZ).CodePtoRil = operbase
                                Libretto.LibXYZ(IndXYZ).PosPtoRil.x = Val(word1)

                                If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                    PuntiRil(IndPunto).PosLoc.x = Val(word1)
                                End If

                            Case Is = 8
                                word1 = xmlreader.Value
                                Libretto.LibXYZ(IndXYZ).NomePtoRil = nomepasso
                                Libretto.LibXYZ(IndXYZ).DescrPtoRil = desstazpasso
                                Libretto.LibXYZ(IndXYZ).CodePtoRil = operbase
                                Libretto.LibXYZ(IndXYZ).PosPtoRil.z = Val(word1)

                                If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                    PuntiRil(IndPunto).PosLoc.z = Val(word1)
                                End If

                            ' Val always takes a dot as the decimal separator and stops at the
                            ' first character it cannot use. So 45.5 reads as 45.5, 45,5 reads as
                            ' 45, and empty text reads as 0.
                            Case Is = 9
                                Libretto.LibLatLong(IndLatLong).NomePtoRil = nomepasso
                                Libretto.LibLatLong(IndLatLong).DescrPtoRil = desstazpasso
                                Libretto.LibLatLong(IndLatLong).CodePtoRil = operbase
                                LatGradi = Val(xmlreader.Value)
                                ' Degrees are converted to radians: 45 gives 0.785398.
                                Libretto.LibLatLong(IndLatLong).LatPtoRil = LatGradi * Math.PI / 180
                                If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                    PuntiRil(IndPunto).Lat = LatGradi * Math.PI / 180
                                End If

                            Case Is = 10
                                Libretto.LibLatLong(IndLatLong).NomePtoRil = nomepasso
                                Libretto.LibLatLong(IndLatLong).DescrPtoRil = desstazpasso
                                Libretto.LibLatLong(IndLatLong).CodePtoRil = operbase
                                LonGradi = Val(xmlreader.Value)
                                Libretto.LibLatLong(IndLatLong).LongPtoRil = LonGradi * Math.PI / 180
                                If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                    PuntiRil(IndPunto).Lon = LonGradi * Math.PI / 180
                                End If

                            Case Is = 11
                                word1 = xmlreader.Value
                                Libretto.LibLatLong(IndLatLong).NomePtoRil = nomepasso
                                Libretto.LibLatLong(IndLatLong).DescrPtoRil = desstazpasso
                                Libretto.LibLatLong(IndLatLong).CodePtoRil = operbase
                                Libretto.LibLatLong(IndLatLong).HEllPtoRil = Val(word1)
                                If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                    PuntiRil(IndPunto).H_Ell = Val(word1)
                                End If

                            Case Is = 12
                                word1 = xmlreader.Value
                                AltezzaPF = Val(word1)
                                If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                    PuntiRil(IndPunto).H_Ant = Val(word1)
                                End If

                            Case Is = 13
                                word1 = xmlreader.Value
                                ' The PointName of a ReferenceRecord goes to TrovaBaseTrimble
                                ' together with the current counters, antenna height and job date
                                ' and time.
                                TrovaBaseTrimble(IndBase, IndGps, word1, IndLatLong, oggorig, AltezzaPF, Altezzarif, OraRif)

                            ' The deltas fill the measurement that ECEFDeltas just added on the
                            ' current base.
                            Case Is = 14
                                word1 = xmlreader.Value
                                Libretto.LibGPS(IndBase).BaselinePtoRil(IndGps).x = Val(word1)

                            Case Is = 15
                                word1 = xmlreader.Value
                                Libretto.LibGPS(IndBase).BaselinePtoRil(IndGps).y = Val(word1)

                            Case Is = 16
                                word1 = xmlreader.Value
                                Libretto.LibGPS(IndBase).BaselinePtoRil(IndGps).z = Val(word1)

                            Case Is = 17
                                word1 = xmlreader.Value
                                ' The flags are raised only by a WGS84, ECEF or ECEFDeltas block
                                ' in this point record. Quality values therefore reach only the
                                ' kind of entry this record created, never an entry left from an
                                ' earlier record.
                                If FlgPrecGPS Then
                                    Libretto.LibGPS(IndBase).Hprec(IndGps) = Val(word1)
                                End If
                                If FlgPrecLL Then
                                    ' FlgPrecLL writes to LibLatLong(IndLatLong), the entry its
                                    ' WGS84 or ECEF block created.
                                    Libretto.LibLatLong(IndLatLong).HPrec = Val(word1)
                                End If
                                If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                    PuntiRil(IndPunto).H_Prec = Val(word1)
                                End If

                            Case Is = 18
                                word1 = xmlreader.Value
                                If FlgPrecGPS Then
                                    Libretto.LibGPS(IndBase).Vprec(IndGps) = Val(word1)
                                End If
                                If FlgPrecLL Then
                                    Libretto.LibLatLong(IndLatLong).VPrec = Val(word1)
                                End If
                                If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                    PuntiRil(IndPunto).V_Prec = Val(word1)
                                End If

                            ' PDOP replaces the default of 3 only while the flag is still raised.
                            ' A second QualityControl1 block in the same record therefore changes
                            ' only PuntiRil.
                            Case Is = 19
                                word1 = xmlreader.Value
                                If FlgQc1GPS Then
                                    Libretto.LibGPS(IndBase).Pdop(IndGps) = Val(word1)
                                End If
                                If FlgQc1LL Then
                                    Libretto.LibLatLong(IndLatLong).PDop = Val(word1)
                                End If
                                If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                    PuntiRil(IndPunto).Pdop = Val(word1)
                                End If

                            Case Is = 46
                                word1 = xmlreader.Value
                                If FlgQc1GPS Then
                                    Libretto.LibGPS(IndBase).Gdop(IndGps) = Val(word1)
                                End If
                                If FlgQc1LL Then
                                    Libretto.LibLatLong(IndLatLong).GDop = Val(word1)
                                End If
                                If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                    PuntiRil(IndPunto).Gdop = Val(word1)
                                End If

                            ' Each VCV element lands in its Param slot. The list string is built
                            ' only when QualityControl2 closes.
                            Case Is = 20
                                word1 = xmlreader.Value
                                Param(1) = Val(word1)

                            Case Is = 21
                                word1 = xmlreader.Value
                                Param(2) = Val(word1)

                            Case Is = 22
                                word1 = xmlreader.Value
                                Param(3) = Val(word1)

                            Case Is = 23
                                word1 = xmlreader.Value
                                Param(4) = Val(word1)

                            Case Is = 24
                                word1 = xmlreader.Value
                                Param(5) = Val(word1)

                            Case Is = 25
                                word1 = xmlreader.Value
                                Param(6) = Val(word1)

                            Case Is = 26
                                word1 = xmlreader.Value
                                ' Creates two alignments sharing the intersection point, plus a
                                ' levelling entry. PointOne, PointTwo and the distances then fill
                                ' them while Sotto_TipoLib is 1. The first alignment's AngCorr of
                                ' 50 holds only until PointTwo recomputes it.
                                If word1 = "DistanceDistanceIntersection" Then
                                    ' Continues after the last alignment present rather than from
                                    ' the local counter, so alignments already stored are not
                                    ' overwritten.
                                    IndAllin = Libretto.LibAllin.GetUpperBound(0)

                                    IndAllin = IndAllin + 1
                                    ReDim Preserve Libretto.LibAllin(IndAllin)
                                    Libretto.LibAllin(IndAllin).DescrAllin = "*S* Intersezione"
                                    Libretto.LibAllin(IndAllin).PtoStart = "NON_TROVATO"
                                    Libretto.LibAllin(IndAllin).PtoEnd = "NON_TROVATO"
                                    Libretto.LibAllin(IndAllin).AngCorr = 50.0#

                                    IndPtoAllin = 1
                                    ReDim Preserve Libretto.LibAllin(IndAllin).NomePtoRil(IndPtoAllin)
                                    ReDim Preserve Libretto.LibAllin(IndAllin).Distanza(IndPtoAllin)
                                    ReDim Preserve Libretto.LibAllin(IndAllin).Squadro(IndPtoAllin)
                                    ReDim Preserve Libretto.LibAllin(IndAllin).DescrPtoRil(IndPtoAllin)
                                    ReDim Preserve Libretto.LibAllin(IndAllin).CodePtoRil(IndPtoAllin)
                                    Libretto.LibAllin(IndAllin).NomePtoRil(IndPtoAllin) = nomepasso
                                    Libretto.LibAllin(IndAllin).DescrPtoRil(IndPtoAllin) = desstazpasso
                                    Libretto.LibAllin(IndAllin).CodePtoRil(IndPtoAllin) = operbase
                                    ' The second alignment runs from PointTwo, set later as its
                                    ' start, to the intersected point itself. For point P from A
                                    ' and B this gives A to B with DistanceOne, and B to P with
                                    ' DistanceTwo, both listing P.
                                    IndAllin = IndAllin + 1
                                    ReDim Preserve Libretto.LibAllin(IndAllin)
                                    Libretto.LibAllin(IndAllin).AngCorr = 0
                                    Libretto.LibAllin(IndAllin).DescrAllin = "*S* Intersezione"
                                    Libretto.LibAllin(IndAllin).PtoStart = "NON_TROVATO"
                                    Libretto.LibAllin(IndAllin).PtoEnd = nomepasso
                                    IndPtoAllin = 1
                                    ReDim Preserve Libretto.LibAllin(IndAllin).NomePtoRil(IndPtoAllin)
                                    ReDim Preserve Libretto.LibAllin(IndAllin).Distanza(IndPtoAllin)
                                    ReDim Preserve Libretto.LibAllin(IndAllin).Squadro(IndPtoAllin)
                                    ReDim Preserve Libretto.LibAllin(IndAllin).DescrPtoRil(IndPtoAllin)
                                    ReDim Preserve Libretto.LibAllin(IndAllin).CodePtoRil(IndPtoAllin)
                                    Libretto.LibAllin(IndAllin).NomePtoRil(IndPtoAllin) = nomepasso
                                    Libretto.LibAllin(IndAllin).DescrPtoRil(IndPtoAllin) = desstazpasso
                                    Libretto.LibAllin(IndAllin).CodePtoRil(IndPtoAllin) = operbase
                                    '
                                    IndLivell = IndLivell + 1
                                    ' A levelling entry for the same point. PointOne becomes its
                                    ' station and VerticalOffset its reading.
                                    ReDim Preserve Libretto.LibLivell(IndLivell)
                                    Libretto.LibLivell(IndLivell).NomePtoOss = nomepasso
                                    Sotto_TipoLib = 1
                                ElseIf word1 = "FromABaseline" Then
                                    ' With FromABaseline nothing is created until DistanceOne, by
                                    ' which time both baseline names are known.
                                    Sotto_TipoLib = 2
                                End If

                            Case Is = 27
                                word1 = xmlreader.Value
                                If Sotto_TipoLib = 1 Then
                                    ' IndAllin - 1 is the first alignment of the pair created by
                                    ' DistanceDistanceIntersection; IndAllin is the second.
                                    Libretto.LibAllin(IndAllin - 1).PtoStart = word1
                                    ' PointOne is also the levelling station, with a zero
                                    ' instrument height.
                                    Libretto.LibLivell(IndLivell).NomePtoStaz = word1

                                    Libretto.LibLivell(IndLivell).HLivello = 0

                                ElseIf Sotto_TipoLib = 2 Then
                                    AngoloAllin1 = word1
                                End If
                                '
                            Case Is = 28
                                word1 = xmlreader.Value

                                If Sotto_TipoLib = 1 Then
                                    Libretto.LibAllin(IndAllin - 1).PtoEnd = word1
                                    ' PointTwo is both the end of the first alignment and the
                                    ' start of the second.
                                    Libretto.LibAllin(IndAllin).PtoStart = word1

                                    ' Orientation is computed only once both ends of the first
                                    ' alignment are known.
                                    Libretto.LibAllin(IndAllin - 1).AngCorr = AngoloOrientamentoAllinTrimble(IndAllin - 1, IndXYZ)

                                ElseIf Sotto_TipoLib = 2 Then
                                    AngoloAllin2 = word1
                                End If

                            Case Is = 29
                                word1 = xmlreader.Value

                                If Sotto_TipoLib = 1 Then
                                    ' DistanceOne is the first alignment's distance and
                                    ' DistanceTwo the second's, both with a zero offset.
                                    Libretto.LibAllin(IndAllin - 1).Distanza(1) = Val(word1)
                                    Libretto.LibAllin(IndAllin - 1).Squadro(1) = 0

                                ElseIf Sotto_TipoLib = 2 Then
                                    ' TrovaIndiceAllineamento receives the two baseline names and
                                    ' IndAllin. The point below is appended to LibAllin(IndAllin)
                                    ' as it stands after the call.
                                    TrovaIndiceAllineamento(AngoloAllin1, AngoloAllin2, IndAllin)
                                    ' The point goes one slot past the alignment's current last
                                    ' point, so earlier points are kept.
                                    IndPtoAllin = Libretto.LibAllin(IndAllin).NomePtoRil.GetUpperBound(0)
                                    IndPtoAllin = IndPtoAllin + 1
                                    ReDim Preserve Libretto.LibAllin(IndAllin).NomePtoRil(IndPtoAllin)
                                    ReDim Preserve Libretto.LibAllin(IndAllin).Distanza(IndPtoAllin)
                                    ReDim Preserve Libretto.LibAllin(IndAllin).Squadro(IndPtoAllin)
                                    ReDim Preserve Libretto.LibAllin(IndAllin).DescrPtoRil(IndPtoAllin)
                                    ReDim Preserve Libretto.LibAllin(IndAllin).CodePtoRil(IndPtoAllin)
                                    Libretto.LibAllin(IndAllin).NomePtoRil(IndPtoAllin) = nomepasso
                                    Libretto.LibAllin(IndAllin).DescrPtoRil(IndPtoAllin) = desstazpasso
                                    Libretto.LibAllin(IndAllin).CodePtoRil(IndPtoAllin) = operbase
                                    ' For a point measured from a baseline, the stored distance is
                                    ' the offset read plus LunghezzaAllin of the two baseline
                                    ' points.
                                    Libretto.LibAllin(IndAllin).Distanza(IndPtoAllin) = Val(word1) + LunghezzaAllin(AngoloAllin1, AngoloAllin2)
                                    Libretto.LibAllin(IndAllin).Squadro(IndPtoAllin) = 0

                                End If

                            Case Is = 30
                                word1 = xmlreader.Value

                                If Sotto_TipoLib = 1 Then
                                    Libretto.LibAllin(IndAllin).Distanza(1) = Val(word1)
                                    Libretto.LibAllin(IndAllin).Squadro(1) = 0
                                End If

                            Case Is = 31
                                word1 = xmlreader.Value

                                If Sotto_TipoLib = 1 Then
                                    ' During an intersection, the offset becomes the reading of
                                    ' the levelling entry created with it.
                                    Libretto.LibLivell(IndLivell).Lettura = Val(word1)
                                ElseIf Sotto_TipoLib = 2 AndAlso Val(word1) <> 0 Then
                                    ' For FromABaseline a levelling entry is added only for a
                                    ' nonzero offset, so an offset of 0 adds nothing.
                                    IndLivell = IndLivell + 1
                                    ReDim Preserve Libretto.LibLivell(IndLivell)
                                    Libretto.LibLivell(IndLivell).NomePtoOss = nomepasso
                                    Libretto.LibLivell(IndLivell).Lettura = Val(word1)
                                End If

                            Case Is = 32
                                word1 = xmlreader.Value
                                ' Lat/long branch: the raw ECEF X is kept for the conversion done
                                ' when the block closes.
                                OggBasePRil.x = Val(word1)

                            Case Is = 33
                                word1 = xmlreader.Value
                                OggBasePRil.y = Val(word1)

                            Case Is = 34
                                word1 = xmlreader.Value
                                OggBasePRil.z = Val(word1)

                            Case Is = 35
                                word1 = xmlreader.Value
                                ' The baseline component is the absolute ECEF value minus the
                                ' base's geocentric coordinate. For example, X 4500100.0 with base
                                ' X 4500000.0 gives 100.0.
                                Libretto.LibGPS(IndBase).BaselinePtoRil(IndGps).x = Val(word1) - Libretto.LibGPS(IndBase).Geocentriche.x

                            Case Is = 36
                                word1 = xmlreader.Value
                                Libretto.LibGPS(IndBase).BaselinePtoRil(IndGps).y = Val(word1) - Libretto.LibGPS(IndBase).Geocentriche.y

                            Case Is = 37
                                word1 = xmlreader.Value
                                Libretto.LibGPS(IndBase).BaselinePtoRil(IndGps).z = Val(word1) - Libretto.LibGPS(IndBase).Geocentriche.z

                            Case Is = 38
                                word1 = xmlreader.Value
                                ' Both TM and UTM projections enable the transformation block
                                ' after parsing; any other type leaves codsist at 0.
                                If word1 = "TransverseMercator" Then
                                    codsist = 1
                                ElseIf word1 = "UniversalTransverseMercator" Then
                                    codsist = 1
                                End If

                            Case Is = 39
                                word1 = xmlreader.Value
                                xtm = Val(word1)
                                xtm = xtm * Math.PI / 180

                            Case Is = 40
                                word1 = xmlreader.Value
                                ytm = Val(word1)
                                ytm = ytm * Math.PI / 180

                            Case Is = 41
                                word1 = xmlreader.Value
                                ' scaltm holds the project location height and becomes the origin
                                ' point's ellipsoidal height below.
                                scaltm = Val(word1)

                            Case Is = 42
                                word1 = xmlreader.Value
                                ' The ground scale factor defaults to 1, which makes the
                                ' translation below zero.
                                fattscalaUTM = Val(word1)

                            Case Is = 43
                                word1 = xmlreader.Value
                                ' A plain GeoidModel leaves the mode unchanged; only GeoidName can
                                ' then set it.
                                If word1 = "InclinedPlane" Then
                                    ' Both inclined-plane types give mode 1, which also passes the
                                    ' mean undulation on.
                                    ModOnduGPS = 1
                                ElseIf word1 = "NoAdjustment" Then
                                    ModOnduGPS = 0
                                ElseIf word1 = "GeoidModelAndInclinedPlane" Then
                                    ModOnduGPS = 1
                                ElseIf word1 = "GeoidModel" Then
                                End If

                            Case Is = 44
                                word1 = xmlreader.Value
                                ' The sign is reversed: a constant adjustment of 47.3 is stored as
                                ' -47.3.
                                ondulGPSMedio = Val(word1) * (-1)

                            Case Is = 45
                                word1 = xmlreader.Value
                                ' Any other system name leaves UnitaAzimGPS as it was, which is 0
                                ' unless an earlier SystemName set it.
                                If word1 = "" Then
                                    ' An empty SystemName resets the value to 0.
                                    UnitaAzimGPS = 0
                                ElseIf word1 = "World wide/UTM" OrElse word1 = "UTM" Then
                                    UnitaAzimGPS = 2
                                ElseIf word1 = "Italy/Rome 1940" Then
                                    UnitaAzimGPS = 3
                                End If

                            Case Is = 47
                                word1 = xmlreader.Value
                                If FlgQc1GPS Then
                                    ' CShort throws into the Catch for counts above 32767.
                                    Libretto.LibGPS(IndBase).NSat(IndGps) = CShort(Val(word1))
                                End If
                                If FlgQc1LL Then
                                    ' CShort rounds the Val result to the nearest even integer on
                                    ' a tie, so 11.5 becomes 12.
                                    Libretto.LibLatLong(IndLatLong).NSat = CShort(Val(word1))
                                End If
                                If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                    PuntiRil(IndPunto).NSat = CShort(Val(word1))
                                End If

                            Case Is = 48
                                word1 = xmlreader.Value
                                ' Each line Name opens a CAD entity of type 1 with two vertex
                                ' names; StartPoint and EndPoint fill slots 1 and 2.
                                icadp = icadp + 1
                                ' Each line takes the next EntCAD slot and slot 0 stays unused, so
                                ' icadp > 0 later means at least one entity exists.
                                ReDim Preserve EntCAD(icadp)
                                IndCad = icadp
                                EntCAD(IndCad).Tipo = 1
                                EntCAD(IndCad).idEnt = word1
                                EntCAD(IndCad).Numv = 2
                                ' ReDim without Preserve gives indices 0 to 2, and slot 0 stays
                                ' empty.
                                ReDim EntCAD(IndCad).ListPoint(2)
                                EntCAD(IndCad).Stri = ""
                                EntCAD(IndCad).Layer = ""

                            Case Is = 49
                                word1 = xmlreader.Value
                                ' Vertex names are stored, not coordinates.
                                EntCAD(IndCad).ListPoint(1) = word1

                            Case Is = 50
                                word1 = xmlreader.Value
                                EntCAD(IndCad).ListPoint(2) = word1

                            Case Is = 51
                                word1 = xmlreader.Value
                                ' An arc holds three vertex names: start in slot 1, the other
                                ' point on the arc in slot 2, and end in slot 3.
                                icadp = icadp + 1
                                ReDim Preserve EntCAD(icadp)
                                IndCad = icadp
                                ' Type 4 marks an arc, where lines use type 1.
                                EntCAD(IndCad).Tipo = 4
                                EntCAD(IndCad).idEnt = word1
                                EntCAD(IndCad).Numv = 3
                                ReDim EntCAD(IndCad).ListPoint(3)
                                EntCAD(IndCad).Stri = ""
                                EntCAD(IndCad).Layer = ""

                            Case Is = 52
                                word1 = xmlreader.Value
                                EntCAD(IndCad).ListPoint(1) = word1

                            Case Is = 53
                                word1 = xmlreader.Value
                                EntCAD(IndCad).ListPoint(3) = word1

                            Case Is = 54
                                word1 = xmlreader.Value
                                EntCAD(IndCad).ListPoint(2) = word1

                            Case Is = 55
                                word1 = xmlreader.Value
                                ' Each StationName opens a new station and restarts its
                                ' observation count. HStaz stays 0 until TheodoliteHeight is read.
                                IndStaz = IndStaz + 1
                                IndPtoStaz = 0
                                ReDim Preserve Libretto.LibStaz(IndStaz)
                                ' The station's name array restarts at slot 0, so its first Circle
                                ' writes slot 1.
                                ReDim Preserve Libretto.LibStaz(IndStaz).NomePtoRil(IndPtoStaz)
                                Libretto.LibStaz(IndStaz).NomeStaz = word1
                                Libretto.LibStaz(IndStaz).HStaz = 0
                                Libretto.LibStaz(IndStaz).DescrStaz = "Stazione"

                            Case Is = 56
                                word1 = xmlreader.Value
                                ' Sets the instrument height of the station most recently opened.
                                Libretto.LibStaz(IndStaz).HStaz = Val(word1)

                            Case Is = 57
                                word1 = xmlreader.Value
                                ' Degrees are converted to gons: 90 gives 100, 359.5 gives
                                ' 399.444.
                                Libretto.LibStaz(IndStaz).AzimPtoRil(IndPtoStaz) = Val(word1) * 200 / 180

                            Case Is = 58
                                word1 = xmlreader.Value
                                ' A zenith of 90 degrees becomes 100 gons.
                                Libretto.LibStaz(IndStaz).ZenPtoRil(IndPtoStaz) = Val(word1) * 200 / 180

                            Case Is = 59
                                word1 = xmlreader.Value
                                AltezzaTarget = Val(word1)

                            Case Is = 60
                                word1 = xmlreader.Value
                                ' The prism constant from the last TargetRecord is added: 125.000
                                ' with PrismConstant 0.030 gives 125.030. It stays in force until
                                ' another TargetRecord sets it.
                                Libretto.LibStaz(IndStaz).DistPtoRil(IndPtoStaz) = Val(word1) + descrofftarg

                            Case Is = 61
                                word1 = xmlreader.Value

                                ' Quality class per survey method; an unrecognised method gives 0.
                                ' Entries created later in this record, and PuntiRil, receive it.
                                Select Case word1
                                    Case Is = "NetworkFix", "Fix", "NetworkRTK", "xFillFix", "RTKxFill"
                                        qualgps = 4
                                    Case Is = "Autonomous"
                                        qualgps = 1
                                    Case Is = "NetworkFloat", "Float", "xFillFloat"
                                        qualgps = 5
                                    Case Is = "KeyedIn"
                                        qualgps = 6
                                    Case Is = "RTX", "RTK"
                                        qualgps = 4
                                    Case Else
                                        qualgps = 0
                                End Select

                                If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                    PuntiRil(IndPunto).Qual = qualgps
                                End If

                            Case Is = 62
                                word1 = xmlreader.Value

                                ' Points from an inertial or magnetic tilt device join the same
                                ' list, whichever of the two ways reports them.
                                If word1 = "InertialTiltComp" OrElse word1 = "MagneticTiltComp" Then
                                    ConteggioNomiSistUsr = ConteggioNomiSistUsr + 1
                                    ReDim Preserve IndiviPtiTilt(ConteggioNomiSistUsr)
                                    IndiviPtiTilt(ConteggioNomiSistUsr) = nomepasso
                                End If

                            Case Is = 63
                                word1 = xmlreader.Value

                                ' Case-insensitive substring match. EGM2008 is tested before
                                ' EGM96, and both Italian spellings map to the same mode. A name
                                ' matching none leaves the mode set by the
                                ' VerticalAdjustmentRecord Type, so whichever of the two is read
                                ' last decides.
                                If word1.ToLower.IndexOf("egm2008") >= 0 Then
                                    ModOnduGPS = 4
                                ElseIf word1.ToLower.IndexOf("egm96") >= 0 Then
                                    ModOnduGPS = 3
                                ElseIf word1.ToLower.IndexOf("italgeo 90") >= 0 Then
                                    ModOnduGPS = 6
                                ElseIf word1.ToLower.IndexOf("italy90") >= 0 Then
                                    ModOnduGPS = 6
                                End If
                                '
                            Case Is = 64
                                word1 = xmlreader.Value
                                PuntiCooordVrsProg.x = Val(word1)

                            Case Is = 65
                                word1 = xmlreader.Value
                                PuntiCooordVrsProg.y = Val(word1)
                                '
                            Case Is = 66
                                word1 = xmlreader.Value
                                ' Only the exact lowercase text true marks deletion.
                                If word1 = "true" Then
                                    ' Marks the record as deleted through its code. Only entries
                                    ' created after this element carry "#DEL#", and the mark
                                    ' persists until a Code is read.
                                    operbase = "#DEL#"
                                End If
                                '
                        End Select
                        '
                        If depth >= 3 Then
                            ' These tests use the element stack instead of TipoLib, so they also
                            ' work where no start-tag context was set. Depth 3 or more makes
                            ' nodes(depth - 1) a real element; a Name at depth 4, for example, is
                            ' checked against nodes(3).
                            Select Case nodes(depth)

                                Case Is = "Name"                  ' legge/scrive il nome punto (Id Punto)
                                    If (nodes(depth - 1) = "PointRecord") Or (nodes(depth - 1) = "Point") Then
                                        XtipoCod = 3
                                    End If
                                    '
                                Case Is = "GridPointName"         ' Trovo il nome x gli inquadramenti
                                    If nodes(depth - 1) = "CalibrationPointRecord" Then
                                        word1 = xmlreader.Value
                                        ' Each calibration GridPointName adds a framing entry,
                                        ' which stays nameless until WGS84PointName.
                                        IndInquadr = IndInquadr + 1
                                        ReDim Preserve Libretto.Inquadramenti(IndInquadr)
                                        Libretto.Inquadramenti(IndInquadr).NomePto = ""
                                        ' The grid point lookup is case-insensitive and takes the
                                        ' first match. With no match PosPto keeps its default, so
                                        ' the grid point must appear earlier in the file.
                                        For i1 = 1 To Libretto.LibXYZ.GetUpperBound(0)
                                            ' The comparison ignores case, so grid name ab12
                                            ' matches stored AB12. With no grid points the loop
                                            ' runs zero times.
                                            If Libretto.LibXYZ(i1).NomePtoRil.ToUpper = word1.ToUpper Then
                                                Libretto.Inquadramenti(IndInquadr).PosPto = Libretto.LibXYZ(i1).PosPtoRil
                                                Exit For
                                            End If
                                        Next i1
                                    End If
                                    '
                                Case Is = "WGS84PointName"        ' Trovo il nome x gli inquadramenti
                                    If nodes(depth - 1) = "CalibrationPointRecord" Then
                                        word1 = xmlreader.Value
                                        ' Names the framing entry created by the last
                                        ' GridPointName.
                                        Libretto.Inquadramenti(IndInquadr).NomePto = word1
                                    End If
                                    '
                                Case Is = "RecordID"              ' Trovo l'ID della risorsa
                                    ' RecordID must precede FileName in a MediaFileRecord, because
                                    ' FileName is linked using the last RecordID read.
                                    If nodes(depth - 1) = "MediaFileRecord" Then
                                        NomeRisorsa = xmlreader.Value
                                    End If
                                    '
                                Case Is = "FileName"              ' Trovo il nome del file
                                    If nodes(depth - 1) = "MediaFileRecord" Then
                                        word1 = xmlreader.Value
                                        ' The file name is linked using PuntiRil and the latest
                                        ' RecordID.
                                        AssociaRisorsaConID(PuntiRil, NomeRisorsa, word1)
                                    End If
                                    '
                                Case Is = "PrismConstant"
                                    If nodes(depth - 1) = "TargetRecord" Then
                                        word1 = xmlreader.Value
                                        ' Read by parent element, so it applies whatever TipoLib
                                        ' holds, and it stays in force for later distances.
                                        descrofftarg = Val(word1)
                                    End If
                                    '
                                Case Is = "Description1"
                                    If (nodes(depth - 1) = "PointRecord" Or nodes(depth - 1) = "Point") Then
                                        word1 = xmlreader.Value
                                        ' Description1 replaces the description but not operbase,
                                        ' and SistemaDescrizione is not called on it.
                                        desstazpasso = word1
                                    End If
                                    '
                                Case Is = "Description2"
                                    If (nodes(depth - 1) = "PointRecord" Or nodes(depth - 1) = "Point") Then
                                        word1 = xmlreader.Value
                                        ' Description2 is appended with an underscore: "WALL" and
                                        ' "NORTH" give "WALL_NORTH". operbase keeps the code set
                                        ' earlier.
                                        desstazpasso = desstazpasso + "_" + word1
                                    End If

                                Case Is = "CentralLatitude"
                                    If (nodes(depth - 1) = "Projection" Or nodes(depth - 1) = "CoordinateSystem") Then
                                        word1 = xmlreader.Value
                                        ' Read inside Projection or CoordinateSystem and stored in
                                        ' radians.
                                        xgridorig = Val(word1)
                                        xgridorig = xgridorig * Math.PI / 180
                                    End If

                                Case Is = "CentralLongitude"
                                    If (nodes(depth - 1) = "Projection" Or nodes(depth - 1) = "CoordinateSystem") Then
                                        word1 = xmlreader.Value
                                        ygridorig = Val(word1)
                                        ygridorig = ygridorig * Math.PI / 180
                                    End If

                                Case Is = "FalseNorthing"
                                    If (nodes(depth - 1) = "Projection" Or nodes(depth - 1) = "CoordinateSystem") Then
                                        word1 = xmlreader.Value
                                        Val(word1)
                                    End If

                                Case Is = "FalseEasting"
                                    If (nodes(depth - 1) = "Projection" Or nodes(depth - 1) = "CoordinateSystem") Then
                                        word1 = xmlreader.Value
                                        Val(word1)
                                    End If
                            End Select
                        End If

                    ' Every end tag pops the element stack below, including tags not listed here.
                    Case System.Xml.XmlNodeType.EndElement
                        Select Case xmlreader.Name

                            Case Is = "JOBFile"
                                XtipoCod = 0

                            Case Is = "FieldBook"
                                TipoLib(0) = 0
                                XtipoCod = 0

                            Case Is = "UnitsRecord"
                                TipoLib(0) = 0
                                XtipoCod = 0

                            Case Is = "AngleUnits"
                                TipoLib(0) = 0
                                XtipoCod = 0

                            Case Is = "Features"
                                ' Leaving Features returns TipoLib(1) to 0, so a later Name sets
                                ' the point name again.
                                TipoLib(1) = 0

                            ' Closing a point record clears the context and every per-record flag
                            ' so the next record starts fresh. TroveraiXY is cleared only here and
                            ' at start-up.
                            Case Is = "PointRecord"
                                TipoLib(0) = 0
                                TipoLib(1) = 0
                                XtipoCod = 0
                                FlgPrecGPS = False
                                FlgPrecLL = False
                                FlgQc1GPS = False
                                FlgQc2GPS = False
                                FlgQc1LL = False
                                FlgQc2LL = False
                                TroveraiXY = False

                            Case Is = "Point"
                                TipoLib(0) = 0
                                TipoLib(1) = 0
                                XtipoCod = 0

                            Case Is = "LatitudeLongitudeUnits"
                                TipoLib(0) = 0
                                XtipoCod = 0

                            Case Is = "Grid", "ComputedGrid"
                                ' After Grid closes, North, East and Elevation are ignored until
                                ' the next Grid.
                                TipoLib(1) = 0
                                XtipoCod = 0

                            Case Is = "North", "East", "Elevation"
                                XtipoCod = 0

                            Case Is = "WGS84"
                                ' Only the block code is cleared. The LL flags stay raised, so
                                ' later quality blocks in this record still update the lat/long
                                ' entry.
                                TipoLib(1) = 0
                                XtipoCod = 0

                            Case Is = "Latitude", "Longitude", "Height"
                                XtipoCod = 0

                            Case Is = "Name", "Code", "Method"
                                XtipoCod = 0

                            Case Is = "Deleted"
                                XtipoCod = 0

                            ' Leaving DeviceAxisOrientation stops Type being read as a tilt
                            ' device.
                            Case Is = "DeviceAxisOrientation"
                                TipoLib(1) = 0

                            Case Is = "AntennaRecord"
                                TipoLib(0) = 0
                                XtipoCod = 0

                            Case Is = "StationRecord"
                                TipoLib(0) = 0
                                XtipoCod = 0

                            Case Is = "TargetRecord"
                                TipoLib(0) = 0
                                XtipoCod = 0

                            Case Is = "ReferenceRecord"
                                TipoLib(0) = 0
                                XtipoCod = 0

                            Case Is = "Circle"
                                ' IndPtoStaz is kept, so the next Circle appends to the same
                                ' station.
                                TipoLib(1) = 0

                            Case Is = "ECEFDeltas"
                                TipoLib(1) = 0
                                XtipoCod = 0

                            ' Clearing the precision flags here means only the first Precision
                            ' block of a record is stored.
                            Case Is = "Precision"
                                TipoLib(1) = 0
                                FlgPrecGPS = False
                                FlgPrecLL = False

                            Case Is = "QualityControl1"
                                ' Only the first QualityControl1 block of a record reaches
                                ' Libretto.
                                TipoLib(1) = 0
                                FlgQc1GPS = False
                                FlgQc1LL = False

                            Case Is = "QualityControl2"
                                ' Both lists are built from the same Param values. A record
                                ' holding both a GPS and a lat/long entry gives them identical
                                ' matrices.
                                If FlgQc2GPS Then
                                    ' The six VCV values gathered in Param(1..6) are joined into a
                                    ' comma-separated list. ToString follows the current culture,
                                    ' so decimal commas become dots to keep the comma as the only
                                    ' field separator: 0,0004 becomes 0.0004, giving e.g.
                                    ' "0.0004,0,0,0.0002,0,0.0003".
                                    Libretto.LibGPS(IndBase).Matrice(IndGps) = Param(1).ToString.Trim.Replace(",", ".") + "," + Param(2).ToString.Trim.Replace(",", ".") + "," + Param(3).ToString.Trim.Replace(",", ".") + "," + Param(4).ToString.Trim.Replace(",", ".") + "," + Param(5).ToString.Trim.Replace(",", ".") + "," + Param(6).ToString.Trim.Replace(",", ".")
                                    ' The list is passed to VerificaMatrice right after it is
                                    ' stored.
                                    VerificaMatrice(Libretto.LibGPS(IndBase).Matrice(IndGps))
                                End If
                                If FlgQc2LL Then
                                    Libretto.LibLatLong(IndLatLong).Matrice = Param(1).ToString.Trim.Replace(",", ".") + "," + Param(2).ToString.Trim.Replace(",", ".") + "," + Param(3).ToString.Trim.Replace(",", ".") + "," + Param(4).ToString.Trim.Replace(",", ".") + "," + Param(5).ToString.Trim.Replace(",", ".") + "," + Param(6).ToString.Trim.Replace(",", ".")
                                    VerificaMatrice(Libretto.LibLatLong(IndLatLong).Matrice)
                                End If
                                TipoLib(1) = 0
                                FlgQc2GPS = False
                                FlgQc2LL = False
                                '
                            Case Is = "PDOP", "GDOP", "NumberOfSatellites"
                                XtipoCod = 0

                            Case Is = "VCVxx", "VCVxy", "VCVxz", "VCVyy", "VCVyz", "VCVzz"
                                XtipoCod = 0

                            ' Closing EnteredData clears the record kind too. Point-record
                            ' elements after it in the same PointRecord match no gate until the
                            ' next record.
                            Case Is = "EnteredData"
                                TipoLib(0) = 0
                                TipoLib(1) = 0
                                XtipoCod = 0
                                Sotto_TipoLib = 0

                            Case Is = "ECEF", "RTXECEF"
                                ' Only the lat/long branch (TipoLib(1) = 8) collected X, Y and Z
                                ' into OggBasePRil, and all three must be read before converting,
                                ' so the conversion waits for the closing tag. The result
                                ' overwrites the lat/long entry and is copied into the point
                                ' record when one exists.
                                If TipoLib(1) = 8 Then
                                    ' The conversion writes latitude, longitude and ellipsoidal
                                    ' height straight into the lat/long entry created when the
                                    ' block opened.
                                    oggorig.GeocentricheToGeografiche(OggBasePRil.x, OggBasePRil.y, OggBasePRil.z, 3, Libretto.LibLatLong(IndLatLong).LatPtoRil, Libretto.LibLatLong(IndLatLong).LongPtoRil, Libretto.LibLatLong(IndLatLong).HEllPtoRil)
                                    '
                                    TipoLib(1) = 0
                                    XtipoCod = 0
                                    If TipoLib(0) = 3 AndAlso IndPunto > 0 Then
                                        PuntiRil(IndPunto).Lat = Libretto.LibLatLong(IndLatLong).LatPtoRil
                                        PuntiRil(IndPunto).Lon = Libretto.LibLatLong(IndLatLong).LongPtoRil
                                        PuntiRil(IndPunto).H_Ell = Libretto.LibLatLong(IndLatLong).HEllPtoRil
                                    End If
                                End If

                            Case Is = "ProjectionRecord"
                                TipoLib(0) = 0
                                TipoLib(1) = 0

                            Case Is = "LocalSite"
                                TipoLib(1) = 0

                            ' Closing these leaf elements drops the pending code, so following
                            ' text is ignored.
                            Case Is = "ProjectLocationLatitude", "ProjectLocationLongitude", "ProjectLocationHeight", "GroundScaleFactor", "ConstantAdjustment", "SystemName", "SurveyMethod"
                                XtipoCod = 0

                            Case Is = "LineRecord"
                                ' Leaving a line record stops StartPoint and EndPoint writing to
                                ' the entity.
                                TipoLib(1) = 0

                            Case Is = "StartStation", "EndPoint"
                                XtipoCod = 0

                        End Select
                        ' Pops the element pushed by its non-empty start tag.
                        nodes(depth) = ""
                        depth = depth - 1
                        '
                    Case System.Xml.XmlNodeType.Whitespace
                        ' Whitespace nodes come between elements and also as the content of a
                        ' whitespace-only element. Any pending XtipoCod is dropped here so it
                        ' cannot capture later text. A blank Name becomes "ERROR" and a blank Code
                        ' falls back to "nn". An empty <Name/> inside a point record is followed
                        ' by indentation, so it also yields "ERROR".
                        Select Case XtipoCod
                            Case Is = 3
                                XtipoCod = 0
                                nomepasso = "ERROR"
                            Case Is = 4
                                XtipoCod = 0
                                desstazpasso = "nn"
                                operbase = desstazpasso.ToUpper()
                            ' After TargetHeight the pending code is simply dropped, and
                            ' AltezzaTarget keeps its value.
                            Case Is = 59
                                XtipoCod = 0
                            Case Else
                                XtipoCod = 0
                        End Select
                End Select

            End While
        Catch ex As Exception
            ' Any exception from the reader or from parsing ends the import here. Causes include
            ' malformed XML, a timestamp without "T", or an index past an array. Libretto keeps
            ' whatever was filled before the error.
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") + ex.Message,
                        Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
            xmlreader.Close()
            ritorno = False
            ' Exit Function returns the function's default value, False; ritorno is not what is
            ' returned here.
            Exit Function
        End Try
        '
        ' -----------------------------------------------------------------
        '  ELIMINAZIONE DEI PUNTI DOPPI MISURATI VIA PUNTI GPS
        ' -----------------------------------------------------------------
        EliminaPuntiDoppiLatLong(IndiviPtiTilt)
        ' Runs after duplicate lat/long points have been removed.
        VerificaCoordinateBasi()
        '
        ' *****************************************************************
        ' SISTEMAZIONE NOMI XYZ TILT MISURATI CON IL GPS
        ' *****************************************************************
        '
        If ConteggioNomiSistUsr > 0 Then
            ' The tilt correction runs only when tilt points were recorded, and runs again once
            ' bases are settled.
            ModificaCoordinatePuntiTilt(IndiviPtiTilt)
        End If
        '
        ' ***********************************************************************************
        '    Se non si richiede importazione di punti x terra allora xyz=0
        ' ***********************************************************************************
        If Not OpAgg2.Checked Then
            ' Grid points are dropped after the tilt correction and before the emptiness check, so
            ' a file holding only grid points fails when this option is off. Calibration lookups
            ' already ran during parsing, so framing points keep their grid positions.
            IndXYZ = 0
            ' ReDim without Preserve empties the grid point list, leaving only slot 0.
            ReDim Libretto.LibXYZ(0)
        End If

        '
        ' ***********************************************************************************
        '    TRASFORMAZIONE COORDINATE PUNTI LATLON IN EST NORD QUOTA E SPOSTAMENTI BASE
        ' ***********************************************************************************
        '
        If OpAgg3.Checked Then
            '
            If codsist = 1 Then

                ' 0 selects the origin-point transformation, 2 the UTM case, and 3 a fixed type;
                ' any other value sets none.
                Select Case UnitaAzimGPS
                    '     CASO GD: EFFETTUA TRASFORMAZIONE COORDINATE LONGITUDE/LATITUDINE
                    Case Is = 0
                        ' A latitude or longitude of exactly zero counts as absent. When both the
                        ' local-site location and the central latitude and longitude are present,
                        ' two ORIGSR points are added. The second block's values are the ones left
                        ' in Param1 to Param3.
                        If xtm <> 0 And ytm <> 0 Then
                            ' Type 13 pairs with the ORIGSR point. Param1 to Param3 repeat its
                            ' latitude and longitude in radians and its height.
                            Libretto.TipoTrasfGPS = 13
                            ' ORIGSR is appended after every imported lat/long point, so
                            ' IndLatLong is nonzero from here on.
                            IndLatLong = IndLatLong + 1
                            ReDim Preserve Libretto.LibLatLong(IndLatLong)
                            Libretto.LibLatLong(IndLatLong).NomePtoRil = "ORIGSR"
                            Libretto.LibLatLong(IndLatLong).DescrPtoRil = "Origine sistema UTM[VRS]"
                            Libretto.LibLatLong(IndLatLong).CodePtoRil = "VRS"
                            '
                            Libretto.LibLatLong(IndLatLong).HAnt = 0
                            Libretto.LibLatLong(IndLatLong).LatPtoRil = xtm
                            Libretto.LibLatLong(IndLatLong).LongPtoRil = ytm
                            Libretto.LibLatLong(IndLatLong).HEllPtoRil = scaltm
                            Libretto.LibLatLong(IndLatLong).Matrice = "0,0,0,0,0,0"
                            Libretto.Param1 = xtm
                            Libretto.Param2 = ytm
                            Libretto.Param3 = scaltm
                            Libretto.Param4 = 1
                            Libretto.FusoUTM = 0
                            Libretto.RifGPS = 0
                        End If

                        If xgridorig <> 0 And ygridorig <> 0 Then
                            Libretto.TipoTrasfGPS = 13
                            IndLatLong = IndLatLong + 1
                            ReDim Preserve Libretto.LibLatLong(IndLatLong)
                            Libretto.LibLatLong(IndLatLong).NomePtoRil = "ORIGSR"
                            Libretto.LibLatLong(IndLatLong).DescrPtoRil = "Origine sistema UTM[VRS]"
                            Libretto.LibLatLong(IndLatLong).CodePtoRil = "VRS"
                            '
                            Libretto.LibLatLong(IndLatLong).HAnt = 0
                            Libretto.LibLatLong(IndLatLong).LatPtoRil = xgridorig
                            Libretto.LibLatLong(IndLatLong).LongPtoRil = ygridorig
                            Libretto.LibLatLong(IndLatLong).HEllPtoRil = scaltm
                            Libretto.LibLatLong(IndLatLong).Matrice = "0,0,0,0,0,0"
                            Libretto.Param1 = xgridorig
                            Libretto.Param2 = ygridorig
                            Libretto.Param3 = scaltm
                            Libretto.Param4 = 1
                            Libretto.FusoUTM = 0
                            Libretto.RifGPS = 0
                        End If

                        '
                    Case Is = 2
                        ' CASO UTM: SI RICHIESTO IL CALCOLO DEL VRS DI RIFERIMENTO
                        Libretto.TipoTrasfGPS = 2
                        Libretto.RifGPS = 1
                        ' The translation is computed only when a LocalSite Type was read and at
                        ' least one origin delta is nonzero.
                        If FlgCalcolaTMVRS Then
                            ' The origin deltas serve only as a presence test; their values do not
                            ' enter the computation.
                            If PuntiCooordVrsProg.x <> 0 Or PuntiCooordVrsProg.y <> 0 Then
                                ' The zone is taken from the project location longitude, already
                                ' in radians.
                                Fuso = oggorig.DeterminaFuso(ytm)
                                ' The project location, in radians, is projected into the zone
                                ' just found.
                                oggorig.GeograficheToUTM(xtm, ytm, CoordUTM.x, CoordUTM.y, 3, Fuso)
                                Libretto.FusoUTM = Fuso
                                ' The translation is the project location's UTM coordinate times
                                ' (1 - ground scale factor). For example, E 500000 with factor
                                ' 1.0001 gives -50. With the default factor of 1 it is zero.
                                Libretto.Traslazione.x = CoordUTM.x * (1 - fattscalaUTM)
                                Libretto.Traslazione.y = CoordUTM.y * (1 - fattscalaUTM)
                                ' The scale factor is stored with the translation.
                                Libretto.FattScala = fattscalaUTM
                            End If
                        End If
                        '
                    Case Is = 3
                        Libretto.TipoTrasfGPS = 3
                    Case Else
                        Libretto.TipoTrasfGPS = 0
                End Select
                '
            Else
                ' Without a TM or UTM projection, no GPS transformation is set.
                Libretto.TipoTrasfGPS = 0
            End If

            '
            ' ***********************************************************************************
            '    SETTAGGIO CONVERSIONE QUOTE
            ' ***********************************************************************************
            '
            Select Case ModOnduGPS
                ' Mode 1 also takes the mean undulation from ConstantAdjustment; any mode not
                ' listed gives TipoAltiGPS 0.
                Case Is = 1
                    Libretto.TipoAltiGPS = 1     ' msl
                    Libretto.OndulMedia = ondulGPSMedio
                Case Is = 3
                    Libretto.TipoAltiGPS = 3     ' MSL da EGM96
                Case Is = 4
                    Libretto.TipoAltiGPS = 4     ' MSL da EGM2008
                Case Is = 6
                    Libretto.TipoAltiGPS = 6     ' italgeo 90
                Case Else
                    ' NoAdjustment, or no vertical adjustment at all, gives TipoAltiGPS 0.
                    Libretto.TipoAltiGPS = 0
            End Select
            '
        Else
            ' With OpAgg3 off no transformation is set and the height settings are left untouched.
            Libretto.TipoTrasfGPS = 0
        End If
        '
        Libretto.Titolo = TitoloLib
        ' The notes keep the job timestamp line plus the file name after the last backslash:
        ' "...\rilievo.jxl" gives "rilievo.jxl".
        Libretto.Annotazioni = st1 & vbCrLf & FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)
        ' The reader is closed before the emptiness check, so the early exit below leaves no file
        ' open.
        xmlreader.Close()
        '
        If IndStaz = 0 And IndBase = 0 And IndAllin = 0 And IndLatLong = 0 And IndXYZ = 0 Then
            ' Levelling, framing, CAD and PuntiRil entries do not count, so a file holding only
            ' those fails here.
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("File non valido, importazione fallita.",
                        striLingua, "TabMsg"),
                    Lingue.ModGlobalTranslate.TradGlob.Traduci("Importazione file strumentale",
                                striLingua, "TabMsg"),
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            '
            ritorno = False
            '
            Exit Function
        End If
        ' ^^^^^^^^^^^^^^^^^^^^^^^
        '  Gestione stazioni multiple
        ' ^^^^^^^^^^^^^^^^^^^^^^^
        If OpAgg7.Checked Then
            ' From here the order is fixed. Duplicate GPS measurements are removed, lat/long
            ' points are placed on bases, tilt points are adjusted again, and duplicates are
            ' removed once more, so each step sees the result of the one before.
            EliminaMisureGpsDoppie()
        End If
        '
        EliminaInquadramentiDoppi()
        SistemaPuntiLatLongSuBase()
        If ConteggioNomiSistUsr > 0 Then
            ModificaCoordinatePuntiTilt(IndiviPtiTilt)
        End If
        If OpAgg7.Checked Then
            EliminaMisureGpsDoppie()
        End If
        '
        ' -------------------------------------------------------
        '     AGGIUNTA DEL PUNTO VRS E SISTEMAZIONE DEL VRS
        ' -------------------------------------------------------
        AggiungiVRS()

        ' The previous import's CAD file is deleted first, so it never survives when this job has
        ' no CAD entities or OpAgg5 is off.
        If IO.File.Exists(ThpTempDir & "\cadstrum.tdl") Then IO.File.Delete(ThpTempDir & "\cadstrum.tdl")
        ' The CAD file is written only when OpAgg5 is on and at least one line or arc was read.
        If OpAgg5.Checked And icadp > 0 Then
            MemorizzaFileCAD(ThpTempDir & "\cadstrum.tdl")
        End If

        ' Likewise the previous resource file is removed before the new one is written, only when
        ' OpAgg6 is on.
        If IO.File.Exists(ThpTempDir & "\respti.tdl") Then IO.File.Delete(ThpTempDir & "\respti.tdl")
        If OpAgg6.Checked Then
            ' MemorizzaFileRisorse is called with PuntiRil whatever its size.
            MemorizzaFileRisorse(PuntiRil, ThpTempDir & "\respti.tdl")
        End If

        ' True is reached only after every post-processing step has run.
        ritorno = True

        Return ritorno

    End Function
#End Region

End Class
