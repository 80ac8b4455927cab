' Imports a Sokkia SDR33 text file into the shared Libretto record, rebuilding its station,
' local-coordinate and latitude/longitude arrays from scratch. Each line is dispatched on its
' two-character record code. A 02 record opens a station. The following 09 records become its
' observations and take the prism height set by the latest 03 record. Fields are read from fixed
' columns 16 characters wide. The function returns True only if at least one station or point was
' stored.
Imports System.IO
Imports Language.Lingue

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    'Libretto giornaliero



    ''' <summary>
    ''' Lettura formato SOKKIA SDR33
    ''' </summary>
    ''' <param name="FileStrum">Nome file misure</param>
    ''' <param name="Titolo">Nome Libretto di Misura</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function Importa_Sokkia_SDR33(FileStrum As String, Titolo As String) As Boolean

        Dim line As String, txtVal As String, dbl As Double, k As Integer, nStz As Short, nRil As Short
        Dim hPr As Single
        Dim nGPS As Short, nAllin As Short, nXYZ As Short, nLatLong As Short, nLivell As Short
        nStz = 0
        nGPS = 0
        nAllin = 0
        nLivell = 0
        nXYZ = 0
        nLatLong = 0
        ' ReDim to size 0 discards any earlier import, so every array is filled from index 1 and
        ' slot 0 stays empty.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Dim NomeLibr As String
        NomeLibr = Titolo
        Dim sr3 As New StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            Do Until sr3.EndOfStream
                line = sr3.ReadLine.Trim   'Legge una linea del file
                ' Length is checked after Trim, so blank lines and lines of five characters or
                ' fewer are skipped.
                If line.Length <= 5 Then
                    Continue Do
                End If
                ' Val reads the leading digits, so "02" gives 2. A non-numeric prefix gives 0,
                ' which matches no Case, so that line is ignored.
                k = Val(Strings.Left(line, 2))
                Select Case k
                    Case 2  'Nuova stazione 
                        nStz = nStz + 1
                        nRil = 0
                        ReDim Preserve Libretto.LibStaz(nStz)
                        ' Creates slot 0 of the station's name array, so it exists even when no 09
                        ' records follow.
                        ReDim Preserve Libretto.LibStaz(nStz).NomePtoRil(nRil)
                        txtVal = Trim(Mid(line, 5, 16))
                        dbl = Val(txtVal)
                        ' Numeric names are rebuilt through Str, so "0012" becomes "12". Str adds
                        ' a leading space, hence the Trim. Names whose Val is 0, or that are not
                        ' wholly numeric, are kept as text and upper-cased.
                        If dbl = 0 OrElse Not IsNumeric(txtVal) Then
                            txtVal = UCase(txtVal)
                        Else
                            txtVal = Trim(Str(dbl))
                        End If
                        Libretto.LibStaz(nStz).NomeStaz = txtVal
                        ' Station height comes from column 69. A blank field becomes 0.
                        txtVal = Mid(line, 69, 16)
                        If Trim(txtVal) = "" Then txtVal = "0.00"
                        Libretto.LibStaz(nStz).HStaz = Val(txtVal)
                        txtVal = Mid(line, 85)
                        If Trim(txtVal) = "" Then txtVal = "stazione"
                        Libretto.LibStaz(nStz).DescrStaz = txtVal


                    ' hPr is not reset between stations, so one 03 record applies to every later
                    ' observation until the next 03 record. Before any 03 record it is 0.
                    Case 3  'Altezza del Prisma
                        txtVal = Trim(Mid(line, 5))
                        hPr = Val(txtVal)
                    Case 9   'Punto di ripresa
                        ' Observations read before the first 02 record have no station to attach
                        ' to and are dropped.
                        If nStz <= 0 Then Continue Do
                        nRil = nRil + 1
                        ' Every per-observation array grows together, so index nRil refers to the
                        ' same observation in each of them.
                        ReDim Preserve Libretto.LibStaz(nStz).NomePtoRil(nRil)
                        ReDim Preserve Libretto.LibStaz(nStz).AzimPtoRil(nRil)
                        ReDim Preserve Libretto.LibStaz(nStz).ZenPtoRil(nRil)
                        ReDim Preserve Libretto.LibStaz(nStz).HPrPtoRil(nRil)
                        ReDim Preserve Libretto.LibStaz(nStz).DistPtoRil(nRil)
                        ReDim Preserve Libretto.LibStaz(nStz).DescrPtoRil(nRil)
                        ReDim Preserve Libretto.LibStaz(nStz).CodePtoRil(nRil)
                        txtVal = Trim(Mid(line, 21, 16))
                        dbl = Val(txtVal)
                        ' Names are normalised by the same rule as station names, e.g. "p12" has
                        ' Val 0 and is stored as "P12".
                        If dbl = 0 OrElse Not IsNumeric(txtVal) Then
                            txtVal = UCase(txtVal)
                        Else
                            txtVal = Trim(Str(dbl))
                        End If
                        Libretto.LibStaz(nStz).NomePtoRil(nRil) = txtVal
                        txtVal = Mid(line, 37, 16)
                        ' Distance (column 37), zenith (53) and azimuth (69) are stored exactly as
                        ' read, with no unit conversion.
                        Libretto.LibStaz(nStz).DistPtoRil(nRil) = Val(txtVal)
                        txtVal = Mid(line, 53, 16)
                        Libretto.LibStaz(nStz).ZenPtoRil(nRil) = Val(txtVal)
                        txtVal = Mid(line, 69, 16)
                        Libretto.LibStaz(nStz).AzimPtoRil(nRil) = Val(txtVal)
                        txtVal = Mid(line, 85)
                        txtVal = Trim(txtVal)
                        If txtVal = "" Then txtVal = "nn"
                        Libretto.LibStaz(nStz).DescrPtoRil(nRil) = txtVal
                        ' The code is the upper-cased description, so a blank field gives
                        ' description "nn" and code "NN".
                        Libretto.LibStaz(nStz).CodePtoRil(nRil) = txtVal.ToUpper

                        Libretto.LibStaz(nStz).HPrPtoRil(nRil) = hPr

                    Case 10 'Titolo
                        txtVal = Trim(Mid(line, 5, 16))
                        NomeLibr = txtVal
                    Case 8    'Coordinate locale da ins.
                        ' 08 records are imported only when the OpAgg1 option is checked.
                        If OpAgg1.Checked = False Then Continue Do
                        nXYZ = nXYZ + 1
                        ReDim Preserve Libretto.LibXYZ(nXYZ)
                        Libretto.LibXYZ(nXYZ).NomePtoRil = Trim(Mid(line, 5, 16))
                        ' The first coordinate field is stored as y and the second as x.
                        Libretto.LibXYZ(nXYZ).PosPtoRil.y = Val(Trim(Mid(line, 21, 16)))
                        Libretto.LibXYZ(nXYZ).PosPtoRil.x = Val(Trim(Mid(line, 37, 16)))
                        Libretto.LibXYZ(nXYZ).PosPtoRil.z = Val(Trim(Mid(line, 53, 16)))
                        Libretto.LibXYZ(nXYZ).DescrPtoRil = Trim(Mid(line, 69))
                        Libretto.LibXYZ(nXYZ).CodePtoRil = UCase(Trim(Mid(line, 69)))

                    Case 54 'Coordinate Latitudine Longitudine da TS
                        nLatLong = nLatLong + 1
                        ReDim Preserve Libretto.LibLatLong(nLatLong)
                        ' Substring is zero-based, so Substring(4, 16) covers the same characters
                        ' as Mid(line, 5, 16). A line too short for these ranges makes Substring
                        ' throw, and the Catch then aborts the import.
                        Libretto.LibLatLong(nLatLong).NomePtoRil = line.Substring(4, 16).Trim().ToUpper
                        Libretto.LibLatLong(nLatLong).LatPtoRil = Val(line.Substring(20, 16).Trim)
                        ' Degrees are converted to radians, e.g. 45 becomes about 0.7854.
                        Libretto.LibLatLong(nLatLong).LatPtoRil = Libretto.LibLatLong(nLatLong).LatPtoRil * Math.PI / 180
                        Libretto.LibLatLong(nLatLong).LongPtoRil = Val(line.Substring(36, 16).Trim)
                        Libretto.LibLatLong(nLatLong).LongPtoRil = Libretto.LibLatLong(nLatLong).LongPtoRil * Math.PI / 180
                        Libretto.LibLatLong(nLatLong).HEllPtoRil = Val(line.Substring(52, 16).Trim)
                        Libretto.LibLatLong(nLatLong).DescrPtoRil = Trim(Mid(line, 69, 16))
                        ' A blank description is stored as "NN" and also becomes the code.
                        If Libretto.LibLatLong(nLatLong).DescrPtoRil = vbNullString Then Libretto.LibLatLong(nLatLong).DescrPtoRil = "NN"
                        Libretto.LibLatLong(nLatLong).CodePtoRil = Libretto.LibLatLong(nLatLong).DescrPtoRil.ToUpper

                End Select
            Loop
        Catch ex As Exception
            ' Records stored before the error remain in Libretto, but the function returns False.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            sr3.Close()
            Return False
        End Try

        With Libretto
            ' The title is the name from the last 10 record, or the Titolo argument if the file
            ' has none.
            .Titolo = NomeLibr
            .Annotazioni = "Importazione file formato " & Titolo
            .DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        End With
        sr3.Close()
        sr3.Dispose()

        ' A file holding only 03 or 10 records leaves every counter at 0 and is reported as
        ' invalid.
        If nStz = 0 And nGPS = 0 And nLivell = 0 And nXYZ = 0 And nLatLong = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Else
            Return True
        End If
    End Function

End Class
