' Two importers on the ThImport form read a surveying instrument file line by line and fill the
' shared Libretto structure: stations go into LibStaz, each with parallel arrays for its observed
' points, and points with coordinates go into LibXYZ. Each one first shrinks Libretto's arrays to
' a single slot 0 that stays unused, so stations and points are numbered from 1, and grows the
' arrays with ReDim Preserve as records arrive. Both call estrai to split a line into the shared
' StrEstr array and use its return value as the word count. The Leica/Wild reader keys on
' two-digit GSI word codes, and the Nikon reader keys on the first comma-separated field. Either
' returns False after a message on an exception, on a user stop, or when nothing was imported;
' otherwise it stamps title, notes and date and returns True.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Windows.Forms
Imports System.IO
Imports Thread = System.Threading.Thread
Imports System.Math
Imports ProgressBar = System.Windows.Forms.ProgressBar
Imports Newtonsoft.Json.Linq
Imports MediaDevices
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads a GSI file with 8-character data words. "41" lines open a station or set values
    ''' carried forward, and each "11" line adds one observed point to the current station. A point
    ''' can also go into LibXYZ when it carries coordinates.
    ''' </summary>
    Private Function Importa_Leica_Wild_wld(ByVal FileStrum As String) As Boolean

        Dim i, nco, PuntoI, PuntoT As Short
        Dim temp2 As String
        Dim Pto As PuntoTopo
        ' Reflector height from the last "41...22" line, in units divided by 1000; each later "11"
        ' point takes this value until another such line arrives.
        Dim tmpnum As Single
        ' IngressoPerStaz is both the station count and the index of the current station; nco is
        ' that station's point count.
        Dim IngressoPerStaz, IngressoPerAgg As Short
        Dim IngressoPerEsp, IngressoPerPuntiX As Short
        Dim rc As Integer
        Dim z As Double
        Dim DescrStaz, Descr As String

        Dim nsum As Short

        IngressoPerStaz = 0
        IngressoPerPuntiX = 0
        IngressoPerEsp = 0
        IngressoPerAgg = 0
        ' PuntoT, PuntoI and IngressoPerEsp are never raised in this function, so the final
        ' emptiness test rests on the station and XYZ counts.
        PuntoT = 0

        ' Slot 0 of every array is a placeholder, so the first real entry lands at index 1 after
        ' each "+= 1".
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Pto.nome = ""
        Pto.Descriz = ""

        Descr = "Leica/Wild formato wld (GSI)"
        ' DescrStaz is not reassigned in this function, so every point starts with the description
        ' "nn" unless a "71" or "79" word replaces it.
        DescrStaz = "nn"

        Dim LineaLetta As String
        Dim Rigo As StreamReader =
            New StreamReader(FileStrum, GetFileEncoding(FileStrum))

        Dim nLeidor As String

        Try
            Do Until Rigo.EndOfStream = True
                'Stazione, misure angolari

                LineaLetta = Rigo.ReadLine
                ' A line shorter than a whole first word (fifteen characters, as Substring(7, 8)
                ' of a "41" line needs) carries no record and is skipped.
                If LineaLetta.Length < 15 Then Continue Do
                ' The first two characters are the word index of the line's first word and select
                ' the record type.
                Dim LeidorCODE As String = LineaLetta.Substring(0, 2)
                Select Case LeidorCODE

                    Case "41"
                        'Riservato nuova stazione
                        nLeidor = LineaLetta.Substring(7, 8)
                        ' Strips leading zeros but keeps inner ones: "00000032" becomes "
                        ' 32", then "32"; "00000302" ends as "302".
                        nLeidor = nLeidor.Replace("0", " ")
                        nLeidor = nLeidor.TrimStart
                        nLeidor = nLeidor.Replace(" ", "0")
                        Select Case nLeidor
                            ' Subtype 32 opens a new station. Its per-point arrays restart at
                            ' index 0, and points fill from index 1.
                            Case "32"
                                'Nuova stazione
                                IngressoPerStaz += 1
                                nco = 0
                                ReDim Preserve Libretto.LibStaz(IngressoPerStaz)
                                ReDim Preserve Libretto.LibStaz(IngressoPerStaz).NomePtoRil(nco)
                                Libretto.LibStaz(IngressoPerStaz).HStaz = 0
                                Libretto.LibStaz(IngressoPerStaz).DescrStaz = "Stazione"
                                ' "ERR" stays as the name only if no "42" word follows on the same
                                ' line.
                                Libretto.LibStaz(IngressoPerStaz).NomeStaz = "ERR"
                                Pto.nome = "ERR"
                                ' estrai fills StrEstr with the space-separated words of the line
                                ' and returns how many there are; the loop reads only that many.
                                nsum = estrai(" ", LineaLetta, 0)
                                For i = 0 To nsum - 1
                                    ' Words of two characters or fewer hold no data and are
                                    ' skipped, which also keeps Substring(0, 2) in range.
                                    If StrEstr(i).Length > 2 Then
                                        Select Case StrEstr(i).Substring(0, 2)
                                            Case "42"
                                                'numero stazione
                                                temp2 = Mid(StrEstr(i), 7)
                                                If Trim(temp2) = "" Then temp2 = "1000"
                                                z = Val(temp2)
                                                ' Val reads a name with letters such as "+0000A12"
                                                ' as 0. The name then becomes the text with every
                                                ' zero removed, so "+0000A12" gives "+A12". A
                                                ' numeric name drops its leading zeros: "+00000015"
                                                ' gives 15.
                                                If z = 0 Then
                                                    Libretto.LibStaz(IngressoPerStaz).NomeStaz = temp2.Replace("0", "")
                                                Else
                                                    Libretto.LibStaz(IngressoPerStaz).NomeStaz = z.ToString.Trim
                                                End If
                                            Case "43"
                                                'Helevation of transit
                                                temp2 = Mid(StrEstr(i), 7)
                                                If Trim(temp2) = "" Then temp2 = "0.00"
                                                z = Val(temp2)
                                                ' Height in thousandths: "+00001550" gives 1550 /
                                                ' 1000 = 1.55.
                                                z = z / 1000
                                                Libretto.LibStaz(IngressoPerStaz).HStaz = z
                                        End Select
                                    End If
                                Next

                            Case "22"
                                ' Every word of the line passes through this loop, so tmpnum ends
                                ' with the value of the last word longer than two characters.
                                nsum = estrai(" ", LineaLetta, 0)
                                For i = 0 To nsum - 1
                                    If StrEstr(i).Length > 2 Then
                                        'Puntamento
                                        temp2 = Mid(StrEstr(i), 7)
                                        If Trim(temp2) = "" Then temp2 = "0.00"
                                        z = Val(temp2)
                                        tmpnum = z / 1000
                                    End If
                                Next

                            Case "12" 'Nomi associati al punto successivo
                                nsum = estrai(" ", LineaLetta, 0)
                                For i = 0 To nsum - 1
                                    If StrEstr(i).Length > 2 Then
                                        ' Mid from position 8 skips the sign and keeps only the 8
                                        ' data characters.
                                        temp2 = Mid(StrEstr(i), 8)
                                        rc = Val(temp2)
                                        ' A numeric value such as "00000205" becomes "205" through
                                        ' Val and Str.
                                        If rc <> 0 Then
                                            temp2 = Trim(Str(rc))
                                        Else
                                            ' A non-numeric value keeps its text with leading
                                            ' zeros removed, and an all-zero value becomes "NN".
                                            ' The result is written to the current station's
                                            ' description, which is slot 0 if no station has been
                                            ' opened yet.
                                            temp2 = Replace(temp2, "0", " ")
                                            temp2 = LTrim(temp2)
                                            temp2 = Replace(temp2, " ", "0")
                                            If temp2 = "" Then temp2 = "NN"
                                        End If
                                        'Origine dati
                                        Libretto.LibStaz(IngressoPerStaz).DescrStaz = temp2
                                    End If
                                Next
                        End Select
                    Case "11"

                        ' A point before any station or coordinate point lets the user skip the
                        ' line ("Yes") or stop ("No"). Stopping closes the reader and returns
                        ' False, so Libretto is left partly filled.
                        If IngressoPerStaz = 0 And IngressoPerPuntiX = 0 Then
                            If (MessageBox.Show(
                                TradGlob.Traduci(
                                    "Impossibile memorizzare un punto senza prima aver definito una stazione. Continuare l'importazione ?",
                                    striLingua, "TabMsg"),
                                TradGlob.Traduci("Errore sul file", striLingua, "TabMsg"),
                                MessageBoxButtons.YesNo,
                                MessageBoxIcon.Question)) = System.Windows.Forms.DialogResult.Yes Then Continue Do Else _
                                Rigo.Close() : Rigo.Dispose() : Return False
                        End If

                        ' With coordinate points but no station, the last LibXYZ entry becomes a
                        ' station with height 0, so the point can still be stored.
                        If IngressoPerStaz = 0 And IngressoPerPuntiX > 0 Then
                            MessageBox.Show(
                                TradGlob.Traduci(
                                    "La stazione di partenza viene definita sull'ultimo punto noto trovato nel file. Attenzione: l'altezza strumentale sarà posta a zero (0).",
                                    striLingua, "TabMsg"), TradGlob.Traduci("Prima stazione", striLingua, "TabMsg"),
                                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            'Primo punto letto = stazione
                            IngressoPerStaz += 1
                            nco = 0
                            ReDim Preserve Libretto.LibStaz(IngressoPerStaz)
                            ReDim Preserve Libretto.LibStaz(IngressoPerStaz).NomePtoRil(nco)
                            Libretto.LibStaz(IngressoPerStaz).NomeStaz = Libretto.LibXYZ(IngressoPerPuntiX).NomePtoRil
                            Libretto.LibStaz(IngressoPerStaz).HStaz = 0
                            'Numero della stazione
                            Libretto.LibStaz(IngressoPerStaz).DescrStaz = Libretto.LibXYZ(IngressoPerPuntiX).DescrPtoRil
                        End If

                        ' Every per-point array is grown to the same new index, and they must stay
                        ' the same length because they are read by that index.
                        nco += 1
                        'Ridimensiona array per lettura punto 
                        ReDim Preserve Libretto.LibStaz(IngressoPerStaz).NomePtoRil(nco)
                        ReDim Preserve Libretto.LibStaz(IngressoPerStaz).AzimPtoRil(nco)
                        ReDim Preserve Libretto.LibStaz(IngressoPerStaz).ZenPtoRil(nco)
                        ReDim Preserve Libretto.LibStaz(IngressoPerStaz).HPrPtoRil(nco)
                        ReDim Preserve Libretto.LibStaz(IngressoPerStaz).DistPtoRil(nco)
                        ReDim Preserve Libretto.LibStaz(IngressoPerStaz).DescrPtoRil(nco)
                        ReDim Preserve Libretto.LibStaz(IngressoPerStaz).CodePtoRil(nco)

                        'Nome punto
                        temp2 = Trim(Mid(LineaLetta, 8, 8))
                        ' Spaces are trimmed first, then leading zeros are dropped: "00000105"
                        ' gives "105". An all-zero or blank name becomes "non_valido".
                        temp2 = Replace(temp2, "0", " ")
                        temp2 = LTrim(temp2)
                        If temp2 = "" Then
                            temp2 = "non_valido"
                        Else
                            temp2 = Replace(temp2, " ", "0")
                        End If
                        Libretto.LibStaz(IngressoPerStaz).NomePtoRil(nco) = Trim(temp2)
                        'Descrizione (singolo punto)
                        Libretto.LibStaz(IngressoPerStaz).DescrPtoRil(nco) = DescrStaz
                        Libretto.LibStaz(IngressoPerStaz).CodePtoRil(nco) = DescrStaz.ToUpper
                        ' The point takes the height carried from the last "41...22" record, or 0
                        ' if none has appeared yet.
                        Libretto.LibStaz(IngressoPerStaz).HPrPtoRil(nco) = tmpnum

                        Pto.nome = Trim(temp2)
                        Pto.Descriz = DescrStaz
                        ' The coordinates are reset for each point, so only this line's "81"–"83"
                        ' words decide whether it goes into LibXYZ.
                        Pto.Pos.x = 0
                        Pto.Pos.y = 0
                        Pto.Pos.z = 0

                        nsum = estrai(" ", LineaLetta, 0)

                        For i = 0 To nsum - 1
                            ' Each word is read by its two-digit index; unknown indexes are
                            ' ignored.
                            If StrEstr(i).Length > 2 Then
                                temp2 = StrEstr(i).Substring(0, 2)
                                Select Case temp2

                                    Case "21"

                                        'Azimuth
                                        temp2 = Mid(StrEstr(i), 8)
                                        ' The angle has five decimals: "12345678" gives 123.45678.
                                        z = Val(temp2)
                                        z = z / 100000
                                        Libretto.LibStaz(IngressoPerStaz).AzimPtoRil(nco) = z

                                    Case "22"

                                        'Zen
                                        temp2 = Mid(StrEstr(i), 8)
                                        z = Val(temp2)
                                        ' The zenith is scaled the same way as the azimuth:
                                        ' "09000000" gives 90.
                                        z = z / 100000
                                        Libretto.LibStaz(IngressoPerStaz).ZenPtoRil(nco) = z

                                    Case "31"
                                        'distanza
                                        temp2 = Mid(StrEstr(i), 8)
                                        z = Val(temp2)
                                        ' Distance in thousandths: "00012345" gives 12.345.
                                        z = z / 1000
                                        'Distanza
                                        Libretto.LibStaz(IngressoPerStaz).DistPtoRil(nco) = z

                                    ' Either code word sets both description and code for the
                                    ' point, and the same decoding as the "12" subtype applies.
                                    Case "71", "79"
                                        temp2 = Mid(StrEstr(i), 8)
                                        rc = Val(temp2)
                                        If rc <> 0 Then
                                            temp2 = Trim(Str(rc))
                                        Else
                                            temp2 = Replace(temp2, "0", " ")
                                            temp2 = LTrim(temp2)
                                            temp2 = Replace(temp2, " ", "0")
                                            If temp2 = "" Then temp2 = "NN"
                                        End If
                                        Libretto.LibStaz(IngressoPerStaz).DescrPtoRil(nco) = temp2
                                        Libretto.LibStaz(IngressoPerStaz).CodePtoRil(nco) = temp2
                                        'Misto/Punto notabile
                                        Pto.Descriz = temp2

                                    Case "81"
                                        'Prof da est
                                        temp2 = Mid(StrEstr(i), 7)
                                        ' A word shorter than 7 characters makes Mid return an
                                        ' empty string, which falls back to zero. The sign stays
                                        ' in the text, so "-00012500" gives -12.5.
                                        If temp2 = "" Then temp2 = "0.000"
                                        z = Val(temp2)
                                        z = z / 1000
                                        Pto.Pos.x = z

                                    Case "82"
                                        'Prof da est
                                        temp2 = Mid(StrEstr(i), 7)
                                        If temp2 = "" Then temp2 = "0.000"
                                        z = Val(temp2)
                                        z = z / 1000
                                        Pto.Pos.y = z

                                    Case "83"
                                        'Prof da est
                                        temp2 = Mid(StrEstr(i), 7)
                                        If temp2 = "" Then temp2 = "0.000"
                                        z = Val(temp2)
                                        z = z / 1000
                                        Pto.Pos.z = z

                                    ' Unlike the other words, this one overwrites the current
                                    ' station's height rather than setting a value on the point.
                                    Case "88"
                                        'Helevation
                                        temp2 = Mid(StrEstr(i), 8)
                                        If Trim(temp2) = "" Then temp2 = "0.00"
                                        z = Val(temp2)
                                        z = z / 1000
                                        Libretto.LibStaz(IngressoPerStaz).HStaz = z

                                End Select

                            End If
                        Next

                        ' With the option checked, a point goes into LibXYZ only when at least one
                        ' coordinate is non-zero; a point at exactly 0,0,0 is left out.
                        If OpAgg1.Checked = True Then
                            If (Pto.Pos.x <> 0) Or (Pto.Pos.y <> 0) Or (Pto.Pos.z <> 0) Then
                                IngressoPerPuntiX += 1
                                ReDim Preserve Libretto.LibXYZ(IngressoPerPuntiX)
                                Libretto.LibXYZ(IngressoPerPuntiX).NomePtoRil = Pto.nome
                                Libretto.LibXYZ(IngressoPerPuntiX).PosPtoRil = Pto.Pos
                                Libretto.LibXYZ(IngressoPerPuntiX).DescrPtoRil = Pto.Descriz
                                Libretto.LibXYZ(IngressoPerPuntiX).CodePtoRil = Pto.Descriz.ToUpper
                            End If
                        End If
                End Select
            Loop
        Catch Ecc As Exception
            ' Any exception while parsing, such as an index past an array's end, ends the import
            ' with a message and False. Entries already stored stay in Libretto.
            MessageBox.Show(
                TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & Ecc.Message,
                TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Rigo.Close()
            Rigo.Dispose()
            Return False
        End Try

        ' Title, notes and timestamp are set before the emptiness test, so they are written even
        ' when the import then fails.
        Libretto.Titolo = Descr
        Libretto.Annotazioni = "Importazione Leica/Wild GSI codifica a 8 caratteri (TCR 805)"
        Libretto.DataOra = Format(Now(), "dd/MM/yyyy HH:mm")
        Rigo.Close()
        Rigo.Dispose()

        ' A file whose lines all fall outside the handled codes leaves both counters at zero and
        ' is reported as invalid.
        If IngressoPerStaz = 0 And PuntoT = 0 And PuntoI = 0 And IngressoPerEsp = 0 And IngressoPerPuntiX = 0 Then
            MessageBox.Show(
                TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"),
                TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            Return False
        End If


        Return True

    End Function

    ''' <summary>
    ''' Reads a comma-separated file whose first field is the record type. "ST" opens a station;
    ''' "SS", "F1" and "SO" add observations to it; "UP", "MP", "CC" and "RE" add coordinate points.
    ''' Lines of any other type are ignored.
    ''' </summary>
    Private Function Importa_Nikon_raw(ByVal FileStrum As String) As Boolean
        Dim nco, PuntoI, PuntoT As Short
        Dim Line As String
        Dim IngressoPerStaz, IngressoPerAgg As Short
        Dim IngressoPerEsp, IngressoPerPuntiX As Short
        Dim Descr As String
        Dim nsum As Short

        IngressoPerStaz = 0
        IngressoPerPuntiX = 0
        IngressoPerEsp = 0
        IngressoPerAgg = 0

        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)


        Descr = "Nikon raw data format"

        Dim Rigo As New IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))

        Try
            Do Until Rigo.EndOfStream = True
                'Stazione e oggetti
                Line = Rigo.ReadLine.Trim
                ' Lines under 4 characters after trimming are skipped, and blank lines fall here.
                If Line.Length >= 4 Then
                    ' Fields are read by position from StrEstr, and nsum tells whether an optional
                    ' trailing field was present.
                    nsum = estrai(",", Line, 8)

                    Select Case StrEstr(0)

                        ' Field 1 is the station name and field 5 the instrument height. Val
                        ' always reads a period as the decimal point, whatever the system culture.
                        Case "ST"
                            'Nuova stazione
                            IngressoPerStaz += 1
                            ' Restarting nco means the new station's point arrays begin again at
                            ' index 1.
                            nco = 0
                            ReDim Preserve Libretto.LibStaz(IngressoPerStaz)
                            ReDim Preserve Libretto.LibStaz(IngressoPerStaz).NomePtoRil(nco)

                            'Nome stazione
                            Libretto.LibStaz(IngressoPerStaz).NomeStaz = StrEstr(1)
                            'H strumento
                            Libretto.LibStaz(IngressoPerStaz).HStaz = Val(StrEstr(5))
                            Libretto.LibStaz(IngressoPerStaz).DescrStaz = "stazione"

                        Case "SS", "F1", "SO"

                            ' Observations before the first "ST" record are dropped without a
                            ' message.
                            If IngressoPerStaz > 0 Then

                                nco += 1
                                'Ridimensiona array per lettura punto 
                                ReDim Preserve Libretto.LibStaz(IngressoPerStaz).NomePtoRil(nco)
                                ReDim Preserve Libretto.LibStaz(IngressoPerStaz).AzimPtoRil(nco)
                                ReDim Preserve Libretto.LibStaz(IngressoPerStaz).ZenPtoRil(nco)
                                ReDim Preserve Libretto.LibStaz(IngressoPerStaz).HPrPtoRil(nco)
                                ReDim Preserve Libretto.LibStaz(IngressoPerStaz).DistPtoRil(nco)
                                ReDim Preserve Libretto.LibStaz(IngressoPerStaz).DescrPtoRil(nco)
                                ReDim Preserve Libretto.LibStaz(IngressoPerStaz).CodePtoRil(nco)

                                ' Field order: 1 name, 2 target height, 3 distance, 4 azimuth, 5
                                ' zenith.
                                Libretto.LibStaz(IngressoPerStaz).NomePtoRil(nco) = StrEstr(1)
                                Libretto.LibStaz(IngressoPerStaz).DistPtoRil(nco) = Val(StrEstr(3))
                                Libretto.LibStaz(IngressoPerStaz).ZenPtoRil(nco) = Val(StrEstr(5))
                                Libretto.LibStaz(IngressoPerStaz).AzimPtoRil(nco) = Val(StrEstr(4))
                                ' The description is taken from field 7 only when at least 8
                                ' fields were found, and an empty field 7 becomes "nn".
                                If nsum >= 8 Then
                                    If StrEstr(7) = "" Then
                                        StrEstr(7) = "nn"
                                    End If
                                    Libretto.LibStaz(IngressoPerStaz).DescrPtoRil(nco) = StrEstr(7)
                                    Libretto.LibStaz(IngressoPerStaz).CodePtoRil(nco) = StrEstr(7).ToUpper

                                Else

                                    Libretto.LibStaz(IngressoPerStaz).DescrPtoRil(nco) = "nn"
                                    Libretto.LibStaz(IngressoPerStaz).CodePtoRil(nco) = "NN"
                                End If
                                Libretto.LibStaz(IngressoPerStaz).HPrPtoRil(nco) = Val(StrEstr(2))
                            End If
                        ' Coordinate records are kept only with the option checked, and, unlike
                        ' the GSI reader, even at 0,0,0.
                        Case "UP", "MP", "CC", "RE"
                            If OpAgg1.Checked Then
                                IngressoPerPuntiX += 1
                                ReDim Preserve Libretto.LibXYZ(IngressoPerPuntiX)
                                Libretto.LibXYZ(IngressoPerPuntiX).NomePtoRil = StrEstr(1)
                                ' Field 4 is stored as x and field 3 as y, and field 6 supplies
                                ' both description and upper-case code.
                                Libretto.LibXYZ(IngressoPerPuntiX).PosPtoRil.x = Val(StrEstr(4))
                                Libretto.LibXYZ(IngressoPerPuntiX).PosPtoRil.y = Val(StrEstr(3))
                                Libretto.LibXYZ(IngressoPerPuntiX).PosPtoRil.z = Val(StrEstr(5))
                                Libretto.LibXYZ(IngressoPerPuntiX).DescrPtoRil = StrEstr(6)
                                Libretto.LibXYZ(IngressoPerPuntiX).CodePtoRil = StrEstr(6).ToUpper
                            End If
                    End Select
                End If
            Loop
        Catch Ecc As Exception
            ' As in the GSI reader, a parsing exception ends the import with a message and False,
            ' and partial entries remain in Libretto.
            MessageBox.Show(
                TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & Ecc.Message,
                TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Rigo.Close()
            Rigo.Dispose()
            Return False
        End Try

        Libretto.Titolo = Descr
        Libretto.Annotazioni = "Importazione file in formato Nikon raw"
        Libretto.DataOra = Format(Now(), "dd/MM/yyyy HH:mm")
        Rigo.Close()
        Rigo.Dispose()

        ' The result is False when no station and no coordinate point was read, even if the file
        ' contained other record types.
        If IngressoPerStaz = 0 And PuntoT = 0 And PuntoI = 0 And IngressoPerEsp = 0 And IngressoPerPuntiX = 0 Then
            MessageBox.Show(
                TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"),
                TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK,
                MessageBoxIcon.Warning)
            Return False
        End If
        Return True

    End Function

End Class
