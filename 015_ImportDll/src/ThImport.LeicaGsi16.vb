' Reads a Leica GSI file with 16-character data words line by line and fills the shared Libretto
' book with stations, their observations and, optionally, points that carry coordinates. Each line
' is classed by the code at zero-based positions 24–25. Code 84 opens a LibStaz station, 21 adds
' an observation to the current station, 81 carries coordinates only, and 42 changes the running
' description DescrRil that later points inherit. OpAgg1 picks the length and angle divisors, and
' OpAgg2 copies points with non-zero coordinates into LibXYZ. Failures show a message box and
' return False.
Imports System.Windows.Forms
Imports ConfigLib.ConfigDB
Imports EvreRia.ThpControlsLib.thFunction

Imports MediaDevices
Imports ImportDll.ThImport.ThEdEvents

Imports NorbeRix.NorbeRix
Imports EvreRia.ThpControlsLib
Imports System.Runtime.InteropServices

Imports Language.Lingue.ModGlobalTranslate
Imports System.Net.NetworkInformation

Imports Newtonsoft.Json

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The imported data ends up in Libretto, and the Boolean only reports the outcome. It is False
    ''' when an observation comes before any station or XYZ point, when an exception is raised
    ''' inside the read loop, or when no station and no XYZ point was stored. It is True otherwise.
    ''' </summary>
    Private Function Importa_LeicaGSI16(ByVal FileStrum As String) As Boolean
        ' PuntoGSI collects the name, description and coordinates of the record on the current
        ' line. Its fields are written into a new LibXYZ entry at the end of the 84, 21 and 81
        ' branches when OpAgg2 is checked.
        Dim PuntoGSI As PuntoTopo
        Dim Linea As String
        ' Ex importa_leicagsi16

        'Variabili per l'analisi delle righe del file
        Dim NumRigaOss As Short = 0               'corrisponde alla riga dell'osservazione della stazione
        ' Holds the point or station name cut from the first word. On lines starting with 41 it
        ' holds the text after the first seven characters.
        Dim RiferimentoString As String           'è una variabile di appoggio utilizzata per caricare nell'array stringa
        'i valori estratti dal file di scarico.

        'Variabili per la gestione del codice files
        Dim StrDescrAcq As String
        ' Only NStazScarica and NPuntiXYZScarica are incremented below. The other three counters
        ' stay at zero, so the final empty-file check depends on stations and XYZ points alone.
        Dim NPuntiScarica As Short = 0
        ' Both the station count and the index of the current station in LibStaz, whose index 0 is
        ' never filled by this function.
        Dim NStazScarica As Short = 0
        ' Stays at zero here and takes part only in the final check.
        Dim NGPSScarica As Short = 0
        Dim NAllinScarica As Short = 0
        ' Count and last used index of LibXYZ. It grows only while OpAgg2 is checked, which also
        ' governs whether an observation may start without an explicit station.
        Dim NPuntiXYZScarica As Short = 0


        'variabili di appoggio per l'allineamento dei punti e della descrizione
        Dim Identifica As Short                   'identifica i campi nella stringa
        ' Serves two levels: first the record code at positions 24–25, then the first two
        ' characters of each word in the inner loops. The outer Select Case has already evaluated
        ' it, so overwriting it inside a loop does not change the branch being run.
        Dim CodIdent As String                    'contiene il codice identificativo della serie di caratteri
        ' Holds the raw text of a word's value, cut with Mid either from the seventh or from the
        ' eighth character depending on the field.
        Dim Valore_str As String                  'variabile di appoggio
        ' Receives Val of a word's digits and is then divided by the scale divisor, so fractions
        ' survive: 1550 / 1000 gives 1.55.
        Dim ValoreLong As Double                  'è una variabile di appoggio per convertire il valore stringa in numerico a virgola mobile
        ' Persists across lines. It is set by a line starting with 41 or by a 41 word in a 42
        ' record, and becomes the default description and code of every later 21 or 81 point until
        ' replaced.
        Dim DescrRil As String = ""               'range dei punti
        ' Divisor for lengths, coordinates and heights. The sixth character of each word can
        ' multiply it by 10 or 100.
        Dim DefDist As Integer                   ' Numero di decimali da considerare per la distanza
        ' Divides the raw values of the 21 and 22 words. As a Single it holds both 100000 and
        ' 10000000000 exactly.
        Dim DefAngolo As Single

        ' Every Libretto list is reset to the single index 0 before reading. Counters start at
        ' zero and are incremented before each ReDim Preserve, so real entries begin at index 1.
        ' LibGPS, LibAllin, LibLatLong, LibLivell and Inquadramenti are only cleared here and
        ' receive nothing from this format.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        ' Starting with empty strings keeps Descriz.ToUpper valid at the XYZ step even when no
        ' description word has been read yet.
        PuntoGSI.nome = ""
        PuntoGSI.Descriz = ""

        'Definisce l'importazione da parte della stazione di ultimo punto:

        StrDescrAcq = "Leica formato GSI 16 caratteri"

        ' The reader is opened before the Try, so an exception while opening the file is not
        ' handled by the Catch below and goes to the caller. GetFileEncoding supplies the decoding
        ' used for every line.
        Dim LeggiFile As New IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))

        ' With OpAgg1 unchecked, lengths are divided by 1000 and angles by 100000. Checked, they
        ' are divided by 10000000 and 10000000000. Example: raw 1550 gives 1.55 with the first
        ' pair and 0.000155 with the second.
        If Not OpAgg1.Checked Then
            DefDist = 1000
            DefAngolo = 100000
        Else
            DefDist = 10000000
            DefAngolo = 10000000000
        End If

        Try
            ' Every return from inside the loop closes the reader before leaving, because the
            ' close after the loop is skipped on those paths.
            Do Until LeggiFile.EndOfStream
                ' Trim removes outer whitespace so the fixed positions below count from the first
                ' character of the first word.
                Linea = LeggiFile.ReadLine.Trim
                ' Every asterisk is removed, not only a leading one, and all position arithmetic
                ' below works on the shortened line.
                Linea = Linea.Replace("*", "")
                ' Checked before the length test, so short 41 lines also update DescrRil.
                ' Substring(7) keeps everything after the first seven characters, later words
                ' included. When the same line also matches the 42 branch, that branch runs
                ' afterwards and replaces DescrRil with the 41 word alone.
                If Linea.StartsWith("41") Then
                    RiferimentoString = Linea.Substring(7)
                    ' When SoloNumeri returns True the value is normalised as a number:
                    ' '0000000000000042' goes through Val and CInt to 42, and Str gives ' 42',
                    ' whose leading space Trim removes. A number beyond the Integer range makes
                    ' CInt throw, which ends the import through the Catch.
                    If SoloNumeri(RiferimentoString) Then
                        RiferimentoString = Trim(Str(CInt(Val(RiferimentoString))))
                    Else
                        ' Strips leading zeros without touching inner ones. Each 0 becomes a
                        ' space, LTrim drops the leading run, and the remaining spaces turn back
                        ' into zeros, so '000000000000A010' becomes 'A010'. A value made only of
                        ' zeros ends empty and is named NN.
                        RiferimentoString = Replace(RiferimentoString, "0", " ")
                        RiferimentoString = LTrim(RiferimentoString)
                        RiferimentoString = Replace(RiferimentoString, " ", "0")
                        If RiferimentoString = "" Then
                            RiferimentoString = "NN"
                        End If
                    End If
                    ' The value stays the running description for all later points until another
                    ' 41 line or 42 record replaces it.
                    DescrRil = RiferimentoString
                End If
                ' Lines shorter than 26 characters have no code at positions 24–25 and are skipped
                ' after the 41 check.
                If Linea.Length >= 26 Then
                    ' Positions 24 and 25 hold the first two characters of the second word when
                    ' the first word plus one separating space spans 24 characters. This
                    ' second-word code, not the first word's, decides the record kind.
                    CodIdent = Linea.Substring(24, 2)
                    Select Case CodIdent
                        ' Station record: the counter moves to the new index and NumRigaOss
                        ' restarts, so this station's observations are numbered from 1.
                        Case "84"
                            NStazScarica += 1
                            NumRigaOss = 0
                            ' ReDim Preserve keeps the earlier stations.
                            ReDim Preserve Libretto.LibStaz(NStazScarica)
                            ' Only NomePtoRil is sized here, to index 0. The other observation
                            ' arrays of this station are sized when its first 21 line arrives, so
                            ' a station without observations keeps just this placeholder.
                            ReDim Preserve Libretto.LibStaz(NStazScarica).NomePtoRil(NumRigaOss)

                            'recupero il valori del nome della stazione

                            RiferimentoString = Trim(Mid(Linea, 9, 16))
                            RiferimentoString = Replace(RiferimentoString, "0", " ")
                            RiferimentoString = LTrim(RiferimentoString)
                            ' A station name made only of zeros becomes nome_non_valido after a
                            ' warning, and the import still continues with that name.
                            If RiferimentoString = "" Then
                                RiferimentoString = "nome_non_valido"
                                MessageBox.Show(TradGlob.Traduci("Il file contiene un nome stazione non valido!", striLingua, "TabMsg"), TradGlob.Traduci("Importa file Leica GSI", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            End If
                            ' Spaces left after LTrim become zeros again, restoring the inner
                            ' zeros that were replaced above.
                            RiferimentoString = Replace(RiferimentoString, " ", "0")
                            ' Defaults for the new station. An 88 word or a description word later
                            ' on this line overwrites HStaz and DescrStaz in the loop below.
                            Libretto.LibStaz(NStazScarica).HStaz = 0
                            Libretto.LibStaz(NStazScarica).DescrStaz = "Stazione"
                            Libretto.LibStaz(NStazScarica).NomeStaz = RiferimentoString.Trim
                            ' Coordinates are reset for the new station, but PuntoGSI.Descriz is
                            ' not. Unless this line has a 71, 72, 79 or 41 word, the station's XYZ
                            ' entry takes the description left by the previous record.
                            PuntoGSI.nome = Trim(RiferimentoString)
                            PuntoGSI.Pos.x = 0
                            PuntoGSI.Pos.y = 0
                            PuntoGSI.Pos.z = 0


                            'recupero il valore dell'altezza strumentale...
                            'identificativo 88

                            For identifica = 0 To estrai(" ", Linea, 0) - 1


                                ' The loop visits StrEstr entries 0 up to one less than the count
                                ' estrai returns for the line split on spaces. Words of two
                                ' characters or fewer are ignored, and the first two characters of
                                ' longer words pick the field; the first word falls into Case
                                ' Else.
                                If StrEstr(identifica).Length > 2 Then
                                    ' se la stringa è maggiore di due...
                                    CodIdent = StrEstr(identifica).Substring(0, 2)

                                    'possibilità di identificazione del comando
                                    Select Case CodIdent

                                        ' Mid(word, 8) skips the first seven characters. Unlike
                                        ' the 84–86 words read from position 7, a sign standing in
                                        ' the seventh place never reaches Val. A blank value
                                        ' counts as 0.
                                        Case "88"
                                            ' abbiamo raggiunto l'identificativo dell'altezza strumentali
                                            ' recupero il valore
                                            Valore_str = Mid(StrEstr(identifica), 8)
                                            If Trim(Valore_str) = "" Then
                                                Valore_str = "0.00"
                                            End If
                                            ValoreLong = Val(Valore_str)

                                            ' The sixth character (index 5) chooses the divisor: 0
                                            ' or any unlisted character divides by DefDist, 6 by
                                            ' ten times it and 8 by a hundred times it. Example
                                            ' with OpAgg1 unchecked and raw 1550: 0 gives 1.55, 6
                                            ' gives 0.155 and 8 gives 0.0155. DefDist * 100 stays
                                            ' within Integer range even at 10000000.
                                            Select Case StrEstr(identifica).Substring(5, 1)
                                                Case "0"
                                                    ValoreLong = ValoreLong / DefDist
                                                Case "6"
                                                    ' ciè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 10)
                                                Case "8"
                                                    ' cioè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 100)
                                                Case Else
                                                    ' cioè non si sono specificati i decimali
                                                    ValoreLong = ValoreLong / DefDist
                                            End Select

                                            ' The height goes to the station just created, the
                                            ' last index of LibStaz.
                                            Libretto.LibStaz(NStazScarica).HStaz = ValoreLong

                                        ' Any of these description words replaces the default
                                        ' Stazione and also becomes the description of the
                                        ' station's XYZ entry. With several such words on one
                                        ' line, the last one wins.
                                        Case "71", "72", "79", "41"

                                            ' abbiamo raggiunto l'identificativo delle descrizioni
                                            ' recupero il valore

                                            Valore_str = Mid(StrEstr(identifica), 8)
                                            If SoloNumeri(Valore_str) Then
                                                Valore_str = Trim(Str(CInt(Val(Valore_str))))
                                            Else
                                                ' Every zero becomes a space before trimming, and the
                                                ' others are turned back. An all-zero value
                                                ' becomes "NN".
                                                Valore_str = Replace(Valore_str, "0", " ")
                                                Valore_str = LTrim(Valore_str)
                                                Valore_str = Replace(Valore_str, " ", "0")
                                                If Valore_str = "" Then
                                                    Valore_str = "NN"
                                                End If
                                            End If

                                            Libretto.LibStaz(NStazScarica).DescrStaz = Valore_str
                                            PuntoGSI.Descriz = Valore_str
                                        ' Mid(word, 7) keeps the seventh character, so a sign
                                        ' reaches Val and coordinates may be negative. For
                                        ' example, '-0000000012345678' gives -12345678, which
                                        ' becomes -12345.678 after dividing by 1000. An empty
                                        ' value reads as 0.000.
                                        Case "84"

                                            ' abbiamo raggiunto l'identificativo delle stazioni
                                            ' recupero il valore
                                            Valore_str = Mid(StrEstr(identifica), 7)
                                            If Valore_str = "" Then
                                                Valore_str = "0.000"
                                            End If
                                            ValoreLong = Val(Valore_str)


                                            Select Case StrEstr(identifica).Substring(5, 1)
                                                Case "0"
                                                    ValoreLong = ValoreLong / DefDist
                                                Case "6"
                                                    ' ciè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 10)
                                                Case "8"
                                                    ' cioè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 100)
                                                Case Else
                                                    ' cioè non si sono specificati i decimali
                                                    ValoreLong = ValoreLong / DefDist
                                            End Select
                                            ' The scaled 84 value becomes x of the station point.
                                            ' It is stored only in LibXYZ, never in LibStaz.
                                            PuntoGSI.Pos.x = ValoreLong


                                        ' The 85 word fills y using the same reading as 84: a
                                        ' signed value from position 7 and the divisor chosen by
                                        ' the sixth character.
                                        Case "85"

                                            ' abbiamo raggiunto l'identificativo delle stazioni
                                            ' recupero il valore
                                            Valore_str = Mid(StrEstr(identifica), 7)

                                            If Valore_str = "" Then
                                                Valore_str = "0.000"
                                            End If

                                            ValoreLong = Val(Valore_str)


                                            Select Case StrEstr(identifica).Substring(5, 1)
                                                Case "0"
                                                    ValoreLong = ValoreLong / DefDist
                                                Case "6"
                                                    ' ciè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 10)
                                                Case "8"
                                                    ' cioè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 100)
                                                Case Else
                                                    ' cioè non si sono specificati i decimali
                                                    ValoreLong = ValoreLong / DefDist
                                            End Select
                                            PuntoGSI.Pos.y = ValoreLong


                                        ' The 86 word fills z the same way.
                                        Case "86"

                                            ' abbiamo raggiunto l'identificativo delle stazioni
                                            ' recupero il valore
                                            Valore_str = Mid(StrEstr(identifica), 7)

                                            If Valore_str = "" Then
                                                Valore_str = "0.000"
                                            End If

                                            ValoreLong = Val(Valore_str)


                                            Select Case StrEstr(identifica).Substring(5, 1)
                                                Case "0"
                                                    ValoreLong = ValoreLong / DefDist
                                                Case "6"
                                                    ' ciè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 10)
                                                Case "8"
                                                    ' cioè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 100)
                                                Case Else
                                                    ' cioè non si sono specificati i decimali
                                                    ValoreLong = ValoreLong / DefDist
                                            End Select
                                            PuntoGSI.Pos.z = ValoreLong

                                        Case Else
                                    End Select
                                End If
                            Next

                            ' With OpAgg2 checked the station is also listed as a known point, but
                            ' only when at least one coordinate is non-zero. A station at exactly
                            ' 0, 0, 0, or one without coordinate words, is left out of LibXYZ.
                            ' CodePtoRil is the upper-cased description.
                            If OpAgg2.Checked Then
                                If PuntoGSI.Pos.x <> 0 Or PuntoGSI.Pos.y <> 0 Or PuntoGSI.Pos.z <> 0 Then
                                    NPuntiXYZScarica += 1
                                    ReDim Preserve Libretto.LibXYZ(NPuntiXYZScarica)
                                    Libretto.LibXYZ(NPuntiXYZScarica).NomePtoRil = PuntoGSI.nome
                                    Libretto.LibXYZ(NPuntiXYZScarica).PosPtoRil = PuntoGSI.Pos
                                    Libretto.LibXYZ(NPuntiXYZScarica).DescrPtoRil = PuntoGSI.Descriz
                                    Libretto.LibXYZ(NPuntiXYZScarica).CodePtoRil = PuntoGSI.Descriz.ToUpper
                                End If
                            End If

                        ' Observation record. It needs a current station, or at least one XYZ
                        ' point that can become the station. Both counters are checked before
                        ' anything is written.
                        Case "21"
                            ' è il punto noto


                            ' devo verificare che c'è già stato almeno una stazione...

                            If NStazScarica = 0 And NPuntiXYZScarica = 0 Then
                                ' cioè sono partito con un comando non consono, diverso dalla stazione di partenza
                                MessageBox.Show(TradGlob.Traduci("Impossibile memorizzare un punto senza prima aver definito una stazione. Il file GSI contiene degli errori, ripetere la procedura di scarico con attenzione.", striLingua, "TabMsg"), TradGlob.Traduci("Errore sul file", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                ' The reader is closed before this early return because the close
                                ' after the loop is never reached.
                                LeggiFile.Close()
                                LeggiFile.Dispose()
                                Return False
                            End If

                            ' NPuntiXYZScarica grows only when OpAgg2 is checked, so without that
                            ' option an observation before any station always ends in the error
                            ' above. With it, the last XYZ point becomes the station.
                            If NStazScarica = 0 And NPuntiXYZScarica > 0 Then
                                ' cioè è la prima stazione che viene scaricata o comunque che non ci sono, settata sull'utimo punto...
                                MessageBox.Show(TradGlob.Traduci("La stazione di partenza viene definita sull'ultimo punto noto trovato nel file. Attenzione: l'altezza strumentale sarà posta a zero (0).", striLingua, "TabMsg"), TradGlob.Traduci("Prima stazione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                NStazScarica = NStazScarica + 1
                                NumRigaOss = 0
                                ReDim Preserve Libretto.LibStaz(NStazScarica)
                                ReDim Preserve Libretto.LibStaz(NStazScarica).NomePtoRil(NumRigaOss)


                                ' The implicit station takes the name and description of the last
                                ' LibXYZ entry with HStaz 0. Its coordinates stay in LibXYZ, and
                                ' an 88 word on this line can still set HStaz.
                                Libretto.LibStaz(NStazScarica).NomeStaz = Libretto.LibXYZ(NPuntiXYZScarica).NomePtoRil
                                Libretto.LibStaz(NStazScarica).HStaz = 0
                                Libretto.LibStaz(NStazScarica).DescrStaz = Libretto.LibXYZ(NPuntiXYZScarica).DescrPtoRil

                            End If

                            ' The observation index grows before the arrays are resized, so the
                            ' new row is NumRigaOss.
                            NumRigaOss = NumRigaOss + 1

                            ' All seven per-observation arrays are resized together so that one
                            ' index addresses one observation across them.
                            ReDim Preserve Libretto.LibStaz(NStazScarica).NomePtoRil(NumRigaOss)
                            ReDim Preserve Libretto.LibStaz(NStazScarica).AzimPtoRil(NumRigaOss)
                            ReDim Preserve Libretto.LibStaz(NStazScarica).ZenPtoRil(NumRigaOss)
                            ReDim Preserve Libretto.LibStaz(NStazScarica).HPrPtoRil(NumRigaOss)
                            ReDim Preserve Libretto.LibStaz(NStazScarica).DistPtoRil(NumRigaOss)
                            ReDim Preserve Libretto.LibStaz(NStazScarica).DescrPtoRil(NumRigaOss)
                            ReDim Preserve Libretto.LibStaz(NStazScarica).CodePtoRil(NumRigaOss)
                            'recupero il valori del nome del punto univoco
                            'identifica 11
                            RiferimentoString = Trim(Mid(Linea, 9, 16))
                            ' Same leading-zero stripping as for stations, but an empty name
                            ' becomes non_valido without a message. Zeros are restored only in the
                            ' Else branch, which is the only case that needs them.
                            RiferimentoString = Replace(RiferimentoString, "0", " ")
                            RiferimentoString = LTrim(RiferimentoString)
                            If RiferimentoString = "" Then
                                RiferimentoString = "non_valido"
                            Else
                                RiferimentoString = Replace(RiferimentoString, " ", "0")
                            End If
                            Libretto.LibStaz(NStazScarica).NomePtoRil(NumRigaOss) = Trim(RiferimentoString)
                            ' The running DescrRil is the default description, and its upper-case
                            ' form the default code. A description word on this line overrides
                            ' both, and the code then keeps the word's own case.
                            Libretto.LibStaz(NStazScarica).DescrPtoRil(NumRigaOss) = DescrRil
                            Libretto.LibStaz(NStazScarica).CodePtoRil(NumRigaOss) = DescrRil.ToUpper


                            ' PuntoGSI is rebuilt for this point with zero coordinates, so only
                            ' 81–83 words on this same line can make it eligible for LibXYZ.
                            PuntoGSI.nome = Trim(RiferimentoString)
                            PuntoGSI.Pos.x = 0
                            PuntoGSI.Pos.y = 0
                            PuntoGSI.Pos.z = 0
                            PuntoGSI.Descriz = DescrRil ' Cioè è il collegamento con il punto precedemente importato.............


                            For identifica = 0 To estrai(" ", Linea, 0) - 1

                                If StrEstr(identifica).Length > 2 Then
                                    ' se la stringa è maggiore di due...
                                    CodIdent = StrEstr(identifica).Substring(0, 2)

                                    'possibilità di identificazione del comando
                                    Select Case CodIdent

                                        ' Angles use Mid(word, 8) and DefAngolo alone, with no
                                        ' look at the sixth character. With OpAgg1 unchecked, raw
                                        ' 9000000 gives 9000000 / 100000 = 90.
                                        Case "21"
                                            ' abbiamo raggiunto l'identificativo
                                            ' recupero il valore
                                            Valore_str = Mid(StrEstr(identifica), 8)
                                            ValoreLong = Val(Valore_str)

                                            ValoreLong = ValoreLong / DefAngolo

                                            Libretto.LibStaz(NStazScarica).AzimPtoRil(NumRigaOss) = ValoreLong

                                        Case "22"
                                            ' abbiamo raggiunto l'identificativo
                                            ' recupero il valore
                                            Valore_str = Mid(StrEstr(identifica), 8)
                                            ValoreLong = Val(Valore_str)

                                            ValoreLong = ValoreLong / DefAngolo
                                            ' Stored in ZenPtoRil at the same row as the 21 value
                                            ' of this line.
                                            Libretto.LibStaz(NStazScarica).ZenPtoRil(NumRigaOss) = ValoreLong

                                        ' The distance skips the seventh character like the angles
                                        ' but applies the sixth-character divisor. An empty value
                                        ' gives Val 0, so no explicit default is needed.
                                        Case "31"
                                            ' abbiamo raggiunto l'identificativo
                                            ' recupero il valore
                                            Valore_str = Mid(StrEstr(identifica), 8)
                                            ValoreLong = Val(Valore_str)
                                            Select Case StrEstr(identifica).Substring(5, 1)
                                                Case "0"
                                                    ValoreLong = ValoreLong / DefDist
                                                Case "6"
                                                    ' ciè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 10)
                                                Case "8"
                                                    ' cioè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 100)
                                                Case Else
                                                    ' cioè non si sono specificati i decimali
                                                    ValoreLong = ValoreLong / DefDist
                                            End Select

                                            Libretto.LibStaz(NStazScarica).DistPtoRil(NumRigaOss) = ValoreLong

                                        ' The target height keeps the seventh character, so a sign
                                        ' reaches Val, and it uses the sixth-character divisor.
                                        Case "87"
                                            ' abbiamo raggiunto l'identificativo
                                            ' recupero il valore
                                            Valore_str = Mid(StrEstr(identifica), 7)
                                            If Valore_str = "" Then
                                                Valore_str = "0.00"
                                            End If
                                            ValoreLong = Val(Valore_str)

                                            Select Case StrEstr(identifica).Substring(5, 1)
                                                Case "0"
                                                    ValoreLong = ValoreLong / DefDist
                                                Case "6"
                                                    ' ciè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 10)
                                                Case "8"
                                                    ' cioè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 100)
                                                Case Else
                                                    ' cioè non si sono specificati i decimali
                                                    ValoreLong = ValoreLong / DefDist
                                            End Select

                                            Libretto.LibStaz(NStazScarica).HPrPtoRil(NumRigaOss) = ValoreLong


                                        ' A description word updates the row's description and
                                        ' code and PuntoGSI.Descriz. The SoloNumeri and
                                        ' zero-stripping rules are the same as for the 41 line.
                                        Case "71", "72", "79", "41"
                                            ' abbiamo raggiunto l'identificativo

                                            ' recupero il valore
                                            Valore_str = Mid(StrEstr(identifica), 8)
                                            If SoloNumeri(Valore_str) Then
                                                Valore_str = Trim(Str(CInt(Val(Valore_str))))
                                            Else
                                                Valore_str = Replace(Valore_str, "0", " ")
                                                Valore_str = LTrim(Valore_str)
                                                Valore_str = Replace(Valore_str, " ", "0")
                                                If Valore_str = "" Then
                                                    Valore_str = "NN"
                                                End If
                                            End If

                                            Libretto.LibStaz(NStazScarica).DescrPtoRil(NumRigaOss) = Valore_str
                                            Libretto.LibStaz(NStazScarica).CodePtoRil(NumRigaOss) = Valore_str
                                            PuntoGSI.Descriz = Valore_str

                                        ' The 81, 82 and 83 words fill x, y and z of PuntoGSI
                                        ' only. Nothing in LibStaz receives them, so they matter
                                        ' only for LibXYZ.
                                        Case "81"
                                            ' abbiamo raggiunto l'identificativo
                                            Valore_str = Mid(StrEstr(identifica), 7)
                                            If Valore_str = "" Then
                                                Valore_str = "0.000"
                                            End If
                                            ValoreLong = Val(Valore_str)

                                            Select Case StrEstr(identifica).Substring(5, 1)
                                                Case "0"
                                                    ValoreLong = ValoreLong / DefDist
                                                Case "6"
                                                    ' ciè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 10)
                                                Case "8"
                                                    ' cioè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 100)
                                                Case Else
                                                    ' cioè non si sono specificati i decimali
                                                    ValoreLong = ValoreLong / DefDist
                                            End Select
                                            PuntoGSI.Pos.x = ValoreLong

                                        Case "82"
                                            ' abbiamo raggiunto l'identificativo
                                            ' recupero il valore
                                            Valore_str = Mid(StrEstr(identifica), 7)
                                            If Valore_str = "" Then
                                                Valore_str = "0.000"
                                            End If
                                            ValoreLong = Val(Valore_str)


                                            Select Case StrEstr(identifica).Substring(5, 1)
                                                Case "0"
                                                    ValoreLong = ValoreLong / DefDist
                                                Case "6"
                                                    ' ciè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 10)
                                                Case "8"
                                                    ' cioè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 100)
                                                Case Else
                                                    ' cioè non si sono specificati i decimali
                                                    ValoreLong = ValoreLong / DefDist
                                            End Select
                                            PuntoGSI.Pos.y = ValoreLong

                                        Case "83"
                                            ' abbiamo raggiunto l'identificativo
                                            Valore_str = Mid(StrEstr(identifica), 7)

                                            If Valore_str = "" Then
                                                Valore_str = "0.000"
                                            End If
                                            ValoreLong = Val(Valore_str)

                                            Select Case StrEstr(identifica).Substring(5, 1)
                                                Case "0"
                                                    ValoreLong = ValoreLong / DefDist
                                                Case "6"
                                                    ' ciè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 10)
                                                Case "8"
                                                    ' cioè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 100)
                                                Case Else
                                                    ' cioè non si sono specificati i decimali
                                                    ValoreLong = ValoreLong / DefDist
                                            End Select
                                            PuntoGSI.Pos.z = ValoreLong

                                        ' An 88 word on an observation line sets HStaz of the
                                        ' current station, overwriting any value from its 84 line
                                        ' or an earlier observation.
                                        Case "88"
                                            ' abbiamo raggiunto l'identificativo delle stazioni
                                            ' recupero il valore
                                            Valore_str = Mid(StrEstr(identifica), 8)

                                            If Trim(Valore_str) = "" Then
                                                Valore_str = "0.00"
                                            End If

                                            ValoreLong = Val(Valore_str)


                                            Select Case StrEstr(identifica).Substring(5, 1)
                                                Case "0"
                                                    ValoreLong = ValoreLong / DefDist
                                                Case "6"
                                                    ' ciè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 10)
                                                Case "8"
                                                    ' cioè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 100)
                                                Case Else
                                                    ' cioè non si sono specificati i decimali
                                                    ValoreLong = ValoreLong / DefDist
                                            End Select

                                            Libretto.LibStaz(NStazScarica).HStaz = ValoreLong

                                        Case Else
                                            ' questo è un dato non valido, non ci deve essere
                                    End Select
                                End If
                            Next

                            ' The observed point joins LibXYZ under the same OpAgg2 and non-zero
                            ' rule as stations. Its description is the last value PuntoGSI.Descriz
                            ' received.
                            If OpAgg2.Checked Then
                                If PuntoGSI.Pos.x <> 0 Or PuntoGSI.Pos.y <> 0 Or PuntoGSI.Pos.z <> 0 Then
                                    NPuntiXYZScarica += 1
                                    ReDim Preserve Libretto.LibXYZ(NPuntiXYZScarica)
                                    Libretto.LibXYZ(NPuntiXYZScarica).NomePtoRil = PuntoGSI.nome
                                    Libretto.LibXYZ(NPuntiXYZScarica).PosPtoRil = PuntoGSI.Pos
                                    Libretto.LibXYZ(NPuntiXYZScarica).DescrPtoRil = PuntoGSI.Descriz
                                    Libretto.LibXYZ(NPuntiXYZScarica).CodePtoRil = PuntoGSI.Descriz.ToUpper
                                End If

                            End If

                        ' Coordinate-only record. It never touches LibStaz, so it is accepted
                        ' before any station, and a following 21 line may turn its LibXYZ entry
                        ' into the first station.
                        Case "81"
                            ' è il caso in cui le coordinate dei punti sono sviluppate su due linee....

                            ' recupero il valori del nome del punto univoco
                            ' identifica 11
                            RiferimentoString = Trim(Mid(Linea, 9, 16))
                            RiferimentoString = Replace(RiferimentoString, "0", " ")
                            RiferimentoString = LTrim(RiferimentoString)
                            If RiferimentoString = "" Then
                                RiferimentoString = "non_valido"
                            Else
                                RiferimentoString = Replace(RiferimentoString, " ", "0")
                            End If

                            PuntoGSI.nome = Trim(RiferimentoString)
                            PuntoGSI.Pos.x = 0
                            PuntoGSI.Pos.y = 0
                            PuntoGSI.Pos.z = 0
                            ' The running description is the default until a description word on
                            ' this line replaces it.
                            PuntoGSI.Descriz = DescrRil ' Cioè è il collegamento con il punto precedemente importato.............


                            For identifica = 0 To estrai(" ", Linea, 0) - 1

                                If StrEstr(identifica).Length > 2 Then
                                    ' se la stringa è maggiore di due...
                                    CodIdent = StrEstr(identifica).Substring(0, 2)

                                    'possibilità di identificazione del comando
                                    Select Case CodIdent

                                        ' Unlike the other branches, a 41 word is not read here.
                                        ' Only 71, 72 and 79 replace the DescrRil default.
                                        Case "71", "72", "79"
                                            ' abbiamo raggiunto l'identificativo
                                            ' recupero il valore
                                            Valore_str = Mid(StrEstr(identifica), 8)
                                            If SoloNumeri(Valore_str) Then
                                                Valore_str = Trim(Str(CInt(Val(Valore_str))))
                                            Else
                                                Valore_str = Replace(Valore_str, "0", " ")
                                                Valore_str = LTrim(Valore_str)
                                                Valore_str = Replace(Valore_str, " ", "0")
                                                If Valore_str = "" Then
                                                    Valore_str = "NN"
                                                End If
                                            End If
                                            PuntoGSI.Descriz = Valore_str

                                        ' Coordinates follow the same signed reading from position
                                        ' 7 and the same sixth-character divisor as the other
                                        ' coordinate words.
                                        Case "81"
                                            ' abbiamo raggiunto l'identificativo
                                            Valore_str = Mid(StrEstr(identifica), 7)
                                            If Valore_str = "" Then
                                                Valore_str = "0.000"
                                            End If
                                            ValoreLong = Val(Valore_str)

                                            Select Case StrEstr(identifica).Substring(5, 1)
                                                Case "0"
                                                    ValoreLong = ValoreLong / DefDist
                                                Case "6"
                                                    ' ciè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 10)
                                                Case "8"
                                                    ' cioè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 100)
                                                Case Else
                                                    ' cioè non si sono specificati i decimali
                                                    ValoreLong = ValoreLong / DefDist
                                            End Select
                                            PuntoGSI.Pos.x = ValoreLong


                                        Case "82"
                                            ' abbiamo raggiunto l'identificativo
                                            ' recupero il valore
                                            Valore_str = Mid(StrEstr(identifica), 7)
                                            If Valore_str = "" Then
                                                Valore_str = "0.000"
                                            End If
                                            ValoreLong = Val(Valore_str)


                                            Select Case StrEstr(identifica).Substring(5, 1)
                                                Case "0"
                                                    ValoreLong = ValoreLong / DefDist
                                                Case "6"
                                                    ' ciè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 10)
                                                Case "8"
                                                    ' cioè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 100)
                                                Case Else
                                                    ' cioè non si sono specificati i decimali
                                                    ValoreLong = ValoreLong / DefDist
                                            End Select
                                            PuntoGSI.Pos.y = ValoreLong

                                        Case "83"
                                            ' abbiamo raggiunto l'identificativo
                                            Valore_str = Mid(StrEstr(identifica), 7)

                                            If Valore_str = "" Then
                                                Valore_str = "0.000"
                                            End If
                                            ValoreLong = Val(Valore_str)

                                            Select Case StrEstr(identifica).Substring(5, 1)
                                                Case "0"
                                                    ValoreLong = ValoreLong / DefDist
                                                Case "6"
                                                    ' ciè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 10)
                                                Case "8"
                                                    ' cioè si sono trascurate delle cifre decimali
                                                    ValoreLong = ValoreLong / (DefDist * 100)
                                                Case Else
                                                    ' cioè non si sono specificati i decimali
                                                    ValoreLong = ValoreLong / DefDist
                                            End Select
                                            PuntoGSI.Pos.z = ValoreLong

                                        Case Else
                                    End Select
                                End If
                            Next

                            ' Without OpAgg2 this branch stores nothing at all. With it, all-zero
                            ' coordinates are still skipped.
                            If OpAgg2.Checked Then
                                If PuntoGSI.Pos.x <> 0 Or PuntoGSI.Pos.y <> 0 Or PuntoGSI.Pos.z <> 0 Then
                                    NPuntiXYZScarica += 1
                                    ReDim Preserve Libretto.LibXYZ(NPuntiXYZScarica)
                                    Libretto.LibXYZ(NPuntiXYZScarica).NomePtoRil = PuntoGSI.nome
                                    Libretto.LibXYZ(NPuntiXYZScarica).PosPtoRil = PuntoGSI.Pos
                                    Libretto.LibXYZ(NPuntiXYZScarica).DescrPtoRil = PuntoGSI.Descriz
                                    Libretto.LibXYZ(NPuntiXYZScarica).CodePtoRil = PuntoGSI.Descriz.ToUpper
                                End If

                            End If
                        ' Code record: only its 41 words are read, each replacing DescrRil, which
                        ' becomes the default description for later 21 and 81 lines. Nothing is
                        ' stored in Libretto here.
                        Case "42"
                            ' sono i riferimenti di codice


                            For identifica = 0 To estrai(" ", Linea, 0) - 1

                                If StrEstr(identifica).Length > 2 Then
                                    CodIdent = StrEstr(identifica).Substring(0, 2)

                                    Select Case CodIdent

                                        Case "41"
                                            Valore_str = Mid(StrEstr(identifica), 8)
                                            If SoloNumeri(Valore_str) Then
                                                Valore_str = Trim(Str(CInt(Val(Valore_str))))
                                            Else
                                                Valore_str = Replace(Valore_str, "0", " ")
                                                Valore_str = LTrim(Valore_str)
                                                Valore_str = Replace(Valore_str, " ", "0")
                                                If Valore_str = "" Then
                                                    Valore_str = "NN"
                                                End If
                                            End If
                                            ' With several 41 words on one line, the last one
                                            ' becomes the running description.
                                            DescrRil = Valore_str
                                        Case Else

                                    End Select
                                End If
                            Next
                    End Select
                End If
            Loop
        Catch ex As Exception
            ' Any exception raised inside the loop ends here. The message carries ex.Message, the
            ' reader is closed and False is returned. Libretto keeps the entries written so far,
            ' and its header fields are not updated.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            LeggiFile.Close()
            Return False
        End Try
        ' Header fields are set only after the whole file was read without an exception.
        Libretto.Titolo = StrDescrAcq
        Libretto.Annotazioni = "Importazione Leica GSI codifica a 16 caratteri"
        ' DataOra holds the current time as day/month/year followed by 24-hour hours:minutes.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        ' Closed and disposed here on the normal path, since the early returns close the reader
        ' themselves.
        LeggiFile.Close()
        LeggiFile.Dispose()

        ' A file that yields no station and no XYZ point is rejected. The header fields above have
        ' already been written by then.
        If NStazScarica = 0 And NGPSScarica = 0 And NPuntiScarica = 0 And NAllinScarica = 0 And NPuntiXYZScarica = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        ' True means at least one station or, with OpAgg2 checked, at least one XYZ point was
        ' stored.
        Return True
    End Function

End Class
