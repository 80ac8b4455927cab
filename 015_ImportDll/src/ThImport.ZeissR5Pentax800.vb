' Two importers fill the shared Libretto structure with total-station stations and their observed
' points. One reads fixed-column Zeiss/Trimble R5 records, the other comma-separated Pentax 800
' records. Each first shrinks every Libretto list to one element, then reads the file line by
' line. It opens a new station entry (1-based, element 0 left empty) and appends observations to
' that station's parallel arrays: name, description, code, azimuth, zenith, distance and prism
' height. Heights from setup records are held in locals and copied into later stations or points,
' so setup lines must come before the lines that use them.
Imports System.IO
Imports System.Math
Imports Language.Lingue

Partial Public Class ThImport
    Inherits Form

#Region "Variabili e definizioni dati delle funzioni di importazione"

    'Formalismo files di import
    ''StazXYZ = {NomeStaz, EW, NS, HT, Comp, Ang}
    ''AppoggiXYZ = {NomePunto, EW, NS, HT, Comp, Ang, NSat?, Rms?, HPrism?, ...}
    ''GPS= {NomePunto, tempo atomico, Lat, Long, Ell, e più eventualmente dEW, dNS, dH}
    ''GPS_HZV= {NomePunto, tempo atomico, dEW, dNS, dH}
    ''TPS= {NomePtoSt, Az, Z, HPr, Dist, CodePtoRil} 

#End Region

#Region "FUNZIONI GLOBALI"

#Region "Funzioni per l'importazione di dati da strumenti strumentali TPS"

    ''' <summary>
    ''' Positions count from 1 on the trimmed line: columns 17-18 give the record type, and each
    ''' line has three slots, each a two-letter label (at 28, 48 or 68) followed by a value in the
    ''' 10 columns starting at 32, 52 or 72. Returns False on any exception or when no station was
    ''' opened.
    ''' </summary>
    Private Function Importa_Zeiss_R5(ByVal FileStrum As String) As Boolean

        'APRIRE E LEGGERE FILE
        ''Carica in LibrettoTPS dati del file strumentale
        Dim i As Double
        ' NStaz counts stations for the whole file, while NPRil counts only the points of the
        ' current station and is reset to 0 whenever a new station opens.
        Dim NStaz, NPRil As Short
        ' QuoteSt is the target height from "th" and hStr the instrument height from "ih"; both
        ' start at 0 and keep their value until a later TR line replaces them.
        Dim QuoteSt, hStr As Single
        Dim titolo As String
        Dim app_str, nome_staz, nome_p As String

        'DEFINIZIONI VARIABILI PER IL LOG
        Dim ErrS As Short = 0
        ' ErrS and these counters start at 0 and nothing in this method changes them, so the final
        ' check depends only on NStaz and NPRil.
        Dim ErrP As Short = 0
        Dim ErrGa As Short = 0
        Dim ErrGp As Short = 0
        Dim ErrAl As Short = 0

        ' Shrinking every list to a single element drops data from any earlier import; index 0
        ' stays as a placeholder and real stations start at 1.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        titolo = "Zeiss R5"

        Dim line As String
        ' The reader is closed on both exits, in the Catch block and after the loop.
        Dim fs As New StreamReader(FileStrum, GetFileEncoding(FileStrum))

        Try

            'LEGGERE IL FILE
            Do While Not fs.EndOfStream
                'Leggo una linea del file
                line = fs.ReadLine().Trim()
                ' Only lines of at least 82 characters are parsed; shorter lines, including blank
                ' ones, are skipped without any message.
                If line.Length >= 82 Then

                    ' Record types other than TR and KR are ignored.
                    Select Case Mid(line, 17, 2)

                        ' A TR line only updates the held heights; stations and points already
                        ' created keep the values they were given.
                        Case "TR"
                            'INSERISCI NUOVO PUNTO

                            'dead-man, th, ih
                            'principio di analisi
                            If Mid(line, 28, 2) = "th" Then
                                'th
                                QuoteSt = CSng(Val(Trim(Mid(line, 32, 10))))
                            End If
                            ' Each slot is tested on its own, so one line can carry "th" at column
                            ' 28 and "ih" at column 48 and set both heights.
                            If Mid(line, 28, 2) = "ih" Then
                                'ih
                                hStr = CSng(Val(Trim(Mid(line, 32, 10))))
                            End If
                            If Mid(line, 48, 2) = "th" Then
                                'th
                                QuoteSt = CSng(Val(Trim(Mid(line, 52, 10))))
                            End If
                            If Mid(line, 48, 2) = "ih" Then
                                'ih
                                hStr = CSng(Val(Trim(Mid(line, 52, 10))))
                            End If

                        ' A single KR line can open a station and also be recorded as that
                        ' station's first point.
                        Case "KR"
                            'punto rilevato tpr (Koordinaten-Punkt)

                            If Trim(Mid(line, 20, 1)) <> "" And Mid(line, 20, 1) <> "0" And Trim(Mid(line, 28, 2)) <> "" Then
                                'punto valido (se mid(line,20,1)="" o "0" -> codice identificativo non presente)

                                'Prendo il nome della stazione
                                nome_staz = Mid(line, 23, 4)
                                ' Removes leading zeros but keeps inner ones. For example, "0102"
                                ' becomes " 1 2", then "1 2", then "102". "0000" ends up as "".
                                nome_staz = Replace(nome_staz, "0", " ")
                                nome_staz = LTrim(nome_staz)
                                nome_staz = Replace(nome_staz, " ", "0")

                                ' A new station needs a non-blank, non-"0" character at column 20
                                ' and a first-slot label; its HStaz is the hStr held at this
                                ' moment.
                                NStaz += 1
                                NPRil = 0
                                ReDim Preserve Libretto.LibStaz(NStaz)
                                ' NomePtoRil(0) is created as an unused placeholder so point
                                ' indexes start at 1.
                                ReDim Preserve Libretto.LibStaz(NStaz).NomePtoRil(NPRil)
                                Libretto.LibStaz(NStaz).NomeStaz = nome_staz
                                Libretto.LibStaz(NStaz).DescrStaz = "stazione"
                                Libretto.LibStaz(NStaz).HStaz = hStr

                            End If

                            ' Points need an open station; a line with "S" at column 20 only opens
                            ' a station and adds no point.
                            If NStaz > 0 And Mid(line, 20, 1) <> "S" Then

                                'Prendo il nome del punto
                                nome_p = Trim(Mid(line, 23, 4))
                                nome_p = Replace(nome_p, "0", " ")
                                nome_p = LTrim(nome_p)
                                nome_p = Replace(nome_p, " ", "0")

                                ' When the point number matches the station name, the name is
                                ' taken from columns 20-22 instead, with the same leading-zero
                                ' stripping.
                                If nome_p = Libretto.LibStaz(NStaz).NomeStaz Then
                                    'Se il numero del punto che sto leggendo è lo stesso della stazione, allora
                                    'lo leggo dal form del punto, e non dai primi 4 caratteri della riga
                                    nome_p = Trim(Mid(line, 20, 3))
                                    nome_p = Replace(nome_p, "0", " ")
                                    nome_p = LTrim(nome_p)
                                    nome_p = Replace(nome_p, " ", "0")
                                End If

                                ' An empty name, such as one from "0000", means the line adds no
                                ' point.
                                If nome_p <> "" Then

                                    NPRil += 1

                                    ' All seven parallel arrays grow together, so index NPRil is
                                    ' valid in each of them.
                                    ReDim Preserve Libretto.LibStaz(NStaz).NomePtoRil(NPRil)
                                    ReDim Preserve Libretto.LibStaz(NStaz).AzimPtoRil(NPRil)
                                    ReDim Preserve Libretto.LibStaz(NStaz).ZenPtoRil(NPRil)
                                    ReDim Preserve Libretto.LibStaz(NStaz).HPrPtoRil(NPRil)
                                    ReDim Preserve Libretto.LibStaz(NStaz).DistPtoRil(NPRil)
                                    ReDim Preserve Libretto.LibStaz(NStaz).DescrPtoRil(NPRil)
                                    ReDim Preserve Libretto.LibStaz(NStaz).CodePtoRil(NPRil)

                                    Libretto.LibStaz(NStaz).NomePtoRil(NPRil) = nome_p

                                    'LEGGO DESCRIZIONE E CODICE DEL PUNTO
                                    app_str = Trim(Mid(line, 20, 3))
                                    ' A blank description becomes "nn"; the code is the upper-case
                                    ' copy, here "NN".
                                    If app_str = "" Then app_str = "nn"
                                    Libretto.LibStaz(NStaz).DescrPtoRil(NPRil) = app_str
                                    Libretto.LibStaz(NStaz).CodePtoRil(NPRil) = app_str.ToUpper
                                    'FINE

                                    Libretto.LibStaz(NStaz).HPrPtoRil(NPRil) = QuoteSt

                                    'principio di analisi
                                    Select Case Trim(Mid(line, 28, 2))
                                        ' SD and HD are both stored as distance with no
                                        ' distinction, Hz as azimuth and V1 as zenith, all as
                                        ' read; Val gives 0 for non-numeric text.
                                        Case "SD", "HD"
                                            Libretto.LibStaz(NStaz).DistPtoRil(NPRil) = Val(Trim(Mid(line, 32, 10)))
                                        Case "Hz"
                                            Libretto.LibStaz(NStaz).AzimPtoRil(NPRil) = Val(Trim(Mid(line, 32, 10)))
                                        Case "V1"
                                            'Asnte
                                            Libretto.LibStaz(NStaz).ZenPtoRil(NPRil) = Val(Trim(Mid(line, 32, 10)))
                                        ' For "h", the corrected height difference (reading - hStr
                                        ' + QuoteSt) is parked in ZenPtoRil, then turned into a
                                        ' zenith using the DistPtoRil already set by an earlier
                                        ' slot on this line.
                                        Case "h" 'o v2
                                            'dislivello
                                            Libretto.LibStaz(NStaz).ZenPtoRil(NPRil) = Val(Trim(Mid(line, 32, 10))) - hStr + QuoteSt
                                            'Conversione in gradi centesimali con correzione anamorfosi
                                            If Libretto.LibStaz(NStaz).DistPtoRil(NPRil) <> 0 Then i = Atan(Libretto.LibStaz(NStaz).ZenPtoRil(NPRil) / Libretto.LibStaz(NStaz).DistPtoRil(NPRil)) Else i = PI / 180 * 90
                                            'Correzione anamorfosi
                                            If i <> PI / 180 * 90 Then Libretto.LibStaz(NStaz).DistPtoRil(NPRil) = Libretto.LibStaz(NStaz).DistPtoRil(NPRil) / Cos(i)
                                            ' Example: a difference of 1 over a distance of 100
                                            ' gives i = atan(0.01) ≈ 0.0100 rad, the distance
                                            ' becomes 100/cos(i) ≈ 100.005, and the zenith is (π/2
                                            ' − 0.0100)·200/π ≈ 99.3634 gon. With a distance of 0,
                                            ' i stays π/2, the distance is left alone and the
                                            ' zenith becomes 0.
                                            i = PI / 180 * 90 - i
                                            ' Multiplying by 200/π converts radians to gon
                                            ' (centesimal degrees).
                                            Libretto.LibStaz(NStaz).ZenPtoRil(NPRil) = i * 200 / PI
                                    End Select

                                    'principio di analisi
                                    Select Case Trim(Mid(line, 48, 2))
                                        ' The second slot uses the same rules; a field it sets
                                        ' overwrites any value the first slot wrote.
                                        Case "SD", "HD"
                                            Libretto.LibStaz(NStaz).DistPtoRil(NPRil) = Val(Trim(Mid(line, 52, 10)))
                                        Case "Hz"
                                            Libretto.LibStaz(NStaz).AzimPtoRil(NPRil) = Val(Trim(Mid(line, 52, 10)))
                                        Case "V1"
                                            'Asnte
                                            Libretto.LibStaz(NStaz).ZenPtoRil(NPRil) = Val(Trim(Mid(line, 52, 10)))
                                        ' Only a distance from the first slot is visible here; a
                                        ' distance given in the third slot arrives too late for
                                        ' this conversion.
                                        Case "h" 'o v2
                                            'dislivello
                                            Libretto.LibStaz(NStaz).ZenPtoRil(NPRil) = Val(Trim(Mid(line, 52, 10))) - hStr + QuoteSt
                                            'Conversione in gradi centesimali con correzione anamorfosi
                                            If Libretto.LibStaz(NStaz).DistPtoRil(NPRil) <> 0 Then i = Atan(Libretto.LibStaz(NStaz).ZenPtoRil(NPRil) / Libretto.LibStaz(NStaz).DistPtoRil(NPRil)) Else i = PI / 180 * 90
                                            'Correzione anamorfosi
                                            If i <> PI / 180 * 90 Then Libretto.LibStaz(NStaz).DistPtoRil(NPRil) = Libretto.LibStaz(NStaz).DistPtoRil(NPRil) / Cos(i)
                                            'fine
                                            i = PI / 180 * 90 - i
                                            Libretto.LibStaz(NStaz).ZenPtoRil(NPRil) = i * 200 / PI
                                    End Select

                                    'principio di analisi
                                    Select Case Trim(Mid(line, 68, 2))
                                        ' The third slot is parsed last, so its values win over
                                        ' the earlier two.
                                        Case "SD", "HD"
                                            Libretto.LibStaz(NStaz).DistPtoRil(NPRil) = Val(Trim(Mid(line, 72, 10)))
                                        Case "Hz"
                                            Libretto.LibStaz(NStaz).AzimPtoRil(NPRil) = Val(Trim(Mid(line, 72, 10)))
                                        Case "V1"
                                            'Asnte
                                            Libretto.LibStaz(NStaz).ZenPtoRil(NPRil) = Val(Trim(Mid(line, 72, 10)))
                                        ' Uses whatever distance the first two slots left.
                                        Case "h" 'o v2
                                            'dislivello
                                            Libretto.LibStaz(NStaz).ZenPtoRil(NPRil) = Val(Trim(Mid(line, 72, 10))) - hStr + QuoteSt
                                            'Conversione in gradi centesimali con correzione anamorfosi
                                            If Libretto.LibStaz(NStaz).DistPtoRil(NPRil) <> 0 Then i = Atan(Libretto.LibStaz(NStaz).ZenPtoRil(NPRil) / Libretto.LibStaz(NStaz).DistPtoRil(NPRil)) Else i = PI / 180 * 90
                                            'Correzione anamorfosi
                                            If i <> PI / 180 * 90 Then Libretto.LibStaz(NStaz).DistPtoRil(NPRil) = Libretto.LibStaz(NStaz).DistPtoRil(NPRil) / Cos(i)
                                            'fine
                                            i = PI / 180 * 90 - i
                                            Libretto.LibStaz(NStaz).ZenPtoRil(NPRil) = i * 200 / PI
                                    End Select

                                End If
                            End If

                    End Select
                End If

            Loop


        Catch ex As Exception
            ' On any exception the user sees the translated message and the method returns False
            ' without setting title or notes; the entries added so far stay in Libretto.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            fs.Close()
            Return False
        End Try

        ' Title, notes and timestamp are written only after the whole file has been read.
        Libretto.Titolo = titolo
        Libretto.Annotazioni = "Importazione file in formato Zeiss/Trimble R5"
        ' The timestamp is day/month/year with a 24-hour time.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        fs.Close()
        fs.Dispose()

        'Verifiche per log
        If NStaz = 0 And NPRil = 0 And ErrGa = 0 And ErrGp = 0 And ErrAl = 0 Then
            'File non valido
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' NPRil can only grow once a station exists, so this failure means no station was
            ' opened.
            Return False
        End If

        ' Success is reported even when the stations opened have no points.
        Return True

    End Function


    ''' <summary>
    ''' Each line is split on commas; the first field, compared in upper case, selects the record
    ''' type, and later fields carry two-letter prefixes that are stripped before use.
    ''' </summary>
    Private Function Importa_Pentax800(ByVal FileStrum As String) As Boolean

        'APRIRE E LEGGERE FILE
        ''Carica in LibrettoTPS dati del file strumentale
        Dim NStaz, NPRil As Short
        Dim hStr As Single
        ' hStr is the instrument height ("HI") and HRp the reflector height ("HR"), both taken
        ' from the latest LS line.
        Dim HRp As Single
        Dim titolo As String


        'DEFINIZIONI VARIABILI PER IL LOG
        Dim ErrS As Short = 0
        Dim ErrP As Short = 0
        Dim ErrGa As Short = 0
        Dim ErrGp As Short = 0
        Dim ErrAl As Short = 0

        ' Resets the lists as in the Zeiss importer, with index 0 left as a placeholder.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        ' This default title stays unless a JB line supplies a non-blank one.
        titolo = "Pentax serie 800"

        ' s is the value estrai returns; it is compared with 7 to decide whether field index 6 is
        ' read.
        Dim s As Short 'Icp di separazione parametri dato
        Dim line As String
        Dim fs As New StreamReader(FileStrum, GetFileEncoding(FileStrum))

        Try

            'LEGGERE il FILE 
            Do While Not fs.EndOfStream

                'Leggo una linea del file
                line = fs.ReadLine().Trim()
                ' Lines shorter than 4 characters are skipped.
                If Len(line) >= 4 Then

                    ' After this call the fields are read by index from StrEstr.
                    s = estrai(",", line, 7)

                    Select Case StrEstr(0).ToUpper

                        ' When several JB lines exist, the last non-blank one sets the title.
                        Case "JB"
                            'note e annotazioni
                            If StrEstr(1).Trim <> "" Then titolo = StrEstr(1).Trim

                        Case "OC" 'inizio misure
                            'STAZIONE (per la PENTAX è quindi, oltre che tale, anche id di lavoro)
                            NStaz += 1
                            ' Point numbering restarts at each OC line.
                            NPRil = 0
                            ' A station opens on every OC line, even one whose name repeats an
                            ' earlier station.
                            ReDim Preserve Libretto.LibStaz(NStaz)
                            ReDim Preserve Libretto.LibStaz(NStaz).NomePtoRil(NPRil)

                            ' Every "OP" or "op" anywhere in the field is removed, so "OP12"
                            ' becomes "12"; a mixed-case "Op" is kept.
                            Libretto.LibStaz(NStaz).NomeStaz = StrEstr(1).Replace("OP", "").Replace("op", "")
                            Libretto.LibStaz(NStaz).DescrStaz = "stazione"
                            ' Uses the height from the most recent LS; an LS after this OC
                            ' replaces it below.
                            Libretto.LibStaz(NStaz).HStaz = hStr

                        Case "LS" 'Dead man: letture alla stazione
                            ' After the prefix is removed, Val reads the leading number, so
                            ' "HI1.560" gives 1.56 and non-numeric text gives 0.
                            hStr = CSng(Val((StrEstr(1).Replace("HI", ""))))
                            HRp = CSng(Val((StrEstr(2).Replace("HR", ""))))

                            ' An LS before any OC only stores the heights for the next station.
                            If NStaz > 0 Then
                                Libretto.LibStaz(NStaz).HStaz = hStr
                            End If

                        ' SS and OB lines are handled the same way, and both are ignored until a
                        ' station exists.
                        Case "SS", "OB" 'letture sul punto
                            If NStaz > 0 Then
                                NPRil += 1
                                ReDim Preserve Libretto.LibStaz(NStaz).NomePtoRil(NPRil)
                                ReDim Preserve Libretto.LibStaz(NStaz).AzimPtoRil(NPRil)
                                ReDim Preserve Libretto.LibStaz(NStaz).ZenPtoRil(NPRil)
                                ReDim Preserve Libretto.LibStaz(NStaz).HPrPtoRil(NPRil)
                                ReDim Preserve Libretto.LibStaz(NStaz).DistPtoRil(NPRil)
                                ReDim Preserve Libretto.LibStaz(NStaz).DescrPtoRil(NPRil)
                                ReDim Preserve Libretto.LibStaz(NStaz).CodePtoRil(NPRil)

                                'p1 del comando di riga
                                If s >= 7 Then
                                    StrEstr(6) = StrEstr(6).Replace("DS", "").Trim
                                    If StrEstr(6) = "" Then StrEstr(6) = "nn"
                                    Libretto.LibStaz(NStaz).DescrPtoRil(NPRil) = StrEstr(6)
                                    Libretto.LibStaz(NStaz).CodePtoRil(NPRil) = StrEstr(6).ToUpper
                                Else
                                    Libretto.LibStaz(NStaz).DescrPtoRil(NPRil) = "nn"
                                    Libretto.LibStaz(NStaz).CodePtoRil(NPRil) = "NN"
                                End If

                                'nome pto
                                Libretto.LibStaz(NStaz).NomePtoRil(NPRil) = StrEstr(2).Replace("FP", "")

                                'letture pto distanza
                                Libretto.LibStaz(NStaz).DistPtoRil(NPRil) = Val(StrEstr(5).Replace("SD", ""))
                                ' Fields 3, 4 and 5 give azimuth ("AR"), zenith ("ZE") and slope
                                ' distance ("SD"); prefix removal is case-sensitive, so a
                                ' lower-case prefix makes Val return 0.
                                Libretto.LibStaz(NStaz).AzimPtoRil(NPRil) = Val(StrEstr(3).Replace("AR", ""))
                                Libretto.LibStaz(NStaz).ZenPtoRil(NPRil) = Val(StrEstr(4).Replace("ZE", ""))

                                ' Every point gets the reflector height from the last LS line read
                                ' before it.
                                Libretto.LibStaz(NStaz).HPrPtoRil(NPRil) = HRp

                            End If

                    End Select

                End If
            Loop

        Catch ex As Exception
            ' As in the Zeiss importer, an exception returns False and leaves the partly filled
            ' Libretto in place.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            fs.Close()
            Return False
        End Try

        Libretto.Titolo = titolo
        Libretto.Annotazioni = "Importazione file in formato Pentax 800"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        fs.Close()
        fs.Dispose()

        'Verifiche per log
        If NStaz = 0 And NPRil = 0 And ErrGa = 0 And ErrGp = 0 And ErrAl = 0 Then
            'File non valido
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' Reached only when no OC line was found.
            Return False
        End If

        ' A file with stations but no SS or OB lines still counts as a successful import.
        Return True

    End Function

#End Region

#End Region

End Class
