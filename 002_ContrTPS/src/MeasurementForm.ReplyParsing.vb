' Turns one raw text reply from a surveying instrument into a horizontal angle, a vertical angle
' and a distance, using decoding rules picked by the text of the item selected in ListStrum. The
' reply may first be written to a file through SalvaBufferSuFile, and it is echoed into TxtDebug.
' One Select Case branch then decodes it, either by splitting it with estrai into the shared
' StrEstr array or by cutting fixed-width columns out of it. Results go back through three ByRef
' Single arguments, so any output a branch does not assign keeps the caller's value. Replies that
' cannot be decoded produce a message box, and a pass that reaches the end appends END to
' TxtDebug.
Imports System.IO.Ports
Imports System.Math
Imports NorbeRix

Partial Public Class MeasurementForm
    Inherits System.Windows.Forms.Form

#Region "Private Subs"

    ''' <summary>
    ''' tipo is 1 for an automatic reading and 2 for a requested one. In most label-based branches
    ''' tipo 2 skips the distance label and forces Distanza to 0. StrEstr is shared state: estrai
    ''' fills it and several branches ReDim it, so its contents after this call depend on the branch
    ''' taken. The three ByRef outputs are not reset on entry, so a reply that matches no field
    ''' leaves them exactly as the caller passed them.
    ''' </summary>
    Private Sub ProcessaStringaLettura(ByVal tipo As Int16, ByVal Buffer As String, ByRef AngoloOriz As Single, ByRef AngoloVert As Single, ByRef Distanza As Single)
        ' tipo: 1 = Automatico
        '       2 = Richiesta 
        Dim j As Int16

        ' The raw reply is saved before any parsing, so replies that later fail to decode are
        ' still written to the file.
        If OpSaveFile.Checked = True Then SalvaBufferSuFile(Buffer)
        ' Only the seconds part of the clock is logged, so the prefix repeats every minute. For
        ' example, a reply received at 10:15:07 is logged as "7) Rx-" followed by the reply text.
        TxtDebug.Text = TxtDebug.Text + Now.Second.ToString() + ") Rx-" + Buffer + vbCrLf

        ' The dispatch compares the visible list text exactly. Renaming an entry in ListStrum
        ' without renaming its Case label sends every reply to Case Else.
        Select Case ListStrum.SelectedItem.ToString
            Case "Geotronics GEO"
                ' Label-driven format: the reply is split into lines and each line is matched by
                ' its "XX=" prefix, so the order of the lines inside the reply does not matter.
                If tipo = 1 Then
                    ' A carriage return is appended after Trim so that the last line is terminated
                    ' like the others before estrai splits on vbCr.
                    Dim l As Int16 = estrai(vbCr, Buffer.Trim + vbCr)
                    ' Fewer than five pieces is treated as a partial reply. The whole block is
                    ' skipped and all three outputs keep their incoming values.
                    If l >= 5 Then
                        For j = 0 To l - 1
                            ' Splitting on vbCr leaves the line feed of each CR LF pair inside the
                            ' next piece. That line feed and any stray CR are removed before the
                            ' prefix test, otherwise StartsWith would fail.
                            StrEstr(j) = StrEstr(j).Replace(vbLf, "")
                            StrEstr(j) = StrEstr(j).Replace(vbCr, "")
                            StrEstr(j) = StrEstr(j).Trim
                            ' Because of the ElseIf chain, each piece can set at most one output.
                            ' If the same label appears on two lines, the later line wins because
                            ' it is assigned last.
                            If StrEstr(j).StartsWith("HA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                ' Val reads characters up to the first one it cannot use and
                                ' always takes "." as the decimal point, whatever the regional
                                ' settings. For example, "123.4567 g" gives 123.4567, and text
                                ' with no leading number gives 0.
                                AngoloOriz = Val(StrEstr(j))
                            ElseIf StrEstr(j).StartsWith("VA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                AngoloVert = Val(StrEstr(j))
                            ElseIf StrEstr(j).StartsWith("DI=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                ' No scaling is applied in this format; the number after the label
                                ' is used as it stands.
                                Distanza = Val(StrEstr(j))
                            End If
                        Next j
                    End If
                End If
                ' The requested reading reuses the same split and clean-up but looks only for the
                ' two angle labels, so any DI= line is ignored.
                If tipo = 2 Then
                    Dim l As Int16 = estrai(vbCr, Buffer.Trim + vbCr)
                    If l >= 5 Then
                        For j = 0 To l - 1
                            StrEstr(j) = StrEstr(j).Replace(vbLf, "")
                            StrEstr(j) = StrEstr(j).Replace(vbCr, "")
                            StrEstr(j) = StrEstr(j).Trim
                            If StrEstr(j).StartsWith("HA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                AngoloOriz = Val(StrEstr(j))
                            ElseIf StrEstr(j).StartsWith("VA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                AngoloVert = Val(StrEstr(j))
                            End If
                        Next j
                    End If
                    ' Distance is forced to 0 even when the five-piece check fails. In this mode
                    ' Distanza is therefore always reset, while the angles may be left unchanged.
                    Distanza = 0
                End If
            ' Same label-based parsing as the case above, with the same five-piece minimum and the
            ' same distance reset for tipo 2. A change to one of these blocks must be repeated in
            ' the other.
            Case "Geotronics serie 400/500/600"
                If tipo = 1 Then
                    Dim l As Int16 = estrai(vbCr, Buffer.Trim + vbCr)
                    If l >= 5 Then
                        For j = 0 To l - 1
                            StrEstr(j) = StrEstr(j).Replace(vbLf, "")
                            StrEstr(j) = StrEstr(j).Replace(vbCr, "")
                            StrEstr(j) = StrEstr(j).Trim
                            If StrEstr(j).StartsWith("HA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                AngoloOriz = Val(StrEstr(j))
                            ElseIf StrEstr(j).StartsWith("VA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                AngoloVert = Val(StrEstr(j))
                            ElseIf StrEstr(j).StartsWith("DI=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                Distanza = Val(StrEstr(j))
                            End If
                        Next j
                    End If

                End If
                ' As above, tipo 2 reads only HA= and VA=, and Distanza is zeroed after the loop
                ' whatever number of pieces was found.
                If tipo = 2 Then
                    Dim l As Int16 = estrai(vbCr, Buffer.Trim + vbCr)
                    If l >= 5 Then
                        For j = 0 To l - 1
                            StrEstr(j) = StrEstr(j).Replace(vbLf, "")
                            StrEstr(j) = StrEstr(j).Replace(vbCr, "")
                            StrEstr(j) = StrEstr(j).Trim
                            If StrEstr(j).StartsWith("HA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                AngoloOriz = Val(StrEstr(j))
                            ElseIf StrEstr(j).StartsWith("VA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                AngoloVert = Val(StrEstr(j))
                            End If
                        Next j
                    End If
                    ' The zeroing sits outside the piece-count check, so it happens even on a
                    ' short reply.
                    Distanza = 0

                End If
            ' Here pieces are separated by the full CR LF pair and no terminator is appended. The
            ' last piece is whatever follows the final CR LF.
            Case "Spectra Precision Constructor"
                If tipo = 1 Then
                    ' Because the separator is the two-character pair, a lone CR or LF stays
                    ' inside a piece and is removed by the Replace calls below.
                    Dim l As Int16 = estrai(vbCrLf, Buffer.Trim)
                    If l >= 5 Then
                        For j = 0 To l - 1
                            StrEstr(j) = StrEstr(j).Replace(vbLf, "")
                            StrEstr(j) = StrEstr(j).Replace(vbCr, "")
                            ' Chr(4) is also removed from each piece, so that control character
                            ' cannot stay in front of a label and defeat the StartsWith test.
                            StrEstr(j) = StrEstr(j).Replace(Chr(4), "")
                            StrEstr(j) = StrEstr(j).Trim
                            If StrEstr(j).StartsWith("A.ORIZ=") Then                    '************************************Angolo orizzontale
                                ' 7 is the length of the "A.ORIZ=" prefix, so the remaining text
                                ' starts at the number. "A.VERT=" and "D.INCL=" have the same
                                ' length and the same cut.
                                StrEstr(j) = StrEstr(j).Substring(7)
                                AngoloOriz = Val(StrEstr(j))
                            ElseIf StrEstr(j).StartsWith("A.VERT=") Then                        '****************************Angolo verticale
                                StrEstr(j) = StrEstr(j).Substring(7)
                                AngoloVert = Val(StrEstr(j))
                            ElseIf StrEstr(j).StartsWith("D.INCL=") Then
                                StrEstr(j) = StrEstr(j).Substring(7)
                                Distanza = Val(StrEstr(j))
                            End If
                        Next j
                    End If
                End If
                ' Requested readings again read only the two angle labels.
                If tipo = 2 Then
                    Dim l As Int16 = estrai(vbCrLf, Buffer.Trim)
                    If l >= 5 Then
                        For j = 0 To l - 1
                            StrEstr(j) = StrEstr(j).Replace(vbLf, "")
                            StrEstr(j) = StrEstr(j).Replace(vbCr, "")
                            StrEstr(j) = StrEstr(j).Replace(Chr(4), "")
                            StrEstr(j) = StrEstr(j).Trim
                            If StrEstr(j).StartsWith("A.ORIZ=") Then                    '************************************Angolo orizzontale
                                StrEstr(j) = StrEstr(j).Substring(7)
                                AngoloOriz = Val(StrEstr(j))
                            ElseIf StrEstr(j).StartsWith("A.VERT=") Then
                                StrEstr(j) = StrEstr(j).Substring(7)
                                AngoloVert = Val(StrEstr(j))
                            End If
                        Next j
                    End If
                    ' The distance is zeroed after the loop whether or not a D.INCL= line was
                    ' present.
                    Distanza = 0
                End If
            ' Space-separated format read by position: token 0 carries the horizontal angle, token
            ' 1 the vertical angle and token 2 the distance. Each value sits behind a fixed-length
            ' label that is cut off before Val reads it.
            Case "Geomax serie ZTS600"
                Try
                    ' This case ignores tipo, so automatic and requested readings are decoded the
                    ' same way and the distance is always taken from the reply.
                    Dim l As Int16 = estrai(" ", Buffer.Trim)
                    If l >= 3 Then
                        ' All three cuts run before any output is assigned. A token shorter than
                        ' its cut makes Substring throw before Distanza or the angles change, and
                        ' the catch below then reports the raw reply.
                        StrEstr(0) = StrEstr(0).Substring(8)
                        StrEstr(1) = StrEstr(1).Substring(7)
                        StrEstr(2) = StrEstr(2).Substring(7)
                        Distanza = Val(StrEstr(2))
                        ' Raw integers are scaled: the distance is in thousandths and the angles
                        ' in hundred-thousandths. For example, "12345" gives 12.345 and "12345678"
                        ' gives 123.45678.
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(1))
                        AngoloVert /= 100000 'gon
                        AngoloOriz = Val(StrEstr(0))
                        AngoloOriz /= 100000 'gon
                    End If
                Catch ex As Exception
                    ' The user is asked to report the string or to raise the data wait time. The
                    ' outputs keep the values they had when the call started.
                    MsgBox("Errore! Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                End Try
            ' Both tipo values are decoded the same way here, so a requested reading also returns
            ' a distance.
            Case "Sokkia SET C"
                If tipo = 1 Or tipo = 2 Then
                    ' A reply consisting of exactly the single character &H15 is treated as an
                    ' instrument error. Exit Sub returns at once, so the END debug line is not
                    ' written and the outputs stay unchanged.
                    If Buffer = Chr(&H15) Then
                        MsgBox("Errore strumentale. Ripetere la lettura", MsgBoxStyle.Exclamation, "Attenzione")
                        Exit Sub
                    End If
                    ' Space-separated tokens in the order distance, vertical angle, horizontal
                    ' angle. This is the reverse of the horizontal-first order of the previous
                    ' case.
                    Dim l As Int16 = estrai(" ", Buffer.Trim)
                    ' With fewer than three tokens nothing is assigned and the procedure still
                    ' falls through to the END log, so the user does not see a message for a short
                    ' reply.
                    If l >= 3 Then
                        Distanza = Val(StrEstr(0))
                        ' The distance is in thousandths and the angles in ten-thousandths. For
                        ' example, the tokens "0012345 0901234 1801234" give 12.345, 90.1234 and
                        ' 180.1234.
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(1))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(2))
                        AngoloOriz /= 10000 'gon
                    End If
                End If
            ' Same decoding as the previous case: first the check for &H15, then distance,
            ' vertical angle and horizontal angle from the first three space-separated tokens.
            Case "Sokkia serie SET"
                If tipo = 1 Or tipo = 2 Then
                    If Buffer = Chr(&H15) Then
                        MsgBox("Errore strumentale. Ripetere la lettura", MsgBoxStyle.Exclamation, "Attenzione")
                        Exit Sub
                    End If
                    Dim l As Int16 = estrai(" ", Buffer.Trim)
                    If l >= 3 Then
                        Distanza = Val(StrEstr(0))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(1))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(2))
                        AngoloOriz /= 10000 'gon
                    End If
                End If
            ' Identical decoding to the two preceding cases. Any change of token order or scaling
            ' has to be repeated in each of them.
            Case "Sokkia PowerSET"
                If tipo = 1 Or tipo = 2 Then
                    If Buffer = Chr(&H15) Then
                        MsgBox("Errore strumentale. Ripetere la lettura", MsgBoxStyle.Exclamation, "Attenzione")
                        Exit Sub
                    End If
                    Dim l As Int16 = estrai(" ", Buffer.Trim)
                    If l >= 3 Then
                        Distanza = Val(StrEstr(0))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(1))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(2))
                        AngoloOriz /= 10000 'gon
                    End If
                End If
            ' Identical decoding to the three preceding cases.
            Case "Sokkia serie NET"
                If tipo = 1 Or tipo = 2 Then
                    If Buffer = Chr(&H15) Then
                        MsgBox("Errore strumentale. Ripetere la lettura", MsgBoxStyle.Exclamation, "Attenzione")
                        Exit Sub
                    End If
                    Dim l As Int16 = estrai(" ", Buffer.Trim)
                    If l >= 3 Then
                        Distanza = Val(StrEstr(0))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(1))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(2))
                        AngoloOriz /= 10000 'gon
                    End If
                End If
            ' Fixed-column format: fields are cut by character position rather than split, so
            ' every offset depends on the exact length of what precedes it.
            Case "Foif rts ots"
                Try
                    ' ReDim replaces the shared StrEstr with five fresh empty slots (indices 0 to
                    ' 4), discarding whatever estrai left there. Only slots 1 to 3 are used.
                    ReDim StrEstr(4)
                    ' All line breaks are removed first so that they cannot shift the column
                    ' offsets below.
                    Buffer = Buffer.Replace(vbCrLf, "")
                    Buffer = Buffer.Replace(vbCr, "")
                    Buffer = Buffer.Replace(vbLf, "")
                    ' When the reply starts with Chr(6), the first five characters are dropped so
                    ' that the columns below line up with the measurement record.
                    If Buffer.StartsWith(Chr(6)) Then Buffer = Buffer.Substring(5)
                    ' Columns: the distance starts at index 2 and is 9 characters long, the
                    ' vertical angle starts at 12 (8 characters) and the horizontal angle at 20 (9
                    ' characters). A reply shorter than 29 characters makes Substring throw and
                    ' lands in the catch.
                    StrEstr(1) = Buffer.Substring(2, 9)
                    StrEstr(2) = Buffer.Substring(12, 8)
                    StrEstr(3) = Buffer.Substring(20, 9)
                    ' As in the space-separated cases, the distance is scaled by 1/1000 and the
                    ' angles by 1/10000.
                    Distanza = Val(StrEstr(1))
                    Distanza /= 1000 'm
                    AngoloVert = Val(StrEstr(2))
                    AngoloVert /= 10000 'gon
                    AngoloOriz = Val(StrEstr(3))
                    AngoloOriz /= 10000 'gon
                Catch ex As Exception
                    MsgBox("Errore! Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                End Try
            ' Fixed columns with no line-break stripping: the distance is at index 0 (9
            ' characters), the vertical angle at 10 (7 characters) and the horizontal angle at 18
            ' (7 characters).
            Case "Kolida KTS"
                Try
                    ReDim StrEstr(4)
                    StrEstr(1) = Buffer.Substring(0, 9)
                    StrEstr(2) = Buffer.Substring(10, 7)
                    StrEstr(3) = Buffer.Substring(18, 7)
                    Distanza = Val(StrEstr(1))
                    Distanza /= 1000 'm
                    AngoloVert = Val(StrEstr(2))
                    AngoloVert /= 10000 'gon
                    AngoloOriz = Val(StrEstr(3))
                    AngoloOriz /= 10000 'gon
                    ' Single.ToString follows the regional settings and can print a comma as the
                    ' decimal separator. The comma is turned into a dot before the text goes to
                    ' DEG_to_gon; for example, 90,1234 becomes "90.1234".
                    Buffer = AngoloVert.ToString.Replace(",", ".")
                    ' Buffer is reused to hold the angle text. If DEG_to_gon throws, the catch
                    ' message shows that angle text rather than the original reply.
                    AngoloVert = DEG_to_gon(Buffer)
                    Buffer = AngoloOriz.ToString.Replace(",", ".")
                    AngoloOriz = DEG_to_gon(Buffer)

                Catch ex As Exception
                    MsgBox("Errore! Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                End Try
            ' Prefix-driven fixed-column format in which the first character selects the layout:
            ' "R" carries a distance, two angles and a fourth value, "?" carries a distance and
            ' two angles, and "<" carries the angles only.
            Case "Keytop GTS"
                Try
                    ReDim StrEstr(4)
                    ' All line breaks are removed so they are not counted as characters in the
                    ' offsets below.
                    Buffer = Buffer.Replace(vbCrLf, "")
                    Buffer = Buffer.Replace(vbCr, "")
                    Buffer = Buffer.Replace(vbLf, "")
                    ' If the reply does not start with a known marker, its first five characters
                    ' are dropped and the marker is looked for again. A reply shorter than five
                    ' characters makes Substring throw, and the catch reports it.
                    If Not Buffer.StartsWith("R") And Not Buffer.StartsWith("?") And Not Buffer.StartsWith("<") Then Buffer = Buffer.Substring(5)
                    If Buffer.StartsWith("R") Then
                        StrEstr(1) = Buffer.Substring(1, 9)
                        StrEstr(2) = Buffer.Substring(11, 7)
                        StrEstr(3) = Buffer.Substring(18, 8)
                        ' The fourth field starts at index 27 and is 9 characters long. It is
                        ' scaled like the distance and combined with it below.
                        StrEstr(4) = Buffer.Substring(27, 9)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000 'gon
                        Dim h As Single
                        h = Val(StrEstr(4))
                        h /= 1000
                        ' The distance and the fourth value are combined as the legs of a right
                        ' triangle. For example, 3.000 and 4.000 give a Distanza of 5.000.
                        Distanza = Sqrt(Distanza * Distanza + h * h)
                    ElseIf Buffer.StartsWith("?") Then
                        StrEstr(1) = Buffer.Substring(1, 9)
                        StrEstr(2) = Buffer.Substring(11, 7)
                        StrEstr(3) = Buffer.Substring(18, 8)
                        StrEstr(4) = Buffer.Substring(27, 9)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000 'gon
                    ElseIf Buffer.StartsWith("<") Then
                        StrEstr(1) = Buffer.Substring(1, 7)
                        StrEstr(2) = Buffer.Substring(8, 8)
                        AngoloVert = Val(StrEstr(1))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(2))
                        AngoloOriz /= 10000 'gon
                    Else
                        ' When the marker is still unknown after the header skip, the outputs are
                        ' left unchanged and only the message is shown.
                        MsgBox("Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                    End If
                Catch ex As Exception
                    MsgBox("Errore! Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                End Try
            ' Same layouts and offsets as the previous case, but line breaks are not removed
            ' first. Any CR or LF in the reply is therefore counted in the five-character skip and
            ' in the column offsets.
            Case "South NTS 320/660"
                Try
                    ReDim StrEstr(4)
                    If Not Buffer.StartsWith("R") And Not Buffer.StartsWith("?") And Not Buffer.StartsWith("<") Then Buffer = Buffer.Substring(5)
                    If Buffer.StartsWith("R") Then
                        StrEstr(1) = Buffer.Substring(1, 9)
                        StrEstr(2) = Buffer.Substring(11, 7)
                        StrEstr(3) = Buffer.Substring(18, 8)
                        StrEstr(4) = Buffer.Substring(27, 9)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000 'gon
                        Dim h As Single
                        h = Val(StrEstr(4))
                        h /= 1000
                        Distanza = Sqrt(Distanza * Distanza + h * h)
                    ElseIf Buffer.StartsWith("?") Then
                        StrEstr(1) = Buffer.Substring(1, 9)
                        StrEstr(2) = Buffer.Substring(11, 7)
                        StrEstr(3) = Buffer.Substring(18, 8)
                        StrEstr(4) = Buffer.Substring(27, 9)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000 'gon
                    ElseIf Buffer.StartsWith("<") Then
                        StrEstr(1) = Buffer.Substring(1, 7)
                        StrEstr(2) = Buffer.Substring(8, 8)
                        AngoloVert = Val(StrEstr(1))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(2))
                        AngoloOriz /= 10000 'gon
                    Else
                        MsgBox("Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                    End If
                Catch ex As Exception
                    MsgBox("Errore! Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                End Try
            ' Only CR LF pairs are stripped here. The "R" layout has one more separator character,
            ' so the vertical angle, the horizontal angle and the fourth field start at 12, 19 and
            ' 28.
            Case "South NTS 350 ver. 2"
                Try
                    ReDim StrEstr(4)
                    Buffer = Buffer.Replace(vbCrLf, "")
                    If Not Buffer.StartsWith("R") And Not Buffer.StartsWith("?") And Not Buffer.StartsWith("<") Then Buffer = Buffer.Substring(5)
                    If Buffer.StartsWith("R") Then
                        StrEstr(1) = Buffer.Substring(1, 9)
                        StrEstr(2) = Buffer.Substring(12, 7)
                        StrEstr(3) = Buffer.Substring(19, 8)
                        StrEstr(4) = Buffer.Substring(28, 8)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000 'gon
                        Dim h As Single
                        h = Val(StrEstr(4))
                        h /= 1000
                        Distanza = Sqrt(Distanza * Distanza + h * h)
                    ElseIf Buffer.StartsWith("?") Then
                        StrEstr(1) = Buffer.Substring(2, 8)
                        StrEstr(2) = Buffer.Substring(11, 7)
                        StrEstr(3) = Buffer.Substring(19, 7)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000 'gon
                    ElseIf Buffer.StartsWith("<") Then
                        StrEstr(1) = Buffer.Substring(1, 7)
                        StrEstr(2) = Buffer.Substring(8, 8)
                        AngoloVert = Val(StrEstr(1))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(2))
                        AngoloOriz /= 10000 'gon
                    Else
                        MsgBox("Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                    End If
                Catch ex As Exception
                    MsgBox("Errore! Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                End Try
            ' Same as the previous case, except that "?" replies are cut with the "R" offsets and
            ' the fourth field is still ignored.
            Case "South NTS 350 ver. 1"
                Try
                    ReDim StrEstr(4)
                    Buffer = Buffer.Replace(vbCrLf, "")
                    If Not Buffer.StartsWith("R") And Not Buffer.StartsWith("?") And Not Buffer.StartsWith("<") Then Buffer = Buffer.Substring(5)
                    If Buffer.StartsWith("R") Then
                        StrEstr(1) = Buffer.Substring(1, 9)
                        StrEstr(2) = Buffer.Substring(12, 7)
                        StrEstr(3) = Buffer.Substring(19, 8)
                        StrEstr(4) = Buffer.Substring(28, 8)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000 'gon
                        Dim h As Single
                        h = Val(StrEstr(4))
                        h /= 1000
                        Distanza = Sqrt(Distanza * Distanza + h * h)
                    ElseIf Buffer.StartsWith("?") Then
                        StrEstr(1) = Buffer.Substring(1, 9)
                        StrEstr(2) = Buffer.Substring(12, 7)
                        StrEstr(3) = Buffer.Substring(19, 8)
                        StrEstr(4) = Buffer.Substring(28, 8)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000 'gon
                    ElseIf Buffer.StartsWith("<") Then
                        StrEstr(1) = Buffer.Substring(1, 7)
                        StrEstr(2) = Buffer.Substring(8, 8)
                        AngoloVert = Val(StrEstr(1))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(2))
                        AngoloOriz /= 10000 'gon
                    Else
                        MsgBox("Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                    End If
                Catch ex As Exception
                    MsgBox("Errore! Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                End Try
            ' Four layouts are selected by the first character: "*" and "(" use a finer scale,
            ' while "R" and "?" use the coarser one.
            Case "South NTS 350 DEG"
                Try
                    ReDim StrEstr(4)
                    Buffer = Buffer.Replace(vbCrLf, "")

                    ' Only a leading Chr(6) triggers the five-character skip. Unlike the other
                    ' prefix-driven cases, an unmarked reply is not shortened, so it goes straight
                    ' to the Else message.
                    If Buffer.StartsWith(Chr(6)) Then Buffer = Buffer.Substring(5)
                    If Buffer.StartsWith("*") Then
                        ' The "*" layout has finer resolution: a 10-character distance scaled by
                        ' 1/10000 and angles scaled by 1/100000. For example, "0012345678" gives
                        ' 1234.5678 before the fourth field is combined with it.
                        StrEstr(1) = Buffer.Substring(2, 10)
                        StrEstr(2) = Buffer.Substring(13, 8)
                        StrEstr(3) = Buffer.Substring(21, 9)
                        StrEstr(4) = Buffer.Substring(31, 10)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 10000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 100000
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 100000
                        Dim h As Single
                        h = Val(StrEstr(4))
                        h /= 10000
                        ' As in the other layouts that have a fourth field, the final Distanza is
                        ' the hypotenuse of the two values.
                        Distanza = Sqrt(Distanza * Distanza + h * h)
                    ElseIf Buffer.StartsWith("R") Then
                        StrEstr(1) = Buffer.Substring(2, 8)
                        StrEstr(2) = Buffer.Substring(11, 7)
                        StrEstr(3) = Buffer.Substring(19, 7)
                        StrEstr(4) = Buffer.Substring(28, 8)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000 'gon
                        Dim h As Single
                        h = Val(StrEstr(4))
                        h /= 1000
                        Distanza = Sqrt(Distanza * Distanza + h * h)
                    ElseIf Buffer.StartsWith("(") Then
                        StrEstr(1) = Buffer.Substring(2, 10)
                        StrEstr(2) = Buffer.Substring(13, 8)
                        StrEstr(3) = Buffer.Substring(21, 9)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 10000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 100000
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 100000
                    ElseIf Buffer.StartsWith("?") Then
                        StrEstr(1) = Buffer.Substring(2, 8)
                        StrEstr(2) = Buffer.Substring(11, 7)
                        StrEstr(3) = Buffer.Substring(19, 7)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        ' In this case only the "?" layout passes its angle text, unscaled, to
                        ' DEG_to_gon_South. The other layouts scale the numbers directly.
                        AngoloVert = DEG_to_gon_South(StrEstr(2))
                        AngoloOriz = DEG_to_gon_South(StrEstr(3))
                    Else
                        MsgBox("Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                    End If
                Catch ex As Exception
                    MsgBox("Errore! Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                End Try
            ' This case only shows the received line and assigns nothing, so all three outputs
            ' return unchanged and END is still logged.
            Case "Leica TPS 3xx/4xx/7xx/1xxx"
                MsgBox("Riga ricevuta =" + vbCrLf + Buffer, MsgBoxStyle.Information, "Info temporanee")
            Case "Leica TPS TCxxx"
                MsgBox("Riga ricevuta =" + vbCrLf + Buffer, MsgBoxStyle.Information, "Info temporanee")
            ' Line breaks are removed before splitting on spaces so that they do not end up inside
            ' the last token.
            Case "Leica TCR"
                Buffer = Buffer.Replace(vbCrLf, "")
                Buffer = Buffer.Replace(vbCr, "")
                Buffer = Buffer.Replace(vbLf, "")
                Try
                    ' The Try covers the label cuts: a token shorter than its cut throws, and the
                    ' exception is reported below.
                    Dim l As Int16 = estrai(" ", Buffer.Trim)
                    If l >= 3 Then
                        ' When the reply starts with "*", the first token has one more leading
                        ' character, so its label cut is 8 instead of 7. The other two tokens are
                        ' cut at 7 in both layouts.
                        If Buffer.StartsWith("*") Then
                            StrEstr(0) = StrEstr(0).Substring(8)
                            StrEstr(1) = StrEstr(1).Substring(7)
                            StrEstr(2) = StrEstr(2).Substring(7)
                            ' Token order is horizontal angle, vertical angle, distance. The
                            ' distance is in thousandths and the angles in hundred-thousandths;
                            ' for example, "12345678" gives 123.45678.
                            Distanza = Val(StrEstr(2))
                            Distanza /= 1000 'm
                            AngoloVert = Val(StrEstr(1))
                            AngoloVert /= 100000 'gon
                            AngoloOriz = Val(StrEstr(0))
                            AngoloOriz /= 100000 'gon
                        Else
                            StrEstr(0) = StrEstr(0).Substring(7)
                            StrEstr(1) = StrEstr(1).Substring(7)
                            StrEstr(2) = StrEstr(2).Substring(7)
                            Distanza = Val(StrEstr(2))
                            Distanza /= 1000 'm
                            AngoloVert = Val(StrEstr(1))
                            AngoloVert /= 100000 'gon
                            AngoloOriz = Val(StrEstr(0))
                            AngoloOriz /= 100000 'gon
                        End If
                    End If
                Catch ex As Exception
                    ' This branch reports through MessageBox.Show, with the same text, title and
                    ' exclamation icon that MsgBox shows elsewhere.
                    MessageBox.Show("Errore! Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            ' Only shows the received line; no output is assigned.
            Case "Nikon DTM xxx"
                MsgBox("Riga ricevuta =" + vbCrLf + Buffer, MsgBoxStyle.Information, "Info temporanee")
            Case "Nikon DTM axx"
                If tipo = 1 Or tipo = 2 Then
                    ' The exact sequence Chr(1), "TC", Chr(2) is treated as the instrument's error
                    ' reply. Returning early skips both the decoding and the END log.
                    If Buffer = Chr(&H1) + "TC" + Chr(&H2) Then
                        MsgBox("Errore strumentale. Ripetere la lettura", MsgBoxStyle.Exclamation, "Attenzione")
                        Exit Sub
                    End If
                    ' At least five space-separated tokens are required. Each token is then
                    ' searched for labels anywhere in its text, in upper or lower case.
                    Dim l As Int16 = estrai(" ", Buffer.Trim)
                    If l >= 5 Then
                        For j = 0 To l - 1
                            ' The three label tests are separate Ifs rather than an ElseIf chain,
                            ' so they are all applied to every token. After a label is removed,
                            ' the remaining text goes to Val.
                            If StrEstr(j).IndexOf("SD:") >= 0 Or StrEstr(j).IndexOf("sd:") >= 0 Then
                                StrEstr(j) = StrEstr(j).Replace("SD:", "").Replace("sd:", "").Trim
                                Distanza = Val(StrEstr(j))
                                ' The distance is in ten-thousandths and the angles in
                                ' hundred-thousandths. For example, "SD:123456" gives 12.3456.
                                Distanza /= 10000 'm
                            End If
                            If StrEstr(j).IndexOf("HA:") >= 0 Or StrEstr(j).IndexOf("ha:") >= 0 Then
                                StrEstr(j) = StrEstr(j).Replace("HA:", "").Replace("ha:", "").Trim
                                AngoloOriz = Val(StrEstr(j))
                                AngoloOriz /= 100000 'gon
                            End If
                            If StrEstr(j).IndexOf("VA:") >= 0 Or StrEstr(j).IndexOf("va:") >= 0 Then
                                StrEstr(j) = StrEstr(j).Replace("VA:", "").Replace("va:", "").Trim
                                AngoloVert = Val(StrEstr(j))
                                AngoloVert /= 100000 'gon
                            End If

                        Next j
                    End If
                    ' For requested readings the distance found in the loop is thrown away after
                    ' the loop.
                    If tipo = 2 Then
                        Distanza = 0
                    End If
                End If
            ' Only shows the received line; no output is assigned.
            Case "Nikon serie NPL"
                MsgBox("Riga ricevuta =" + vbCrLf + Buffer, MsgBoxStyle.Information, "Info temporanee")
            Case "Nikon D50/C100"
                MsgBox("Riga ricevuta =" + vbCrLf + Buffer, MsgBoxStyle.Information, "Info temporanee")
            ' Label codes are deleted from the whole reply before splitting, leaving bare numbers
            ' separated by spaces: token 0 is the horizontal angle, token 1 the vertical angle and
            ' token 2 the distance.
            Case "Pentax R100/300"
                If tipo = 1 Then
                    Dim stringa As String
                    stringa = Buffer.Replace("HHG", "")
                    stringa = stringa.Replace("HHC", "")
                    stringa = stringa.Replace("VVG", "")
                    stringa = stringa.Replace("VVC", "")
                    ' SLM and SAM are deleted only for automatic readings. The branch for other
                    ' tipo values keeps them and sets no distance from the reply.
                    stringa = stringa.Replace("SLM", "")
                    stringa = stringa.Replace("SAM", "")
                    stringa = stringa.Replace("HAG", "")
                    stringa = stringa.Replace(vbCrLf, "")
                    stringa = stringa.Trim
                    ' Deleting the codes can leave more than one space between numbers, and the
                    ' token positions below assume estrai yields the three numbers at indices 0, 1
                    ' and 2.
                    Dim l As Int16 = estrai(" ", stringa)
                    If l >= 3 Then
                        ' Each angle token goes through SistemaStringaPentax before Val reads it.
                        ' The distance token is read as it is, with no scaling.
                        SistemaStringaPentax(StrEstr(0))
                        AngoloOriz = Val(StrEstr(0))
                        SistemaStringaPentax(StrEstr(1))
                        AngoloVert = Val(StrEstr(1))

                        Distanza = Val(StrEstr(2))
                    End If

                Else
                    ' Any tipo other than 1 takes this branch. It needs three tokens but reads
                    ' only two, and then sets Distanza to 0.
                    Dim stringa As String
                    stringa = Buffer.Replace("HHG", "")
                    stringa = stringa.Replace("HHC", "")
                    stringa = stringa.Replace("VVG", "")
                    stringa = stringa.Replace("VVC", "")
                    stringa = stringa.Replace("HAG", "")
                    stringa = stringa.Replace(vbCrLf, "")
                    stringa = stringa.Trim
                    Dim l As Int16 = estrai(" ", stringa)
                    If l >= 3 Then
                        SistemaStringaPentax(StrEstr(0))
                        AngoloOriz = Val(StrEstr(0))
                        SistemaStringaPentax(StrEstr(1))
                        AngoloVert = Val(StrEstr(1))
                        Distanza = 0
                    End If

                End If
            ' Same as the previous case, except that the branch for other tipo values needs only
            ' two tokens.
            Case "Pentax PTS/PCS"
                If tipo = 1 Then
                    Dim stringa As String
                    stringa = Buffer.Replace("HHG", "")
                    stringa = stringa.Replace("HHC", "")
                    stringa = stringa.Replace("VVG", "")
                    stringa = stringa.Replace("VVC", "")
                    stringa = stringa.Replace("SLM", "")
                    stringa = stringa.Replace("SAM", "")
                    stringa = stringa.Replace("HAG", "")
                    stringa = stringa.Replace(vbCrLf, "")
                    stringa = stringa.Trim
                    Dim l As Int16 = estrai(" ", stringa)
                    If l >= 3 Then
                        SistemaStringaPentax(StrEstr(0))
                        AngoloOriz = Val(StrEstr(0))
                        SistemaStringaPentax(StrEstr(1))
                        AngoloVert = Val(StrEstr(1))
                        Distanza = Val(StrEstr(2))
                    End If
                Else
                    Dim stringa As String
                    stringa = Buffer.Replace("HHG", "")
                    stringa = stringa.Replace("HHC", "")
                    stringa = stringa.Replace("VVG", "")
                    stringa = stringa.Replace("VVC", "")
                    stringa = stringa.Replace("HAG", "")
                    stringa = stringa.Replace(vbCrLf, "")
                    stringa = stringa.Trim
                    Dim l As Int16 = estrai(" ", stringa)
                    ' Two tokens are enough here because only the two angles are read.
                    If l >= 2 Then
                        SistemaStringaPentax(StrEstr(0))
                        AngoloOriz = Val(StrEstr(0))
                        SistemaStringaPentax(StrEstr(1))
                        AngoloVert = Val(StrEstr(1))
                        Distanza = 0
                    End If
                End If
            ' Angles are made readable for Val by deleting the last dot of each token instead of
            ' calling SistemaStringaPentax. For example, "123.45.20" becomes "123.4520" and Val
            ' gives 123.452.
            Case "Pentax PTS/PCS - 2"
                If tipo = 1 Then
                    Dim stringa As String
                    stringa = Buffer.Replace("HHG", "")
                    stringa = stringa.Replace("HHC", "")
                    stringa = stringa.Replace("VVG", "")
                    stringa = stringa.Replace("VVC", "")
                    stringa = stringa.Replace("SLM", "")
                    stringa = stringa.Replace("SAM", "")
                    stringa = stringa.Replace("HAG", "")
                    stringa = stringa.Replace(vbCrLf, "")
                    stringa = stringa.Trim
                    Dim l As Int16 = estrai(" ", stringa)
                    If l >= 3 Then
                        ' Each angle token must contain a dot. With none, LastIndexOf returns -1
                        ' and Remove throws, and this case has no Try around it.
                        StrEstr(0) = StrEstr(0).Remove(StrEstr(0).LastIndexOf("."), 1)
                        AngoloOriz = Val(StrEstr(0))
                        StrEstr(1) = StrEstr(1).Remove(StrEstr(1).LastIndexOf("."), 1)
                        AngoloVert = Val(StrEstr(1))
                        Distanza = Val(StrEstr(2))
                    End If

                Else
                    Dim stringa As String
                    stringa = Buffer.Replace("HHG", "")
                    stringa = stringa.Replace("HHC", "")
                    stringa = stringa.Replace("VVG", "")
                    stringa = stringa.Replace("VVC", "")
                    stringa = stringa.Replace("HAG", "")
                    stringa = stringa.Replace(vbCrLf, "")
                    stringa = stringa.Trim
                    Dim l As Int16 = estrai(" ", stringa)
                    ' The requested branch needs two tokens and applies the same dot removal
                    ' before setting Distanza to 0.
                    If l >= 2 Then
                        StrEstr(0) = StrEstr(0).Remove(StrEstr(0).LastIndexOf("."), 1)
                        AngoloOriz = Val(StrEstr(0))
                        StrEstr(1) = StrEstr(1).Remove(StrEstr(1).LastIndexOf("."), 1)
                        AngoloVert = Val(StrEstr(1))
                        Distanza = 0
                    End If

                End If
            Case "Topcon GTS" 'Vecchia versione non utilizzata
                Try
                    ReDim StrEstr(4)
                    ' Same header skip, layouts and offsets as the earlier prefix-driven cases
                    ' that do not strip line breaks.
                    If Not Buffer.StartsWith("R") And Not Buffer.StartsWith("?") And Not Buffer.StartsWith("<") Then Buffer = Buffer.Substring(5)
                    If Buffer.StartsWith("R") Then
                        StrEstr(1) = Buffer.Substring(1, 9)
                        StrEstr(2) = Buffer.Substring(11, 7)
                        StrEstr(3) = Buffer.Substring(18, 8)
                        StrEstr(4) = Buffer.Substring(27, 9)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000 'gon
                        Dim h As Single
                        h = Val(StrEstr(4))
                        h /= 1000
                        Distanza = Sqrt(Distanza * Distanza + h * h)
                    ElseIf Buffer.StartsWith("?") Then
                        StrEstr(1) = Buffer.Substring(1, 9)
                        StrEstr(2) = Buffer.Substring(11, 7)
                        StrEstr(3) = Buffer.Substring(18, 8)
                        StrEstr(4) = Buffer.Substring(27, 9)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000 'gon
                    ElseIf Buffer.StartsWith("<") Then
                        StrEstr(1) = Buffer.Substring(1, 7)
                        StrEstr(2) = Buffer.Substring(8, 8)
                        AngoloVert = Val(StrEstr(1))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(2))
                        AngoloOriz /= 10000 'gon
                    Else
                        MsgBox("Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                    End If
                Catch ex As Exception
                    MsgBox("Errore! Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                End Try
            Case "Topcon GTS xxx" 'Vecchia versione non utilizzata
                Try
                    ReDim StrEstr(4)
                    ' Identical decoding to the case just above.
                    If Not Buffer.StartsWith("R") And Not Buffer.StartsWith("?") And Not Buffer.StartsWith("<") Then Buffer = Buffer.Substring(5)
                    If Buffer.StartsWith("R") Then
                        StrEstr(1) = Buffer.Substring(1, 9)
                        StrEstr(2) = Buffer.Substring(11, 7)
                        StrEstr(3) = Buffer.Substring(18, 8)
                        StrEstr(4) = Buffer.Substring(27, 9)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000 'gon
                        Dim h As Single
                        h = Val(StrEstr(4))
                        h /= 1000
                        Distanza = Sqrt(Distanza * Distanza + h * h)
                    ElseIf Buffer.StartsWith("?") Then
                        StrEstr(1) = Buffer.Substring(1, 9)
                        StrEstr(2) = Buffer.Substring(11, 7)
                        StrEstr(3) = Buffer.Substring(18, 8)
                        StrEstr(4) = Buffer.Substring(27, 9)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000 'gon
                    ElseIf Buffer.StartsWith("<") Then
                        StrEstr(1) = Buffer.Substring(1, 7)
                        StrEstr(2) = Buffer.Substring(8, 8)
                        AngoloVert = Val(StrEstr(1))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(2))
                        AngoloOriz /= 10000 'gon
                    Else
                        MsgBox("Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                    End If
                Catch ex As Exception
                    MsgBox("Errore! Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                End Try
            ' Same four layouts and offsets as the DEG case above, but the "?" layout scales its
            ' angles by 1/10000 instead of converting them with DEG_to_gon_South.
            Case "Topcon GPT xxx"
                Try
                    ReDim StrEstr(4)
                    Buffer = Buffer.Replace(vbCrLf, "")
                    ' Only a leading Chr(6) triggers the five-character skip; an unmarked reply is
                    ' decoded as received or reported in the Else branch.
                    If Buffer.StartsWith(Chr(6)) Then Buffer = Buffer.Substring(5)
                    If Buffer.StartsWith("*") Then
                        StrEstr(1) = Buffer.Substring(2, 10)
                        StrEstr(2) = Buffer.Substring(13, 8)
                        StrEstr(3) = Buffer.Substring(21, 9)
                        StrEstr(4) = Buffer.Substring(31, 10)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 10000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 100000
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 100000
                        Dim h As Single
                        h = Val(StrEstr(4))
                        h /= 10000
                        Distanza = Sqrt(Distanza * Distanza + h * h)
                    ElseIf Buffer.StartsWith("R") Then
                        StrEstr(1) = Buffer.Substring(2, 8)
                        StrEstr(2) = Buffer.Substring(11, 7)
                        StrEstr(3) = Buffer.Substring(19, 7)
                        StrEstr(4) = Buffer.Substring(28, 8)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000 'gon
                        Dim h As Single
                        h = Val(StrEstr(4))
                        h /= 1000
                        Distanza = Sqrt(Distanza * Distanza + h * h)
                    ElseIf Buffer.StartsWith("(") Then
                        StrEstr(1) = Buffer.Substring(2, 10)
                        StrEstr(2) = Buffer.Substring(13, 8)
                        StrEstr(3) = Buffer.Substring(21, 9)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 10000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 100000
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 100000
                    ElseIf Buffer.StartsWith("?") Then
                        StrEstr(1) = Buffer.Substring(2, 8)
                        StrEstr(2) = Buffer.Substring(11, 7)
                        StrEstr(3) = Buffer.Substring(19, 7)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert /= 10000 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000 'gon
                    Else
                        MsgBox("Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                    End If
                Catch ex As Exception
                    MsgBox("Errore! Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                End Try
            ' Leading characters before the layout marker are cut away by searching for each
            ' marker in turn, and then the same four layouts as the cases above are decoded.
            Case "Hi-Targhet ZTS"
                Try
                    ReDim StrEstr(4)
                    Buffer = Buffer.Replace(vbCrLf, "")
                    ' The searches run in the order "*", "R", "(", "?", each on the text already
                    ' shortened by the one before. The test j > 0 leaves a reply that already
                    ' starts with the searched marker untouched.
                    j = Buffer.IndexOf("*")
                    If j > 0 Then Buffer = Buffer.Substring(j)
                    j = Buffer.IndexOf("R")
                    If j > 0 Then Buffer = Buffer.Substring(j)
                    j = Buffer.IndexOf("(")
                    If j > 0 Then Buffer = Buffer.Substring(j)
                    j = Buffer.IndexOf("?")
                    If j > 0 Then Buffer = Buffer.Substring(j)
                    If Buffer.StartsWith("*") Then
                        StrEstr(1) = Buffer.Substring(2, 10)
                        StrEstr(2) = Buffer.Substring(13, 8)
                        StrEstr(3) = Buffer.Substring(21, 9)
                        StrEstr(4) = Buffer.Substring(31, 10)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 10000 'm
                        AngoloVert = Val(StrEstr(2))
                        ' Angles in this case are passed to DegToGrad after reading. The "*" and
                        ' "(" layouts pass the raw Val result without dividing it first.
                        AngoloVert = DegToGrad(AngoloVert) 'gon
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz = DegToGrad(AngoloOriz) 'gon
                        Dim h As Single
                        h = Val(StrEstr(4))
                        h /= 10000
                        ' The final Distanza combines the distance and the fourth value as a
                        ' hypotenuse, with both in ten-thousandths.
                        Distanza = Sqrt(Distanza * Distanza + h * h)
                    ElseIf Buffer.StartsWith("R") Then
                        StrEstr(1) = Buffer.Substring(2, 8)
                        StrEstr(2) = Buffer.Substring(11, 7)
                        StrEstr(3) = Buffer.Substring(19, 7)
                        StrEstr(4) = Buffer.Substring(28, 8)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert = DegToGrad(AngoloVert)
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz = DegToGrad(AngoloOriz)
                        Dim h As Single
                        h = Val(StrEstr(4))
                        h /= 1000
                        Distanza = Sqrt(Distanza * Distanza + h * h)
                    ElseIf Buffer.StartsWith("(") Then
                        StrEstr(1) = Buffer.Substring(2, 10)
                        StrEstr(2) = Buffer.Substring(13, 8)
                        StrEstr(3) = Buffer.Substring(21, 9)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 10000 'm
                        AngoloVert = Val(StrEstr(2))
                        AngoloVert = DegToGrad(AngoloVert)
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz = DegToGrad(AngoloOriz)
                    ElseIf Buffer.StartsWith("?") Then
                        StrEstr(1) = Buffer.Substring(2, 8)
                        StrEstr(2) = Buffer.Substring(11, 7)
                        StrEstr(3) = Buffer.Substring(19, 7)
                        Distanza = Val(StrEstr(1))
                        Distanza /= 1000 'm
                        AngoloVert = Val(StrEstr(2))
                        ' Only in the "?" layout is each angle divided by 10000 before DegToGrad.
                        AngoloVert /= 10000
                        AngoloVert = DegToGrad(AngoloVert)
                        AngoloOriz = Val(StrEstr(3))
                        AngoloOriz /= 10000
                        AngoloOriz = DegToGrad(AngoloOriz)
                    Else
                        MsgBox("Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati", MsgBoxStyle.Exclamation, "Attenzione")
                    End If
                Catch ex As Exception
                    ' This message also appends the exception text, to help identify which cut
                    ' failed.
                    MsgBox("Errore! Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica o aumentare il tempo di attesa dati" + ex.Message, MsgBoxStyle.Exclamation, "Attenzione")
                End Try
            ' Two list entries share this decoding. The reply is split on "|" and needs at least
            ' six fields: the distance is field 3, the horizontal angle field 4 and the vertical
            ' angle field 5.
            Case "Trimble serie 3000", "Trimble Sx"
                Dim l As Int16 = estrai("|", Buffer.Trim)
                If l >= 6 Then
                    ' Label and unit text is stripped so that Val sees the number first; for
                    ' example, "SD 12.345 m" becomes "12.345". The values are used unscaled.
                    StrEstr(3) = StrEstr(3).Replace("SD", "").Replace("m", "").Trim
                    StrEstr(4) = StrEstr(4).Replace("Hz", "").Replace("gon", "").Replace("grd", "").Trim
                    StrEstr(5) = StrEstr(5).Replace("V1", "").Replace("gon", "").Replace("grd", "").Trim
                    AngoloOriz = Val(StrEstr(4))
                    AngoloVert = Val(StrEstr(5))
                    Distanza = Val(StrEstr(3))
                Else
                    ' Unlike most of the split-based branches, a short reply is reported here
                    ' rather than skipped without a message.
                    MsgBox("Errore! Stringa di misura non riconosciuta!" + vbCrLf + Buffer + vbCrLf + "Comunicare la stringa all'assistenza tecnica", MsgBoxStyle.Exclamation, "Attenzione")
                End If
            Case "Trimble serie 5000" '****************************************************** Trasforma stringa per ricerca VA= e HA=
                ' Same label-based decoding as the first cases, except that no carriage return is
                ' appended after Trim, so the last line is taken as it ends in the reply.
                If tipo = 1 Then
                    Dim l As Int16 = estrai(vbCr, Buffer.Trim)
                    If l >= 5 Then
                        For j = 0 To l - 1
                            StrEstr(j) = StrEstr(j).Replace(vbLf, "")
                            StrEstr(j) = StrEstr(j).Replace(vbCr, "")
                            StrEstr(j) = StrEstr(j).Trim
                            If StrEstr(j).StartsWith("HA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                AngoloOriz = Val(StrEstr(j))
                            ElseIf StrEstr(j).StartsWith("VA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                AngoloVert = Val(StrEstr(j))
                            ElseIf StrEstr(j).StartsWith("DI=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                Distanza = Val(StrEstr(j))
                            End If
                        Next j
                    End If
                End If
                If tipo = 2 Then
                    ' Requested readings read only HA= and VA=, and then zero the distance.
                    Dim l As Int16 = estrai(vbCr, Buffer.Trim)
                    If l >= 5 Then
                        For j = 0 To l - 1
                            StrEstr(j) = StrEstr(j).Replace(vbLf, "")
                            StrEstr(j) = StrEstr(j).Replace(vbCr, "")
                            StrEstr(j) = StrEstr(j).Trim

                            If StrEstr(j).StartsWith("HA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                AngoloOriz = Val(StrEstr(j))
                            ElseIf StrEstr(j).StartsWith("VA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                AngoloVert = Val(StrEstr(j))
                            End If
                        Next j
                    End If
                    Distanza = 0

                End If '********************************************************* Fine
            ' Same decoding as the previous case, under another list entry.
            Case "Trimble serie 5000 (2)" '****************************************************** Trasforma stringa per ricerca VA= e HA=
                If tipo = 1 Then
                    Dim l As Int16 = estrai(vbCr, Buffer.Trim)
                    If l >= 5 Then
                        For j = 0 To l - 1
                            StrEstr(j) = StrEstr(j).Replace(vbLf, "")
                            StrEstr(j) = StrEstr(j).Replace(vbCr, "")
                            StrEstr(j) = StrEstr(j).Trim
                            If StrEstr(j).StartsWith("HA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                AngoloOriz = Val(StrEstr(j))
                            ElseIf StrEstr(j).StartsWith("VA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                AngoloVert = Val(StrEstr(j))
                            ElseIf StrEstr(j).StartsWith("DI=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                Distanza = Val(StrEstr(j))
                            End If
                        Next j
                    End If
                End If
                If tipo = 2 Then
                    Dim l As Int16 = estrai(vbCr, Buffer.Trim)
                    If l >= 5 Then
                        For j = 0 To l - 1
                            StrEstr(j) = StrEstr(j).Replace(vbLf, "")
                            StrEstr(j) = StrEstr(j).Replace(vbCr, "")
                            StrEstr(j) = StrEstr(j).Trim
                            If StrEstr(j).StartsWith("HA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                AngoloOriz = Val(StrEstr(j))
                            ElseIf StrEstr(j).StartsWith("VA=") Then
                                StrEstr(j) = StrEstr(j).Substring(3)
                                AngoloVert = Val(StrEstr(j))
                            End If
                        Next j
                    End If
                    Distanza = 0

                End If '********************************************************* Fine
            ' Only shows the received line; no output is assigned.
            Case "Zeiss Elta R45/55"
                MsgBox("Riga ricevuta =" + vbCrLf + Buffer, MsgBoxStyle.Information, "Info temporanee")
            Case "Zeiss Elta R4/5/6"
                MsgBox("Riga ricevuta =" + vbCrLf + Buffer, MsgBoxStyle.Information, "Info temporanee")
            Case "Zeiss Elta 3"
                MsgBox("Riga ricevuta =" + vbCrLf + Buffer, MsgBoxStyle.Information, "Info temporanee")
            ' A selection whose text matches no Case asks the user to pick an instrument. It
            ' returns before the END log and leaves the outputs unchanged.
            Case Else
                MsgBox("Selezionare uno strumento dalla lista", MsgBoxStyle.Exclamation, "Attenzione")
                Exit Sub
        End Select

        ' ************* Se arrivo qua è andato tutto bene
        TxtDebug.Text = TxtDebug.Text + Now.Second.ToString() + ") END"

    End Sub

#End Region

End Class
