' Helpers for the form that clean up parsed text (point names, descriptions, angles, covariance
' strings), look up or append entries in the 1-based arrays used while importing, and turn
' collected points into GPS stations in Libretto.LibGPS. Every array here leaves index 0 unused
' and loops from 1, and lookups return -1 when nothing matches. Points are gathered with
' IndicePuntoGPS first; the two reference routines then read that array and rebuild
' Libretto.LibGPS. Several helpers read the StrEstr buffer straight after calling estrai, so no
' other estrai call may run in between. The two alignment helpers share Azimut and the Libretto
' point lists.
Imports ImportDll.ThImport.TipoEstModRil
Imports System.Math

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Checks each character against the digits and the period, so "12.5" passes and "12,5" or "-3"
    ''' fail. An empty string never enters the loop and returns True.
    ''' </summary>
    Private Function SoloNumeri(ByVal stri As String) As Boolean
        Dim i As Short, chr As String = ""
        For i = 1 To stri.Length
            chr = stri.Substring(i - 1, 1)
            If chr <> "0" And chr <> "1" And chr <> "2" And chr <> "3" And chr <> "4" And
                chr <> "5" And chr <> "6" And chr <> "7" And chr <> "8" And chr <> "9" And chr <> "." Then SoloNumeri = False : Exit Function
        Next i
        SoloNumeri = True
    End Function

    ''' <summary>
    ''' The first token goes to y and the second to x, so an input of "10 20 5" gives x=20, y=10,
    ''' z=5. z is read only when estrai reports exactly three parts; otherwise it stays 0.
    ''' </summary>
    Private Function CoordHexml(ByVal XmlStri As String) As Co3D
        Dim nParz As Short = estrai(" ", XmlStri, 3)
        CoordHexml.y = Val(StrEstr(0))
        CoordHexml.x = Val(StrEstr(1))
        If nParz = 3 Then CoordHexml.z = Val(StrEstr(2)) Else CoordHexml.z = 0
    End Function

    ''' <summary>
    ''' Makes the name upper case and turns spaces into underscores, then cuts it at the first "@":
    ''' "pt 1@abc" becomes "PT_1". An "@" in the first position is kept because the test needs an
    ''' index above 0.
    ''' </summary>
    Private Sub SistemaNomeLeica(ByRef NomeP As String)

        NomeP = NomeP.ToUpper
        NomeP = NomeP.Replace(" ", "_")
        Dim jJ As Short = NomeP.IndexOf("@")
        If jJ > 0 Then NomeP = NomeP.Substring(0, jJ)

    End Sub

    Private Sub SistemaDescrizione(ByRef Descr As String)

        ' CR/LF pairs are replaced before single CR and LF, so a line break becomes one underscore
        ' rather than two. Pipe characters are also replaced.
        Descr = Descr.Replace(vbCrLf, "_").Replace("|", "_")
        Descr = Descr.Replace(vbCr, "_")
        Descr = Descr.Replace(vbLf, "_")

        ' Only text longer than 120 characters is cut, and it is cut to 110. A 115-character
        ' description stays as it is.
        If Descr.Length > 120 Then
            Descr = Descr.Substring(0, 110)
        End If

    End Sub
    ''' <summary>
    ''' Unit 1 is gon (200 = PI), 2 is decimal degrees (180 = PI), 3 hands the text form of the
    ''' value to DegToRad_1, and 4 is already radians. For example, 100 in unit 1 and 90 in unit 2
    ''' both give PI/2.
    ''' </summary>
    Private Function FromAngUnitToRad(ByVal Aunit As Short, ByVal AngValue As Double) As Double
        Select Case Aunit
            Case 1
                Return AngValue * PI / 200
            Case 2
                Return AngValue * PI / 180
            Case 3
                ' The decimal comma is swapped for a period so that DegToRad_1 gets the same text
                ' whatever the current culture.
                Return DegToRad_1(AngValue.ToString.Trim.Replace(",", "."))
            Case 4
                Return AngValue
        End Select
        ' Any unit code not listed falls back to the gon conversion.
        Return AngValue * PI / 200
    End Function

    ''' <summary>
    ''' Case-insensitive lookup by name. When the name is absent and SiNew is True, a new entry is
    ''' appended and its index is returned; otherwise the result is -1. Because PuntiLetti is ByRef,
    ''' the caller sees the enlarged array.
    ''' </summary>
    Private Function IndicePuntoGPS(ByRef PuntiLetti() As PuntoGPS, ByVal NomeP As String, ByVal SiNew As Boolean) As Integer

        Dim i As Integer
        For i = 1 To PuntiLetti.GetUpperBound(0)
            If PuntiLetti(i).Nome.ToUpper = NomeP.ToUpper Then
                IndicePuntoGPS = i
                Exit Function
            End If
        Next i

        If Not SiNew Then
            IndicePuntoGPS = -1
            Exit Function
        End If

        i = PuntiLetti.GetUpperBound(0) + 1
        ReDim Preserve PuntiLetti(i)
        ' Each new point gets its own 7-element covariance array (indices 0 to 6).
        ReDim PuntiLetti(i).MatrixVarCov(6)
        PuntiLetti(i).Nome = NomeP.ToUpper
        ' The text fields start as empty strings rather than Nothing, so later tests such as
        ' Reference <> "" and calls to ToUpper work on every point created here.
        PuntiLetti(i).DateTime = ""
        PuntiLetti(i).Descr = ""
        PuntiLetti(i).Code = ""
        PuntiLetti(i).Reference = ""
        PuntiLetti(i).DataRil = ""
        PuntiLetti(i).OraRil = ""
        PuntiLetti(i).PtoId1 = ""
        PuntiLetti(i).PtoId2 = ""
        IndicePuntoGPS = i

    End Function

    ''' <summary>
    ''' Collects the distinct Reference names (upper case, in order of first appearance), then
    ''' replaces Libretto.LibGPS with one station per name. A station's description, geocentric
    ''' position and start time come from the point whose own name equals that reference. When
    ''' several points share that name, the last one wins because the inner loop does not exit.
    ''' </summary>
    Private Sub TrovaReferenceLeica(ByVal PuntiLetti() As PuntoGPS)
        ' trova il punto base (s# precedente) e lo cerca nei punti GPS letti per prendere le coordinate
        ' lo imposta come stazione GPS

        Dim i As Integer, AppL As Short, NumStaz As Short
        Dim CalcoloGPS As New CalcGPS, GeoPont As Co3D
        Dim NameRef(0) As String, NumStazione As Short = 0
        For i = 1 To PuntiLetti.GetUpperBound(0)

            If PuntiLetti(i).Reference <> "" Then

                ' AppL ends above the upper bound only when no earlier name matched. That
                ' condition is what adds a new name at the next 1-based slot.
                For AppL = 1 To NameRef.GetUpperBound(0)
                    If NameRef(AppL) = PuntiLetti(i).Reference.ToUpper Then Exit For
                Next AppL

                If AppL > NameRef.GetUpperBound(0) Then
                    NumStazione = NumStazione + 1
                    ReDim Preserve NameRef(NumStazione)
                    NameRef(NumStazione) = PuntiLetti(i).Reference.ToUpper
                End If

            End If

        Next i

        ' se ho trovato almeno una stazione GPS
        If NumStazione Then

            ' ReDim without Preserve clears any stations already in the array. This happens only
            ' when at least one reference was found; otherwise Libretto.LibGPS is left untouched.
            ReDim Libretto.LibGPS(NumStazione)
            For NumStaz = 1 To NumStazione

                Libretto.LibGPS(NumStaz).NomeStaz = NameRef(NumStaz)

                ' cerco questo nome nei punti letti
                For i = 1 To PuntiLetti.GetUpperBound(0)
                    If PuntiLetti(i).Nome.ToUpper = Libretto.LibGPS(NumStaz).NomeStaz Then
                        ' ho trovato la stazione
                        Libretto.LibGPS(NumStaz).Metodo = 0
                        Libretto.LibGPS(NumStaz).HBase = 0
                        Libretto.LibGPS(NumStaz).DescrStaz = PuntiLetti(i).Descr
                        ' Latitude, longitude and ellipsoidal height of the matching point are
                        ' turned into X, Y, Z and written straight into GeoPont.
                        CalcoloGPS.GeograficheToGeocentriche(PuntiLetti(i).Lat, PuntiLetti(i).Lon, PuntiLetti(i).H_Ell, 3, GeoPont.x, GeoPont.y, GeoPont.z)
                        Libretto.LibGPS(NumStaz).Geocentriche = GeoPont
                        Dim DataT As DateTime

                        If PuntiLetti(i).DateTime <> "" Then
                            ' la leica non ha data ora di acquisizione
                            Try
                                ' Characters 0 to 9 are read as the date and everything from index
                                ' 11 on as the time, which skips the separator at index 10. A
                                ' string shorter than 10 characters makes Substring throw, and the
                                ' catch then falls back to the current date and time.
                                If IsDate(PuntiLetti(i).DateTime.Substring(0, 10)) Then
                                    DataT = Convert.ToDateTime(PuntiLetti(i).DateTime.Substring(0, 10))
                                    Libretto.LibGPS(NumStaz).DataInizio = Format(DataT, "dd/MM/yyyy")
                                Else
                                    Libretto.LibGPS(NumStaz).DataInizio = PuntiLetti(i).DateTime.Substring(0, 10)

                                End If
                                If IsDate(PuntiLetti(i).DateTime.Substring(11)) Then
                                    DataT = Convert.ToDateTime(PuntiLetti(i).DateTime.Substring(11))
                                    Libretto.LibGPS(NumStaz).OraInizio = Format(DataT, "H:mm")
                                Else
                                    Libretto.LibGPS(NumStaz).OraInizio = PuntiLetti(i).DateTime.Substring(11)

                                End If
                            Catch ex As Exception
                                Libretto.LibGPS(NumStaz).DataInizio = Format(Now, "dd/MM/yyyy")
                                Libretto.LibGPS(NumStaz).OraInizio = Format(Now, "H:mm")
                            End Try

                        Else
                            Libretto.LibGPS(NumStaz).DataInizio = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(NumStaz).OraInizio = Format(Now, "H:mm")
                        End If

                        ' The end date and time are always the moment of import, not values read
                        ' from the file.
                        Libretto.LibGPS(NumStaz).DataFine = Format(Now, "dd/MM/yyyy")
                        Libretto.LibGPS(NumStaz).OraFine = Format(Now, "H:mm")

                    End If
                Next i

            Next NumStaz
            CalcoloGPS = Nothing

        End If

    End Sub

    ''' <summary>
    ''' Builds the same distinct list of references as TrovaReferenceLeica, but a station matches
    ''' the first point whose Reference equals it. The position comes from that point's PosBase,
    ''' with no conversion. The start time comes from that point and the end time from the last
    ''' point in the array.
    ''' </summary>
    Private Sub MemorizzaReferenceObsato(ByVal PuntiLetti() As PuntoGPS)
        ' trova il punto base (s# precedente) e lo cerca nei punti GPS letti per prendere le coordinate
        ' lo imposta come stazione GPS

        Dim i As Integer, AppL As Short, NumStaz As Short
        Dim NameRef(0) As String, NumStazione As Short = 0
        For i = 1 To PuntiLetti.GetUpperBound(0)

            If PuntiLetti(i).Reference <> "" Then

                For AppL = 1 To NameRef.GetUpperBound(0)
                    If NameRef(AppL) = PuntiLetti(i).Reference.ToUpper Then Exit For
                Next AppL

                If AppL > NameRef.GetUpperBound(0) Then
                    NumStazione = NumStazione + 1
                    ReDim Preserve NameRef(NumStazione)
                    NameRef(NumStazione) = PuntiLetti(i).Reference.ToUpper
                End If

            End If

        Next i

        ' se ho trovato almeno una stazione GPS
        If NumStazione Then

            ReDim Libretto.LibGPS(NumStazione)
            For NumStaz = 1 To NumStazione

                Libretto.LibGPS(NumStaz).NomeStaz = NameRef(NumStaz)
                ' cerco questo nome nei punti letti

                For i = 1 To PuntiLetti.GetUpperBound(0)
                    ' In the first loop, Reference <> "" treats Nothing as empty in VB. Here
                    ' ToUpper would throw on Nothing, so the extra check is needed.
                    If Not IsNothing(PuntiLetti(i).Reference) Then
                        If PuntiLetti(i).Reference.ToUpper = Libretto.LibGPS(NumStaz).NomeStaz Then
                            ' ho trovato la stazione
                            Libretto.LibGPS(NumStaz).Metodo = 0
                            Libretto.LibGPS(NumStaz).HBase = 0
                            Libretto.LibGPS(NumStaz).DescrStaz = "Reference"
                            Libretto.LibGPS(NumStaz).Geocentriche = PuntiLetti(i).PosBase
                            Dim DataT As DateTime

                            If PuntiLetti(i).DateTime <> "" Then
                                ' The timestamp is split on spaces: part 0 is read as the date and
                                ' part 3 as the time. If a part is not a valid date, its field
                                ' keeps the default value from the ReDim above.
                                estrai(" ", PuntiLetti(i).DateTime, 4)
                                Try
                                    If IsDate(StrEstr(0)) Then
                                        DataT = Convert.ToDateTime(StrEstr(0))
                                        Libretto.LibGPS(NumStaz).DataInizio = Format(DataT, "dd/MM/yyyy")

                                    End If
                                    If IsDate(StrEstr(3)) Then
                                        DataT = Convert.ToDateTime(StrEstr(3))
                                        Libretto.LibGPS(NumStaz).OraInizio = Format(DataT, "HH:mm")
                                    End If
                                Catch ex As Exception
                                    Libretto.LibGPS(NumStaz).DataInizio = Format(Now, "dd/MM/yyyy")
                                    Libretto.LibGPS(NumStaz).OraInizio = Format(Now, "HH:mm")
                                End Try

                            Else
                                Libretto.LibGPS(NumStaz).DataInizio = Format(Now, "dd/MM/yyyy")
                                Libretto.LibGPS(NumStaz).OraInizio = Format(Now, "HH:mm")
                            End If

                            ' The end date and time are taken from the last point read, whichever
                            ' station it belongs to, so every station gets the same end.
                            If PuntiLetti(PuntiLetti.GetUpperBound(0)).DateTime <> "" Then
                                estrai(" ", PuntiLetti(PuntiLetti.GetUpperBound(0)).DateTime, 4)
                                Try
                                    If IsDate(StrEstr(0)) Then
                                        DataT = Convert.ToDateTime(StrEstr(0))
                                        Libretto.LibGPS(NumStaz).DataFine = Format(DataT, "dd/MM/yyyy")

                                    End If
                                    If IsDate(StrEstr(3)) Then
                                        DataT = Convert.ToDateTime(StrEstr(3))
                                        Libretto.LibGPS(NumStaz).OraFine = Format(DataT, "HH:mm")
                                    End If
                                Catch ex As Exception
                                    Libretto.LibGPS(NumStaz).DataFine = Format(Now, "dd/MM/yyyy")
                                    Libretto.LibGPS(NumStaz).OraFine = Format(Now, "HH:mm")
                                End Try

                            Else
                                Libretto.LibGPS(NumStaz).DataFine = Format(Now, "dd/MM/yyyy")
                                Libretto.LibGPS(NumStaz).OraFine = Format(Now, "HH:mm")
                            End If
                            ' Stops at the first point that uses this reference, so later points
                            ' cannot overwrite the start data.
                            Exit For
                        End If
                    End If
                Next i

            Next NumStaz
        End If


    End Sub

    ''' <summary>
    ''' Element 1 and the last element of the station's DataRil and OraRil become the start and end
    ''' values. A value replaces the current one only if it is non-empty and IsDate accepts it. Ult
    ''' is taken from DataRil, so OraRil must be at least as long.
    ''' </summary>
    Private Sub ModificaDataOraInizioFine(ByVal idxBase As Integer)

        Dim Ult As Integer = Libretto.LibGPS(idxBase).DataRil.Length - 1
        If Libretto.LibGPS(idxBase).DataRil(1) <> "" Then
            If IsDate(Libretto.LibGPS(idxBase).DataRil(1)) Then Libretto.LibGPS(idxBase).DataInizio = Libretto.LibGPS(idxBase).DataRil(1)
        End If

        If Libretto.LibGPS(idxBase).DataRil(Ult) <> "" Then
            If IsDate(Libretto.LibGPS(idxBase).DataRil(Ult)) Then Libretto.LibGPS(idxBase).DataFine = Libretto.LibGPS(idxBase).DataRil(Ult)
        End If

        'ORa inzio fine
        If Libretto.LibGPS(idxBase).OraRil(1) <> "" Then
            If IsDate(Libretto.LibGPS(idxBase).OraRil(1)) Then Libretto.LibGPS(idxBase).OraInizio = Libretto.LibGPS(idxBase).OraRil(1)
        End If

        If Libretto.LibGPS(idxBase).OraRil(Ult) <> "" Then
            If IsDate(Libretto.LibGPS(idxBase).OraRil(Ult)) Then Libretto.LibGPS(idxBase).OraFine = Libretto.LibGPS(idxBase).OraRil(Ult)
        End If

    End Sub

    ''' <summary>
    ''' Azimuth is measured clockwise from the +y axis toward +x, in the range 0 to 2*PI. For
    ''' example, dx=1, dy=-1 gives Atan(-1) = -PI/4, plus PI = 3*PI/4. dx=-1, dy=1 gives -PI/4 plus
    ''' 2*PI = 7*PI/4. A zero vector gives 0.
    ''' </summary>
    Private Sub Azimut(ByVal dx As Double, ByVal dy As Double, ByRef az As Double)

        If dy = 0 Then
            If dx > 0 Then az = PI / 2
            If dx < 0 Then az = PI * 3 / 2
            If dx = 0 Then az = 0 : Exit Sub
        Else
            az = Atan(dx / dy)
            If dy < 0 Then az = az + PI
            If az < 0 Then az = az + PI * 2
        End If
    End Sub

    ''' <summary>
    ''' Unit 0 parses a sexagesimal string to radians with DegToRad_1 and converts that to gon.
    ''' Every other unit returns the number as written, with a decimal comma accepted. The Single
    ''' result keeps about seven significant digits.
    ''' </summary>
    Private Function AngleRW5(ByVal UAng As Short, ByVal Angle As String) As Single
        Select Case UAng
            Case 0 ' sessgesimale
                AngleRW5 = DegToRad_1(Angle) * 200 / PI
            Case 1
                AngleRW5 = Val(Angle.Replace(",", "."))
            Case Else
                AngleRW5 = Val(Angle.Replace(",", "."))
        End Select
    End Function

    ''' <summary>
    ''' idx is the loop variable itself, so on a match it already holds the index when the sub
    ''' exits. If the loop ends without a match, idx is set to -1. The name comparison ignores case.
    ''' </summary>
    Private Sub TrovaXYZ(ByVal PuntiXYZ() As LibrettoXYZ, ByVal NomeP As String, ByRef idx As Short)
        For idx = 1 To PuntiXYZ.GetUpperBound(0)
            If PuntiXYZ(idx).NomePtoRil.ToUpper = NomeP.ToUpper Then Exit Sub
        Next idx
        idx = -1
    End Sub
    ''' <summary>
    ''' Looks up the alignment's start point, end point and first surveyed point among the first
    ''' NumXYZ entries of Libretto.LibXYZ, using exact case-sensitive names. It returns the angle,
    ''' in gon, from the start-to-end direction to the start-to-point direction.
    ''' </summary>
    Private Function AngoloOrientamentoAllinTrimble(ByVal idAll As Short, ByVal NumXYZ As Short) As Single
        Dim dx As Double, dy As Double, azstart As Double, aztarget As Double,
            Psta As Co3D, Ptrg As Co3D, Paup As Co3D, XpAll As Integer

        For XpAll = 1 To NumXYZ
            If Libretto.LibAllin(idAll).PtoStart = Libretto.LibXYZ(XpAll).NomePtoRil Then
                Psta = Libretto.LibXYZ(XpAll).PosPtoRil
            End If
            If Libretto.LibAllin(idAll).PtoEnd = Libretto.LibXYZ(XpAll).NomePtoRil Then
                Ptrg = Libretto.LibXYZ(XpAll).PosPtoRil
            End If
            If Libretto.LibAllin(idAll).NomePtoRil(1) = Libretto.LibXYZ(XpAll).NomePtoRil Then
                Paup = Libretto.LibXYZ(XpAll).PosPtoRil
            End If
        Next XpAll
        ' An unmatched Co3D keeps x=0 and y=0, so a point lying exactly at the origin is handled
        ' like a missing one. If any of the three is missing, the fixed value 50 is returned.
        If (Psta.x <> 0 Or Psta.y <> 0) And (Ptrg.x <> 0 Or Ptrg.y <> 0) And
                (Paup.x <> 0 Or Paup.y <> 0) Then
            dx = Ptrg.x - Psta.x
            dy = Ptrg.y - Psta.y
            Call Azimut(dx, dy, azstart)

            dx = Paup.x - Psta.x
            dy = Paup.y - Psta.y
            Call Azimut(dx, dy, aztarget)

            ' The difference is brought into the range -PI to PI by adding 2*PI to the smaller
            ' azimuth. For example, with azstart=0.1 and aztarget=6.2, azstart becomes about
            ' 6.383, and the result is about -0.183 rad, or -11.66 gon.
            If (aztarget - azstart) > PI Then
                azstart += PI * 2
                AngoloOrientamentoAllinTrimble = (aztarget - azstart) * 200 / PI
            Else
                If (aztarget - azstart) < -PI Then
                    aztarget += PI * 2
                    AngoloOrientamentoAllinTrimble = (aztarget - azstart) * 200 / PI
                Else
                    AngoloOrientamentoAllinTrimble = (aztarget - azstart) * 200 / PI
                End If
            End If
        Else
            AngoloOrientamentoAllinTrimble = 50
        End If


    End Function

    ''' <summary>
    ''' Takes "D:M:S" text, with quotes stripped and an optional leading minus. "12:30:36" gives 12
    ''' + 30/60 + 36/3600 = 12.51 degrees, converted to radians. Minutes are split between the first
    ''' and last colon. Text without a colon makes Substring throw, and this method does not catch
    ''' it.
    ''' </summary>
    Private Function DegToRad_HiTarghet(ByVal StriAng As String) As Double
        StriAng = StriAng.Replace("""", "").Trim
        Dim NegativeValue As Boolean = StriAng.StartsWith("-")
        StriAng = StriAng.Replace("-", "")
        ' Degrees and minutes go through CInt, so they must be whole numbers; only the seconds may
        ' carry decimals, read by Val with a period.
        Dim Deg As Short = CInt(StriAng.Substring(0, StriAng.IndexOf(":")))
        Dim Minut As Double = CInt(StriAng.Substring(StriAng.IndexOf(":") + 1, StriAng.LastIndexOf(":") - StriAng.IndexOf(":") - 1))
        Dim Sec As Double = Val(StriAng.Substring(StriAng.LastIndexOf(":") + 1))
        Minut /= 60
        Sec /= 3600
        DegToRad_HiTarghet = (Deg + Minut + Sec) / (180 / PI)
        If NegativeValue Then DegToRad_HiTarghet *= -1
    End Function

    ''' <summary>
    ''' Turns the markers d, m, °, ' into colons and removes s, then parses like the colon form. For
    ''' example, "12d30m36s" becomes "12:30:36", which is 12.51 degrees. Every minus sign is removed
    ''' after the sign has been recorded.
    ''' </summary>
    Private Function DegToRad_SurvX(ByVal StriAng As String) As Double
        Dim NegativeValue As Boolean = StriAng.StartsWith("-")
        StriAng = StriAng.Replace("-", "").Replace("s", "").Replace("d", ":").Replace("m", ":").Replace("°", ":").Replace("'", ":").Trim
        Dim Deg As Short = CInt(StriAng.Substring(0, StriAng.IndexOf(":")))
        Dim Minut As Double = CInt(StriAng.Substring(StriAng.IndexOf(":") + 1, StriAng.LastIndexOf(":") - StriAng.IndexOf(":") - 1))
        Dim Sec As Double = Val(StriAng.Substring(StriAng.LastIndexOf(":") + 1))
        Minut /= 60
        Sec /= 3600
        DegToRad_SurvX = (Deg + Minut + Sec) / (180 / PI)
        If NegativeValue Then DegToRad_SurvX *= -1
    End Function

    ''' <summary>
    ''' Normalises a comma-separated covariance string to six values with nine decimals. An all-zero
    ''' string is returned unchanged, and any count other than 6 or 7 values resets it to zeros.
    ''' </summary>
    Private Sub VerificaMatrice(ByRef Matrice As String)
        Dim AppParm() As String = {","}
        Dim ApptMatrix() As String = Matrice.Split(AppParm, StringSplitOptions.None)

        If Matrice <> "0,0,0,0,0,0" Then

            Dim NumParM As Short
            Try
                NumParM = ApptMatrix.GetUpperBound(0) + 1

            Catch ex As Exception
                NumParM = 0
                Matrice = "0,0,0,0,0,0"
                Exit Sub
            End Try

            If NumParM < 6 Or NumParM > 7 Then
                Matrice = "0,0,0,0,0,0"
                Exit Sub
            End If

            ' With a seventh value, the first six are each multiplied by it. For example,
            ' "1,2,3,4,5,6,0.5" becomes 0.5, 1, 1.5, 2, 2.5, 3. Convert.ToString can produce a
            ' decimal comma under some cultures, and Val stops reading at a comma, hence the
            ' Replace before Val re-reads the product.
            If NumParM = 7 Then
                ApptMatrix(0) = Convert.ToString(Val(ApptMatrix(0)) * Val(ApptMatrix(6))).Replace(",", ".")
                ApptMatrix(1) = Convert.ToString(Val(ApptMatrix(1)) * Val(ApptMatrix(6))).Replace(",", ".")
                ApptMatrix(2) = Convert.ToString(Val(ApptMatrix(2)) * Val(ApptMatrix(6))).Replace(",", ".")
                ApptMatrix(3) = Convert.ToString(Val(ApptMatrix(3)) * Val(ApptMatrix(6))).Replace(",", ".")
                ApptMatrix(4) = Convert.ToString(Val(ApptMatrix(4)) * Val(ApptMatrix(6))).Replace(",", ".")
                ApptMatrix(5) = Convert.ToString(Val(ApptMatrix(5)) * Val(ApptMatrix(6))).Replace(",", ".")
                Matrice = MyOutFormat(Val(ApptMatrix(0)), "0.000000000", 0) & "," & MyOutFormat(Val(ApptMatrix(1)), "0.000000000", 0) & "," & MyOutFormat(Val(ApptMatrix(2)), "0.000000000", 0) & "," & MyOutFormat(Val(ApptMatrix(3)), "0.000000000", 0) & "," & MyOutFormat(Val(ApptMatrix(4)), "0.000000000", 0) & "," & MyOutFormat(Val(ApptMatrix(5)), "0.000000000", 0)
                Exit Sub
            End If

            If NumParM = 6 Then
                For NumParM = 0 To 5
                    ApptMatrix(NumParM) = ApptMatrix(NumParM).Replace(",", ".")
                Next NumParM
                Matrice = MyOutFormat(Val(ApptMatrix(0)), "0.000000000", 0) & "," & MyOutFormat(Val(ApptMatrix(1)), "0.000000000", 0) & "," & MyOutFormat(Val(ApptMatrix(2)), "0.000000000", 0) & "," & MyOutFormat(Val(ApptMatrix(3)), "0.000000000", 0) & "," & MyOutFormat(Val(ApptMatrix(4)), "0.000000000", 0) & "," & MyOutFormat(Val(ApptMatrix(5)), "0.000000000", 0)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Case-insensitive search of EntCAD by idEnt. It starts at index 1 and sets -1 when no entity
    ''' matches.
    ''' </summary>
    Private Sub TrovaIndiceEntByid(ByVal idEnt As String, ByRef idxEnt As Short)
        Dim XpP1 As Short
        For XpP1 = 1 To EntCAD.GetUpperBound(0)
            If EntCAD(XpP1).idEnt.ToLower = idEnt.ToLower Then idxEnt = XpP1 : Exit Sub
        Next XpP1
        idxEnt = -1
    End Sub

    ''' <summary>
    ''' Appends a point name to the entity's 1-based ListPoint only if it is not already there
    ''' (exact, case-sensitive match). Numv is raised before the ReDim, so it always equals the
    ''' list's upper bound.
    ''' </summary>
    Private Sub AggiungiPuntoEntCAD(ByVal idxEnt As Short, ByVal NomePunto As String)
        Dim XpP1 As Short
        For XpP1 = 1 To EntCAD(idxEnt).Numv
            If EntCAD(idxEnt).ListPoint(XpP1) = NomePunto Then Exit Sub
        Next XpP1
        EntCAD(idxEnt).Numv = EntCAD(idxEnt).Numv + 1
        ReDim Preserve EntCAD(idxEnt).ListPoint(EntCAD(idxEnt).Numv)
        EntCAD(idxEnt).ListPoint(EntCAD(idxEnt).Numv) = NomePunto
    End Sub

    ''' <summary>
    ''' Maps a line-style name, ignoring case, to the entity's line type. Unknown names, such as an
    ''' empty string, become a solid line.
    ''' </summary>
    Private Sub AttribuisciTipoLineaHEXML(ByVal idxEnt As Short, ByVal Style As String)
        Select Case Style.ToLower
            Case "solid"
                EntCAD(idxEnt).TipoLinea = EnumLineType.Line
            Case "dot"
                EntCAD(idxEnt).TipoLinea = EnumLineType.Dotline
            Case "dash"
                EntCAD(idxEnt).TipoLinea = EnumLineType.Dashline
            Case "dashdot"
                EntCAD(idxEnt).TipoLinea = EnumLineType.Dashpointline
            Case Else
                EntCAD(idxEnt).TipoLinea = EnumLineType.Line
        End Select
    End Sub


End Class
