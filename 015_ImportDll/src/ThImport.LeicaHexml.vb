Option Explicit On
Imports System.Xml
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Data.OleDb
Imports System.IO
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Data.SQLite


Partial Public Class ThImport
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Reads an HEXML export into Libretto (stations, GPS bases and rovers, geographic and local
    ''' points), CAD entities in EntCAD, and image links. Returns True on success, and False when an
    ''' exception occurs or nothing usable was found.
    ''' </summary>
    Private Function Importa_LeicaHEXML(ByVal FileStrum As String) As Boolean
        'Formalismo xml per il rilevamento topografico
        Dim Titolo As String
        ' Staz holds the index of the current station in Libretto.LibStaz. It starts at 0, and
        ' RawObservation and Backsight only switch on observation reading once an InstrumentSetup
        ' or TargetPoint has made it positive. Gps and d are loop counters used in the base and
        ' rover grouping after parsing.
        Dim Staz, d, Gps, Allin, LatLong, Xyz As Short
        ' NuPu is passed to the station lookups and then grown by one before the observation
        ' arrays are resized to it. The station's observation arrays therefore use it as their
        ' last filled index, and the merge loops reuse it as a counter.
        Dim NuPu As Short
        ' Converts between geographic and geocentric coordinates. It is used for the rover
        ' baselines and for the system A coordinates of the common points.
        Dim aGeo As New CalcGPS
        Dim NomeP, NomeS, Code As String
        ' 0 for measured points, 1 for reference points and 2 for hidden points, copied into each
        ' ArrPGps entry written from a Geodetic element.
        Dim TipoPunto As Short
        Dim DataOraMis, Note As String
        ' VetTipo has five slots, 0 to 4, but only slots 0 to 3 are set by the handlers. Each
        ' handler tests a combination of these flags to know which section of the file it is in.
        Dim VetTipo(4) As Short
        ' Scratch position shared by several steps: Grid coordinates, CgPoint text coordinates,
        ' and later the geocentric rover position used for baselines. Each user sets it before
        ' reading it.
        Dim PosLoc As Co3D
        Dim sini, NomeBase As String
        ' AngUni converts observation angles and the Helmert rotation, and GK_Deg converts
        ' latitudes, longitudes, phi0 and lambda0. Stato is 1 while inside a CgPoint and 0
        ' otherwise.
        Dim AngUni, GK_Deg, Stato As Short
        Dim Latit, Longit As Double
        Dim Elli, HAnt, HStrum As Single
        ' Collects every named point from all sections, keyed by name through IndicePuntoGPS.
        ' After parsing it is split into GPS rovers, standalone lat/long points and local XYZ
        ' points.
        Dim ArrPGps() As PuntoGPS
        Dim u As Integer
        Dim Indice As Integer
        ' Values of the observation being read. They are written into the station arrays when the
        ' following TargetPoint or BacksightPoint is read, so the observation element must come
        ' before its target element.
        Dim RAst, RZen, StazOrt, DSl, HOrz, HSl As Single
        Dim Aprox As Boolean
        ' One record per CgPoint that carries coordinate text. The records are appended to LibXYZ
        ' after parsing and fill empty descriptions and codes in the merge loops.
        Dim libCgXYZ() As LibrettoXYZ
        Dim NuPd As Integer
        Dim TipoNote As String = ""
        Dim Annota As String
        ' Parallel arrays for the CommonPointPair elements: system A geocentric coordinates,
        ' system B grid coordinates and the pair name. They share the index IdArr.
        Dim Co3dIn(), Co3dFin() As Co3D
        Dim PunIn() As String
        Dim IdArr As Short
        Dim RotCoo As Double = 0
        Dim ScaCoo As Double = 0
        Dim DifAltSR As Single = 0
        ' Scale read from TransverseMercatorProjection scale0. It is only used as Param4 when Sist
        ' is 13.
        Dim TraCo As Double = 1
        Dim IdSt As Short = 0
        Dim Sist As Short = 0
        Dim Qualita As Short = 0
        ' Set only when a Helmert2DTransformation is read in the right section. It decides whether
        ' the plane transformation is applied to LibXYZ after parsing.
        Dim Qx As Boolean = False
        ' TraCoX and TraCoY come from the Helmert shifts, with X and Y swapped, and TraCoZ comes
        ' from the Approx1DTransformation plane. RotTras and ScaTras are the Helmert rotation in
        ' radians and the scale.
        Dim TraCoX, TraCoY, TraCoZ, RotTras, ScaTras As Double
        Dim m11, m12, m13, posx, posy As Double
        Dim datamis, oramis As String
        ' Number of CAD entities created in EntCAD. A CAD file is written at the end only when
        ' this is above 0.
        Dim nEntCAD As Short
        ' ind1 is shared: it is the current CAD entity for geometry points and the A end of a
        ' GPSVector. ind2 is only the B end of a GPSVector.
        Dim ind1, ind2 As Short
        Dim IdEnt, NomFil, IdFeature As String
        ' NuDim(NuPiaE) is the name of the element being handled. The second pass uses the slots
        ' below it to check the parent and grandparent names.
        Dim NuDim() As String
        Dim NuPiaE As Short
        ' Whether the current start element is self-closing, so the depth stack can be popped
        ' without an EndElement node.
        Dim Ellispro As Boolean
        Dim FileName As String = ""
        Dim BaseName As String = ""
        ' Folder prefix of every image path stored in Risorsa. It is set only when image import is
        ' enabled.
        Dim rifRisors As String = ""
        ' Forward-only reader. Every handler sees nodes in document order and relies on flags and
        ' values left by earlier nodes.
        Dim xmlFileCad As XmlTextReader

        ' The image folder is chosen before parsing, because image paths are built while the file
        ' is read.
        If OpAgg6.Checked Then
            ' The dialog is shown on the UI thread before any reading starts, so the user is asked
            ' for the folder even if the file later turns out to be invalid.
            Dim fb As New System.Windows.Forms.FolderBrowserDialog
            fb.Description = "Cartella delle immagini ..."
            If fb.ShowDialog() = DialogResult.OK Then
                rifRisors = fb.SelectedPath
            Else
                rifRisors = ""
            End If
            fb.Dispose()
        End If
        ' These counters end up as the number of filled entries in their Libretto arrays. The
        ' final empty-import test reads Allin, LatLong and Xyz.
        Staz = 0
        Gps = 0
        Allin = 0
        LatLong = 0
        Xyz = 0

        ' Current point name, description and code. They are carried from the element that sets
        ' them to the later elements and end tags that store them.
        NomeP = ""
        NomeS = ""
        Code = ""
        Annota = ""
        DataOraMis = ""

        ' Defaults for the measurement date and time of CgPoints. They are not reset per CgPoint,
        ' so a CgPoint without timeStamp gets the value left by the previous one, or the import
        ' time for the first one.
        datamis = Format(Now, "dd/MM/yyyy")
        oramis = Format(Now, "HH:mm:ss")
        sini = ""
        Note = ""

        ' NuPd counts CgPoint coordinate records and IdArr counts common point pairs. Both double
        ' as the last used index of their arrays.
        NuPd = 0
        IdArr = 0
        TipoPunto = 0
        Stato = 0
        nEntCAD = 0

        ' All arrays below keep index 0 unused, and data starts at 1.
        ReDim EntCAD(nEntCAD)
        ' Defaults apply when the file has no Units section: grads for observation angles and
        ' decimal degrees for lat/long.
        AngUni = 1
        GK_Deg = 2
        ' Each Libretto list is cut back to its unused slot 0, so GetUpperBound(0) = 0 means empty
        ' and data from an earlier import is dropped.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        ReDim ArrPGps(0)
        ReDim libCgXYZ(0)
        ReDim Co3dIn(0)
        ReDim Co3dFin(0)
        ReDim PunIn(0)
        ' Default title. An Author company attribute replaces it, and it is copied to
        ' Libretto.Titolo only after parsing succeeds.
        Titolo = "Leica HEXML (xml)"
        ' Keeps only the file name after the last backslash. A path with no backslash is kept
        ' whole.
        Libretto.Annotazioni = "Importazione file formato Leica HEXML" & vbCrLf &
            FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)
        ' Import time as the default. An Author timeStamp replaces it with the raw attribute text,
        ' in whatever format the file uses.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        xmlFileCad = New XmlTextReader(FileStrum)
        ' With no resolver, the reader does not fetch external DTDs or entities that the file
        ' refers to.
        xmlFileCad.XmlResolver = Nothing
        ' NuDim is a stack of the names of open elements, with slot 0 unused and NuPiaE as the
        ' current depth. Nesting deeper than 20 levels raises an exception, and the whole import
        ' then returns False.
        ReDim NuDim(20)
        For u = 1 To 20
            NuDim(u) = ""
        Next
        NuPiaE = 0
        Try
            ' Only element starts, text and element ends are handled. Comments, whitespace,
            ' declarations and other node types are skipped and do not move the depth stack.
            While xmlFileCad.Read
                Select Case xmlFileCad.NodeType
                    Case XmlNodeType.Element
                        ' Pushes the element name. This must happen before the handlers, because
                        ' the second pass reads NuDim(NuPiaE) for this same element.
                        NuPiaE += 1
                        NuDim(NuPiaE) = xmlFileCad.Name
                        ' Taken before any MoveToNextAttribute call. Once the reader sits on an
                        ' attribute it no longer reports the element as empty, and the depth stack
                        ' below would then drift.
                        Ellispro = (xmlFileCad.IsEmptyElement)
                        'Return the attributes for each item.
                        Select Case xmlFileCad.Name
                            Case "Units"
                                ' Opens the Units section. Units closes back to 0, which also
                                ' hides Metric elements found anywhere else.
                                VetTipo(0) = 4

                            Case "Metric"
                                ' Metric is read only inside Units, which sets slot 0 to 4.
                                If VetTipo(0) = 4 And xmlFileCad.HasAttributes Then

                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "angularUnit"
                                                ' sini is a scratch string reused by nearly every
                                                ' handler. Each use sets it before reading it.
                                                sini = xmlFileCad.Value
                                                ' Codes passed to FromAngUnitToRad: 1 grads, 2
                                                ' decimal degrees, 3 dd.mm.ss, 4 radians. An unknown
                                                ' text falls back to grads.
                                                Select Case sini
                                                    Case "decimal dd.mm.ss"
                                                        AngUni = 3
                                                    Case "decimal degrees"
                                                        AngUni = 2
                                                    Case "grads"
                                                        AngUni = 1
                                                    Case "radians"
                                                        AngUni = 4
                                                    Case Else
                                                        AngUni = 1
                                                End Select
                                            Case "latLongAngularUnit"
                                                sini = xmlFileCad.Value
                                                Select Case sini
                                                    Case "decimal dd.mm.ss"
                                                        GK_Deg = 3
                                                    Case "decimal degrees"
                                                        GK_Deg = 2
                                                    Case "grads"
                                                        GK_Deg = 1
                                                    Case "radians"
                                                        GK_Deg = 4
                                                    Case Else
                                                        ' An unknown lat/long unit falls back to decimal
                                                        ' degrees, unlike the grads fallback for observation
                                                        ' angles.
                                                        GK_Deg = 2
                                                End Select
                                        End Select
                                    End While
                                End If

                            Case "Author"
                                If xmlFileCad.HasAttributes Then
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "company"
                                                ' The company name becomes the import title shown in
                                                ' Libretto.
                                                Titolo = xmlFileCad.Value
                                            Case "timeStamp"
                                                Libretto.DataOra = xmlFileCad.Value

                                        End Select
                                    End While
                                End If
                            Case "Point"

                                ' VetTipo holds one context flag per nesting level. Slot 0 is the
                                ' section (1 Point, 2 CgPoints, 3 Survey, 4 Units, 5 observations,
                                ' 6 HexagonLandXML). Handlers check these flags, and EndElement
                                ' clears them.
                                VetTipo(0) = 1

                                ' Per-Point reset. "NN" and "nn" are placeholders that the merge
                                ' loops treat as having no code or description.
                                NomeP = ""
                                Code = "NN"
                                NomeS = "nn"
                                Annota = ""
                                TipoPunto = 0

                                Latit = 0
                                Longit = 0
                                Elli = 0
                                If xmlFileCad.HasAttributes = True Then
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "uniqueID"
                                                NomeP = xmlFileCad.Value
                                                SistemaNomeLeica(NomeP)

                                            Case "class"
                                                sini = xmlFileCad.Value
                                                If sini = "measured" Then
                                                    ' Any other class value leaves TipoPunto at the 0
                                                    ' set by the reset above.
                                                    TipoPunto = 0
                                                ElseIf sini = "reference" Then
                                                    TipoPunto = 1
                                                End If

                                            Case "subclass"
                                                sini = xmlFileCad.Value

                                                ' A hidden point sets the point type. The phase,
                                                ' float and code subclasses set only the quality
                                                ' code, which is 4, 5 and 1 respectively, with 0 for
                                                ' any other value.
                                                If sini = "GPS hidden point" Then
                                                    TipoPunto = 2
                                                ElseIf sini = "GPS phase" Or sini = "GPS phase xRTK" Then
                                                    ' Qualita is not reset at the start of each Point,
                                                    ' so a Point with no subclass attribute keeps the
                                                    ' quality of the previous Point. GPSPosition also
                                                    ' reads this value.
                                                    Qualita = 4
                                                ElseIf sini = "GPS float" Then
                                                    Qualita = 5
                                                ElseIf sini = "GPS code" Then
                                                    Qualita = 1
                                                ElseIf sini = "none" Then
                                                    Qualita = 0
                                                Else
                                                    Qualita = 0
                                                End If

                                        End Select
                                    End While
                                End If

                            Case "Coordinates"
                                ' Slot 1 marks being inside Coordinates. CoordinateSystem reuses
                                ' the same value, and the Geodetic, Grid and Local checks test it.
                                VetTipo(1) = 1

                            Case "WGS84"
                                ' WGS84 sets slot 2 wherever it appears, unlike Local, which needs
                                ' a Coordinates parent.
                                VetTipo(2) = 1
                            Case "Local"
                                ' Local counts as local grid coordinates only inside a Coordinates
                                ' element.
                                If VetTipo(1) = 1 Then
                                    VetTipo(2) = 2

                                End If
                            Case "Geodetic"
                                If VetTipo(0) = 1 And VetTipo(1) = 1 _
                                    And VetTipo(2) = 1 And xmlFileCad.HasAttributes = True Then

                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "lat"
                                                ' Val reads a leading number with a dot as decimal
                                                ' separator whatever the system culture, and gives 0
                                                ' for empty or non-numeric text. The value is then
                                                ' converted to radians with the lat/long unit.
                                                Latit = Val(xmlFileCad.Value)
                                                Latit = FromAngUnitToRad(GK_Deg, Latit)
                                            Case "lon"
                                                Longit = Val(xmlFileCad.Value)
                                                Longit = FromAngUnitToRad(GK_Deg, Longit)

                                            Case "hghtE"
                                                Elli = Val(xmlFileCad.Value)
                                        End Select
                                    End While

                                    ' Both latitude and longitude must be non-zero, so a point
                                    ' lying exactly on the equator or the prime meridian is not
                                    ' stored from this element.
                                    If Latit <> 0 And Longit <> 0 And NomeP <> "" Then
                                        ' With True, the lookup adds a new entry when the name is
                                        ' not yet in ArrPGps, and Indice becomes the current point
                                        ' for the PointCode, Annotations and PointQuality elements
                                        ' that follow.
                                        Indice = IndicePuntoGPS(ArrPGps, NomeP, True)
                                        ArrPGps(Indice).Lat = Latit
                                        ArrPGps(Indice).Lon = Longit
                                        ArrPGps(Indice).H_Ell = Elli
                                        ' Unless PointCode came earlier, this stores the
                                        ' placeholder "nn", which PointCode or Annotations later
                                        ' replace.
                                        ArrPGps(Indice).Descr = NomeS
                                        ArrPGps(Indice).Code = Code
                                        ArrPGps(Indice).TipoPunto = TipoPunto
                                        ArrPGps(Indice).Qual = Qualita
                                    End If
                                End If

                            Case "Grid"
                                If VetTipo(0) = 1 And VetTipo(1) = 1 _
                                 And VetTipo(2) = 2 And xmlFileCad.HasAttributes = True Then
                                    ' Cleared so a missing e, n or hghthO attribute gives 0 and
                                    ' not a value from the previous point.
                                    PosLoc.x = 0
                                    PosLoc.y = 0
                                    PosLoc.z = 0
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "e"
                                                ' e is stored as x (easting) and n as y (northing).
                                                PosLoc.x = Val(xmlFileCad.Value)
                                            Case "n"
                                                PosLoc.y = Val(xmlFileCad.Value)
                                            Case "hghthO"
                                                PosLoc.z = Val(xmlFileCad.Value)
                                        End Select
                                    End While
                                    ' Grid coordinates are stored if any component is non-zero.
                                    ' Description, code and time are only filled when still empty,
                                    ' so values from Geodetic keep precedence.
                                    If (PosLoc.x <> 0 Or PosLoc.y <> 0 Or PosLoc.z <> 0) And NomeP <> "" Then
                                        Indice = IndicePuntoGPS(ArrPGps, NomeP, True)
                                        ArrPGps(Indice).PosLoc = PosLoc
                                        If ArrPGps(Indice).Descr = "" Then
                                            ArrPGps(Indice).Descr = NomeS
                                        End If
                                        If ArrPGps(Indice).Code = "" Then
                                            ArrPGps(Indice).Code = Code
                                        End If
                                        If ArrPGps(Indice).DateTime = "" Then
                                            ArrPGps(Indice).DateTime = DataOraMis
                                        End If
                                    End If
                                End If

                            Case "PointCode"


                                ' PointCode is read only inside a Point, where slot 0 is 1.
                                If VetTipo(0) = 1 And xmlFileCad.HasAttributes = True Then
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "code"
                                                Code = xmlFileCad.Value
                                            Case "codeDesc"
                                                NomeS = xmlFileCad.Value
                                                SistemaDescrizione(NomeS)
                                        End Select
                                    End While
                                    ' Writes to the entry Indice last pointed at. This relies on
                                    ' the Geodetic or Grid element of the same Point having been
                                    ' read before PointCode.
                                    ArrPGps(Indice).Descr = NomeS
                                    ArrPGps(Indice).Code = Code

                                End If

                            Case "Annotations"
                                'Return the attributes for each item.
                                If VetTipo(0) = 1 And xmlFileCad.HasAttributes = True Then

                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "annotation1"
                                                Annota = xmlFileCad.Value
                                            Case "annotation2"
                                                Annota = Annota & "_" & xmlFileCad.Value
                                            Case "annotation3"
                                                Annota = Annota & "_" & xmlFileCad.Value
                                            Case "annotation4"
                                                Annota = Annota & "_" & xmlFileCad.Value
                                        End Select
                                    End While
                                    ' Annotation parts are joined with "_" after the description.
                                    ' For example, description "muro" with annotations "A" and "B"
                                    ' gives "muro A_B"; with no description the leading space is
                                    ' trimmed.
                                    ArrPGps(Indice).Descr = NomeS & " " & Annota
                                    ArrPGps(Indice).Descr = ArrPGps(Indice).Descr.Trim
                                End If

                            Case "PointQuality"
                                ' Precision values go to the current point Indice, so PointQuality
                                ' must follow the Geodetic or Grid element that selected it.
                                If VetTipo(0) = 1 And xmlFileCad.HasAttributes = True Then
                                    'Return the attributes for each item.
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name

                                            Case "Qxx"
                                                ' Covariance slots 1 to 6 hold xx, xy, xz, yy, yz
                                                ' and zz, in the same order used when they are
                                                ' joined into a string below.
                                                ArrPGps(Indice).MatrixVarCov(1) = Val(xmlFileCad.Value)
                                            Case "Qxy"
                                                ArrPGps(Indice).MatrixVarCov(2) = Val(xmlFileCad.Value)
                                            Case "Qxz"
                                                ArrPGps(Indice).MatrixVarCov(3) = Val(xmlFileCad.Value)
                                            Case "Qyy"
                                                ArrPGps(Indice).MatrixVarCov(4) = Val(xmlFileCad.Value)
                                            Case "Qyz"
                                                ArrPGps(Indice).MatrixVarCov(5) = Val(xmlFileCad.Value)
                                            Case "Qzz"
                                                ArrPGps(Indice).MatrixVarCov(6) = Val(xmlFileCad.Value)
                                            Case "CQPos"
                                                ' Horizontal and vertical precision. They are later
                                                ' copied to the LibGPS and LibLatLong entries.
                                                ArrPGps(Indice).H_Prec = Val(xmlFileCad.Value)
                                            Case "CQHeight"
                                                ArrPGps(Indice).V_Prec = Val(xmlFileCad.Value)

                                        End Select
                                    End While

                                End If
                            Case "CgPoints"
                                ' Opens the CgPoints section. The text handler stores coordinates
                                ' only while slot 0 is 2.
                                VetTipo(0) = 2

                            Case "CgPoint"

                                NomeP = ""
                                Code = "NN"
                                NomeS = "nn"

                                PosLoc.x = 0
                                PosLoc.y = 0
                                PosLoc.z = 0
                                Aprox = False
                                ' Stato is set even outside CgPoints, but text is stored only when
                                ' slot 0 is also 2, so a CgPoint elsewhere never produces a
                                ' coordinate record.
                                Stato = 1
                                If VetTipo(0) = 2 And xmlFileCad.HasAttributes = True Then

                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "name"
                                                ' The CgPoint name becomes the key used at its end
                                                ' tag to update or add the ArrPGps entry.
                                                NomeP = xmlFileCad.Value
                                                SistemaNomeLeica(NomeP)
                                            Case "code"
                                                Code = xmlFileCad.Value
                                            Case "desc"
                                                NomeS = xmlFileCad.Value
                                                SistemaDescrizione(NomeS)
                                            Case "timeStamp"
                                                sini = xmlFileCad.Value
                                                DataOraMis = sini
                                                ' timeStamp must contain a "T". Without one, IndexOf
                                                ' returns -1, Substring throws, and the import ends
                                                ' in the Catch with False. The date part is
                                                ' reformatted to dd/MM/yyyy only when IsDate accepts
                                                ' it; otherwise the raw text is kept.
                                                datamis = sini.Substring(0, sini.IndexOf("T"))
                                                If IsDate(datamis) Then
                                                    datamis = Format(Convert.ToDateTime(datamis), "dd/MM/yyyy")

                                                End If
                                                ' The time part is everything after the first "T",
                                                ' including any zone suffix the file has.
                                                oramis = sini.Substring(sini.IndexOf("T") + 1)
                                            Case "latitude"
                                                Latit = Val(xmlFileCad.Value)
                                                ' CgPoint latitude and longitude are converted with
                                                ' the lat/long unit, the same as Point Geodetic
                                                ' values.
                                                Latit = FromAngUnitToRad(GK_Deg, Latit)
                                                Aprox = True
                                            Case "longitude"
                                                Longit = Val(xmlFileCad.Value)
                                                Longit = FromAngUnitToRad(GK_Deg, Longit)
                                            Case "ellipsoidHeight"
                                                Elli = Val(xmlFileCad.Value)

                                        End Select
                                    End While

                                End If

                            Case "Survey"
                                ' Opens the Survey section (3). GPSSetup, GPSPosition, the quality
                                ' elements and GPSVector all require it.
                                VetTipo(0) = 3

                            Case "GPSSetup"
                                If VetTipo(0) = 3 And xmlFileCad.HasAttributes = True Then
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "antennaHeight"
                                                ' HAnt and TipoNote stay set until the next
                                                ' GPSSetup, so every GPSPosition after this setup
                                                ' uses them.
                                                HAnt = Val(xmlFileCad.Value)
                                            Case "id"
                                                TipoNote = xmlFileCad.Value.Trim


                                        End Select
                                    End While
                                    ' VetTipo(1) = 3 marks that a GPSSetup was read. GPSPosition
                                    ' needs it, and GPSQCInfoLevel2, GPSQuality, SatelliteInfo and
                                    ' Feature also need VetTipo(2) = 3, which is set only after a
                                    ' GPSPosition. The file order must therefore be setup, then
                                    ' position, then quality.
                                    VetTipo(1) = 3
                                End If


                            Case "GPSPosition"
                                ' Latitude, longitude and height are cleared for each position, so
                                ' a missing attribute counts as 0 and blocks the coordinate update
                                ' below.
                                If VetTipo(0) = 3 And VetTipo(1) = 3 And xmlFileCad.HasAttributes = True Then

                                    Latit = 0
                                    Longit = 0
                                    Elli = 0
                                    While xmlFileCad.MoveToNextAttribute()
                                        'Return the attributes for each item.
                                        Select Case xmlFileCad.Name
                                            Case "pntRef"
                                                NomeP = xmlFileCad.Value
                                                SistemaNomeLeica(NomeP)
                                            Case "targetPntRef"
                                                ' pntRef and targetPntRef both set the name, and
                                                ' whichever comes later in the element wins.
                                                NomeP = xmlFileCad.Value
                                                SistemaNomeLeica(NomeP)
                                            Case "wgsLatitude"
                                                Latit = Val(xmlFileCad.Value)

                                            Case "wgsLongitude"
                                                Longit = Val(xmlFileCad.Value)
                                            Case "wgsHeight"
                                                Elli = Val(xmlFileCad.Value)

                                        End Select

                                    End While
                                    ' An empty name is replaced so the lookup always receives a
                                    ' non-empty key.
                                    If NomeP = "" Then NomeP = "Error"
                                    ' This creates the point when it is new, so even a position
                                    ' with no usable coordinates leaves an entry, under "Error" if
                                    ' it had no name.
                                    Indice = IndicePuntoGPS(ArrPGps, NomeP, True)

                                    ' The raw wgs values are tested before conversion and must all
                                    ' be non-zero to be stored. Otherwise only the quality is
                                    ' filled in, and only when the point has none yet.
                                    If Indice > 0 And Latit <> 0 And Longit <> 0 And Elli <> 0 Then
                                        ArrPGps(Indice).H_Ant = HAnt
                                        ' The setup id is kept on the point as PtoId1.
                                        ArrPGps(Indice).PtoId1 = TipoNote

                                        ' A quality already taken from the Point subclass wins;
                                        ' the GPSPosition value is used only when the stored one
                                        ' is 0.
                                        If ArrPGps(Indice).Qual = 0 Then ArrPGps(Indice).Qual = Qualita
                                        ' The wgs values are converted to radians with the
                                        ' lat/long unit only after the non-zero test above.
                                        Latit = FromAngUnitToRad(GK_Deg, Latit)
                                        ArrPGps(Indice).Lat = Latit
                                        Longit = FromAngUnitToRad(GK_Deg, Longit)
                                        ArrPGps(Indice).Lon = Longit
                                        ArrPGps(Indice).H_Ell = Elli
                                    ElseIf Indice > 0 And Qualita > 0 Then
                                        If ArrPGps(Indice).Qual = 0 Then ArrPGps(Indice).Qual = Qualita
                                    End If
                                    ' Slot 2 = 3 enables the quality and satellite elements for
                                    ' this position. It is cleared when GPSPosition closes, so
                                    ' those elements must be nested inside it or come before its
                                    ' end tag.
                                    VetTipo(2) = 3
                                End If


                            Case "GPSQCInfoLevel2"
                                If VetTipo(0) = 3 And VetTipo(1) = 3 _
                                    And VetTipo(2) = 3 And xmlFileCad.HasAttributes = True Then


                                    ' Covariances go to the point selected by the enclosing
                                    ' GPSPosition. The slot order matches PointQuality, so the two
                                    ' forms of the same data overwrite each other.
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "covarianceXX"
                                                ArrPGps(Indice).MatrixVarCov(1) = Val(xmlFileCad.Value)
                                            Case "covarianceXY"
                                                ArrPGps(Indice).MatrixVarCov(2) = Val(xmlFileCad.Value)
                                            Case "covarianceXZ"
                                                ArrPGps(Indice).MatrixVarCov(3) = Val(xmlFileCad.Value)
                                            Case "covarianceYY"
                                                ArrPGps(Indice).MatrixVarCov(4) = Val(xmlFileCad.Value)
                                            Case "covarianceYZ"
                                                ArrPGps(Indice).MatrixVarCov(5) = Val(xmlFileCad.Value)
                                            Case "covarianceZZ"
                                                ArrPGps(Indice).MatrixVarCov(6) = Val(xmlFileCad.Value)

                                        End Select
                                    End While

                                End If

                            Case "GPSQuality"
                                If VetTipo(0) = 3 And VetTipo(1) = 3 _
                                    And VetTipo(2) = 3 And xmlFileCad.HasAttributes = True Then
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "GDOP"
                                                ' GDOP and PDOP overwrite any value taken earlier
                                                ' for this point, including one from a Feature
                                                ' Property.
                                                ArrPGps(Indice).Gdop = Val(xmlFileCad.Value)
                                            Case "PDOP"
                                                ArrPGps(Indice).Pdop = Val(xmlFileCad.Value)

                                        End Select
                                    End While
                                End If
                            Case "SatelliteInfo"
                                If VetTipo(0) = 3 And VetTipo(1) = 3 _
                                    And VetTipo(2) = 3 And xmlFileCad.HasAttributes = True Then
                                    'Return the attributes for each item.
                                    While xmlFileCad.MoveToNextAttribute()

                                        Select Case xmlFileCad.Name
                                            Case "GPSSatUsed"
                                                ' Satellites of all constellations are added to one
                                                ' count. For example, GPS 8 and GLONASS 6 give 14.
                                                ' Repeated SatelliteInfo elements for the same point
                                                ' keep adding to this count.
                                                ArrPGps(Indice).NSat = ArrPGps(Indice).NSat + Val(xmlFileCad.Value)
                                            Case "GLONASSSatUsed"
                                                ArrPGps(Indice).NSat = ArrPGps(Indice).NSat + Val(xmlFileCad.Value)
                                            Case "BEIDOUSatUsed"
                                                ArrPGps(Indice).NSat = ArrPGps(Indice).NSat + Val(xmlFileCad.Value)
                                            Case "GALILEOSatUsed"
                                                ArrPGps(Indice).NSat = ArrPGps(Indice).NSat + Val(xmlFileCad.Value)


                                        End Select
                                    End While
                                End If

                            Case "Feature"
                                If VetTipo(0) = 3 And VetTipo(1) = 3 _
                                    And VetTipo(2) = 3 And xmlFileCad.HasAttributes = True Then
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "code"
                                                sini = xmlFileCad.Value
                                                ' The Feature code chooses how later Property
                                                ' elements are read: 3 means DOP values and 4 means
                                                ' satellite counts. Both are cleared when the
                                                ' Feature closes.
                                                If sini = "GPSQuality" Then
                                                    VetTipo(3) = 3
                                                ElseIf sini = "satelliteInfo" Then
                                                    VetTipo(3) = 4
                                                End If
                                        End Select
                                    End While
                                End If

                            Case "Property"
                                Dim Option128 As Short
                                ' The Property branch is chosen by the code of the enclosing
                                ' Feature. Properties outside such a Feature, or under a Feature
                                ' with another code, are ignored.
                                If VetTipo(0) = 3 And VetTipo(1) = 3 _
                                    And VetTipo(2) = 3 And VetTipo(3) = 3 And xmlFileCad.HasAttributes = True Then
                                    ' Option128 is reset for each Property, and the "label"
                                    ' attribute must come before "value" in the element. If value
                                    ' comes first, it is ignored.
                                    Option128 = 0
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "label"
                                                sini = xmlFileCad.Value
                                                If sini = "PDOP" Then
                                                    ' Any other label leaves Option128 at 0, so its
                                                    ' value is ignored.
                                                    Option128 = 1
                                                ElseIf sini = "GDOP" Then
                                                    Option128 = 2
                                                End If
                                            Case "value"
                                                Select Case Option128
                                                    Case 1
                                                        ArrPGps(Indice).Pdop = Val(xmlFileCad.Value)
                                                    Case 2
                                                        ArrPGps(Indice).Gdop = Val(xmlFileCad.Value)

                                                End Select

                                        End Select
                                    End While
                                ElseIf VetTipo(0) = 3 And VetTipo(1) = 3 _
                                        And VetTipo(2) = 3 And VetTipo(3) = 4 And xmlFileCad.HasAttributes = True Then
                                    Option128 = 0
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "label"
                                                sini = xmlFileCad.Value
                                                Select Case sini
                                                    Case "GPSSatUsed"
                                                        Option128 = 1
                                                    Case "GLONASSSatUsed"
                                                        Option128 = 2
                                                    Case "BEIDOUSatUsed"
                                                        Option128 = 3
                                                    Case "GALILEOSatUsed"
                                                        Option128 = 4
                                                End Select
                                            Case "value"
                                                Select Case Option128
                                                    Case 1
                                                        ' Adds to the same NSat total as SatelliteInfo, so a
                                                        ' point that has both forms gets both counts summed.
                                                        ArrPGps(Indice).NSat = ArrPGps(Indice).NSat + Val(xmlFileCad.Value)
                                                    Case 2
                                                        ArrPGps(Indice).NSat = ArrPGps(Indice).NSat + Val(xmlFileCad.Value)
                                                    Case 3
                                                        ArrPGps(Indice).NSat = ArrPGps(Indice).NSat + Val(xmlFileCad.Value)
                                                    Case 4
                                                        ArrPGps(Indice).NSat = ArrPGps(Indice).NSat + Val(xmlFileCad.Value)
                                                End Select
                                        End Select
                                    End While

                                End If
                            Case "RTKInfo"
                                ' RTKInfo needs the GPSSetup flag but not the GPSPosition flag,
                                ' and writes to whatever point Indice last selected.
                                If VetTipo(0) = 3 And VetTipo(1) = 3 _
                                    And xmlFileCad.HasAttributes = True Then

                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "referenceRef"
                                                ' The reference name is upper-cased before
                                                ' normalizing and is compared with the point's
                                                ' stored name as is, without changing case.
                                                sini = xmlFileCad.Value.ToUpper
                                                SistemaNomeLeica(sini)

                                                ' The reference is replaced when empty, or when the
                                                ' new name differs from the point's own name. A
                                                ' non-empty reference is never replaced by the
                                                ' point's own name.
                                                If (ArrPGps(Indice).Reference.Trim = "") Then
                                                    ArrPGps(Indice).Reference = sini
                                                ElseIf ArrPGps(Indice).Nome <> sini Then
                                                    ArrPGps(Indice).Reference = sini
                                                End If
                                        End Select
                                    End While
                                End If


                            Case "GPSVector"
                                ' A GPSVector links two points already found by their setup ids.
                                ' It does not create points.
                                If VetTipo(0) = 3 And xmlFileCad.HasAttributes = True Then
                                    While xmlFileCad.MoveToNextAttribute()

                                        Select Case xmlFileCad.Name
                                            Case "setupID_A"
                                                ' Sets ind1 to the point found for the A end.
                                                ' setupID_B is resolved only when ind1 is positive,
                                                ' so setupID_A must come before setupID_B in the
                                                ' element.
                                                CercaPuntoConId(xmlFileCad.Value.Trim, ArrPGps, ind1)
                                            Case "setupID_B"
                                                If ind1 > 0 Then
                                                    CercaPuntoConId(xmlFileCad.Value.Trim, ArrPGps, ind2)
                                                    ' A vector whose two ends resolve to the same point
                                                    ' is skipped. Otherwise the B end takes A as its
                                                    ' reference and becomes the current point.
                                                    If ind2 > 0 And ind2 <> ind1 Then
                                                        ArrPGps(ind2).Reference = ArrPGps(ind1).Nome
                                                        Indice = ind2
                                                    End If
                                                End If
                                        End Select
                                    End While
                                End If
                            Case "InstrumentSetup"
                                If xmlFileCad.HasAttributes = True Then
                                    ' NomeP is cleared so a setup with no stationName creates no
                                    ' station.
                                    NomeP = ""
                                    While xmlFileCad.MoveToNextAttribute()

                                        Select Case xmlFileCad.Name
                                            Case "stationName"
                                                NomeP = xmlFileCad.Value
                                                SistemaNomeLeica(NomeP)
                                            Case "id"
                                                NomeS = xmlFileCad.Value
                                                SistemaDescrizione(NomeS)
                                            Case "instrumentHeight"
                                                HStrum = Val(xmlFileCad.Value)

                                        End Select
                                    End While
                                    If NomeP <> "" Then

                                        ' The InstrumentSetup id is kept in DescrStaz. TargetPoint
                                        ' and BacksightPoint later find the station through it.
                                        Staz = idStazioneConIdLeica(NomeP, NomeS, NuPu)
                                        Libretto.LibStaz(Staz).HStaz = HStrum
                                        Libretto.LibStaz(Staz).DescrStaz = NomeS

                                    End If

                                End If
                            Case "ObservationGroup"
                                ' Opens an observation block (5). When ObservationGroup closes,
                                ' the section goes back to Survey or to 0.
                                VetTipo(0) = 5
                            ' Outside an ObservationGroup, observations are read only after an
                            ' InstrumentSetup has set Staz.
                            Case "RawObservation", "Backsight"
                                If Staz > 0 Then

                                    ' Slot 1 = 5 marks the current observation element, and
                                    ' TargetPoint and BacksightPoint require it. It is set even
                                    ' when slot 0 is not 5, but the targets also check slot 0.
                                    VetTipo(0) = 5
                                End If
                                VetTipo(1) = 5
                                If VetTipo(0) = 5 And xmlFileCad.HasAttributes = True Then
                                    ' All observation values are cleared for each element, so a
                                    ' missing attribute gives 0 and not the previous observation's
                                    ' value.
                                    RAst = 0.0
                                    RZen = 0.0
                                    DSl = 0.0
                                    StazOrt = 0.0
                                    HOrz = 0.0
                                    HSl = 0.0

                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "setupID"
                                                ' The setup id of the observation. TargetPoint and
                                                ' BacksightPoint use it to find the station that
                                                ' made the measurement.
                                                Note = xmlFileCad.Value

                                            Case "targetHeight"
                                                StazOrt = Val(xmlFileCad.Value)

                                            Case "horizAngle", "azimuth"
                                                RAst = Val(xmlFileCad.Value)
                                                ' Observation angles use the Units angular unit and
                                                ' are kept in radians until they are written as gon.
                                                RAst = FromAngUnitToRad(AngUni, RAst)

                                            Case "zenithAngle", "zenith"
                                                RZen = Val(xmlFileCad.Value)
                                                RZen = FromAngUnitToRad(AngUni, RZen)

                                            Case "slopeDistance"
                                                DSl = Val(xmlFileCad.Value)

                                            Case "horizDistance"
                                                HOrz = Val(xmlFileCad.Value)

                                            Case "vertDistance"
                                                ' vertDistance is used only as the vertical
                                                ' component when the zenith is derived below. It is
                                                ' not stored.
                                                HSl = Val(xmlFileCad.Value)

                                        End Select
                                    End While

                                    ' The zenith and slope distance are derived only when no
                                    ' zenith was given and both components are non-zero. For
                                    ' example, horizontal 100 and vertical 100 give a zenith of
                                    ' π/4 (50 gon) and a slope distance of 141.42.
                                    If RZen = 0.0 And HOrz <> 0.0 And HSl <> 0.0 Then
                                        If HOrz <> 0 Then
                                            RZen = (Math.PI / 2) - Math.Atan(HSl / HOrz)
                                        Else
                                            RZen = 0
                                        End If
                                        ' DSl is replaced by the computed slope distance only in
                                        ' this branch. A slopeDistance attribute keeps its own
                                        ' value when a zenith was given.
                                        DSl = Math.Sqrt((HOrz * HOrz) + (HSl * HSl))
                                    End If
                                End If

                            Case "TargetPoint"
                                If VetTipo(0) = 5 And VetTipo(1) = 5 And xmlFileCad.HasAttributes = True Then
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "name"
                                                NomeP = xmlFileCad.Value
                                                SistemaNomeLeica(NomeP)
                                        End Select
                                    End While
                                    ' The station is found by matching setupID against DescrStaz,
                                    ' which holds the InstrumentSetup id. "ERROR" is used when no
                                    ' station matches.
                                    NomeBase = "ERROR"
                                    ' The first station whose DescrStaz equals the setup id wins.
                                    ' The search starts at 1 because slot 0 is unused.
                                    For u = 1 To Libretto.LibStaz.GetUpperBound(0)
                                        If Libretto.LibStaz(u).DescrStaz = Note Then
                                            NomeBase = Libretto.LibStaz(u).NomeStaz
                                            Exit For
                                        End If
                                    Next
                                    ' The station is found or created by base name and setup id,
                                    ' so observations from setups of the same station name but
                                    ' different ids can go to different stations.
                                    Staz = idStazioneConIdLeica(NomeBase, Note, NuPu)
                                    ' All seven arrays must be resized together, so that index
                                    ' NuPu addresses the same observation in each.
                                    NuPu += 1
                                    ReDim Preserve Libretto.LibStaz(Staz).NomePtoRil(NuPu)
                                    ReDim Preserve Libretto.LibStaz(Staz).AzimPtoRil(NuPu)
                                    ReDim Preserve Libretto.LibStaz(Staz).ZenPtoRil(NuPu)
                                    ReDim Preserve Libretto.LibStaz(Staz).HPrPtoRil(NuPu)
                                    ReDim Preserve Libretto.LibStaz(Staz).DistPtoRil(NuPu)
                                    ReDim Preserve Libretto.LibStaz(Staz).DescrPtoRil(NuPu)
                                    ReDim Preserve Libretto.LibStaz(Staz).CodePtoRil(NuPu)
                                    ' The name, angles, distance and target height come from the
                                    ' observation element read just before this target.
                                    Libretto.LibStaz(Staz).NomePtoRil(NuPu) = NomeP
                                    ' Converts radians to gon. For example, π/2 becomes 100 gon.
                                    Libretto.LibStaz(Staz).AzimPtoRil(NuPu) = RAst * 200 / Math.PI
                                    Libretto.LibStaz(Staz).ZenPtoRil(NuPu) = RZen * 200 / Math.PI
                                    Libretto.LibStaz(Staz).DistPtoRil(NuPu) = DSl
                                    Libretto.LibStaz(Staz).HPrPtoRil(NuPu) = StazOrt
                                    Libretto.LibStaz(Staz).DescrPtoRil(NuPu) = "nn"
                                    Libretto.LibStaz(Staz).CodePtoRil(NuPu) = "NN"
                                End If

                            Case "BacksightPoint"
                                If VetTipo(0) = 5 And VetTipo(1) = 5 And xmlFileCad.HasAttributes = True Then
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "name"
                                                NomeP = xmlFileCad.Value
                                                SistemaNomeLeica(NomeP)
                                        End Select
                                    End While
                                    NomeBase = "ERROR"
                                    For u = 1 To Libretto.LibStaz.GetUpperBound(0)
                                        If Libretto.LibStaz(u).DescrStaz = Note Then
                                            NomeBase = Libretto.LibStaz(u).NomeStaz
                                            Exit For
                                        End If
                                    Next
                                    ' Backsights look up the station by name only, unlike
                                    ' TargetPoint, which also passes the setup id.
                                    Staz = idStazione(NomeBase, NuPu)
                                    NuPu = NuPu + 1
                                    ReDim Preserve Libretto.LibStaz(Staz).NomePtoRil(NuPu)
                                    ReDim Preserve Libretto.LibStaz(Staz).AzimPtoRil(NuPu)
                                    ReDim Preserve Libretto.LibStaz(Staz).ZenPtoRil(NuPu)
                                    ReDim Preserve Libretto.LibStaz(Staz).HPrPtoRil(NuPu)
                                    ReDim Preserve Libretto.LibStaz(Staz).DistPtoRil(NuPu)
                                    ReDim Preserve Libretto.LibStaz(Staz).DescrPtoRil(NuPu)
                                    ReDim Preserve Libretto.LibStaz(Staz).CodePtoRil(NuPu)
                                    Libretto.LibStaz(Staz).NomePtoRil(NuPu) = NomeP
                                    Libretto.LibStaz(Staz).AzimPtoRil(NuPu) = RAst * 200 / Math.PI
                                    Libretto.LibStaz(Staz).ZenPtoRil(NuPu) = RZen * 200 / Math.PI
                                    Libretto.LibStaz(Staz).DistPtoRil(NuPu) = DSl
                                    Libretto.LibStaz(Staz).HPrPtoRil(NuPu) = StazOrt
                                    ' "Orientamento" and "OR" mark a backsight. The merge loops
                                    ' below check these markers so that a point description never
                                    ' overwrites them.
                                    Libretto.LibStaz(Staz).DescrPtoRil(NuPu) = "Orientamento"
                                    Libretto.LibStaz(Staz).CodePtoRil(NuPu) = "OR"

                                End If

                            Case "HexagonLandXML"
                                ' Opens the HexagonLandXML section (6). Coordinate system,
                                ' projection and transformation elements are read only while it is
                                ' open.
                                VetTipo(0) = 6

                            Case "CoordinateSystem"
                                ' CoordinateSystem sets slot 1 to 1, the same value as
                                ' Coordinates, which the projection and transformation handlers
                                ' require.
                                VetTipo(1) = 1
                                If xmlFileCad.HasAttributes = True Then
                                    While xmlFileCad.MoveToNextAttribute()
                                        If xmlFileCad.Name = "type" Then
                                            sini = xmlFileCad.Value.ToLower
                                            Select Case sini
                                                Case "1step"
                                                    ' The type attribute is lower-cased first, so any
                                                    ' casing of "1step" or "wgs84" matches. Other types
                                                    ' leave Sist unchanged.
                                                    Sist = 13
                                                Case "wgs84"
                                                    Sist = 2
                                            End Select

                                        End If
                                    End While
                                End If

                            Case "Ellipsoid"

                                ' Ellipsoid, projection and transformation elements require
                                ' VetTipo(0) = 6. Every section element that overwrites slot 0
                                ' (Point, CgPoints, Survey, Units, ObservationGroup) resets it to
                                ' 0 when it closes.
                                If VetTipo(0) = 6 And VetTipo(1) = 1 And xmlFileCad.HasAttributes = True Then
                                    While xmlFileCad.MoveToNextAttribute()
                                        If xmlFileCad.Name = "name" Then

                                            sini = xmlFileCad.Value.ToUpper

                                        End If
                                    End While

                                End If

                            Case "Projection"
                                ' Projection sets slot 2 to 1, and TransverseMercatorProjection
                                ' and UTMProjection require it.
                                VetTipo(2) = 1
                                If xmlFileCad.HasAttributes = True Then
                                    While xmlFileCad.MoveToNextAttribute()
                                        If xmlFileCad.Name = "name" Then

                                            sini = xmlFileCad.Value.ToUpper
                                            Select Case sini
                                                ' Any projection name containing BOAGA or GAUSS maps
                                                ' to 3, and any containing UTM maps to 2. Other
                                                ' names leave Sist unchanged.
                                                Case "GAUSS BOAGA OVEST", "GAUSS BOAGA EST"
                                                    Sist = 3
                                                Case "G-BOAGA F EST", "G-BOAGA F OVEST"
                                                    Sist = 3
                                                Case "UTM WGS84 FUSO32", "UTM WGS84 FUSO33", "UTM WGS84 FUSO34"
                                                    Sist = 2
                                                Case Else
                                                    If sini.IndexOf("BOAGA") >= 0 Then
                                                        Sist = 3
                                                    ElseIf sini.IndexOf("GAUSS") >= 0 Then
                                                        Sist = 3
                                                    ElseIf sini.IndexOf("UTM") >= 0 Then
                                                        Sist = 2
                                                    End If
                                            End Select

                                        End If
                                    End While
                                End If

                            Case "ProjectedTransformation"
                                ' ProjectedTransformation sets slot 2 to 2 and
                                ' Hybrid3DTransformation sets slot 3 to 1. The Helmert, 1D and
                                ' common-point elements need both.
                                VetTipo(2) = 2

                            Case "Hybrid3DTransformation"
                                VetTipo(3) = 1

                            Case "TransverseMercatorProjection"
                                If VetTipo(0) = 6 And VetTipo(1) = 1 _
                                    And VetTipo(2) = 1 And xmlFileCad.HasAttributes = True Then
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "phi0"
                                                ' RotCoo receives phi0 and ScaCoo receives lambda0,
                                                ' both in radians. Sist 13 later stores them as the
                                                ' origin point.
                                                RotCoo = Val(xmlFileCad.Value)
                                                RotCoo = FromAngUnitToRad(GK_Deg, RotCoo)

                                            Case "lambda0"
                                                ' lambda0 is converted with the same lat/long unit
                                                ' as phi0.
                                                ScaCoo = Val(xmlFileCad.Value)
                                                ScaCoo = FromAngUnitToRad(GK_Deg, ScaCoo)

                                            Case "scale0"
                                                ' TraCo starts at 1 and keeps that value when scale0
                                                ' is absent.
                                                TraCo = Val(xmlFileCad.Value)

                                        End Select
                                    End While

                                End If

                            Case "UTMProjection"
                                If VetTipo(0) = 6 And VetTipo(1) = 1 _
                                    And VetTipo(2) = 1 And xmlFileCad.HasAttributes = True Then
                                    ' The presence of any attribute is enough: Sist becomes 2
                                    ' whatever the attribute values are.
                                    Sist = 2
                                End If

                            Case "Helmert2DTransformation"
                                If VetTipo(0) = 6 And VetTipo(1) = 1 _
                                    And VetTipo(2) = 2 And VetTipo(3) = 1 And xmlFileCad.HasAttributes = True Then
                                    ' Qx is set before the attributes are read, so a Helmert
                                    ' element with none of the listed attributes still enables the
                                    ' transformation, with zero rotation and scale.
                                    Qx = True
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "rotation"
                                                RotTras = Val(xmlFileCad.Value)
                                                ' The rotation is converted with the observation
                                                ' angle unit, and not with the lat/long unit used
                                                ' for phi0 and lambda0.
                                                RotTras = FromAngUnitToRad(AngUni, RotTras)

                                            Case "shiftdX"
                                                ' shiftdX is stored as the Y translation and shiftdY
                                                ' as the X translation.
                                                TraCoY = Val(xmlFileCad.Value)

                                            Case "shiftdY"
                                                TraCoX = Val(xmlFileCad.Value)

                                            Case "scale"
                                                ' The scale is used as read, as a factor and not in
                                                ' parts per million. A scale of 0 would make the
                                                ' later inversion divide by zero.
                                                ScaTras = Val(xmlFileCad.Value)
                                        End Select
                                    End While
                                End If

                            Case "Approx1DTransformation"
                                If VetTipo(0) = 6 And VetTipo(1) = 1 _
                                    And VetTipo(2) = 2 And VetTipo(3) = 1 And xmlFileCad.HasAttributes = True Then
                                    IdSt = 0
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "parA"
                                                ' parA, parB, parC, X0 and Y0 are not cleared before
                                                ' reading, so an element that lacks one keeps the
                                                ' value from an earlier Approx1DTransformation.
                                                m11 = Val(xmlFileCad.Value)

                                            Case "parB"
                                                m12 = Val(xmlFileCad.Value)

                                            Case "parC"
                                                m13 = Val(xmlFileCad.Value)

                                            Case "X0"
                                                posx = Val(xmlFileCad.Value)

                                            Case "Y0"
                                                posy = Val(xmlFileCad.Value)
                                        End Select
                                    End While
                                    ' When all three plane parameters are 0, TraCoZ keeps any
                                    ' earlier value, or 0 if none was read.
                                    If (m11 <> 0 Or m12 <> 0 Or m13 <> 0) Then
                                        ' The height offset is the 1D plane evaluated at the
                                        ' reference point (X0, Y0). For example, parA = 0.001,
                                        ' parB = 0, parC = 2 at X0 = 1000 gives 3.
                                        TraCoZ = posx * m11 + posy * m12 + m13
                                    End If
                                End If

                            Case "CommonPointPair"
                                If VetTipo(0) = 6 And VetTipo(1) = 1 _
                                    And VetTipo(2) = 2 And VetTipo(3) = 1 And xmlFileCad.HasAttributes = True Then
                                    ' Grows three parallel arrays together, so index IdArr is the
                                    ' same pair in each. Slot 0 is unused.
                                    IdArr += 1
                                    ReDim Preserve Co3dIn(IdArr)
                                    ReDim Preserve Co3dFin(IdArr)
                                    ReDim Preserve PunIn(IdArr)
                                    ' The name starts empty, so the first of systemAPtId or
                                    ' uniqueIDA that appears sets it.
                                    PunIn(IdArr) = ""
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "systemAX"
                                                ' System A values are geocentric X, Y, Z. After
                                                ' parsing they are converted to latitude, longitude
                                                ' and height.
                                                Co3dIn(IdArr).x = Val(xmlFileCad.Value)

                                            Case "systemAY"
                                                Co3dIn(IdArr).y = Val(xmlFileCad.Value)

                                            Case "systemAZ"
                                                Co3dIn(IdArr).z = Val(xmlFileCad.Value)

                                            Case "systemBEasting"
                                                ' System B values are grid easting, northing and
                                                ' height. They are stored unchanged in
                                                ' Inquadramenti.
                                                Co3dFin(IdArr).x = Val(xmlFileCad.Value)

                                            Case "systemBNorthing"
                                                Co3dFin(IdArr).y = Val(xmlFileCad.Value)

                                            Case "systemBHeight"
                                                Co3dFin(IdArr).z = Val(xmlFileCad.Value)

                                            Case "systemAPtId"

                                                sini = xmlFileCad.Value
                                                ' The first id seen, from either systemAPtId or
                                                ' uniqueIDA, names the pair.
                                                If PunIn(IdArr) = "" Then PunIn(IdArr) = sini

                                            Case "uniqueIDA"
                                                sini = xmlFileCad.Value
                                                If PunIn(IdArr) = "" Then PunIn(IdArr) = sini

                                        End Select
                                    End While
                                End If

                            Case "PlanFeature"
                                If xmlFileCad.HasAttributes = True Then

                                    sini = ""
                                    IdEnt = ""
                                    NomFil = ""
                                    IdFeature = ""
                                    ' lineColor holds an HTML colour and lineStyle a line style
                                    ' name, applied through the two Attribuisci helpers below.
                                    While xmlFileCad.MoveToNextAttribute()
                                        'Return the attributes for each item.
                                        Select Case xmlFileCad.Name
                                            Case "name"
                                                IdEnt = xmlFileCad.Value

                                            Case "lineColor"
                                                NomFil = xmlFileCad.Value
                                            Case "lineStyle"
                                                IdFeature = xmlFileCad.Value


                                        End Select
                                    End While
                                    ' Exit Select leaves only the element-name Select. The
                                    ' depth-stack checks and the empty-element pop after it still
                                    ' run for this node.
                                    If IdEnt = "" Then Exit Select

                                    VetTipo(1) = 6
                                    ' Returns the index of an existing entity with this name, or
                                    ' -1. A feature whose name repeats adds its geometry to the
                                    ' entity already created.
                                    TrovaIndiceEntByid(IdEnt, ind1)
                                    ' -1 means no entity with this name exists yet, so a new open
                                    ' polyline (Flag 0) is created. Parcels below are created
                                    ' closed with Flag 1.
                                    If ind1 = -1 Then
                                        nEntCAD += 1
                                        ReDim Preserve EntCAD(nEntCAD)
                                        ' The vertex list starts with only slot 0.
                                        ' AggiungiPuntoEntCAD grows it as points are added.
                                        ReDim EntCAD(nEntCAD).ListPoint(0)
                                        EntCAD(nEntCAD).Tipo = 8    'Entità disegnata
                                        EntCAD(nEntCAD).Flag = 0    'Poligono non chiuso
                                        EntCAD(nEntCAD).idEnt = IdEnt
                                        EntCAD(nEntCAD).Numv = 0    'Numero vertici
                                        EntCAD(nEntCAD).Stri = ""   'Altezza punto
                                        EntCAD(nEntCAD).Layer = "" 'Riferimento a layer
                                        ind1 = nEntCAD
                                    End If

                                    If NomFil <> "" Then
                                        ' A LineCode element inside the same feature can later
                                        ' replace this colour and line style.
                                        AttribuisciColoreFromHTML(ind1, NomFil)
                                    End If
                                    ' Exit Select here still keeps the entity in ind1, so
                                    ' following Start/Mid/End points attach to it.
                                    If IdFeature = "" Then Exit Select

                                    ' This style can be replaced by a later LineCode style inside
                                    ' the same feature.
                                    AttribuisciTipoLineaHEXML(ind1, IdFeature)

                                End If

                            Case "Parcel"
                                If xmlFileCad.HasAttributes = True Then

                                    sini = ""
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "name"
                                                sini = xmlFileCad.Value
                                        End Select
                                    End While
                                    ' A Parcel with no name creates no entity, and slot 1 stays as
                                    ' it was, so its geometry is not read as a new entity.
                                    If sini = "" Then Exit Select

                                    VetTipo(1) = 6
                                    TrovaIndiceEntByid(sini, ind1)
                                    ' A parcel name that already exists is not recreated. ind1
                                    ' already points to the existing entity, so its geometry
                                    ' points are added to it.
                                    If ind1 <> -1 Then Exit Select

                                    nEntCAD += 1
                                    ReDim Preserve EntCAD(nEntCAD)
                                    ReDim EntCAD(nEntCAD).ListPoint(0)
                                    EntCAD(nEntCAD).Tipo = 8    'Entità disegnata
                                    ' Flag 1 marks a closed figure, unlike the open PlanFeature
                                    ' polylines.
                                    EntCAD(nEntCAD).Flag = 1
                                    EntCAD(nEntCAD).idEnt = sini
                                    EntCAD(nEntCAD).Numv = 0    'Numero vertici
                                    EntCAD(nEntCAD).Stri = ""   'Altezza punto
                                    EntCAD(nEntCAD).Layer = "" 'Riferimento a layer
                                    ind1 = nEntCAD

                                End If

                            Case "CoordGeom"
                                ' Geometry is read only inside a PlanFeature or Parcel that got a
                                ' name, where slot 1 is 6.
                                If VetTipo(1) = 6 Then
                                    VetTipo(2) = 4

                                End If
                            Case "Line"
                                If VetTipo(2) = 4 Then
                                    ' Line, IrregularLine and Curve all set slot 3 to 2. That is
                                    ' the only state in which Start, Center, Mid and End points
                                    ' are added.
                                    VetTipo(3) = 2

                                End If
                            Case "IrregularLine"
                                If VetTipo(2) = 4 Then VetTipo(3) = 2
                            Case "Curve"
                                If VetTipo(2) = 4 Then
                                    VetTipo(3) = 2
                                    If ind1 <> -1 Then
                                        ' A Curve turns the entity into type 4 only while it has
                                        ' no vertices yet. A curve that follows line segments
                                        ' leaves type 8 in place.
                                        If EntCAD(ind1).Numv <= 0 Then EntCAD(ind1).Tipo = 4

                                    End If
                                End If
                            ' ind1 is also written by the GPSVector handling. Geometry points go
                            ' to whichever entity ind1 last pointed at, normally the enclosing
                            ' PlanFeature or Parcel.
                            Case "Start"
                                If VetTipo(3) = 2 Then
                                    sini = ""
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "pntRef"
                                                ' Point references are upper-cased, so CAD vertices
                                                ' refer to point names in upper case.
                                                sini = xmlFileCad.Value.ToUpper

                                        End Select
                                    End While
                                    If sini = "" Then Exit Select

                                    ' Each Start, Center, Mid and End reference is added in
                                    ' document order, so for a run of connected lines the shared
                                    ' point appears twice when the previous End and the next Start
                                    ' name the same point.
                                    AggiungiPuntoEntCAD(ind1, sini)
                                End If

                            Case "Center"
                                If VetTipo(3) = 2 Then
                                    sini = ""
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "pntRef"
                                                sini = xmlFileCad.Value.ToUpper

                                        End Select
                                    End While
                                    If sini = "" Then Exit Select

                                    AggiungiPuntoEntCAD(ind1, sini)
                                End If

                            Case "Mid"
                                If VetTipo(3) = 2 Then
                                    sini = ""
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "pntRef"
                                                sini = xmlFileCad.Value.ToUpper

                                        End Select
                                    End While
                                    If sini = "" Then Exit Select

                                    AggiungiPuntoEntCAD(ind1, sini)
                                End If

                            Case "End"
                                If VetTipo(3) = 2 Then
                                    sini = ""
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "pntRef"
                                                sini = xmlFileCad.Value.ToUpper

                                        End Select
                                    End While
                                    If sini = "" Then Exit Select

                                    AggiungiPuntoEntCAD(ind1, sini)
                                End If

                            Case "LineCode"
                                ' LineCode applies its attributes to the current entity in
                                ' attribute order, so if the element repeats style or color, the
                                ' last one wins.
                                If VetTipo(1) = 6 Then
                                    sini = ""
                                    While xmlFileCad.MoveToNextAttribute()
                                        Select Case xmlFileCad.Name
                                            Case "style"
                                                sini = xmlFileCad.Value
                                                AttribuisciTipoLineaHEXML(ind1, sini)

                                            Case "color"
                                                sini = xmlFileCad.Value
                                                AttribuisciColoreFromHTML(ind1, sini)

                                        End Select
                                    End While
                                End If
                        End Select

                        ' This second pass reads attributes only when the first Select has not
                        ' already walked them. When the reader sits on the last attribute,
                        ' MoveToNextAttribute returns False and the loop body never runs.
                        If NuPiaE >= 3 Then
                            ' Requires a depth of at least 3 because the image check reads two
                            ' levels above the current element.
                            Select Case NuDim(NuPiaE)
                                Case "GPSQCInfoLevel2"
                                    ' Indice here is the rover that GPSVector selected through
                                    ' setupID_B, so this covariance goes to the second point of
                                    ' the vector.
                                    If NuDim(NuPiaE - 1) = "GPSVector" And Indice > 0 And xmlFileCad.HasAttributes = True Then
                                        While xmlFileCad.MoveToNextAttribute()
                                            Select Case xmlFileCad.Name
                                                Case "covarianceXX"
                                                    ArrPGps(Indice).MatrixVarCov(1) = Val(xmlFileCad.Value)
                                                Case "covarianceXY"
                                                    ArrPGps(Indice).MatrixVarCov(2) = Val(xmlFileCad.Value)
                                                Case "covarianceXZ"
                                                    ArrPGps(Indice).MatrixVarCov(3) = Val(xmlFileCad.Value)
                                                Case "covarianceYY"
                                                    ArrPGps(Indice).MatrixVarCov(4) = Val(xmlFileCad.Value)
                                                Case "covarianceYZ"
                                                    ArrPGps(Indice).MatrixVarCov(5) = Val(xmlFileCad.Value)
                                                Case "covarianceZZ"
                                                    ArrPGps(Indice).MatrixVarCov(6) = Val(xmlFileCad.Value)

                                            End Select
                                        End While
                                    End If
                                Case "landxml:DocFileRef" 'orientamenti immagine
                                    ' Images are linked only under Point/OnboardImages, using the
                                    ' uniqueID of the enclosing Point. Lookup does not create a
                                    ' point; a result of 0 or less leaves the image unlinked.
                                    If NuDim(NuPiaE - 1) = "OnboardImages" And NuDim(NuPiaE - 2) = "Point" And xmlFileCad.HasAttributes = True Then
                                        While xmlFileCad.MoveToNextAttribute()
                                            Select Case xmlFileCad.Name
                                                Case "name"
                                                    ' FileName and BaseName are not cleared per image.
                                                    ' An image with an unlisted fileFormat keeps the
                                                    ' previous extension, or none for the first image.
                                                    FileName = xmlFileCad.Value
                                                Case "fileFormat"
                                                    sini = xmlFileCad.Value
                                                    Select Case sini
                                                        Case "jpg"
                                                            BaseName = ".jpg"
                                                        Case "png"
                                                            BaseName = ".png"
                                                        Case "bmp"
                                                            BaseName = ".bmp"
                                                        Case "tif"
                                                            BaseName = ".tif"
                                                    End Select
                                            End Select
                                        End While
                                        ' NomeP still holds the uniqueID of the enclosing Point,
                                        ' because nothing inside a Point other than the Point
                                        ' itself changes NomeP.
                                        Indice = IndicePuntoGPS(ArrPGps, NomeP, False)
                                        ' The path is the chosen folder, a backslash, the file
                                        ' name and the mapped extension. If the folder dialog was
                                        ' cancelled, the path starts with a bare backslash.
                                        If Indice > 0 Then ArrPGps(Indice).Risorsa = rifRisors & "\" & FileName & BaseName
                                    End If
                            End Select
                        End If
                        ' Empty elements (<x/>) produce no EndElement node, so their level is
                        ' popped here. Otherwise NuPiaE would keep growing and later parent-name
                        ' checks would read the wrong slots.
                        If Ellispro Then
                            NuDim(NuPiaE) = ""
                            NuPiaE += -1
                        End If
                    ' Text nodes are whitespace-free character data. Whitespace between elements
                    ' comes as a separate node type and is skipped.
                    Case XmlNodeType.Text
                        ' Stato is 1 only between the start and end of a CgPoint, so only text
                        ' inside it is parsed as coordinates. A result of all zeros, or text
                        ' outside CgPoints, is not stored.
                        If Stato = 1 Then
                            sini = xmlFileCad.Value

                            'punto lettura coordinate xyz
                            PosLoc = CoordHexml(sini)
                            If (PosLoc.x <> 0 Or PosLoc.y <> 0 Or PosLoc.z <> 0) And VetTipo(0) = 2 _
                                 And NomeP <> "" Then
                                NuPd += 1
                                ReDim Preserve libCgXYZ(NuPd)
                                ' The record takes the name, description and code from the CgPoint
                                ' attributes, which come before its text.
                                libCgXYZ(NuPd).NomePtoRil = NomeP
                                libCgXYZ(NuPd).PosPtoRil = PosLoc
                                libCgXYZ(NuPd).DescrPtoRil = NomeS
                                libCgXYZ(NuPd).CodePtoRil = Code
                            End If
                        End If
                    Case XmlNodeType.EndElement
                        'Display the end of the element.
                        Select Case xmlFileCad.Name
                            Case "Point"
                                ' Closing a section element clears its flag, so later sibling
                                ' elements are no longer read as part of it.
                                VetTipo(0) = 0
                            Case "Coordinates"
                                VetTipo(1) = 0
                            Case "WGS84"
                                VetTipo(2) = 0
                            Case "Local"
                                VetTipo(2) = 0
                            Case "CgPoints"
                                VetTipo(0) = 0
                            Case "CgPoint"
                                ' Runs at the end of CgPoint, so its description, code, date and
                                ' time overwrite whatever the Point section stored under the same
                                ' name. Coordinates are written only when a latitude attribute was
                                ' present, because Aprox is set by latitude and not by longitude.
                                If NomeP <> "" Then
                                    ' The point is created when new. A CgPoint therefore adds a
                                    ' point to ArrPGps even without coordinates, and it is later
                                    ' output only if it has a position.
                                    Indice = IndicePuntoGPS(ArrPGps, NomeP, True)
                                    If Aprox = True Then
                                        ArrPGps(Indice).Lat = Latit
                                        ArrPGps(Indice).Lon = Longit
                                        ArrPGps(Indice).H_Ell = Elli
                                    End If

                                    ArrPGps(Indice).Descr = NomeS
                                    ArrPGps(Indice).Code = Code
                                    ' The date is reformatted to dd/MM/yyyy when valid, while the
                                    ' time is the raw text after "T".
                                    ArrPGps(Indice).DataRil = datamis
                                    ArrPGps(Indice).OraRil = oramis
                                End If
                                ' Closing a CgPoint stops text parsing, so text between CgPoints
                                ' is never read as coordinates.
                                Stato = 0
                            Case "Survey"
                                VetTipo(0) = 0
                            Case "GPSSetup"
                                VetTipo(1) = 0
                            Case "GPSPosition"
                                ' Clearing slot 2 disables the quality elements until the next
                                ' GPSPosition.
                                VetTipo(2) = 0

                            Case "Units"
                                VetTipo(0) = 0

                            Case "ObservationGroup"
                                ' Inside a Survey the section goes back to the Survey, so the GPS elements
                                ' after the observations are still read.
                                If NuDim(NuPiaE - 1) = "Survey" Then VetTipo(0) = 3 Else VetTipo(0) = 0

                            Case "RawObservation", "Backsight"
                                VetTipo(1) = 0
                                ' Outside a Survey the section keeps its value, so an
                                ' ObservationGroup or a standalone observation stays in section 5
                                ' until its own end tag.
                                If NuDim(NuPiaE - 1) = "Survey" Then VetTipo(0) = 3

                            Case "HexagonLandXML"
                                VetTipo(0) = 0

                            Case "CoordinateSystem"
                                VetTipo(1) = 0

                            Case "Projection"
                                VetTipo(2) = 0

                            Case "ProjectedTransformation"
                                VetTipo(2) = 0

                            Case "Hybrid3DTransformation"
                                VetTipo(3) = 0

                            Case "PlanFeature", "Parcel"
                                VetTipo(1) = 0

                            Case "CoordGeom"
                                VetTipo(2) = 0

                            Case "Line"
                                VetTipo(3) = 0

                            Case "IrregularLine"
                                VetTipo(3) = 0

                            Case "Curve"
                                VetTipo(3) = 0
                            Case "Feature"
                                ' Slot 3 is cleared only for the GPS feature codes. Feature never
                                ' sets slot 3 to anything else.
                                If VetTipo(3) = 3 Or VetTipo(3) = 4 Then VetTipo(3) = 0
                        End Select

                        ' Pops the level opened by the matching start element.
                        NuDim(NuPiaE) = ""
                        ' Every EndElement pops one level, matching the push made by its start
                        ' element.
                        NuPiaE = NuPiaE - 1
                End Select
            End While

            ' Runs before the loops below, which group points under each base by Reference.
            TrovaReferenceLeica(ArrPGps)
            ' For each base, the rovers that name it as Reference are gathered. A rover whose
            ' Reference matches no base is not added to any base here.
            For Gps = 1 To Libretto.LibGPS.GetUpperBound(0)

                d = 0
                For u = 1 To ArrPGps.GetUpperBound(0)
                    If ArrPGps(u).Reference = Libretto.LibGPS(Gps).NomeStaz Then
                        d = d + 1
                        ' All fourteen rover arrays are resized together to d, so index d is the
                        ' same rover in each.
                        ReDim Preserve Libretto.LibGPS(Gps).NomePtoRil(d)
                        ReDim Preserve Libretto.LibGPS(Gps).BaselinePtoRil(d)
                        ReDim Preserve Libretto.LibGPS(Gps).HAntenna(d)
                        ReDim Preserve Libretto.LibGPS(Gps).CodePtoRil(d)
                        ReDim Preserve Libretto.LibGPS(Gps).DescrPtoRil(d)
                        ReDim Preserve Libretto.LibGPS(Gps).Matrice(d)
                        ReDim Preserve Libretto.LibGPS(Gps).Pdop(d)
                        ReDim Preserve Libretto.LibGPS(Gps).Gdop(d)
                        ReDim Preserve Libretto.LibGPS(Gps).Hprec(d)
                        ReDim Preserve Libretto.LibGPS(Gps).Vprec(d)
                        ReDim Preserve Libretto.LibGPS(Gps).NSat(d)
                        ReDim Preserve Libretto.LibGPS(Gps).Qual(d)
                        ReDim Preserve Libretto.LibGPS(Gps).DataRil(d)
                        ReDim Preserve Libretto.LibGPS(Gps).OraRil(d)

                        Libretto.LibGPS(Gps).NomePtoRil(d) = ArrPGps(u).Nome
                        'trasformazione della matrice in stringa
                        Libretto.LibGPS(Gps).Matrice(d) = ArrPGps(u).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," &
                                                ArrPGps(u).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," &
                                                ArrPGps(u).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," &
                                                ArrPGps(u).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," &
                                                ArrPGps(u).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," &
                                                ArrPGps(u).MatrixVarCov(6).ToString.Trim.Replace(",", ".")

                        VerificaMatrice(Libretto.LibGPS(Gps).Matrice(d))
                        Libretto.LibGPS(Gps).Pdop(d) = ArrPGps(u).Pdop
                        Libretto.LibGPS(Gps).Gdop(d) = ArrPGps(u).Gdop
                        Libretto.LibGPS(Gps).DescrPtoRil(d) = ArrPGps(u).Descr
                        Libretto.LibGPS(Gps).CodePtoRil(d) = ArrPGps(u).Code
                        Libretto.LibGPS(Gps).Hprec(d) = ArrPGps(u).H_Prec
                        Libretto.LibGPS(Gps).Vprec(d) = ArrPGps(u).V_Prec
                        Libretto.LibGPS(Gps).NSat(d) = ArrPGps(u).NSat
                        Libretto.LibGPS(Gps).Qual(d) = ArrPGps(u).Qual
                        Libretto.LibGPS(Gps).HAntenna(d) = ArrPGps(u).H_Ant
                        Libretto.LibGPS(Gps).DataRil(d) = ArrPGps(u).DataRil
                        Libretto.LibGPS(Gps).OraRil(d) = ArrPGps(u).OraRil

                        ' The baseline is the rover's geocentric position, with the antenna height
                        ' added to the ellipsoidal height, minus the base's geocentric position.
                        aGeo.GeograficheToGeocentriche(ArrPGps(u).Lat, ArrPGps(u).Lon, ArrPGps(u).H_Ell + ArrPGps(u).H_Ant, 3, PosLoc.x, PosLoc.y, PosLoc.z)
                        ' The base's geocentric position must be filled before this loop. A base
                        ' with no geocentric position gives the rover's absolute coordinates as
                        ' its baseline.
                        Libretto.LibGPS(Gps).BaselinePtoRil(d).x = PosLoc.x - Libretto.LibGPS(Gps).Geocentriche.x
                        Libretto.LibGPS(Gps).BaselinePtoRil(d).y = PosLoc.y - Libretto.LibGPS(Gps).Geocentriche.y
                        Libretto.LibGPS(Gps).BaselinePtoRil(d).z = PosLoc.z - Libretto.LibGPS(Gps).Geocentriche.z
                    End If
                Next u
                ' Runs once per base after its rovers are added, even when the base got none.
                ModificaDataOraInizioFine(Gps)

            Next

            ' Inserimento delle coordinate globali 
            LatLong = 0

            For u = 1 To ArrPGps.GetUpperBound(0)
                ' Points with no reference and a latitude or longitude are stored as standalone
                ' geographic positions. Their ellipsoidal height includes the antenna height.
                If ArrPGps(u).Reference = "" And (ArrPGps(u).Lat <> 0 Or ArrPGps(u).Lon <> 0) Then
                    LatLong = LatLong + 1
                    ReDim Preserve Libretto.LibLatLong(LatLong)

                    Libretto.LibLatLong(LatLong).NomePtoRil = ArrPGps(u).Nome
                    Libretto.LibLatLong(LatLong).LatPtoRil = ArrPGps(u).Lat
                    Libretto.LibLatLong(LatLong).LongPtoRil = ArrPGps(u).Lon
                    Libretto.LibLatLong(LatLong).HEllPtoRil = ArrPGps(u).H_Ell + ArrPGps(u).H_Ant
                    Libretto.LibLatLong(LatLong).HAnt = ArrPGps(u).H_Ant
                    Libretto.LibLatLong(LatLong).DescrPtoRil = ArrPGps(u).Descr
                    Libretto.LibLatLong(LatLong).CodePtoRil = ArrPGps(u).Code
                    Libretto.LibLatLong(LatLong).PDop = ArrPGps(u).Pdop
                    Libretto.LibLatLong(LatLong).GDop = ArrPGps(u).Gdop
                    Libretto.LibLatLong(LatLong).HPrec = ArrPGps(u).H_Prec
                    Libretto.LibLatLong(LatLong).VPrec = ArrPGps(u).V_Prec
                    Libretto.LibLatLong(LatLong).NSat = ArrPGps(u).NSat
                    Libretto.LibLatLong(LatLong).DataRil = ArrPGps(u).DataRil
                    Libretto.LibLatLong(LatLong).OraRil = ArrPGps(u).OraRil
                    Libretto.LibLatLong(LatLong).Matrice = ArrPGps(u).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," &
                                                ArrPGps(u).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," &
                                                ArrPGps(u).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," &
                                                ArrPGps(u).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," &
                                                ArrPGps(u).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," &
                                                ArrPGps(u).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                    VerificaMatrice(Libretto.LibLatLong(LatLong).Matrice)
                End If
            Next
            'Trasformazione in XYZ e scrittura nella struttura dati finale
            Xyz = 0
            For u = 1 To ArrPGps.GetUpperBound(0)
                ' Any point with a non-zero grid position is output, whether or not it also has
                ' geographic coordinates or a base.
                If ArrPGps(u).PosLoc.x <> 0 Or ArrPGps(u).PosLoc.y <> 0 Or ArrPGps(u).PosLoc.z <> 0 Then

                    Xyz = Xyz + 1
                    ReDim Preserve Libretto.LibXYZ(Xyz)
                    Libretto.LibXYZ(Xyz).NomePtoRil = ArrPGps(u).Nome
                    Libretto.LibXYZ(Xyz).PosPtoRil = ArrPGps(u).PosLoc
                    Libretto.LibXYZ(Xyz).DescrPtoRil = ArrPGps(u).Descr
                    Libretto.LibXYZ(Xyz).CodePtoRil = ArrPGps(u).Code
                End If
            Next
            ' CgPoint coordinates are appended after the grid points, at indices Xyz+1 to
            ' Xyz+NuPd, and are copied as whole records.
            If NuPd > 0 Then
                ' LibXYZ already holds Xyz filled entries, so this resize keeps them and makes
                ' room for the NuPd CgPoint records.
                ReDim Preserve Libretto.LibXYZ(Xyz + NuPd)
                For u = 1 To NuPd
                    Libretto.LibXYZ(Xyz + u) = libCgXYZ(u)
                Next
                Xyz = Xyz + NuPd
            End If

            ' The first case-insensitive name match wins. A non-empty description or code that is
            ' not "nn" replaces the observation's value, except on backsight entries.
            For Staz = 1 To Libretto.LibStaz.GetUpperBound(0)
                ' The station counter Staz is reused as the loop variable, so its value from
                ' parsing is no longer needed.
                For NuPu = 1 To Libretto.LibStaz(Staz).NomePtoRil.GetUpperBound(0)
                    For u = 1 To ArrPGps.GetUpperBound(0)
                        If Libretto.LibStaz(Staz).NomePtoRil(NuPu).ToUpper = ArrPGps(u).Nome.ToUpper Then
                            ' The placeholder code "NN" is lower-cased to "nn" before comparison,
                            ' so it never overwrites an observation value either.
                            If ArrPGps(u).Descr <> "" And ArrPGps(u).Descr.ToLower <> "nn" Then
                                If Libretto.LibStaz(Staz).DescrPtoRil(NuPu) <> "Orientamento" Then
                                    Libretto.LibStaz(Staz).DescrPtoRil(NuPu) = ArrPGps(u).Descr
                                End If

                            End If
                            If ArrPGps(u).Code <> "" And ArrPGps(u).Code.ToLower <> "nn" Then
                                If Libretto.LibStaz(Staz).CodePtoRil(NuPu) <> "OR" Then
                                    Libretto.LibStaz(Staz).CodePtoRil(NuPu) = ArrPGps(u).Code
                                End If
                            End If
                            Exit For
                        End If
                    Next
                Next
            Next
            ' CgPoint values only fill descriptions and codes that are still empty or "nn". They
            ' never replace a value set by the loop above.
            For Staz = 1 To Libretto.LibStaz.GetUpperBound(0)
                For NuPu = 1 To Libretto.LibStaz(Staz).NomePtoRil.GetUpperBound(0)
                    For u = 1 To libCgXYZ.GetUpperBound(0)
                        If Libretto.LibStaz(Staz).NomePtoRil(NuPu).ToUpper = libCgXYZ(u).NomePtoRil.ToUpper Then
                            ' The description is filled when it is blank or the placeholder, and
                            ' only from a non-empty CgPoint value. The first CgPoint with a
                            ' matching name is used.
                            If libCgXYZ(u).DescrPtoRil <> "" And (Libretto.LibStaz(Staz).DescrPtoRil(NuPu).Trim = "" Or Libretto.LibStaz(Staz).DescrPtoRil(NuPu).ToLower = "nn") Then
                                If Libretto.LibStaz(Staz).DescrPtoRil(NuPu) <> "Orientamento" Then
                                    Libretto.LibStaz(Staz).DescrPtoRil(NuPu) = libCgXYZ(u).DescrPtoRil
                                End If
                            End If
                            If libCgXYZ(u).CodePtoRil <> "" And (Libretto.LibStaz(Staz).CodePtoRil(NuPu).Trim = "" Or Libretto.LibStaz(Staz).CodePtoRil(NuPu).ToLower = "nn") Then
                                If Libretto.LibStaz(Staz).CodePtoRil(NuPu) <> "OR" Then
                                    Libretto.LibStaz(Staz).CodePtoRil(NuPu) = libCgXYZ(u).CodePtoRil
                                End If
                            End If
                            Exit For
                        End If
                    Next
                Next
            Next

            For Gps = 1 To Libretto.LibGPS.GetUpperBound(0)
                For NuPu = 1 To Libretto.LibGPS(Gps).NomePtoRil.GetUpperBound(0)
                    For u = 1 To ArrPGps.GetUpperBound(0)
                        ' Rover values from ArrPGps replace descriptions and codes copied into
                        ' LibGPS at grouping time, using the same non-empty, non-"nn" rule as for
                        ' stations.
                        If Libretto.LibGPS(Gps).NomePtoRil(NuPu).ToUpper = ArrPGps(u).Nome.ToUpper Then
                            If ArrPGps(u).Descr <> "" And ArrPGps(u).Descr.ToLower <> "nn" Then
                                If Libretto.LibGPS(Gps).DescrPtoRil(NuPu) <> "Orientamento" Or Libretto.LibGPS(Gps).DescrPtoRil(NuPu).ToLower = "nn" Then
                                    Libretto.LibGPS(Gps).DescrPtoRil(NuPu) = ArrPGps(u).Descr
                                End If

                            End If
                            If ArrPGps(u).Code <> "" And ArrPGps(u).Code.ToLower <> "nn" Then
                                If Libretto.LibGPS(Gps).CodePtoRil(NuPu) <> "OR" Or Libretto.LibGPS(Gps).CodePtoRil(NuPu).ToLower = "nn" Then
                                    Libretto.LibGPS(Gps).CodePtoRil(NuPu) = ArrPGps(u).Code
                                End If
                            End If
                            Exit For
                        End If
                    Next
                Next
            Next
            For Gps = 1 To Libretto.LibGPS.GetUpperBound(0)
                For NuPu = 1 To Libretto.LibGPS(Gps).NomePtoRil.GetUpperBound(0)
                    For u = 1 To libCgXYZ.GetUpperBound(0)
                        ' CgPoint values fill only blank or placeholder rover descriptions and
                        ' codes, after the ArrPGps pass above.
                        If Libretto.LibGPS(Gps).NomePtoRil(NuPu).ToUpper = libCgXYZ(u).NomePtoRil.ToUpper Then
                            If libCgXYZ(u).DescrPtoRil <> "" And (Libretto.LibGPS(Gps).DescrPtoRil(NuPu).Trim = "" Or Libretto.LibGPS(Gps).DescrPtoRil(NuPu).ToLower = "nn") Then
                                If Libretto.LibGPS(Gps).DescrPtoRil(NuPu) <> "Orientamento" Then
                                    Libretto.LibGPS(Gps).DescrPtoRil(NuPu) = libCgXYZ(u).DescrPtoRil
                                End If
                            End If
                            If libCgXYZ(u).CodePtoRil <> "" And (Libretto.LibGPS(Gps).CodePtoRil(NuPu).Trim = "" Or Libretto.LibGPS(Gps).CodePtoRil(NuPu).ToLower = "nn") Then
                                If Libretto.LibGPS(Gps).CodePtoRil(NuPu) <> "OR" Then
                                    Libretto.LibGPS(Gps).CodePtoRil(NuPu) = libCgXYZ(u).CodePtoRil
                                End If
                            End If
                            Exit For
                        End If
                    Next
                Next
            Next

            'Gestione delle trasformazioni
            If OpAgg1.Checked Then

                ' Sist keeps the last value set by CoordinateSystem, Projection or UTMProjection.
                ' Without any of them it is 0 and the transformation type becomes 0.
                Select Case Sist
                    Case 2
                        ' RifGPS is 1 for Sist 2 and 3 and 0 for Sist 13. For other values it is
                        ' left unchanged.
                        Libretto.TipoTrasfGPS = 2
                        Libretto.RifGPS = 1
                    Case 3
                        Libretto.TipoTrasfGPS = 3
                        Libretto.RifGPS = 1
                    Case 13
                        Libretto.TipoTrasfGPS = 13
                        ' For Sist 13, a reference point ORIGSR is added with phi0 and lambda0 as
                        ' its coordinates and a zero covariance string.
                        LatLong = LatLong + 1
                        ReDim Preserve Libretto.LibLatLong(LatLong)
                        Libretto.LibLatLong(LatLong).NomePtoRil = "ORIGSR"
                        Libretto.LibLatLong(LatLong).DescrPtoRil = "Origine sistema UTM[VRS]"
                        Libretto.LibLatLong(LatLong).CodePtoRil = "VRS"
                        Libretto.LibLatLong(LatLong).HAnt = 0
                        Libretto.LibLatLong(LatLong).LatPtoRil = RotCoo
                        Libretto.LibLatLong(LatLong).LongPtoRil = ScaCoo
                        Libretto.LibLatLong(LatLong).HEllPtoRil = DifAltSR
                        Libretto.LibLatLong(LatLong).Matrice = "0,0,0,0,0,0"
                        ' The reference point is written with quality 7 and the import time as its
                        ' measurement date and time.
                        Libretto.LibLatLong(LatLong).Qual = 7
                        Libretto.LibLatLong(LatLong).DataRil = Format(Now, "dd/MM/yyyy")
                        Libretto.LibLatLong(LatLong).OraRil = Format(Now, "HH:mm:ss")
                        ' Param1 and Param2 get phi0 and lambda0 in radians, and Param4 gets the
                        ' scale0 value, 1 when absent.
                        Libretto.Param1 = RotCoo
                        Libretto.Param2 = ScaCoo
                        Libretto.Param3 = DifAltSR
                        Libretto.Param4 = TraCo
                        Libretto.FusoUTM = 0
                        Libretto.RifGPS = 0
                    Case Else
                        Libretto.TipoTrasfGPS = 0
                End Select
                ' Qx is True only when a Helmert2DTransformation was read inside
                ' ProjectedTransformation and Hybrid3DTransformation. The reverse transform then
                ' runs over every LibXYZ entry, including the CgPoint coordinates appended above,
                ' so those appends must come first.
                If Qx = True Then
                    ' The transformation parameters are saved in Libretto together with the local
                    ' coordinates that are converted back with them.
                    Libretto.Traslazione.x = TraCoX
                    Libretto.Traslazione.y = TraCoY
                    Libretto.Traslazione.z = TraCoZ
                    Libretto.Rotazione = RotTras
                    Libretto.FattScala = ScaTras

                    For u = 1 To Libretto.LibXYZ.GetUpperBound(0)
                        ' For exactly these two rotation values only the height shift is applied,
                        ' and the plan coordinates stay as read.
                        If Libretto.Rotazione = Math.PI / 2 Or Libretto.Rotazione = 3 * Math.PI / 2 Then
                            Libretto.LibXYZ(u).PosPtoRil.z = Libretto.LibXYZ(u).PosPtoRil.z - Libretto.Traslazione.z
                        Else
                            ' Inverts the plane Helmert model X = Tx + s·(x·cosθ + y·sinθ), Y = Ty
                            ' + s·(y·cosθ − x·sinθ). The divisor Tan·Sin + Cos equals 1/cosθ, so
                            ' posy = ((Y − Ty)·cosθ + (X − Tx)·sinθ) / s. For example, with θ = 0,
                            ' s = 2, Tx = 100, Ty = 50 and a point at X = 300, Y = 150, this gives
                            ' posy = 50 and posx = 100.
                            posy = (Libretto.LibXYZ(u).PosPtoRil.y - Libretto.Traslazione.y + Libretto.LibXYZ(u).PosPtoRil.x _
                            * Math.Tan(Libretto.Rotazione) - Libretto.Traslazione.x * Math.Tan(Libretto.Rotazione)) /
                            ((Math.Tan(Libretto.Rotazione) * Math.Sin(Libretto.Rotazione) + Math.Cos(Libretto.Rotazione)) * Libretto.FattScala)
                            ' Uses the posy just computed, so these two assignments must stay in
                            ' this order. Both divide by cosθ·FattScala, so cosθ and the scale
                            ' must not be zero.
                            posx = Libretto.LibXYZ(u).PosPtoRil.x / (Math.Cos(Libretto.Rotazione) * Libretto.FattScala) -
                               Libretto.Traslazione.x / (Math.Cos(Libretto.Rotazione) * Libretto.FattScala) - posy * Math.Tan(Libretto.Rotazione)
                            Libretto.LibXYZ(u).PosPtoRil.x = posx
                            Libretto.LibXYZ(u).PosPtoRil.y = posy
                            Libretto.LibXYZ(u).PosPtoRil.z = Libretto.LibXYZ(u).PosPtoRil.z - Libretto.Traslazione.z
                        End If
                    Next
                Else
                    ' A scale of 0 means no plane transformation was read.
                    Libretto.FattScala = 0
                End If
                Libretto.TipoAltiGPS = 0
                ' Each common point is stored twice under the same name with the "_PI" suffix. The
                ' system A geocentric coordinates are converted into LibLatLong, and the system B
                ' grid coordinates go into Inquadramenti; the matching names link the pair.
                If IdArr > 0 Then
                    ' The common points are added after the entries already counted in LatLong,
                    ' including ORIGSR when Sist is 13.
                    ReDim Preserve Libretto.LibLatLong(LatLong + IdArr)
                    For u = 1 To IdArr
                        Libretto.LibLatLong(LatLong + u).NomePtoRil = PunIn(u) & "_PI"
                        ' Latit, Longit and Elli are reused as outputs, so their values from
                        ' parsing are overwritten here.
                        aGeo.GeocentricheToGeografiche(Co3dIn(u).x, Co3dIn(u).y, Co3dIn(u).z, 3, Latit, Longit, Elli)

                        Libretto.LibLatLong(LatLong + u).LatPtoRil = Latit
                        Libretto.LibLatLong(LatLong + u).LongPtoRil = Longit
                        Libretto.LibLatLong(LatLong + u).HEllPtoRil = Elli
                        Libretto.LibLatLong(LatLong + u).DescrPtoRil = "Punto inquadramento"
                        Libretto.LibLatLong(LatLong + u).CodePtoRil = "PI"
                        Libretto.LibLatLong(LatLong + u).HAnt = 0
                        Libretto.LibLatLong(LatLong + u).Matrice = "0,0,0,0,0,0"
                        Libretto.LibLatLong(LatLong + u).Qual = 7
                        Libretto.LibLatLong(LatLong + u).DataRil = Format(Now, "dd/MM/yyyy")
                        Libretto.LibLatLong(LatLong + u).OraRil = Format(Now, "HH:mm:ss")
                    Next
                    LatLong = LatLong + IdArr
                    ' Inquadramenti was reset to its empty slot at the start, so this makes it
                    ' hold exactly the IdArr pairs at indices 1 to IdArr.
                    ReDim Preserve Libretto.Inquadramenti(IdArr)
                    For u = 1 To IdArr
                        Libretto.Inquadramenti(u).NomePto = PunIn(u) & "_PI"
                        Libretto.Inquadramenti(u).PosPto = Co3dFin(u)
                    Next
                    ' Counting these pairs keeps the import from being reported as empty when only
                    ' common points were read.
                    Xyz = Xyz + IdArr
                End If

            Else
                Libretto.TipoTrasfGPS = 0
            End If

        Catch ex As Exception
            ' Any exception ends the import with a message and False, and the steps after the Try
            ' are not run.
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' The reader is closed here and also on the success path, so the file is released in
            ' both cases.
            xmlFileCad.Close()
            Return False
        End Try
        ' The title is stored only after parsing succeeds. On failure Libretto keeps the arrays
        ' filled so far, but not the new title.
        Libretto.Titolo = Titolo
        xmlFileCad.Close()

        ' Local coordinates are discarded after any transformation has been applied to them.
        If OpAgg2.Checked = False Then
            ' Resetting Xyz means that a file with only local coordinates or common points then
            ' counts as empty in the test below.
            Xyz = 0
            ReDim Libretto.LibXYZ(0)
        End If

        ' Fails only when none of the station arrays and counters shows any imported data.
        If (Libretto.LibStaz.GetUpperBound(0) = 0 And Libretto.LibGPS.GetUpperBound(0) = 0 And Allin = 0 And LatLong = 0 And Xyz = 0) Then
            ' On this path the method returns before any clean-up helper or temp-file step runs,
            ' so the CAD and image files from an earlier import stay in place.
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"),
                            Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
            Return False
        End If

        If OpAgg4.Checked Then
            ' Duplicate removal runs before the remaining helpers, so they see the filtered GPS
            ' data.
            EliminaMisureGpsDoppie()
        End If

        ' These four helpers run on every successful import, in this fixed order, on the filled
        ' Libretto.
        SistemaPuntiLatLongSuBase()
        EliminaInquadramentiDoppi()
        ToglieOrientamentiLeica()
        AggiungiVRS()

        ' Stale temporary files are deleted first, so an import that writes no CAD or image data
        ' does not leave the previous import's file behind.
        If System.IO.File.Exists(ThpTempDir & "\cadstrum.tdl") Then System.IO.File.Delete(ThpTempDir & "\cadstrum.tdl")

        If OpAgg5.Checked And nEntCAD > 0 Then
            ' The CAD entities are written only when CAD import is enabled and at least one
            ' PlanFeature or Parcel created an entity.
            MemorizzaFileCAD(ThpTempDir & "\cadstrum.tdl")
        End If

        If System.IO.File.Exists(ThpTempDir & "\respti.tdl") Then System.IO.File.Delete(ThpTempDir & "\respti.tdl")

        If OpAgg6.Checked Then
            ' The image links collected in ArrPGps are written only when image import is enabled.
            ' This is the same option that opened the folder dialog.
            MemorizzaFileRisorse(ArrPGps, ThpTempDir & "\respti.tdl")
        End If
        ' True is returned once the file has parsed without exception and produced at least one
        ' station, base, lat/long or XYZ entry.
        Return True

    End Function




End Class
