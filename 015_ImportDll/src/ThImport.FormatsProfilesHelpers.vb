' Helper routines for the import form: they fill and filter the format list, load the instrument
' list from a tab-separated data file, save, list, delete and apply instrument profiles kept as
' .prf text files, convert angles between sexagesimal text, packed D.MMSS numbers and radians,
' build fixed-width numeric words, find or append stations in Libretto, clean raw instrument
' transfers and detect a file's encoding from its byte order mark. estrai is the common tokenizer:
' it fills the shared StrEstr array, which CaricaStrumenti, DegToRad, TogliSpazi and TogliAPici
' then read, so each caller must use the fields before the next split. FormatoAttivo is a 1-based
' index into ElencoFormati, with 0 meaning none; DeterminaFormatoAttivo and AttivaProfilo set it
' and SalvaProfilo stores it. SalvaProfilo and AttivaProfilo share one line order for profile
' files, and DisattivaControlli and AttivaControlli must bracket any long operation.
Imports System.data.oledb
Imports System.IO
Imports System.math
Imports System.Text
Imports EvreRia.ProgressBarEx
Imports Language
Imports Language.Lingue
Imports System.Threading
Imports MediaDevices
Imports MediaDevices.MediaDevice
Imports System.Data.SQLite
Imports NorbeRix
Imports System.Text.RegularExpressions
Imports System.Drawing.Drawing2D

Imports Newtonsoft

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds ListFormat from ElencoFormati, skipping slot 0 and unnamed entries. A format is
    ''' listed when its lowercased name contains Filtro, so Filtro must already be lowercase; the
    ''' value "tutte" lists every named format. Because unnamed entries are skipped, list position i
    ''' matches ElencoFormati(i+1) only when no earlier slot has an empty name.
    ''' </summary>
    Private Sub PopolaListaFormati(ByVal Filtro As String)
        Dim d As Short

        ListFormat.Items.Clear()
        For d = 1 To ElencoFormati.GetUpperBound(0)
            If ElencoFormati(d).NomeFormato <> "" AndAlso (ElencoFormati(d).NomeFormato.ToLower.IndexOf(Filtro) >= 0 Or Filtro = "tutte") Then
                ListFormat.Items.Add(ElencoFormati(d).NomeFormato)
            End If
        Next

        SelezionaFormatoAttivo()
    End Sub

    ''' <summary>
    ''' Sorts ElencoFormati in place by name, using StriTemp as the key array of Array.Sort(keys,
    ''' items). Slot 0 keeps a Nothing key, which the default comparer orders before any string, so
    ''' the unused slot 0 stays ahead of the named entries. Positions change, so an index held in
    ''' FormatoAttivo has to be found again by name afterwards, for example with
    ''' DeterminaFormatoAttivo.
    ''' </summary>
    Private Sub OrdinaFormati()
        Dim d As Short
        Dim StriTemp(ElencoFormati.GetUpperBound(0)) As String

        For d = 1 To StriTemp.GetUpperBound(0)
            StriTemp(d) = ElencoFormati(d).NomeFormato
        Next d

        Array.Sort(StriTemp, ElencoFormati)

    End Sub

    ''' <summary>
    ''' Loads instruments from strumenti.dat under the common application data folder. The first
    ''' line is skipped as a header; each later line is kept only if it splits on tabs into at least
    ''' 12 fields, and kept lines fill ElencoStrumenti from index 1 upward. Numeric fields go
    ''' through Convert, which raises an exception on non-numeric text that is not caught here. If
    ''' the file is missing, NumStru stays 0 and ListStrum ends up empty.
    ''' </summary>
    Private Sub CaricaStrumenti()
        Dim FilePath As String
        Dim Stri As String
        Dim d As Short
        Dim NumStru As Short

        FilePath = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\DrasanexN\Strumenti\strumenti.dat"

        Dim myEncoding = Encoding.Default

        If System.IO.File.Exists(FilePath) Then
            Using Reader As New System.IO.StreamReader(FilePath, myEncoding)
                Stri = Reader.ReadLine
                NumStru = 0
                Do While Not Reader.EndOfStream
                    ' legge una sola riga
                    Stri = Reader.ReadLine
                    ' With ne = 0, estrai returns the real field count without padding, so this
                    ' test both splits the line into StrEstr and counts its fields.
                    If estrai(vbTab, Stri, 0) >= 12 Then


                        NumStru += 1

                        ' ReDim Preserve grows the array by one slot per kept line and keeps the
                        ' earlier entries; slot 0 is never filled.
                        ReDim Preserve ElencoStrumenti(NumStru)

                        ElencoStrumenti(NumStru).Nome = StrEstr(0)
                        ElencoStrumenti(NumStru).Baud = Convert.ToInt32(StrEstr(1))
                        ElencoStrumenti(NumStru).BitDati = Convert.ToInt16(StrEstr(2))
                        ElencoStrumenti(NumStru).BitStop = Convert.ToSingle(StrEstr(3))
                        ElencoStrumenti(NumStru).Parity = StrEstr(4)
                        ElencoStrumenti(NumStru).EndRiga = StrEstr(5)
                        ElencoStrumenti(NumStru).StartFile = StrEstr(6)
                        ElencoStrumenti(NumStru).EndFile = StrEstr(7)
                        ElencoStrumenti(NumStru).idFormato = Convert.ToInt16(StrEstr(8))
                        ' For the three handshake flags only the exact text "1" means True;
                        ' anything else, including "True", gives False.
                        If StrEstr(9) = "1" Then
                            ElencoStrumenti(NumStru).DTR_DSR = True
                        Else
                            ElencoStrumenti(NumStru).DTR_DSR = False
                        End If
                        If StrEstr(10) = "1" Then
                            ElencoStrumenti(NumStru).RTS_CTS = True
                        Else
                            ElencoStrumenti(NumStru).RTS_CTS = False
                        End If
                        If StrEstr(11) = "1" Then
                            ElencoStrumenti(NumStru).Xon_Xoff = True
                        Else
                            ElencoStrumenti(NumStru).Xon_Xoff = False
                        End If
                    End If
                Loop
            End Using
        End If

        ListStrum.Items.Clear()
        ' ListStrum shows the instruments read in this call in file order, so list index d-1
        ' matches ElencoStrumenti(d).
        For d = 1 To NumStru
            ListStrum.Items.Add(ElencoStrumenti(d).Nome)
        Next

    End Sub

    ''' <summary>
    ''' Finds the format by case-insensitive exact name and sets FormatoAttivo to the 1-based index
    ''' of the first match; when no name matches it sets 0, the value that means no active format.
    ''' </summary>
    Private Sub DeterminaFormatoAttivo(ByVal StriFormato As String)
        Dim d As Short

        For d = 1 To ElencoFormati.GetUpperBound(0)
            If ElencoFormati(d).NomeFormato.ToLower = StriFormato.ToLower Then
                FormatoAttivo = d
                Exit Sub
            End If
        Next

        FormatoAttivo = 0
    End Sub

    ''' <summary>
    ''' Splits StriTot on cr into the shared field StrEstr and returns the field count. When ne is
    ''' larger than the number of fields, StrEstr is extended to ne entries, the new ones set to "",
    ''' and ne is returned, so callers can read fields 0 to ne-1 without bound checks. Example:
    ''' "a|b" with ne 4 gives {"a","b","",""} and returns 4; with ne 0 it gives {"a","b"} and
    ''' returns 2. The next call overwrites StrEstr.
    ''' </summary>
    Private Function estrai(ByVal cr As String, ByVal StriTot As String, ByVal ne As Short) As Short
        Dim d As Short

        'semplificato senza il ciclo
        StrEstr = StriTot.Split({cr}, StringSplitOptions.None)

        Try
            If ne > StrEstr.GetUpperBound(0) + 1 Then
                ReDim Preserve StrEstr(ne - 1)
                estrai = ne

                ' Only the slots added by ReDim Preserve are Nothing; the original fields keep
                ' their text and the new ones become empty strings.
                For d = 0 To ne - 1
                    If IsNothing(StrEstr(d)) Then
                        StrEstr(d) = ""
                    End If
                Next
            Else
                estrai = StrEstr.GetUpperBound(0) + 1
            End If
        Catch Ex As Exception
            estrai = 0
        End Try

    End Function

    ''' <summary>
    ''' Formats MyValue with a VB Format pattern, then turns every comma into a dot so the decimal
    ''' separator is a dot whatever the locale (comma thousands separators become dots too). When
    ''' Campo &gt; 0 the text is right-padded with spaces to Campo characters; longer text is not
    ''' cut. Example: 3.5 with "0.00" and Campo 6 gives "3.50  ".
    ''' </summary>
    Private Function MyOutFormat(ByVal MyValue As Object, ByVal MyDecimal As String, Optional ByVal Campo As Integer = 0) As String

        MyOutFormat = Format(MyValue, MyDecimal)

        MyOutFormat = MyOutFormat.Replace(",", ".")
        If Campo > 0 Then
            If MyOutFormat.Length < Campo Then
                MyOutFormat += Space(Campo - MyOutFormat.Length)
            End If
        End If

    End Function

    ''' <summary>
    ''' Searches LibGPS from index 1 by case-insensitive name. On a match it sets staz_attiva_gps to
    ''' the station index and num_punto_gps to the upper bound of its point array, the index of its
    ''' last point, and returns True; with no match it returns False and leaves both ByRef arguments
    ''' unchanged.
    ''' </summary>
    Private Function CercaStazioneGPS(ByVal NomeStaz As String, _
      ByRef staz_attiva_gps As Short, ByRef num_punto_gps As Short) As Boolean
        Dim NumStaz As Short

        For NumStaz = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(NumStaz).NomeStaz.ToUpper = NomeStaz.ToUpper Then
                staz_attiva_gps = NumStaz
                num_punto_gps = Libretto.LibGPS(NumStaz).NomePtoRil.GetUpperBound(0)
                CercaStazioneGPS = True
                Exit Function
            End If
        Next

        CercaStazioneGPS = False
    End Function

    ''' <summary>
    ''' Same lookup as CercaStazioneGPS, over the LibStaz stations.
    ''' </summary>
    Private Function CercaStazioneCele(ByVal NomeStaz As String, _
    ByRef staz_attiva As Short, ByRef num_punto As Short) As Boolean
        Dim NumStaz As Short

        For NumStaz = 1 To Libretto.LibStaz.GetUpperBound(0)
            If Libretto.LibStaz(NumStaz).NomeStaz.ToUpper = NomeStaz.ToUpper Then
                staz_attiva = NumStaz
                num_punto = Libretto.LibStaz(NumStaz).NomePtoRil.GetUpperBound(0)
                CercaStazioneCele = True
                Exit Function
            End If
        Next

        CercaStazioneCele = False
    End Function

    ''' <summary>
    ''' Reads an angle written as packed sexagesimal D.MMSS: the two digits after the point are
    ''' minutes and the next two are seconds, with further digits giving fractional seconds. Val
    ''' takes the leading number, so the sign comes from there and is removed before splitting.
    ''' Example: "12.3045" gives 12 degrees, 30 minutes (0.5 degrees) and 45 seconds (0.0125
    ''' degrees), so 12.5125 degrees, which is then converted to radians.
    ''' </summary>
    Private Function DegToRad_1(ByVal AngDeg As String) As Double
        Dim Gradi As Double
        Dim Primi As Double
        Dim secondi As Double
        Dim NNegativo As Boolean

        Dim ang_tot As Double
        Dim appo As Double
        Dim L_dec As Double

        'prende il primo valore numerico cosi ' è evidenziato il segno negativo
        'può essere ripetuto il segno negativo anche in altre posizioni
        ang_tot = Val(AngDeg)
        If ang_tot < 0 Then
            NNegativo = True
            ang_tot = ang_tot * -1
        End If

        'prende i gradi
        Gradi = Int(ang_tot)

        'prende i primi
        appo = (CDec(ang_tot) - CDec(Gradi)) * 100
        ' appo holds the minutes with the seconds as its fraction, e.g. 30.45 for "12.3045"; its
        ' integer part is the minutes, divided by 60 to give degrees. CDec does the subtraction in
        ' Decimal, so binary rounding does not disturb the fraction before it is scaled by 100.
        Primi = Int(appo)
        Primi = Primi / 60

        'prende i secondi
        L_dec = ang_tot - Gradi
        ' Recomputes the same minutes value, keeps only its fractional part and scales it by 100
        ' to get seconds: 30.45 becomes 0.45, then 45, then 45/3600 degrees.
        secondi = (CDec(ang_tot) - CDec(Gradi)) * 100
        appo = secondi - Int(secondi)
        appo = appo * 100
        secondi = appo / 3600

        ' 57.29577951308232 is 180/π, so dividing degrees by it gives radians.
        DegToRad_1 = (Gradi + Primi + secondi) / 57.29577951308232
        If NNegativo Then
            DegToRad_1 = DegToRad_1 * -1
        End If

    End Function

    ''' <summary>
    ''' Accepts degrees, minutes and seconds separated by °, ', ’ or a space, with an optional "
    ''' after the seconds and a comma or dot as decimal separator. Every separator becomes "|", and
    ''' exactly three fields are required; any other count returns 0. Example: "-12°30'45,5" becomes
    ''' "12|30|45.5", giving 12 + 0.5 + 0.0126389 degrees, negated. A separator followed by a space
    ''' produces empty fields ("12° 30' 45" becomes five fields), so that form returns 0.
    ''' </summary>
    Private Function DegToRad(ByVal StriAng As String) As Double
        Dim Gradi As Double
        Dim GradiStri As String
        Dim PrimiStri As String
        Dim SecondiStri As String
        Dim Primi As Double
        Dim Secondi As Double
        Dim GradiI As Short
        Dim NNegativo As Boolean

        ' The sign is read before Trim and before minus signs are removed, so only a "-" as the
        ' very first character makes the result negative; minus signs anywhere else are just
        ' deleted.
        NNegativo = StriAng.StartsWith("-")
        StriAng = StriAng.Trim()
        StriAng = StriAng.Replace("°", "|")
        StriAng = StriAng.Replace("'", "|")
        StriAng = StriAng.Replace(Chr(34), "")
        StriAng = StriAng.Replace("-", "")
        StriAng = StriAng.Replace(",", ".")
        StriAng = StriAng.Replace("’", "|")
        StriAng = StriAng.Replace(" ", "|")
        ' A leading separator means no degrees were written, so "0" is put in front to keep field
        ' 0 numeric.
        If StriAng.StartsWith("|") Then
            StriAng = "0" & StriAng
        End If

        Dim NumEstratti As Short
        NumEstratti = estrai("|", StriAng, 0)

        ' The degrees go into the Short GradiI through CInt, so values above 32700 are turned away
        ' with a result of 0 before that conversion.
        If Val(StrEstr(0).Trim) > 32700 Then
            DegToRad = 0
        ElseIf NumEstratti = 3 Then
            GradiStri = StrEstr(0).Trim
            PrimiStri = StrEstr(1).Trim
            SecondiStri = StrEstr(2).Trim
            GradiI = CInt(StrEstr(0).Trim)
            Primi = Val(PrimiStri)
            Secondi = Val(StrEstr(2).Trim)

            Primi /= 60
            Secondi /= 3600
            DegToRad = (GradiI + Primi + Secondi) / 57.29577951308232
            If NNegativo Then
                DegToRad = DegToRad * -1
            End If
        Else
            DegToRad = 0
        End If
    End Function

    ''' <summary>
    ''' Converts radians to packed D.MMSS text, the layout that DegToRad_1 reads. Prec 2 appends
    ''' three decimal digits of seconds and Prec 3 six; any other Prec rounds the seconds to a whole
    ''' number with CInt, which rounds halves to even. Example with Prec 0: 12.5125 degrees gives 12
    ''' degrees and 30.75 minutes, so 30 minutes and 45 seconds, and the result is "12.3045".
    ''' </summary>
    Private Function RadToDeg_1(ByVal AngRad As Double, ByVal Prec As Short) As String
        Dim Gradi As Double
        Dim Primi As Double
        Dim secondi As Double
        Dim appo As Double
        Dim TrueGradi As Short
        Dim TruePrimi As Short
        Dim StriOut As String
        Dim StriPrimi As String
        Dim StriDec As String
        Dim NNegativo As Boolean

        If AngRad < 0 Then
            NNegativo = True
            AngRad = AngRad * -1
        End If

        'calcola l'angolo in gradi
        AngRad = AngRad * 180 / PI
        ' Degrees and minutes are stored in Short variables, so magnitudes above 32500 return the
        ' fixed text "00.0000" instead of overflowing.
        If Math.Abs(AngRad) > 32500 Then
            Return "00.0000"
        End If
        TrueGradi = Int(AngRad)
        Gradi = (AngRad - TrueGradi) * 60

        If Math.Abs(Gradi) > 32500 Then
            Return "00.0000"
        End If
        TruePrimi = Int(Gradi)

        'calcola la frazione decimale residua
        Primi = (Gradi - TruePrimi) * 60

        ' For Prec 2 or 3 the fraction of the seconds is formatted with 12 decimals; Substring(2,
        ' 6) skips the leading "0." and keeps six digits. The whole seconds are then truncated,
        ' not rounded, because the fraction is carried separately.
        If Prec = 2 Or Prec = 3 Then

            'isola la frazione decimale residua
            'la restituisce con 12 decimali
            secondi = Primi - Int(Primi)
            StriDec = MyOutFormat(secondi, "0.000000000000", 0)
            StriDec = StriDec.Substring(2, 6)

            'toglie la frazione decimale
            Primi = Int(Primi)
        Else
            StriDec = ""
            'solo la tolleranza
            Primi = CInt(Primi)
        End If
        'compone i secondi arrotondati
        ' Seconds rounded up to 60 are carried into the minutes.
        If Primi >= 60 Then
            TruePrimi += 1
            Primi = Primi - 60
        End If
        If TruePrimi >= 60 Then
            TrueGradi += 1
            TruePrimi = TruePrimi - 60
        End If

        StriPrimi = TruePrimi.ToString.Trim
        StriOut = Primi.ToString.Trim

        'gestisce con minimo due caratteri
        If StriPrimi.Length = 1 Then StriPrimi = "0" & StriPrimi
        ' Minutes and whole seconds are padded to two digits so the MMSS digits stay in their
        ' fixed positions; the padding happens before any decimals are appended.
        If StriOut.Length = 1 Then StriOut = "0" & StriOut

        If Prec = 2 Then StriOut = StriOut & "." & StriDec.Substring(0, 3)
        If Prec = 3 Then StriOut = StriOut & "." & StriDec

        ' Decimal points are removed from the seconds part so that one point separates degrees
        ' from the MMSS digits; for example 12°30'45.123" with Prec 2 gives "12.3045123".
        If NNegativo Then
            RadToDeg_1 = "-" & TrueGradi.ToString.Trim & "." & StriPrimi & (StriOut).Replace(".", "")
        Else
            RadToDeg_1 = TrueGradi.ToString.Trim & "." & StriPrimi & (StriOut).Replace(".", "")
        End If

    End Function

    ''' <summary>
    ''' Used around a long operation: it disables every command and enables only the two interrupt
    ''' buttons. AttivaControlli must follow each call, or the form stays locked.
    ''' </summary>
    Private Sub DisattivaControlli()
        BtnImpFile.Enabled = False
        BtnProcGuid.Enabled = False
        BtnClose.Enabled = False
        BtnImpStrum.Enabled = False
        BtnScarico.Enabled = False
        ListFormat.Enabled = False
        BtnRicarica.Enabled = False
        BtnEspFile.Enabled = False
        BtnInterr.Enabled = True
        BtnInterrOut.Enabled = True
        BtnImpProf.Enabled = False
        BtnSaveProf.Enabled = False
        BtnImpProf.Enabled = False
    End Sub

    ''' <summary>
    ''' Undoes DisattivaControlli, and also clears LblOut and resets ProgBarOut to 0.
    ''' </summary>
    Private Sub AttivaControlli()
        BtnImpFile.Enabled = True
        BtnProcGuid.Enabled = True
        BtnClose.Enabled = True
        BtnImpStrum.Enabled = True
        BtnScarico.Enabled = True
        ListFormat.Enabled = True
        BtnRicarica.Enabled = True
        BtnEspFile.Enabled = True
        LblOut.Text = ""
        ProgBarOut.Value = 0
        BtnInterr.Enabled = False
        BtnInterrOut.Enabled = False
        BtnImpProf.Enabled = True
        BtnSaveProf.Enabled = True
        BtnImpProf.Enabled = True
    End Sub

    ''' <summary>
    ''' Builds a signed fixed-width digit word. It removes "-" and ".", so the decimal position
    ''' becomes implicit, keeps the leftmost NCar characters or left-pads with zeros, then prefixes
    ''' "+" for a positive value and "-" otherwise. The sign comes from Val on the trimmed text.
    ''' Example: "-12.345" with NCar 8 gives "12345", then "00012345", then "-00012345"; a zero
    ''' value gets "-".
    ''' </summary>
    Private Function WordForLeica(ByVal stri As String, ByVal NCar As Integer) As String

        Dim Pos As Integer
        Dim Car As String
        Dim ValoreNum As Single

        stri = Trim(stri)
        ValoreNum = Val(stri)
        WordForLeica = ""

        For Pos = 1 To Len(stri)
            Car = Mid(stri, Pos, 1)
            If Car <> "-" And Car <> "." Then WordForLeica = WordForLeica + Car
        Next

        ' Truncation keeps the leftmost characters, so a value longer than NCar loses its
        ' low-order digits.
        If Len(WordForLeica) >= NCar Then
            WordForLeica = Strings.Left(WordForLeica, NCar)
        Else
            WordForLeica = New String("0"c, NCar - Len(WordForLeica)) & WordForLeica
        End If

        If ValoreNum > 0 Then
            WordForLeica = "+" + WordForLeica
        Else
            WordForLeica = "-" + WordForLeica
        End If

    End Function

    ''' <summary>
    ''' Scales a decimal string that uses a comma or a dot by Fact and returns it as integer text.
    ''' Convert.ToInt64 rounds to the nearest integer, with halves going to even: "0,25" with Fact
    ''' 10 gives 2.5, which becomes "2".
    ''' </summary>
    Private Function NumberForLeica(ByVal Stri As String, ByVal Fact As Integer) As String
        Dim Nmb As Long

        Stri = Stri.Replace(",", ".")
        Nmb = Convert.ToInt64(Val(Stri) * Fact)

        NumberForLeica = Nmb.ToString.Trim
    End Function

    ''' <summary>
    ''' UniMis 0 and 2 leave the angle unchanged. 1 converts degrees to gon (90 becomes 100), and 3
    ''' converts gon to radians (200 becomes π). Any other value also leaves it unchanged.
    ''' </summary>
    Private Sub TrasformaAngoloCent(ByRef Angolo As Single, ByVal UniMis As Integer)

        Select Case UniMis
            Case 0 'nessuna trasformazione
                Exit Sub
            Case 1 '200 / 180
                Angolo = Angolo * 200 / 180
            Case 2
            Case 3 'passa a radianti
                Angolo = Angolo * PI / 200
        End Select

    End Sub

    ''' <summary>
    ''' Returns the 1-based index of the GPS base with this name, matched case-insensitively, and
    ''' sets num_punto_gps to the index of its last point. If there is none, it appends a station at
    ''' upper bound + 1 with this name and a one-slot point array and sets num_punto_gps to 0, so
    ''' the returned index is always usable. Example: with stations 1 to 3 and an unknown name, it
    ''' returns 4.
    ''' </summary>
    Private Function idBaseGps(ByVal NomeBase As String, ByRef num_punto_gps As Integer) As Short
        Dim StazGps As Short

        For StazGps = 1 To Libretto.LibGPS.GetUpperBound(0)
            If UCase(Libretto.LibGPS(StazGps).NomeStaz) = NomeBase.ToUpper Then

                idBaseGps = StazGps
                num_punto_gps = UBound(Libretto.LibGPS(StazGps).NomePtoRil)
                Exit Function
            End If
        Next

        idBaseGps = Libretto.LibGPS.GetUpperBound(0) + 1
        ReDim Preserve Libretto.LibGPS(idBaseGps)
        Libretto.LibGPS(idBaseGps).NomeStaz = NomeBase
        idBaseGps = idBaseGps
        ReDim Preserve Libretto.LibGPS(idBaseGps).NomePtoRil(0)
        num_punto_gps = 0

    End Function

    ''' <summary>
    ''' Same find-or-append logic as idBaseGps, over the LibStaz stations.
    ''' </summary>
    Private Function idStazione(ByVal NomeStaz As String, ByRef num_punto As Integer) As Short

        Dim StazGps As Short

        For StazGps = 1 To Libretto.LibStaz.GetUpperBound(0)
            If UCase(Libretto.LibStaz(StazGps).NomeStaz) = NomeStaz.ToUpper Then

                idStazione = StazGps
                num_punto = UBound(Libretto.LibStaz(StazGps).NomePtoRil)
                Exit Function
            End If
        Next

        idStazione = Libretto.LibStaz.GetUpperBound(0) + 1
        ReDim Preserve Libretto.LibStaz(idStazione)
        Libretto.LibStaz(idStazione).NomeStaz = NomeStaz
        idStazione = idStazione
        ReDim Preserve Libretto.LibStaz(idStazione).NomePtoRil(0)
        num_punto = 0

    End Function

    ''' <summary>
    ''' A station matches only if both its name and DescrStaz equal the arguments, ignoring case.
    ''' The same name with a different idStaz therefore creates a separate station, and the new
    ''' entry stores idStaz in DescrStaz.
    ''' </summary>
    Private Function idStazioneConIdLeica(ByVal NomeStaz As String, ByVal idStaz As String, ByRef num_punto As Integer) As Short

        Dim StazGps As Short

        For StazGps = 1 To Libretto.LibStaz.GetUpperBound(0)
            If Libretto.LibStaz(StazGps).NomeStaz.ToUpper = NomeStaz.ToUpper And Libretto.LibStaz(StazGps).DescrStaz.ToUpper = idStaz.ToUpper Then
                idStazioneConIdLeica = StazGps
                num_punto = Libretto.LibStaz(StazGps).NomePtoRil.GetUpperBound(0)
                Exit Function
            End If
        Next

        idStazioneConIdLeica = Libretto.LibStaz.GetUpperBound(0) + 1
        ReDim Preserve Libretto.LibStaz(idStazioneConIdLeica)
        Libretto.LibStaz(idStazioneConIdLeica).NomeStaz = NomeStaz
        Libretto.LibStaz(idStazioneConIdLeica).DescrStaz = idStaz
        idStazioneConIdLeica = idStazioneConIdLeica
        ReDim Preserve Libretto.LibStaz(idStazioneConIdLeica).NomePtoRil(0)
        num_punto = 0

    End Function

    ''' <summary>
    ''' Finds the point in LibLatLong by case-insensitive name and passes its stored LatPtoRil,
    ''' LongPtoRil and HEllPtoRil values, with the argument 3, to fGPS.GeograficheToGeocentriche,
    ''' which fills the three ByRef coordinates. Only the first match is used. With no match all
    ''' three are set to 0, which the caller cannot tell apart from a computed origin.
    ''' </summary>
    Private Sub CercaGeocentricheBase(ByVal NomeBase As String, ByVal fGPS As CalcGPS, ByRef CoEst As Double, ByRef CoNord As Double, ByRef CoQt As Double)
        Dim d As Short

        For d = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(d).NomePtoRil.ToUpper = NomeBase.ToUpper Then
                fGPS.GeograficheToGeocentriche(Libretto.LibLatLong(d).LatPtoRil, _
                   Libretto.LibLatLong(d).LongPtoRil, Libretto.LibLatLong(d).HEllPtoRil, 3, _
                   CoEst, CoNord, CoQt)
                Exit Sub
            End If
        Next

        CoEst = 0
        CoNord = 0
        CoQt = 0

    End Sub

    ''' <summary>
    ''' Trims StrEstr(0) to StrEstr(NumE-1) in place. NumE must not exceed the number of fields,
    ''' which holds when it is the value estrai returned.
    ''' </summary>
    Private Sub TogliSpazi(ByVal NumE As Short)
        Dim d As Integer

        For d = 0 To NumE - 1
            StrEstr(d) = StrEstr(d).Trim
        Next

    End Sub

    ''' <summary>
    ''' Fills ListProfili with every .prf file in the profile folder: the file name is the item text
    ''' and the creation time a sub-item. Items(NumFile-1) is the item just added. GetFiles throws
    ''' if the folder does not exist.
    ''' </summary>
    Private Sub CaricaProfiliStrumento() 'carica elenco profili in procedura
        Dim Dirinfo As New DirectoryInfo(ThpResDir & "\Strumenti\Profili")
        Dim DiFile As FileInfo()
        Dim Dfile As FileInfo
        Dim NumFile As Short = 0

        DiFile = Dirinfo.GetFiles("*.prf")
        ListProfili.Items.Clear()
        For Each Dfile In DiFile
            NumFile += 1
            ListProfili.Items.Add(Dfile.Name)
            ListProfili.Items(NumFile - 1).SubItems.Add(CStr(Dfile.CreationTime))
        Next
    End Sub

    ''' <summary>
    ''' Writes the profile as 13 lines in a fixed order that AttivaProfilo reads back line by line,
    ''' so the two must change together. The name has . / \ : * replaced by "_" and ".prf" appended,
    ''' so "Total.1" becomes "Total_1.prf".
    ''' </summary>
    Private Sub SalvaProfilo() 'crea un nuovo profilo strumento
        Dim NomeProfilo As String
        Dim NoteProfilo As String

        NomeProfilo = TxtNomeProf.Text.Trim
        If NomeProfilo = "" Then
            MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Seleziona un nome per il profilo", striLingua, "TabMsg"), ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        'toglie caratteri non ammessi
        NomeProfilo = NomeProfilo.Replace(".", "_").Replace("/", "_").Replace("\", "_").Replace(":", "_").Replace("*", "_") & ".prf"

        If File.Exists(ThpResDir & "\Strumenti\Profili\" & NomeProfilo) Then
            ' A box with only an OK button returns a result other than None, so an existing file
            ' name always ends the save and an existing profile is never overwritten.
            If MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Il nome scelto per il profilo esiste già. Cambiare nome o eliminare il profilo esistente.", striLingua, "TabMsg"), _
                     ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning) <> DialogResult.None Then
                Exit Sub
            End If
        End If

        Using Writer As New IO.StreamWriter(ThpResDir & "\Strumenti\Profili\" & NomeProfilo, False, System.Text.Encoding.Default)

            With Writer
                NoteProfilo = TxtNoteProf.Text.Trim
                ' Line breaks in the notes become Chr(1) so the notes fit on the first line; the
                ' readers turn them back into line breaks. Empty notes are stored as "Nessuna".
                NoteProfilo = NoteProfilo.Replace(vbCrLf, Chr(1))
                If NoteProfilo = "" Then NoteProfilo = "Nessuna"
                .WriteLine(NoteProfilo)
                .WriteLine(lst_porta.Text) 'porta
                .WriteLine(lst_baud.Text) 'baud rate
                .WriteLine(lst_dati.Text) 'bit dati
                .WriteLine(lst_par.Text) 'parity
                .WriteLine(lst_stop.Text) 'bit stop
                .WriteLine(TxtTimeOut.Text) 'timeout
                .WriteLine(ListEndRiga.Text) 'fine riga
                .WriteLine(ListStartFile.Text) 'start file
                .WriteLine(ListEndFile.Text) 'end file
                ' Booleans are written as "True" or "False", the text that Convert.ToBoolean reads
                ' back in AttivaProfilo.
                .WriteLine(OpAgg1.Checked.ToString.Trim) 'aggiungi 1 a punto leica
                .WriteLine(OPNoEndLine.Checked.ToString.Trim) 'no fine riga
                .WriteLine(FormatoAttivo.ToString.Trim) 'codice formato
            End With
        End Using

        CaricaProfiliStrumento()
    End Sub

    ''' <summary>
    ''' Goes through the selected profiles and asks about each one whose file exists. The first
    ''' confirmed one is deleted, the list is reloaded and the routine ends, so at most one profile
    ''' is deleted per call; answering No moves on to the next selected profile.
    ''' </summary>
    Private Sub CancellaProfilo() 'cancella un profilo strumento
        Dim NomeProfilo As String
        Dim NumProfilo As Short

        For NumProfilo = 0 To ListProfili.SelectedItems.Count - 1
            NomeProfilo = ListProfili.SelectedItems(NumProfilo).Text
            If File.Exists(ThpResDir & "\Strumenti\Profili\" & NomeProfilo) Then
                If MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Eliminare il profilo selezionato?", striLingua, "TabMsg"), ModGlobalTranslate.TradGlob.Traduci("Elimina profilo", striLingua, "TabMsg"), _
                                     MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    File.Delete(ThpResDir & "\Strumenti\Profili\" & NomeProfilo)
                    CaricaProfiliStrumento()
                    Exit Sub
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' For the first selected profile whose file exists, puts its file name in TxtNomeProf and
    ''' reads only the first line, the notes, into TxtNoteProf, turning Chr(1) back into line
    ''' breaks; the settings lines are not read.
    ''' </summary>
    Private Sub SelezionaProfilo() 'seleziona un profilo strumento e scrive le note
        Dim NomeProfilo As String
        Dim NumProfilo As Short
        Dim Stri As String

        For NumProfilo = 0 To ListProfili.SelectedItems.Count - 1
            NomeProfilo = ListProfili.SelectedItems(NumProfilo).Text
            If File.Exists(ThpResDir & "\Strumenti\Profili\" & NomeProfilo) Then
                TxtNomeProf.Text = NomeProfilo
                Using Reader As New IO.StreamReader(ThpResDir & "\Strumenti\Profili\" & NomeProfilo, System.Text.Encoding.Default)
                    Stri = Reader.ReadLine
                    If Not IsNothing(Stri) Then
                        Stri = Stri.Replace(Chr(1), vbCrLf)
                        TxtNoteProf.Text = Stri
                    End If
                End Using
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' After confirmation, loads the first selected existing profile into the port, serial,
    ''' terminator and option controls, reading the lines in SalvaProfilo's order. Answering No
    ''' stops the whole loop, not just that profile.
    ''' </summary>
    Private Sub AttivaProfilo() 'attiva un profilo strumento
        Dim NomeProfilo As String
        Dim NumProfilo As Short
        Dim Stri As String

        For NumProfilo = 0 To ListProfili.SelectedItems.Count - 1
            NomeProfilo = ListProfili.SelectedItems(NumProfilo).Text
            If MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Attivare le impostazioni contenute nel profilo ", striLingua, "TabMsg") & NomeProfilo & " ?", _
                     ModGlobalTranslate.TradGlob.Traduci("Attiva profilo", striLingua, "TabMsg"), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                Exit For
            End If

            If File.Exists(ThpResDir & "\Strumenti\Profili\" & NomeProfilo) Then

                'forza la selezione visuale di tutti i formati... altrimenti con quelli filtrati non
                ' ci sarebbe la selezione visuale con il profilo e il click non attiva le routine collegate
                PopolaListaFormati("tutte")
                Using Reader As New IO.StreamReader(ThpResDir & "\Strumenti\Profili\" & NomeProfilo, System.Text.Encoding.Default)

                    With Reader
                        Stri = .ReadLine
                        Stri = Stri.Replace(Chr(1), vbCrLf)
                        TxtNoteProf.Text = Stri
                        lst_porta.Text = .ReadLine 'porta
                        lst_baud.Text = .ReadLine 'baud rate
                        lst_dati.Text = .ReadLine 'bit dati
                        lst_par.Text = .ReadLine 'parity
                        lst_stop.Text = .ReadLine 'bit stop
                        TxtTimeOut.Text = .ReadLine 'timeout
                        ListEndRiga.Text = .ReadLine 'fine riga
                        ListStartFile.Text = .ReadLine 'start file
                        ListEndFile.Text = .ReadLine 'end file
                        ' Convert.ToBoolean accepts the "True" or "False" text written by
                        ' SalvaProfilo, ignoring case; any other text raises an exception.
                        OpAgg1.Checked = Convert.ToBoolean(.ReadLine) 'aggiungi 1 ai punti leica
                        OPNoEndLine.Checked = Convert.ToBoolean(.ReadLine) 'no fine riga
                        Stri = .ReadLine 'codice formato attivo
                        FormatoAttivo = Convert.ToInt16(Stri)

                        ' FormatoAttivo is a 1-based ElencoFormati index, and selecting item
                        ' FormatoAttivo-1 relies on the unfiltered list holding the formats in
                        ' ElencoFormati order. An index beyond the list selects the first entry,
                        ' and 0 sets SelectedIndex to -1, which clears the selection.
                        If FormatoAttivo <= ListFormat.Items.Count Then
                            ListFormat.SelectedIndex = FormatoAttivo - 1
                        Else
                            ListFormat.SelectedIndex = 0

                        End If

                    End With
                End Using
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes every double-quote character from all StrEstr fields in place, so quoted fields can
    ''' be compared and converted as plain text.
    ''' </summary>
    Private Sub TogliAPici()
        Dim d As Short

        For d = 0 To StrEstr.GetUpperBound(0)
            StrEstr(d) = StrEstr(d).Replace(Chr(34), "")
        Next

    End Sub

    ''' <summary>
    ''' Overload for numeric degrees, minutes and seconds. The sign is taken from Gradi only: the
    ''' absolute degrees plus minutes/60 plus seconds/3600 are converted with π/180, then negated.
    ''' Example: (-12, 30, 0) gives -12.5 degrees, about -0.2182 radians.
    ''' </summary>
    Private Function DegToRad(ByVal Gradi As Short, ByVal Primi As Double, ByVal Secondi As Double) As Double
        Dim NNegativo As Boolean

        If Gradi < 0 Then NNegativo = True

        Primi /= 60
        Secondi /= 3600
        DegToRad = (Math.Abs(Gradi) + Primi + Secondi) * PI / 180
        If NNegativo Then DegToRad = DegToRad * -1
    End Function

    ''' <summary>
    ''' Cleans a raw instrument transfer. Each line is trimmed, control characters 2, 3, 0 and
    ''' carriage return are removed, lines of five characters or fewer are dropped, and the last
    ''' four characters of every other line are cut off (a kept "ABCDEFGH" contributes "ABCD"). The
    ''' remaining text is joined into one buffer.
    ''' </summary>
    Private Function SistemaFileTopcon(ByRef FileStrum As String) As Boolean
        Dim Stri As String
        Dim Reader As New StreamReader(FileStrum, Encoding.Default)
        Dim Buffer As String = ""

        Try
            Do While Not Reader.EndOfStream
                Stri = Reader.ReadLine.Trim
                Stri = Stri.Replace(Chr(2), "")
                Stri = Stri.Replace(Chr(3), "")
                Stri = Stri.Replace(Chr(0), "")
                Stri = Stri.Replace(Chr(13), "")
                If Stri.Length > 5 Then
                    Stri = Stri.Substring(0, Stri.Length - 4)
                    Buffer &= Stri
                End If
            Loop

            ' Records are split again by putting a line break before each "+" or "'" that follows
            ' "_", which drops the underscore.
            Buffer = Buffer.Replace("_+", vbCrLf & "+")
            Buffer = Buffer.Replace("_'", vbCrLf & "'")

            Reader.Close()
            Reader.Dispose()

            ' FileStrum is ByRef, so the caller continues with the cleaned copy in ThpTempDir
            ' instead of the original file. On any exception the error is shown and False is
            ' returned.
            FileStrum = ThpTempDir & "\intopcon.tmp"

            Using Writer As New StreamWriter(FileStrum, False, Encoding.Default)
                Writer.Write(Buffer)
                Writer.Close()
            End Using

            SistemaFileTopcon = True
        Catch ex As Exception
            MessageBox.Show(ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            SistemaFileTopcon = False
        End Try

    End Function

    ''' <summary>
    ''' Reads the whole file to inspect its first bytes and returns the encoding whose byte order
    ''' mark matches, or Encoding.Default when none does, which includes an empty file.
    ''' </summary>
    Private Function GetFileEncoding(filePath As String) As Encoding
        Dim data As Byte() = System.IO.File.ReadAllBytes(filePath)
        Dim fileEncoding As Encoding = DetectEncodingFromBom(data)
        If fileEncoding Is Nothing Then
            fileEncoding = Encoding.Default
            Return fileEncoding
        Else
            Return fileEncoding
        End If
    End Function

    ''' <summary>
    ''' Compares each system encoding's preamble with the start of data. Encodings without a
    ''' preamble, or with one longer than the data, are skipped, and Nothing is returned when none
    ''' match. The first match in GetEncodings order wins, so when one preamble is a prefix of
    ''' another, as UTF-16 little-endian is of UTF-32 little-endian, that listing order decides.
    ''' </summary>
    Private Function DetectEncodingFromBom(data As Byte()) As Encoding
        Dim detectedEncoding As Encoding = Nothing
        Dim encodingInfos = Encoding.GetEncodings()
        For Each encInfo In encodingInfos
            Dim candidateEncoding As Encoding = encInfo.GetEncoding()
            Dim preamble = candidateEncoding.GetPreamble()

            Dim match As Boolean = True
            If preamble.Length > 0 And preamble.Length <= data.Length Then
                For i = 0 To preamble.Length - 1
                    If preamble(i) <> data(i) Then
                        match = False
                        Exit For
                    End If
                Next
            Else
                match = False
            End If

            If match Then
                detectedEncoding = candidateEncoding
                Exit For
            End If
        Next

        Return detectedEncoding
    End Function

End Class
