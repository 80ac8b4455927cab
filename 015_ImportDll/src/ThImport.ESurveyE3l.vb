' Reads e-Survey E3L comma-separated instrument files into the shared Libretto structure, and
' writes that structure out as a tagged, pipe-delimited THR text file. Importa_ESurveyE3L cuts
' every Libretto array back to a single unused slot 0, then fills in stations and their observed
' points. CreaFileTHR reads Libretto as the import left it. It loops over every array from index 1
' and skips entries whose name is empty. The JSON getters, DescrizioneDaId and ConvertQual are
' lookup helpers that return an empty string, zero or a default code when nothing matches.
Imports System.IO
Imports System.Math
Imports System.Text
Imports MediaDevices
Imports Microsoft.Win32
Imports Newtonsoft.Json.Linq
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits Form

    'dichiarazione di variabili


    Private Function Importa_ESurveyE3L(FileStrum As String) As Boolean
        ' Record counters; in this importer only ContaStazioni is raised, so the other four stay
        ' zero and are read only by the final validity check.
        Dim ContaStazioni As Short
        Dim ContaZeta As Short
        Dim ContaGPS As Short
        Dim ContaXY As Short
        Dim ContaLongLat As Short
        Dim contaRighe As Short
        ' Index of the last observation stored for the current station; each A record resets it to
        ' 0, so points are numbered from 1 within each station.
        Dim contaPunti As Short
        Dim Stringa As String
        ' Holds field 2 of the latest U record; it starts empty, so points read before any U get
        ' an empty description and code.
        Dim StrApp As String
        Dim DescCod As String
        Dim NomeLibretto As String
        ContaStazioni = 0
        ContaZeta = 0
        ContaGPS = 0
        ContaXY = 0
        ContaLongLat = 0
        StrApp = ""

        ' Each array shrinks to slot 0 alone, which drops data from any earlier import; slot 0 is
        ' never filled, so a file without records leaves every upper bound at 0 and CreaFileTHR
        ' writes no blocks for it.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        DescCod = "e-Survey E3L"

        ' The file is opened with the encoding that GetFileEncoding returns for this path.
        Dim sReader As New IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            While Not sReader.EndOfStream
                ' Lines are trimmed first, so blank lines and any line under four characters are
                ' skipped without being parsed.
                Stringa = sReader.ReadLine.Trim
                If Len(Stringa) < 4 Then GoTo nextLine
                ' The fields are then read from StrEstr by position; field 0 picks the record
                ' type, compared in upper case so "a" and "A" are handled alike.
                Estrai(",", Stringa, 10)
                Select Case StrEstr(0).ToUpper
                    ' An A record opens a new station: LibStaz grows by one, field 1 gives the
                    ' name and field 5 the height; Val returns 0 for missing or non-numeric text.
                    Case "A"
                        ContaStazioni += 1
                        contaPunti = 0
                        ReDim Preserve Libretto.LibStaz(ContaStazioni)
                        ' Gives the new station a point array with only slot 0, so CreaFileTHR can
                        ' take its upper bound even when no points follow.
                        ReDim Preserve Libretto.LibStaz(ContaStazioni).NomePtoRil(contaPunti)
                        Libretto.LibStaz(ContaStazioni).NomeStaz = StrEstr(1)
                        Libretto.LibStaz(ContaStazioni).DescrStaz = "stazione"
                        Libretto.LibStaz(ContaStazioni).HStaz = Val(StrEstr(5))
                    ' F and C records are treated the same, as observations from the latest
                    ' station; before the first A record ContaStazioni is 0 and they are dropped.
                    Case "F", "C"
                        If ContaStazioni > 0 Then
                            contaPunti += 1
                            ' All seven parallel arrays grow to the same index, because
                            ' CreaFileTHR reads them with one shared counter.
                            ReDim Preserve Libretto.LibStaz(ContaStazioni).NomePtoRil(contaPunti)
                            ReDim Preserve Libretto.LibStaz(ContaStazioni).AzimPtoRil(contaPunti)
                            ReDim Preserve Libretto.LibStaz(ContaStazioni).ZenPtoRil(contaPunti)
                            ReDim Preserve Libretto.LibStaz(ContaStazioni).HPrPtoRil(contaPunti)
                            ReDim Preserve Libretto.LibStaz(ContaStazioni).DistPtoRil(contaPunti)
                            ReDim Preserve Libretto.LibStaz(ContaStazioni).DescrPtoRil(contaPunti)
                            ReDim Preserve Libretto.LibStaz(ContaStazioni).CodePtoRil(contaPunti)

                            ' Description and code come from the last U record seen, not from this
                            ' line; the code is the upper-case copy.
                            Libretto.LibStaz(ContaStazioni).DescrPtoRil(contaPunti) = StrApp
                            Libretto.LibStaz(ContaStazioni).CodePtoRil(contaPunti) = StrApp.ToUpper
                            Libretto.LibStaz(ContaStazioni).NomePtoRil(contaPunti) = StrEstr(1)
                            ' Field map for observations: 1 point name, 2 horizontal angle, 3
                            ' zenith angle, 5 distance, 7 prism height.
                            Libretto.LibStaz(ContaStazioni).DistPtoRil(contaPunti) = Val(StrEstr(5))
                            Libretto.LibStaz(ContaStazioni).AzimPtoRil(contaPunti) = Val(StrEstr(2))
                            ' The raw angle is scaled so that 2600000 units equal 400, the full
                            ' circle in the centesimal units the THR header declares as CENT; for
                            ' example 650000 * 400 / 2600000 = 100.
                            Libretto.LibStaz(ContaStazioni).AzimPtoRil(contaPunti) = Libretto.LibStaz(ContaStazioni).AzimPtoRil(contaPunti) * 400 / 2600000
                            Libretto.LibStaz(ContaStazioni).ZenPtoRil(contaPunti) = Val(StrEstr(3))
                            Libretto.LibStaz(ContaStazioni).ZenPtoRil(contaPunti) = Libretto.LibStaz(ContaStazioni).ZenPtoRil(contaPunti) * 400 / 2600000
                            Libretto.LibStaz(ContaStazioni).HPrPtoRil(contaPunti) = Val(StrEstr(7))
                        End If
                    ' A U record stores field 2 for every later F or C record, across station
                    ' changes too, until the next U record replaces it.
                    Case "U"
                        StrApp = StrEstr(2)
                End Select
nextLine:
            End While
        Catch ex As Exception
            ' Any exception while reading shows a translated message, closes the reader and
            ' returns False; whatever was already added to Libretto stays in place.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                       MessageBoxButtons.OK, MessageBoxIcon.Error)
            sReader.Close()
            Return False
        End Try
        ' Title, notes and timestamp are set only after a read that did not throw.
        Libretto.Titolo = DescCod
        Libretto.Annotazioni = "Importazione file in " & "e-Survey E3L"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        sReader.Close()
        sReader.Dispose()
        ' Only A records raise a counter here, so a file with F, C or U lines but no A line still
        ' counts as a failed import.
        If (ContaStazioni = 0) And (ContaZeta = 0) And (ContaGPS = 0) And (ContaXY = 0) And (ContaLongLat = 0) Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"),
                                    TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Case-insensitive linear search of idArray from index 1; returns the nameArray entry at the
    ''' matching index, so the first match wins among duplicates; returns "" when nothing matches or
    ''' idArray holds only slot 0. nameArray must be at least as long as idArray.
    ''' </summary>
    Private Function DescrizioneDaId(IdPto As String, idArray() As String, nameArray() As String) As String
        Dim Nr As Integer
        For Nr = 1 To idArray.GetUpperBound(0)
            If IdPto.ToLower = idArray(Nr).ToLower Then Return nameArray(Nr)
        Next
        Return ""
    End Function

    ''' <summary>
    ''' SelectToken resolves the path; a missing token gives String.Empty, otherwise the token's own
    ''' text.
    ''' </summary>
    Private Function GetValue(token As JToken, path As String) As String
        Dim temp As JToken = token.SelectToken(path)
        If temp Is Nothing Then Return String.Empty
        Return temp.ToString()
    End Function

    Private Function GetDoubleValue(token As JToken, path As String) As Double
        Dim temp As JToken = token.SelectToken(path)
        If temp Is Nothing Then Return 0
        Return Convert.ToDouble(temp)
    End Function

    ''' <summary>
    ''' Same lookup as GetDoubleValue, converted to Single; a missing path gives 0.
    ''' </summary>
    Private Function GetSingleValue(token As JToken, path As String) As Single
        Dim temp As JToken = token.SelectToken(path)
        If temp Is Nothing Then Return 0
        Return Convert.ToSingle(temp)
    End Function

    ''' <summary>
    ''' Same lookup converted to Int16; a missing path gives 0.
    ''' </summary>
    Private Function GetShortValue(token As JToken, path As String) As Int16
        Dim temp As JToken = token.SelectToken(path)
        If temp Is Nothing Then Return 0
        Return Convert.ToInt16(temp)
    End Function

    ''' <summary>
    ''' Same lookup converted to Int64; a missing path gives 0.
    ''' </summary>
    Private Function GetLongValue(token As JToken, path As String) As Int64
        Dim temp As JToken = token.SelectToken(path)
        If temp Is Nothing Then Return 0
        Return Convert.ToInt64(temp)
    End Function

    ''' <summary>
    ''' Maps GNSS mode text to a numeric quality, ignoring case; "unknow" and any text not listed
    ''' both give 0, and no text gives 3.
    ''' </summary>
    Private Function ConvertQual(GnssMode As String) As Short
        Select Case GnssMode.ToLower
            Case "unknow"
                Return 0
            Case "auto"
                Return 1
            Case "dgps"
                Return 2
            Case "rtk_fixed"
                Return 4
            Case "rtk_float"
                Return 5
            Case "error"
                Return 6
            Case "calc"
                Return 7
            Case Else
                Return 0
        End Select

    End Function

    ''' <summary>
    ''' Writes Libretto as THR text. Each section starts with a #tag# line, followed by values one
    ''' per line or by pipe-separated records ending in a pipe. Section order is header, GPS
    ''' reference values, false origin, stations, GPS stations, alignments, known XYZ points,
    ''' lat/long points, levelling, framing points, origin.
    ''' </summary>
    Private Sub CreaFileTHR(fileTHR As String)
        Dim contaris As Short
        Dim contaPunt As Short
        Dim StringaTHR As String
        ' False makes the writer overwrite an existing file rather than append; text is written
        ' with Encoding.Default.
        Using sWriter As New StreamWriter(fileTHR, False, Encoding.Default)
            sWriter.WriteLine("#titolo#")
            sWriter.WriteLine(Libretto.Titolo)
            sWriter.WriteLine("#loc#")
            sWriter.WriteLine("Nessuna")
            sWriter.WriteLine("#tipo#")
            ' Survey type IZ and angle unit CENT are written as fixed values, whatever the source
            ' file held.
            sWriter.WriteLine("IZ")
            sWriter.WriteLine("#angoli#")
            sWriter.WriteLine("CENT")
            sWriter.WriteLine("#note#")
            ' CRLF becomes ChrW(1), so notes with several lines stay on one line and do not break
            ' the line-based layout.
            sWriter.WriteLine(Libretto.Annotazioni.Replace(vbCrLf, ChrW(1)))
            sWriter.WriteLine("#rifgps#")

            ' Seventeen values follow with no tags between them, so a reader can tell them apart
            ' only by position; their order must not change.
            sWriter.WriteLine(Libretto.TipoTrasfGPS.ToString.Trim)
            sWriter.WriteLine(Libretto.TipoAltiGPS.ToString.Trim)
            sWriter.WriteLine(Libretto.RifGPS.ToString.Trim)
            sWriter.WriteLine(Libretto.FusoUTM.ToString.Trim)
            ' ToString follows the current culture, so the comma is replaced to keep the decimal
            ' point a dot; for example 1,5 under an Italian culture is written as 1.5.
            sWriter.WriteLine(Libretto.OndulMedia.ToString.Trim.Replace(",", "."))
            sWriter.WriteLine(Libretto.FattScala.ToString.Trim.Replace(",", "."))

            sWriter.WriteLine(Libretto.Traslazione.x.ToString.Trim.Replace(",", "."))
            sWriter.WriteLine(Libretto.Traslazione.y.ToString.Trim.Replace(",", "."))
            sWriter.WriteLine(Libretto.Traslazione.z.ToString.Trim.Replace(",", "."))
            sWriter.WriteLine(Libretto.Rotazione.ToString.Trim.Replace(",", "."))

            sWriter.WriteLine(Libretto.Param1.ToString.Trim.Replace(",", "."))
            sWriter.WriteLine(Libretto.Param2.ToString.Trim.Replace(",", "."))
            sWriter.WriteLine(Libretto.Param3.ToString.Trim.Replace(",", "."))
            sWriter.WriteLine(Libretto.Param4.ToString.Trim.Replace(",", "."))
            sWriter.WriteLine(Libretto.Param5.ToString.Trim.Replace(",", "."))
            sWriter.WriteLine(Libretto.Param6.ToString.Trim.Replace(",", "."))
            sWriter.WriteLine(Libretto.Param7.ToString.Trim.Replace(",", "."))

            sWriter.WriteLine("#falsaorigine#")

            sWriter.WriteLine(Libretto.FalsaOrigine.x.ToString.Trim.Replace(",", "."))
            sWriter.WriteLine(Libretto.FalsaOrigine.y.ToString.Trim.Replace(",", "."))

            Dim ContaStaz As Short

            ' Each named station writes its name, height and description, then one line per named
            ' observation: name|azimuth|zenith|distance|prism height|description|code|.
            For ContaStaz = 1 To Libretto.LibStaz.GetUpperBound(0)
                If Libretto.LibStaz(ContaStaz).NomeStaz <> "" Then
                    sWriter.WriteLine("#stazione#")
                    sWriter.WriteLine(Libretto.LibStaz(ContaStaz).NomeStaz)

                    sWriter.WriteLine(Libretto.LibStaz(ContaStaz).HStaz.ToString.Trim.Replace(",", "."))

                    sWriter.WriteLine(Libretto.LibStaz(ContaStaz).DescrStaz)

                    For contaris = 1 To Libretto.LibStaz(ContaStaz).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibStaz(ContaStaz).NomePtoRil(contaris) <> "" Then
                            StringaTHR = Libretto.LibStaz(ContaStaz).NomePtoRil(contaris) & "|" &
                                         Libretto.LibStaz(ContaStaz).AzimPtoRil(contaris).ToString.Trim.Replace(",", ".") & "|" &
                                         Libretto.LibStaz(ContaStaz).ZenPtoRil(contaris).ToString.Trim.Replace(",", ".") & "|" &
                                         Libretto.LibStaz(ContaStaz).DistPtoRil(contaris).ToString.Trim.Replace(",", ".") & "|" &
                                         Libretto.LibStaz(ContaStaz).HPrPtoRil(contaris).ToString.Trim.Replace(",", ".") & "|" &
                                         Libretto.LibStaz(ContaStaz).DescrPtoRil(contaris) & "|" &
                                         Libretto.LibStaz(ContaStaz).CodePtoRil(contaris) & "|"
                            sWriter.WriteLine(StringaTHR)
                        End If
                    Next
                End If
            Next

            Dim ContaGps As Short
            Dim TipoMetodo As Short

            ' Each named GPS station writes geocentric x, y, z, base height, description, method,
            ' frequency, a fixed PDOP limit of 3.0, then start and end date and time.
            For ContaStaz = 1 To Libretto.LibGPS.GetUpperBound(0)
                If Libretto.LibGPS(ContaStaz).NomeStaz <> "" Then
                    sWriter.WriteLine("#stazione_gps#")
                    sWriter.WriteLine(Libretto.LibGPS(ContaStaz).NomeStaz)
                    sWriter.WriteLine(Libretto.LibGPS(ContaStaz).Geocentriche.x.ToString.Trim.Replace(",", "."))
                    sWriter.WriteLine(Libretto.LibGPS(ContaStaz).Geocentriche.y.ToString.Trim.Replace(",", "."))
                    sWriter.WriteLine(Libretto.LibGPS(ContaStaz).Geocentriche.z.ToString.Trim.Replace(",", "."))
                    sWriter.WriteLine(Libretto.LibGPS(ContaStaz).HBase.ToString.Trim.Replace(",", "."))
                    sWriter.WriteLine(Libretto.LibGPS(ContaStaz).DescrStaz)

                    TipoMetodo = Libretto.LibGPS(ContaStaz).Metodo

                    ' Metodo 0 to 3 is written as RTK, PPS, NRTK or REALVRS; any other value is
                    ' written as RTK, the same as 0.
                    Select Case TipoMetodo
                        Case 0
                            sWriter.WriteLine("RTK")
                        Case 1
                            sWriter.WriteLine("PPS")
                        Case 2
                            sWriter.WriteLine("NRTK")
                        Case 3
                            sWriter.WriteLine("REALVRS")
                        Case Else
                            sWriter.WriteLine("RTK")
                    End Select
                    ' A True Mono_Doppia writes L1; False writes L2.
                    If Libretto.LibGPS(ContaStaz).Mono_Doppia Then
                        sWriter.WriteLine("L1")
                    Else
                        sWriter.WriteLine("L2")
                    End If
                    sWriter.WriteLine("PDOP")
                    sWriter.WriteLine("3.0")
                    sWriter.WriteLine(Libretto.LibGPS(ContaStaz).DataInizio)
                    sWriter.WriteLine(Libretto.LibGPS(ContaStaz).OraInizio)
                    sWriter.WriteLine(Libretto.LibGPS(ContaStaz).DataFine)
                    sWriter.WriteLine(Libretto.LibGPS(ContaStaz).OraFine)

                    'Scrittura punti rilevati
                    For ContaGps = 1 To Libretto.LibGPS(ContaStaz).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibGPS(ContaStaz).NomePtoRil(ContaGps) <> "" Then
                            ' A missing or blank date or time is replaced by the current one and
                            ' stored back into Libretto, so writing the file also changes the data
                            ' in memory.
                            If IsNothing(Libretto.LibGPS(ContaStaz).DataRil(ContaGps)) Then
                                Libretto.LibGPS(ContaStaz).DataRil(ContaGps) = Format(Now, "dd/MM/yyyy")
                            ElseIf Libretto.LibGPS(ContaStaz).DataRil(ContaGps).Trim = "" Then
                                Libretto.LibGPS(ContaStaz).DataRil(ContaGps) = Format(Now, "dd/MM/yyyy")
                            End If
                            If IsNothing(Libretto.LibGPS(ContaStaz).OraRil(ContaGps)) Then
                                Libretto.LibGPS(ContaStaz).OraRil(ContaGps) = Format(Now, "HH:mm:ss")
                            ElseIf Libretto.LibGPS(ContaStaz).OraRil(ContaGps).Trim = "" Then
                                Libretto.LibGPS(ContaStaz).OraRil(ContaGps) = Format(Now, "HH:mm:ss")
                            End If
                            ' Sixteen fields per point: name, baseline x, y, z, antenna height,
                            ' description, code, Matrice, PDOP, GDOP, horizontal and vertical
                            ' precision, satellites, quality, date, time; the numeric ones pass
                            ' through MyOutFormat with the patterns shown.
                            StringaTHR = Libretto.LibGPS(ContaStaz).NomePtoRil(ContaGps) & "|" &
                                         Libretto.LibGPS(ContaStaz).BaselinePtoRil(ContaGps).x.ToString.Trim.Replace(",", ".") & "|" &
                                         Libretto.LibGPS(ContaStaz).BaselinePtoRil(ContaGps).y.ToString.Trim.Replace(",", ".") & "|" &
                                         Libretto.LibGPS(ContaStaz).BaselinePtoRil(ContaGps).z.ToString.Trim.Replace(",", ".") & "|" &
                                         Libretto.LibGPS(ContaStaz).HAntenna(ContaGps).ToString.Trim.Replace(",", ".") & "|" &
                                         Libretto.LibGPS(ContaStaz).DescrPtoRil(ContaGps) & "|" &
                                         Libretto.LibGPS(ContaStaz).CodePtoRil(ContaGps) & "|" &
                                         Libretto.LibGPS(ContaStaz).Matrice(ContaGps) & "|" &
                                         MyOutFormat(Libretto.LibGPS(ContaStaz).Pdop(ContaGps), "0.000", 0) & "|" &
                                         MyOutFormat(Libretto.LibGPS(ContaStaz).Gdop(ContaGps), "0.000", 0) & "|" &
                                         MyOutFormat(Libretto.LibGPS(ContaStaz).Hprec(ContaGps), "0.0000", 0) & "|" &
                                         MyOutFormat(Libretto.LibGPS(ContaStaz).Vprec(ContaGps), "0.0000", 0) & "|" &
                                         MyOutFormat(Libretto.LibGPS(ContaStaz).NSat(ContaGps), "0", 0) & "|" &
                                         MyOutFormat(Libretto.LibGPS(ContaStaz).Qual(ContaGps), "0", 0) & "|" &
                                         Libretto.LibGPS(ContaStaz).DataRil(ContaGps) & "|" &
                                         Libretto.LibGPS(ContaStaz).OraRil(ContaGps) & "|"

                            sWriter.WriteLine(StringaTHR)

                        End If
                    Next
                End If
            Next

            Dim NrAllineamento As Short
            Dim contaRS As Short
            ' An alignment is written only when its start point is named; its header line is
            ' allin|start|end|angle correction|.
            For NrAllineamento = 1 To Libretto.LibAllin.GetUpperBound(0)
                If Libretto.LibAllin(NrAllineamento).PtoStart <> "" Then

                    sWriter.WriteLine("#allineamento#")
                    sWriter.WriteLine("allin|" & Libretto.LibAllin(NrAllineamento).PtoStart & "|" & Libretto.LibAllin(NrAllineamento).PtoEnd &
                                      "|" & Libretto.LibAllin(NrAllineamento).AngCorr.ToString.Trim.Replace(",", ".") & "|")
                    ' The *S* prefix on the description records the Strumentale flag.
                    If Libretto.LibAllin(NrAllineamento).Strumentale Then
                        sWriter.WriteLine("*S*" & Libretto.LibAllin(NrAllineamento).DescrAllin)
                    Else
                        sWriter.WriteLine(Libretto.LibAllin(NrAllineamento).DescrAllin)
                    End If
                    For contaRS = 1 To Libretto.LibAllin(NrAllineamento).NomePtoRil.GetUpperBound(0)
                        If Libretto.LibAllin(NrAllineamento).NomePtoRil(contaRS) <> "" Then
                            ' Each named offset point is written as
                            ' name|distance|Squadro|description|code|.
                            StringaTHR = Libretto.LibAllin(NrAllineamento).NomePtoRil(contaRS) & "|" &
                                         Libretto.LibAllin(NrAllineamento).Distanza(contaRS).ToString.Trim.Replace(",", ".") & "|" &
                                         Libretto.LibAllin(NrAllineamento).Squadro(contaRS).ToString.Trim.Replace(",", ".") & "|" &
                                         Libretto.LibAllin(NrAllineamento).DescrPtoRil(contaRS) & "|" &
                                         Libretto.LibAllin(NrAllineamento).CodePtoRil(contaRS) & "|"
                            sWriter.WriteLine(StringaTHR)
                        End If
                    Next
                End If
            Next

            Dim ContaXYZ As Short

            ' Each named known point gets its own #passnoto# tag line followed by one data line:
            ' name|x|y|z|description|code|.
            For ContaXYZ = 1 To Libretto.LibXYZ.GetUpperBound(0)
                If Libretto.LibXYZ(ContaXYZ).NomePtoRil <> "" Then
                    sWriter.WriteLine("#passnoto#")
                    StringaTHR = Libretto.LibXYZ(ContaXYZ).NomePtoRil & "|" &
                                 Libretto.LibXYZ(ContaXYZ).PosPtoRil.x.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.LibXYZ(ContaXYZ).PosPtoRil.y.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.LibXYZ(ContaXYZ).PosPtoRil.z.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.LibXYZ(ContaXYZ).DescrPtoRil & "|" &
                                 Libretto.LibXYZ(ContaXYZ).CodePtoRil & "|"
                    sWriter.WriteLine(StringaTHR)
                End If
            Next

            Dim ContaLongLat As Integer

            For ContaLongLat = 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Libretto.LibLatLong(ContaLongLat).NomePtoRil <> "" Then
                    sWriter.WriteLine("#passll#")
                    ' Same date and time filling as for GPS points, also stored back into
                    ' Libretto.
                    If IsNothing(Libretto.LibLatLong(ContaLongLat).DataRil) Then
                        Libretto.LibLatLong(ContaLongLat).DataRil = Format(Now, "dd/MM/yyyy")
                    ElseIf Libretto.LibLatLong(ContaLongLat).DataRil.Trim = "" Then
                        Libretto.LibLatLong(ContaLongLat).DataRil = Format(Now, "dd/MM/yyyy")
                    End If
                    If IsNothing(Libretto.LibLatLong(ContaLongLat).OraRil) Then
                        Libretto.LibLatLong(ContaLongLat).OraRil = Format(Now, "HH:mm:ss")
                    ElseIf Libretto.LibLatLong(ContaLongLat).OraRil.Trim = "" Then
                        Libretto.LibLatLong(ContaLongLat).OraRil = Format(Now, "HH:mm:ss")
                    End If
                    ' Sixteen fields, but in a different order from GPS points: PDop, HPrec, VPrec
                    ' and GDop come before NSat, Matrice and Qual, and numbers use ToString with
                    ' the dot replacement instead of MyOutFormat.
                    StringaTHR = Libretto.LibLatLong(ContaLongLat).NomePtoRil & "|" &
                                 Libretto.LibLatLong(ContaLongLat).LatPtoRil.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.LibLatLong(ContaLongLat).LongPtoRil.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.LibLatLong(ContaLongLat).HEllPtoRil.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.LibLatLong(ContaLongLat).HAnt.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.LibLatLong(ContaLongLat).DescrPtoRil & "|" &
                                 Libretto.LibLatLong(ContaLongLat).CodePtoRil & "|" &
                                 Libretto.LibLatLong(ContaLongLat).PDop.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.LibLatLong(ContaLongLat).HPrec.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.LibLatLong(ContaLongLat).VPrec.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.LibLatLong(ContaLongLat).GDop.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.LibLatLong(ContaLongLat).NSat.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.LibLatLong(ContaLongLat).Matrice & "|" &
                                 Libretto.LibLatLong(ContaLongLat).Qual.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.LibLatLong(ContaLongLat).DataRil & "|" &
                                 Libretto.LibLatLong(ContaLongLat).OraRil & "|"
                    sWriter.WriteLine(StringaTHR)
                End If
            Next

            Dim Contatorearray As Short

            For Contatorearray = 1 To Libretto.LibLivell.GetUpperBound(0)

                ' A levelling entry is written only when its observed point is named, as station
                ' point|height|observed point|reading|.
                If Libretto.LibLivell(Contatorearray).NomePtoOss <> "" Then
                    sWriter.WriteLine("#livello#")
                    StringaTHR = Libretto.LibLivell(Contatorearray).NomePtoStaz & "|" &
                                 Libretto.LibLivell(Contatorearray).HLivello.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.LibLivell(Contatorearray).NomePtoOss & "|" &
                                 Libretto.LibLivell(Contatorearray).Lettura.ToString.Trim.Replace(",", ".") & "|"
                    sWriter.WriteLine(StringaTHR)
                End If
            Next
            Dim ContaInq As Short

            ' Each named framing point is written twice: plan x and y under #ptorxy#, then height
            ' z under #ptorz#, both carrying the description.
            For ContaInq = 1 To Libretto.Inquadramenti.GetUpperBound(0)

                If Libretto.Inquadramenti(ContaInq).NomePto <> "" Then

                    sWriter.WriteLine("#ptorxy#")

                    StringaTHR = Libretto.Inquadramenti(ContaInq).NomePto & "|" &
                                 Libretto.Inquadramenti(ContaInq).PosPto.x.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.Inquadramenti(ContaInq).PosPto.y.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.Inquadramenti(ContaInq).DescrPto & "|"

                    sWriter.WriteLine(StringaTHR)

                    sWriter.WriteLine("#ptorz#")

                    StringaTHR = Libretto.Inquadramenti(ContaInq).NomePto & "|" &
                                 Libretto.Inquadramenti(ContaInq).PosPto.z.ToString.Trim.Replace(",", ".") & "|" &
                                 Libretto.Inquadramenti(ContaInq).DescrPto & "|"

                    sWriter.WriteLine(StringaTHR)


                End If

            Next

            ' The file ends with a fixed origin record that has an empty name and three zero
            ' values.
            sWriter.WriteLine("#origine#")
            sWriter.WriteLine("|0|0|0|")

            sWriter.Close()
        End Using

        ' Sets the cursor back to the default once the file has been written and closed.
        Cursor.Current = Cursors.Default
    End Sub

End Class
