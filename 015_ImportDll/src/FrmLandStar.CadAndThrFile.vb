' Writes the form's in-memory survey data to two text files, both overwritten and encoded with
' Encoding.Default. MemorizzaFileCAD cleans up the EntCAD entity array in place and then writes it
' to the CAD file. CreaFileTHR writes the Libretto structure to FileTHR as a series of tagged
' sections. It also uses MyOutFormat to give some GPS quality values a fixed number of decimals.
' Both writers turn locale commas into dots in numbers, so the files always use a dot as decimal
' separator. Both methods change the shared state they read: EntCAD is compacted and split, and
' Libretto gets blank survey dates and times filled in.
Imports System.IO
Imports System.Text

Partial Public Class FrmLandStar
    Inherits Form

#Region "Variables"
#End Region

#Region "Methods"

    ''' <summary>
    ''' Three passes over EntCAD, always starting at index 1 so slot 0 is never used: first clean
    ''' and validate each entity, then count the survivors, then write them. Invalid entities stay
    ''' in the array; they are marked with Tipo 0, and the count and write passes skip them.
    ''' </summary>
    Private Sub MemorizzaFileCAD(ByVal FileCAD As String)
        Dim IndCont As Short
        Dim IndPunt As Short
        Dim PuntElab As Short
        Dim indv As Short
        Dim ValidPoint() As String
        Dim Ns As Integer

        ' In VB the For limit is read once at loop start, so triangles appended to EntCAD inside
        ' this loop are not cleaned or validated here. The later passes read the upper bound again
        ' and do include them.
        Ns = EntCAD.GetUpperBound(0)
        For IndCont = 1 To Ns
            '---Elimino eventuali punti nulli all'interno di una stesso elemento
            indv = 0
            ' ValidPoint has the same bounds as ListPoint and is filled 1-based, so it holds every
            ' point even when none is blank.
            ReDim ValidPoint(EntCAD(IndCont).Numv)
            PuntElab = EntCAD(IndCont).Numv
            IndPunt = 1
            Do While IndPunt <= PuntElab
                ' A point is dropped when it is Nothing or whitespace only; IsNothing is tested
                ' first so Trim is never called on Nothing.
                If Not IsNothing(EntCAD(IndCont).ListPoint(IndPunt)) Then
                    If EntCAD(IndCont).ListPoint(IndPunt).Trim <> "" Then
                        indv += 1
                        ValidPoint(indv) = EntCAD(IndCont).ListPoint(IndPunt)
                    End If
                End If
                IndPunt += 1
            Loop
            ' Rebuild only when points were dropped. Example: Numv 4 with point 2 blank gives indv
            ' 3, and ListPoint becomes old points 1, 3, 4 with Numv 3.
            If indv <> EntCAD(IndCont).Numv Then
                ' ReDim without Preserve empties the list, which is why the surviving points were
                ' first staged in ValidPoint.
                ReDim EntCAD(IndCont).ListPoint(indv)
                EntCAD(IndCont).Numv = indv
                PuntElab = indv
                IndPunt = 1
                Do While IndPunt <= PuntElab
                    EntCAD(IndCont).ListPoint(IndPunt) = ValidPoint(IndPunt)
                    IndPunt += 1
                Loop
            End If
            '---Controllo l'integrità della singola Entità e in caso la cancello
            Select Case EntCAD(IndCont).Tipo
                ' Tipo 1 needs at least two points; otherwise it gets Tipo 0, which the count and
                ' write passes treat as deleted.
                Case 1
                    If EntCAD(IndCont).Numv < 2 Then
                        EntCAD(IndCont).Tipo = 0
                    End If
                ' Tipo 3 survives with any non-zero number of points.
                Case 3
                    If EntCAD(IndCont).Numv = 0 Then
                        EntCAD(IndCont).Tipo = 0
                    End If
                ' A Tipo 4 entity always leaves this block with exactly three points or deleted:
                ' fewer than three deletes it; more than three splits extra groups of three into
                ' new entities and then cuts the original to its first three.
                Case 4
                    If EntCAD(IndCont).Numv < 3 Then
                        EntCAD(IndCont).Tipo = 0
                    ElseIf EntCAD(IndCont).Numv > 3 Then
                        ' Only 6, 9, 12 and 15 points create new entities; any other count above
                        ' three (say 5 or 7) simply loses every point after the third at the
                        ' truncation below.
                        Select Case EntCAD(IndCont).Numv
                            Case 6
                                'spezzo una landone in 2 triangolini
                                Ns += 1
                                ReDim Preserve EntCAD(Ns)
                                EntCAD(Ns) = EntCAD(IndCont)
                                EntCAD(Ns).Numv = 3
                                ReDim EntCAD(Ns).ListPoint(3)
                                For IndPunt = 1 To 3
                                    ' Offset 3 copies source points 4, 5, 6 into slots 1, 2, 3 of
                                    ' the new entity.
                                    EntCAD(Ns).ListPoint(IndPunt) = EntCAD(IndCont).ListPoint(3 + IndPunt)
                                Next
                            ' Example with Numv 9: the current entity keeps points 1-3, one new
                            ' entity gets 4-6, another gets 7-9, and Ns grows by 2.
                            Case 9
                                'spezzo una landone in 3 triangolini
                                Ns += 1
                                ReDim Preserve EntCAD(Ns)
                                EntCAD(Ns) = EntCAD(IndCont)
                                EntCAD(Ns).Numv = 3
                                ReDim EntCAD(Ns).ListPoint(3)
                                For IndPunt = 1 To 3
                                    EntCAD(Ns).ListPoint(IndPunt) = EntCAD(IndCont).ListPoint(3 + IndPunt)
                                Next
                                Ns += 1
                                ReDim Preserve EntCAD(Ns)
                                EntCAD(Ns) = EntCAD(IndCont)
                                EntCAD(Ns).Numv = 3
                                ReDim EntCAD(Ns).ListPoint(3)
                                For IndPunt = 1 To 3
                                    ' Offset 6 takes source points 7-9.
                                    EntCAD(Ns).ListPoint(IndPunt) = EntCAD(IndCont).ListPoint(6 + IndPunt)
                                Next
                            ' With 12 points, three new entities are appended, holding points 4-6,
                            ' 7-9 and 10-12.
                            Case 12
                                'spezzo una landone in 4 triangolini
                                Ns += 1
                                ReDim Preserve EntCAD(Ns)
                                EntCAD(Ns) = EntCAD(IndCont)
                                EntCAD(Ns).Numv = 3
                                ReDim EntCAD(Ns).ListPoint(3)
                                For IndPunt = 1 To 3
                                    EntCAD(Ns).ListPoint(IndPunt) = EntCAD(IndCont).ListPoint(3 + IndPunt)
                                Next
                                Ns += 1
                                ReDim Preserve EntCAD(Ns)
                                EntCAD(Ns) = EntCAD(IndCont)
                                EntCAD(Ns).Numv = 3
                                ReDim EntCAD(Ns).ListPoint(3)
                                For IndPunt = 1 To 3
                                    EntCAD(Ns).ListPoint(IndPunt) = EntCAD(IndCont).ListPoint(6 + IndPunt)
                                Next
                                Ns += 1
                                ReDim Preserve EntCAD(Ns)
                                EntCAD(Ns) = EntCAD(IndCont)
                                EntCAD(Ns).Numv = 3
                                ReDim EntCAD(Ns).ListPoint(3)
                                For IndPunt = 1 To 3
                                    ' Offset 9 takes source points 10-12.
                                    EntCAD(Ns).ListPoint(IndPunt) = EntCAD(IndCont).ListPoint(9 + IndPunt)
                                Next
                            ' With 15 points, four new entities are appended; the last one, from
                            ' offset 12, holds points 13-15.
                            Case 15
                                'spezzo una landone in 5 triangolini
                                Ns += 1
                                ReDim Preserve EntCAD(Ns)
                                EntCAD(Ns) = EntCAD(IndCont)
                                EntCAD(Ns).Numv = 3
                                ReDim EntCAD(Ns).ListPoint(3)
                                For IndPunt = 1 To 3
                                    EntCAD(Ns).ListPoint(IndPunt) = EntCAD(IndCont).ListPoint(3 + IndPunt)
                                Next
                                Ns += 1
                                ReDim Preserve EntCAD(Ns)
                                EntCAD(Ns) = EntCAD(IndCont)
                                EntCAD(Ns).Numv = 3
                                ReDim EntCAD(Ns).ListPoint(3)
                                For IndPunt = 1 To 3
                                    EntCAD(Ns).ListPoint(IndPunt) = EntCAD(IndCont).ListPoint(6 + IndPunt)
                                Next
                                Ns += 1
                                ReDim Preserve EntCAD(Ns)
                                EntCAD(Ns) = EntCAD(IndCont)
                                EntCAD(Ns).Numv = 3
                                ReDim EntCAD(Ns).ListPoint(3)
                                For IndPunt = 1 To 3
                                    EntCAD(Ns).ListPoint(IndPunt) = EntCAD(IndCont).ListPoint(9 + IndPunt)
                                Next
                                Ns += 1
                                ReDim Preserve EntCAD(Ns)
                                EntCAD(Ns) = EntCAD(IndCont)
                                EntCAD(Ns).Numv = 3
                                ReDim EntCAD(Ns).ListPoint(3)
                                For IndPunt = 1 To 3
                                    EntCAD(Ns).ListPoint(IndPunt) = EntCAD(IndCont).ListPoint(12 + IndPunt)
                                Next
                                'non altri casi previsti

                        End Select
                        'pulisco per eventuali punti aggiuntivi
                        EntCAD(IndCont).Numv = 3
                        ' Preserve keeps points 1-3 and discards the rest, which were already
                        ' copied into the new entities. Numv was set to 3 just above so the writer
                        ' emits exactly three point lines.
                        ReDim Preserve EntCAD(IndCont).ListPoint(3)
                    End If
                ' A Tipo 8 entity with exactly two points is turned into Tipo 1; with fewer than
                ' two it is deleted. With three or more it is kept as is.
                Case 8
                    If EntCAD(IndCont).Numv = 2 Then
                        EntCAD(IndCont).Tipo = 1
                    End If
                    If EntCAD(IndCont).Numv < 2 Then
                        EntCAD(IndCont).Tipo = 0
                    End If

                ' Tipo 10 survives with any non-zero number of points.
                Case 10
                    If EntCAD(IndCont).Numv = 0 Then
                        EntCAD(IndCont).Tipo = 0
                    End If
                ' Tipo 51 and Tipo 52 each need at least two points, and Tipo 53 needs three. Tipo
                ' values not listed in this Select pass through unchecked.
                Case 51
                    If EntCAD(IndCont).Numv < 2 Then
                        EntCAD(IndCont).Tipo = 0
                    End If
                Case 52
                    If EntCAD(IndCont).Numv < 2 Then
                        EntCAD(IndCont).Tipo = 0
                    End If
                Case 53
                    If EntCAD(IndCont).Numv < 3 Then
                        EntCAD(IndCont).Tipo = 0
                    End If
            End Select
        Next
        '---Elimino eventuali elementi nulli
        Dim NumElem As Short
        ' The upper bound is read again so the triangles appended above are counted. The count is
        ' computed before writing because it must be the first line of the file.
        Ns = EntCAD.GetUpperBound(0)
        NumElem = 0
        IndCont = 1
        Do While IndCont <= Ns
            If EntCAD(IndCont).Tipo <> 0 Then
                NumElem += 1
            End If
            IndCont += 1
        Loop
        '---Scrittura del file
        Using MyStreamWriter As New StreamWriter(FileCAD, False, Encoding.Default)
            ' The first line holds only the number of entity blocks that follow.
            MyStreamWriter.WriteLine(NumElem.ToString.Trim)
            Ns = EntCAD.GetUpperBound(0)
            IndCont = 1
            Do While IndCont <= Ns
                If EntCAD(IndCont).Tipo <> 0 Then
                    ' Header line: the literal "ec" followed by ten Chr(1)-separated fields,
                    ' ending with Numv. Only Dato1 and Dato2 get the comma-to-dot change; idEnt,
                    ' Layer and Stri are written exactly as stored.
                    MyStreamWriter.WriteLine("ec" & Chr(1) & EntCAD(IndCont).Tipo.ToString.Trim & Chr(1) & EntCAD(IndCont).idEnt & Chr(1) & EntCAD(IndCont).Layer & Chr(1) & EntCAD(IndCont).Stri & Chr(1) & EntCAD(IndCont).Colore.ToString.Trim & Chr(1) & EntCAD(IndCont).TipoLinea.ToString.Trim & Chr(1) & EntCAD(IndCont).Flag.ToString.Trim & Chr(1) & EntCAD(IndCont).Dato1.ToString.Trim.Replace(",", ".") & Chr(1) & EntCAD(IndCont).Dato2.ToString.Trim.Replace(",", ".") & Chr(1) & EntCAD(IndCont).Numv.ToString.Trim)
                    ' After the cleanup, Numv matches the number of point strings, so the header's
                    ' last field tells a reader how many following lines belong to this entity.
                    ' Points are written verbatim, one per line.
                    PuntElab = EntCAD(IndCont).Numv
                    IndPunt = 1
                    Do While IndPunt <= PuntElab
                        MyStreamWriter.WriteLine(EntCAD(IndCont).ListPoint(IndPunt))
                        IndPunt += 1
                    Loop
                End If
                IndCont += 1
            Loop
            MyStreamWriter.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Formats a value with a Format pattern, forces a dot decimal separator and optionally
    ''' right-pads with spaces. Example: 1.5 with "0.000" under a comma locale gives "1,500", then
    ''' "1.500", and with Campo 8 it becomes "1.500" plus three spaces.
    ''' </summary>
    Private Function MyOutFormat(MyValue As Object, MyDecimal As String, Optional Campo As Integer = 0) As String
        Dim stringa As String

        stringa = Format(MyValue, MyDecimal)
        stringa = stringa.Replace(",", ".")
        ' Campo 0, the default, means no padding; a string already longer than Campo is returned
        ' untruncated.
        If Not Campo = 0 Then
            If stringa.Length < Campo Then
                stringa = stringa & Space(Campo - stringa.Length)
            End If
        End If
        Return stringa
    End Function

    ''' <summary>
    ''' Writes FileTHR as a fixed order of sections, each a "#tag#" line followed by value lines.
    ''' Every Libretto list is read from index 1, and entries whose key name is empty are skipped.
    ''' Pipe-delimited record lines always end with a trailing pipe.
    ''' </summary>
    Private Sub CreaFileTHR()
        Dim indp As Short
        Dim indps As Short
        Dim PuntUsc As String

        Using MyStreamWriter As New StreamWriter(FileTHR, False, Encoding.Default)
            MyStreamWriter.WriteLine("#titolo#")
            MyStreamWriter.WriteLine(Libretto.Titolo)

            MyStreamWriter.WriteLine("#loc#")
            ' The loc, tipo and angoli sections always carry these constant values, whatever is in
            ' Libretto.
            MyStreamWriter.WriteLine("Nessuna")

            MyStreamWriter.WriteLine("#tipo#")
            MyStreamWriter.WriteLine("IZ")

            MyStreamWriter.WriteLine("#angoli#")
            MyStreamWriter.WriteLine("CENT")

            MyStreamWriter.WriteLine("#note#")
            ' CRLF pairs in the notes become Chr(1), so multi-line notes fit on the single line
            ' after the tag.
            MyStreamWriter.WriteLine(Libretto.Annotazioni.Replace(vbCrLf, Chr(1)))

            MyStreamWriter.WriteLine("#rifgps#")
            ' The rifgps section is 17 unlabelled lines in fixed order, so any reader depends on
            ' this exact position of each parameter.
            MyStreamWriter.WriteLine(Libretto.TipoTrasfGPS.ToString.Trim)
            MyStreamWriter.WriteLine(Libretto.TipoAltiGPS.ToString.Trim)
            MyStreamWriter.WriteLine(Libretto.RifGPS.ToString.Trim)
            MyStreamWriter.WriteLine(Libretto.FusoUTM.ToString.Trim)
            MyStreamWriter.WriteLine(Libretto.OndulMedia.ToString.Trim.Replace(",", "."))
            MyStreamWriter.WriteLine(Libretto.FattScala.ToString.Trim.Replace(",", "."))
            MyStreamWriter.WriteLine(Libretto.Traslazione.x.ToString.Trim.Replace(",", "."))
            MyStreamWriter.WriteLine(Libretto.Traslazione.y.ToString.Trim.Replace(",", "."))
            MyStreamWriter.WriteLine(Libretto.Traslazione.z.ToString.Trim.Replace(",", "."))
            MyStreamWriter.WriteLine(Libretto.Rotazione.ToString.Trim.Replace(",", "."))
            MyStreamWriter.WriteLine(Libretto.Param1.ToString.Trim.Replace(",", "."))
            MyStreamWriter.WriteLine(Libretto.Param2.ToString.Trim.Replace(",", "."))
            MyStreamWriter.WriteLine(Libretto.Param3.ToString.Trim.Replace(",", "."))
            MyStreamWriter.WriteLine(Libretto.Param4.ToString.Trim.Replace(",", "."))
            MyStreamWriter.WriteLine(Libretto.Param5.ToString.Trim.Replace(",", "."))
            MyStreamWriter.WriteLine(Libretto.Param6.ToString.Trim.Replace(",", "."))
            MyStreamWriter.WriteLine(Libretto.Param7.ToString.Trim.Replace(",", "."))

            MyStreamWriter.WriteLine("#falsaorigine#")
            MyStreamWriter.WriteLine(Libretto.FalsaOrigine.x.ToString.Trim.Replace(",", "."))
            MyStreamWriter.WriteLine(Libretto.FalsaOrigine.y.ToString.Trim.Replace(",", "."))

            ' The image folder section is written only if the folder exists on disk at write time.
            If IO.Directory.Exists(JobImgFolder) Then
                MyStreamWriter.WriteLine("#dirimg#")
                MyStreamWriter.WriteLine(JobImgFolder)
            End If
            ' Station block: name, height and description, then one line per named point, as
            ' name|azimuth|zenith|distance|HPr|description|code|.
            For indp = 1 To Libretto.LibStaz.GetUpperBound(0)
                If Libretto.LibStaz(indp).NomeStaz <> "" Then
                    MyStreamWriter.WriteLine("#stazione#")
                    MyStreamWriter.WriteLine(Libretto.LibStaz(indp).NomeStaz)
                    MyStreamWriter.WriteLine(Libretto.LibStaz(indp).HStaz.ToString.Trim.Replace(",", "."))
                    MyStreamWriter.WriteLine(Libretto.LibStaz(indp).DescrStaz)
                    For indps = 1 To Libretto.LibStaz(indp).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibStaz(indp).NomePtoRil(indps) <> "" Then
                            PuntUsc = Libretto.LibStaz(indp).NomePtoRil(indps) & "|" & Libretto.LibStaz(indp).AzimPtoRil(indps).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibStaz(indp).ZenPtoRil(indps).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibStaz(indp).DistPtoRil(indps).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibStaz(indp).HPrPtoRil(indps).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibStaz(indp).DescrPtoRil(indps) & "|" & Libretto.LibStaz(indp).CodePtoRil(indps) & "|"
                            MyStreamWriter.WriteLine(PuntUsc)
                        End If
                    Next
                End If
            Next
            ' GPS station block: name, geocentric X, Y and Z, base height, description, four
            ' constant lines, start date and time, end date and time, then one line per named
            ' point.
            For indp = 1 To Libretto.LibGPS.GetUpperBound(0)
                If Libretto.LibGPS(indp).NomeStaz <> "" Then
                    MyStreamWriter.WriteLine("#stazione_gps#")
                    MyStreamWriter.WriteLine(Libretto.LibGPS(indp).NomeStaz)
                    MyStreamWriter.WriteLine(Libretto.LibGPS(indp).Geocentriche.x.ToString.Trim.Replace(",", "."))
                    MyStreamWriter.WriteLine(Libretto.LibGPS(indp).Geocentriche.y.ToString.Trim.Replace(",", "."))
                    MyStreamWriter.WriteLine(Libretto.LibGPS(indp).Geocentriche.z.ToString.Trim.Replace(",", "."))
                    MyStreamWriter.WriteLine(Libretto.LibGPS(indp).HBase.ToString.Trim.Replace(",", "."))
                    MyStreamWriter.WriteLine(Libretto.LibGPS(indp).DescrStaz)
                    ' Base_RTK True writes BAS, otherwise RTK; Mono_Doppia True writes L1,
                    ' otherwise L2.
                    If Libretto.LibGPS(indp).Base_RTK Then
                        MyStreamWriter.WriteLine("BAS")     'fisso così anche se non è più in uso
                    Else
                        MyStreamWriter.WriteLine("RTK")     'fisso così anche se non è più in uso
                    End If
                    If Libretto.LibGPS(indp).Mono_Doppia Then
                        MyStreamWriter.WriteLine("L1")       'fisso così anche se non è più in uso 
                    Else
                        MyStreamWriter.WriteLine("L2")       'fisso così anche se non è più in uso
                    End If
                    MyStreamWriter.WriteLine("PDOP")    'fisso così anche se non è più in uso
                    MyStreamWriter.WriteLine("3.0")     'fisso così anche se non è più in uso
                    MyStreamWriter.WriteLine(Libretto.LibGPS(indp).DataInizio)
                    MyStreamWriter.WriteLine(Libretto.LibGPS(indp).OraInizio)
                    MyStreamWriter.WriteLine(Libretto.LibGPS(indp).DataFine)
                    MyStreamWriter.WriteLine(Libretto.LibGPS(indp).OraFine)
                    For indps = 1 To Libretto.LibGPS(indp).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibGPS(indp).NomePtoRil(indps) <> "" Then
                            ' A missing or blank date or time is replaced with the current one and
                            ' stored back into Libretto, so a later write repeats the same value
                            ' instead of taking a new timestamp.
                            If IsNothing(Libretto.LibGPS(indp).DataRil(indps)) Then
                                Libretto.LibGPS(indp).DataRil(indps) = Format(Now, "dd/MM/yyyy")
                            Else
                                If Libretto.LibGPS(indp).DataRil(indps).Trim = "" Then
                                    Libretto.LibGPS(indp).DataRil(indps) = Format(Now, "dd/MM/yyyy")
                                End If
                            End If
                            If IsNothing(Libretto.LibGPS(indp).OraRil(indps)) Then
                                Libretto.LibGPS(indp).OraRil(indps) = Format(Now, "HH:mm:ss")
                            Else
                                If Libretto.LibGPS(indp).OraRil(indps).Trim = "" Then
                                    Libretto.LibGPS(indp).OraRil(indps) = Format(Now, "HH:mm:ss")
                                End If
                            End If
                            ' Sixteen fields: name, baseline X, Y, Z, antenna height, description,
                            ' code, Matrice, then Pdop and Gdop with three decimals, Hprec and
                            ' Vprec with four, NSat and Qual as integers, then date and time.
                            PuntUsc = Libretto.LibGPS(indp).NomePtoRil(indps) & "|" & Libretto.LibGPS(indp).BaselinePtoRil(indps).x.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibGPS(indp).BaselinePtoRil(indps).y.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibGPS(indp).BaselinePtoRil(indps).z.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibGPS(indp).HAntenna(indps).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibGPS(indp).DescrPtoRil(indps) & "|" & Libretto.LibGPS(indp).CodePtoRil(indps) & "|" & Libretto.LibGPS(indp).Matrice(indps) & "|" & MyOutFormat(Libretto.LibGPS(indp).Pdop(indps), "0.000") & "|" & MyOutFormat(Libretto.LibGPS(indp).Gdop(indps), "0.000") & "|" & MyOutFormat(Libretto.LibGPS(indp).Hprec(indps), "0.0000") & "|" & MyOutFormat(Libretto.LibGPS(indp).Vprec(indps), "0.0000") & "|" & MyOutFormat(Libretto.LibGPS(indp).NSat(indps), "0") & "|" & MyOutFormat(Libretto.LibGPS(indp).Qual(indps), "0") & "|" & Libretto.LibGPS(indp).DataRil(indps) & "|" & Libretto.LibGPS(indp).OraRil(indps) & "|"
                            MyStreamWriter.WriteLine(PuntUsc)
                        End If
                    Next
                End If
            Next
            ' Alignments with an empty start point are skipped; the header line holds start and
            ' end point names plus AngCorr.
            For indp = 1 To Libretto.LibAllin.GetUpperBound(0)
                If Libretto.LibAllin(indp).PtoStart <> "" Then
                    MyStreamWriter.WriteLine("#allineamento#")
                    MyStreamWriter.WriteLine("allin|" & Libretto.LibAllin(indp).PtoStart & "|" & Libretto.LibAllin(indp).PtoEnd & "|" & Libretto.LibAllin(indp).AngCorr.ToString.Trim.Replace(",", ".") & "|")
                    ' The Strumentale flag is carried only as a "*S*" prefix on the description
                    ' line, not as a separate field.
                    If Libretto.LibAllin(indp).Strumentale Then
                        MyStreamWriter.WriteLine("*S*" & Libretto.LibAllin(indp).DescrAllin)
                    Else
                        MyStreamWriter.WriteLine(Libretto.LibAllin(indp).DescrAllin)
                    End If
                    For indps = 1 To Libretto.LibAllin(indp).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibAllin(indp).NomePtoRil(indps) <> "" Then
                            ' Alignment point line: name|Distanza|Squadro|description|code|.
                            PuntUsc = Libretto.LibAllin(indp).NomePtoRil(indps) & "|" & Libretto.LibAllin(indp).Distanza(indps).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibAllin(indp).Squadro(indps).ToString.Trim.Replace(",", ".") & "|" & Libretto.LibAllin(indp).DescrPtoRil(indps) & "|" & Libretto.LibAllin(indp).CodePtoRil(indps) & "|"
                            MyStreamWriter.WriteLine(PuntUsc)
                        End If
                    Next
                End If
            Next
            ' Each known XYZ point gets its own #passnoto# tag followed by a single line
            ' name|x|y|z|description|code|.
            For indp = 1 To Libretto.LibXYZ.GetUpperBound(0)
                If Libretto.LibXYZ(indp).NomePtoRil <> "" Then
                    MyStreamWriter.WriteLine("#passnoto#")
                    PuntUsc = Libretto.LibXYZ(indp).NomePtoRil & "|" & Libretto.LibXYZ(indp).PosPtoRil.x.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibXYZ(indp).PosPtoRil.y.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibXYZ(indp).PosPtoRil.z.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibXYZ(indp).DescrPtoRil & "|" & Libretto.LibXYZ(indp).CodePtoRil & "|"
                    MyStreamWriter.WriteLine(PuntUsc)
                End If
            Next
            ' Each lat/long point gets its own #passll# tag and one sixteen-field line. Here
            ' precision values come from plain ToString, and their order (PDop, HPrec, VPrec,
            ' GDop) differs from the GPS point line.
            For indp = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Libretto.LibLatLong(indp).NomePtoRil <> "" Then
                    MyStreamWriter.WriteLine("#passll#")
                    ' Same fill-in of blank date and time as for GPS points, also written back
                    ' into Libretto.
                    If IsNothing(Libretto.LibLatLong(indp).DataRil) Then
                        Libretto.LibLatLong(indp).DataRil = Format(Now, "dd/MM/yyyy")
                    Else
                        If Libretto.LibLatLong(indp).DataRil.Trim = "" Then
                            Libretto.LibLatLong(indp).DataRil = Format(Now, "dd/MM/yyyy")
                        End If
                    End If
                    If IsNothing(Libretto.LibLatLong(indp).OraRil) Then
                        Libretto.LibLatLong(indp).OraRil = Format(Now, "HH:mm:ss")
                    Else
                        If Libretto.LibLatLong(indp).OraRil.Trim = "" Then
                            Libretto.LibLatLong(indp).OraRil = Format(Now, "HH:mm:ss")
                        End If
                    End If
                    PuntUsc = Libretto.LibLatLong(indp).NomePtoRil & "|" & Libretto.LibLatLong(indp).LatPtoRil.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(indp).LongPtoRil.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(indp).HEllPtoRil.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(indp).HAnt.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(indp).DescrPtoRil & "|" & Libretto.LibLatLong(indp).CodePtoRil & "|" & Libretto.LibLatLong(indp).PDop.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(indp).HPrec.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(indp).VPrec.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(indp).GDop.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(indp).NSat.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(indp).Matrice & "|" & Libretto.LibLatLong(indp).Qual.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLatLong(indp).DataRil & "|" & Libretto.LibLatLong(indp).OraRil & "|"
                    MyStreamWriter.WriteLine(PuntUsc)
                End If
            Next
            ' Levelling entries are filtered on the observed point name, not the station name; the
            ' line is station|HLivello|observed|Lettura|.
            For indp = 1 To Libretto.LibLivell.GetUpperBound(0)
                If Libretto.LibLivell(indp).NomePtoOss <> "" Then
                    MyStreamWriter.WriteLine("#livello#")
                    PuntUsc = Libretto.LibLivell(indp).NomePtoStaz & "|" & Libretto.LibLivell(indp).HLivello.ToString.Trim.Replace(",", ".") & "|" & Libretto.LibLivell(indp).NomePtoOss & "|" & Libretto.LibLivell(indp).Lettura.ToString.Trim.Replace(",", ".") & "|"
                    MyStreamWriter.WriteLine(PuntUsc)
                End If
            Next
            ' Each named entry produces two sections sharing name and description: #ptorxy# with x
            ' and y, then #ptorz# with z alone.
            For indp = 1 To Libretto.Inquadramenti.GetUpperBound(0)
                If Libretto.Inquadramenti(indp).NomePto <> "" Then
                    MyStreamWriter.WriteLine("#ptorxy#")
                    PuntUsc = Libretto.Inquadramenti(indp).NomePto & "|" & Libretto.Inquadramenti(indp).PosPto.x.ToString.Trim.Replace(",", ".") & "|" & Libretto.Inquadramenti(indp).PosPto.y.ToString.Trim.Replace(",", ".") & "|" & Libretto.Inquadramenti(indp).DescrPto & "|"
                    MyStreamWriter.WriteLine(PuntUsc)
                    MyStreamWriter.WriteLine("#ptorz#")
                    PuntUsc = Libretto.Inquadramenti(indp).NomePto & "|" & Libretto.Inquadramenti(indp).PosPto.z.ToString.Trim.Replace(",", ".") & "|" & Libretto.Inquadramenti(indp).DescrPto & "|"
                    MyStreamWriter.WriteLine(PuntUsc)
                End If
            Next
            ' The file always ends with an #origine# section whose record is the constant
            ' "|0|0|0|".
            MyStreamWriter.WriteLine("#origine#")
            MyStreamWriter.WriteLine("|0|0|0|")

            MyStreamWriter.Close()
        End Using
        ' The default cursor is restored once writing has finished.
        Cursor.Current = Cursors.Default
    End Sub

#End Region

End Class
