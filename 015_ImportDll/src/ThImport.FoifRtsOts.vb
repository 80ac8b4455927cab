' Reads a Foif RTS/OTS instrument text file line by line and rebuilds the shared Libretto field
' book from it, in two variants that differ only in how angle and vertical readings are scaled.
' The first space-delimited token of each line picks the record: JOB sets the title, STN opens a
' new station, SS/FS/BS append a sighted point to the current station, and SD, HD or HV fill that
' point's horizontal angle, zenith and distance. Both functions reset every Libretto array before
' reading, so a call replaces the previous content even when it stops partway. Each case splits
' its fields with estrai and then reads them from StrEstr right after that call.
Imports System.Data.SQLite
Imports System.IO
Imports Language.Lingue.ModGlobalTranslate
Imports NorbeRix.ThDataBase
Imports NorbeRix.ModGlob
Imports NorbeRix.Libretto
Imports ConfigLib.Config
Imports System.IO.Ports
Imports EvreRia.My.Resources
Imports EvreRia.ThCommonFunctions

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Region "Importazione da file di testo"
    ''' <summary>
    ''' Parses the first-series format, where angle fields arrive scaled by 10000 and the HD
    ''' vertical value by 1000. It returns True when at least one STN record was read; on a failure
    ''' it shows a message and returns False, leaving whatever had already been written to Libretto.
    ''' </summary>
    Private Function Importa_Foif_RTS_OTS(ByVal FileStrum As String) As Boolean
        Dim Progressivo As Short
        Dim Titolo As String
        Dim TipoRec As String
        Dim Caratteri As String

        ' Inizializzazione array delle misure
        Dim j As Short = 0 'LibrettoTPS
        Dim k As Short = 0 'LibrettoGPS
        Dim l As Short = 0 'LibrettoAllin
        Dim m As Short = 0 'LibrettoLatLong
        Dim n As Short = 0 'LibrettoLivell

        ' Every collection is cut back to a single empty slot, so data from an earlier import
        ' never mixes with this file.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Titolo = "Foif RTS/OTS"

        ' Verrà impostato al numero del punto stazione.
        Progressivo = 0

        ' The reader is closed by hand on each exit path below, both the early returns and the
        ' normal end.
        Dim leggi As StreamReader = New StreamReader(FileStrum, GetFileEncoding(FileStrum))

        Dim sData As String
        Dim SearchValue As Short
        Dim Indice As String
        Try
            Do While Not leggi.EndOfStream
                sData = leggi.ReadLine()
                ' InStr is 1-based, so SearchValue is the position of the first space and 0 means
                ' none; lines with no space are skipped entirely.
                SearchValue = InStr(sData, " ")
                If SearchValue > 0 Then
                    ' Left keeps the space itself, which Trim removes; UCase makes the keywords
                    ' case-insensitive, e.g. "stn A1,1.5,x" gives "STN".
                    TipoRec = UCase(Trim(Microsoft.VisualBasic.Left(sData, SearchValue)))
                    Select Case TipoRec
                        Case "JOB"
                            ' Mid from SearchValue starts at the space, so trimming leaves the
                            ' rest of the line; a JOB line with nothing after the keyword sets the
                            ' title to "Senza nome".
                            Indice = Mid(sData, SearchValue).Trim
                            If Indice <> "" Then
                                Titolo = Indice
                            Else
                                Titolo = "Senza nome"
                            End If
                        Case "STN"
                            ' Starting a station resets Progressivo, so measurement records after
                            ' STN are ignored until an SS, FS or BS record opens a point for it.
                            j = j + 1
                            Progressivo = 0
                            ReDim Preserve Libretto.LibStaz(0 To j)
                            ' Only NomePtoRil is sized here; the other point arrays of this
                            ' station are created when its first point arrives.
                            ReDim Preserve Libretto.LibStaz(j).NomePtoRil(0 To Progressivo)
                            Caratteri = Mid(sData, SearchValue).Trim
                            ' Expects "name,height,description"; an empty name aborts the whole
                            ' import, while an empty description becomes "stazione". Val turns a
                            ' missing or non-numeric height into 0.
                            estrai(",", Caratteri, 3)
                            If Trim(StrEstr(0)) = "" Then
                                MessageBox.Show(TradGlob.Traduci("Nome stazione non valido.", striLingua, "TabMsg"), TradGlob.Traduci("Importa file Foif", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                leggi.Close()
                                Return False
                            End If
                            Libretto.LibStaz(j).NomeStaz = StrEstr(0)
                            Libretto.LibStaz(j).HStaz = Val(StrEstr(1))
                            If Trim(StrEstr(2)) = "" Then
                                StrEstr(2) = "stazione"
                            End If
                            Libretto.LibStaz(j).DescrStaz = StrEstr(2)
                        Case "SS", "FS", "BS"
                            ' Solo i punti battuti in PS sono importati in MPT. Per ora
                            Progressivo = Progressivo + 1
                            ' All seven parallel arrays grow together so one index addresses the
                            ' same point in each; a new point's angles and distance stay 0 until a
                            ' measurement record fills them.
                            ReDim Preserve Libretto.LibStaz(j).NomePtoRil(0 To Progressivo)
                            ReDim Preserve Libretto.LibStaz(j).AzimPtoRil(0 To Progressivo)
                            ReDim Preserve Libretto.LibStaz(j).ZenPtoRil(0 To Progressivo)
                            ReDim Preserve Libretto.LibStaz(j).HPrPtoRil(0 To Progressivo)
                            ReDim Preserve Libretto.LibStaz(j).DistPtoRil(0 To Progressivo)
                            ReDim Preserve Libretto.LibStaz(j).DescrPtoRil(0 To Progressivo)
                            ReDim Preserve Libretto.LibStaz(j).CodePtoRil(0 To Progressivo)
                            Caratteri = Mid(sData, SearchValue).Trim
                            ' Fields are name, target height and description; the description,
                            ' defaulting to "nn", is also stored uppercased as the point code.
                            estrai(",", Caratteri, 3)
                            If Trim(StrEstr(0)) = "" Then
                                StrEstr(0) = "non_valido"
                            End If
                            Libretto.LibStaz(j).NomePtoRil(Progressivo) = StrEstr(0)
                            Libretto.LibStaz(j).HPrPtoRil(Progressivo) = Val(StrEstr(1))
                            If StrEstr(2) = "" Then StrEstr(2) = "nn"
                            Libretto.LibStaz(j).DescrPtoRil(Progressivo) = StrEstr(2)
                            Libretto.LibStaz(j).CodePtoRil(Progressivo) = StrEstr(2).ToUpper
                        Case "SD"
                            ' A measurement with no open point, such as one directly after STN, is
                            ' dropped.
                            If Progressivo <= 0 Then Continue Do
                            Caratteri = Mid(sData, SearchValue).Trim
                            estrai(",", Caratteri, 3)
                            ' SD fields are horizontal angle, zenith and slope distance; angles
                            ' arrive as integers scaled by 10000, e.g. 1234567 becomes 123.4567.
                            Libretto.LibStaz(j).AzimPtoRil(Progressivo) = Val(StrEstr(0)) / 10000
                            Libretto.LibStaz(j).ZenPtoRil(Progressivo) = Val(StrEstr(1)) / 10000
                            Libretto.LibStaz(j).DistPtoRil(Progressivo) = Val(StrEstr(2))
                        Case "HD"
                            If Progressivo <= 0 Then Continue Do
                            Caratteri = Mid(sData, SearchValue).Trim
                            estrai(",", Caratteri, 3)
                            ' HD carries horizontal angle, a vertical value and horizontal
                            ' distance; the vertical value, divided by 1000, sits in ZenPtoRil
                            ' only until the zenith is computed below.
                            Libretto.LibStaz(j).AzimPtoRil(Progressivo) = Val(StrEstr(0)) / 10000
                            Libretto.LibStaz(j).ZenPtoRil(Progressivo) = Val(StrEstr(1)) / 1000
                            Libretto.LibStaz(j).DistPtoRil(Progressivo) = Val(StrEstr(2))
                            ' Slope distance is the hypotenuse of horizontal distance and vertical
                            ' value, e.g. horizontal 3 and raw vertical 4000 (so 4) give 5.
                            Libretto.LibStaz(j).DistPtoRil(Progressivo) = Math.Sqrt(Math.Pow(Libretto.LibStaz(j).DistPtoRil(Progressivo), 2) + Math.Pow(Libretto.LibStaz(j).ZenPtoRil(Progressivo), 2))
                            If Libretto.LibStaz(j).DistPtoRil(Progressivo) > 0 Then
                                ' The zenith is acos(vertical / slope) turned from radians into
                                ' gon with 200/π: for 4 over 5, acos(0.8) ≈ 0.6435 rad ≈ 40.97
                                ' gon. The positive-slope check keeps the division from running on
                                ' 0.
                                Libretto.LibStaz(j).ZenPtoRil(Progressivo) = Math.Acos(Libretto.LibStaz(j).ZenPtoRil(Progressivo) / Libretto.LibStaz(j).DistPtoRil(Progressivo))
                                Libretto.LibStaz(j).ZenPtoRil(Progressivo) = Libretto.LibStaz(j).ZenPtoRil(Progressivo) * 200 / Math.PI
                            Else
                                ' Se Zen presente come 0, nel caso in cui è presente
                                ' solo Distanza Inclinata, la Dist vera e propria risulta essere Inf
                                Libretto.LibStaz(j).ZenPtoRil(Progressivo) = 0
                            End If
                        Case "HV"
                            If Progressivo <= 0 Then Continue Do
                            Caratteri = Mid(sData, SearchValue).Trim
                            ' HV has only two fields, angles scaled as in SD; distance is set to
                            ' 0, marking an angles-only observation.
                            estrai(",", Caratteri, 2)
                            Libretto.LibStaz(j).AzimPtoRil(Progressivo) = Val(StrEstr(0)) / 10000
                            Libretto.LibStaz(j).ZenPtoRil(Progressivo) = Val(StrEstr(1)) / 10000
                            Libretto.LibStaz(j).DistPtoRil(Progressivo) = 0
                    End Select
                End If
            Loop
        Catch ex As Exception
            ' Any exception while parsing ends the import with the exception text shown; the
            ' Libretto arrays keep what was filled before the error.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            leggi.Close()
            Return False
        End Try

        ' Title, annotation and timestamp are written only after the whole file was read, so a
        ' failed import does not set them.
        Libretto.Titolo = Titolo
        Libretto.Annotazioni = "Importazione Foif RTS/OTS (Prima serie)"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        leggi.Close()
        leggi.Dispose()

        ' All counters are tested together; with the cases above, the outcome depends on whether
        ' any STN record was read, so a file with only JOB or point lines fails.
        If j = 0 And k = 0 And l = 0 And m = 0 And n = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Same parser for the second-series format: SD, HD and HV angle and vertical fields are taken
    ''' as written, with no scaling, and the result and failure rules match the first series.
    ''' </summary>
    Private Function Importa_Foif_RTS_OTS_2(ByVal FileStrum As String) As Boolean
        Dim Progressivo As Short
        Dim Titolo As String
        Dim TipoRec As String
        Dim Caratteri As String

        ' Inizializzazione array delle misure
        Dim j As Short = 0 'LibrettoTPS
        Dim k As Short = 0 'LibrettoGPS
        Dim l As Short = 0 'LibrettoAllin
        Dim m As Short = 0 'LibrettoLatLong
        Dim n As Short = 0 'LibrettoLivell

        ' As in the first series, every collection is emptied first so a partial read never mixes
        ' with earlier data.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Titolo = "Foif RTS/OTS"

        ' Verrà impostato al numero del punto stazione.
        Progressivo = 0

        Dim leggi As StreamReader = New StreamReader(FileStrum, GetFileEncoding(FileStrum))

        Dim sData As String
        Dim SearchValue As Short
        Dim Indice As String
        Try
            Do While Not leggi.EndOfStream
                sData = leggi.ReadLine()
                ' Lines without a space are skipped; the keyword is the text before the first
                ' space.
                SearchValue = InStr(sData, " ")
                If SearchValue > 0 Then
                    TipoRec = UCase(Trim(Microsoft.VisualBasic.Left(sData, SearchValue)))
                    Select Case TipoRec
                        Case "JOB"
                            Indice = Mid(sData, SearchValue).Trim
                            Indice = Trim(Indice)
                            If Indice <> "" Then
                                Titolo = Indice
                            Else
                                Titolo = "Senza nome"
                            End If
                        Case "STN"
                            ' A new station resets the point counter, so measurements before its
                            ' first SS, FS or BS line are dropped.
                            j = j + 1
                            Progressivo = 0
                            ReDim Preserve Libretto.LibStaz(0 To j)
                            ReDim Preserve Libretto.LibStaz(j).NomePtoRil(0 To Progressivo)
                            Caratteri = Mid(sData, SearchValue).Trim
                            ' An empty station name stops the import and returns False; height
                            ' defaults to 0 through Val and description to "stazione".
                            estrai(",", Caratteri, 3)
                            If Trim(StrEstr(0)) = "" Then
                                MessageBox.Show(TradGlob.Traduci("Nome stazione non valido.", striLingua, "TabMsg"), TradGlob.Traduci("Importa file Foif", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                leggi.Close()
                                Return False
                            End If
                            Libretto.LibStaz(j).NomeStaz = StrEstr(0)
                            Libretto.LibStaz(j).HStaz = Val(StrEstr(1))
                            If Trim(StrEstr(2)) = "" Then
                                StrEstr(2) = "stazione"
                            End If
                            Libretto.LibStaz(j).DescrStaz = StrEstr(2)
                        Case "SS", "FS", "BS"
                            ' Solo i punti battuti in PS sono importati in MPT. Per ora
                            Progressivo = Progressivo + 1
                            ' The parallel point arrays are extended together so they keep the
                            ' same length for station j.
                            ReDim Preserve Libretto.LibStaz(j).NomePtoRil(0 To Progressivo)
                            ReDim Preserve Libretto.LibStaz(j).AzimPtoRil(0 To Progressivo)
                            ReDim Preserve Libretto.LibStaz(j).ZenPtoRil(0 To Progressivo)
                            ReDim Preserve Libretto.LibStaz(j).HPrPtoRil(0 To Progressivo)
                            ReDim Preserve Libretto.LibStaz(j).DistPtoRil(0 To Progressivo)
                            ReDim Preserve Libretto.LibStaz(j).DescrPtoRil(0 To Progressivo)
                            ReDim Preserve Libretto.LibStaz(j).CodePtoRil(0 To Progressivo)
                            Caratteri = Mid(sData, SearchValue).Trim
                            estrai(",", Caratteri, 3)
                            If Trim(StrEstr(0)) = "" Then
                                StrEstr(0) = "non_valido"
                            End If
                            Libretto.LibStaz(j).NomePtoRil(Progressivo) = StrEstr(0)
                            Libretto.LibStaz(j).HPrPtoRil(Progressivo) = Val(StrEstr(1))
                            If StrEstr(2) = "" Then StrEstr(2) = "nn"
                            Libretto.LibStaz(j).DescrPtoRil(Progressivo) = StrEstr(2)
                            Libretto.LibStaz(j).CodePtoRil(Progressivo) = StrEstr(2).ToUpper
                        Case "SD"
                            If Progressivo <= 0 Then Continue Do
                            Caratteri = Mid(sData, SearchValue).Trim
                            estrai(",", Caratteri, 3)
                            ' Second-series angles are already in final units, so Val passes them
                            ' through unchanged.
                            Libretto.LibStaz(j).AzimPtoRil(Progressivo) = Val(StrEstr(0))
                            Libretto.LibStaz(j).ZenPtoRil(Progressivo) = Val(StrEstr(1))
                            Libretto.LibStaz(j).DistPtoRil(Progressivo) = Val(StrEstr(2))
                        Case "HD"
                            If Progressivo <= 0 Then Continue Do
                            Caratteri = Mid(sData, SearchValue).Trim
                            estrai(",", Caratteri, 3)
                            Libretto.LibStaz(j).AzimPtoRil(Progressivo) = Val(StrEstr(0))
                            ' The vertical value is used unscaled, so horizontal 3 and vertical 4
                            ' give slope 5 and, through the formula below, a zenith of about 40.97
                            ' gon.
                            Libretto.LibStaz(j).ZenPtoRil(Progressivo) = Val(StrEstr(1))
                            Libretto.LibStaz(j).DistPtoRil(Progressivo) = Val(StrEstr(2))
                            Libretto.LibStaz(j).DistPtoRil(Progressivo) = Math.Sqrt(Math.Pow(Libretto.LibStaz(j).DistPtoRil(Progressivo), 2) + Math.Pow(Libretto.LibStaz(j).ZenPtoRil(Progressivo), 2))
                            ' The slope is zero only when both horizontal distance and vertical
                            ' value are 0; the zenith is then set to 0 instead of dividing by
                            ' zero.
                            If Libretto.LibStaz(j).DistPtoRil(Progressivo) > 0 Then
                                Libretto.LibStaz(j).ZenPtoRil(Progressivo) = Math.Acos(Libretto.LibStaz(j).ZenPtoRil(Progressivo) / Libretto.LibStaz(j).DistPtoRil(Progressivo))
                                Libretto.LibStaz(j).ZenPtoRil(Progressivo) = Libretto.LibStaz(j).ZenPtoRil(Progressivo) * 200 / Math.PI
                            Else
                                ' Se Zen presente come 0, nel caso in cui è presente
                                ' solo Distanza Inclinata, la Dist vera e propria risulta essere Inf
                                Libretto.LibStaz(j).ZenPtoRil(Progressivo) = 0
                            End If
                        Case "HV"
                            If Progressivo <= 0 Then Continue Do
                            Caratteri = Mid(sData, SearchValue).Trim
                            estrai(",", Caratteri, 2)
                            ' Angles only, taken as written; distance 0 marks the observation as
                            ' having no range.
                            Libretto.LibStaz(j).AzimPtoRil(Progressivo) = Val(StrEstr(0))
                            Libretto.LibStaz(j).ZenPtoRil(Progressivo) = Val(StrEstr(1))
                            Libretto.LibStaz(j).DistPtoRil(Progressivo) = 0
                    End Select
                End If
            Loop
        Catch ex As Exception
            ' Errors end the import with the exception text; the reader is closed and Libretto
            ' keeps its partial content.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            leggi.Close()
            Return False
        End Try

        Libretto.Titolo = Titolo
        ' The annotation records which series parsed the file, the only field set differently from
        ' the first variant.
        Libretto.Annotazioni = "Importazione Foif RTS/OTS (Seconda serie)"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        leggi.Close()
        leggi.Dispose()

        ' Fails when no station was read, after the reader has already been closed.
        If j = 0 And k = 0 And l = 0 And m = 0 And n = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If

    End Function
#End Region

End Class
