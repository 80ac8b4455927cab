' Cleans up CAD entities held in the EntCAD array and tidies the GPS survey data kept in the
' shared Libretto structure. Both use 1-based arrays, and every loop here starts at index 1.
' MemorizzaFileCAD compacts vertex lists and drops or retypes degenerate entities. It splits
' packed solids into triangles and writes a counted text file. The GPS routines remove duplicate
' measurements and framings, fill in missing base coordinates from lat/long records, and recompute
' tilt-point baselines. Lookup helpers return an index, or 0 or -1 when there is no match, and
' TrovaIndiceAllineamento appends an alignment when none matches.
Imports Language.Lingue.ModGlobalTranslate
Imports System.Math


Imports System.Data.SQLite
Imports System.Runtime.InteropServices
Imports ConfigLib
Imports ImportDll.DMDimport

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Works on EntCAD in place and then writes it out. An entity whose Tipo ends as 0 stays in the
    ''' array but is neither counted nor written.
    ''' </summary>
    Private Sub MemorizzaFileCAD(ByVal FileCAD As String)
        'elimina elementi non validi
        Dim i, j As Int32
        Dim ContaV As Int16
        Dim Punti() As String
        Dim Max As Int32
        ' Max starts as the current upper bound and grows as triangles are appended. The For limit
        ' is read once at loop start, so appended entries are not revisited by the type checks
        ' below.
        Max = EntCAD.GetUpperBound(0)
        For i = 1 To Max
            ContaV = 0
            ' Punti is a scratch buffer of the old size. Nothing or blank points are skipped and
            ' the rest shift down, so "a","","b" with Numv 3 gives ContaV 2 and ListPoint(1..2) =
            ' a,b.
            ReDim Punti(EntCAD(i).Numv)
            For j = 1 To EntCAD(i).Numv
                If IsNothing(EntCAD(i).ListPoint(j)) = False AndAlso EntCAD(i).ListPoint(j).Trim <> "" Then
                    ContaV = ContaV + 1
                    Punti(ContaV) = EntCAD(i).ListPoint(j)
                End If
            Next
            ' The point list is reallocated and Numv lowered only when some point was dropped.
            If ContaV <> EntCAD(i).Numv Then
                ReDim EntCAD(i).ListPoint(ContaV)
                EntCAD(i).Numv = ContaV
                For j = 1 To ContaV
                    EntCAD(i).ListPoint(j) = Punti(j)
                Next j
            End If
            ' Tipo 0 marks a discarded entity. Each type has its own minimum point count, checked
            ' after compaction.
            Select Case EntCAD(i).Tipo
                Case 1 '3dface
                    If EntCAD(i).Numv < 2 Then EntCAD(i).Tipo = 0
                Case 3 'point
                    If EntCAD(i).Numv = 0 Then EntCAD(i).Tipo = 0
                Case 4 '3dsolid
                    ' A solid keeps its first three points. For 6, 9, 12 or 15 points, each
                    ' further group of three becomes a new entry at the end of EntCAD. With 9
                    ' points, entity i keeps 1-3 and two new entries get 4-6 and 7-9. Other counts
                    ' above 3 are just cut to 3.
                    If EntCAD(i).Numv < 3 Then
                        EntCAD(i).Tipo = 0
                    ElseIf EntCAD(i).Numv > 3 Then
                        'modelli 3d in forma non dichiarata
                        Select Case EntCAD(i).Numv
                            Case 6
                                Max = Max + 1
                                ReDim Preserve EntCAD(Max)
                                ' The new entry takes every attribute of entity i, then gets a
                                ' three-slot ListPoint holding the next group of points.
                                EntCAD(Max) = EntCAD(i)
                                EntCAD(Max).Numv = 3
                                ReDim EntCAD(Max).ListPoint(3)
                                For j = 1 To 3
                                    EntCAD(Max).ListPoint(j) = EntCAD(i).ListPoint(3 + j)
                                Next
                            Case 9
                                Max = Max + 1
                                ReDim Preserve EntCAD(Max)
                                EntCAD(Max) = EntCAD(i)
                                EntCAD(Max).Numv = 3
                                ReDim EntCAD(Max).ListPoint(3)
                                For j = 1 To 3
                                    EntCAD(Max).ListPoint(j) = EntCAD(i).ListPoint(3 + j)
                                Next
                                Max = Max + 1
                                ReDim Preserve EntCAD(Max)
                                EntCAD(Max) = EntCAD(i)
                                EntCAD(Max).Numv = 3
                                ReDim EntCAD(Max).ListPoint(3)
                                For j = 1 To 3
                                    EntCAD(Max).ListPoint(j) = EntCAD(i).ListPoint(6 + j)
                                Next
                            Case 12
                                Max = Max + 1
                                ReDim Preserve EntCAD(Max)
                                EntCAD(Max) = EntCAD(i)
                                EntCAD(Max).Numv = 3
                                ReDim EntCAD(Max).ListPoint(3)
                                For j = 1 To 3
                                    EntCAD(Max).ListPoint(j) = EntCAD(i).ListPoint(3 + j)
                                Next
                                Max = Max + 1
                                ReDim Preserve EntCAD(Max)
                                EntCAD(Max) = EntCAD(i)
                                EntCAD(Max).Numv = 3
                                ReDim EntCAD(Max).ListPoint(3)
                                For j = 1 To 3
                                    EntCAD(Max).ListPoint(j) = EntCAD(i).ListPoint(6 + j)
                                Next
                                Max = Max + 1
                                ReDim Preserve EntCAD(Max)
                                EntCAD(Max) = EntCAD(i)
                                EntCAD(Max).Numv = 3
                                ReDim EntCAD(Max).ListPoint(3)
                                For j = 1 To 3
                                    EntCAD(Max).ListPoint(j) = EntCAD(i).ListPoint(9 + j)
                                Next
                            Case 15
                                Max = Max + 1
                                ReDim Preserve EntCAD(Max)
                                EntCAD(Max) = EntCAD(i)
                                EntCAD(Max).Numv = 3
                                ReDim EntCAD(Max).ListPoint(3)
                                For j = 1 To 3
                                    EntCAD(Max).ListPoint(j) = EntCAD(i).ListPoint(3 + j)
                                Next
                                Max = Max + 1
                                ReDim Preserve EntCAD(Max)
                                EntCAD(Max) = EntCAD(i)
                                EntCAD(Max).Numv = 3
                                ReDim EntCAD(Max).ListPoint(3)
                                For j = 1 To 3
                                    EntCAD(Max).ListPoint(j) = EntCAD(i).ListPoint(6 + j)
                                Next
                                Max = Max + 1
                                ReDim Preserve EntCAD(Max)
                                EntCAD(Max) = EntCAD(i)
                                EntCAD(Max).Numv = 3
                                ReDim EntCAD(Max).ListPoint(3)
                                For j = 1 To 3
                                    EntCAD(Max).ListPoint(j) = EntCAD(i).ListPoint(9 + j)
                                Next
                                Max = Max + 1
                                ReDim Preserve EntCAD(Max)
                                EntCAD(Max) = EntCAD(i)
                                EntCAD(Max).Numv = 3
                                ReDim EntCAD(Max).ListPoint(3)
                                For j = 1 To 3
                                    EntCAD(Max).ListPoint(j) = EntCAD(i).ListPoint(12 + j)
                                Next
                        End Select
                        ' This runs after every split case, so entity i is left with only its
                        ' first three points, which ReDim Preserve keeps.
                        EntCAD(i).Numv = 3
                        ReDim Preserve EntCAD(i).ListPoint(3)
                    End If
                ' A two-vertex polyline becomes Tipo 1, the same code as the 3dface case above;
                ' fewer than two vertices discards it.
                Case 8 'polilinea
                    If EntCAD(i).Numv = 2 Then EntCAD(i).Tipo = 1
                    If EntCAD(i).Numv < 2 Then EntCAD(i).Tipo = 0
                Case 10 'testo
                    If EntCAD(i).Numv = 0 Then EntCAD(i).Tipo = 0
                Case 51 'punto livello
                    If EntCAD(i).Numv < 2 Then EntCAD(i).Tipo = 0
                Case 52 'punto allineamento
                    If EntCAD(i).Numv < 2 Then EntCAD(i).Tipo = 0
                Case 53 'punto GPS
                    If EntCAD(i).Numv < 3 Then EntCAD(i).Tipo = 0
            End Select
        Next
        Dim conta As Int32

        conta = 0
        ' The count covers the appended triangles too, so the header line matches the number of
        ' "ec" records written below.
        For i = 1 To EntCAD.GetUpperBound(0)
            If EntCAD(i).Tipo <> 0 Then conta = conta + 1
        Next

        'scrive il file per l'importazione
        Using sw As New IO.StreamWriter(FileCAD, False, System.Text.Encoding.Default)
            sw.WriteLine(conta.ToString.Trim)
            For i = 1 To EntCAD.GetUpperBound(0)
                If EntCAD(i).Tipo <> 0 Then
                    ' Each record is "ec" followed by fields separated by Chr(1). Decimal commas
                    ' in Dato1 and Dato2 become dots, so 12,5 is written as 12.5. Numv lines
                    ' follow, one point string each.
                    sw.WriteLine("ec" & Chr(1) & EntCAD(i).Tipo.ToString.Trim & Chr(1) & EntCAD(i).idEnt _
                        & Chr(1) & EntCAD(i).Layer & Chr(1) & EntCAD(i).Stri _
                        & Chr(1) & EntCAD(i).Colore.ToString.Trim _
                        & Chr(1) & EntCAD(i).TipoLinea.ToString.Trim _
                        & Chr(1) & EntCAD(i).Flag.ToString.Trim _
                        & Chr(1) & EntCAD(i).Dato1.ToString.Trim.Replace(",", ".") _
                        & Chr(1) & EntCAD(i).Dato2.ToString.Trim.Replace(",", ".") _
                        & Chr(1) & EntCAD(i).Numv.ToString.Trim _
                        & Chr(1) & EntCAD(i).LayerColor.ToString.Trim _
                        & Chr(1) & EntCAD(i).LayerTipoLin.ToString.Trim)
                    For j = 1 To EntCAD(i).Numv
                        sw.WriteLine(EntCAD(i).ListPoint(j))
                    Next
                End If
            Next
            sw.Close()
        End Using

    End Sub

    ''' <summary>
    ''' Val reads the leading numeric part of the string and gives 0 if there is none. Uang 0, or
    ''' any value other than 1, returns the number unchanged. Uang 1 scales by 200/PI, so an input
    ''' of PI becomes 200.
    ''' </summary>
    Private Function AngleDTM700(ByVal Uang As Int16, ByVal Angolo As String) As Single
        Select Case Uang
            Case 0 'in gon
                AngleDTM700 = Val(Angolo)
            Case 1 'sessagesimale
                AngleDTM700 = Val(Angolo) * 200 / PI
            Case Else
                AngleDTM700 = Val(Angolo)
        End Select

    End Function

    ''' <summary>
    ''' Returns the first station whose name matches idBase, ignoring case. It returns -1 when there
    ''' is no match, including when PuntiBase has only slot 0.
    ''' </summary>
    Private Function IndiceBaseGPS(ByVal PuntiBase() As PuntoTopo, ByVal idBase As String) As Int16
        'ricerca della stazione base
        Dim i As Int16

        For i = 1 To PuntiBase.GetUpperBound(0)
            If PuntiBase(i).nome.ToUpper = idBase.ToUpper Then
                IndiceBaseGPS = i
                Exit Function
            End If
        Next
        'non trovato
        IndiceBaseGPS = -1

    End Function

    ''' <summary>
    ''' The match on PtoId1 is exact and case-sensitive. The unused slot 0 serves as the not-found
    ''' result.
    ''' </summary>
    Private Sub CercaPuntoConId(ByVal idPto As String, ByVal PuntiLetti() As PuntoGPS, ByRef idxPto As Int16)

        Dim i As Integer
        For i = 1 To PuntiLetti.GetUpperBound(0)
            If PuntiLetti(i).PtoId1 = idPto Then
                idxPto = i
                Exit Sub
            End If
        Next
        idxPto = 0

    End Sub

    ''' <summary>
    ''' Works in two passes. First it blanks any lat/long record whose point is a station or
    ''' surveyed point of a GPS baseline. Then it compacts the survivors in order and shrinks the
    ''' array. Records whose name was already empty or Nothing are dropped too, since VB treats
    ''' Nothing as equal to "".
    ''' </summary>
    Private Sub EliminaMisureGpsDoppie()
        'elimina le misure che sono fatte su un punto che è anche avvio
        'della linea di base
        Dim i As Int16
        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
            'ricerca della presenza del punto nella linea di base
            If PuntoBaselinePresente(Libretto.LibLatLong(i).NomePtoRil) = True Then
                Libretto.LibLatLong(i).NomePtoRil = ""
            End If
        Next
        'copia le sole misure valide
        Dim j As Int16
        j = 0
        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(i).NomePtoRil <> "" Then
                j = j + 1
                ' j never exceeds i, so the copy only overwrites slots already visited.
                Libretto.LibLatLong(j) = Libretto.LibLatLong(i)
            End If
        Next
        ' If nothing survives, j is 0 and only slot 0 remains.
        ReDim Preserve Libretto.LibLatLong(j)

    End Sub

    ''' <summary>
    ''' Keeps the first framing of each point name (case-sensitive) and removes later repeats, so A,
    ''' B, A becomes A, B. Unnamed framings are removed as well.
    ''' </summary>
    Private Sub EliminaInquadramentiDoppi()
        Dim i, j As Int16
        'verifica inquadramenti doppi
        For i = 1 To Libretto.Inquadramenti.GetUpperBound(0) - 1
            For j = i + 1 To Libretto.Inquadramenti.GetUpperBound(0)
                If Libretto.Inquadramenti(i).NomePto = Libretto.Inquadramenti(j).NomePto Then
                    Libretto.Inquadramenti(j).NomePto = ""
                End If
            Next j
        Next i
        'copia le sole misure valide
        j = 0
        For i = 1 To Libretto.Inquadramenti.GetUpperBound(0)
            If Libretto.Inquadramenti(i).NomePto <> "" Then
                j = j + 1
                Libretto.Inquadramenti(j) = Libretto.Inquadramenti(i)
            End If
        Next
        ReDim Preserve Libretto.Inquadramenti(j)

    End Sub

    ''' <summary>
    ''' Ignores case and skips GPS entries with an empty station name. A match on either the station
    ''' or any of its surveyed points counts as present.
    ''' </summary>
    Private Function PuntoBaselinePresente(ByVal NomeP As String) As Boolean
        If IsNothing(NomeP) Then Return False
        Dim i, j As Int16
        For i = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(i).NomeStaz <> "" Then
                If Libretto.LibGPS(i).NomeStaz.ToUpper = NomeP.ToUpper Then Return True
                For j = 1 To Libretto.LibGPS(i).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(i).NomePtoRil(j).ToUpper = NomeP.ToUpper Then Return True
                Next
            End If
        Next
        Return (False)

    End Function

    ''' <summary>
    ''' Builds a SQLite version 3 connection string into the ByRef argument and proves it by opening
    ''' and closing a connection. A missing file returns False with no message. An open failure
    ''' shows a translated message and returns False, though StringaConn has already been set.
    ''' </summary>
    Private Function GetDatabaseParam(ByRef StringaConn As String, ByVal FileDb As String) As Boolean

        Dim db As SQLiteConnection
        If IO.File.Exists(FileDb) = False Then
            Return (False)
        End If

        StringaConn = "Data Source=" & FileDb & ";Version=3;"
        Try
            db = New SQLiteConnection(StringaConn)
            db.Open()
            db.Close()
            db.Dispose()
            Return (True)
        Catch ex As Exception
            ' db is still Nothing if the constructor itself threw.
            If db IsNot Nothing Then db.Dispose()
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore accesso al database ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Apertura file", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return (False)
        End Try

    End Function

    ''' <summary>
    ''' The match ignores case but respects direction: an A to B request does not find a B to A
    ''' alignment. When nothing matches, a new alignment is appended with zero correction and point
    ''' arrays sized to slot 0 only, which leaves it with no points under the 1-based convention.
    ''' </summary>
    Private Sub TrovaIndiceAllineamento(ByVal PtoStart As String, ByVal PtoEnd As String, ByRef IdxAll As Integer)

        ' VB compares Nothing as equal to "", so a missing endpoint also yields index 0 without
        ' searching.
        If PtoStart = "" Or PtoEnd = "" Then
            IdxAll = 0
            Exit Sub
        End If
        Dim i As Integer
        For i = 1 To Libretto.LibAllin.GetUpperBound(0)
            If Libretto.LibAllin(i).PtoStart.ToLower = PtoStart.ToLower And _
               Libretto.LibAllin(i).PtoEnd.ToLower = PtoEnd.ToLower Then
                IdxAll = i
                Exit Sub
            End If
        Next
        'non trovato
        'crea allineamento
        i = Libretto.LibAllin.GetUpperBound(0)
        i = i + 1
        ReDim Preserve Libretto.LibAllin(i)
        Libretto.LibAllin(i).DescrAllin = "*S* Prolungamento"
        Libretto.LibAllin(i).PtoStart = PtoStart
        Libretto.LibAllin(i).PtoEnd = PtoEnd
        Libretto.LibAllin(i).AngCorr = 0
        ReDim Preserve Libretto.LibAllin(i).NomePtoRil(0)
        ReDim Preserve Libretto.LibAllin(i).Distanza(0)
        ReDim Preserve Libretto.LibAllin(i).Squadro(0)
        ReDim Preserve Libretto.LibAllin(i).DescrPtoRil(0)
        ReDim Preserve Libretto.LibAllin(i).CodePtoRil(0)
        IdxAll = i

    End Sub

    ''' <summary>
    ''' Returns the plan distance between two named points in LibXYZ, ignoring z. Start (0,0) and
    ''' end (3,4) give 5. When a name occurs more than once the last match wins, and a missing name
    ''' gives 0.
    ''' </summary>
    Private Function LunghezzaAllin(ByVal PtoStart As String, ByVal PtoEnd As String) As Single

        Dim CostS As Boolean = False
        Dim CostF As Boolean = False
        Dim Pstart, PEnd As Co3D
        Dim i As Int16
        For i = 1 To Libretto.LibXYZ.GetUpperBound(0)
            If Libretto.LibXYZ(i).NomePtoRil.ToUpper = PtoStart.ToUpper Then
                Pstart = Libretto.LibXYZ(i).PosPtoRil
                CostS = True
            End If
            If Libretto.LibXYZ(i).NomePtoRil.ToUpper = PtoEnd.ToUpper Then
                PEnd = Libretto.LibXYZ(i).PosPtoRil
                CostF = True
            End If
        Next
        If CostS And CostF Then
            LunghezzaAllin = Convert.ToSingle(Math.Sqrt((PEnd.x - Pstart.x) ^ 2 + (PEnd.y - Pstart.y) ^ 2))
        Else
            LunghezzaAllin = 0
        End If

    End Function

    ''' <summary>
    ''' Arrays are reference types, so blanking entries of PuntiTilt changes the caller's array even
    ''' though it is passed ByVal.
    ''' </summary>
    Private Sub ModificaCoordinatePuntiTilt(ByVal PuntiTilt() As String)

        Dim i As Int16
        Dim j, k As Int16
        Dim PosX As Co3D
        Dim CGps As New CalcGPS
        For i = 1 To PuntiTilt.GetUpperBound(0)
            For j = 1 To Libretto.LibLatLong.GetUpperBound(0)
                ' The name comparisons here are exact and case-sensitive, unlike most lookups in
                ' this class.
                If Libretto.LibLatLong(j).NomePtoRil = PuntiTilt(i) Then
                    For k = 1 To Libretto.LibGPS.GetUpperBound(0)
                        Dim l As Int16
                        For l = 1 To Libretto.LibGPS(k).NomePtoRil.GetUpperBound(0)

                            If Libretto.LibGPS(k).NomePtoRil(l) = PuntiTilt(i) Then
                                ' The point is converted to geocentric coordinates from its
                                ' lat/long and ellipsoidal height. The height is adjusted by that
                                ' measurement's antenna height minus the station's HBase. The
                                ' baseline then becomes the vector from the station's geocentric
                                ' position to this point.
                                CGps.GeograficheToGeocentriche(Libretto.LibLatLong(j).LatPtoRil, Libretto.LibLatLong(j).LongPtoRil, Libretto.LibLatLong(j).HEllPtoRil + Libretto.LibGPS(k).HAntenna(l) - Libretto.LibGPS(k).HBase, 3, PosX.x, PosX.y, PosX.z)
                                Libretto.LibGPS(k).BaselinePtoRil(l).x = PosX.x - Libretto.LibGPS(k).Geocentriche.x
                                Libretto.LibGPS(k).BaselinePtoRil(l).y = PosX.y - Libretto.LibGPS(k).Geocentriche.y
                                Libretto.LibGPS(k).BaselinePtoRil(l).z = PosX.z - Libretto.LibGPS(k).Geocentriche.z
                                ' Blanking the name after a match stops the same tilt point from
                                ' matching further records with that name.
                                PuntiTilt(i) = ""
                            End If
                        Next
                    Next
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Only stations whose geocentric coordinates are all zero are filled, from the first lat/long
    ''' record with the station's name (ignoring case). Stations with no such record stay at zero.
    ''' </summary>
    Private Sub VerificaCoordinateBasi()
        Dim i, j As Int32
        Dim cgps As New CalcGPS
        Dim PosGeoc As Co3D
        For i = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(i).NomeStaz.Trim <> "" Then
                If Libretto.LibGPS(i).Geocentriche.x = 0 And _
                   Libretto.LibGPS(i).Geocentriche.y = 0 And _
                   Libretto.LibGPS(i).Geocentriche.z = 0 Then
                    'deve vedere se esiste punto geografiche e creare geocentriche
                    For j = 1 To Libretto.LibLatLong.GetUpperBound(0)
                        If Libretto.LibGPS(i).NomeStaz.ToUpper = Libretto.LibLatLong(j).NomePtoRil.ToUpper Then
                            cgps.GeograficheToGeocentriche(Libretto.LibLatLong(j).LatPtoRil, Libretto.LibLatLong(j).LongPtoRil, Libretto.LibLatLong(j).HEllPtoRil, 3, PosGeoc.x, PosGeoc.y, PosGeoc.z)
                            Libretto.LibGPS(i).Geocentriche = PosGeoc
                            ' HBase is cleared along with the new coordinates, so tilt baselines
                            ' computed later from this station subtract no base height.
                            Libretto.LibGPS(i).HBase = 0
                            Exit For
                        End If
                    Next
                End If
            End If
        Next

    End Sub


End Class
