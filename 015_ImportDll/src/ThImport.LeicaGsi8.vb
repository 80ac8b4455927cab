' Reads a Leica GSI file whose words carry 8-character data fields and fills the shared Libretto
' structure. Station records go into LibStaz, each with parallel per-point arrays of angles,
' distance, prism height, name, description and code, and coordinate points go into LibXYZ. Each
' trimmed line is dispatched on the two-character code at offset 16, then split on spaces with
' estrai, and the pieces left in StrEstr are decoded by their own leading codes. A station line
' opens a LibStaz entry that the following measurement lines append to, and a description line
' sets a text that later measurements take by default. The function returns False after showing a
' message when no station and no point were recorded, when a measurement precedes any station or
' known point, or when an exception is raised during reading.
Imports System.IO
Imports Language.Lingue

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' FileStrum is the path read with the encoding chosen by GetFileEncoding. On a False return
    ''' Libretto keeps whatever was written before the failure, because the reset at the start has
    ''' already discarded the previous content.
    ''' </summary>
    Private Function Importa_LeicaGSI8(FileStrum As String) As Boolean
        ' CoorTemp collects the name, description and E/N/H values of the point on the current
        ' line and is reused from line to line. It is copied into LibXYZ only at the end of a
        ' line's word loop.
        Dim CoorTemp As PuntoTopo
        ' AltStaz is a scratch value for every decoded number on a line, including angles,
        ' distances and coordinates, not only the station height.
        Dim AltStaz As Double
        Dim NomeStaz As String
        ' CounterEstr is the last index read from StrEstr. When no pieces are counted it is -1,
        ' and the For loops below do not run.
        Dim CounterEstr As Int16
        Dim k As Int16
        ' kStaz is the index of the current station in LibStaz. The value 0 means no station has
        ' been opened yet, which the guards on measurement lines test.
        Dim kStaz As Int16
        ' kp is the index of the last measurement stored for the current station. It goes back to
        ' 0 whenever a station opens, so that station's first point lands at index 1.
        Dim kp As Int16
        Dim kErr As Int16
        Dim kMis As Int16
        Dim kNN As Int16
        ' kLevel is both the count of points written to LibXYZ and the index of the last one. That
        ' last point is the one used at 214 when a station has to be derived.
        Dim kLevel As Int16
        Dim linea As String
        Dim temp As String
        Dim Intestaz As String
        ' DescrEstr starts empty, so measurements read before any 42 line get an empty description
        ' and code.
        Dim DescrEstr As String = ""

        'inizializza
        kStaz = 0
        ' Every counter starts at 0 and is incremented before it is used as an index. As a result,
        ' the imported records occupy index 1 upward in each array.
        kErr = 0
        kMis = 0
        kNN = 0
        kLevel = 0

        'Attenzione: Questa è una lettura con separatore qualsiasi
        ReDim Libretto.LibStaz(0)
        ' Together with the LibStaz reset above, these ReDim calls (without Preserve) drop any
        ' data from a previous import and leave each collection with only element 0, which the
        ' import never fills.
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        ' The strings get an initial value so that Descriz.ToUpper at 197, 387 or 488 has a string
        ' to work on even when a point is stored before any description word was read. ToUpper on
        ' Nothing would throw.
        CoorTemp.nome = ""
        CoorTemp.Descriz = ""

        ' Intestaz becomes Libretto.Titolo only if the loop ends without an exception.
        Intestaz = "Leica formato GSI 8 caratteri"

        ' apre il file e legge e intanto lo scrive
        Dim DirectoryStrum As New StreamReader(FileStrum, GetFileEncoding(FileStrum))

        ' se non spunto le opzioni di Aggiungi come azimut o angolo 
        ' semplice divid per 1000, altrimenti per 10000000
        Dim NumDec As Integer
        ' NumDec is the base divisor for every length and coordinate field, while horizontal and
        ' zenith angles use a fixed divisor instead. For example, the data 00001500 with unit
        ' digit 0 gives 1500/1000 = 1.5 when unchecked, and 1500/10000000 = 0.00015 when checked.
        If Not OpAgg1.Checked Then
            NumDec = 1000
        Else
            NumDec = 10000000
        End If

        ' The reader is created before this Try, so an error while opening the file is not caught
        ' here and reaches the caller. Inside the Try, any exception ends the import at the Catch
        ' below, and every return path closes the reader first.
        Try
            Do While DirectoryStrum.EndOfStream = False
                ' Trimming first means the fixed offsets used below, 16 for the dispatch code and
                ' 8 for the name, are counted from the first non-blank character.
                linea = DirectoryStrum.ReadLine.Trim
                ' controlla che esista la lunghezza di 26 perchè alcuni comandi non prevedono tutto
                If linea.Length >= 26 Then
                    ' controlla quale campo codice inizia (la riga inizia con i caratteri 8 fissi)
                    Select Case linea.Substring(16, 2)
                        ' A station line carries the station name in the 8-character data field at
                        ' Mid(linea, 8, 8). Its second word has code 84, which the word loop below
                        ' reads again as the station's E coordinate.
                        Case "84" ' Nome della Stazione e relativa altezza strumentale
                            ' Opening a station grows LibStaz by one entry and restarts the point
                            ' index. All later 21 lines append to this entry until the next 84
                            ' line.
                            kStaz = kStaz + 1
                            kp = 0
                            ReDim Preserve Libretto.LibStaz(kStaz)
                            ' This creates the new station's NomePtoRil with element 0 only. The
                            ' other per-point arrays are first created by the ReDim Preserve calls
                            ' at 220 to 225 when the first measurement arrives.
                            ReDim Preserve Libretto.LibStaz(kStaz).NomePtoRil(kp)
                            'nome della stazione
                            NomeStaz = Trim(Mid(linea, 8, 8))
                            ' Leading zeros are stripped by turning zeros into spaces,
                            ' left-trimming, and turning the remaining spaces back into zeros at
                            ' 77. For example, 000ST010 becomes ST 1 with a trailing space, then
                            ' ST010.
                            NomeStaz = Replace(NomeStaz, "0", " ")
                            NomeStaz = LTrim(NomeStaz)
                            ' Only a name made entirely of zeros or blanks ends up empty. It is
                            ' replaced by a placeholder and a warning is shown, but the import
                            ' goes on with this station.
                            If NomeStaz = "" Then
                                NomeStaz = "nome_non_valido"
                                MessageBox.Show(TradGlob.Traduci("Il file contiene un nome stazione non valido!", striLingua, "TabMsg"), TradGlob.Traduci("Importa file Leica GSI", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                            NomeStaz = Replace(NomeStaz, " ", "0")
                            ' These values are defaults. HStaz is replaced by an 88 word on this
                            ' line or on any later measurement line (372), and DescrStaz is
                            ' replaced by a 41, 71 or 79 word.
                            Libretto.LibStaz(kStaz).HStaz = 0
                            Libretto.LibStaz(kStaz).DescrStaz = "Stazione"

                            ' The station's name also goes into CoorTemp, so the station itself
                            ' can be stored as a point in LibXYZ. Its coordinates are cleared so
                            ' values from an earlier line cannot carry over.
                            Libretto.LibStaz(kStaz).NomeStaz = NomeStaz.Trim
                            CoorTemp.nome = Trim(NomeStaz)
                            CoorTemp.Descriz = ""
                            CoorTemp.Pos.x = 0
                            CoorTemp.Pos.y = 0
                            CoorTemp.Pos.z = 0
                            ' estrare il resto
                            CounterEstr = estrai(" ", linea, 0) - 1
                            ' The loop treats the value from estrai, less one, as the last valid
                            ' index into StrEstr. Each piece is matched on its first two
                            ' characters.
                            For k = 0 To CounterEstr
                                ' Pieces of two characters or fewer cannot hold a code followed by
                                ' data, so they are skipped.
                                If StrEstr(k).Length > 2 Then
                                    Select Case StrEstr(k).Substring(0, 2)
                                        Case "88" 'altezza strumento
                                            ' Mid from position 8 starts after the two-character
                                            ' code, the four information characters and the sign
                                            ' character, so the sign is not part of the text read.
                                            ' For example, 88..10+00001600 gives 00001600, which
                                            ' becomes 1600, and then 1.6 with NumDec 1000.
                                            temp = Mid(StrEstr(k), 8)
                                            ' A data field that is blank after trimming is read as
                                            ' zero height.
                                            If Trim(temp) = "" Then
                                                temp = "0.00"
                                            End If
                                            AltStaz = Val(temp)

                                            ' The character at offset 5, the last of the
                                            ' information block, picks the divisor: 6 gives
                                            ' NumDec*10, 8 gives NumDec*100, and 0 or any other
                                            ' character gives NumDec. With NumDec 1000 and the
                                            ' data 00015000, digit 6 gives 1.5 and digit 8 gives
                                            ' 0.15.
                                            Select Case StrEstr(k).Substring(5, 1)
                                                Case "0"
                                                    AltStaz = AltStaz / NumDec
                                                Case "6"
                                                    AltStaz = AltStaz / (NumDec * 10)
                                                Case "8"
                                                    AltStaz = AltStaz / (NumDec * 100)
                                                Case Else
                                                    AltStaz = AltStaz / NumDec
                                            End Select
                                            ' The decoded height replaces the zero set at 78 for
                                            ' this station.
                                            Libretto.LibStaz(kStaz).HStaz = AltStaz
                                        Case "41", "71", "79" 'descrizione della stazione
                                            temp = Mid(StrEstr(k), 8)
                                            ' When SoloNumeri accepts the text, it is turned into
                                            ' a number and back, which drops leading zeros:
                                            ' 00000105 becomes 105. Otherwise every zero becomes a
                                            ' space before trimming and the others are turned
                                            ' back, so 00PALO0A becomes PALO0A, and a text made
                                            ' only of zeros becomes NN.
                                            If SoloNumeri(temp) Then
                                                temp = Trim(Str(Val(temp)))
                                            Else
                                                temp = Replace(temp, "0", " ")
                                                temp = LTrim(temp)
                                                temp = Replace(temp, " ", "0")
                                                If temp = "" Then
                                                    temp = "NN"
                                                End If
                                            End If
                                            ' The same text becomes the station description and
                                            ' CoorTemp.Descriz, whose upper-case form becomes the
                                            ' LibXYZ code if the station is stored as a point.
                                            Libretto.LibStaz(kStaz).DescrStaz = temp
                                            CoorTemp.Descriz = temp
                                        Case "84" ' Coordinata E della stazione
                                            ' Mid from position 7 starts at the sign character, so
                                            ' Val keeps a minus. For example, -00012345 with digit
                                            ' 0 and NumDec 1000 gives -12.345.
                                            temp = Mid(StrEstr(k), 7)
                                            If temp = "" Then
                                                temp = "0.000"
                                            End If
                                            AltStaz = Val(temp)
                                            Select Case StrEstr(k).Substring(5, 1)
                                                Case "0"
                                                    AltStaz = AltStaz / NumDec
                                                Case "6"
                                                    AltStaz = AltStaz / (NumDec * 10)
                                                Case "8"
                                                    AltStaz = AltStaz / (NumDec * 100)
                                                Case Else
                                                    AltStaz = AltStaz / NumDec
                                            End Select
                                            CoorTemp.Pos.x = AltStaz

                                        ' The N value is decoded like E, with the same sign
                                        ' handling and divisor choice, and goes into Pos.y.
                                        Case "85" ' Coordinata N della stazione
                                            temp = Mid(StrEstr(k), 7)
                                            If temp = "" Then
                                                temp = "0.000"
                                            End If
                                            AltStaz = Val(temp)
                                            Select Case StrEstr(k).Substring(5, 1)
                                                Case "0"
                                                    AltStaz = AltStaz / NumDec
                                                Case "6"
                                                    AltStaz = AltStaz / (NumDec * 10)
                                                Case "8"
                                                    AltStaz = AltStaz / (NumDec * 100)
                                                Case Else
                                                    AltStaz = AltStaz / NumDec
                                            End Select
                                            CoorTemp.Pos.y = AltStaz

                                        ' The H value is decoded like E and goes into Pos.z. The
                                        ' station's own height is read separately from the 88
                                        ' word.
                                        Case "86" ' Coordinata H della stazione
                                            temp = Mid(StrEstr(k), 7)
                                            If temp = "" Then
                                                temp = "0.000"
                                            End If
                                            AltStaz = Val(temp)
                                            Select Case StrEstr(k).Substring(5, 1)
                                                Case "0"
                                                    AltStaz = AltStaz / NumDec
                                                Case "6"
                                                    AltStaz = AltStaz / (NumDec * 10)
                                                Case "8"
                                                    AltStaz = AltStaz / (NumDec * 100)
                                                Case Else
                                                    AltStaz = AltStaz / NumDec
                                            End Select
                                            CoorTemp.Pos.z = AltStaz

                                    End Select
                                End If
                            Next

                            ' aggiunge il punto solo se previsto e se ha coordinate
                            If OpAgg2.Checked Then
                                ' A station is copied into LibXYZ only when OpAgg2 is checked and
                                ' at least one coordinate is non-zero. A station read at exactly
                                ' 0, 0, 0, or one with no coordinate words, is not stored as a
                                ' point.
                                If CoorTemp.Pos.x <> 0 Or CoorTemp.Pos.y <> 0 Or CoorTemp.Pos.z <> 0 Then ' deve avere almeno una coordinata
                                    ' qui ho finito i 84
                                    kLevel = kLevel + 1
                                    ' The new point takes the next index. It becomes the point
                                    ' that 214 would use to derive a station.
                                    ReDim Preserve Libretto.LibXYZ(kLevel)
                                    Libretto.LibXYZ(kLevel).NomePtoRil = CoorTemp.nome
                                    Libretto.LibXYZ(kLevel).PosPtoRil = CoorTemp.Pos
                                    Libretto.LibXYZ(kLevel).DescrPtoRil = CoorTemp.Descriz
                                    ' The code is the description in upper case, so an empty
                                    ' description gives an empty code.
                                    Libretto.LibXYZ(kLevel).CodePtoRil = CoorTemp.Descriz.ToUpper
                                End If
                            End If

                        ' A measurement line is appended to the current station. If no station
                        ' exists, one is derived from the last known point, or the import stops.
                        Case "21" 'mis angolare
                            ' A measurement with no station and no stored point cannot be placed
                            ' anywhere. The reader is closed here because this Return skips the
                            ' Close at the end, and Libretto keeps any station-less data already
                            ' read.
                            If kStaz = 0 And kLevel = 0 Then
                                MessageBox.Show(TradGlob.Traduci("Impossibile memorizzare un punto senza prima aver definito una stazione. Il file GSI contiene degli errori, ripetere la procedura di scarico con attenzione.", striLingua, "TabMsg"), TradGlob.Traduci("Errore sul file", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                DirectoryStrum.Close()
                                DirectoryStrum.Dispose()
                                Return False
                            End If
                            ' The derived station takes the name and description of the most
                            ' recent LibXYZ point, with height 0. This can happen only once,
                            ' because kStaz becomes 1.
                            If kStaz = 0 And kLevel > 0 Then
                                MessageBox.Show(TradGlob.Traduci("La stazione di partenza viene definita sull'ultimo punto noto trovato nel file. Attenzione: l'altezza strumentale sarà posta a zero (0).", striLingua, "TabMsg"), TradGlob.Traduci("Prima stazione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                kStaz = kStaz + 1
                                kp = 0
                                ReDim Preserve Libretto.LibStaz(kStaz)
                                ReDim Preserve Libretto.LibStaz(kStaz).NomePtoRil(kp)
                                ' kLevel here is at least 1, so the point read is one actually
                                ' stored by an earlier 84 or 81 line, never the unused element 0.
                                Libretto.LibStaz(kStaz).NomeStaz = Libretto.LibXYZ(kLevel).NomePtoRil
                                Libretto.LibStaz(kStaz).HStaz = 0
                                Libretto.LibStaz(kStaz).DescrStaz = Libretto.LibXYZ(kLevel).DescrPtoRil
                            End If
                            ' Every per-point array of the station is grown to the same upper
                            ' bound kp, which keeps them parallel. Index kp across all seven
                            ' arrays describes this one measurement.
                            kp = kp + 1
                            ' ReDim Preserve keeps earlier measurements. Values not set by this
                            ' line's words stay at their type defaults: zero for numbers and
                            ' Nothing for strings.
                            ReDim Preserve Libretto.LibStaz(kStaz).NomePtoRil(kp)
                            ReDim Preserve Libretto.LibStaz(kStaz).AzimPtoRil(kp)
                            ReDim Preserve Libretto.LibStaz(kStaz).ZenPtoRil(kp)
                            ReDim Preserve Libretto.LibStaz(kStaz).HPrPtoRil(kp)
                            ReDim Preserve Libretto.LibStaz(kStaz).DistPtoRil(kp)
                            ReDim Preserve Libretto.LibStaz(kStaz).DescrPtoRil(kp)
                            ReDim Preserve Libretto.LibStaz(kStaz).CodePtoRil(kp)
                            'nome del punto
                            NomeStaz = Trim(Mid(linea, 8, 8))
                            ' The point name gets the same leading-zero stripping as station
                            ' names. An all-zero name becomes non_valido, and unlike a station no
                            ' message is shown.
                            NomeStaz = Replace(NomeStaz, "0", " ")
                            NomeStaz = LTrim(NomeStaz)
                            If NomeStaz = "" Then
                                NomeStaz = "non_valido"
                            Else
                                NomeStaz = Replace(NomeStaz, " ", "0")
                            End If
                            Libretto.LibStaz(kStaz).NomePtoRil(kp) = Trim(NomeStaz)
                            ' DescrEstr is not cleared after use, so one 42 line supplies the
                            ' default description and upper-case code for every later measurement
                            ' until another 42 line replaces it.
                            Libretto.LibStaz(kStaz).DescrPtoRil(kp) = DescrEstr
                            Libretto.LibStaz(kStaz).CodePtoRil(kp) = DescrEstr.ToUpper
                            CoorTemp.nome = Trim(NomeStaz)
                            ' The coordinates are cleared so that a measurement line without 81,
                            ' 82 or 83 words is not stored in LibXYZ with the previous point's
                            ' values.
                            CoorTemp.Pos.x = 0
                            CoorTemp.Pos.y = 0
                            CoorTemp.Pos.z = 0
                            ' estrare il resto
                            CounterEstr = estrai(" ", linea, 0) - 1

                            ' Each piece is matched by its first two characters. Pieces with codes
                            ' other than those listed are ignored.
                            For k = 0 To CounterEstr
                                If StrEstr(k).Length > 2 Then
                                    Select Case StrEstr(k).Substring(0, 2)
                                        ' Angles ignore NumDec and the unit digit and are always
                                        ' divided by 100000. For example, the data 12345678 gives
                                        ' 123.45678, and starting at position 8 leaves out the
                                        ' sign.
                                        Case "21" 'angolo orizz
                                            temp = Mid(StrEstr(k), 8)
                                            AltStaz = Val(temp)
                                            AltStaz = AltStaz / 100000
                                            Libretto.LibStaz(kStaz).AzimPtoRil(kp) = AltStaz
                                        ' The zenith angle uses the same fixed divisor as the
                                        ' horizontal angle, so 09000000 gives 90.
                                        Case "22" 'angolo sessa
                                            temp = Mid(StrEstr(k), 8)
                                            AltStaz = Val(temp)
                                            AltStaz = AltStaz / 100000
                                            Libretto.LibStaz(kStaz).ZenPtoRil(kp) = AltStaz
                                        ' The slope distance uses the unit-digit divisor. For
                                        ' example, 00012345 with digit 0 gives 12.345 when NumDec
                                        ' is 1000, or 0.0012345 when NumDec is 10000000.
                                        Case "31" ' distanza inclinata
                                            temp = Mid(StrEstr(k), 8)
                                            AltStaz = Val(temp)
                                            Select Case StrEstr(k).Substring(5, 1)
                                                Case "0"
                                                    AltStaz = AltStaz / NumDec
                                                Case "6"
                                                    AltStaz = AltStaz / (NumDec * 10)
                                                Case "8"
                                                    AltStaz = AltStaz / (NumDec * 100)
                                                Case Else
                                                    AltStaz = AltStaz / NumDec
                                            End Select
                                            Libretto.LibStaz(kStaz).DistPtoRil(kp) = AltStaz
                                        ' Unlike the station height at 93, the prism height is
                                        ' read from position 7, so its sign character reaches Val.
                                        ' An empty field counts as zero.
                                        Case "87" ' altezza prisma
                                            temp = Mid(StrEstr(k), 7)
                                            If temp = "" Then
                                                temp = "0.00"
                                            End If
                                            AltStaz = Val(temp)
                                            Select Case StrEstr(k).Substring(5, 1)
                                                Case "0"
                                                    AltStaz = AltStaz / NumDec
                                                Case "6"
                                                    AltStaz = AltStaz / (NumDec * 10)
                                                Case "8"
                                                    AltStaz = AltStaz / (NumDec * 100)
                                                Case Else
                                                    AltStaz = AltStaz / NumDec
                                            End Select
                                            Libretto.LibStaz(kStaz).HPrPtoRil(kp) = AltStaz
                                        ' A description word on the measurement line overrides the
                                        ' DescrEstr default set at 236 for this point only. It
                                        ' also becomes CoorTemp.Descriz for the LibXYZ copy.
                                        Case "71", "79", "41" 'descrizione punto
                                            temp = Mid(StrEstr(k), 8)
                                            If SoloNumeri(temp) Then
                                                temp = Trim(Str(Val(temp)))
                                            Else
                                                temp = Replace(temp, "0", " ")
                                                temp = LTrim(temp)
                                                temp = Replace(temp, " ", "0")
                                                If temp = "" Then
                                                    temp = "NN"
                                                End If
                                            End If
                                            Libretto.LibStaz(kStaz).DescrPtoRil(kp) = temp
                                            Libretto.LibStaz(kStaz).CodePtoRil(kp) = temp
                                            CoorTemp.Descriz = temp
                                        ' The coordinates of a measured point are not written to
                                        ' LibStaz. They reach Libretto only through the LibXYZ
                                        ' copy below, which requires OpAgg2.
                                        Case "81" ' Coordinata E
                                            temp = Mid(StrEstr(k), 7)
                                            If temp = "" Then
                                                temp = "0.000"
                                            End If
                                            AltStaz = Val(temp)
                                            Select Case StrEstr(k).Substring(5, 1)
                                                Case "0"
                                                    AltStaz = AltStaz / NumDec
                                                Case "6"
                                                    AltStaz = AltStaz / (NumDec * 10)
                                                Case "8"
                                                    AltStaz = AltStaz / (NumDec * 100)
                                                Case Else
                                                    AltStaz = AltStaz / NumDec
                                            End Select
                                            CoorTemp.Pos.x = AltStaz
                                        Case "82" ' Coordinata N
                                            temp = Mid(StrEstr(k), 7)
                                            If temp = "" Then
                                                temp = "0.000"
                                            End If
                                            AltStaz = Val(temp)
                                            Select Case StrEstr(k).Substring(5, 1)
                                                Case "0"
                                                    AltStaz = AltStaz / NumDec
                                                Case "6"
                                                    AltStaz = AltStaz / (NumDec * 10)
                                                Case "8"
                                                    AltStaz = AltStaz / (NumDec * 100)
                                                Case Else
                                                    AltStaz = AltStaz / NumDec
                                            End Select
                                            CoorTemp.Pos.y = AltStaz
                                        Case "83" ' Coordinata H
                                            temp = Mid(StrEstr(k), 7)
                                            If temp = "" Then
                                                temp = "0.000"
                                            End If
                                            AltStaz = Val(temp)
                                            Select Case StrEstr(k).Substring(5, 1)
                                                Case "0"
                                                    AltStaz = AltStaz / NumDec
                                                Case "6"
                                                    AltStaz = AltStaz / (NumDec * 10)
                                                Case "8"
                                                    AltStaz = AltStaz / (NumDec * 100)
                                                Case Else
                                                    AltStaz = AltStaz / NumDec
                                            End Select
                                            CoorTemp.Pos.z = AltStaz
                                        ' An 88 word on a measurement line rewrites HStaz of the
                                        ' whole current station, not a value kept for this point.
                                        Case "88" 'altezza strumento
                                            temp = Mid(StrEstr(k), 8)
                                            If Trim(temp) = "" Then
                                                temp = "0.00"
                                            End If

                                            AltStaz = Val(temp)
                                            Select Case StrEstr(k).Substring(5, 1)
                                                Case "0"
                                                    AltStaz = AltStaz / NumDec
                                                Case "6"
                                                    AltStaz = AltStaz / (NumDec * 10)
                                                Case "8"
                                                    AltStaz = AltStaz / (NumDec * 100)
                                                Case Else
                                                    AltStaz = AltStaz / NumDec
                                            End Select
                                            Libretto.LibStaz(kStaz).HStaz = AltStaz

                                    End Select
                                End If
                            Next

                            ' aggiunge il punto solo se previsto e se ha coordinate
                            If OpAgg2.Checked Then
                                ' A measured point goes into LibXYZ only if OpAgg2 is checked and
                                ' at least one of its coordinates is non-zero.
                                If CoorTemp.Pos.x <> 0 Or CoorTemp.Pos.y <> 0 Or CoorTemp.Pos.z <> 0 Then ' deve avere almeno una coordinata
                                    ' qui ha 81, 82, 83
                                    kLevel = kLevel + 1
                                    ReDim Preserve Libretto.LibXYZ(kLevel)
                                    Libretto.LibXYZ(kLevel).NomePtoRil = CoorTemp.nome
                                    Libretto.LibXYZ(kLevel).PosPtoRil = CoorTemp.Pos
                                    Libretto.LibXYZ(kLevel).DescrPtoRil = CoorTemp.Descriz
                                    Libretto.LibXYZ(kLevel).CodePtoRil = CoorTemp.Descriz.ToUpper
                                End If
                            End If

                        ' A line with code 81 in the second word is never attached to a station
                        ' and does not need one. With OpAgg2 unchecked it leaves nothing in
                        ' Libretto.
                        Case "81" 'mis dal gps
                            'nome della mira
                            NomeStaz = Trim(Mid(linea, 8, 8))
                            ' The name gets the same leading-zero stripping as measurement names,
                            ' with non_valido for an all-zero name.
                            NomeStaz = Replace(NomeStaz, "0", " ")
                            NomeStaz = LTrim(NomeStaz)
                            If NomeStaz = "" Then
                                NomeStaz = "non_valido"
                            Else
                                NomeStaz = Replace(NomeStaz, " ", "0")
                            End If
                            ' The coordinates start at zero for each such line, so a line with no
                            ' 81, 82 or 83 words is not stored.
                            CoorTemp.nome = Trim(NomeStaz)
                            CoorTemp.Pos.x = 0
                            CoorTemp.Pos.y = 0
                            CoorTemp.Pos.z = 0

                            ' estrare il resto che potrebbe essere la descrizione
                            CounterEstr = estrai(" ", linea, 0) - 1
                            ' Only description and coordinate words are decoded here. Angle,
                            ' distance and height words on such a line are ignored.
                            For k = 0 To CounterEstr
                                If StrEstr(k).Length > 2 Then
                                    Select Case StrEstr(k).Substring(0, 2)
                                        Case "71", "79", "41" 'descrizione punto
                                            temp = Mid(StrEstr(k), 8)
                                            If SoloNumeri(temp) Then
                                                temp = Trim(Str(Val(temp)))
                                            Else
                                                temp = Replace(temp, "0", " ")
                                                temp = LTrim(temp)
                                                temp = Replace(temp, " ", "0")
                                                If temp = "" Then
                                                    temp = "NN"
                                                End If
                                            End If
                                            CoorTemp.Descriz = temp
                                        Case "81" ' Coordinata E
                                            temp = Mid(StrEstr(k), 7)
                                            If temp = "" Then
                                                temp = "0.000"
                                            End If
                                            AltStaz = Val(temp)
                                            Select Case StrEstr(k).Substring(5, 1)
                                                Case "0"
                                                    AltStaz = AltStaz / NumDec
                                                Case "6"
                                                    AltStaz = AltStaz / (NumDec * 10)
                                                Case "8"
                                                    AltStaz = AltStaz / (NumDec * 100)
                                                Case Else
                                                    AltStaz = AltStaz / NumDec
                                            End Select
                                            CoorTemp.Pos.x = AltStaz
                                        Case "82" ' Coordinata N
                                            temp = Mid(StrEstr(k), 7)
                                            If temp = "" Then
                                                temp = "0.000"
                                            End If
                                            AltStaz = Val(temp)
                                            Select Case StrEstr(k).Substring(5, 1)
                                                Case "0"
                                                    AltStaz = AltStaz / NumDec
                                                Case "6"
                                                    AltStaz = AltStaz / (NumDec * 10)
                                                Case "8"
                                                    AltStaz = AltStaz / (NumDec * 100)
                                                Case Else
                                                    AltStaz = AltStaz / NumDec
                                            End Select
                                            CoorTemp.Pos.y = AltStaz
                                        Case "83" ' Coordinata H
                                            temp = Mid(StrEstr(k), 7)
                                            If temp = "" Then
                                                temp = "0.000"
                                            End If
                                            AltStaz = Val(temp)
                                            Select Case StrEstr(k).Substring(5, 1)
                                                Case "0"
                                                    AltStaz = AltStaz / NumDec
                                                Case "6"
                                                    AltStaz = AltStaz / (NumDec * 10)
                                                Case "8"
                                                    AltStaz = AltStaz / (NumDec * 100)
                                                Case Else
                                                    AltStaz = AltStaz / NumDec
                                            End Select
                                            CoorTemp.Pos.z = AltStaz
                                    End Select
                                End If
                            Next

                            ' aggiunge il punto solo se previsto e se ha coordinate
                            If OpAgg2.Checked Then
                                ' Points stored from these lines count toward kLevel. They can
                                ' therefore make the file non-empty for the final check and can
                                ' serve as the base of a derived station at 208.
                                If CoorTemp.Pos.x <> 0 Or CoorTemp.Pos.y <> 0 Or CoorTemp.Pos.z <> 0 Then ' deve avere almeno una coordinata
                                    ' qui ha 81, 82, 83
                                    kLevel = kLevel + 1
                                    ReDim Preserve Libretto.LibXYZ(kLevel)
                                    Libretto.LibXYZ(kLevel).NomePtoRil = CoorTemp.nome
                                    Libretto.LibXYZ(kLevel).PosPtoRil = CoorTemp.Pos
                                    Libretto.LibXYZ(kLevel).DescrPtoRil = CoorTemp.Descriz
                                    Libretto.LibXYZ(kLevel).CodePtoRil = CoorTemp.Descriz.ToUpper
                                End If
                            End If
                        ' A description line writes nothing to Libretto. It only sets the default
                        ' description for later measurement lines.
                        Case "42" ' descrizione del punto 

                            ' estrare il resto
                            CounterEstr = estrai(" ", linea, 0) - 1
                            ' Only 41 words are read on this line. If several appear, the last one
                            ' wins.
                            For k = 0 To CounterEstr
                                If StrEstr(k).Length > 2 Then
                                    Select Case StrEstr(k).Substring(0, 2)
                                        ' The text goes through the same numeric or zero-stripping
                                        ' normalisation as the other descriptions, so 00000012
                                        ' becomes 12.
                                        Case "41" 'descrizione punto
                                            temp = Mid(StrEstr(k), 8)
                                            If SoloNumeri(temp) Then
                                                temp = Trim(Str(Val(temp)))
                                            Else
                                                temp = Replace(temp, "0", " ")
                                                temp = LTrim(temp)
                                                temp = Replace(temp, " ", "0")
                                                If temp = "" Then
                                                    temp = "NN"
                                                End If
                                            End If
                                            ' This value stays in effect for every later 21 line,
                                            ' across station changes, until another 42 line sets a
                                            ' new one.
                                            DescrEstr = temp
                                    End Select
                                End If
                            Next
                    End Select
                End If
            Loop
        Catch ex As Exception
            ' Any exception during reading or decoding is reported with its message appended.
            ' Titolo, Annotazioni and DataOra are not set on this path, and the partially filled
            ' arrays are left as they are.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Hand)
            DirectoryStrum.Close()
            DirectoryStrum.Dispose()
            Return False
        End Try

        ' The header fields are set only after a complete read, and they are set even when the
        ' check below then returns False.
        Libretto.Titolo = Intestaz
        Libretto.Annotazioni = "Importazione Leica GSI codifica a 8 caratteri"
        ' The timestamp is the local time of the import, with the day first and a 24-hour clock.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        ' finito controlla
        DirectoryStrum.Close()
        ' The reader is released before the result is decided, so both returns below leave it
        ' closed.
        DirectoryStrum.Dispose()

        ' With the counters as set in this function, the file counts as empty when no station was
        ' opened and no point reached LibXYZ. For example, a file with only 42 lines, or with only
        ' 81 lines and OpAgg2 unchecked, ends here.
        If kStaz = 0 And kErr = 0 And kMis = 0 And kNN = 0 And kLevel = 0 Then
            ' il file è vuoto allora comunica e non salva
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            ' True is returned as soon as any station or point was recorded, even if a station has
            ' no measurements.
            Return True
        End If
    End Function
End Class
