' Imports survey data from two file formats into the shared Libretto collections and, for KML,
' into the EntCAD drawing entities. Both routines first reset every Libretto collection to a
' single slot 0 and append from index 1, so each call replaces what an earlier import left. The
' KML routine streams the XML, tracks whether it is inside a Placemark and which geometry it is
' in, and turns coordinate text into geographic points in radians, plus one polyline per
' coordinates element of a line or polygon that refers to its vertices by generated point names.
' The SRC2 routine reads comma-separated lines, opening a station on each M record and appending
' measured observations to the latest station. Each routine shows a translated message and returns
' False when reading throws or nothing was imported, and returns True otherwise.
Imports System.IO
Imports System.Data.OleDb
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when at least one point reached Libretto.LibLatLong. ListaElem(0) is 1 while
    ''' inside a Placemark and ListaElem(1) holds the geometry kind (1 Point, 2 LineString, 3
    ''' Polygon). TipoElemento tells the next text node what it holds: 1 name, 2 description, 3 to 5
    ''' coordinates of a point, line or polygon.
    ''' </summary>
    Private Function Importa_GoogleKML(ByVal FileStrum As String) As Boolean
        Dim LeggiRigaFile As String
        Dim TipoElemPunto As Short
        Dim TipoElemLinea As Short
        Dim TipoElemPoligono As Short
        Dim TipoElemPPBattuto As Short
        Dim NrRigaFile As Integer
        Dim ContElemPunto As Short
        Dim ContElemLinea As Short
        Dim ContElemPoligono As Short
        Dim ContElemPPBattuto As Short
        Dim ListaElem(4) As Short
        Dim Elemento As Integer
        Dim ElemXML As System.Xml.XmlTextReader
        Dim NomeElemento As String
        Dim TipoElemento As Short
        Dim NomePInire As String
        Dim CodePInire As String
        Dim DescrPInire As String
        Dim UltIndice As Integer
        Dim ContElem As Short
        Dim UltPInire As Integer

        Dim PuntInire As String
        Dim NewIndice As Integer

        Dim ContPInire As Integer

        Dim FileLetto As Boolean
        Dim FileEOF As Boolean

        Dim XDIFF As Single
        Dim YDIFF As Single
        Dim ZDIFF As Single

        Dim ContPuntiSuccess As Integer

        Dim NomePRil As String
        Dim UltLinea As Integer
        Dim KbBytesFile As Integer

        Dim NomeFileSuOut As String


        Dim VettCPk() As String
        Dim KkNumCP As Integer
        Dim ScartaPkkN As Integer

        Dim NumPtiEstratti As Integer
        Dim i As Integer
        Dim PkPosVirg1 As Integer
        Dim PkPosVirg2 As Integer

        ElemXML = New System.Xml.XmlTextReader(FileStrum)
        ' With no resolver, external DTDs or entities named in the file are not fetched, so
        ' parsing depends only on the file itself.
        ElemXML.XmlResolver = Nothing

        TipoElemento = 0
        ContElemLinea = 0
        TipoElemLinea = 0
        TipoElemPunto = 0
        TipoElemPoligono = 0
        TipoElemPPBattuto = 0
        ContElemPunto = 0
        ContElemPoligono = 0
        ContElemPPBattuto = 0
        UltPInire = 0
        ' EntCAD restarts with only slot 0; polylines from this import are appended from index 1,
        ' and UltPInire always holds the last used index.
        ReDim EntCAD(UltPInire)

        ' Every Libretto collection shrinks to one slot, so data from an earlier import is dropped
        ' and new entries start at index 1.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        NomePRil = "Google KML"

        ' Keeps only the part after the last backslash; with no backslash LastIndexOf gives -1, so
        ' the whole string is kept. Example: a\b\site.kml yields site.kml.
        NomeFileSuOut = "File Google KML" & vbCrLf & FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)

        Dim NomePInire1 As String

        ' Defaults for a placemark without a name or description. Description and code return to
        ' these at each Placemark end, while the last name read carries over to the next
        ' placemark.
        NomePInire1 = "NON_TROVATO"
        Dim DescrPInire1 As String
        DescrPInire1 = "nn"

        Dim CodePInire1 As String
        CodePInire1 = "NN"

        Dim NumPuntoInt As Integer
        ' Counter for generated vertex names; it is incremented before use, so the first line or
        ' polygon vertex is named 100, and numbering continues across all geometries in the file.
        NumPuntoInt = 99

        Try
            ' Forward-only pass: element starts set flags, text nodes are read according to those
            ' flags, and element ends clear them. Only these two levels are tracked, so the
            ' Placemark flag stays set through any nested child elements.
            Do While (ElemXML.Read())


                Select Case ElemXML.NodeType
                    Case System.Xml.XmlNodeType.Element
                        Select Case ElemXML.Name
                            Case Is = "Placemark"
                                ListaElem(0) = 1

                            Case Is = "name"
                                ' Names and descriptions count only inside a Placemark, so names
                                ' of folders or of the document itself are ignored.
                                If ListaElem(0) = 1 Then
                                    TipoElemento = 1
                                End If

                            Case Is = "description"
                                If ListaElem(0) = 1 Then
                                    TipoElemento = 2
                                End If


                            ' The geometry kind is set whether or not a Placemark is open;
                            ' coordinates act on it only when both flags agree.
                            Case Is = "Point"
                                ListaElem(1) = 1

                            Case Is = "LineString"
                                ListaElem(1) = 2

                            Case Is = "Polygon"
                                ListaElem(1) = 3

                            ' Coordinates outside a Placemark, or outside Point, LineString and
                            ' Polygon, leave TipoElemento as it was, normally 0, so their text is
                            ' skipped.
                            Case Is = "coordinates"
                                If ListaElem(0) = 1 And ListaElem(1) = 1 Then
                                    TipoElemento = 3
                                ElseIf ListaElem(0) = 1 And ListaElem(1) = 2 Then
                                    TipoElemento = 4
                                ElseIf ListaElem(0) = 1 And ListaElem(1) = 3 Then
                                    TipoElemento = 5
                                End If
                        End Select

                    ' CDATA is handled like text, so a description wrapped in CDATA is read the
                    ' same as plain text.
                    Case System.Xml.XmlNodeType.Text, System.Xml.XmlNodeType.CDATA
                        Select Case TipoElemento
                            Case 1

                                NomePInire1 = ElemXML.Value
                                ' Separators become underscores and the name is upper-cased and
                                ' cut to 30 characters; spaces are replaced before Trim, so Trim
                                ' only removes other whitespace such as line breaks. Example: "
                                ' Pozzo 3;a" becomes "_POZZO_3_A".
                                NomePInire1 = NomePInire1.Replace(" ", "_").Replace(",", "_").Replace(";", "_").Replace("|", "_").ToUpper.Trim
                                If NomePInire1.Length > 30 Then
                                    NomePInire1 = NomePInire1.Substring(0, 30)
                                End If

                            Case 2
                                DescrPInire1 = ElemXML.Value
                                ' The code field is the whole description upper-cased, not a
                                ' separate KML element.
                                CodePInire1 = DescrPInire1.ToUpper


                            Case 3
                                ' A Point gives one LibLatLong entry that keeps the placemark
                                ' name, description and code.
                                PuntInire = ElemXML.Value
                                ContPInire = ContPInire + 1
                                ReDim Preserve Libretto.LibLatLong(ContPInire)
                                Libretto.LibLatLong(ContPInire).NomePtoRil = NomePInire1
                                Libretto.LibLatLong(ContPInire).DescrPtoRil = DescrPInire1
                                Libretto.LibLatLong(ContPInire).CodePtoRil = CodePInire1
                                Libretto.LibLatLong(ContPInire).HAnt = 0
                                Libretto.LibLatLong(ContPInire).Matrice = "0,0,0,0,0,0"
                                Libretto.LibLatLong(ContPInire).Qual = 7 'Importati senza qualifica
                                ' The tuple is split on commas into StrEstr; KML orders a tuple as
                                ' longitude, latitude, altitude, so field 0 feeds longitude and
                                ' field 1 latitude.
                                estrai(",", PuntInire, 3)
                                ' Degrees are stored in radians and altitude as given. Val reads a
                                ' period as decimal separator whatever the system culture and
                                ' gives 0 for text it cannot read. Example: 12.5 degrees becomes
                                ' about 0.2182.
                                StrEstr(0) = StrEstr(0).Replace(vbTab, "").Replace(vbLf, "").Replace(vbCr, "")
                                'Latitudine
                                Libretto.LibLatLong(ContPInire).LatPtoRil = Val(StrEstr(1)) * Math.PI / 180
                                'Longitudine
                                Libretto.LibLatLong(ContPInire).LongPtoRil = Val(StrEstr(0)) * Math.PI / 180
                                'Quota ellissoidica
                                Libretto.LibLatLong(ContPInire).HEllPtoRil = Val(StrEstr(2))


                            Case 4
                                ' The placemark name is not used for lines: every vertex becomes
                                ' its own LibLatLong point named from NumPuntoInt, and the
                                ' polyline lists those names.
                                PuntInire = ElemXML.Value
                                ' Each coordinates element gives one open polyline. ListPoint gets
                                ' an initial 2000-slot buffer, filled from index 1.
                                UltPInire = UltPInire + 1
                                ReDim Preserve EntCAD(UltPInire)
                                ReDim EntCAD(UltPInire).ListPoint(2000)
                                EntCAD(UltPInire).Tipo = 8 'Polilinea
                                ' Flag 0 marks the polyline as open; the polygon branch sets 1.
                                EntCAD(UltPInire).Flag = 0
                                EntCAD(UltPInire).Numv = 0
                                EntCAD(UltPInire).Stri = ""
                                EntCAD(UltPInire).Layer = ""
                                ScartaPkkN = 0
                                'Importare anche tutti i punti che compongono la linea
                                NumPtiEstratti = estrai(" ", PuntInire, 1)
                                For i = 1 To NumPtiEstratti
                                    StrEstr(i - 1) = StrEstr(i - 1).Replace(vbTab, "").Replace(vbLf, "").Replace(vbCr, "")
                                    ' Example: "12.5,41.9,30" has commas at 4 and 9, so longitude
                                    ' is "12.5", latitude is the 4 characters from 5, "41.9", and
                                    ' altitude is "30".
                                    PkPosVirg1 = StrEstr(i - 1).IndexOf(",")
                                    PkPosVirg2 = StrEstr(i - 1).LastIndexOf(",")
                                    ' A token is taken only if it has two different commas; empty
                                    ' tokens from doubled spaces and tuples without altitude are
                                    ' skipped and use up no name.
                                    If PkPosVirg1 >= 0 And PkPosVirg2 >= 0 And PkPosVirg2 > PkPosVirg1 Then
                                        ' The name counter and the point counter advance together
                                        ' only for accepted tuples, so each name placed in
                                        ' ListPoint matches the LibLatLong entry added just before
                                        ' it.
                                        NumPuntoInt = NumPuntoInt + 1
                                        ContPInire = ContPInire + 1
                                        ReDim Preserve Libretto.LibLatLong(ContPInire)
                                        Libretto.LibLatLong(ContPInire).NomePtoRil = NumPuntoInt.ToString.Trim()
                                        Libretto.LibLatLong(ContPInire).DescrPtoRil = DescrPInire1
                                        Libretto.LibLatLong(ContPInire).CodePtoRil = CodePInire1
                                        Libretto.LibLatLong(ContPInire).HAnt = 0
                                        Libretto.LibLatLong(ContPInire).Matrice = "0,0,0,0,0,0"
                                        Libretto.LibLatLong(ContPInire).Qual = 7 'Importati senza qualifica
                                        'Longitudine
                                        Libretto.LibLatLong(ContPInire).LongPtoRil = Val(StrEstr(i - 1).Substring(0, PkPosVirg1)) * Math.PI / 180
                                        'Latitudine
                                        Libretto.LibLatLong(ContPInire).LatPtoRil = Val(StrEstr(i - 1).Substring(PkPosVirg1 + 1, PkPosVirg2 - PkPosVirg1 - 1)) * Math.PI / 180
                                        'Quota ellissoidica
                                        Libretto.LibLatLong(ContPInire).HEllPtoRil = Val(StrEstr(i - 1).Substring(PkPosVirg2 + 1))
                                        ' Numv counts accepted vertices and is also the 1-based
                                        ' index where the next name goes in ListPoint.
                                        EntCAD(UltPInire).Numv = EntCAD(UltPInire).Numv + 1
                                        ' The 2000-slot buffer grows when a line has more vertices,
                                        ' so every vertex is linked into ListPoint.
                                        If EntCAD(UltPInire).Numv > 2000 Then
                                            ReDim Preserve EntCAD(UltPInire).ListPoint(EntCAD(UltPInire).Numv)
                                        End If
                                        ' ListPoint stores the vertex name as text, which is the
                                        ' only link back to the point's coordinates in LibLatLong.
                                        EntCAD(UltPInire).ListPoint(EntCAD(UltPInire).Numv) = NumPuntoInt.ToString.Trim()
                                    End If
                                Next i
                                ' Trims the list so its upper bound equals the vertex count; a
                                ' line with no accepted tuple still leaves an entity with Numv 0
                                ' and only slot 0.
                                ReDim Preserve EntCAD(UltPInire).ListPoint(EntCAD(UltPInire).Numv)

                            ' Every coordinates element inside a Polygon, outer or inner boundary,
                            ' becomes its own closed polyline, built as in the line case and
                            ' sharing the same vertex numbering.
                            Case 5
                                PuntInire = ElemXML.Value
                                UltPInire = UltPInire + 1
                                ReDim Preserve EntCAD(UltPInire)
                                ReDim EntCAD(UltPInire).ListPoint(2000)
                                EntCAD(UltPInire).Tipo = 8 'Polilinea
                                EntCAD(UltPInire).Flag = 1 'chiusa
                                EntCAD(UltPInire).Numv = 0
                                EntCAD(UltPInire).Stri = ""
                                EntCAD(UltPInire).Layer = ""
                                ScartaPkkN = 0
                                'Importare anche tutti i punti che compongono la linea
                                NumPtiEstratti = estrai(" ", PuntInire, 1)
                                For i = 1 To NumPtiEstratti
                                    StrEstr(i - 1) = StrEstr(i - 1).Replace(vbTab, "").Replace(vbLf, "").Replace(vbCr, "")
                                    PkPosVirg1 = StrEstr(i - 1).IndexOf(",")
                                    PkPosVirg2 = StrEstr(i - 1).LastIndexOf(",")
                                    If PkPosVirg1 >= 0 And PkPosVirg2 >= 0 And PkPosVirg2 > PkPosVirg1 Then
                                        NumPuntoInt = NumPuntoInt + 1
                                        ContPInire = ContPInire + 1
                                        ReDim Preserve Libretto.LibLatLong(ContPInire)
                                        Libretto.LibLatLong(ContPInire).NomePtoRil = NumPuntoInt.ToString.Trim()
                                        Libretto.LibLatLong(ContPInire).DescrPtoRil = DescrPInire1
                                        Libretto.LibLatLong(ContPInire).CodePtoRil = CodePInire1
                                        Libretto.LibLatLong(ContPInire).HAnt = 0
                                        Libretto.LibLatLong(ContPInire).Matrice = "0,0,0,0,0,0"
                                        Libretto.LibLatLong(ContPInire).Qual = 7 'Importati senza qualifica
                                        'Longitudine
                                        Libretto.LibLatLong(ContPInire).LongPtoRil = Val(StrEstr(i - 1).Substring(0, PkPosVirg1)) * Math.PI / 180
                                        'Latitudine
                                        Libretto.LibLatLong(ContPInire).LatPtoRil = Val(StrEstr(i - 1).Substring(PkPosVirg1 + 1, PkPosVirg2 - PkPosVirg1 - 1)) * Math.PI / 180
                                        'Quota ellissoidica
                                        Libretto.LibLatLong(ContPInire).HEllPtoRil = Val(StrEstr(i - 1).Substring(PkPosVirg2 + 1))
                                        EntCAD(UltPInire).Numv = EntCAD(UltPInire).Numv + 1
                                        ' Same one-slot growth as the line branch once a ring
                                        ' passes 2000 vertices.
                                        If EntCAD(UltPInire).Numv > 2000 Then
                                            ReDim Preserve EntCAD(UltPInire).ListPoint(EntCAD(UltPInire).Numv)
                                        End If
                                        EntCAD(UltPInire).ListPoint(EntCAD(UltPInire).Numv) = NumPuntoInt.ToString.Trim()
                                    End If
                                Next i
                                ReDim Preserve EntCAD(UltPInire).ListPoint(EntCAD(UltPInire).Numv)
                        End Select

                    ' Ends clear the flags, so later text is not taken as a name, description or
                    ' coordinates of the element just closed.
                    Case System.Xml.XmlNodeType.EndElement
                        Select Case ElemXML.Name
                            Case Is = "Placemark"
                                ListaElem(0) = 0
                                ' The next placemark does not inherit description and code; the
                                ' name is not reset here.
                                DescrPInire1 = "nn"
                                CodePInire1 = "NN"
                            Case Is = "name"
                                TipoElemento = 0
                            Case Is = "description"
                                TipoElemento = 0
                            Case Is = "Point"
                                ListaElem(1) = 0
                            Case Is = "coordinates"
                                TipoElemento = 0
                            Case Is = "LineString"
                                ListaElem(1) = 0
                            Case Is = "Polygon"
                                ListaElem(1) = 0
                        End Select
                End Select
            Loop
        Catch ex As Exception
            ' The reader is closed here because this path returns before the normal Close; entries
            ' added before the error stay in Libretto and EntCAD.
            ElemXML.Close()
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try


        ' Title and notes are set only after the whole file was read without an exception.
        Libretto.Titolo = NomePRil
        Libretto.Annotazioni = NomeFileSuOut
        ElemXML.Close()

        ' Of these counters only ContPInire changes in this method, so the import fails exactly
        ' when no LibLatLong entry was added; any polylines then have no vertices.
        If ContElemPunto = 0 And ContElemLinea = 0 And ContElemPoligono = 0 And ContPInire = 0 And ContElemPPBattuto = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else

            ' The old cadstrum.tdl is removed first, so a file from an earlier import never
            ' remains when this import writes none.
            If System.IO.File.Exists(ThpTempDir & "\cadstrum.tdl") Then
                System.IO.File.Delete(ThpTempDir & "\cadstrum.tdl")
            End If
            ' The drawing file is written only when OpAgg1 is checked and at least one polyline
            ' was built; a file with only points never produces it.
            If OpAgg1.Checked And UltPInire > 0 Then
                MemorizzaFileCAD(ThpTempDir & "\cadstrum.tdl")
            End If

            Return True
        End If


    End Function

    ''' <summary>
    ''' Fills Libretto.LibStaz: each M line opens a station and each later Ea or Ei line adds one
    ''' observation to the latest station. Elemento restarts at 0 on every M line, so each station's
    ''' observation arrays start at index 1. UltPInire and Elemento are Short, so more than 32767
    ''' stations, or observations in one station, overflow and end in the error branch.
    ''' </summary>
    Private Function Importa_SokkiaSRC2(ByVal FileStrum As String) As Boolean

        Dim LeggiRigaFile As String
        Dim TipoElemPunto As Short
        Dim TipoElemLinea As Short
        Dim TipoElemPoligono As Short
        Dim TipoElemPPBattuto As Short
        Dim NrRigaFile As Integer
        Dim ContElemPunto As Short
        Dim ContElemLinea As Short
        Dim ContElemPoligono As Short
        Dim ContElemPPBattuto As Short
        Dim ListaElem(4) As Short
        Dim Elemento As Short
        Dim ContElem As Short
        Dim UltPInire As Short

        Dim UltLinea As Integer
        Dim KbBytesFile As Integer

        Dim NomeFileSuOut As String

        Dim LeggiFileSokkiaAsync As StreamReader

        TipoElemPunto = 0
        TipoElemLinea = 0
        TipoElemPoligono = 0
        TipoElemPPBattuto = 0
        UltPInire = 0
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        NomeFileSuOut = "Sokkia SET SRC2"

        Dim RigaLetta As String

        ' The encoding comes from GetFileEncoding; the reader is closed on both the error path and
        ' the success path.
        LeggiFileSokkiaAsync = New System.IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))

        Try
            While LeggiFileSokkiaAsync.EndOfStream = False
                RigaLetta = LeggiFileSokkiaAsync.ReadLine
                ' Lines for which estrai reports 4 fields or fewer are skipped, so only longer
                ' records reach the index reads below.
                If estrai(",", RigaLetta, 0) > 4 Then
                    Select Case StrEstr(0)
                        Case "M"
                            ' A station line: field 2 is the station name and field 4 the
                            ' instrument height; NomePtoRil gets only slot 0, so observations
                            ' append from 1.
                            UltPInire = UltPInire + 1
                            Elemento = 0
                            ReDim Preserve Libretto.LibStaz(UltPInire)
                            ReDim Preserve Libretto.LibStaz(UltPInire).NomePtoRil(Elemento)
                            Libretto.LibStaz(UltPInire).NomeStaz = StrEstr(2)
                            Libretto.LibStaz(UltPInire).DescrStaz = "stazione"
                            Libretto.LibStaz(UltPInire).HStaz = Val(StrEstr(4))

                        ' A records are recognised but add nothing.
                        Case "A"

                        Case Else
                            ' Only Ea and Ei records create observations; other record types fall
                            ' through unchanged. An observation before the first M line is stored
                            ' under station slot 0, which the final check does not count.
                            If StrEstr(1) = "Ea" Or StrEstr(1) = "Ei" Then
                                Elemento = Elemento + 1
                                ' All seven parallel arrays grow together so that index Elemento
                                ' is valid in each of them.
                                ReDim Preserve Libretto.LibStaz(UltPInire).NomePtoRil(Elemento)
                                ReDim Preserve Libretto.LibStaz(UltPInire).AzimPtoRil(Elemento)
                                ReDim Preserve Libretto.LibStaz(UltPInire).ZenPtoRil(Elemento)
                                ReDim Preserve Libretto.LibStaz(UltPInire).HPrPtoRil(Elemento)
                                ReDim Preserve Libretto.LibStaz(UltPInire).DistPtoRil(Elemento)
                                ReDim Preserve Libretto.LibStaz(UltPInire).DescrPtoRil(Elemento)
                                ReDim Preserve Libretto.LibStaz(UltPInire).CodePtoRil(Elemento)
                                ' A blank description becomes nn and the code is the description
                                ' upper-cased, matching the defaults of the KML import.
                                If StrEstr(3).Trim = "" Then StrEstr(3) = "nn"
                                Libretto.LibStaz(UltPInire).NomePtoRil(Elemento) = StrEstr(0).Trim.ToUpper
                                Libretto.LibStaz(UltPInire).DescrPtoRil(Elemento) = StrEstr(3)
                                Libretto.LibStaz(UltPInire).HPrPtoRil(Elemento) = Val(StrEstr(4))
                                Libretto.LibStaz(UltPInire).CodePtoRil(Elemento) = StrEstr(3).ToUpper

                            End If
                            ' The two record types keep distance, zenith and azimuth in different
                            ' fields, 6 to 8 for Ea and 8 to 10 for Ei; values are stored as read,
                            ' with no unit conversion.
                            If StrEstr(1) = "Ea" Then
                                Libretto.LibStaz(UltPInire).DistPtoRil(Elemento) = Val(StrEstr(6))
                                Libretto.LibStaz(UltPInire).ZenPtoRil(Elemento) = Val(StrEstr(7))
                                Libretto.LibStaz(UltPInire).AzimPtoRil(Elemento) = Val(StrEstr(8))
                            End If
                            If StrEstr(1) = "Ei" Then
                                Libretto.LibStaz(UltPInire).DistPtoRil(Elemento) = Val(StrEstr(8))
                                Libretto.LibStaz(UltPInire).ZenPtoRil(Elemento) = Val(StrEstr(9))
                                Libretto.LibStaz(UltPInire).AzimPtoRil(Elemento) = Val(StrEstr(10))
                            End If
                    End Select

                End If
            End While
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            LeggiFileSokkiaAsync.Close()
            Return False
        End Try

        Libretto.Titolo = NomeFileSuOut
        Libretto.Annotazioni = "Importazione file in formato Sokkia SCR2"
        ' The timestamp is the moment of import, not a date read from the file.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")


        LeggiFileSokkiaAsync.Close()
        LeggiFileSokkiaAsync.Dispose()

        ' The four TipoElem flags stay 0 in this method, so the outcome depends only on UltPInire:
        ' the import fails when no M line was read.
        If UltPInire = 0 And TipoElemPunto = 0 And TipoElemLinea = 0 And TipoElemPoligono = 0 And TipoElemPPBattuto = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If

    End Function


End Class
