' Imports two total-station survey formats into the shared Libretto field book, with one parser
' per format. Each parser resets every Libretto array to a single empty slot and reads the file
' line by line. It appends stations to LibStaz from index 1 and, for each station, grows seven
' parallel observation arrays together, so one index names the same point in all of them. After
' parsing it sets the title, notes and timestamp, closes the reader and returns False when no
' station was created. REDA2 is read in three-line groups, SRG as single comma-separated records
' keyed by a type code.
Imports System.IO
Imports Language.Lingue.ModGlobalTranslate
Imports ConfigLib
Imports Newtonsoft.Json
Imports System.Security
Imports System.Security.Cryptography

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form



#Region "File strumentale: SokkiaREDA2"
    Private Function Importa_Sokkia_REDA2(FileStrum As String) As Boolean
        ' Index of the last observation added to the current station; a newly created station
        ' restarts it at 0, so its first observation goes to index 1.
        Dim Stazione As Short
        Dim NumStaz As Short
        ' These counters are never incremented in this function, so the closing validity check
        ' depends only on NumStaz.
        Dim NumPtoLivell As Short
        Dim NumPtoTagliato As Short
        Dim NumPtoPlan As Short
        Dim NumPtoAlt As Short

        ' Current three-line group: station name, measurement line, and a line that is either a
        ' description or a station record.
        Dim M(2) As String

        NumStaz = 0
        NumPtoLivell = 0
        NumPtoTagliato = 0
        NumPtoPlan = 0
        NumPtoAlt = 0

        '---- dimensiona array strutture memorizzazione dati
        ReDim Libretto.LibStaz(0)
        ' Upper bound 0 discards any previous import; parsed entries start at index 1.
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Dim NomeFileProgetto As String
        NomeFileProgetto = "Sokkia Psion ReDa 2"

        ' The reader is opened outside the Try, so a failure to open the file reaches the caller
        ' instead of the error box below.
        Dim File_Strum As New StreamReader(FileStrum, GetFileEncoding(FileStrum))

        Try
            Do While Not File_Strum.EndOfStream
                '---- scansione per pto rilevato
                M(0) = File_Strum.ReadLine.Trim

' Jump target that lets a line already held in M(0) start a new group without reading another
' line.
LetturaFirma:
                '---- lettura firma dato
                If M(0).Trim.ToUpper = "END" Then Exit Do
                M(1) = File_Strum.ReadLine.Trim
                If M(1).Trim.ToUpper = "END" Then Exit Do
                M(2) = File_Strum.ReadLine.Trim
                If M(2).Trim.ToUpper = "END" Then Exit Do

                ' A blank first line keeps the current station; otherwise a new station is
                ' appended only when CercaStazioneCele returns False.
                If M(0) <> "" Then
                    If Not CercaStazioneCele(M(0), NumStaz, Stazione) Then
                        NumStaz = NumStaz + 1
                        Stazione = 0
                        ReDim Preserve Libretto.LibStaz(NumStaz)
                        ReDim Preserve Libretto.LibStaz(NumStaz).NomePtoRil(Stazione)
                        Libretto.LibStaz(NumStaz).NomeStaz = M(0)
                        Libretto.LibStaz(NumStaz).DescrStaz = "stazione"
                        Libretto.LibStaz(NumStaz).HStaz = 0
                    End If
                End If

                '---- se riga è coordinata pto stazione
                If estrai(" ", M(2), 0) = 4 Then
                    estrai(" ", M(1), 0)
                    ' Val reads the leading number with a period decimal separator and gives 0 for
                    ' text; dividing by 1000 turns a field of 1550 into 1.55.
                    Libretto.LibStaz(NumStaz).HStaz = Val(StrEstr(0)) / 1000
                    M(0) = File_Strum.ReadLine.Trim
                    ' If estrai returns 1 for the new line, that line is taken as the next group's
                    ' station name and the parser jumps back without reading again.
                    If estrai(" ", M(0), 0) = 1 Then GoTo LetturaFirma

                    ' Without a station there is nowhere to store the observation, so it is
                    ' skipped.
                    If NumStaz <= 0 Then Continue Do
                    Stazione = Stazione + 1
                    ' All seven arrays are grown to the same bound so that index Stazione stays
                    ' aligned across them.
                    ReDim Preserve Libretto.LibStaz(NumStaz).NomePtoRil(Stazione)
                    ReDim Preserve Libretto.LibStaz(NumStaz).AzimPtoRil(Stazione)
                    ReDim Preserve Libretto.LibStaz(NumStaz).ZenPtoRil(Stazione)
                    ReDim Preserve Libretto.LibStaz(NumStaz).HPrPtoRil(Stazione)
                    ReDim Preserve Libretto.LibStaz(NumStaz).DistPtoRil(Stazione)
                    ReDim Preserve Libretto.LibStaz(NumStaz).DescrPtoRil(Stazione)
                    ReDim Preserve Libretto.LibStaz(NumStaz).CodePtoRil(Stazione)

                    Libretto.LibStaz(NumStaz).DescrPtoRil(Stazione) = "S" & Libretto.LibStaz(NumStaz).NomeStaz
                    Libretto.LibStaz(NumStaz).CodePtoRil(Stazione) = "NN"
                    ' StrEstr now holds the fields of the line just read into M(0), not M(1); S
                    ' and s are removed from the name, so S12 becomes 12.
                    Libretto.LibStaz(NumStaz).NomePtoRil(Stazione) = StrEstr(0).Replace("S", "").Replace("s", "")
                    Libretto.LibStaz(NumStaz).HPrPtoRil(Stazione) = Val(StrEstr(1))
                    Libretto.LibStaz(NumStaz).DistPtoRil(Stazione) = Val(StrEstr(2))
                    Libretto.LibStaz(NumStaz).ZenPtoRil(Stazione) = Val(StrEstr(3))
                    Libretto.LibStaz(NumStaz).AzimPtoRil(Stazione) = Val(StrEstr(4))
                Else
                    ' For an ordinary observation, positions 0 to 4 of the second line are name,
                    ' target height, distance, zenith and azimuth, and the third line is the
                    ' description.
                    estrai(" ", M(1), 0)
                    If NumStaz > 0 Then
                        Stazione = Stazione + 1
                        ReDim Preserve Libretto.LibStaz(NumStaz).NomePtoRil(Stazione)
                        ReDim Preserve Libretto.LibStaz(NumStaz).AzimPtoRil(Stazione)
                        ReDim Preserve Libretto.LibStaz(NumStaz).ZenPtoRil(Stazione)
                        ReDim Preserve Libretto.LibStaz(NumStaz).HPrPtoRil(Stazione)
                        ReDim Preserve Libretto.LibStaz(NumStaz).DistPtoRil(Stazione)
                        ReDim Preserve Libretto.LibStaz(NumStaz).DescrPtoRil(Stazione)
                        ReDim Preserve Libretto.LibStaz(NumStaz).CodePtoRil(Stazione)

                        ' An empty description defaults to nn, and its uppercase form becomes the
                        ' point code.
                        If M(2).Trim = "" Then M(2) = "nn"
                        Libretto.LibStaz(NumStaz).DescrPtoRil(Stazione) = M(2)
                        Libretto.LibStaz(NumStaz).CodePtoRil(Stazione) = M(2).ToUpper
                        Libretto.LibStaz(NumStaz).NomePtoRil(Stazione) = StrEstr(0)

                        Libretto.LibStaz(NumStaz).HPrPtoRil(Stazione) = Val(StrEstr(1))
                        Libretto.LibStaz(NumStaz).DistPtoRil(Stazione) = Val(StrEstr(2))
                        Libretto.LibStaz(NumStaz).ZenPtoRil(Stazione) = Val(StrEstr(3))
                        Libretto.LibStaz(NumStaz).AzimPtoRil(Stazione) = Val(StrEstr(4))
                    End If
                End If
            Loop
        Catch ex As Exception
            ' On any exception the user sees the message and the function returns False, while
            ' Libretto keeps whatever was parsed before the failure.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Importa_Sokkia_REDA2 = False

            File_Strum.Close()
            Exit Function
        End Try

        '---- attribuzione intestazione
        Libretto.Titolo = NomeFileProgetto
        Libretto.Annotazioni = "Importazione file in formato Sokkia Psion ReDa II"
        ' The timestamp uses day/month/year with 24-hour time.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        File_Strum.Close()
        File_Strum.Dispose()

        '---- test validità importazione
        If (NumStaz = 0) And (NumPtoLivell = 0) And (NumPtoTagliato = 0) And
            (NumPtoPlan = 0) And (NumPtoAlt = 0) Then
            ' Because only NumStaz ever changes, this message appears exactly when the file
            ' produced no station.
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Importa_Sokkia_REDA2 = False
            Exit Function
        Else
            Importa_Sokkia_REDA2 = True
        End If

    End Function
#End Region

#Region "File strumentale: Sokkia SRG"
    Private Function Importa_Sokkia_SRG(FileStrum As String) As Boolean
        Dim M As String
        Dim Stazione As Short
        Dim NumStaz As Short = 0
        Dim NumPtoLivell As Short = 0
        Dim NumPtoTagliato As Short = 0
        Dim NumPtoPlan As Short = 0
        Dim NumPtoAlt As Short = 0

        '---- dimensiona array strutture memorizzazione dati
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Dim NomeFileProgetto As String
        NomeFileProgetto = "Sokkia SRG"

        Dim File_Strum As New StreamReader(FileStrum, GetFileEncoding(FileStrum))

        Try
            Do While Not File_Strum.EndOfStream
                '---- scansione per pto rilevato
                M = File_Strum.ReadLine.Trim
                ' Splits the record on commas into StrEstr; field 0 is the record type, 1 for a
                ' station and 2 for an observation, and any other type is ignored.
                estrai(",", M, 7)
                If StrEstr(0) = "1" Then
                    NumStaz = NumStaz + 1
                    Stazione = 0
                    ReDim Preserve Libretto.LibStaz(NumStaz)
                    ReDim Preserve Libretto.LibStaz(NumStaz).NomePtoRil(Stazione)
                    Libretto.LibStaz(NumStaz).NomeStaz = StrEstr(1)
                    ' Unlike REDA2, the station height is stored as read, without dividing by
                    ' 1000.
                    Libretto.LibStaz(NumStaz).HStaz = Val(StrEstr(6))
                    If StrEstr(2) = "" Then StrEstr(2) = "Stazione"
                    Libretto.LibStaz(NumStaz).DescrStaz = StrEstr(2)
                End If

                '---- lettura firma dato
                If StrEstr(0) = "2" Then
                    ' Each observation is attached to the station from the most recent type 1
                    ' record.
                    Stazione = Stazione + 1
                    ReDim Preserve Libretto.LibStaz(NumStaz).NomePtoRil(Stazione)
                    ReDim Preserve Libretto.LibStaz(NumStaz).AzimPtoRil(Stazione)
                    ReDim Preserve Libretto.LibStaz(NumStaz).ZenPtoRil(Stazione)
                    ReDim Preserve Libretto.LibStaz(NumStaz).HPrPtoRil(Stazione)
                    ReDim Preserve Libretto.LibStaz(NumStaz).DistPtoRil(Stazione)
                    ReDim Preserve Libretto.LibStaz(NumStaz).DescrPtoRil(Stazione)
                    ReDim Preserve Libretto.LibStaz(NumStaz).CodePtoRil(Stazione)
                    If StrEstr(1) = "" Then StrEstr(1) = "non_valido"
                    Libretto.LibStaz(NumStaz).NomePtoRil(Stazione) = StrEstr(1)
                    ' Field positions here are distance 2, zenith 3, azimuth 4, target height 5
                    ' and description 6, which differ from the REDA2 order.
                    Libretto.LibStaz(NumStaz).HPrPtoRil(Stazione) = Val(StrEstr(5).Trim)
                    If StrEstr(6) = "" Then StrEstr(6) = "nn"
                    Libretto.LibStaz(NumStaz).DescrPtoRil(Stazione) = StrEstr(6)
                    Libretto.LibStaz(NumStaz).CodePtoRil(Stazione) = StrEstr(6).ToUpper
                    Libretto.LibStaz(NumStaz).AzimPtoRil(Stazione) = Val(StrEstr(4))
                    Libretto.LibStaz(NumStaz).ZenPtoRil(Stazione) = Val(StrEstr(3))
                    Libretto.LibStaz(NumStaz).DistPtoRil(Stazione) = Val(StrEstr(2))
                End If
            Loop
        Catch ex As Exception
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Importa_Sokkia_SRG = False

            File_Strum.Close()
            Exit Function
        End Try

        '---- attribuzione intestazione
        Libretto.Titolo = NomeFileProgetto
        Libretto.Annotazioni = "Importazione file in formato Sokkia SRG"
        ' The header is written only after a parse that raised no exception.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        File_Strum.Close()
        File_Strum.Dispose()

        '---- test validità importazione
        If (NumStaz = 0) And (NumPtoLivell = 0) And (NumPtoTagliato = 0) And
            (NumPtoPlan = 0) And (NumPtoAlt = 0) Then
            ' As in REDA2, only NumStaz is counted, so an import fails only when no type 1 record
            ' was found.
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Importa_Sokkia_SRG = False
        Else
            Importa_Sokkia_SRG = True
        End If
    End Function
#End Region
End Class
