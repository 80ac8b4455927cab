' Reads a comma-separated survey file of GPS records and fills the shared Libretto GPS book with
' base stations, baselines and their quality data. Importa_TDS_raw resets every Libretto array,
' then walks the file line by line and acts on the first field of each line. BP opens a new base,
' AH and EP set values that later BL baselines pick up, and CV fills the covariance of the most
' recent baseline. Record order therefore matters, since each record writes into the base and
' point currently indexed by N_Station and N_Staz_Att. After a successful read it sets the title
' and notes, can drop duplicates, and runs two follow-up passes over the book.
Imports System.IO
Imports Language.Lingue.ModGlobalTranslate
Imports EvreRia
Imports System.IO.Ports
Imports System.Text.Encoding


Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Region "importazione strumentale TDS raw"

    ''' <summary>
    ''' Returns True when at least one base was read and post-processing ran, and False on a read or
    ''' parse error or when no base was found; on failure Libretto may be left partly filled.
    ''' </summary>
    Private Function Importa_TDS_raw(ByVal FileStrum As String) As Boolean

        Dim CalcoloGPS As New CalcGPS
        ' The loop advances only N_Station (current base, 1-based) and N_Staz_Att (current
        ' baseline within that base, 1-based); the other counters are only read in the final
        ' empty-file check.
        Dim N_Station As Short = 0
        Dim N_PtoRil As Short = 0
        Dim N_Sat As Short = 0
        Dim N_Staz_Att As Short = 0
        Dim N_Inq As Short = 0

        ' Each array gets a single element at index 0, which stays unused for GPS: the first base
        ' lands at index 1, so N_Station is also the upper bound of LibGPS.
        Libretto.LibStaz = New LibrettoTPS(0) {}
        Libretto.LibGPS = New LibrettoGPS(0) {}
        Libretto.LibAllin = New LibrettoAllin(0) {}
        Libretto.LibLatLong = New LibrettoLatLong(0) {}
        Libretto.LibLivell = New LibrettoLivell(0) {}
        Libretto.LibXYZ = New LibrettoXYZ(0) {}
        Libretto.Inquadramenti = New LibrettoInquadramenti(0) {}

        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        Dim TipoMisura As String = "TDS raw"
        ' The reader is created outside the Try, so only errors raised while reading and parsing
        ' reach the message box below.
        Dim file = New StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Dim Str As String
        Dim Str_1 As String

        ' HRil and PDop carry state between records: the latest AH height and EP value are copied
        ' into each later BL, and PDop is 3 for baselines seen before any EP.
        Dim HRil As Single = 0.0
        Dim PDop As Single = 3
        ' Only indexes 1 to 6 are used, holding the six covariance terms of a CV record.
        Dim Arr(6) As Single

        Try

            Do While file.EndOfStream <> True
                Str = file.ReadLine
                ' Lines that do not yield more than one field are skipped; the fields are then
                ' read from StrEstr, with the record tag at index 0.
                If (estrai(",", Str, 0) > 1) Then
                    Select Case (StrEstr(0))
                        Case "JB"
                            TipoMisura = StrEstr(1).Trim
                        Case "BP"
                            N_Station += 1
                            N_Staz_Att = 0
                            ' Growing by one puts the new base at index N_Station; NomePtoRil
                            ' starts with only slot 0, so the first BL of this base goes to index
                            ' 1.
                            ReDim Preserve Libretto.LibGPS(N_Station)
                            ReDim Preserve Libretto.LibGPS(N_Station).NomePtoRil(N_Staz_Att)
                            StrEstr(1) = Replace(StrEstr(1), "PN", "")
                            Libretto.LibGPS(N_Station).NomeStaz = StrEstr(1)
                            Libretto.LibGPS(N_Station).DescrStaz = "Base GPS"
                            ' Start and end date and time are set to the moment of import, not
                            ' taken from the file.
                            Libretto.LibGPS(N_Station).DataInizio = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(N_Station).DataFine = Format(Now, "dd/MM/yyyy")
                            Libretto.LibGPS(N_Station).OraInizio = Format(Now, "HH:mm")
                            Libretto.LibGPS(N_Station).OraFine = Format(Now, "HH:mm")
                            StrEstr(2) = Replace(StrEstr(2), "LA", "")
                            ' Each field carries a two-letter prefix (LA, LN, HT) that is stripped
                            ' first; latitude and longitude go through DegToRad_1, and height
                            ' through Val, which gives 0 for text it cannot parse.
                            Dim LatBase As Double = DegToRad_1(StrEstr(2))
                            StrEstr(3) = Replace(StrEstr(3), "LN", "")
                            Dim LonBase As Double = DegToRad_1(StrEstr(3))
                            Dim AltBase As Double = Val(StrEstr(4).Replace("HT", ""))
                            Dim X As Double, Y As Double, Z As Double
                            ' The base position is kept only as geocentric X, Y, Z, computed from
                            ' the converted latitude, longitude and height.
                            CalcoloGPS.GeograficheToGeocentriche(LatBase, LonBase, AltBase, 3, X, Y, Z)
                            Libretto.LibGPS(N_Station).Geocentriche.x = X
                            Libretto.LibGPS(N_Station).Geocentriche.y = Y
                            Libretto.LibGPS(N_Station).Geocentriche.z = Z
                        Case "AH"
                            ' An AH before any BP is ignored; otherwise field 4 without RA becomes
                            ' the antenna height for every later BL until the next AH.
                            If N_Station > 0 Then
                                Str_1 = Replace(StrEstr(4), "RA", "")
                                HRil = Val(Str_1)
                            End If
                        Case "BL"
                            If N_Station > 0 Then

                                N_Staz_Att += 1
                                ' All per-point arrays are grown to the same bound so that index
                                ' N_Staz_Att addresses one baseline across all of them; a new
                                ' per-point array must be grown here as well.
                                ReDim Preserve Libretto.LibGPS(N_Station).NomePtoRil(N_Staz_Att)
                                ReDim Preserve Libretto.LibGPS(N_Station).BaselinePtoRil(N_Staz_Att)
                                ReDim Preserve Libretto.LibGPS(N_Station).HAntenna(N_Staz_Att)
                                ReDim Preserve Libretto.LibGPS(N_Station).CodePtoRil(N_Staz_Att)
                                ReDim Preserve Libretto.LibGPS(N_Station).DescrPtoRil(N_Staz_Att)
                                ReDim Preserve Libretto.LibGPS(N_Station).Matrice(N_Staz_Att)
                                ReDim Preserve Libretto.LibGPS(N_Station).Pdop(N_Staz_Att)
                                ReDim Preserve Libretto.LibGPS(N_Station).Gdop(N_Staz_Att)
                                ReDim Preserve Libretto.LibGPS(N_Station).Hprec(N_Staz_Att)
                                ReDim Preserve Libretto.LibGPS(N_Station).Vprec(N_Staz_Att)
                                ReDim Preserve Libretto.LibGPS(N_Station).NSat(N_Staz_Att)
                                ReDim Preserve Libretto.LibGPS(N_Station).Qual(N_Staz_Att)
                                ReDim Preserve Libretto.LibGPS(N_Station).DataRil(N_Staz_Att)
                                ReDim Preserve Libretto.LibGPS(N_Station).OraRil(N_Staz_Att)
                                StrEstr(2) = Replace(StrEstr(2), "PN", "")
                                Libretto.LibGPS(N_Station).NomePtoRil(N_Staz_Att) = StrEstr(2)
                                Libretto.LibGPS(N_Station).HAntenna(N_Staz_Att) = HRil
                                Libretto.LibGPS(N_Station).DescrPtoRil(N_Staz_Att) = StrEstr(6)
                                StrEstr(3) = Replace(StrEstr(3), "DX", "")
                                StrEstr(4) = Replace(StrEstr(4), "DY", "")
                                StrEstr(5) = Replace(StrEstr(5), "DZ", "")
                                ' DX, DY and DZ become this point's baseline under the current
                                ' base.
                                Libretto.LibGPS(N_Station).BaselinePtoRil(N_Staz_Att).x = Val(StrEstr(3))
                                Libretto.LibGPS(N_Station).BaselinePtoRil(N_Staz_Att).y = Val(StrEstr(4))
                                Libretto.LibGPS(N_Station).BaselinePtoRil(N_Staz_Att).z = Val(StrEstr(5))
                                Libretto.LibGPS(N_Station).Pdop(N_Staz_Att) = PDop
                                Libretto.LibGPS(N_Station).Gdop(N_Staz_Att) = 0
                                ' Zero placeholder until a following CV record replaces it; a BL
                                ' with no CV keeps it.
                                Libretto.LibGPS(N_Station).Matrice(N_Staz_Att) = "0,0,0,0,0,0"
                                StrEstr(9) = Replace(StrEstr(9), "HP", "")
                                StrEstr(10) = Replace(StrEstr(10), "VP", "")
                                Libretto.LibGPS(N_Station).Hprec(N_Staz_Att) = Val(StrEstr(9))
                                Libretto.LibGPS(N_Station).Vprec(N_Staz_Att) = Val(StrEstr(10))
                                ' Field 7 maps GM1 to GM6 onto quality codes 0, 1, 5, 4, 6, 2; any
                                ' other value gives 0, the same as GM1.
                                Select Case StrEstr(7)
                                    Case "GM1"
                                        Libretto.LibGPS(N_Station).Qual(N_Staz_Att) = 0
                                    Case "GM2"
                                        Libretto.LibGPS(N_Station).Qual(N_Staz_Att) = 1
                                    Case "GM3"
                                        Libretto.LibGPS(N_Station).Qual(N_Staz_Att) = 5
                                    Case "GM4"
                                        Libretto.LibGPS(N_Station).Qual(N_Staz_Att) = 4
                                    Case "GM5"
                                        Libretto.LibGPS(N_Station).Qual(N_Staz_Att) = 6
                                    Case "GM6"
                                        Libretto.LibGPS(N_Station).Qual(N_Staz_Att) = 2
                                    Case Else

                                        Libretto.LibGPS(N_Station).Qual(N_Staz_Att) = 0
                                End Select
                            End If
                        Case "CV"
                            ' A CV attaches to the last BL of the current base, so it must follow
                            ' its baseline; a CV with no earlier BL under the current base is
                            ' dropped.
                            If N_Station > 0 And N_Staz_Att > 0 Then
                                StrEstr(4) = Replace(StrEstr(4), "XX", "")
                                StrEstr(5) = Replace(StrEstr(5), "XY", "")
                                StrEstr(6) = Replace(StrEstr(6), "XZ", "")
                                StrEstr(7) = Replace(StrEstr(7), "YY", "")
                                StrEstr(8) = Replace(StrEstr(8), "YZ", "")
                                StrEstr(9) = Replace(StrEstr(9), "ZZ", "")
                                Arr(1) = Val(StrEstr(4))
                                Arr(2) = Val(StrEstr(5))
                                Arr(3) = Val(StrEstr(6))
                                Arr(4) = Val(StrEstr(7))
                                Arr(5) = Val(StrEstr(8))
                                Arr(6) = Val(StrEstr(9))
                                ' The six terms are joined in the order XX, XY, XZ, YY, YZ, ZZ
                                ' using the pattern 0.00000000; reusing Str is harmless because
                                ' the next pass of the loop reads a new line into it.
                                Str = MyOutFormat(Arr(1), "0.00000000", 0) & "," & MyOutFormat(Arr(2), "0.00000000", 0) & "," & MyOutFormat(Arr(3), "0.00000000", 0) & "," & MyOutFormat(Arr(4), "0.00000000", 0) & "," & MyOutFormat(Arr(5), "0.00000000", 0) & "," & MyOutFormat(Arr(6), "0.00000000", 0)
                                VerificaMatrice(Str)
                                Libretto.LibGPS(N_Station).Matrice(N_Staz_Att) = Str
                            End If
                        Case "EP"
                            Dim deltaEst, deltaNord As Double
                            deltaEst = Val(StrEstr(7).Replace("DH", ""))
                            deltaNord = Val(StrEstr(8).Replace("DV", ""))
                            ' PDop becomes the combined length of DH and DV; for example DH 0.003
                            ' and DV 0.004 give 0.005. It applies only to BL records that come
                            ' after this EP.
                            PDop = Math.Sqrt(deltaEst * deltaEst + deltaNord * deltaNord)
                    End Select
                End If
            Loop

        Catch ex As Exception
            ' On any error the reader is closed and False is returned before the title, notes or
            ' post-processing are set.
            MessageBox.Show(Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            file.Close()
            Return False
        End Try

        Libretto.Titolo = TipoMisura

        ' Keeps only the file name after the last backslash; with no backslash LastIndexOf gives
        ' -1 and the whole path is kept.
        Libretto.Annotazioni = "Tripod Data System formato raw" & vbCrLf & FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)

        ' Set again at the end of the import, replacing the value written at the start.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        file.Close()
        file.Dispose()

        ' Because N_PtoRil, N_Sat and N_Inq stay 0 here and N_Staz_Att only grows after a BP, this
        ' check fails exactly when no BP record was read.
        If (N_Station = 0 And N_PtoRil = 0 And N_Sat = 0 And N_Staz_Att = 0 And N_Inq = 0) Then
            MessageBox.Show(Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        ' Duplicate removal runs only when the OpAgg1 check box is ticked, and it runs before the
        ' two passes below, so they see the reduced book.
        If OpAgg1.Checked Then
            EliminaMisureGpsDoppie()
        End If

        SistemaPuntiLatLongSuBase()
        AggiungiVRS()
        Return True

    End Function

#End Region 'Tripod Data System formato raw


End Class
