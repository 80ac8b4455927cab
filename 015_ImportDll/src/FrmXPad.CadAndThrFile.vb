' Writes two plain-text export files from the form's in-memory data. MemorizzaFileCAD cleans and
' normalizes the EntCAD drawing entities, then saves them as a count line followed by
' Chr(1)-separated records. CreaFileTHR writes the Libretto survey book as "#tag#" sections of
' pipe-delimited records. Every loop starts at index 1, so slot 0 of each array is never read or
' written. Numbers are rendered with the current culture and then have commas turned into dots, so
' the files use a dot decimal separator. Both routines change in-memory state: EntCAD is compacted
' and split, and blank Libretto dates and times are filled in.
Imports EvreRia
Imports System.Math
Imports System.Threading.Thread
Imports System.IO
Imports System.Text
Imports THREdit
Imports ConfigLib
Imports System.Drawing.Imaging
Imports System.Data.SQLite
Partial Public Class FrmXPad
    Inherits System.Windows.Forms.Form

    Private Sub MemorizzaFileCAD(FileCAD As String)
        Dim I As Int16
        Dim K As Int16, L As Int16
        Dim Aus() As String
        Dim MyCount As Integer

        ' MyCount is the upper bound before any splitting. The For end value is evaluated once, so
        ' entities appended at the end during the loop are not visited again; they are created
        ' already valid with three points.
        MyCount = EntCAD.GetUpperBound(0)
        For I = 1 To MyCount
            L = 0
            ' Aus collects the non-blank points in order, with slot 0 unused. For example, points
            ' 1..4 with point 2 blank become Aus(1..3) = points 1, 3, 4, and L = 3.
            ReDim Aus(EntCAD(I).Numv)
            For K = 1 To EntCAD(I).Numv
                If Not IsNothing(EntCAD(I).ListPoint(K)) AndAlso
                    Not EntCAD(I).ListPoint(K).Trim = "" Then
                    L = L + 1
                    Aus(L) = EntCAD(I).ListPoint(K)
                End If
            Next K
            ' The point list is rebuilt only when something was removed, so Numv always matches
            ' the number of non-blank points from here on.
            If L <> EntCAD(I).Numv Then
                ReDim EntCAD(I).ListPoint(L)
                EntCAD(I).Numv = L
                For K = 1 To L
                    EntCAD(I).ListPoint(K) = Aus(K)
                Next K
            End If
            ' Setting Tipo to 0 marks the entity as discarded: it is skipped by both the count and
            ' the write loops below. Tipo values not listed here are written unchanged whatever
            ' their point count.
            Select Case EntCAD(I).Tipo
                Case 1 'polilinea
                    If EntCAD(I).Numv < 2 Then
                        EntCAD(I).Tipo = 0
                    End If
                Case 3 'polygon
                    If EntCAD(I).Numv = 0 Then
                        EntCAD(I).Tipo = 0
                    End If
                ' A 3D face needs at least three points. When there are more, each further group
                ' of three becomes its own Tipo-4 entity, and the original keeps only its first
                ' three points.
                Case 4 '3dfaces
                    If EntCAD(I).Numv < 3 Then
                        EntCAD(I).Tipo = 0
                    ElseIf EntCAD(I).Numv <> 3 Then
                        Select Case EntCAD(I).Numv
                            Case 6
                                MyCount = MyCount + 1
                                ReDim Preserve EntCAD(MyCount)
                                EntCAD(MyCount) = EntCAD(I)
                                EntCAD(MyCount).Numv = 3
                                ReDim EntCAD(MyCount).ListPoint(3)
                                For K = 1 To 3
                                    EntCAD(MyCount).ListPoint(K) = EntCAD(I).ListPoint(3 + K)
                                Next K
                            Case 9
                                MyCount = MyCount + 1
                                ReDim Preserve EntCAD(MyCount)
                                EntCAD(MyCount) = EntCAD(I)
                                EntCAD(MyCount).Numv = 3
                                ReDim EntCAD(MyCount).ListPoint(3)
                                For K = 1 To 3
                                    EntCAD(MyCount).ListPoint(K) = EntCAD(I).ListPoint(3 + K)
                                Next K
                                MyCount = MyCount + 1
                                ReDim Preserve EntCAD(MyCount)
                                EntCAD(MyCount) = EntCAD(I)
                                EntCAD(MyCount).Numv = 3
                                ReDim EntCAD(MyCount).ListPoint(3)
                                For K = 1 To 3
                                    EntCAD(MyCount).ListPoint(K) = EntCAD(I).ListPoint(6 + K)
                                Next K
                            Case 12
                                MyCount = MyCount + 1
                                ReDim Preserve EntCAD(MyCount)
                                EntCAD(MyCount) = EntCAD(I)
                                EntCAD(MyCount).Numv = 3
                                ReDim EntCAD(MyCount).ListPoint(3)
                                For K = 1 To 3
                                    EntCAD(MyCount).ListPoint(K) = EntCAD(I).ListPoint(3 + K)
                                Next K
                                MyCount = MyCount + 1
                                ReDim Preserve EntCAD(MyCount)
                                EntCAD(MyCount) = EntCAD(I)
                                EntCAD(MyCount).Numv = 3
                                ReDim EntCAD(MyCount).ListPoint(3)
                                For K = 1 To 3
                                    EntCAD(MyCount).ListPoint(K) = EntCAD(I).ListPoint(6 + K)
                                Next K
                                MyCount = MyCount + 1
                                ReDim Preserve EntCAD(MyCount)
                                EntCAD(MyCount) = EntCAD(I)
                                EntCAD(MyCount).Numv = 3
                                ReDim EntCAD(MyCount).ListPoint(3)
                                For K = 1 To 3
                                    EntCAD(MyCount).ListPoint(K) = EntCAD(I).ListPoint(9 + K)
                                Next K
                            Case 15
                                MyCount = MyCount + 1
                                ReDim Preserve EntCAD(MyCount)
                                EntCAD(MyCount) = EntCAD(I)
                                EntCAD(MyCount).Numv = 3
                                ReDim EntCAD(MyCount).ListPoint(3)
                                For K = 1 To 3
                                    EntCAD(MyCount).ListPoint(K) = EntCAD(I).ListPoint(3 + K)
                                Next K
                                MyCount = MyCount + 1
                                ReDim Preserve EntCAD(MyCount)
                                EntCAD(MyCount) = EntCAD(I)
                                EntCAD(MyCount).Numv = 3
                                ReDim EntCAD(MyCount).ListPoint(3)
                                For K = 1 To 3
                                    EntCAD(MyCount).ListPoint(K) = EntCAD(I).ListPoint(6 + K)
                                Next K
                                MyCount = MyCount + 1
                                ReDim Preserve EntCAD(MyCount)
                                EntCAD(MyCount) = EntCAD(I)
                                EntCAD(MyCount).Numv = 3
                                ReDim EntCAD(MyCount).ListPoint(3)
                                For K = 1 To 3
                                    EntCAD(MyCount).ListPoint(K) = EntCAD(I).ListPoint(9 + K)
                                Next K
                                MyCount = MyCount + 1
                                ReDim Preserve EntCAD(MyCount)
                                EntCAD(MyCount) = EntCAD(I)
                                EntCAD(MyCount).Numv = 3
                                ReDim EntCAD(MyCount).ListPoint(3)
                                For K = 1 To 3
                                    EntCAD(MyCount).ListPoint(K) = EntCAD(I).ListPoint(12 + K)
                                Next K
                        End Select
                        ' This runs for every count above three, not only multiples of three. A
                        ' face with 4, 5, 7 or similar points matches no Case above and simply
                        ' loses its extra points.
                        EntCAD(I).Numv = 3
                        ReDim Preserve EntCAD(I).ListPoint(3)
                    End If
                Case 8 'testi
                    ' A text entity with exactly two points is turned into a polyline (Tipo 1).
                    ' With fewer it is discarded; with more it stays as Tipo 8.
                    If EntCAD(I).Numv = 2 Then EntCAD(I).Tipo = 1
                    If EntCAD(I).Numv < 2 Then
                        EntCAD(I).Tipo = 0
                    End If
                Case 10 'solid
                    If EntCAD(I).Numv = 0 Then
                        EntCAD(I).Tipo = 0
                    End If
                Case 51 'rettangoli
                    If EntCAD(I).Numv < 2 Then
                        EntCAD(I).Tipo = 0
                    End If
                Case 52 'cerchi
                    If EntCAD(I).Numv < 2 Then
                        EntCAD(I).Tipo = 0
                    End If
                Case 53 'archi
                    If EntCAD(I).Numv < 3 Then
                        EntCAD(I).Tipo = 0
                    End If
            End Select
        Next I
        ' Counts the surviving entities first, because the file's first line must state how many
        ' records follow.
        L = 0
        For I = 1 To EntCAD.GetUpperBound(0)
            If EntCAD(I).Tipo <> 0 Then L = L + 1
        Next I
        ' False overwrites any existing file. Text is written with Encoding.Default rather than an
        ' explicit code page.
        Using Dest As New StreamWriter(FileCAD, False, Encoding.Default)
            Dest.WriteLine(L.ToString.Trim)
            For I = 1 To EntCAD.GetUpperBound(0)
                If EntCAD(I).Tipo <> 0 Then
                    ' Header line layout: "ec", then Tipo, idEnt, Layer, Stri, Colore, TipoLinea,
                    ' Flag, Dato1, Dato2 and Numv, separated by Chr(1). String fields are written
                    ' as-is, so a Chr(1) inside Layer or Stri would shift the fields.
                    Dest.WriteLine("ec" & Chr(1) & EntCAD(I).Tipo.ToString.Trim & Chr(1) & EntCAD(I).idEnt &
                                   Chr(1) & EntCAD(I).Layer & Chr(1) & EntCAD(I).Stri & Chr(1) & EntCAD(I).Colore.ToString.Trim &
                                   Chr(1) & EntCAD(I).TipoLinea.ToString.Trim & Chr(1) & EntCAD(I).Flag.ToString.Trim &
                                   Chr(1) & EntCAD(I).Dato1.ToString.Trim.Replace(",", ".") &
                                   Chr(1) & EntCAD(I).Dato2.ToString.Trim.Replace(",", ".") & Chr(1) & EntCAD(I).Numv.ToString.Trim)
                    ' Exactly Numv point lines follow each header; the compaction above guarantees
                    ' none of them is blank.
                    For K = 1 To EntCAD(I).Numv
                        Dest.WriteLine(EntCAD(I).ListPoint(K))
                    Next K
                End If
            Next I
            Dest.Close()
        End Using

    End Sub

    ''' <summary>
    ''' Formats a value with a VB Format pattern, forces a dot decimal separator, and optionally
    ''' right-pads with spaces to Campo characters. Longer results are never truncated, and Campo =
    ''' 0 means no padding.
    ''' </summary>
    Private Function MyOutFormat(MyValue As Object, MyDecimal As String, Optional Campo As Integer = 0) As String
        MyOutFormat = Format(MyValue, MyDecimal)
        MyOutFormat = MyOutFormat.Replace(",", ".")
        ' Example: MyOutFormat(1.5, "0.000", 8) in a comma-decimal locale gives "1,500", then
        ' "1.500", then "1.500" followed by three spaces.
        If Campo <> 0 And MyOutFormat.Length < Campo Then MyOutFormat = MyOutFormat & Space(Campo - MyOutFormat.Length)
    End Function

    ''' <summary>
    ''' Serializes Libretto into FileTHR as a fixed header followed by one tagged section per
    ''' non-empty record. Station-type sections are followed by their point lines. Entries whose key
    ''' name is blank are skipped throughout, so unused array slots produce no output.
    ''' </summary>
    Private Sub CreaFileTHR()
        Dim I, K As Int16
        Dim Dato As String

        ' The existing file is replaced, not appended to.
        Using mywriter As New StreamWriter(FileTHR, False, Encoding.Default)
            mywriter.WriteLine("#titolo#")
            mywriter.WriteLine(Libretto.Titolo)
            mywriter.WriteLine("#loc#")
            mywriter.WriteLine("Nessuna")
            mywriter.WriteLine("#tipo#")
            mywriter.WriteLine("IZ")
            mywriter.WriteLine("#angoli#")
            mywriter.WriteLine("CENT")
            mywriter.WriteLine("#note#")
            ' Line breaks in the notes become Chr(1), so the multi-line text fits on the single
            ' line that follows the tag.
            mywriter.WriteLine(Libretto.Annotazioni.Replace(vbCrLf, Chr(1)))
            mywriter.WriteLine("#rifgps#")
            ' The "#rifgps#" block is 14 positional lines with no labels. Their order here is the
            ' only thing that identifies each value.
            mywriter.WriteLine(Libretto.TipoTrasfGPS.ToString.Trim)
            mywriter.WriteLine(Libretto.TipoAltiGPS.ToString.Trim)
            mywriter.WriteLine(Libretto.RifGPS.ToString.Trim)
            mywriter.WriteLine(Libretto.FusoUTM.ToString.Trim)
            mywriter.WriteLine(Libretto.OndulMedia.ToString.Trim.Replace(",", "."))
            mywriter.WriteLine(Libretto.FattScala.ToString.Trim.Replace(",", "."))
            mywriter.WriteLine(Libretto.Traslazione.x.ToString.Trim.Replace(",", "."))
            mywriter.WriteLine(Libretto.Traslazione.y.ToString.Trim.Replace(",", "."))
            mywriter.WriteLine(Libretto.Traslazione.z.ToString.Trim.Replace(",", "."))
            mywriter.WriteLine(Libretto.Rotazione.ToString.Trim.Replace(",", "."))
            mywriter.WriteLine(Libretto.Param1.ToString.Trim.Replace(",", "."))
            mywriter.WriteLine(Libretto.Param2.ToString.Trim.Replace(",", "."))
            mywriter.WriteLine(Libretto.Param3.ToString.Trim.Replace(",", "."))
            mywriter.WriteLine(Libretto.Param4.ToString.Trim.Replace(",", "."))
            mywriter.WriteLine(Libretto.Param5.ToString.Trim.Replace(",", "."))
            mywriter.WriteLine(Libretto.Param6.ToString.Trim.Replace(",", "."))
            mywriter.WriteLine(Libretto.Param7.ToString.Trim.Replace(",", "."))
            mywriter.WriteLine("#falsaorigine#")
            mywriter.WriteLine(Libretto.FalsaOrigine.x.ToString.Trim.Replace(",", "."))
            mywriter.WriteLine(Libretto.FalsaOrigine.y.ToString.Trim.Replace(",", "."))

            ' Each total-station section is: tag, name, height, description, then one line per
            ' named observed point. That line holds name, azimuth, zenith, distance, prism height,
            ' description and code, with a trailing pipe.
            For I = 1 To Libretto.LibStaz.GetUpperBound(0)
                If Libretto.LibStaz(I).NomeStaz <> "" Then
                    mywriter.WriteLine("#stazione#")
                    mywriter.WriteLine(Libretto.LibStaz(I).NomeStaz)
                    mywriter.WriteLine(Libretto.LibStaz(I).HStaz.ToString.Trim.Replace(",", "."))
                    mywriter.WriteLine(Libretto.LibStaz(I).DescrStaz)
                    For K = 1 To Libretto.LibStaz(I).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibStaz(I).NomePtoRil(K) <> "" Then
                            Dato = Libretto.LibStaz(I).NomePtoRil(K) & Chr(124) & Libretto.LibStaz(I).AzimPtoRil(K).ToString.Trim.Replace(",", ".") & Chr(124) &
                                Libretto.LibStaz(I).ZenPtoRil(K).ToString.Trim.Replace(",", ".") & Chr(124) & Libretto.LibStaz(I).DistPtoRil(K).ToString.Trim.Replace(",", ".") & Chr(124) &
                                Libretto.LibStaz(I).HPrPtoRil(K).ToString.Trim.Replace(",", ".") & Chr(124) &
                                Libretto.LibStaz(I).DescrPtoRil(K) & Chr(124) & Libretto.LibStaz(I).CodePtoRil(K) & Chr(124)
                            mywriter.WriteLine(Dato)
                        End If
                    Next K
                End If
            Next I

            ' GPS station section: tag, name, geocentric X/Y/Z, base height, description, mode,
            ' frequency, a fixed "PDOP"/"3.0" pair, and start and end date and time, followed by
            ' point lines.
            For I = 1 To Libretto.LibGPS.GetUpperBound(0)
                If Libretto.LibGPS(I).NomeStaz <> "" Then
                    mywriter.WriteLine("#stazione_gps#")
                    mywriter.WriteLine(Libretto.LibGPS(I).NomeStaz)
                    mywriter.WriteLine(Libretto.LibGPS(I).Geocentriche.x.ToString.Trim.Replace(",", "."))
                    mywriter.WriteLine(Libretto.LibGPS(I).Geocentriche.y.ToString.Trim.Replace(",", "."))
                    mywriter.WriteLine(Libretto.LibGPS(I).Geocentriche.z.ToString.Trim.Replace(",", "."))
                    mywriter.WriteLine(Libretto.LibGPS(I).HBase.ToString.Trim.Replace(",", "."))
                    mywriter.WriteLine(Libretto.LibGPS(I).DescrStaz)
                    ' Base_RTK true writes "BAS", otherwise "RTK". Likewise Mono_Doppia true
                    ' writes "L1", otherwise "L2".
                    If Libretto.LibGPS(I).Base_RTK Then
                        mywriter.WriteLine("BAS")
                    Else
                        mywriter.WriteLine("RTK")
                    End If
                    If Libretto.LibGPS(I).Mono_Doppia Then
                        mywriter.WriteLine("L1")
                    Else
                        mywriter.WriteLine("L2")
                    End If
                    mywriter.WriteLine("PDOP")
                    mywriter.WriteLine("3.0")
                    mywriter.WriteLine(Libretto.LibGPS(I).DataInizio)
                    mywriter.WriteLine(Libretto.LibGPS(I).OraInizio)
                    mywriter.WriteLine(Libretto.LibGPS(I).DataFine)
                    mywriter.WriteLine(Libretto.LibGPS(I).OraFine)
                    For K = 1 To Libretto.LibGPS(I).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibGPS(I).NomePtoRil(K) <> "" Then
                            ' A blank or missing point date or time is replaced with the current
                            ' one and stored back into Libretto. Later saves therefore keep the
                            ' same stamp instead of taking a new one.
                            If IsNothing(Libretto.LibGPS(I).DataRil(K)) OrElse Libretto.LibGPS(I).DataRil(K).Trim = "" Then Libretto.LibGPS(I).DataRil(K) = Format(Now, "dd/MM/yyyy")
                            If IsNothing(Libretto.LibGPS(I).OraRil(K)) OrElse Libretto.LibGPS(I).OraRil(K).Trim = "" Then Libretto.LibGPS(I).OraRil(K) = Format(Now, "HH:mm:ss")
                            ' GPS point field order: name, baseline X/Y/Z, antenna height,
                            ' description, code, Matrice, Pdop, Gdop, Hprec, Vprec, NSat, Qual,
                            ' date, time. Precision values go through MyOutFormat with fixed
                            ' decimals, while the other numbers use plain ToString.
                            Dato = Libretto.LibGPS(I).NomePtoRil(K) & Chr(124) & Libretto.LibGPS(I).BaselinePtoRil(K).x.ToString.Trim.Replace(",", ".") & Chr(124) &
                                Libretto.LibGPS(I).BaselinePtoRil(K).y.ToString.Trim.Replace(",", ".") & Chr(124) & Libretto.LibGPS(I).BaselinePtoRil(K).z.ToString.Trim.Replace(",", ".") & Chr(124) &
                                Libretto.LibGPS(I).HAntenna(K).ToString.Trim.Replace(",", ".") & Chr(124) & Libretto.LibGPS(I).DescrPtoRil(K) & Chr(124) &
                                Libretto.LibGPS(I).CodePtoRil(K) & Chr(124) & Libretto.LibGPS(I).Matrice(K) & Chr(124) &
                                MyOutFormat(Libretto.LibGPS(I).Pdop(K), "0.000") & Chr(124) &
                                MyOutFormat(Libretto.LibGPS(I).Gdop(K), "0.000") & Chr(124) &
                                MyOutFormat(Libretto.LibGPS(I).Hprec(K), "0.0000") & Chr(124) &
                                MyOutFormat(Libretto.LibGPS(I).Vprec(K), "0.0000") & Chr(124) &
                                MyOutFormat(Libretto.LibGPS(I).NSat(K), "0") & Chr(124) &
                                MyOutFormat(Libretto.LibGPS(I).Qual(K), "0") & Chr(124) &
                                Libretto.LibGPS(I).DataRil(K) & Chr(124) & Libretto.LibGPS(I).OraRil(K) & Chr(124)
                            mywriter.WriteLine(Dato)
                        End If
                    Next K
                End If
            Next I

            ' An alignment is included only when it has a start point. Its header line carries
            ' start point, end point and angle correction.
            For I = 1 To Libretto.LibAllin.GetUpperBound(0)
                If Libretto.LibAllin(I).PtoStart <> "" Then
                    mywriter.WriteLine("#allineamento#")
                    mywriter.WriteLine("allin" & Chr(124) & Libretto.LibAllin(I).PtoStart & Chr(124) & Libretto.LibAllin(I).PtoEnd & Chr(124) &
                                       Libretto.LibAllin(I).AngCorr.ToString.Trim.Replace(",", ".") & Chr(124))
                    ' A "*S*" prefix on the description line carries the Strumentale flag, since
                    ' the file has no separate field for it.
                    If Libretto.LibAllin(I).Strumentale Then
                        mywriter.WriteLine("*S*" & Libretto.LibAllin(I).DescrAllin)
                    Else
                        mywriter.WriteLine(Libretto.LibAllin(I).DescrAllin)
                    End If

                    For K = 1 To Libretto.LibAllin(I).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibAllin(I).NomePtoRil(K) <> "" Then
                            Dato = Libretto.LibAllin(I).NomePtoRil(K) & Chr(124) & Libretto.LibAllin(I).Distanza(K).ToString.Trim.Replace(",", ".") & Chr(124) &
                                Libretto.LibAllin(I).Squadro(K).ToString.Trim.Replace(",", ".") & Chr(124) &
                                Libretto.LibAllin(I).DescrPtoRil(K) & Chr(124) & Libretto.LibAllin(I).CodePtoRil(K) & Chr(124)
                            mywriter.WriteLine(Dato)
                        End If
                    Next K
                End If
            Next I

            ' Each known XYZ point gets its own "#passnoto#" tag followed by a single record:
            ' name, X, Y, Z, description, code.
            For I = 1 To Libretto.LibXYZ.GetUpperBound(0)
                If Libretto.LibXYZ(I).NomePtoRil <> "" Then
                    mywriter.WriteLine("#passnoto#")
                    Dato = Libretto.LibXYZ(I).NomePtoRil & Chr(124) & Libretto.LibXYZ(I).PosPtoRil.x.ToString.Trim.Replace(",", ".") & Chr(124) &
                         Libretto.LibXYZ(I).PosPtoRil.y.ToString.Trim.Replace(",", ".") & Chr(124) &
                         Libretto.LibXYZ(I).PosPtoRil.z.ToString.Trim.Replace(",", ".") & Chr(124) &
                         Libretto.LibXYZ(I).DescrPtoRil & Chr(124) & Libretto.LibXYZ(I).CodePtoRil & Chr(124)
                    mywriter.WriteLine(Dato)
                End If
            Next I

            ' Latitude/longitude points repeat the tag per record, and fill missing date and time
            ' the same way as GPS points.
            For I = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Libretto.LibLatLong(I).NomePtoRil <> "" Then
                    mywriter.WriteLine("#passll#")
                    If IsNothing(Libretto.LibLatLong(I).DataRil) OrElse Libretto.LibLatLong(I).DataRil.Trim = "" Then Libretto.LibLatLong(I).DataRil = Format(Now, "dd/MM/yyyy")
                    If IsNothing(Libretto.LibLatLong(I).OraRil) OrElse Libretto.LibLatLong(I).OraRil.Trim = "" Then Libretto.LibLatLong(I).OraRil = Format(Now, "HH:mm:ss")
                    ' Field order differs from the GPS point line: PDop, HPrec, VPrec, GDop, NSat,
                    ' Matrice, Qual here, against Pdop, Gdop, Hprec, Vprec, NSat, Qual there. Any
                    ' reader must follow each layout separately.
                    Dato = Libretto.LibLatLong(I).NomePtoRil & Chr(124) & Libretto.LibLatLong(I).LatPtoRil.ToString.Trim.Replace(",", ".") & Chr(124) &
                        Libretto.LibLatLong(I).LongPtoRil.ToString.Trim.Replace(",", ".") & Chr(124) &
                        Libretto.LibLatLong(I).HEllPtoRil.ToString.Trim.Replace(",", ".") & Chr(124) &
                        Libretto.LibLatLong(I).HAnt.ToString.Trim.Replace(",", ".") & Chr(124) &
                         Libretto.LibLatLong(I).DescrPtoRil & Chr(124) & Libretto.LibLatLong(I).CodePtoRil & Chr(124) &
                        Libretto.LibLatLong(I).PDop.ToString.Trim.Replace(",", ".") & Chr(124) & Libretto.LibLatLong(I).HPrec.ToString.Trim.Replace(",", ".") & Chr(124) &
                        Libretto.LibLatLong(I).VPrec.ToString.Trim.Replace(",", ".") & Chr(124) & Libretto.LibLatLong(I).GDop.ToString.Trim.Replace(",", ".") & Chr(124) &
                        Libretto.LibLatLong(I).NSat.ToString.Trim.Replace(",", ".") & Chr(124) & Libretto.LibLatLong(I).Matrice & Chr(124) &
                        Libretto.LibLatLong(I).Qual.ToString.Trim.Replace(",", ".") & Chr(124) &
                        Libretto.LibLatLong(I).DataRil & Chr(124) & Libretto.LibLatLong(I).OraRil & Chr(124)
                    mywriter.WriteLine(Dato)
                End If
            Next I

            ' Levelling records are keyed on the observed point name. The record is station point,
            ' instrument height, observed point, reading.
            For I = 1 To Libretto.LibLivell.GetUpperBound(0)
                If Libretto.LibLivell(I).NomePtoOss <> "" Then
                    mywriter.WriteLine("#livello#")
                    Dato = Libretto.LibLivell(I).NomePtoStaz & Chr(124) & Libretto.LibLivell(I).HLivello.ToString.Trim.Replace(",", ".") & Chr(124) &
                        Libretto.LibLivell(I).NomePtoOss & Chr(124) & Libretto.LibLivell(I).Lettura.ToString.Trim.Replace(",", ".") & Chr(124)
                    mywriter.WriteLine(Dato)
                End If
            Next I

            ' Each framing point is written twice: a "#ptorxy#" record with X and Y, then a
            ' "#ptorz#" record with Z, both under the same name and description.
            For I = 1 To Libretto.Inquadramenti.GetUpperBound(0)
                If Libretto.Inquadramenti(I).NomePto <> "" Then
                    mywriter.WriteLine("#ptorxy#")
                    Dato = Libretto.Inquadramenti(I).NomePto & Chr(124) & Libretto.Inquadramenti(I).PosPto.x.ToString.Trim.Replace(",", ".") & Chr(124) &
                        Libretto.Inquadramenti(I).PosPto.y.ToString.Trim.Replace(",", ".") & Chr(124) &
                        Libretto.Inquadramenti(I).DescrPto & Chr(124)
                    mywriter.WriteLine(Dato)
                    mywriter.WriteLine("#ptorz#")
                    Dato = Libretto.Inquadramenti(I).NomePto & Chr(124) &
                        Libretto.Inquadramenti(I).PosPto.z.ToString.Trim.Replace(",", ".") & Chr(124) &
                        Libretto.Inquadramenti(I).DescrPto & Chr(124)
                    mywriter.WriteLine(Dato)

                End If
            Next I

            ' The file always ends with an "#origine#" section holding an empty name and zero
            ' coordinates.
            mywriter.WriteLine("#origine#")
            mywriter.WriteLine("|0|0|0|")
            mywriter.Close()
        End Using
        ' The default cursor is restored only after the file has been written and closed.
        Cursor.Current = Cursors.Default
    End Sub

End Class
