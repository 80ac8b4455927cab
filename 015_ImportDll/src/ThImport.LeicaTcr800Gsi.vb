' Reads a Leica GSI instrument file with 8-character data words, line by line, and fills the
' shared Libretto structure with stations, the points measured from each station and, when OpAgg1
' is checked, free coordinate points. The two-character type code of each line picks a branch:
' station lines open a new LibStaz entry, measurement lines append to the current station's
' parallel arrays, and coordinate lines feed only LibXYZ. The words of a line are split by estrai
' into StrEstr and decoded by their leading two-character index, with fixed divisors turning the
' integer data into decimals. A station-type line whose name has numeric value zero does not open
' a station; it sets the current code, which later measurements inherit until a word 71 or 79
' overrides it. The function returns True when at least one station or free point was stored, and
' False for an empty result, a measurement before any station, or an exception.
Imports System.IO
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' FileStrum is the path of the GSI file. The result is True when the import stored data and
    ''' False otherwise; a message box has already told the user why it failed.
    ''' </summary>
    Private Function Importa_Leica_TCR800_gsi(ByVal FileStrum As String) As Boolean
        Dim i As Short
        ' Working point reused across records. Each branch resets its name and position, but its
        ' description is set only by station records and by words 71/79, so it can carry over from
        ' the previous line.
        Dim PtoWork As PuntoTopo
        Dim x As String
        Dim Errori As Boolean

        ' Count of stations, and also the index of the current LibStaz entry. Entries start at 1,
        ' so 0 means no station yet.
        Dim Stazione As Short = 0
        ' Index of the last measurement stored in the current station's arrays. It is reset to 0
        ' when a station opens.
        Dim PtoStaz As Short = 0
        Dim CadSt As Short = 0
        Dim Rilievo As Short = 0
        Dim Allin As Short = 0
        ' Count of free points in LibXYZ, also starting at index 1. The fallback station and the
        ' final success test both read it.
        Dim XYZ As Short = 0
        Dim strBuff As String
        Dim strBuffer As String
        Dim FattoreDist As Integer
        Dim tipoRic As String
        Dim val_d As Double

        ' Current description code, taken from station-type lines with a non-numeric name. Each
        ' new measurement gets it as its description and code.
        Dim strRic As String = "nn"

        ' Each list is cut back to its single slot 0, which discards any previous import. The
        ' counters then fill indexes from 1 upward.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        PtoWork.nome = ""
        PtoWork.Descriz = ""
        ' Kept as the notebook title, which is set only after the whole file has been read without
        ' an exception.
        x = "Leica formato GSI 8 caratteri (TCR 805)"


        ' GetFileEncoding chooses the encoding. Every exit path after this closes the reader.
        Dim StrumReader As New StreamReader(FileStrum, GetFileEncoding(FileStrum))

        ' This divisor applies only to words 84, 85 and 86 of station records. Example:
        ' "+00001234567" gives 1234.567.
        FattoreDist = 1000

        Try
            While (Not StrumReader.EndOfStream)
                strBuff = StrumReader.ReadLine()
                ' The record type comes from characters 17-18 (offset 16). A line shorter than 18
                ' characters carries no record type and is skipped.
                If strBuff.Length < 18 Then Continue While
                tipoRic = strBuff.Substring(16, 2)
                'Decide tipo record
                Select Case tipoRic
                    Case "42" ' Punto 1
                        ' The station name is taken from characters 24-31, and its leading zeros
                        ' are dropped by swapping zeros and spaces around LTrim. For example,
                        ' "00001200" becomes "    12  ", then "12  ", then "1200", so inner and
                        ' trailing zeros survive.
                        strBuffer = Trim(Mid(strBuff, 24, 8))
                        strBuffer = Replace(strBuffer, "0", " ")
                        strBuffer = LTrim(strBuffer)
                        strBuffer = Replace(strBuffer, " ", "0")

                        'controlla che sia puramente numerico
                        If Val(strBuffer) = 0 Then
                            ' Val reads leading digits only, so a name such as "ABC" gives 0. Such
                            ' a line becomes the current code for the next measurements instead of
                            ' a station. A name made only of zeros leaves strRic empty.
                            If IsNothing(strBuffer) Then Continue While
                            strRic = strBuffer
                            Continue While
                        End If

                        'altrimenti memorizza punto!!
                        Stazione = Stazione + 1
                        PtoStaz = 0

                        ' ReDim Preserve keeps the earlier stations. NomePtoRil gets a single slot
                        ' 0, because measurements are stored from index 1.
                        ReDim Preserve Libretto.LibStaz(Stazione)
                        ReDim Preserve Libretto.LibStaz(Stazione).NomePtoRil(PtoStaz)
                        ' Defaults that words 43 and 71/79 may overwrite below, and a later
                        ' measurement's word 88 may replace.
                        Libretto.LibStaz(Stazione).HStaz = 0
                        Libretto.LibStaz(Stazione).DescrStaz = "Stazione"
                        Libretto.LibStaz(Stazione).NomeStaz = strBuffer.Trim
                        PtoWork.nome = Trim(strBuffer)
                        PtoWork.Pos.x = 0
                        PtoWork.Pos.y = 0
                        PtoWork.Pos.z = 0

                        ' estrai returns the number of blank-separated words and leaves them in
                        ' StrEstr. Words of two characters or fewer carry no data and are skipped.
                        For i = 0 To estrai(" ", strBuff, 0) - 1
                            If StrEstr(i).Length > 2 Then
                                Select Case StrEstr(i).Substring(0, 2)
                                    Case "43"
                                        ' For word 43 the data start at character 7 and include
                                        ' the sign. For example, "+00001500" divided by 1000 gives
                                        ' an instrument height of 1.5.
                                        strBuffer = Mid(StrEstr(i), 7)
                                        If Trim(strBuffer) = "" Then strBuffer = "0.00"
                                        Dim val_H As Double = Val(strBuffer) / 1000
                                        Libretto.LibStaz(Stazione).HStaz = val_H
                                    Case "71", "79"
                                        ' For code words the data start at character 8, after the
                                        ' sign.
                                        strBuffer = Mid(StrEstr(i), 8)
                                        'correggo gli zeri se numerica
                                        Dim iVal1 As Integer
                                        ' Val stops at the first non-digit. So "00000123" gives
                                        ' "123" and "0012AB00" gives "12". Only codes whose value
                                        ' is 0 keep their letters, with leading zeros removed.
                                        iVal1 = Val(strBuffer)
                                        If iVal1 <> 0 Then
                                            strBuffer = Trim(Str(iVal1))
                                        Else
                                            ' For non-numeric codes, every zero becomes a space
                                            ' and the result is trimmed, then the remaining spaces turn
                                            ' back into zeros. A code made only of zeros becomes "NN".
                                            strBuffer = Replace(strBuffer, "0", " ")
                                            strBuffer = LTrim(strBuffer)
                                            strBuffer = Replace(strBuffer, " ", "0")
                                            If strBuffer = "" Then strBuffer = "NN"
                                        End If

                                        Libretto.LibStaz(Stazione).DescrStaz = strBuffer
                                        PtoWork.Descriz = strBuffer
                                    Case "84"
                                        ' Coordinates keep the sign at character 7. For example,
                                        ' "-00012345" divided by 1000 gives -12.345.
                                        strBuffer = Mid(StrEstr(i), 7)
                                        If strBuffer = "" Then strBuffer = "0.000"
                                        val_d = Val(strBuffer) / FattoreDist
                                        PtoWork.Pos.x = val_d
                                    Case "85"
                                        strBuffer = Mid(StrEstr(i), 7)
                                        If strBuffer = "" Then strBuffer = "0.000"
                                        val_d = Val(strBuffer) / FattoreDist
                                        PtoWork.Pos.y = val_d
                                    Case "86"
                                        strBuffer = Mid(StrEstr(i), 7)
                                        If strBuffer = "" Then strBuffer = "0.000"
                                        val_d = Val(strBuffer) / FattoreDist
                                        PtoWork.Pos.z = val_d
                                End Select
                            End If
                        Next

                        'vede se vuole inserire punto senza associazione
                        If OpAgg1.Checked = True Then
                            ' The point is copied only if at least one coordinate is non-zero. A
                            ' station at exactly 0,0,0 is never added as a free point.
                            If ((PtoWork.Pos.x <> 0) Or (PtoWork.Pos.y <> 0) Or (PtoWork.Pos.z <> 0)) Then
                                XYZ = XYZ + 1

                                ReDim Preserve Libretto.LibXYZ(XYZ)
                                Libretto.LibXYZ(XYZ).NomePtoRil = PtoWork.nome
                                Libretto.LibXYZ(XYZ).PosPtoRil = PtoWork.Pos
                                Libretto.LibXYZ(XYZ).DescrPtoRil = PtoWork.Descriz
                                Libretto.LibXYZ(XYZ).CodePtoRil = PtoWork.Descriz.ToUpper
                            End If
                        End If


                    Case "21"
                        ' A measurement needs a station to attach to. With neither a station nor a
                        ' free point, the import stops here and returns False.
                        If Stazione = 0 And XYZ = 0 Then
                            MessageBox.Show(TradGlob.Traduci("Impossibile memorizzare un punto senza prima aver definito una stazione. Il file GSI contiene degli errori, ripetere la procedura di scarico con attenzione.", strilingua, "TabMsg"), TradGlob.Traduci("Errore sul file", strilingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            StrumReader.Close()
                            StrumReader.Dispose()
                            Errori = False
                            Return Errori
                        End If
                        ' With no station but at least one free point, the last free point becomes
                        ' the station, with height 0. Free points exist only when OpAgg1 was
                        ' checked on earlier lines.
                        If Stazione = 0 And XYZ > 0 Then
                            MessageBox.Show(TradGlob.Traduci("La stazione di partenza viene definita sull'ultimo punto noto trovato nel file. Attenzione: l'altezza strumentale sarà posta a zero (0).", strilingua, "TabMsg"), TradGlob.Traduci("Prima stazione", strilingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Stazione = Stazione + 1
                            PtoStaz = 0
                            ReDim Preserve Libretto.LibStaz(Stazione)
                            ReDim Preserve Libretto.LibStaz(Stazione).NomePtoRil(PtoStaz)
                            Libretto.LibStaz(Stazione).NomeStaz = Libretto.LibXYZ(XYZ).NomePtoRil
                            Libretto.LibStaz(Stazione).HStaz = 0
                            Libretto.LibStaz(Stazione).DescrStaz = Libretto.LibXYZ(XYZ).DescrPtoRil
                        End If
                        ' Index of this measurement within the current station, starting at 1.
                        PtoStaz = PtoStaz + 1

                        ' All seven arrays grow together, so one index addresses one measurement
                        ' across them. Any array added to the station must be resized here as
                        ' well.
                        ReDim Preserve Libretto.LibStaz(Stazione).NomePtoRil(PtoStaz)
                        ReDim Preserve Libretto.LibStaz(Stazione).AzimPtoRil(PtoStaz)
                        ReDim Preserve Libretto.LibStaz(Stazione).ZenPtoRil(PtoStaz)
                        ReDim Preserve Libretto.LibStaz(Stazione).HPrPtoRil(PtoStaz)
                        ReDim Preserve Libretto.LibStaz(Stazione).DistPtoRil(PtoStaz)
                        ReDim Preserve Libretto.LibStaz(Stazione).DescrPtoRil(PtoStaz)
                        ReDim Preserve Libretto.LibStaz(Stazione).CodePtoRil(PtoStaz)

                        ' The point name comes from characters 8-15 with the same leading-zero
                        ' stripping. An empty or all-zero name is stored as "non_valido".
                        strBuffer = Trim(Mid(strBuff, 8, 8))
                        strBuffer = Replace(strBuffer, "0", " ")
                        strBuffer = LTrim(strBuffer)
                        If strBuffer = "" Then
                            strBuffer = "non_valido"
                        Else
                            strBuffer = Replace(strBuffer, " ", "0")
                        End If
                        Libretto.LibStaz(Stazione).NomePtoRil(PtoStaz) = Trim(strBuffer)
                        ' Inherits the code from the last station-type line with a non-numeric
                        ' name. Words 71/79 below can replace it.
                        Libretto.LibStaz(Stazione).DescrPtoRil(PtoStaz) = strRic
                        Libretto.LibStaz(Stazione).CodePtoRil(PtoStaz) = strRic.ToUpper
                        PtoWork.nome = Trim(strBuffer)
                        PtoWork.Descriz = strRic
                        PtoWork.Pos.x = 0
                        PtoWork.Pos.y = 0
                        PtoWork.Pos.z = 0
                        For i = 0 To estrai(" ", strBuff, 0) - 1
                            If StrEstr(i).Length > 2 Then
                                Select Case StrEstr(i).Substring(0, 2)
                                    Case "21"
                                        ' Angles skip the sign and divide by 100000. For example,
                                        ' "12345678" gives 123.45678.
                                        strBuffer = Mid(StrEstr(i), 8)
                                        val_d = Val(strBuffer) / 100000
                                        Libretto.LibStaz(Stazione).AzimPtoRil(PtoStaz) = val_d
                                    Case "22"
                                        strBuffer = Mid(StrEstr(i), 8)
                                        val_d = Val(strBuffer) / 100000
                                        Libretto.LibStaz(Stazione).ZenPtoRil(PtoStaz) = val_d
                                    Case "31"
                                        strBuffer = Mid(StrEstr(i), 8)
                                        ' For example, a distance of "00012345" divided by 1000
                                        ' gives 12.345.
                                        val_d = Val(strBuffer) / 1000
                                        Libretto.LibStaz(Stazione).DistPtoRil(PtoStaz) = val_d
                                    Case "71", "79"
                                        strBuffer = Mid(StrEstr(i), 8)
                                        'correggo gli zeri se numerica
                                        Dim iVal3 As Integer
                                        iVal3 = Val(strBuffer)
                                        If iVal3 <> 0 Then
                                            strBuffer = Trim(Str(iVal3))
                                        Else
                                            strBuffer = Replace(strBuffer, "0", " ")
                                            strBuffer = LTrim(strBuffer)
                                            strBuffer = Replace(strBuffer, " ", "0")
                                            If strBuffer = "" Then strBuffer = "NN"
                                        End If
                                        ' Here the code is stored as decoded, not upper-cased,
                                        ' unlike the inherited strRic.
                                        Libretto.LibStaz(Stazione).DescrPtoRil(PtoStaz) = strBuffer
                                        Libretto.LibStaz(Stazione).CodePtoRil(PtoStaz) = strBuffer
                                        PtoWork.Descriz = strBuffer
                                    Case "87"
                                        strBuffer = Mid(StrEstr(i), 7)
                                        If strBuffer = "" Then strBuffer = "0.00"
                                        val_d = Val(strBuffer) / 1000
                                        ' The target height is stored per measurement. A missing
                                        ' word 87 leaves the default of the resized array.
                                        Libretto.LibStaz(Stazione).HPrPtoRil(PtoStaz) = val_d
                                    Case "81"
                                        strBuffer = Mid(StrEstr(i), 7)
                                        If strBuffer = "" Then strBuffer = "0.000"
                                        val_d = Val(strBuffer) / 1000
                                        ' Coordinates on a measurement line feed only the optional
                                        ' free point, not the station's arrays.
                                        PtoWork.Pos.x = val_d
                                    Case "82"
                                        strBuffer = Mid(StrEstr(i), 7)
                                        If strBuffer = "" Then strBuffer = "0.000"
                                        val_d = Val(strBuffer) / 1000
                                        PtoWork.Pos.y = val_d
                                    Case "83"
                                        strBuffer = Mid(StrEstr(i), 7)
                                        If strBuffer = "" Then strBuffer = "0.000"
                                        val_d = Val(strBuffer) / 1000
                                        PtoWork.Pos.z = val_d

                                        'altezza della stazione
                                    Case "88"
                                        strBuffer = Mid(StrEstr(i), 8)
                                        If Trim(strBuffer) = "" Then strBuffer = "0.00"
                                        val_d = Val(strBuffer) / 1000
                                        ' This replaces the height of the whole current station.
                                        ' The last measurement line carrying word 88 decides the
                                        ' value.
                                        Libretto.LibStaz(Stazione).HStaz = val_d
                                End Select
                            End If

                        Next

                        'vede se vuole inserire punto senza associazione
                        If OpAgg1.Checked = True Then
                            ' Same free-point rule as for stations: the point is added only with
                            ' OpAgg1 checked and a non-zero position.
                            If ((PtoWork.Pos.x <> 0) Or (PtoWork.Pos.y <> 0) Or (PtoWork.Pos.z <> 0)) Then
                                XYZ = XYZ + 1

                                ReDim Preserve Libretto.LibXYZ(XYZ)
                                Libretto.LibXYZ(XYZ).NomePtoRil = PtoWork.nome
                                Libretto.LibXYZ(XYZ).PosPtoRil = PtoWork.Pos
                                Libretto.LibXYZ(XYZ).DescrPtoRil = PtoWork.Descriz
                                Libretto.LibXYZ(XYZ).CodePtoRil = PtoWork.Descriz.ToUpper
                            End If
                        End If

                    ' A coordinate-only line stores nothing unless OpAgg1 is checked. It never
                    ' counts as a measurement or needs a station.
                    Case "81"
                        strBuffer = Trim(Mid(strBuff, 8, 8))
                        strBuffer = Replace(strBuffer, "0", " ")
                        strBuffer = LTrim(strBuffer)
                        If strBuffer = "" Then
                            strBuffer = "non_valido"
                        Else
                            strBuffer = Replace(strBuffer, " ", "0")
                        End If
                        ' The description is not reset here. Without a word 71/79 on this line,
                        ' the point keeps the description of the previous record.
                        PtoWork.nome = Trim(strBuffer)
                        PtoWork.Pos.x = 0
                        PtoWork.Pos.y = 0
                        PtoWork.Pos.z = 0
                        For i = 0 To estrai(" ", strBuff, 0) - 1
                            If StrEstr(i).Length > 2 Then
                                Select Case StrEstr(i).Substring(0, 2)
                                    Case "71", "79"
                                        strBuffer = Mid(StrEstr(i), 8)
                                        'correggo gli zeri se numerica
                                        Dim iVal2 As Integer
                                        iVal2 = Val(strBuffer)
                                        If iVal2 <> 0 Then
                                            strBuffer = Trim(Str(iVal2))
                                        Else
                                            strBuffer = Replace(strBuffer, "0", " ")
                                            strBuffer = LTrim(strBuffer)
                                            strBuffer = Replace(strBuffer, " ", "0")
                                            If strBuffer = "" Then strBuffer = "NN"
                                        End If
                                        PtoWork.Descriz = strBuffer
                                    Case "81"
                                        strBuffer = Mid(StrEstr(i), 7)
                                        If strBuffer = "" Then strBuffer = "0.000"
                                        val_d = Val(strBuffer) / 1000
                                        PtoWork.Pos.x = val_d
                                    Case "82"
                                        strBuffer = Mid(StrEstr(i), 7)
                                        If strBuffer = "" Then strBuffer = "0.000"
                                        val_d = Val(strBuffer) / 1000
                                        PtoWork.Pos.y = val_d
                                    Case "83"
                                        strBuffer = Mid(StrEstr(i), 7)
                                        If strBuffer = "" Then strBuffer = "0.000"
                                        val_d = Val(strBuffer) / 1000
                                        PtoWork.Pos.z = val_d
                                End Select
                            End If

                        Next

                        'vede se vuole inserire punto senza associazione
                        If OpAgg1.Checked = True Then
                            If ((PtoWork.Pos.x <> 0) Or (PtoWork.Pos.y <> 0) Or (PtoWork.Pos.z <> 0)) Then
                                ' These free points also count toward the success test and can
                                ' seed the fallback station.
                                XYZ = XYZ + 1

                                ReDim Preserve Libretto.LibXYZ(XYZ)
                                Libretto.LibXYZ(XYZ).NomePtoRil = PtoWork.nome
                                Libretto.LibXYZ(XYZ).PosPtoRil = PtoWork.Pos
                                Libretto.LibXYZ(XYZ).DescrPtoRil = PtoWork.Descriz
                                Libretto.LibXYZ(XYZ).CodePtoRil = PtoWork.Descriz.ToUpper
                            End If
                        End If

                End Select


            End While

        Catch ex As Exception
            ' Any exception, such as a failed read or a malformed word, ends the import. Libretto
            ' keeps what was filled so far, but the title, notes and date are left unset.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", strilingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", strilingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            StrumReader.Close()
            Errori = False
            GoTo MandaErrore
        End Try

        ' The header fields are written only after a clean pass over the file.
        Libretto.Titolo = x
        Libretto.Annotazioni = "Importazione Leica GSI codifica a 8 caratteri (TCR 805)"
        ' Timestamp of the import, formatted as day/month/year and 24-hour time.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        StrumReader.Close()
        StrumReader.Dispose()

        ' Only Stazione and XYZ are changed in this function. The import counts as failed when the
        ' file produced neither a station nor a free point.
        If Stazione = 0 And CadSt = 0 And Rilievo = 0 And Allin = 0 And XYZ = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", strilingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", strilingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Errori = False
        Else
            Errori = True
        End If

MandaErrore:
        ' Both the normal path and the exception path return here.
        Return Errori

    End Function


End Class
