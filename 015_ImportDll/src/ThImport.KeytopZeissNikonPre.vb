' These partial ThImport methods each read one surveying instrument export file and rebuild the
' shared Libretto from it. Each importer first resets every Libretto list to a single unused slot
' 0, then appends entries from index 1 upward. Lines are split by estrai, which fills the shared
' StrEstr buffer that the code then reads field by field. Keytop lines fill the XYZ and LatLong
' lists in parallel, while the Zeiss OVD and Nikon PRE importers build stations that carry
' per-station observation arrays. Each returns False after showing a translated message when
' parsing throws or nothing usable was found, and True otherwise.
Imports System.IO
Imports System.Math
Imports System.Text
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports Language.Lingue.ModGlobalTranslate


Partial Public Class ThImport
    Inherits Form


    ''' <summary>
    ''' Reads a comma-separated Keytop stl file in which each long enough line is one point. The
    ''' point is stored twice, once in LibXYZ and once in LibLatLong, under the same index, so both
    ''' lists stay the same length.
    ''' </summary>
    Private Function Importa_Keytop_stl(ByVal FileStrum As String) As Boolean
        Dim StazNum As Short
        Dim PtoRilNum As Short
        Dim ComRilNum As Short
        Dim LibGPSNum As Short
        Dim PuntiLatLongNum As Short
        Dim PuntiXYZNum As Short
        Dim Titolo As String
        Dim VLat, VLong As String

        ' StazNum, PtoRilNum, ComRilNum and LibGPSNum are never incremented here, so only the two
        ' point counters decide the final result.
        StazNum = 0
        PtoRilNum = 0
        ComRilNum = 0
        LibGPSNum = 0
        PuntiLatLongNum = 0 : PuntiXYZNum = 0
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        Titolo = "Keytop formato stl"
        With New StreamReader(FileStrum, GetFileEncoding(FileStrum))
            Try
                While Not .EndOfStream
                    Dim rigaLetta As String
                    rigaLetta = .ReadLine
                    ' Lines for which estrai returns 13 or less are skipped silently, so header or
                    ' short lines never reach the lists.
                    If estrai(",", rigaLetta, 0) > 13 Then
                        ' A blank description field becomes "Nessuna", which then also serves as
                        ' the upper-cased code.
                        If StrEstr(14) = "" Then StrEstr(14) = "Nessuna"
                        PuntiXYZNum = PuntiXYZNum + 1
                        ' ReDim Preserve grows the list by one per point and keeps slot 0 empty,
                        ' so the point counter always equals the upper bound of the array.
                        ReDim Preserve Libretto.LibXYZ(PuntiXYZNum)
                        Libretto.LibXYZ(PuntiXYZNum).NomePtoRil = StrEstr(0)
                        Libretto.LibXYZ(PuntiXYZNum).PosPtoRil.x = Val(StrEstr(1)) : Libretto.LibXYZ(PuntiXYZNum).PosPtoRil.y = Val(StrEstr(2)) : Libretto.LibXYZ(PuntiXYZNum).PosPtoRil.z = Val(StrEstr(3))
                        Libretto.LibXYZ(PuntiXYZNum).DescrPtoRil = StrEstr(14)
                        Libretto.LibXYZ(PuntiXYZNum).CodePtoRil = StrEstr(14).ToUpper

                        ' Field 6 is the ellipsoidal height and field 7 the antenna height. Both
                        ' go through Val, which reads a period as the decimal mark and gives 0 for
                        ' non-numeric text.
                        PuntiLatLongNum = PuntiLatLongNum + 1
                        ReDim Preserve Libretto.LibLatLong(PuntiLatLongNum)
                        Libretto.LibLatLong(PuntiLatLongNum).NomePtoRil = StrEstr(0)
                        Libretto.LibLatLong(PuntiLatLongNum).DescrPtoRil = StrEstr(14)
                        Libretto.LibLatLong(PuntiLatLongNum).CodePtoRil = StrEstr(14).ToUpper
                        Libretto.LibLatLong(PuntiLatLongNum).HAnt = Val(StrEstr(7))
                        Libretto.LibLatLong(PuntiLatLongNum).HEllPtoRil = Val(StrEstr(6))
                        ' Hemisphere letters are removed but no sign is applied. For example
                        ' "45:30:15.5N" becomes "45:30:15.5".
                        VLat = StrEstr(4).Replace("N", "").Replace("S", "").Replace("E", "").Replace("W", "")  'toglie eventuali riferimenti a Nord Sud Est e ovest 
                        VLong = StrEstr(5).Replace("N", "").Replace("S", "").Replace("E", "").Replace("W", "")  'toglie eventuali riferimenti a Nord Sud Est e ovest 
                        ' This call overwrites StrEstr, so every comma field this point needs (0,
                        ' 6, 7 and 14) must already have been copied above. Moving those reads
                        ' below this line would store the degree parts instead.
                        estrai(":", VLat, 3)
                        ' The degree part goes through Convert.ToInt16, so text such as "45.0"
                        ' throws. That exception lands in the Catch below and fails the whole
                        ' import. For example "45:30:15.5" gives DegToRad(45, 30, 15.5).
                        Libretto.LibLatLong(PuntiLatLongNum).LatPtoRil = DegToRad(Convert.ToInt16(StrEstr(0)), Val(StrEstr(1)), Val(StrEstr(2)))
                        estrai(":", VLong, 3)
                        Libretto.LibLatLong(PuntiLatLongNum).LongPtoRil = DegToRad(Convert.ToInt16(StrEstr(0)), Val(StrEstr(1)), Val(StrEstr(2)))
                    End If
                End While
            Catch ex As Exception
                ' On any exception the reader is closed and False is returned, leaving Libretto
                ' holding whatever points were added before the failing line.
                MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                .Close()
                Return False
            End Try
            Libretto.Titolo = Titolo
            Libretto.Annotazioni = "Importazione Coordinate da file Keytop stl"
            Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
            .Close()
            .Dispose()
        End With
        ' True as soon as at least one point line was read, because both point counters rise
        ' together.
        If StazNum = 0 And PtoRilNum = 0 And ComRilNum = 0 And PuntiLatLongNum = 0 And PuntiXYZNum = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function
    ''' <summary>
    ''' Reads a comma-separated Zeiss OVD file in which every line is one observation. Field 0 is
    ''' the station, 1 the station height, 2 the prism height, 3 the target, 4 the distance, 5 the
    ''' azimuth, 6 the zenith angle and 7 an optional description. Consecutive lines with the same
    ''' station are grouped under one LibStaz entry.
    ''' </summary>
    Private Function Importa_Zeiss_Elta_OVD(ByVal FileStrum As String) As Boolean
        Dim StazNum As Short
        Dim PtoRilNum As Short
        Dim ComRilNum As Short
        Dim LibGPSNum As Short
        Dim quantiPt As Short
        Dim Titolo As String
        Dim LineaOss As String
        Dim StazAttuale As String = ""
        Dim lenStrEstr As Short

        StazNum = 0
        PtoRilNum = 0
        ComRilNum = 0
        LibGPSNum = 0
        quantiPt = 0
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        Titolo = "Zeiss Psion OVD"
        With New StreamReader(FileStrum, GetFileEncoding(FileStrum))
            Try
                While Not .EndOfStream
                    LineaOss = .ReadLine
                    lenStrEstr = estrai(",", LineaOss, 8)
                    ' Only lowercase "c" characters are removed from the station field, so "c101"
                    ' and "101" name the same station.
                    StrEstr(0) = StrEstr(0).Replace("c", "").Trim
                    ' The comparison is only against the immediately preceding station, ignoring
                    ' case. A station that reappears after a different one therefore gets a new
                    ' LibStaz entry rather than being merged.
                    If StazAttuale.ToUpper <> StrEstr(0).ToUpper Then
                        StazNum = StazNum + 1
                        PtoRilNum = 0
                        ReDim Preserve Libretto.LibStaz(StazNum)
                        ' A new station element starts with observation arrays sized to 1 below,
                        ' so slot 0 stays unused and the line that opened the station is stored as
                        ' its first observation.
                        ReDim Preserve Libretto.LibStaz(StazNum).NomePtoRil(PtoRilNum)
                        Libretto.LibStaz(StazNum).NomeStaz = StrEstr(0)
                        Libretto.LibStaz(StazNum).HStaz = Val(StrEstr(1))
                        Libretto.LibStaz(StazNum).DescrStaz = "stazione"
                        PtoRilNum = PtoRilNum + 1
                        ReDim Libretto.LibStaz(StazNum).NomePtoRil(PtoRilNum)
                        ReDim Libretto.LibStaz(StazNum).AzimPtoRil(PtoRilNum)
                        ReDim Libretto.LibStaz(StazNum).ZenPtoRil(PtoRilNum)
                        ReDim Libretto.LibStaz(StazNum).HPrPtoRil(PtoRilNum)
                        ReDim Libretto.LibStaz(StazNum).DistPtoRil(PtoRilNum)
                        ReDim Libretto.LibStaz(StazNum).DescrPtoRil(PtoRilNum)
                        ReDim Libretto.LibStaz(StazNum).CodePtoRil(PtoRilNum)
                        ' Example: "c101,1.60,1.30,P5,25.432,210.1234,99.8765,muro" opens station
                        ' "101" with HStaz 1.60 and stores P5 with prism height 1.30, distance
                        ' 25.432, azimuth 210.1234, zenith 99.8765 and code "MURO".
                        Libretto.LibStaz(StazNum).NomePtoRil(PtoRilNum) = StrEstr(3)
                        Libretto.LibStaz(StazNum).DistPtoRil(PtoRilNum) = Val(StrEstr(4))
                        Libretto.LibStaz(StazNum).ZenPtoRil(PtoRilNum) = Val(StrEstr(6))
                        Libretto.LibStaz(StazNum).AzimPtoRil(PtoRilNum) = Val(StrEstr(5))
                        Libretto.LibStaz(StazNum).HPrPtoRil(PtoRilNum) = Val(StrEstr(2))
                        ' If estrai returns 6 or less, the description falls back to "nn" and the
                        ' code to "NN". A present but blank field 7 gets the same fallback.
                        If lenStrEstr > 6 Then
                            If StrEstr(7).Trim = "" Then StrEstr(7) = "nn"
                            Libretto.LibStaz(StazNum).DescrPtoRil(PtoRilNum) = StrEstr(7).Trim
                            Libretto.LibStaz(StazNum).CodePtoRil(PtoRilNum) = StrEstr(7).Trim.ToUpper
                        Else
                            Libretto.LibStaz(StazNum).DescrPtoRil(PtoRilNum) = "nn"
                            Libretto.LibStaz(StazNum).CodePtoRil(PtoRilNum) = "NN"
                        End If
                        StazAttuale = StrEstr(0).ToUpper
                        Continue While
                    Else
                        ' All seven parallel observation arrays are grown to the same bound so
                        ' that any index PtoRilNum is valid in each of them.
                        PtoRilNum = PtoRilNum + 1
                        ReDim Preserve Libretto.LibStaz(StazNum).NomePtoRil(PtoRilNum)
                        ReDim Preserve Libretto.LibStaz(StazNum).AzimPtoRil(PtoRilNum)
                        ReDim Preserve Libretto.LibStaz(StazNum).ZenPtoRil(PtoRilNum)
                        ReDim Preserve Libretto.LibStaz(StazNum).HPrPtoRil(PtoRilNum)
                        ReDim Preserve Libretto.LibStaz(StazNum).DistPtoRil(PtoRilNum)
                        ReDim Preserve Libretto.LibStaz(StazNum).DescrPtoRil(PtoRilNum)
                        ReDim Preserve Libretto.LibStaz(StazNum).CodePtoRil(PtoRilNum)
                        Libretto.LibStaz(StazNum).NomePtoRil(PtoRilNum) = StrEstr(3)
                        Libretto.LibStaz(StazNum).DistPtoRil(PtoRilNum) = Val(StrEstr(4))
                        Libretto.LibStaz(StazNum).ZenPtoRil(PtoRilNum) = Val(StrEstr(6))
                        Libretto.LibStaz(StazNum).AzimPtoRil(PtoRilNum) = Val(StrEstr(5))
                        Libretto.LibStaz(StazNum).HPrPtoRil(PtoRilNum) = Val(StrEstr(2))
                        If lenStrEstr > 6 Then
                            If StrEstr(7).Trim = "" Then StrEstr(7) = "nn"
                            Libretto.LibStaz(StazNum).DescrPtoRil(PtoRilNum) = StrEstr(7).Trim
                            Libretto.LibStaz(StazNum).CodePtoRil(PtoRilNum) = StrEstr(7).Trim.ToUpper
                        Else
                            Libretto.LibStaz(StazNum).DescrPtoRil(PtoRilNum) = "nn"
                            Libretto.LibStaz(StazNum).CodePtoRil(PtoRilNum) = "NN"
                        End If
                        Continue While
                    End If
                End While
            Catch ex As Exception
                MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                .Close()
                Return False
            End Try
            Libretto.Titolo = Titolo
            Libretto.Annotazioni = "Importazione file in formato Zeiss Psion OVD"
            Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
            .Close()
            .Dispose()
        End With
        ' quantiPt, ComRilNum and LibGPSNum never change, so this succeeds exactly when at least
        ' one station was created.
        If StazNum = 0 And ComRilNum = 0 And LibGPSNum = 0 And quantiPt = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Reads a pipe-separated Nikon PRE file whose record type is in field 0. Type 0 holds the
    ''' title, type 1 a station and type 2 an observation of the current station. Any other type is
    ''' ignored.
    ''' </summary>
    Private Function Importa_NikonRegistra_pre(ByVal FileStrum As String) As Boolean
        Dim StazNum As Short
        Dim PtoRilNum As Short
        Dim ComRilNum As Short
        Dim LibGPSNum As Short
        Dim quantiPt As Short
        Dim Titolo As String
        Dim LineaOss As String

        StazNum = 0 'iniz Staz / punti / compensazioni
        PtoRilNum = 0
        ComRilNum = 0
        LibGPSNum = 0
        quantiPt = 0
        ReDim Libretto.LibStaz(0) : ReDim Libretto.LibGPS(0) : ReDim Libretto.LibAllin(0) : ReDim Libretto.LibLatLong(0) : ReDim Libretto.LibLivell(0) : ReDim Libretto.LibXYZ(0)

        ReDim Libretto.Inquadramenti(0)
        Titolo = "Nikon Registra PRE"
        With New StreamReader(FileStrum, GetFileEncoding(FileStrum))
            'controllo se il file è ocme il nuovo ma terminatore tutti in una riga
            LineaOss = If(.ReadLine, "").Trim
            ' A NUL inside the first line means the records were written with NUL terminators on a
            ' single line. The file is rewritten with CRLF separators so the second reader can
            ' read them line by line.
            If LineaOss.IndexOf(Chr(0)) >= 0 Then
                ' tutti in una riga            
                LineaOss = LineaOss.Replace(Chr(0), vbCrLf)
                ' The reader must be closed before File.Delete, otherwise the open handle blocks
                ' deleting and rewriting the same path.
                .Close()
                File.Delete(FileStrum)
                ' Only the trimmed first line is written back, so this layout relies on the whole
                ' content being on that line. The new file uses the system default ANSI encoding.
                Using fileOut As System.IO.StreamWriter = New System.IO.StreamWriter(FileStrum, False, System.Text.Encoding.Default)
                    ' la proprietà StreamWriter.Encoding esprime l'effettva codifica in uso
                    fileOut.Write(LineaOss)
                    fileOut.Close()
                End Using
            Else
                .Close()
            End If

            ' A fresh reader is opened on the possibly rewritten file. Inside this inner With
            ' block the dot members refer to it, not to the already closed first reader.
            With New StreamReader(FileStrum, GetFileEncoding(FileStrum))
                Try
                    While Not .EndOfStream
                        LineaOss = .ReadLine.TrimEnd
                        ' Mid(…, 2) drops the first character whatever it is, so each record must
                        ' begin with exactly one leading tab or similar character.
                        LineaOss = Mid(LineaOss, 2) 'tolgo il tab iniziale 
                        ' Lines shorter than 4 characters after trimming are skipped before any
                        ' parsing.
                        If Len(LineaOss) >= 4 Then
                            ' lenStrEstr is computed but not read afterwards, and fields are
                            ' accessed directly by index.
                            Dim lenStrEstr As Short = estrai("|", LineaOss, 7) - 1  'numero di elementi di StrEstr da 0 a Lenstretr
                            Select Case StrEstr(0).ToUpper
                                Case "0"
                                    ' A type 0 record with an empty field 1 keeps the previous
                                    ' title, which starts as the format name.
                                    If StrEstr(1) = "" Then Continue While
                                    Titolo = StrEstr(1)
                                    Continue While
                                Case "1"
                                    StazNum = StazNum + 1
                                    PtoRilNum = 0
                                    ReDim Preserve Libretto.LibStaz(StazNum)
                                    ReDim Preserve Libretto.LibStaz(StazNum).NomePtoRil(PtoRilNum)
                                    ' Only NomePtoRil is sized here. The other observation arrays
                                    ' are created by the first ReDim Preserve of a type 2 record.
                                    Libretto.LibStaz(StazNum).NomeStaz = StrEstr(1)
                                    Libretto.LibStaz(StazNum).DescrStaz = StrEstr(2)
                                    Libretto.LibStaz(StazNum).HStaz = Val(StrEstr(3))
                                Case "2"
                                    ' Observations that come before any type 1 record are dropped.
                                    ' Example: "\t2|P10|1.5|Spigolo|123.4567|98.7654|45.321"
                                    ' stores P10 with prism height 1.5, code "SPIGOLO", azimuth
                                    ' 123.4567, zenith 98.7654 and distance 45.321, in a field
                                    ' order different from the Zeiss layout.
                                    If StazNum > 0 Then
                                        PtoRilNum = PtoRilNum + 1
                                        ReDim Preserve Libretto.LibStaz(StazNum).NomePtoRil(PtoRilNum)
                                        ReDim Preserve Libretto.LibStaz(StazNum).AzimPtoRil(PtoRilNum)
                                        ReDim Preserve Libretto.LibStaz(StazNum).ZenPtoRil(PtoRilNum)
                                        ReDim Preserve Libretto.LibStaz(StazNum).HPrPtoRil(PtoRilNum)
                                        ReDim Preserve Libretto.LibStaz(StazNum).DistPtoRil(PtoRilNum)
                                        ReDim Preserve Libretto.LibStaz(StazNum).DescrPtoRil(PtoRilNum)
                                        ReDim Preserve Libretto.LibStaz(StazNum).CodePtoRil(PtoRilNum)
                                        Libretto.LibStaz(StazNum).NomePtoRil(PtoRilNum) = StrEstr(1)
                                        Libretto.LibStaz(StazNum).HPrPtoRil(PtoRilNum) = Val(StrEstr(2))
                                        Libretto.LibStaz(StazNum).DescrPtoRil(PtoRilNum) = StrEstr(3)
                                        Libretto.LibStaz(StazNum).CodePtoRil(PtoRilNum) = StrEstr(3).ToUpper
                                        Libretto.LibStaz(StazNum).AzimPtoRil(PtoRilNum) = Val(StrEstr(4))
                                        Libretto.LibStaz(StazNum).ZenPtoRil(PtoRilNum) = Val(StrEstr(5))
                                        Libretto.LibStaz(StazNum).DistPtoRil(PtoRilNum) = Val(StrEstr(6))
                                    End If
                            End Select
                        End If
                    End While
                Catch ex As Exception
                    MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    .Close()
                    Return False
                End Try
                Libretto.Titolo = Titolo
                Libretto.Annotazioni = "Importazione file in formato Nikon Registra PRE"
                Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
                .Close()
                .Dispose()
            End With
        End With
        ' Only StazNum can change among these counters, so a file without any type 1 record is
        ' reported as invalid even if it contained observations.
        If StazNum = 0 And ComRilNum = 0 And LibGPSNum = 0 And quantiPt = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function

End Class
