' Reads a MagNet XML survey file and loads its GPS positions into the shared Libretto tables. The
' file is parsed with XmlDocument, and every point is first gathered into the local 1-based PtoGPS
' array. Positions that follow a GPSBaseStation are tagged with that base's Station id; when the
' file has no base station, every GPSPosition is read with an empty reference. The array is then
' split three ways: referenced points become baselines under matching Libretto.LibGPS stations,
' unreferenced points with latitude or longitude go to LibLatLong, and points with local NEH go to
' LibXYZ when OpAgg1 is checked. Returns False on any exception during parsing or when no point
' was read, and True after the closing clean-up calls.
Imports System.IO
Imports Microsoft.Win32
Imports NorbeRix
Imports System.Data.SQLite
Imports System.Drawing.Drawing2D
Imports System.Globalization
Imports Newtonsoft.Json
Imports Language.Lingue.ModGlobalTranslate
Imports EvreRia.MyCommonControls
Imports MediaDevices
Imports ConfigLib
Imports System.Drawing.Text
Imports ConfigLib.Measures
Imports System.Xml
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns False after showing a message box, either when anything inside the parsing Try
    ''' throws or when no table received points. On success, Libretto holds the new tables plus the
    ''' title and notes built below.
    ''' </summary>
    Private Function Importa_MagNetXML(FileStrum As String) As Boolean
        Dim i As Integer
        Dim NumPuntiGPS As Integer
        Dim ptbase3d As Co3D
        Dim pt3d As Co3D
        ' One converter serves both the base-station positions and, later, each point when its
        ' baseline is built.
        Dim calcGPS As New CalcGPS()
        Dim NumPuntiGeografiche As Short = 0
        Dim j As Short = 0
        Dim NumPuntiAllin As Short = 0
        Dim countpt As Integer = 0
        Dim NumPuntiLatLong As Short = 0
        Dim NumPuntiXYZ As Short = 0
        ' Filled from index 1, like every array in this method. NumPuntiGPS always equals its
        ' upper bound, so later loops can run from 1 to GetUpperBound(0).
        Dim PtoGPS() As PuntoGPS

        ' Every table is cut back to the unused slot 0 before the import, so nothing from a
        ' previous import survives. Even a failed import leaves these tables empty.
        ReDim PtoGPS(0)
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Dim Titolo As String = "MagNet XML"
        ' The note keeps only the text after the last backslash. For "D:\rilievi\campo.xml" that
        ' is "campo.xml". With no backslash, LastIndexOf gives -1, the start index becomes 0, and
        ' the whole string is kept.
        Dim Annotazioni As String = "Importazione file MagNet xml" & vbCrLf & FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)

        ' Codes used below: 1 means degrees, 2 means grads and 4 means radians. Grads is the
        ' default when the file gives no units, gives an unknown value, or the query fails.
        Dim angle_unit As Short = 2

        ' Parallel lookup arrays: the id at an index pairs with the name at the same index, and
        ' both are handed together to DescrizioneDaId for every point.
        Dim codeIds() As String
        Dim codeNames() As String

        Try
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(FileStrum)

            ' Every XPath query below uses the tps prefix, so this manager must bind it. Outside
            ' the two small inner Try blocks, a query failure lands in the outer Catch and aborts
            ' the import.
            Dim nsMgr As XmlNamespaceManager = GetNamespaceManager(xmlDoc)

            Dim UnitsNode As XmlNode
            Try
                UnitsNode = xmlDoc.DocumentElement.SelectSingleNode("//tps:Units", nsMgr)
                If UnitsNode IsNot Nothing Then
                    ' The fallback text matches no Case, so a missing AngleUnits element leaves
                    ' angle_unit at 2, just as an unrecognised value does.
                    Dim angleunits As String = If(UnitsNode.SelectSingleNode("tps:AngleUnits", nsMgr)?.InnerText, "Unità di angolo non disponibile")
                    Select Case angleunits
                        Case "dec_deg"
                            angle_unit = 1
                        Case "grads"
                            angle_unit = 2
                        Case "radians"
                            angle_unit = 4
                    End Select
                End If
            Catch ex As Exception
                ' Resets to grads if the units query throws, so a bad Units section does not stop
                ' the import.
                angle_unit = 2
            End Try
            Try
                Dim CodeNodes As XmlNodeList
                CodeNodes = xmlDoc.DocumentElement.SelectNodes("//tps:CodeDescriptions/tps:CodeDescription", nsMgr)
                ' Sizing to Count gives Count + 1 slots, and index 0 is left unused. For example,
                ' three CodeDescription nodes give indices 0..3, filled at 1, 2 and 3 by idx.
                ReDim codeIds(CodeNodes.Count)
                ReDim codeNames(CodeNodes.Count)
                Dim idx As Integer = 1
                For Each codice As XmlNode In CodeNodes
                    Dim CodeId As String
                    ' A missing id or Name is stored as "nn", so both arrays keep one entry per
                    ' node and stay aligned.
                    CodeId = codice.Attributes("id")?.Value
                    If CodeId IsNot Nothing Then
                        codeIds(idx) = CodeId
                    Else
                        codeIds(idx) = "nn"
                    End If
                    Dim CodeName As XmlNode
                    CodeName = codice.SelectSingleNode("tps:Name", nsMgr)
                    If CodeName IsNot Nothing Then
                        codeNames(idx) = CodeName.InnerText
                    Else
                        codeNames(idx) = "nn"
                    End If
                    idx = idx + 1
                Next
            Catch ex As Exception
                ' On failure, both arrays drop back to the empty slot 0. DescrizioneDaId then
                ' receives arrays with no real entries.
                ReDim codeIds(0)
                ReDim codeNames(0)
            End Try


            ' Seleziona tutti i nodi "GPSBaseStation"
            Dim GpsBaseNodes As XmlNodeList
            ' The count of these base nodes decides which of the two reading branches below runs.
            ' The branches are exclusive: one runs when there is at least one base, the other when
            ' there is none.
            GpsBaseNodes = xmlDoc.DocumentElement.SelectNodes("//tps:GPSBaseStation", nsMgr)
            If GpsBaseNodes.Count > 0 Then
                For Each GpsBase As XmlNode In GpsBaseNodes
                    Dim statnode As XmlNode
                    ' If a base has no Station child, statnode is Nothing and the next line
                    ' throws. The outer Catch then ends the whole import with False.
                    statnode = GpsBase.SelectSingleNode("tps:Station", nsMgr)
                    Dim RefName As String
                    ' This id is later compared with Libretto.LibGPS(j).NomeStaz to attach the
                    ' points to a station. Without an id attribute it stays Nothing, which Visual
                    ' Basic string comparison treats as "". Those points then go to the lat/long
                    ' table instead of the baseline table.
                    RefName = statnode.Attributes("id")?.Value
                    Dim lat As String
                    Dim lon As String
                    Dim height As String
                    lat = If(GpsBase.SelectSingleNode("tps:Station/tps:Position/tps:BLH/tps:Latitude", nsMgr)?.InnerText, "")
                    lon = If(GpsBase.SelectSingleNode("tps:Station/tps:Position/tps:BLH/tps:Longitude", nsMgr)?.InnerText, "")
                    height = If(GpsBase.SelectSingleNode("tps:Station/tps:Position/tps:BLH/tps:Height", nsMgr)?.InnerText, "")
                    ' Val parses only a dot as the decimal mark and stops at the first character
                    ' it cannot read. "45,123" would give 45, so commas are turned into dots
                    ' first. An empty string, from a missing element, gives 0.
                    Dim Lat_ As Double = Val(lat.Replace(",", "."))
                    Dim Lon_ As Double = Val(lon.Replace(",", "."))
                    Dim H_ellips As Double = Val(height.Replace(",", "."))
                    ' Radians (4) need no change. For grads, 200 grads equal pi radians, so 50
                    ' grads × pi / 200 ≈ 0.7854. For degrees, 45° × pi / 180 gives the same value.
                    If angle_unit = 1 Then
                        Lat_ = Lat_ * Math.PI / 180 ' Converte in radianti
                        Lon_ = Lon_ * Math.PI / 180 'converte in radianti
                    ElseIf angle_unit = 2 Then
                        Lat_ = Lat_ * Math.PI / 200 'converte in radianti
                        Lon_ = Lon_ * Math.PI / 200
                    End If
                    ' The base is converted to geocentric X, Y, Z once and written into ptbase3d.
                    ' Each of its positions then stores that value as PosBase, which the baseline
                    ' loop checks for zero components.
                    calcGPS.GeograficheToGeocentriche(Lat_, Lon_, H_ellips, 3, ptbase3d.x, ptbase3d.y, ptbase3d.z)
                    Dim node2 As XmlNodeList
                    ' following-sibling only finds GPSPosition elements after this base under the
                    ' same parent, and the count keeps those that come before the next base.
                    ' Positions placed before the base, or inside another element, are not read here.
                    node2 = GpsBase.SelectNodes("following-sibling::tps:GPSPosition[count(preceding-sibling::tps:GPSBaseStation) = " & (GpsBase.SelectNodes("preceding-sibling::tps:GPSBaseStation", nsMgr).Count + 1) & "]", nsMgr)
                    For Each marker As XmlNode In node2
                        Dim CodeNode As XmlNode
                        CodeNode = marker.SelectSingleNode("tps:Station", nsMgr)
                        If CodeNode IsNot Nothing Then
                            Dim Nome_pto As String = If(CodeNode.SelectSingleNode("tps:Name", nsMgr)?.InnerText, "")
                            ' Only a Station with a non-empty Name creates a point. Positions
                            ' without a name are skipped and leave no gap in PtoGPS.
                            If Nome_pto <> "" Then
                                NumPuntiGPS += 1
                                ' The array grows by one element for each accepted position. ReDim
                                ' Preserve keeps the earlier points intact.
                                ReDim Preserve PtoGPS(NumPuntiGPS)
                                ' Six covariance terms use slots 1..6, in the order XX, XY, XZ,
                                ' YY, YZ, ZZ, which is the upper triangle of the 3×3 matrix read
                                ' row by row.
                                ReDim PtoGPS(NumPuntiGPS).MatrixVarCov(6)
                                PtoGPS(NumPuntiGPS).Nome = Nome_pto
                                PtoGPS(NumPuntiGPS).Reference = RefName
                                PtoGPS(NumPuntiGPS).PosBase = ptbase3d
                                Dim HANT As String = If(marker.SelectSingleNode("tps:AntennaHeight", nsMgr)?.InnerText, "")
                                ' The antenna height is read before the coordinates, because the
                                ' ellipsoidal height below adds it.
                                PtoGPS(NumPuntiGPS).H_Ant = Val(HANT.Replace(",", "."))
                                Dim lat_marker As String = If(CodeNode.SelectSingleNode("tps:Position/tps:BLH/tps:Latitude", nsMgr)?.InnerText, "")
                                Dim lon_marker As String = If(CodeNode.SelectSingleNode("tps:Position/tps:BLH/tps:Longitude", nsMgr)?.InnerText, "")
                                Dim height_marker As String = If(CodeNode.SelectSingleNode("tps:Position/tps:BLH/tps:Height", nsMgr)?.InnerText, "")
                                ' Only the latitude text is tested. If the latitude is present but
                                ' the longitude or height is missing, Val("") stores 0 for that
                                ' value. If the latitude is absent, Lat, Lon and H_Ell keep their
                                ' initial values.
                                If lat_marker <> "" Then
                                    PtoGPS(NumPuntiGPS).Lat = Val(lat_marker.Replace(",", "."))
                                    PtoGPS(NumPuntiGPS).Lon = Val(lon_marker.Replace(",", "."))
                                    ' The stored height includes the antenna. For example, a
                                    ' Height of 100.25 with an AntennaHeight of 1.80 gives H_Ell =
                                    ' 102.05.
                                    PtoGPS(NumPuntiGPS).H_Ell = Val(height_marker.Replace(",", ".")) + PtoGPS(NumPuntiGPS).H_Ant
                                    If angle_unit = 1 Then
                                        PtoGPS(NumPuntiGPS).Lat = PtoGPS(NumPuntiGPS).Lat * Math.PI / 180 ' Converte in radianti
                                        PtoGPS(NumPuntiGPS).Lon = PtoGPS(NumPuntiGPS).Lon * Math.PI / 180 'converte in radianti
                                    ElseIf angle_unit = 2 Then
                                        PtoGPS(NumPuntiGPS).Lat = PtoGPS(NumPuntiGPS).Lat * Math.PI / 200 'converte in radianti
                                        PtoGPS(NumPuntiGPS).Lon = PtoGPS(NumPuntiGPS).Lon * Math.PI / 200
                                    End If
                                End If
                                'Carica le coordinate NEH se presenti
                                Dim CoordLocNord, CoordLocEst, CoordLocH As String
                                CoordLocNord = If(marker.SelectSingleNode("tps:PlaneStation/tps:Position/tps:NEH/tps:North", nsMgr)?.InnerText, "")
                                CoordLocEst = If(marker.SelectSingleNode("tps:PlaneStation/tps:Position/tps:NEH/tps:East", nsMgr)?.InnerText, "")
                                CoordLocH = If(marker.SelectSingleNode("tps:PlaneStation/tps:Position/tps:NEH/tps:Height", nsMgr)?.InnerText, "")
                                If CoordLocNord <> "" Then
                                    ' East is stored in x and North in y, so PosLoc holds an
                                    ' easting/northing pair. Presence is judged only from the
                                    ' North text.
                                    PtoGPS(NumPuntiGPS).PosLoc.x = Val(CoordLocEst.Replace(",", "."))
                                    PtoGPS(NumPuntiGPS).PosLoc.y = Val(CoordLocNord.Replace(",", "."))
                                    PtoGPS(NumPuntiGPS).PosLoc.z = Val(CoordLocH.Replace(",", "."))
                                End If
                                Dim TotGpsSat, TotGlonassSat, TotGalileoSat, TotBeiDouSat As String
                                TotGpsSat = If(marker.SelectSingleNode("tps:GPSSats", nsMgr)?.InnerText, "")
                                TotGlonassSat = If(marker.SelectSingleNode("tps:GLONASSSats", nsMgr)?.InnerText, "")
                                TotGalileoSat = If(marker.SelectSingleNode("tps:GalileoSats", nsMgr)?.InnerText, "")
                                TotBeiDouSat = If(marker.SelectSingleNode("tps:BeiDouSats", nsMgr)?.InnerText, "")
                                ' The satellite count is the sum of four constellations, and a
                                ' missing element adds 0. For example, GPS 8, GLONASS 6, Galileo 5
                                ' and no BeiDou give NSat = 19.
                                PtoGPS(NumPuntiGPS).NSat = Val(TotGpsSat.Replace(",", ".")) + Val(TotGlonassSat.Replace(",", ".")) + Val(TotGalileoSat.Replace(",", ".")) + Val(TotBeiDouSat.Replace(",", "."))
                                Dim XX, YY, ZZ, XY, XZ, YZ As String
                                XX = If(marker.SelectSingleNode("tps:CV/tps:XX", nsMgr)?.InnerText, "")
                                YY = If(marker.SelectSingleNode("tps:CV/tps:YY", nsMgr)?.InnerText, "")
                                ZZ = If(marker.SelectSingleNode("tps:CV/tps:ZZ", nsMgr)?.InnerText, "")
                                XY = If(marker.SelectSingleNode("tps:CV/tps:XY", nsMgr)?.InnerText, "")
                                XZ = If(marker.SelectSingleNode("tps:CV/tps:XZ", nsMgr)?.InnerText, "")
                                YZ = If(marker.SelectSingleNode("tps:CV/tps:YZ", nsMgr)?.InnerText, "")
                                ' The terms are stored in the slot order set when MatrixVarCov was
                                ' sized, not in the order they were read. YY is read second but
                                ' lands in slot 4.
                                PtoGPS(NumPuntiGPS).MatrixVarCov(1) = Val(XX.Replace(",", ".")) 'XX
                                PtoGPS(NumPuntiGPS).MatrixVarCov(2) = Val(XY.Replace(",", ".")) 'XY
                                PtoGPS(NumPuntiGPS).MatrixVarCov(3) = Val(XZ.Replace(",", ".")) 'XZ
                                PtoGPS(NumPuntiGPS).MatrixVarCov(4) = Val(YY.Replace(",", ".")) 'YY
                                PtoGPS(NumPuntiGPS).MatrixVarCov(5) = Val(YZ.Replace(",", ".")) 'YZ
                                PtoGPS(NumPuntiGPS).MatrixVarCov(6) = Val(ZZ.Replace(",", ".")) 'ZZ
                                Dim quality As String = If(marker.SelectSingleNode("tps:TypeSolution", nsMgr)?.InnerText, "")
                                ' Only this solution type sets a quality value. Any other text, or
                                ' a missing element, leaves Qual as it was when the point was
                                ' created.
                                If quality = "phase_diff_fixed" Then
                                    PtoGPS(NumPuntiGPS).Qual = 4
                                End If
                                Try
                                    Dim CodiceNode As XmlNode
                                    ' A point without Code/CodeDescription makes CodiceNode
                                    ' Nothing, and reading its Attributes throws. The Catch then
                                    ' gives the point an empty code and an empty description
                                    ' instead of aborting the import.
                                    CodiceNode = marker.SelectSingleNode("tps:Code/tps:CodeDescription", nsMgr)
                                    Dim CodeId As String
                                    CodeId = CodiceNode.Attributes("idRef")?.Value
                                    PtoGPS(NumPuntiGPS).Code = CodeId
                                    PtoGPS(NumPuntiGPS).Descr = DescrizioneDaId(CodeId, codeIds, codeNames)
                                Catch ex As Exception
                                    PtoGPS(NumPuntiGPS).Descr = ""
                                    PtoGPS(NumPuntiGPS).Code = ""
                                End Try
                                Dim DataOra As String
                                DataOra = If(marker.SelectSingleNode("tps:Time", nsMgr)?.InnerText, "")
                                Try
                                    ' RoundtripKind parses ISO 8601 text and keeps its UTC, local
                                    ' or unspecified kind. The date and time are then formatted as
                                    ' separate strings.
                                    Dim dtPunto As DateTime = DateTime.Parse(DataOra, Nothing, System.Globalization.DateTimeStyles.RoundtripKind)
                                    PtoGPS(NumPuntiGPS).DataRil = Format(dtPunto, "dd/MM/yyyy")
                                    PtoGPS(NumPuntiGPS).OraRil = Format(dtPunto, "HH:mm:ss")
                                Catch ex As Exception
                                    ' An empty or unparsable Time is replaced with the computer's
                                    ' current date and time, so every point carries a date.
                                    PtoGPS(NumPuntiGPS).DataRil = Format(Now, "dd/MM/yyyy")
                                    PtoGPS(NumPuntiGPS).OraRil = Format(Now, "HH:mm:ss")
                                End Try
                                Dim Hdop, Vdop, Tdop As String
                                Hdop = If(marker.SelectSingleNode("tps:Dop/tps:HDop", nsMgr)?.InnerText, "")
                                Vdop = If(marker.SelectSingleNode("tps:Dop/tps:VDop", nsMgr)?.InnerText, "")
                                Tdop = If(marker.SelectSingleNode("tps:Dop/tps:TDop", nsMgr)?.InnerText, "")
                                ' The stored Pdop is built from the horizontal and vertical
                                ' values. For example, HDop 0.6 and VDop 0.8 give sqrt(0.36 +
                                ' 0.64) = 1.0.
                                PtoGPS(NumPuntiGPS).Pdop = Math.Sqrt((Val(Hdop.Replace(",", ".")) ^ 2) + (Val(Vdop.Replace(",", ".")) ^ 2))
                                ' TDop is added to the same sum. Continuing the example with TDop
                                ' 2.4 gives sqrt(1.0 + 5.76) = 2.6.
                                PtoGPS(NumPuntiGPS).Gdop = Math.Sqrt((Val(Hdop.Replace(",", ".")) ^ 2) + (Val(Vdop.Replace(",", ".")) ^ 2) + (Val(Tdop.Replace(",", ".")) ^ 2))
                            End If
                        End If
                    Next marker
                Next GpsBase
            End If
            ' This branch runs only when the file has no GPSBaseStation at all. It then takes
            ' every GPSPosition anywhere in the document, whatever its parent.
            If GpsBaseNodes.Count = 0 Then
                Dim GpsPositionNodes As XmlNodeList
                GpsPositionNodes = xmlDoc.DocumentElement.SelectNodes("//tps:GPSPosition", nsMgr)
                For Each marker As XmlNode In GpsPositionNodes
                    Dim CodeNode As XmlNode
                    CodeNode = marker.SelectSingleNode("tps:Station", nsMgr)
                    If CodeNode IsNot Nothing Then
                        Dim Nome_pto As String = If(CodeNode.SelectSingleNode("tps:Name", nsMgr)?.InnerText, "")
                        If Nome_pto <> "" Then
                            NumPuntiGPS += 1
                            ReDim Preserve PtoGPS(NumPuntiGPS)
                            ReDim PtoGPS(NumPuntiGPS).MatrixVarCov(6)
                            PtoGPS(NumPuntiGPS).Nome = Nome_pto
                            ' An empty reference sends these points to the lat/long table later.
                            ' The baseline loop requires a non-empty reference that matches a
                            ' station name.
                            PtoGPS(NumPuntiGPS).Reference = ""
                            ' In this branch ptbase3d is never filled by a conversion.
                            PtoGPS(NumPuntiGPS).PosBase = ptbase3d
                            Dim HANT As String = If(marker.SelectSingleNode("tps:AntennaHeight", nsMgr)?.InnerText, "")
                            PtoGPS(NumPuntiGPS).H_Ant = Val(HANT.Replace(",", "."))
                            Dim lat_marker As String = If(CodeNode.SelectSingleNode("tps:Position/tps:BLH/tps:Latitude", nsMgr)?.InnerText, "")
                            Dim lon_marker As String = If(CodeNode.SelectSingleNode("tps:Position/tps:BLH/tps:Longitude", nsMgr)?.InnerText, "")
                            Dim height_marker As String = If(CodeNode.SelectSingleNode("tps:Position/tps:BLH/tps:Height", nsMgr)?.InnerText, "")
                            If lat_marker <> "" Then
                                PtoGPS(NumPuntiGPS).Lat = Val(lat_marker.Replace(",", "."))
                                PtoGPS(NumPuntiGPS).Lon = Val(lon_marker.Replace(",", "."))
                                PtoGPS(NumPuntiGPS).H_Ell = Val(height_marker.Replace(",", ".")) + PtoGPS(NumPuntiGPS).H_Ant
                                If angle_unit = 1 Then
                                    PtoGPS(NumPuntiGPS).Lat = PtoGPS(NumPuntiGPS).Lat * Math.PI / 180 ' Converte in radianti
                                    PtoGPS(NumPuntiGPS).Lon = PtoGPS(NumPuntiGPS).Lon * Math.PI / 180 'converte in radianti
                                ElseIf angle_unit = 2 Then
                                    PtoGPS(NumPuntiGPS).Lat = PtoGPS(NumPuntiGPS).Lat * Math.PI / 200 'converte in radianti
                                    PtoGPS(NumPuntiGPS).Lon = PtoGPS(NumPuntiGPS).Lon * Math.PI / 200
                                End If
                            End If
                            'Carica le coordinate NEH se presenti
                            Dim CoordLocNord, CoordLocEst, CoordLocH As String
                            CoordLocNord = If(marker.SelectSingleNode("tps:PlaneStation/tps:Position/tps:NEH/tps:North", nsMgr)?.InnerText, "")
                            CoordLocEst = If(marker.SelectSingleNode("tps:PlaneStation/tps:Position/tps:NEH/tps:East", nsMgr)?.InnerText, "")
                            CoordLocH = If(marker.SelectSingleNode("tps:PlaneStation/tps:Position/tps:NEH/tps:Height", nsMgr)?.InnerText, "")
                            If CoordLocNord <> "" Then
                                PtoGPS(NumPuntiGPS).PosLoc.x = Val(CoordLocEst.Replace(",", "."))
                                PtoGPS(NumPuntiGPS).PosLoc.y = Val(CoordLocNord.Replace(",", "."))
                                PtoGPS(NumPuntiGPS).PosLoc.z = Val(CoordLocH.Replace(",", "."))
                            End If
                            Dim TotGpsSat, TotGlonassSat, TotGalileoSat, TotBeiDouSat As String
                            TotGpsSat = If(marker.SelectSingleNode("tps:GPSSats", nsMgr)?.InnerText, "")
                            TotGlonassSat = If(marker.SelectSingleNode("tps:GLONASSSats", nsMgr)?.InnerText, "")
                            TotGalileoSat = If(marker.SelectSingleNode("tps:GalileoSats", nsMgr)?.InnerText, "")
                            TotBeiDouSat = If(marker.SelectSingleNode("tps:BeiDouSats", nsMgr)?.InnerText, "")
                            PtoGPS(NumPuntiGPS).NSat = Val(TotGpsSat.Replace(",", ".")) + Val(TotGlonassSat.Replace(",", ".")) + Val(TotGalileoSat.Replace(",", ".")) + Val(TotBeiDouSat.Replace(",", "."))
                            Dim XX, YY, ZZ, XY, XZ, YZ As String
                            XX = If(marker.SelectSingleNode("tps:CV/tps:XX", nsMgr)?.InnerText, "")
                            YY = If(marker.SelectSingleNode("tps:CV/tps:YY", nsMgr)?.InnerText, "")
                            ZZ = If(marker.SelectSingleNode("tps:CV/tps:ZZ", nsMgr)?.InnerText, "")
                            XY = If(marker.SelectSingleNode("tps:CV/tps:XY", nsMgr)?.InnerText, "")
                            XZ = If(marker.SelectSingleNode("tps:CV/tps:XZ", nsMgr)?.InnerText, "")
                            YZ = If(marker.SelectSingleNode("tps:CV/tps:YZ", nsMgr)?.InnerText, "")
                            PtoGPS(NumPuntiGPS).MatrixVarCov(1) = Val(XX.Replace(",", ".")) 'XX
                            PtoGPS(NumPuntiGPS).MatrixVarCov(2) = Val(XY.Replace(",", ".")) 'XY
                            PtoGPS(NumPuntiGPS).MatrixVarCov(3) = Val(XZ.Replace(",", ".")) 'XZ
                            PtoGPS(NumPuntiGPS).MatrixVarCov(4) = Val(YY.Replace(",", ".")) 'YY
                            PtoGPS(NumPuntiGPS).MatrixVarCov(5) = Val(YZ.Replace(",", ".")) 'YZ
                            PtoGPS(NumPuntiGPS).MatrixVarCov(6) = Val(ZZ.Replace(",", ".")) 'ZZ
                            Dim quality As String = If(marker.SelectSingleNode("tps:TypeSolution", nsMgr)?.InnerText, "")
                            If quality = "phase_diff_fixed" Then
                                PtoGPS(NumPuntiGPS).Qual = 4
                            End If
                            Try
                                Dim CodiceNode As XmlNode
                                CodiceNode = marker.SelectSingleNode("tps:Code/tps:CodeDescription", nsMgr)
                                Dim CodeId As String
                                CodeId = CodiceNode.Attributes("idRef")?.Value
                                PtoGPS(NumPuntiGPS).Code = CodeId
                                PtoGPS(NumPuntiGPS).Descr = DescrizioneDaId(CodeId, codeIds, codeNames)
                            Catch ex As Exception
                                PtoGPS(NumPuntiGPS).Descr = ""
                                PtoGPS(NumPuntiGPS).Code = ""
                            End Try
                            Dim DataOra As String
                            DataOra = If(marker.SelectSingleNode("tps:Time", nsMgr)?.InnerText, "")
                            Try
                                Dim dtPunto As DateTime = DateTime.Parse(DataOra, Nothing, System.Globalization.DateTimeStyles.RoundtripKind)
                                PtoGPS(NumPuntiGPS).DataRil = Format(dtPunto, "dd/MM/yyyy")
                                PtoGPS(NumPuntiGPS).OraRil = Format(dtPunto, "HH:mm:ss")
                            Catch ex As Exception
                                PtoGPS(NumPuntiGPS).DataRil = Format(Now, "dd/MM/yyyy")
                                PtoGPS(NumPuntiGPS).OraRil = Format(Now, "HH:mm:ss")
                            End Try
                            Dim Hdop, Vdop, Tdop As String
                            Hdop = If(marker.SelectSingleNode("tps:Dop/tps:HDop", nsMgr)?.InnerText, "")
                            Vdop = If(marker.SelectSingleNode("tps:Dop/tps:VDop", nsMgr)?.InnerText, "")
                            Tdop = If(marker.SelectSingleNode("tps:Dop/tps:TDop", nsMgr)?.InnerText, "")
                            PtoGPS(NumPuntiGPS).Pdop = Math.Sqrt((Val(Hdop.Replace(",", ".")) ^ 2) + (Val(Vdop.Replace(",", ".")) ^ 2))
                            PtoGPS(NumPuntiGPS).Gdop = Math.Sqrt((Val(Hdop.Replace(",", ".")) ^ 2) + (Val(Vdop.Replace(",", ".")) ^ 2) + (Val(Tdop.Replace(",", ".")) ^ 2))
                        End If
                    End If
                Next marker
            End If

        Catch ex As Exception
            ' Any exception from loading or querying ends up here, including a malformed file or a
            ' base without a Station. The Libretto tables stay as they were reset at the start.
            MessageBox.Show(TradGlob.Traduci("Errore inaspettato nell'importazione del file ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Atenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try

        ' The baseline loop below iterates Libretto.LibGPS, which was cut to slot 0 at the start.
        ' It therefore sees only the stations that exist after this call returns.
        MemorizzaReferenceObsato(PtoGPS)

        ' For each station, the points whose Reference equals the station name are appended to
        ' that station's parallel arrays, using a counter that restarts at 0 for every station.
        For j = 1 To Libretto.LibGPS.GetUpperBound(0)
            countpt = 0
            For i = 1 To PtoGPS.GetUpperBound(0)
                ' A point is taken only if all three PosBase components are non-zero; a single
                ' zero coordinate excludes it. A point whose Reference matches no station name is
                ' written to no table in this method.
                If PtoGPS(i).Reference <> "" And PtoGPS(i).Reference = Libretto.LibGPS(j).NomeStaz And Not PtoGPS(i).PosBase.x = 0 And Not PtoGPS(i).PosBase.y = 0 And Not PtoGPS(i).PosBase.z = 0 Then
                    countpt += 1
                    ' The fourteen parallel arrays grow together to the same upper bound, countpt.
                    ' Index k in each of them therefore describes the same point.
                    ReDim Preserve Libretto.LibGPS(j).NomePtoRil(countpt)
                    ReDim Preserve Libretto.LibGPS(j).BaselinePtoRil(countpt)
                    ReDim Preserve Libretto.LibGPS(j).HAntenna(countpt)
                    ReDim Preserve Libretto.LibGPS(j).CodePtoRil(countpt)
                    ReDim Preserve Libretto.LibGPS(j).DescrPtoRil(countpt)
                    ReDim Preserve Libretto.LibGPS(j).Matrice(countpt)
                    ReDim Preserve Libretto.LibGPS(j).Pdop(countpt)
                    ReDim Preserve Libretto.LibGPS(j).Gdop(countpt)
                    ReDim Preserve Libretto.LibGPS(j).Hprec(countpt)
                    ReDim Preserve Libretto.LibGPS(j).Vprec(countpt)
                    ReDim Preserve Libretto.LibGPS(j).NSat(countpt)
                    ReDim Preserve Libretto.LibGPS(j).Qual(countpt)
                    ReDim Preserve Libretto.LibGPS(j).DataRil(countpt)
                    ReDim Preserve Libretto.LibGPS(j).OraRil(countpt)
                    Libretto.LibGPS(j).NomePtoRil(countpt) = PtoGPS(i).Nome
                    ' The six terms are joined with commas, so any decimal comma a culture writes
                    ' inside a value is changed to a dot first. The six values stay separable, as
                    ' in "0.0001,0,0,0.0002,0,0.0004".
                    Libretto.LibGPS(j).Matrice(countpt) = PtoGPS(i).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & PtoGPS(i).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & PtoGPS(i).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & PtoGPS(i).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & PtoGPS(i).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & PtoGPS(i).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                    ' The matrix string is built first, then passed to VerificaMatrice, just as
                    ' for the lat/long points below.
                    VerificaMatrice(Libretto.LibGPS(j).Matrice(countpt))
                    Libretto.LibGPS(j).Pdop(countpt) = PtoGPS(i).Pdop
                    Libretto.LibGPS(j).Gdop(countpt) = PtoGPS(i).Gdop
                    Libretto.LibGPS(j).DescrPtoRil(countpt) = PtoGPS(i).Descr
                    Libretto.LibGPS(j).CodePtoRil(countpt) = PtoGPS(i).Code
                    Libretto.LibGPS(j).Hprec(countpt) = PtoGPS(i).H_Prec
                    Libretto.LibGPS(j).Vprec(countpt) = PtoGPS(i).V_Prec
                    Libretto.LibGPS(j).NSat(countpt) = PtoGPS(i).NSat
                    Libretto.LibGPS(j).Qual(countpt) = PtoGPS(i).Qual
                    Libretto.LibGPS(j).HAntenna(countpt) = PtoGPS(i).H_Ant
                    Libretto.LibGPS(j).DataRil(countpt) = PtoGPS(i).DataRil
                    Libretto.LibGPS(j).OraRil(countpt) = PtoGPS(i).OraRil
                    ' The point's ellipsoidal height already includes the antenna height, so the
                    ' baseline ends at the antenna position.
                    calcGPS.GeograficheToGeocentriche(PtoGPS(i).Lat, PtoGPS(i).Lon, PtoGPS(i).H_Ell, 3, pt3d.x, pt3d.y, pt3d.z)
                    ' Each baseline component is the point's geocentric value minus the station's
                    ' Geocentriche value. PosBase was used above only for the zero check.
                    Libretto.LibGPS(j).BaselinePtoRil(countpt).x = pt3d.x - Libretto.LibGPS(j).Geocentriche.x
                    Libretto.LibGPS(j).BaselinePtoRil(countpt).y = pt3d.y - Libretto.LibGPS(j).Geocentriche.y
                    Libretto.LibGPS(j).BaselinePtoRil(countpt).z = pt3d.z - Libretto.LibGPS(j).Geocentriche.z
                End If
            Next i
        Next j

        'punti con lat-lon
        NumPuntiLatLong = 0
        For i = 1 To PtoGPS.GetUpperBound(0)
            ' Only unreferenced points are taken here, and a point is accepted if either latitude
            ' or longitude is non-zero. Points tagged with a base are left to the baseline loop,
            ' whether or not it placed them.
            If PtoGPS(i).Reference = "" And (Not PtoGPS(i).Lat = 0 Or Not PtoGPS(i).Lon = 0) Then
                NumPuntiLatLong = NumPuntiLatLong + 1
                ' A separate 1-based counter fills this table, independent of the PtoGPS index.
                ReDim Preserve Libretto.LibLatLong(NumPuntiLatLong)
                Libretto.LibLatLong(NumPuntiLatLong).NomePtoRil = PtoGPS(i).Nome
                Libretto.LibLatLong(NumPuntiLatLong).LatPtoRil = PtoGPS(i).Lat
                Libretto.LibLatLong(NumPuntiLatLong).LongPtoRil = PtoGPS(i).Lon
                Libretto.LibLatLong(NumPuntiLatLong).HEllPtoRil = PtoGPS(i).H_Ell
                Libretto.LibLatLong(NumPuntiLatLong).HAnt = PtoGPS(i).H_Ant
                Libretto.LibLatLong(NumPuntiLatLong).DescrPtoRil = PtoGPS(i).Descr
                Libretto.LibLatLong(NumPuntiLatLong).CodePtoRil = PtoGPS(i).Code
                Libretto.LibLatLong(NumPuntiLatLong).PDop = PtoGPS(i).Pdop
                Libretto.LibLatLong(NumPuntiLatLong).GDop = PtoGPS(i).Gdop
                Libretto.LibLatLong(NumPuntiLatLong).HPrec = PtoGPS(i).H_Prec
                Libretto.LibLatLong(NumPuntiLatLong).VPrec = PtoGPS(i).V_Prec
                Libretto.LibLatLong(NumPuntiLatLong).NSat = PtoGPS(i).NSat
                ' This is the same comma-joined six-term string as for the baselines, so both
                ' tables store the matrix in one format.
                Libretto.LibLatLong(NumPuntiLatLong).Matrice = PtoGPS(i).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & PtoGPS(i).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & PtoGPS(i).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & PtoGPS(i).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & PtoGPS(i).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & PtoGPS(i).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                VerificaMatrice(Libretto.LibLatLong(NumPuntiLatLong).Matrice)
                Libretto.LibLatLong(NumPuntiLatLong).Qual = PtoGPS(i).Qual
                Libretto.LibLatLong(NumPuntiLatLong).DataRil = PtoGPS(i).DataRil
                Libretto.LibLatLong(NumPuntiLatLong).OraRil = PtoGPS(i).OraRil
            End If
        Next i

        'punti XYZ locali
        NumPuntiXYZ = 0
        ' Local coordinates are exported only when this checkbox is ticked. Otherwise LibXYZ keeps
        ' only the empty slot 0.
        If OpAgg1.Checked = True Then
            For i = 1 To PtoGPS.GetUpperBound(0)
                'ricavo le coordinate locali eventuali
                If Not PtoGPS(i).PosLoc.x = 0 Or Not PtoGPS(i).PosLoc.y = 0 Or Not PtoGPS(i).PosLoc.z = 0 Then
                    ' Any non-zero component qualifies a point, whether it has a reference or not.
                    ' A point can therefore appear both here and in a baseline or lat/long table.
                    NumPuntiXYZ = NumPuntiXYZ + 1
                    ReDim Preserve Libretto.LibXYZ(NumPuntiXYZ)
                    Libretto.LibXYZ(NumPuntiXYZ).NomePtoRil = PtoGPS(i).Nome
                    Libretto.LibXYZ(NumPuntiXYZ).PosPtoRil = PtoGPS(i).PosLoc
                    Libretto.LibXYZ(NumPuntiXYZ).DescrPtoRil = PtoGPS(i).Descr
                    Libretto.LibXYZ(NumPuntiXYZ).CodePtoRil = PtoGPS(i).Code
                End If
            Next i
        End If

        ' Title and notes are set before the emptiness check below, so they are already in place
        ' even when the method then returns False.
        Libretto.Titolo = Titolo
        Libretto.Annotazioni = Annotazioni

        ' NumPuntiGPS counts every accepted position, so this failure path is taken only when no
        ' position had a named Station.
        If NumPuntiGeografiche = 0 And NumPuntiGPS = 0 And NumPuntiAllin = 0 And NumPuntiLatLong = 0 And NumPuntiXYZ = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Duplicate removal runs only when OpAgg2 is checked, and only after every table has been
        ' filled.
        If OpAgg2.Checked Then EliminaMisureGpsDoppie()
        ' These two calls run on every successful import, in this order, after the optional
        ' duplicate removal, and before True is returned.
        SistemaPuntiLatLongSuBase()
        AggiungiVRS()
        Return True
    End Function

End Class
