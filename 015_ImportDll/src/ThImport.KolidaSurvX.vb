' Imports a comma-separated GPS point export into the form's shared Libretto record. Each data
' line becomes a GPS point. Points naming a reference base become baselines under that base, and
' points with no reference become stand-alone latitude/longitude entries. When OpAgg1 is checked,
' points with local coordinates are also copied as XYZ entries. Reading first fills a temporary
' point array and a list of distinct bases, and only after the file is closed are bases converted
' and stored in LibGPS, so CercaStazioneGPS can match rovers to them. The import fails if reading
' throws or if every final counter stays zero.
Imports System.IO
Imports System.Math
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Region "Dichiarazioni"
#End Region

    ''' <summary>
    ''' Returns True once entries are imported and AggiungiVRS has run, and False on a read error or
    ''' an empty result. Every Libretto list is first reset to a single slot 0 that is left unused,
    ''' so imported entries start at index 1 and any previous import is discarded.
    ''' </summary>
    Private Function Importa_Kolida_SurvX(ByVal FileStrum As String, JobName As String) As Boolean

        Dim NomeAssOringale As String
        Dim T As Co3D
        Dim IndexPrisma As Int16
        Dim IndexStaz As Int16
        Dim IndexBasel As Int16
        Dim IndexAt90 As Int16
        Dim IndexPtoXYZ As Int16
        Dim PtoBaseTopoGPS() As PuntoTopo
        Dim CoordGeo As CalcGPS
        Dim N_PtoBaseTopoGPS As Int16
        Dim F As StreamReader
        Dim Rigo As String
        Dim NumCoordGPS_TPS, d As Int32
        Dim Y As Short
        Dim PtoApp() As PuntoGPS
        Dim Data As DateTime

        CoordGeo = New CalcGPS

        IndexPrisma = 0
        IndexStaz = 0
        IndexBasel = 0
        IndexAt90 = 0
        IndexPtoXYZ = 0
        N_PtoBaseTopoGPS = 0
        ' Slot 0 of the base list stays empty, and bases are appended from index 1, matching the
        ' 1-based loop that later copies them into LibGPS.
        ReDim PtoBaseTopoGPS(N_PtoBaseTopoGPS)
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        NomeAssOringale = JobName

        F = New StreamReader(FileStrum, GetFileEncoding(FileStrum))

        ' The buffer grows in steps of 500. Record n is stored at index n with slot 0 unused, so
        ' the 501st record triggers the first growth to 1000.
        d = 500
        ReDim PtoApp(d)
        NumCoordGPS_TPS = 0
        ' Data defaults to Now, so if no record carries a parsable date, the bases' start time
        ' equals the import time.
        Data = Now
        Try
            ' The first line is read and discarded as a header row, so a file holding only that
            ' line produces no records.
            Rigo = F.ReadLine
            While F.EndOfStream = False
                NumCoordGPS_TPS += 1
                If NumCoordGPS_TPS > d Then
                    d += 500
                    ReDim Preserve PtoApp(d)
                End If

                Rigo = F.ReadLine
                ' Fields are then taken from StrEstr by fixed column position.
                estrai(",", Rigo, 0)

                With PtoApp(NumCoordGPS_TPS)
                    .Nome = StrEstr(0).ToUpper
                    .Descr = StrEstr(1)
                    .Code = StrEstr(1).ToUpper

                    ' A latitude containing "d", ":" or "°" after its first character is treated
                    ' as a sexagesimal text and passed to DegToRad_SurvX. Otherwise it is decimal
                    ' degrees, for example 45.5 becomes 45.5*PI/180, about 0.7941 radians.
                    If StrEstr(8).IndexOf("d") > 0 _
                        Or StrEstr(8).IndexOf(":") > 0 Or StrEstr(8).IndexOf("°") > 0 Then
                        .Lat = DegToRad_SurvX(StrEstr(8))
                        .Lon = DegToRad_SurvX(StrEstr(9))
                        .H_Ell = Val(StrEstr(10))
                    Else
                        .Lat = Val(StrEstr(8)) * PI / 180
                        .Lon = Val(StrEstr(9)) * PI / 180
                        .H_Ell = Val(StrEstr(10))
                    End If

                    .H_Ant = Val(StrEstr(11))
                    ' Column 12 goes to y and column 13 goes to x, so the local pair is stored
                    ' swapped relative to file order.
                    .PosLoc.y = Val(StrEstr(12))
                    .PosLoc.x = Val(StrEstr(13))
                    .PosLoc.z = Val(StrEstr(14))
                    .NSat = Val(StrEstr(16))
                    .Pdop = Val(StrEstr(18))
                    .V_Prec = Val(StrEstr(20))
                    .H_Prec = Val(StrEstr(19))
                    ' A blank reference column leaves Reference empty, which later routes the
                    ' point to LibLatLong instead of a base.
                    If Not StrEstr(24).Trim = "" Then
                        .Reference = StrEstr(24).ToUpper

                        ' IndiceBaseGPS returning -1 means the name is not yet listed, so each
                        ' base is stored once, with coordinates taken from the first record that
                        ' names it. Base coordinates on later records are ignored.
                        If IndiceBaseGPS(PtoBaseTopoGPS, StrEstr(24)) = -1 Then
                            N_PtoBaseTopoGPS += 1
                            ReDim Preserve PtoBaseTopoGPS(N_PtoBaseTopoGPS)
                            PtoBaseTopoGPS(N_PtoBaseTopoGPS).nome = StrEstr(24).ToUpper
                            If StrEstr(25).IndexOf("d") > 0 _
                                Or StrEstr(25).IndexOf(":") > 0 Or StrEstr(25).IndexOf("°") > 0 Then
                                ' The base's Pos holds latitude in x, longitude in y and
                                ' ellipsoidal height in z, all angles in radians, in the argument
                                ' order GeograficheToGeocentriche expects.
                                PtoBaseTopoGPS(N_PtoBaseTopoGPS).Pos.x = DegToRad_SurvX(StrEstr(25))
                                PtoBaseTopoGPS(N_PtoBaseTopoGPS).Pos.y = DegToRad_SurvX(StrEstr(26))
                                PtoBaseTopoGPS(N_PtoBaseTopoGPS).Pos.z = Val(StrEstr(27))
                            Else
                                PtoBaseTopoGPS(N_PtoBaseTopoGPS).Pos.x = Val(StrEstr(25)) * PI / 180
                                PtoBaseTopoGPS(N_PtoBaseTopoGPS).Pos.y = Val(StrEstr(26)) * PI / 180
                                PtoBaseTopoGPS(N_PtoBaseTopoGPS).Pos.z = Val(StrEstr(27))
                            End If
                        End If
                    End If

                    ' The six variance-covariance elements live at indices 1 to 6 and are zeroed
                    ' because no column supplies them.
                    ReDim .MatrixVarCov(6)
                    .MatrixVarCov(1) = 0
                    .MatrixVarCov(2) = 0
                    .MatrixVarCov(3) = 0
                    .MatrixVarCov(4) = 0
                    .MatrixVarCov(5) = 0
                    .MatrixVarCov(6) = 0

                    ' Date and time columns are joined and parsed. The last record with a valid
                    ' value overwrites Data, and that value becomes every base's start time.
                    If IsDate(StrEstr(22) & "," & StrEstr(23)) Then
                        Data = CDate(StrEstr(22) & "," & StrEstr(23))
                    End If
                End With
            End While

        Catch ex As Exception
            ' Any exception while reading ends the import here. Libretto then still holds only the
            ' emptied lists from the reset.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message,
                   TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            F.Close()
            Return False
        End Try

        Libretto.Titolo = NomeAssOringale
        Libretto.Annotazioni = "Importazione file PD"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        F.Close()
        F.Dispose()

        If N_PtoBaseTopoGPS > 0 Then
            ReDim Libretto.LibGPS(N_PtoBaseTopoGPS)

            For i As Integer = 1 To N_PtoBaseTopoGPS
                Libretto.LibGPS(i).NomeStaz = PtoBaseTopoGPS(i).nome
                Libretto.LibGPS(i).HBase = 0
                Libretto.LibGPS(i).DescrStaz = "Base GPS"

                ' The base is converted with no antenna height added (HBase is 0), and its
                ' geocentric XYZ becomes the origin for its rovers' baselines.
                CoordGeo.GeograficheToGeocentriche(PtoBaseTopoGPS(i).Pos.x, PtoBaseTopoGPS(i).Pos.y,
                    PtoBaseTopoGPS(i).Pos.z, 3, T.x, T.y, T.z)
                Libretto.LibGPS(i).Geocentriche = T
                Libretto.LibGPS(i).DataInizio = Format(Data, "dd/MM/yyyy")
                Libretto.LibGPS(i).OraInizio = Format(Data, "HH:mm")
                Libretto.LibGPS(i).DataFine = Format(Now, "dd/MM/yyyy")
                Libretto.LibGPS(i).OraFine = Format(Now, "HH:mm")
                ' Starting NomePtoRil with a single slot 0 makes its upper bound 0, so the first
                ' rover appended below lands at index 1.
                ReDim Libretto.LibGPS(i).NomePtoRil(0)
            Next
        End If

        ' Trimming to the record count keeps the loops below from visiting the unused buffer
        ' slots.
        ReDim Preserve PtoApp(NumCoordGPS_TPS)
        IndexAt90 = 0

        For i As Integer = 1 To PtoApp.GetUpperBound(0)
            If PtoApp(i).Reference = "" Then
                IndexAt90 += 1
                ReDim Preserve Libretto.LibLatLong(IndexAt90)
                Libretto.LibLatLong(IndexAt90).NomePtoRil = PtoApp(i).Nome
                Libretto.LibLatLong(IndexAt90).LatPtoRil = PtoApp(i).Lat
                Libretto.LibLatLong(IndexAt90).LongPtoRil = PtoApp(i).Lon
                Libretto.LibLatLong(IndexAt90).HEllPtoRil = PtoApp(i).H_Ell
                Libretto.LibLatLong(IndexAt90).HAnt = PtoApp(i).H_Ant
                Libretto.LibLatLong(IndexAt90).DescrPtoRil = PtoApp(i).Descr
                Libretto.LibLatLong(IndexAt90).CodePtoRil = PtoApp(i).Code
                Libretto.LibLatLong(IndexAt90).PDop = PtoApp(i).Pdop
                Libretto.LibLatLong(IndexAt90).GDop = PtoApp(i).Gdop
                Libretto.LibLatLong(IndexAt90).HPrec = PtoApp(i).H_Prec
                Libretto.LibLatLong(IndexAt90).VPrec = PtoApp(i).V_Prec
                Libretto.LibLatLong(IndexAt90).NSat = PtoApp(i).NSat
                ' The matrix is stored as one comma-separated text. Decimal commas are replaced
                ' with dots so commas only separate values; with the zeroed elements the result is
                ' "0,0,0,0,0,0".
                Libretto.LibLatLong(IndexAt90).Matrice = PtoApp(i).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," _
                    & PtoApp(i).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & PtoApp(i).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," _
                    & PtoApp(i).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & PtoApp(i).MatrixVarCov(5).ToString.Trim.Replace(",", ".") _
                    & "," & PtoApp(i).MatrixVarCov(6).ToString.Trim.Replace(",", ".")


            ElseIf CercaStazioneGPS(PtoApp(i).Reference, IndexStaz, Y) = True Then
                ' Reached only when CercaStazioneGPS matched the point's reference. IndexStaz then
                ' serves as that base's LibGPS index. Points whose reference matches no base fall
                ' through and are added to neither list. Every parallel array of the base is grown
                ' by one, so all of them stay the same length.
                Y = Libretto.LibGPS(IndexStaz).NomePtoRil.GetUpperBound(0)
                Y += 1
                ReDim Preserve Libretto.LibGPS(IndexStaz).NomePtoRil(Y)
                ReDim Preserve Libretto.LibGPS(IndexStaz).BaselinePtoRil(Y)
                ReDim Preserve Libretto.LibGPS(IndexStaz).HAntenna(Y)
                ReDim Preserve Libretto.LibGPS(IndexStaz).CodePtoRil(Y)
                ReDim Preserve Libretto.LibGPS(IndexStaz).DescrPtoRil(Y)
                ReDim Preserve Libretto.LibGPS(IndexStaz).Matrice(Y)
                ReDim Preserve Libretto.LibGPS(IndexStaz).Pdop(Y)
                ReDim Preserve Libretto.LibGPS(IndexStaz).Gdop(Y)
                ReDim Preserve Libretto.LibGPS(IndexStaz).Hprec(Y)
                ReDim Preserve Libretto.LibGPS(IndexStaz).Vprec(Y)
                ReDim Preserve Libretto.LibGPS(IndexStaz).NSat(Y)
                ReDim Preserve Libretto.LibGPS(IndexStaz).Qual(Y)
                ReDim Preserve Libretto.LibGPS(IndexStaz).DataRil(Y)
                ReDim Preserve Libretto.LibGPS(IndexStaz).OraRil(Y)

                ' Antenna height is added to the rover's ellipsoidal height before conversion. The
                ' baseline is rover minus base, for example rover x 4500010 and base x 4500000
                ' give a baseline x of 10.
                CoordGeo.GeograficheToGeocentriche(PtoApp(i).Lat, PtoApp(i).Lon, PtoApp(i).H_Ell + PtoApp(i).H_Ant, 3, T.x, T.y, T.z)
                Libretto.LibGPS(IndexStaz).NomePtoRil(Y) = PtoApp(i).Nome
                Libretto.LibGPS(IndexStaz).BaselinePtoRil(Y).x = T.x - Libretto.LibGPS(IndexStaz).Geocentriche.x
                Libretto.LibGPS(IndexStaz).BaselinePtoRil(Y).y = T.y - Libretto.LibGPS(IndexStaz).Geocentriche.y
                Libretto.LibGPS(IndexStaz).BaselinePtoRil(Y).z = T.z - Libretto.LibGPS(IndexStaz).Geocentriche.z
                Libretto.LibGPS(IndexStaz).HAntenna(Y) = PtoApp(i).H_Ant
                Libretto.LibGPS(IndexStaz).DescrPtoRil(Y) = PtoApp(i).Descr
                Libretto.LibGPS(IndexStaz).CodePtoRil(Y) = PtoApp(i).Code
                Libretto.LibGPS(IndexStaz).Matrice(Y) = PtoApp(i).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," & PtoApp(i).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," & PtoApp(i).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," & PtoApp(i).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," & PtoApp(i).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," & PtoApp(i).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                Libretto.LibGPS(IndexStaz).Pdop(Y) = PtoApp(i).Pdop
                Libretto.LibGPS(IndexStaz).Gdop(Y) = PtoApp(i).Gdop
                Libretto.LibGPS(IndexStaz).Hprec(Y) = PtoApp(i).H_Prec
                Libretto.LibGPS(IndexStaz).Vprec(Y) = PtoApp(i).V_Prec
                Libretto.LibGPS(IndexStaz).NSat(Y) = PtoApp(i).NSat
                Libretto.LibGPS(IndexStaz).Qual(Y) = PtoApp(i).Qual
            End If
        Next
        CoordGeo = Nothing

        ' Local coordinates are copied only on request and independently of the GPS lists, so a
        ' point can appear in both.
        If OpAgg1.Checked = True Then
            IndexPtoXYZ = 0
            For i As Integer = 1 To PtoApp.GetUpperBound(0)
                ' A point whose three local values are all exactly zero is treated as having no
                ' local position and is skipped.
                If Not PtoApp(i).PosLoc.x = 0 Or Not PtoApp(i).PosLoc.y = 0 Or
                    Not PtoApp(i).PosLoc.z = 0 Then
                    IndexPtoXYZ += 1
                    ReDim Preserve Libretto.LibXYZ(IndexPtoXYZ)
                    Libretto.LibXYZ(IndexPtoXYZ).NomePtoRil = PtoApp(i).Nome
                    Libretto.LibXYZ(IndexPtoXYZ).PosPtoRil = PtoApp(i).PosLoc
                    Libretto.LibXYZ(IndexPtoXYZ).DescrPtoRil = PtoApp(i).Descr
                    Libretto.LibXYZ(IndexPtoXYZ).CodePtoRil = PtoApp(i).Code
                End If
            Next
        End If

        ' IndexPrisma and IndexBasel keep their initial zero in this method, so the outcome
        ' depends on IndexStaz, IndexAt90 and IndexPtoXYZ.
        If IndexPrisma = 0 And IndexStaz = 0 And IndexBasel = 0 And
            IndexAt90 = 0 And IndexPtoXYZ = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"),
                    TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"),
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' AggiungiVRS runs only after a non-empty import, once LibGPS is fully populated.
        AggiungiVRS()
        Return True
    End Function

End Class
