' Imports one instrument survey project into the shared Libretto survey book. Points come from the
' SQLite Entity table and from the first .gpt text file beside the database, all held in a 1-based
' PuntiGPS array. The Point and GPSCoordinate tables are then joined onto that array by text ID.
' Points whose base reference matches a GPS station become baselines under that station. Points
' with no base go to LibLatLong, and optionally every point with local coordinates goes to LibXYZ.
' If none of these lists gets an entry, the import counts as failed.
Imports System.IO
Imports System.Data.SQLite
Imports Language.Lingue.ModGlobalTranslate
Imports EvreRia

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Region "Importa AlphaGeo Database SD"
    ''' <summary>
    ''' Returns True only after the whole import succeeds. It returns False if GetDatabaseParam
    ''' fails, if the connection cannot open, if any read throws (after a message), or if nothing
    ''' usable was produced. Libretto and EntCAD are cleared before the database is touched, so a
    ''' failed import still leaves them emptied.
    ''' </summary>
    Private Function Importa_AlphaGeoDatabase_SD(ByVal FileStrum As String, ByVal NomeStrum As String) As Boolean
        Dim PosE As Co3D
        Dim stato As String
        ' i and K are never changed after being zeroed below, so they only take part in the final
        ' emptiness test. Lista counts LibLatLong entries and PtoTemp counts LibXYZ entries.
        Dim i, J, K, Lista, ListaAppRagg, PtoTemp As Short
        Dim CalcoloGeo As New CalcGPS
        Dim LatP, LonP As Double
        Dim H_EllP As Single
        Dim StrTmp1 As String
        Dim PuntiGPS() As PuntoGPS
        Dim i1 As Integer
        Dim strappoggio As String

        strappoggio = ""
        i = 0
        J = 0
        K = 0
        Lista = 0
        PtoTemp = 0



        Dim DataTmp As Date
        Dim Contapunti As Integer


        ' Each list is cut back to a single slot at index 0. The loops below fill from index 1, so
        ' every import starts from an empty book.
        ReDim EntCAD(CShort(0))
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        ReDim PuntiGPS(0)
        Contapunti = 0

        StrTmp1 = NomeStrum
        ' Only the file name is kept, taken from after the last backslash. A path with no
        ' backslash gives LastIndexOf = -1, so the whole string is kept.
        Libretto.Annotazioni = "Importazione file formato " & NomeStrum & vbNewLine & FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        Dim StrConn As String = ""
        Cursor.Current = Cursors.WaitCursor
        ' StrConn is filled by GetDatabaseParam from the file path. On a False result the whole
        ' import is skipped and the function returns False at the end.
        If (GetDatabaseParam(StrConn, FileStrum)) Then
            Dim DbaseSD As SQLiteConnection = Nothing
            Dim Reader As SQLiteDataReader = Nothing
            Dim MySqlCommand As SQLiteCommand = Nothing
            Dim StrSql As String

            Try
                DbaseSD = New SQLiteConnection(StrConn)
                DbaseSD.Open()
            Catch ex As Exception
                Cursor.Current = Cursors.Default
                MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbNewLine & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End Try
            Try



                StrSql = "SELECT * FROM Entity"


                MySqlCommand = New SQLiteCommand(StrSql, DbaseSD)
                Reader = MySqlCommand.ExecuteReader()

                ' PuntiGPS grows in blocks of 500 and slot 0 is never used. The 501st point raises
                ' the bound from 500 to 1000 with ReDim Preserve instead of copying the array on
                ' every point.
                Dim stepContaPunti As Integer = 500
                ReDim PuntiGPS(stepContaPunti)


                While Reader.Read()
                    ' Only entities of Type 0 become points. Their ID is kept as trimmed text in
                    ' PtoId1, which is the key the Point table is matched on below.
                    If (Reader("Type") = 0) Then
                        Contapunti = Contapunti + 1
                        If (Contapunti > stepContaPunti) Then
                            stepContaPunti = stepContaPunti + 500
                            ReDim Preserve PuntiGPS(stepContaPunti)
                        End If
                        PuntiGPS(Contapunti).Nome = Reader("Name").ToString.Trim.ToUpper
                        PuntiGPS(Contapunti).PtoId1 = Reader("ID").ToString.Trim
                        PuntiGPS(Contapunti).PtoId2 = ""
                        PuntiGPS(Contapunti).descr = Reader("Code").ToString.Trim
                        PuntiGPS(Contapunti).Risorsa = Reader("ImageList")
                        PuntiGPS(Contapunti).Reference = ""
                        ' Qual starts at 7 and keeps that value only when no GPSCoordinate row is
                        ' later matched to the point.
                        PuntiGPS(Contapunti).Qual = 7
                        ' The array is sized 0..6; the Matrice strings built later read elements 1
                        ' to 6.
                        ReDim PuntiGPS(Contapunti).MatrixVarCov(6)
                        ' An empty code is replaced by "nn", and Code is its upper-case copy, so
                        ' no point reaches the book with a blank code.
                        If PuntiGPS(Contapunti).descr = "" Then
                            PuntiGPS(Contapunti).descr = "nn"
                        End If
                        PuntiGPS(Contapunti).Code = PuntiGPS(Contapunti).descr.ToUpper
                    End If
                End While

                Reader.Close()

                Dim strpath As String
                ' The database's folder, whichever separator the path uses (the platform's file dialog).
                strpath = Path.GetDirectoryName(FileStrum)

                Dim di As New IO.DirectoryInfo(strpath)
                ' Only the first file GetFiles returns is read, because the Exit For after its
                ' last line leaves the loop. With no .gpt file the loop body never runs.
                Dim aryFi As IO.FileInfo() = di.GetFiles("*.gpt")
                Dim fi As IO.FileInfo

                For Each fi In aryFi
                    If fi.Exists Then

                        Dim objReader As New IO.StreamReader(fi.FullName, GetFileEncoding(fi.FullName))
                        Dim stringa As String
                        Using (objReader)
                            Do While objReader.EndOfStream = False
                                stringa = objReader.ReadLine
                                ' After estrai, StrEstr holds the line's comma fields in this
                                ' layout: 0 name, 1-3 local x, y, z, 4-5 latitude and longitude in
                                ' degrees, 6 ellipsoidal height, 7 description. Because the comma
                                ' separates fields, decimals here must use a point for Val to read
                                ' them.
                                estrai(",", stringa, 9)
                                Contapunti = Contapunti + 1
                                If (Contapunti > stepContaPunti) Then
                                    stepContaPunti = stepContaPunti + 500
                                    ReDim Preserve PuntiGPS(stepContaPunti)
                                End If
                                PuntiGPS(Contapunti).Nome = StrEstr(0)
                                ' Text-file points have no PtoId1 or PtoId2. Their coordinates
                                ' come only from this line and are not overwritten by the database
                                ' joins below.
                                PuntiGPS(Contapunti).PtoId1 = ""
                                PuntiGPS(Contapunti).PtoId2 = ""
                                PuntiGPS(Contapunti).descr = StrEstr(7)
                                PuntiGPS(Contapunti).Risorsa = ""
                                PuntiGPS(Contapunti).Reference = ""
                                PuntiGPS(Contapunti).Qual = 7
                                PuntiGPS(Contapunti).MatrixVarCov = New Single(6) {}
                                If PuntiGPS(Contapunti).descr = "" Then
                                    PuntiGPS(Contapunti).descr = "nn"
                                End If
                                PuntiGPS(Contapunti).Code = PuntiGPS(Contapunti).descr.ToUpper
                                PuntiGPS(Contapunti).PosLoc.x = Val(StrEstr(1))
                                PuntiGPS(Contapunti).PosLoc.y = Val(StrEstr(2))
                                PuntiGPS(Contapunti).PosLoc.z = Val(StrEstr(3))
                                ' Degrees become radians, the unit stored in Lat and lon. For
                                ' example, 45 degrees times pi/180 gives 0.7854.
                                PuntiGPS(Contapunti).Lat = Val(StrEstr(4)) * Math.PI / 180
                                PuntiGPS(Contapunti).lon = Val(StrEstr(5)) * Math.PI / 180
                                PuntiGPS(Contapunti).H_ell = Val(StrEstr(6))

                            Loop
                            objReader.Close()
                            Exit For
                        End Using
                    Else
                        Exit For
                    End If
                Next

                ' Trims the spare capacity so that GetUpperBound(0) equals the point count for
                ' every later loop. With no points the array is left with only slot 0, and those
                ' loops do nothing.
                ReDim Preserve PuntiGPS(Contapunti)


                StrSql = "select * from Point"


                MySqlCommand.Dispose()
                MySqlCommand = New SQLiteCommand(StrSql, DbaseSD)
                Reader = MySqlCommand.ExecuteReader()
                ' A nested scan matches each Point row to every point with the same PtoId1, so the
                ' cost grows with rows times points. GPSID is stored in PtoId2 to link the point
                ' to its GPSCoordinate row next.
                While Reader.Read()
                    strappoggio = Reader("ID").ToString.Trim
                    For i1 = 1 To Contapunti

                        If PuntiGPS(i1).PtoId1 = strappoggio Then
                            ' Val reads only a point as the decimal separator, so a comma is
                            ' swapped first. "12,345" becomes 12.345, where it would otherwise
                            ' stop at the comma and give 12.
                            PuntiGPS(i1).PosLoc.x = Val(Reader("East").ToString.Replace(",", "."))
                            PuntiGPS(i1).PosLoc.y = Val(Reader("North").ToString.Replace(",", "."))
                            PuntiGPS(i1).PosLoc.z = Val(Reader("Height").ToString.Replace(",", "."))
                            PuntiGPS(i1).PtoId2 = Reader("GPSID").ToString.Trim
                        End If

                    Next
                End While
                Reader.Close()

                StrSql = "select * from GPSCoordinate"


                MySqlCommand.Dispose()
                MySqlCommand = New SQLiteCommand(StrSql, DbaseSD)
                Reader = MySqlCommand.ExecuteReader()

                ' This join needs PtoId2, which is set only by the Point pass above; Point must
                ' therefore be read before GPSCoordinate. Angles again arrive in degrees and are
                ' stored in radians.
                While Reader.Read()
                    strappoggio = Reader("ID").ToString.Trim
                    For i1 = 1 To Contapunti

                        If PuntiGPS(i1).PtoId2 = strappoggio Then
                            PuntiGPS(i1).Lat = Val(Reader("WGS84Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                            PuntiGPS(i1).lon = Val(Reader("WGS84Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                            PuntiGPS(i1).H_ell = Val(Reader("WGS84Altitude").ToString.Replace(",", "."))

                            PuntiGPS(i1).H_Ant = Val(Reader("Antenna_AntennaHeight").ToString.Replace(",", "."))
                            PuntiGPS(i1).PDop = Val(Reader("PDOP").ToString.Replace(",", "."))
                            PuntiGPS(i1).h_prec = Val(Reader("HRMS").ToString.Replace(",", "."))
                            PuntiGPS(i1).v_prec = Val(Reader("VRMS").ToString.Replace(",", "."))
                            PuntiGPS(i1).NSat = CShort(Val(Reader("Satellite_Solution").ToString.Replace(",", ".")))
                            ' The upper-case, trimmed Base_ID decides where the point ends up. A
                            ' value matching a station's NomeStaz makes it a baseline of that
                            ' station. An empty value sends it to LibLatLong.
                            PuntiGPS(i1).Reference = Reader("Base_ID").ToString.ToUpper.Trim
                            Try
                                ' Date and time both start as the same LocalTime text and are then
                                ' reformatted separately. Unreadable or failing values fall back
                                ' to the current date and time rather than leaving the fields
                                ' empty.
                                PuntiGPS(i1).DataRil = Reader("LocalTime").ToString.Trim
                                PuntiGPS(i1).OraRil = Reader("LocalTime").ToString.Trim
                            Catch ex As Exception
                                PuntiGPS(i1).DataRil = Format(Now, "dd/MM/yyyy")
                                PuntiGPS(i1).OraRil = Format(Now, "HH:mm:ss")
                            End Try
                            If IsDate(PuntiGPS(i1).DataRil) Then
                                DataTmp = Convert.ToDateTime(PuntiGPS(i1).DataRil)
                                PuntiGPS(i1).DataRil = Format(DataTmp, "dd/MM/yyyy")
                            Else
                                PuntiGPS(i1).DataRil = Format(Now, "dd/MM/yyyy")
                            End If
                            If IsDate(PuntiGPS(i1).OraRil) Then
                                DataTmp = Convert.ToDateTime(PuntiGPS(i1).OraRil)
                                PuntiGPS(i1).OraRil = Format(DataTmp, "HH:mm:ss")
                            Else
                                PuntiGPS(i1).OraRil = Format(Now, "HH:mm:ss")
                            End If
                            ' The base position is converted to geocentric coordinates only for
                            ' points that name a base, and it is stored in PosBase.
                            If PuntiGPS(i1).Reference <> "" Then
                                LatP = Val(Reader("Base_Latitude").ToString.Replace(",", ".")) * Math.PI / 180
                                LonP = Val(Reader("Base_Longitude").ToString.Replace(",", ".")) * Math.PI / 180
                                H_EllP = Val(Reader("Base_Altitude").ToString.Replace(",", "."))
                                CalcoloGeo.GeograficheToGeocentriche(LatP, LonP, H_EllP,
                                                                     3, PosE.x, PosE.y, PosE.z)
                                PuntiGPS(i1).PosBase = PosE

                            End If
                            stato = Reader("Position_State").ToString.Trim.ToUpper
                            ' Maps the solution state text to the numeric quality code. Any
                            ' unlisted state, PPP included, gets 0.
                            Select Case stato
                                Case "FIXED" : PuntiGPS(i1).Qual = 4
                                Case "FLOAT" : PuntiGPS(i1).Qual = 5
                                Case "DGNSS" : PuntiGPS(i1).Qual = 2
                                Case "SINGLE" : PuntiGPS(i1).Qual = 1
                                Case "PPP" : PuntiGPS(i1).Qual = 0
                                Case Else : PuntiGPS(i1).Qual = 0
                            End Select
                            ' Only the first point carrying this GPSID receives the row's data;
                            ' any later point with the same PtoId2 is not updated by this row.
                            Exit For

                        End If

                    Next
                End While
                Reader.Close()





            Catch ex As Exception

                MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbNewLine & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                               MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                If Reader IsNot Nothing Then
                    Reader.Close()
                End If
                DbaseSD.Close()
                If MySqlCommand IsNot Nothing Then
                    MySqlCommand.Dispose()
                End If
                DbaseSD.Dispose()
                Return False

            End Try
            DbaseSD.Close()
            MySqlCommand.Dispose()
            DbaseSD.Dispose()

            ' LibGPS was reset to one empty slot above, so the station loop below does work only
            ' for stations that exist in Libretto.LibGPS when it runs. That loop reads each
            ' station's NomeStaz and Geocentriche.
            MemorizzaReferenceObsato(PuntiGPS)

            For J = 1 To Libretto.LibGPS.GetUpperBound(0)
                ' ListaAppRagg restarts for each station. All of the station's parallel point
                ' arrays grow together by one slot per matched point, so they stay aligned at the
                ' same 1-based index.
                ListaAppRagg = 0
                For i1 = 1 To PuntiGPS.GetUpperBound(0)
                    If PuntiGPS(i1).Reference = Libretto.LibGPS(J).NomeStaz Then
                        ListaAppRagg = ListaAppRagg + 1
                        ReDim Preserve Libretto.LibGPS(J).NomePtoRil(ListaAppRagg)
                        ReDim Preserve Libretto.LibGPS(J).BaselinePtoRil(ListaAppRagg)
                        ReDim Preserve Libretto.LibGPS(J).HAntenna(ListaAppRagg)
                        ReDim Preserve Libretto.LibGPS(J).CodePtoRil(ListaAppRagg)
                        ReDim Preserve Libretto.LibGPS(J).DescrPtoRil(ListaAppRagg)
                        ReDim Preserve Libretto.LibGPS(J).Matrice(ListaAppRagg)
                        ReDim Preserve Libretto.LibGPS(J).Pdop(ListaAppRagg)
                        ReDim Preserve Libretto.LibGPS(J).Gdop(ListaAppRagg)
                        ReDim Preserve Libretto.LibGPS(J).Hprec(ListaAppRagg)
                        ReDim Preserve Libretto.LibGPS(J).Vprec(ListaAppRagg)
                        ReDim Preserve Libretto.LibGPS(J).NSat(ListaAppRagg)
                        ReDim Preserve Libretto.LibGPS(J).Qual(ListaAppRagg)
                        ReDim Preserve Libretto.LibGPS(J).DataRil(ListaAppRagg)
                        ReDim Preserve Libretto.LibGPS(J).OraRil(ListaAppRagg)
                        Libretto.LibGPS(J).NomePtoRil(ListaAppRagg) = PuntiGPS(i1).Nome
                        ' Builds the six matrix terms, elements 1 to 6, as one comma-separated
                        ' string. Each term's comma decimal is turned into a point so the decimal
                        ' comma cannot be mistaken for a separator. VerificaMatrice is then
                        ' applied to that string.
                        Libretto.LibGPS(J).Matrice(ListaAppRagg) = PuntiGPS(i1).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(i1).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(i1).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(i1).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(i1).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(i1).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                        VerificaMatrice(Libretto.LibGPS(J).Matrice(ListaAppRagg))
                        Libretto.LibGPS(J).Pdop(ListaAppRagg) = PuntiGPS(i1).PDop
                        Libretto.LibGPS(J).Gdop(ListaAppRagg) = PuntiGPS(i1).Gdop
                        Libretto.LibGPS(J).DescrPtoRil(ListaAppRagg) = PuntiGPS(i1).descr
                        Libretto.LibGPS(J).CodePtoRil(ListaAppRagg) = PuntiGPS(i1).Code
                        Libretto.LibGPS(J).Hprec(ListaAppRagg) = PuntiGPS(i1).h_prec
                        Libretto.LibGPS(J).Vprec(ListaAppRagg) = PuntiGPS(i1).v_prec
                        Libretto.LibGPS(J).NSat(ListaAppRagg) = PuntiGPS(i1).NSat
                        Libretto.LibGPS(J).Qual(ListaAppRagg) = PuntiGPS(i1).Qual
                        Libretto.LibGPS(J).HAntenna(ListaAppRagg) = PuntiGPS(i1).H_Ant
                        Libretto.LibGPS(J).DataRil(ListaAppRagg) = PuntiGPS(i1).DataRil
                        Libretto.LibGPS(J).OraRil(ListaAppRagg) = PuntiGPS(i1).OraRil

                        ' The baseline is the point's geocentric position minus the station's
                        ' stored geocentric position. It uses the same argument 3 that was used
                        ' for the base conversion above.
                        CalcoloGeo.GeograficheToGeocentriche(PuntiGPS(i1).Lat, PuntiGPS(i1).lon, PuntiGPS(i1).H_ell, 3, PosE.x, PosE.y, PosE.z)

                        Libretto.LibGPS(J).BaselinePtoRil(ListaAppRagg).x = PosE.x - Libretto.LibGPS(J).Geocentriche.x
                        Libretto.LibGPS(J).BaselinePtoRil(ListaAppRagg).y = PosE.y - Libretto.LibGPS(J).Geocentriche.y
                        Libretto.LibGPS(J).BaselinePtoRil(ListaAppRagg).z = PosE.z - Libretto.LibGPS(J).Geocentriche.z

                    End If
                Next
                ' Called once per station, after all of that station's points are attached.
                ModificaDataOraInizioFine(J)
            Next
            Lista = 0
            For i1 = 1 To PuntiGPS.GetUpperBound(0)
                ' Points with no base and a non-zero latitude or longitude become stand-alone
                ' geographic points. A point with both Lat and lon at 0 is treated as having no
                ' GPS position and is left out.
                If (PuntiGPS(i1).Reference = "" And (PuntiGPS(i1).Lat <> 0 Or PuntiGPS(i1).lon <> 0)) Then
                    Lista = Lista + 1
                    ReDim Preserve Libretto.LibLatLong(Lista)
                    Libretto.LibLatLong(Lista).NomePtoRil = PuntiGPS(i1).Nome
                    Libretto.LibLatLong(Lista).LatPtoRil = PuntiGPS(i1).Lat
                    Libretto.LibLatLong(Lista).LongPtoRil = PuntiGPS(i1).lon
                    Libretto.LibLatLong(Lista).HEllPtoRil = PuntiGPS(i1).H_ell
                    Libretto.LibLatLong(Lista).HAnt = PuntiGPS(i1).H_Ant
                    Libretto.LibLatLong(Lista).DescrPtoRil = PuntiGPS(i1).descr
                    Libretto.LibLatLong(Lista).CodePtoRil = PuntiGPS(i1).Code
                    Libretto.LibLatLong(Lista).PDop = PuntiGPS(i1).PDop
                    Libretto.LibLatLong(Lista).GDop = PuntiGPS(i1).Gdop
                    Libretto.LibLatLong(Lista).HPrec = PuntiGPS(i1).h_prec
                    Libretto.LibLatLong(Lista).VPrec = PuntiGPS(i1).v_prec
                    Libretto.LibLatLong(Lista).NSat = PuntiGPS(i1).NSat
                    Libretto.LibLatLong(Lista).Matrice = PuntiGPS(i1).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(i1).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(i1).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(i1).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(i1).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & PuntiGPS(i1).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                    VerificaMatrice(Libretto.LibLatLong(Lista).Matrice)
                    Libretto.LibLatLong(Lista).Qual = PuntiGPS(i1).Qual
                    Libretto.LibLatLong(Lista).DataRil = PuntiGPS(i1).DataRil
                    Libretto.LibLatLong(Lista).OraRil = PuntiGPS(i1).OraRil

                End If
            Next
            PtoTemp = 0
            ' With OpAgg1 ticked, every point with any non-zero local coordinate is also copied to
            ' LibXYZ, whether or not it has a base.
            If OpAgg1.Checked = True Then
                For i1 = 1 To PuntiGPS.GetUpperBound(0)
                    If PuntiGPS(i1).PosLoc.x <> 0 Or PuntiGPS(i1).PosLoc.y <> 0 Or PuntiGPS(i1).PosLoc.z <> 0 Then
                        PtoTemp = PtoTemp + 1
                        ReDim Preserve Libretto.LibXYZ(PtoTemp)
                        Libretto.LibXYZ(PtoTemp).NomePtoRil = PuntiGPS(i1).Nome
                        Libretto.LibXYZ(PtoTemp).PosPtoRil = PuntiGPS(i1).PosLoc
                        Libretto.LibXYZ(PtoTemp).DescrPtoRil = PuntiGPS(i1).descr
                        Libretto.LibXYZ(PtoTemp).CodePtoRil = PuntiGPS(i1).Code
                    End If
                Next
            End If

            Libretto.Titolo = StrTmp1
            ' Because i and K are always 0 here, the import fails only when there is no station in
            ' LibGPS, no LibLatLong point and no LibXYZ point.
            If i = 0 And Libretto.LibGPS.GetUpperBound(0) = 0 And K = 0 And Lista = 0 And PtoTemp = 0 Then
                MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"),
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            ' Removing duplicate GPS measures is optional and runs after all lists are filled.
            ' SistemaPuntiLatLongSuBase and AggiungiVRS run on every successful import.
            If OpAgg2.Checked = True Then
                EliminaMisureGpsDoppie()
            End If
            SistemaPuntiLatLongSuBase()
            AggiungiVRS()
            Return True
        Else
            Return False
        End If
    End Function

#End Region


End Class
