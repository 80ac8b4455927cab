' Three routines read GPS survey text files into the form's shared Libretto record, one per
' format: Topcon FC100, Promark3 and Sokkia GPS SDR. Each routine empties every Libretto
' collection and reads the file line by line. It splits each row with estrai into the shared
' StrEstr array and appends entries from index 1, converting latitude and longitude with DegToRad.
' The Topcon routine also builds GPS bases from GRUPPO blocks and stores the points that follow as
' geocentric baselines from the latest base. Each routine returns False with a message on an
' exception or when nothing was read, and True otherwise.
Imports System.IO
Imports ThCalcoli

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads a Topcon FC100 text export with an inPunti flag. A GRUPPO line starts a new base,
    ''' whose data is on the next line. A PUNTI line turns on point reading. Each point row goes
    ''' into LibLatLong, and also into the current base's per-point arrays when a base exists.
    ''' </summary>
    Private Function Importa_Topcon_FC100_txt(FileStrum As String) As Boolean
        Dim nPunti As Short
        Dim inPunti As Boolean
        Dim latRad, longRad, geoX, geoY, geoZ As Double
        Dim titolo As String
        Dim nStaz, nGPS, nAllin, nLatLong, nLivell As Short
        Dim strLat, strLong As String
        Dim quota As Double
        Dim riga As String
        Dim calc As New CalcGPS()
        nStaz = 0
        nGPS = 0
        nAllin = 0
        nLatLong = 0
        nLivell = 0
        ' Each collection is reset to a single slot, so nothing from an earlier import survives.
        ' Counters are incremented before each ReDim Preserve, so real entries start at index 1
        ' and slot 0 stays empty.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        titolo = "Topcon FC100"
        ' DataOra is stamped with the import time here and again after the loop.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        Dim reader As New StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            Do While Not reader.EndOfStream
                riga = reader.ReadLine()
                ' A GRUPPO header turns off point reading until the next PUNTI line and reads one
                ' more line, which holds the base's fields.
                If riga.StartsWith("GRUPPO") Then
                    inPunti = False
                    riga = reader.ReadLine()
                    If estrai(",", riga, 0) > 6 Then
                        nGPS = CShort(nGPS + 1)
                        ' nPunti restarts for each base, so every base's point arrays are also
                        ' filled from index 1.
                        nPunti = 0
                        ReDim Preserve Libretto.LibGPS(nGPS)
                        ' Only NomePtoRil is created at slot 0 here; the other per-point arrays
                        ' are first created by ReDim Preserve when the first point arrives.
                        ReDim Preserve Libretto.LibGPS(nGPS).NomePtoRil(nPunti)
                        Libretto.LibGPS(nGPS).NomeStaz = StrEstr(4).Replace("""", "")
                        strLat = StrEstr(5)
                        strLong = StrEstr(6)
                        quota = Val(StrEstr(7))
                        ' Val always reads a dot as the decimal separator and stops at the first
                        ' comma, so "1,5" would give 1; commas are turned into dots first.
                        Libretto.LibGPS(nGPS).HBase = CSng(Val(StrEstr(3).Replace("""", "").Replace(",", ".")))
                        StrEstr(1) = StrEstr(1).Replace("""", "")
                        ' A blank description falls back to "Base GPS", and a blank point
                        ' description falls back to "nn" below.
                        If Trim(StrEstr(1)) = "" Then
                            StrEstr(1) = "Base GPS"
                        End If
                        Libretto.LibGPS(nGPS).DescrStaz = StrEstr(1)
                        latRad = DegToRad(strLat)
                        longRad = DegToRad(strLong)
                        ' The base's geocentric X, Y and Z are kept so that every later point of
                        ' this base can be stored as a difference from them. The argument 3 is
                        ' passed unchanged in both conversions.
                        calc.GeograficheToGeocentriche(latRad, longRad, quota, 3, geoX, geoY, geoZ)
                        Libretto.LibGPS(nGPS).Geocentriche.x = geoX
                        Libretto.LibGPS(nGPS).Geocentriche.y = geoY
                        Libretto.LibGPS(nGPS).Geocentriche.z = geoZ
                        ' The rows are not read for dates or times, so start and end both get the
                        ' import time.
                        Libretto.LibGPS(nGPS).DataInizio = Format(Now, "dd/MM/yyyy")
                        Libretto.LibGPS(nGPS).DataFine = Format(Now, "dd/MM/yyyy")
                        Libretto.LibGPS(nGPS).OraInizio = Format(Now, "HH:mm")
                        Libretto.LibGPS(nGPS).OraFine = Format(Now, "HH:mm")
                    End If
                ElseIf riga.StartsWith("PUNTI") Then
                    inPunti = True
                ElseIf inPunti AndAlso estrai(",", riga, 0) > 14 Then
                    StrEstr(0) = Replace(StrEstr(0), """", "")
                    StrEstr(1) = Replace(StrEstr(1), """", "")
                    If StrEstr(1).Trim() = "" Then
                        StrEstr(1) = "nn"
                    End If
                    strLat = StrEstr(2)
                    strLong = StrEstr(3)
                    nLatLong = CShort(nLatLong + 1)
                    ReDim Preserve Libretto.LibLatLong(nLatLong)
                    Libretto.LibLatLong(nLatLong).NomePtoRil = StrEstr(0)
                    Libretto.LibLatLong(nLatLong).HEllPtoRil = CSng(Val(StrEstr(4)))
                    Libretto.LibLatLong(nLatLong).HAnt = CSng(Val(StrEstr(5)))
                    Libretto.LibLatLong(nLatLong).DescrPtoRil = StrEstr(1)
                    Libretto.LibLatLong(nLatLong).CodePtoRil = StrEstr(1).ToUpper()
                    ' No covariance is read from this format, so the matrix is written as six
                    ' zeros, here and in the base arrays.
                    Libretto.LibLatLong(nLatLong).Matrice = "0,0,0,0,0,0"
                    Libretto.LibLatLong(nLatLong).PDop = CSng(Val(StrEstr(9)))
                    Libretto.LibLatLong(nLatLong).GDop = CSng(Val(StrEstr(10)))
                    Libretto.LibLatLong(nLatLong).HPrec = CSng(Val(StrEstr(7)))
                    Libretto.LibLatLong(nLatLong).VPrec = CSng(Val(StrEstr(8)))
                    ' The satellite count is the sum of fields 13 and 14. For example, "7" and "5"
                    ' give 12, and empty fields count as 0 because Val returns 0 for them.
                    Libretto.LibLatLong(nLatLong).NSat = CShort(Val(StrEstr(13)) + Val(StrEstr(14)))
                    ' DegToRad splits into StrEstr too: the row's fields are kept for the reads below.
                    Dim Campi() As String = StrEstr
                    latRad = DegToRad(strLat)
                    longRad = DegToRad(strLong)
                    StrEstr = Campi
                    Libretto.LibLatLong(nLatLong).LatPtoRil = latRad
                    Libretto.LibLatLong(nLatLong).LongPtoRil = longRad
                    ' Only the exact solution text "PD FIXED", in any letter case, gives quality
                    ' 4; every other value, such as a float solution, gives 0.
                    If StrEstr(6).ToUpper() = "PD FIXED" Then
                        Libretto.LibLatLong(nLatLong).Qual = 4
                    Else
                        Libretto.LibLatLong(nLatLong).Qual = 0
                    End If
                    ' Points read before the first GRUPPO have nGPS = 0, so they stay only in
                    ' LibLatLong; later points attach to the most recent base.
                    If nGPS > 0 Then
                        nPunti = CShort(nPunti + 1)
                        ReDim Preserve Libretto.LibGPS(nGPS).NomePtoRil(nPunti)
                        ReDim Preserve Libretto.LibGPS(nGPS).BaselinePtoRil(nPunti)
                        ReDim Preserve Libretto.LibGPS(nGPS).HAntenna(nPunti)
                        ReDim Preserve Libretto.LibGPS(nGPS).CodePtoRil(nPunti)
                        ReDim Preserve Libretto.LibGPS(nGPS).DescrPtoRil(nPunti)
                        ReDim Preserve Libretto.LibGPS(nGPS).Matrice(nPunti)
                        ReDim Preserve Libretto.LibGPS(nGPS).Pdop(nPunti)
                        ReDim Preserve Libretto.LibGPS(nGPS).Gdop(nPunti)
                        ReDim Preserve Libretto.LibGPS(nGPS).Hprec(nPunti)
                        ReDim Preserve Libretto.LibGPS(nGPS).Vprec(nPunti)
                        ReDim Preserve Libretto.LibGPS(nGPS).NSat(nPunti)
                        ReDim Preserve Libretto.LibGPS(nGPS).Qual(nPunti)
                        ReDim Preserve Libretto.LibGPS(nGPS).DataRil(nPunti)
                        ReDim Preserve Libretto.LibGPS(nGPS).OraRil(nPunti)
                        Libretto.LibGPS(nGPS).NomePtoRil(nPunti) = StrEstr(0)
                        Libretto.LibGPS(nGPS).HAntenna(nPunti) = CSng(Val(StrEstr(5)))
                        Libretto.LibGPS(nGPS).DescrPtoRil(nPunti) = StrEstr(1)
                        Libretto.LibGPS(nGPS).CodePtoRil(nPunti) = StrEstr(1).ToUpper()
                        Libretto.LibGPS(nGPS).Pdop(nPunti) = CSng(Val(StrEstr(9)))
                        Libretto.LibGPS(nGPS).Gdop(nPunti) = CSng(Val(StrEstr(10)))
                        Libretto.LibGPS(nGPS).Matrice(nPunti) = "0,0,0,0,0,0"
                        ' The point's ellipsoidal height from field 4 is the height used for its
                        ' geocentric conversion.
                        quota = Val(StrEstr(4))
                        Libretto.LibGPS(nGPS).Hprec(nPunti) = CSng(Val(StrEstr(7)))
                        Libretto.LibGPS(nGPS).Vprec(nPunti) = CSng(Val(StrEstr(8)))
                        Libretto.LibGPS(nGPS).NSat(nPunti) = CShort(Val(StrEstr(13)) + Val(StrEstr(14)))
                        If StrEstr(6).ToUpper() = "PD FIXED" Then
                            Libretto.LibGPS(nGPS).Qual(nPunti) = 4
                        Else
                            Libretto.LibGPS(nGPS).Qual(nPunti) = 0
                        End If
                        ' These DegToRad calls come after the last read of StrEstr for this row,
                        ' so the split they perform does no harm here.
                        latRad = DegToRad(strLat)
                        longRad = DegToRad(strLong)
                        calc.GeograficheToGeocentriche(latRad, longRad, quota, 3, geoX, geoY, geoZ)
                        ' Baseline = point minus base, per axis. For example, a point X of
                        ' 4500120.5 and a base X of 4500000.0 give a baseline X of 120.5.
                        Libretto.LibGPS(nGPS).BaselinePtoRil(nPunti).x = geoX - Libretto.LibGPS(nGPS).Geocentriche.x
                        Libretto.LibGPS(nGPS).BaselinePtoRil(nPunti).y = geoY - Libretto.LibGPS(nGPS).Geocentriche.y
                        Libretto.LibGPS(nGPS).BaselinePtoRil(nPunti).z = geoZ - Libretto.LibGPS(nGPS).Geocentriche.z
                    End If
                End If
            Loop
        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            ' On an exception the reader is closed, but Libretto keeps whatever was filled before
            ' the failing row. CShort overflow past 32767 entries also ends up here.
            reader.Close()
            Return False
        End Try
        calc = Nothing
        ' Duplicate GPS measures are removed only when OpAgg1 is checked, and before the success
        ' check.
        If OpAgg1.Checked Then
            EliminaMisureGpsDoppie()
        End If
        Libretto.Titolo = titolo
        Libretto.Annotazioni = "Importazione Topcon FC100"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        reader.Close()
        reader.Dispose()
        ' nStaz, nAllin and nLivell stay 0 in this routine, so success depends on at least one
        ' base or one point row having been read.
        If nStaz = 0 And nGPS = 0 And nAllin = 0 And nLatLong = 0 And nLivell = 0 Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            ' These two steps run only after a successful read, in this order, on the data loaded
            ' above.
            SistemaPuntiLatLongSuBase()
            AggiungiVRS()
            Return True
        End If
    End Function

    ''' <summary>
    ''' Reads a Promark3 file of pipe-separated rows into LibLatLong only. Field 0 is the name,
    ''' fields 1 and 2 are latitude and longitude, field 4 is the height and field 5 is the
    ''' description. Field 3 is not used.
    ''' </summary>
    Private Function Importa_Promark3(FileStrum As String) As Boolean
        Dim titolo As String
        Dim nStaz As Short = 0
        Dim nPunti As Short = 0
        Dim nGPS As Short = 0
        Dim nLatLong As Short = 0
        Dim nLivell As Short = 0
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        titolo = "Promark3 GPS"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        Dim strLat, strLong, riga As String
        Dim reader As New StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            Do While Not reader.EndOfStream
                riga = reader.ReadLine()
                ' Rows whose estrai result is not above 4, such as headers or blank lines, are
                ' skipped without error.
                If estrai("|", riga, 0) > 4 Then
                    nLatLong = CShort(nLatLong + 1)
                    ReDim Preserve Libretto.LibLatLong(nLatLong)
                    If StrEstr(5) = "" Then
                        StrEstr(5) = "nn"
                    End If
                    Libretto.LibLatLong(nLatLong).NomePtoRil = StrEstr(0)
                    Libretto.LibLatLong(nLatLong).HEllPtoRil = CSng(Val(StrEstr(4)))
                    ' This format gives no antenna height, so it is stored as 0.
                    Libretto.LibLatLong(nLatLong).HAnt = 0
                    Libretto.LibLatLong(nLatLong).DescrPtoRil = StrEstr(5)
                    Libretto.LibLatLong(nLatLong).CodePtoRil = StrEstr(5).ToUpper()
                    strLat = StrEstr(1)
                    strLong = StrEstr(2)
                    ' A coordinate text that DegToRad cannot handle ends the import through the
                    ' Catch block, with Libretto partly filled.
                    Libretto.LibLatLong(nLatLong).LatPtoRil = DegToRad(strLat)
                    Libretto.LibLatLong(nLatLong).LongPtoRil = DegToRad(strLong)
                End If
            Loop
        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            reader.Close()
            Return False
        End Try
        Libretto.Titolo = titolo
        Libretto.Annotazioni = "Importazione Promark3 GPS (Raldavik)"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        reader.Close()
        reader.Dispose()
        ' Only nLatLong changes in this routine, so the import fails when no row passed the
        ' field-count test.
        If nStaz = 0 And nPunti = 0 And nGPS = 0 And nLatLong = 0 And nLivell = 0 Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Reads a Sokkia GPS SDR export the same way as the Promark3 routine, but splits on commas.
    ''' The description is in field 4 and the height in field 3.
    ''' </summary>
    Private Function Importa_SokkiaGPS_sdr(FileStrum As String) As Boolean
        Dim titolo As String
        Dim nStaz As Short = 0
        Dim nPunti As Short = 0
        Dim nGPS As Short = 0
        Dim nLatLong As Short = 0
        Dim nLivell As Short = 0
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        titolo = "Sokkia GPS"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        Dim strLat, strLong, riga As String
        Dim reader As New StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            Do While Not reader.EndOfStream
                riga = reader.ReadLine()
                If estrai(",", riga, 0) > 4 Then
                    nLatLong = CShort(nLatLong + 1)
                    ReDim Preserve Libretto.LibLatLong(nLatLong)
                    ' An empty description becomes "nn", and its upper-case form is used as the
                    ' point code.
                    If StrEstr(4) = "" Then
                        StrEstr(4) = "nn"
                    End If
                    Libretto.LibLatLong(nLatLong).NomePtoRil = StrEstr(0)
                    Libretto.LibLatLong(nLatLong).HEllPtoRil = CSng(Val(StrEstr(3)))
                    Libretto.LibLatLong(nLatLong).HAnt = 0
                    Libretto.LibLatLong(nLatLong).DescrPtoRil = StrEstr(4)
                    Libretto.LibLatLong(nLatLong).CodePtoRil = StrEstr(4).ToUpper()
                    strLat = StrEstr(1)
                    strLong = StrEstr(2)
                    Libretto.LibLatLong(nLatLong).LatPtoRil = DegToRad(strLat)
                    Libretto.LibLatLong(nLatLong).LongPtoRil = DegToRad(strLong)
                End If
            Loop
        Catch ex As Exception
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            reader.Close()
            Return False
        End Try
        Libretto.Titolo = titolo
        Libretto.Annotazioni = "Importazione Sokkia GPS SDR+"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        reader.Close()
        reader.Dispose()
        ' As in the other routines, the result depends only on whether any row reached LibLatLong.
        ' Duplicate removal and base fitting are not applied to this format.
        If nStaz = 0 And nPunti = 0 And nGPS = 0 And nLatLong = 0 And nLivell = 0 Then
            MessageBox.Show(Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), Language.Lingue.ModGlobalTranslate.TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function

End Class
