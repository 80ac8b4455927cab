' Reads a GSI-style total station file line by line and rebuilds the shared Libretto field book
' from it. Each line is split into space-separated words. The first two characters of each word
' pick a field, and the digits after a fixed prefix are scaled by a divisor. Lines starting with
' 41 set the current description and station, and lines starting with 11 add a measured point to
' that station. When OpAgg1 is checked, points that carry coordinates are also copied into
' Libretto.LibXYZ. The function returns True if at least one station or coordinate entry was
' produced, and False on an exception or an empty result.
#Region "Imports"

Imports System.IO
Imports NorbeRix.Elaborations
Imports System.Data.SQLite
Imports NorbeRix
Imports MediaDevices
Imports Language.Lingue.ModGlobalTranslate

Imports Newtonsoft

#End Region

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    Private Function Importa_Obsato_gsi(ByVal FileStrum As String, ByVal Titolo As String) As Boolean

        ' Parsing state shared across lines: NumST is the LibStaz index of the current station,
        ' with 0 meaning none yet. NumTS is the index of that station's last point, and NumXYZ
        ' counts the LibXYZ entries. strPunto holds the last code-41 value and is carried forward
        ' as the description of later stations and points.
        Dim nStaz As Integer
        Dim nomeStazCorr As String
        Dim Punt As PuntoTopo
        ' Set once the no-station warning has been shown, so the warning appears at most once per
        ' file.
        Dim PrimaStaz As Boolean = False
        Dim NumST As Short = 0
        Dim NumTS As Short = 0
        Dim NumSC As Short = 0
        Dim NumIN As Short = 0
        Dim NumXYZ As Short = 0
        Dim i As Short
        Dim n As Integer
        Dim Testo As String
        Dim StringaT As String
        Dim Var As Double
        Dim strPunto As String
        Dim divAngoli As Single
        Dim TitoloOp As String

        ' Every array restarts with only element 0, and entries are written from index 1 upward.
        ' This function only clears LibGPS, LibAllin, LibLatLong, LibLivell and Inquadramenti; it
        ' never adds to them.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Punt.nome = ""
        Punt.Descriz = ""
        strPunto = ""

        TitoloOp = Titolo

        ' The reader is created before the Try, so an error opening the file reaches the caller
        ' instead of the Catch below.
        Dim sr As New StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Dim iDivTPT As Integer
        ' OpAgg2 only changes the angle divisor; lengths are always divided by 1000. For example,
        ' the angle digits 12345678 give 123.45678 by default and 1234.5678 with OpAgg2 checked.
        If OpAgg2.Checked = False Then
            iDivTPT = 1000 'i dati sono forniti in metri e frazioni di 1 metro (diviso 100 x avere cm, divido 1000 per avere il decimale)
            divAngoli = 100000 'i dati sono forniti in gradazogesimali e frazioni superiori ai centesimi, in particolare al decimilionesimo (diviso 100 per avere cmndeguegesima, divido 100000 per avere il decimale)
        Else
            iDivTPT = 1000 'i dati sono forniti in metri e frazioni di 1 metro (diviso 1000 per avere il decimale)
            divAngoli = 10000 'i dati sono forniti in gradazogesimali (divido 10000 per avere il decimale)
        End If
        Try
            Do Until sr.EndOfStream
                Testo = sr.ReadLine
                ' Every asterisk in the line is removed, not only a leading one. Lines shorter
                ' than two characters, or starting with anything other than 41 or 11, are ignored.
                Testo = Testo.Replace("*", "").Trim

                If Testo.Length >= 2 Then
                    Select Case Testo.Substring(0, 2)
                        Case "41" 'le linee con coordinate iniziano con *41, contenendo il nome della stazione (numerico)
                            ' estrai's return value is used as the word count, and the words are
                            ' read from StrEstr. Mid(..., 8) drops the first seven characters of a
                            ' word, so only the value digits remain.
                            For i = 0 To estrai(" ", Testo, 0) - 1
                                If Len(StrEstr(i)) > 2 Then
                                    Select Case Strings.Left(StrEstr(i), 2)
                                        Case "41"
                                            nomeStazCorr = UCase(Mid(StrEstr(i), 8))
                                            ' Zeros become spaces so LTrim drops only the leading
                                            ' ones. As for code 42, the inner ones are then restored,
                                            ' so "00CODE10" leaves "CODE10" in strPunto.
                                            nomeStazCorr = Replace(nomeStazCorr, "0", " ")
                                            nomeStazCorr = LTrim(nomeStazCorr)
                                            nomeStazCorr = Replace(nomeStazCorr, " ", "0")

                                            strPunto = nomeStazCorr
                                            ' When the value is RE, the rest of the line is
                                            ' skipped, but strPunto has already been set to RE.
                                            If nomeStazCorr = "RE" Then
                                                '"RE" e' la riga di riepilogo
                                                Exit For
                                            End If
                                        Case "42" 'le linee con nome stazione
                                            nomeStazCorr = Mid(StrEstr(i), 8)
                                            nomeStazCorr = Replace(nomeStazCorr, "0", " ")
                                            nomeStazCorr = LTrim(nomeStazCorr)
                                            ' An empty name or one containing a dot stops the word
                                            ' loop for this line, so a height word after it on the
                                            ' same line is not read.
                                            If nomeStazCorr = "" Or InStr(nomeStazCorr, ".") > 0 Then
                                                Exit For
                                            Else
                                                nomeStazCorr = Replace(nomeStazCorr, " ", "0")
                                                'verifico se la stazione esiste già
                                                For nStaz = 1 To UBound(Libretto.LibStaz)
                                                    If nomeStazCorr = Libretto.LibStaz(nStaz).NomeStaz Then
                                                        NumST = nStaz
                                                        ' A repeated station resumes at its last point
                                                        ' index, so new points are appended after the
                                                        ' existing ones.
                                                        NumTS = UBound(Libretto.LibStaz(NumST).NomePtoRil)
                                                        Exit For
                                                    End If
                                                Next
                                                If nStaz > UBound(Libretto.LibStaz) Then
                                                    NumST = UBound(Libretto.LibStaz) + 1
                                                    NumTS = 0
                                                    ReDim Preserve Libretto.LibStaz(NumST)
                                                    ' Only NomePtoRil is sized here; the other per-point
                                                    ' arrays grow together when the first point arrives.
                                                    ReDim Preserve Libretto.LibStaz(NumST).NomePtoRil(NumTS)
                                                    Libretto.LibStaz(NumST).NomeStaz = nomeStazCorr
                                                    Libretto.LibStaz(NumST).DescrStaz = strPunto
                                                End If

                                            End If
                                        ' The height goes to whatever station NumST points at, so
                                        ' the station word must come before it. For example,
                                        ' 00001550 gives 1.55.
                                        Case "44", "88" 'le linee con Battuta dello strumento
                                            StringaT = Mid(StrEstr(i), 8)
                                            If Trim(StringaT) = "" Then
                                                StringaT = "0.00"
                                            End If
                                            Var = Val(StringaT)
                                            Var = Var / iDivTPT
                                            'ALTEZZA STRUMENTO
                                            Libretto.LibStaz(NumST).HStaz = CSng(Var)
                                    End Select
                                End If
                            Next
                        Case "11" 'misurazione punto!
                            ' The first point line without a station only raises the warning and
                            ' is not parsed. Later such lines are parsed: their polar values are
                            ' dropped by the NumST > 0 checks, but their coordinates can still
                            ' reach LibXYZ.
                            If NumST = 0 And PrimaStaz = False Then
                                MessageBox.Show(TradGlob.Traduci("Impossibile memorizzare un punto senza prima aver definito una stazione. Il file GSI contiene degli errori, verificare il libretto.", striLingua, "TabMsg"), TradGlob.Traduci("Errore sul file", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                PrimaStaz = True
                            Else
                                For i = 0 To estrai(" ", Testo, 0) - 1
                                    If Len(StrEstr(i)) > 2 Then
                                        Select Case Strings.Left(StrEstr(i), 2)
                                            Case "11" 'nome punto
                                                ' The point name is cleaned the same way as station
                                                ' names, so leading zeros are dropped and inner
                                                ' zeros are kept.
                                                nomeStazCorr = Mid(StrEstr(i), 8)
                                                nomeStazCorr = Mid(StrEstr(i), 8)
                                                nomeStazCorr = Replace(nomeStazCorr, "0", " ")
                                                nomeStazCorr = LTrim(nomeStazCorr)
                                                If nomeStazCorr = "" Then
                                                    ' An empty point name abandons the whole line,
                                                    ' including the LibXYZ step below.
                                                    Continue Do
                                                Else
                                                    nomeStazCorr = Replace(nomeStazCorr, " ", "0")
                                                    If NumST > 0 Then
                                                        'memorizzo le coordinate del punto polare
                                                        NumTS = NumTS + 1
                                                        ReDim Preserve Libretto.LibStaz(NumST).NomePtoRil(NumTS)
                                                        ReDim Preserve Libretto.LibStaz(NumST).AzimPtoRil(NumTS)
                                                        ReDim Preserve Libretto.LibStaz(NumST).ZenPtoRil(NumTS)
                                                        ReDim Preserve Libretto.LibStaz(NumST).HPrPtoRil(NumTS)
                                                        ReDim Preserve Libretto.LibStaz(NumST).DistPtoRil(NumTS)
                                                        ReDim Preserve Libretto.LibStaz(NumST).DescrPtoRil(NumTS)
                                                        ReDim Preserve Libretto.LibStaz(NumST).CodePtoRil(NumTS)
                                                        Libretto.LibStaz(NumST).NomePtoRil(NumTS) = Trim(nomeStazCorr)
                                                        Libretto.LibStaz(NumST).DescrPtoRil(NumTS) = strPunto
                                                        Libretto.LibStaz(NumST).CodePtoRil(NumTS) = strPunto.ToUpper
                                                    End If
                                                    ' Punt is reset here, so coordinate words only count
                                                    ' if they come after the point-name word on the
                                                    ' line.
                                                    Punt.nome = Trim(nomeStazCorr)
                                                    Punt.Pos.x = 0
                                                    Punt.Pos.y = 0
                                                    Punt.Pos.z = 0
                                                    Punt.Descriz = strPunto
                                                End If
                                            ' Angles and distance are written to the point just
                                            ' added, index NumTS. For example, 09512340 for code
                                            ' 21 gives 95.1234 with the default divisor.
                                            Case "21" 'AZIMUTH
                                                If NumST > 0 Then
                                                    StringaT = Mid(StrEstr(i), 8)
                                                    Var = Val(StringaT)
                                                    Var = Var / divAngoli

                                                    Libretto.LibStaz(NumST).AzimPtoRil(NumTS) = CSng(Var)
                                                End If
                                            Case "22" 'zenit
                                                If NumST > 0 Then
                                                    StringaT = Mid(StrEstr(i), 8)
                                                    Var = Val(StringaT)
                                                    Var = Var / divAngoli

                                                    Libretto.LibStaz(NumST).ZenPtoRil(NumTS) = CSng(Var)
                                                End If
                                            ' The slope distance is scaled like heights, so
                                            ' 00012345 becomes 12.345.
                                            Case "31" 'DISTANZA OBL.
                                                If NumST > 0 Then
                                                    StringaT = Mid(StrEstr(i), 8)
                                                    Var = Val(StringaT)
                                                    Var = Var / iDivTPT

                                                    Libretto.LibStaz(NumST).DistPtoRil(NumTS) = CSng(Var)
                                                End If
                                            Case "87" 'Altezza prisma
                                                If NumST > 0 Then
                                                    ' This takes the text from the seventh character,
                                                    ' one position earlier than most fields. If that
                                                    ' character is a minus sign, Val returns a negative
                                                    ' value.
                                                    StringaT = Mid(StrEstr(i), 7)

                                                    If StringaT = "" Then
                                                        StringaT = "0.00"
                                                    End If
                                                    Var = Val(StringaT)
                                                    Var = Var / iDivTPT

                                                    Libretto.LibStaz(NumST).HPrPtoRil(NumTS) = CSng(Var)
                                                End If
                                            Case "71", "79"
                                                StringaT = Mid(StrEstr(i), 8)
                                                ' A value starting with nonzero digits keeps only
                                                ' that number, e.g. "00000012" gives "12". Otherwise
                                                ' the leading zeros are trimmed, and an all-zero
                                                ' value gives "NN".
                                                n = CInt(Val(StringaT))
                                                If n <> 0 Then
                                                    StringaT = Trim(Str(n))
                                                Else
                                                    StringaT = Replace(StringaT, "0", " ")
                                                    StringaT = LTrim(StringaT)
                                                    StringaT = Replace(StringaT, " ", "0")
                                                    If StringaT = "" Then
                                                        StringaT = "NN"
                                                    End If
                                                End If
                                                ' The code overrides the strPunto description just
                                                ' assigned to this point, and it also becomes the
                                                ' LibXYZ description.
                                                If NumST > 0 Then
                                                    Libretto.LibStaz(NumST).CodePtoRil(NumTS) = StringaT.ToUpper
                                                    Libretto.LibStaz(NumST).DescrPtoRil(NumTS) = StringaT
                                                End If
                                                Punt.Descriz = StringaT
                                            Case "81"
                                                ' Coordinates use the same seventh-character start
                                                ' and the same divisor of 1000 as heights. An empty
                                                ' value becomes 0.
                                                StringaT = Mid(StrEstr(i), 7)
                                                If StringaT = "" Then StringaT = "0.000"
                                                Var = Val(StringaT)
                                                Var = Var / iDivTPT

                                                Punt.Pos.x = Var
                                            Case "82"
                                                StringaT = Mid(StrEstr(i), 7)
                                                If StringaT = "" Then StringaT = "0.000"
                                                Var = Val(StringaT)
                                                Var = Var / iDivTPT

                                                Punt.Pos.y = Var
                                            Case "83"
                                                StringaT = Mid(StrEstr(i), 7)
                                                If StringaT = "" Then StringaT = "0.000"
                                                Var = Val(StringaT)
                                                Var = Var / iDivTPT

                                                Punt.Pos.z = Var
                                        End Select
                                    End If
                                Next
                                ' A point whose three coordinates are all exactly zero is never
                                ' copied into LibXYZ. The code copied there is the upper-cased
                                ' description.
                                If OpAgg1.Checked = True Then
                                    If Punt.Pos.x <> 0 Or Punt.Pos.y <> 0 Or Punt.Pos.z <> 0 Then
                                        NumXYZ = NumXYZ + 1
                                        ReDim Preserve Libretto.LibXYZ(NumXYZ)
                                        Libretto.LibXYZ(NumXYZ).NomePtoRil = Punt.nome
                                        Libretto.LibXYZ(NumXYZ).PosPtoRil = Punt.Pos
                                        Libretto.LibXYZ(NumXYZ).DescrPtoRil = Punt.Descriz
                                        Libretto.LibXYZ(NumXYZ).CodePtoRil = Punt.Descriz.ToUpper
                                    End If
                                End If
                            End If
                    End Select
                End If
            Loop
        Catch ex As Exception
            ' After the error message the reader is closed and False is returned. Whatever was
            ' added to Libretto before the error is left in place.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            sr.Close()
            Return False
        End Try


        ' Title, notes and timestamp are set before the validity check, so they change even when
        ' the import is then reported as failed.
        Libretto.Titolo = TitoloOp
        Libretto.Annotazioni = "Importazione file " + TitoloOp
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        sr.Close()
        sr.Dispose()
        ' NumSC and NumIN stay at zero in this function, so the result depends on NumST, NumTS and
        ' NumXYZ. A file with only coordinate-less point lines and no station gives False. A file
        ' with one station and no points gives True.
        If NumST = 0 And NumTS = 0 And NumSC = 0 And NumIN = 0 And NumXYZ = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True

    End Function

End Class
