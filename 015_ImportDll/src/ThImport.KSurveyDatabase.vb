' Imports a survey database in SQLite form into the shared Libretto field book. Rows of
' SurveyBaseTable that are not flagged as deleted become entries of a PuntoGPS array, and
' SurveyExtTable then adds base-station data to them. If the user asks for it, ImageTable blobs
' are written as JPG files into a chosen folder. The collected points are then copied into the GPS
' baseline, lat/long and local XYZ lists of Libretto. Which of these steps run depends on the
' OpAgg1, OpAgg2 and OpAgg3 check boxes, and the follow-up routines must run after the lists are
' filled.
Imports System.Data.SQLite
Imports System.IO
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Region "Kolor Survey"

    'legge il database e importa tutto nel libretto
    Private Function Importa_KSurveydatabase(ByVal FileStrum As String, ByVal Titolo As String) As Boolean
        Dim ok As Boolean
        Dim DBAccess As String
        Dim TipoStrum As String
        Dim ar3d As Co3D
        Dim k As Short
        Dim Kstaz As Short
        Dim Kgps As Short
        Dim Kallin As Short
        Dim KLatLong As Short
        Dim ConvCoord As New CalcGPS
        Dim NumP As Short
        Dim PtoGPS() As PuntoGPS
        Dim j As Integer
        Dim Kfa As Integer
        Dim h As Short
        Dim IdPto As String = ""
        Dim Nomeimage As String
        Dim TitoloSerie As String = ""
        Kstaz = 0
        Kgps = 0
        Kallin = 0
        KLatLong = 0
        k = 0
        Dim Max1 As Integer
        Dim iTmp As Object

        h = 0
        ' Every Libretto list is reset to a single slot 0, so a new import never mixes with the
        ' previous one. All lists are filled from index 1, and an upper bound of 0 means the list
        ' is empty.
        ReDim EntCAD(h)

        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        ReDim PtoGPS(0)
        Kfa = 0
        TipoStrum = Titolo
        ' The note keeps only the text after the last backslash, so a path such as C:\data\job.db
        ' is stored as job.db.
        Libretto.Annotazioni = "Importazione file formato " & Titolo & vbCrLf & FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        DBAccess = ""
        ' The image folder is asked for before the database is read. Cancelling leaves TitoloSerie
        ' empty, and an empty TitoloSerie later skips image extraction entirely.
        If OpAgg3.Checked Then
            Dim ThDirDialog As New FolderBrowserDialog()
            ThDirDialog.Description = TradGlob.Traduci("Seleziona la cartella dove archiviare le immagini", striLingua, "TabMsg")
            If ThDirDialog.ShowDialog() = DialogResult.OK Then
                TitoloSerie = ThDirDialog.SelectedPath
            Else
                TitoloSerie = ""
            End If
            ThDirDialog.Dispose()
        End If
        Cursor.Current = Cursors.WaitCursor
        ' If GetDatabaseParam returns False, the function returns False without opening anything.
        ' Otherwise DBAccess, which starts empty, is used as the SQLite connection string.
        If GetDatabaseParam(DBAccess, FileStrum) Then

            Dim Cn As SQLiteConnection = Nothing
            Dim Rst As SQLiteDataReader = Nothing
            Dim sqlcomando As SQLiteCommand = Nothing
            Dim tableName As String
            Try
                Cn = New SQLiteConnection(DBAccess)
                ' A failure to open shows the message and returns at once, so none of the reading
                ' below runs.
                Cn.Open()
            Catch ex As Exception
                Cursor.Current = Cursors.Default
                MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf &
                                ex.Message,
                                TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ok = False
                Return False 'esce dalla funzione
            End Try

            Try
                tableName = "SELECT * FROM SurveyBaseTable"
                sqlcomando = New SQLiteCommand(tableName, Cn)
                Rst = sqlcomando.ExecuteReader()
                ' PtoGPS grows in blocks of 500 rather than one slot per row, and slot 0 is never
                ' used. The 501st kept row pushes the bound from 500 to 1000.
                Max1 = 500
                ReDim PtoGPS(Max1)
                While Rst.Read()
                    ' Only rows whose IsDelete value is 0 are kept. Rows with any other value are
                    ' skipped and do not advance Kfa.
                    If Rst("IsDelete") = 0 Then
                        Kfa = Kfa + 1
                        If Kfa > Max1 Then
                            Max1 = Max1 + 500
                            ReDim Preserve PtoGPS(Max1)
                        End If
                        ' The name is trimmed and upper-cased for display and for image file
                        ' names. SurveyBaseId, not the name, is the key used to join the other
                        ' tables.
                        PtoGPS(Kfa).Nome = Rst("PointName").ToString.Trim.ToUpper
                        PtoGPS(Kfa).PtoId1 = Rst("SurveyBaseId").ToString.Trim
                        PtoGPS(Kfa).Descr = Rst("Code").ToString.Trim
                        ' Val only reads a dot as the decimal separator, so commas are replaced
                        ' first. "12,5" becomes 12.5, whereas Val("12,5") would stop at the comma
                        ' and give 12.
                        PtoGPS(Kfa).PosLoc.x = Val(Rst("East").ToString.Replace(",", "."))
                        PtoGPS(Kfa).PosLoc.y = Val(Rst("North").ToString.Replace(",", "."))
                        PtoGPS(Kfa).PosLoc.z = Val(Rst("High").ToString.Replace(",", "."))
                        ' Latitude and longitude are stored in radians. For example, 45 degrees
                        ' becomes 45 × π / 180 ≈ 0.7854.
                        PtoGPS(Kfa).Lat = Val(Rst("Latitude").ToString.Replace(",", ".")) * Math.PI / 180.0
                        PtoGPS(Kfa).Lon = Val(Rst("Longitude").ToString.Replace(",", ".")) * Math.PI / 180.0
                        PtoGPS(Kfa).H_Ell = Val(Rst("Altitude").ToString.Replace(",", "."))
                        PtoGPS(Kfa).H_Ant = Val(Rst("HeightOfAntenna").ToString.Replace(",", "."))
                        PtoGPS(Kfa).Reference = ""
                        PtoGPS(Kfa).Qual = Val(Rst("SolutionType").ToString.Replace(",", "."))
                        PtoGPS(Kfa).H_Prec = Val(Rst("HRMS").ToString.Replace(",", "."))
                        PtoGPS(Kfa).V_Prec = Val(Rst("VRMS").ToString.Replace(",", "."))
                        PtoGPS(Kfa).Pdop = Val(Rst("PDOP").ToString.Replace(",", "."))
                        PtoGPS(Kfa).NSat = Val(Rst("SatInSolution").ToString.Replace(",", "."))
                        ' Seven zeroed Singles are created, but only indices 1 to 6 are read
                        ' later. The matrix strings built below therefore start as "0,0,0,0,0,0".
                        PtoGPS(Kfa).MatrixVarCov = New Single(6) {}
                        ' An empty code is replaced by "nn", so Code is never empty; Code is the
                        ' upper-cased description.
                        If PtoGPS(Kfa).Descr = "" Then
                            PtoGPS(Kfa).Descr = "nn"
                        End If
                        PtoGPS(Kfa).Code = PtoGPS(Kfa).Descr.ToUpper
                        ' The antenna height is added to the ellipsoidal height. An Altitude of
                        ' 100.0 with an antenna of 1.8 gives 101.8.
                        PtoGPS(Kfa).H_Ell = PtoGPS(Kfa).H_Ell + PtoGPS(Kfa).H_Ant

                    End If
                End While
                Rst.Close()

                ' The array is shrunk to exactly Kfa entries. With no kept rows only slot 0
                ' remains, and every later "For j = 1 To" loop does nothing.
                ReDim Preserve PtoGPS(Kfa) 'diminuisce l'array al totale dei punti trovati
                tableName = "select * from SurveyExtTable" 'aggiunge altre info
                sqlcomando.Dispose()
                sqlcomando = New SQLiteCommand(tableName, Cn)
                Rst = sqlcomando.ExecuteReader()

                While Rst.Read()
                    IdPto = Rst("SurveyBaseId").ToString.Trim
                    ' Each extension row scans the points linearly for a matching SurveyBaseId,
                    ' and only the first match is used.
                    For j = 1 To Kfa
                        If PtoGPS(j).PtoId1 = IdPto Then
                            ' The survey date and time are set from the clock at import time, not
                            ' from a database column.
                            PtoGPS(j).DataRil = Format(Now, "dd/MM/yyyy")
                            PtoGPS(j).OraRil = Format(Now, "HH:mm:ss")
                            ' Once a point has a Reference, later extension rows with the same id
                            ' only refresh the date and time. The base data from the first row is
                            ' kept.
                            If PtoGPS(j).Reference <> "" Then Exit For
                            Dim latStaz As Double = Val(Rst("BaseLatitude").ToString.Replace(",", ".")) * Math.PI / 180.0
                            Dim lonStaz As Double = Val(Rst("BaseLongitude").ToString.Replace(",", ".")) * Math.PI / 180.0
                            Dim altStaz As Single = Val(Rst("BaseAltitude").ToString.Replace(",", "."))
                            ' Base coordinates count only when latitude, longitude and altitude
                            ' are all non-zero. A base at altitude 0 is treated as having no base,
                            ' and the point stays without a Reference.
                            If latStaz <> 0 And lonStaz <> 0 And altStaz <> 0 Then
                                ' The base position is converted to geocentric X, Y and Z through
                                ' the shared ar3d buffer. PosBase receives a copy of that
                                ' structure.
                                ConvCoord.GeograficheToGeocentriche(latStaz, lonStaz, altStaz, 3, ar3d.x, ar3d.y, ar3d.z)
                                PtoGPS(j).PosBase = ar3d
                                PtoGPS(j).Reference = Rst("BaseStationId")
                            Else
                                PtoGPS(j).PosBase.x = 0
                                PtoGPS(j).PosBase.y = 0
                                PtoGPS(j).PosBase.z = 0
                                PtoGPS(j).Reference = ""
                            End If
                            Exit For
                        End If
                    Next
                End While
                Rst.Close()
            Catch ex As Exception
                MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf &
                                ex.Message,
                                TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                                MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' On a read error the reader and connection are closed and the import reports
                ' failure.
                If Rst IsNot Nothing Then Rst.Close()
                Cn.Close()
                sqlcomando.Dispose()
                Return False
            End Try

            ' Images are extracted only when the option is checked and a folder was actually
            ' chosen.
            If OpAgg3.Checked And TitoloSerie <> "" Then
                Try
                    tableName = "select * from ImageTable" 'risorse allegate
                    sqlcomando.Dispose()
                    sqlcomando = New SQLiteCommand(tableName, Cn)
                    Rst = sqlcomando.ExecuteReader()
                    While Rst.Read()
                        IdPto = Rst("SurveyBaseId").ToString.Trim
                        iTmp = Rst("img")
                        For j = 1 To Kfa
                            If PtoGPS(j).PtoId1 = IdPto Then
                                ' Each image is named after the point, so two points with the same
                                ' name overwrite the same file.
                                Nomeimage = TitoloSerie & "\" & PtoGPS(j).Nome & ".jpg"
                                Dim cartellaImg As String = Path.GetFullPath(TitoloSerie).TrimEnd("\"c) & "\"
                                ' The file is written only if its resolved path stays under the
                                ' chosen folder. A point name such as ..\X resolves outside it, so
                                ' that image is skipped and Risorsa stays unset.
                                If Path.GetFullPath(Nomeimage).StartsWith(cartellaImg, StringComparison.OrdinalIgnoreCase) Then
                                    Using writer As BinaryWriter = New BinaryWriter(File.Open(Nomeimage, FileMode.Create))
                                        Try
                                            writer.Write(iTmp)
                                            ' Risorsa is set only after the write succeeds.
                                            ' MemorizzaFileRisorse later relies on it for the
                                            ' resources list.
                                            PtoGPS(j).Risorsa = Nomeimage
                                        Finally
                                            writer.Close()
                                        End Try
                                    End Using
                                End If
                                Exit For
                            End If
                        Next
                    End While
                    Rst.Close()
                Catch ex As Exception
                    ' A database without ImageTable is accepted silently. Any other error is
                    ' shown, but the import still goes on with the points already read.
                    If ex.Message.ToLower.IndexOf("no such table") < 0 Then
                        MessageBox.Show(TradGlob.Traduci("Errore imprevisto", striLingua, "TabMsg") & vbCrLf &
                                        ex.Message,
                                        TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    If Rst IsNot Nothing Then Rst.Close()
                    Cn.Close()
                End Try
            End If


            Cn.Close()

            sqlcomando.Dispose()
            Cn.Dispose()


            ' LibGPS was reset to slot 0 above, so the station loop that follows has work only if
            ' MemorizzaReferenceObsato, which receives PtoGPS, has added stations to
            ' Libretto.LibGPS.
            MemorizzaReferenceObsato(PtoGPS)

            '*************************************************************
            'GPS
            For Kgps = 1 To Libretto.LibGPS.GetUpperBound(0)
                NumP = 0
                For j = 1 To PtoGPS.GetUpperBound(0)
                    ' A point becomes an observation of this station only if its Reference equals
                    ' the station name and every component of its base position is non-zero.
                    If PtoGPS(j).Reference <> "" And PtoGPS(j).Reference = Libretto.LibGPS(Kgps).NomeStaz _
                        And PtoGPS(j).PosBase.x <> 0 And PtoGPS(j).PosBase.y <> 0 And PtoGPS(j).PosBase.z <> 0 Then
                        NumP = NumP + 1
                        ' All the per-observation arrays of the station are grown together to
                        ' NumP. The same index therefore describes one point across every array.
                        ReDim Preserve Libretto.LibGPS(Kgps).NomePtoRil(NumP)
                        ReDim Preserve Libretto.LibGPS(Kgps).BaselinePtoRil(NumP)
                        ReDim Preserve Libretto.LibGPS(Kgps).HAntenna(NumP)
                        ReDim Preserve Libretto.LibGPS(Kgps).CodePtoRil(NumP)
                        ReDim Preserve Libretto.LibGPS(Kgps).DescrPtoRil(NumP)
                        ReDim Preserve Libretto.LibGPS(Kgps).Matrice(NumP)
                        ReDim Preserve Libretto.LibGPS(Kgps).Pdop(NumP)
                        ReDim Preserve Libretto.LibGPS(Kgps).Gdop(NumP)
                        ReDim Preserve Libretto.LibGPS(Kgps).Hprec(NumP)
                        ReDim Preserve Libretto.LibGPS(Kgps).Vprec(NumP)
                        ReDim Preserve Libretto.LibGPS(Kgps).NSat(NumP)
                        ReDim Preserve Libretto.LibGPS(Kgps).Qual(NumP)
                        ReDim Preserve Libretto.LibGPS(Kgps).DataRil(NumP)
                        ReDim Preserve Libretto.LibGPS(Kgps).OraRil(NumP)

                        Libretto.LibGPS(Kgps).NomePtoRil(NumP) = PtoGPS(j).Nome
                        ' The six matrix values are joined with commas, after any decimal comma in
                        ' each value has been turned into a dot. VerificaMatrice then receives the
                        ' joined string.
                        Libretto.LibGPS(Kgps).Matrice(NumP) = PtoGPS(j).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," &
                                                        PtoGPS(j).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," &
                                                        PtoGPS(j).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," &
                                                        PtoGPS(j).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," &
                                                        PtoGPS(j).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," &
                                                        PtoGPS(j).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                        VerificaMatrice(Libretto.LibGPS(Kgps).Matrice(NumP))
                        Libretto.LibGPS(Kgps).Pdop(NumP) = PtoGPS(j).Pdop
                        Libretto.LibGPS(Kgps).Gdop(NumP) = PtoGPS(j).Gdop
                        Libretto.LibGPS(Kgps).DescrPtoRil(NumP) = PtoGPS(j).Descr
                        Libretto.LibGPS(Kgps).CodePtoRil(NumP) = PtoGPS(j).Code
                        Libretto.LibGPS(Kgps).Hprec(NumP) = PtoGPS(j).H_Prec
                        Libretto.LibGPS(Kgps).Vprec(NumP) = PtoGPS(j).V_Prec
                        Libretto.LibGPS(Kgps).NSat(NumP) = PtoGPS(j).NSat
                        Libretto.LibGPS(Kgps).Qual(NumP) = PtoGPS(j).Qual
                        Libretto.LibGPS(Kgps).HAntenna(NumP) = PtoGPS(j).H_Ant
                        Libretto.LibGPS(Kgps).DataRil(NumP) = PtoGPS(j).DataRil
                        Libretto.LibGPS(Kgps).OraRil(NumP) = PtoGPS(j).OraRil

                        ' The baseline is the geocentric position of the point minus the
                        ' geocentric position already stored for the station. A point at X = 4 500
                        ' 010 with a station at 4 500 000 gives a baseline X of 10.
                        ConvCoord.GeograficheToGeocentriche(PtoGPS(j).Lat, PtoGPS(j).Lon, PtoGPS(j).H_Ell, 3, ar3d.x, ar3d.y, ar3d.z)
                        Libretto.LibGPS(Kgps).BaselinePtoRil(NumP).x = ar3d.x - Libretto.LibGPS(Kgps).Geocentriche.x
                        Libretto.LibGPS(Kgps).BaselinePtoRil(NumP).y = ar3d.y - Libretto.LibGPS(Kgps).Geocentriche.y
                        Libretto.LibGPS(Kgps).BaselinePtoRil(NumP).z = ar3d.z - Libretto.LibGPS(Kgps).Geocentriche.z

                    End If
                Next j

            Next Kgps
            '*************************************************************
            KLatLong = 0
            For j = 1 To PtoGPS.GetUpperBound(0)
                ' Points with no base reference go to the lat/long list, provided their latitude
                ' or longitude is non-zero.
                If PtoGPS(j).Reference = "" And (PtoGPS(j).Lat <> 0 Or PtoGPS(j).Lon <> 0) Then
                    KLatLong = KLatLong + 1
                    ReDim Preserve Libretto.LibLatLong(KLatLong)
                    Libretto.LibLatLong(KLatLong).NomePtoRil = PtoGPS(j).Nome
                    Libretto.LibLatLong(KLatLong).LatPtoRil = PtoGPS(j).Lat
                    Libretto.LibLatLong(KLatLong).LongPtoRil = PtoGPS(j).Lon
                    Libretto.LibLatLong(KLatLong).HEllPtoRil = PtoGPS(j).H_Ell
                    Libretto.LibLatLong(KLatLong).HAnt = PtoGPS(j).H_Ant
                    Libretto.LibLatLong(KLatLong).DescrPtoRil = PtoGPS(j).Descr
                    Libretto.LibLatLong(KLatLong).CodePtoRil = PtoGPS(j).Code
                    Libretto.LibLatLong(KLatLong).PDop = PtoGPS(j).Pdop
                    Libretto.LibLatLong(KLatLong).GDop = PtoGPS(j).Gdop
                    Libretto.LibLatLong(KLatLong).HPrec = PtoGPS(j).H_Prec
                    Libretto.LibLatLong(KLatLong).VPrec = PtoGPS(j).V_Prec
                    Libretto.LibLatLong(KLatLong).NSat = PtoGPS(j).NSat
                    Libretto.LibLatLong(KLatLong).Matrice = PtoGPS(j).MatrixVarCov(1).ToString.Trim.Replace(",", ".") & "," &
                                                        PtoGPS(j).MatrixVarCov(2).ToString.Trim.Replace(",", ".") & "," &
                                                        PtoGPS(j).MatrixVarCov(3).ToString.Trim.Replace(",", ".") & "," &
                                                        PtoGPS(j).MatrixVarCov(4).ToString.Trim.Replace(",", ".") & "," &
                                                        PtoGPS(j).MatrixVarCov(5).ToString.Trim.Replace(",", ".") & "," &
                                                        PtoGPS(j).MatrixVarCov(6).ToString.Trim.Replace(",", ".")
                    VerificaMatrice(Libretto.LibLatLong(KLatLong).Matrice)
                    Libretto.LibLatLong(KLatLong).Qual = PtoGPS(j).Qual
                    Libretto.LibLatLong(KLatLong).DataRil = PtoGPS(j).DataRil
                    Libretto.LibLatLong(KLatLong).OraRil = PtoGPS(j).OraRil
                End If
            Next j

            '*************************************************************
            'Inquadramenti (non lo processa)
            '*************************************************************

            'Cad
            k = 0
            ' Local East/North/High coordinates are imported only with OpAgg1. A point whose three
            ' local values are all zero is skipped.
            If OpAgg1.Checked Then
                For j = 1 To PtoGPS.GetUpperBound(0)
                    If PtoGPS(j).PosLoc.x <> 0 Or PtoGPS(j).PosLoc.y <> 0 Or PtoGPS(j).PosLoc.z <> 0 Then
                        k = k + 1
                        ReDim Preserve Libretto.LibXYZ(k)
                        Libretto.LibXYZ(k).NomePtoRil = PtoGPS(j).Nome
                        Libretto.LibXYZ(k).PosPtoRil = PtoGPS(j).PosLoc
                        Libretto.LibXYZ(k).DescrPtoRil = PtoGPS(j).Descr
                        Libretto.LibXYZ(k).CodePtoRil = PtoGPS(j).Code

                    End If
                Next j
            End If
            Libretto.Titolo = TipoStrum
            ' The import fails when nothing ended up in the GPS, lat/long or XYZ lists. Kstaz and
            ' Kallin keep their initial value of 0 in this function.
            If Kstaz = 0 And Libretto.LibGPS.GetUpperBound(0) = 0 And Kallin = 0 And KLatLong = 0 And k = 0 Then
                MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"),
                    TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
            ' These steps run after all the lists are filled and work on Libretto. Duplicate GPS
            ' measures are removed only when OpAgg2 is checked.
            If (OpAgg2.Checked) Then
                EliminaMisureGpsDoppie()
            End If
            SistemaPuntiLatLongSuBase()
            AggiungiVRS()
            ' The resources file from a previous import is deleted first. Without OpAgg3, no stale
            ' list of images is left in the temporary folder.
            If IO.File.Exists(ThpTempDir & "\respti.tdl") Then IO.File.Delete(ThpTempDir & "\respti.tdl")
            If OpAgg3.Checked Then
                MemorizzaFileRisorse(PtoGPS, ThpTempDir & "\respti.tdl")

            End If
            ' True is returned only on this path, after at least one list received data.
            Return True
        Else
            Return False
        End If

    End Function

#End Region

End Class
