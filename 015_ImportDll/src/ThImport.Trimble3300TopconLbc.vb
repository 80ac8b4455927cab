' Two importers load a surveying instrument's text file into the shared Libretto record, and each
' one first resets every Libretto collection to a single empty slot. Each reads the file line by
' line and starts a LibStaz station entry when a new station appears. For each observation it
' grows that station's parallel per-point arrays (name, azimuth, zenith, target height, distance,
' description, code) by one, leaving index 0 unused. The Trimble 3300 reader cuts fixed columns,
' while the Topcon lbc reader splits comma-separated rows via estrai/StrEstr. Both return False on
' an exception or when no station was created.
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits Form

#Region "Formati newntop"

#Region "Trimble 3300"
    ''' <summary>
    ''' Fixed-column reader: Mid is 1-based, so Mid(Riga, 9, 5) covers characters 9 to 13. ff1 holds
    ''' the value labelled th, which feeds each point's HPrPtoRil. ff2 holds the value labelled ih,
    ''' which feeds each new station's HStaz.
    ''' </summary>
    Private Function Importa_Trimble3300(FileStrum As String) As Boolean
        Dim no1, no2, no3, no4, no5 As Short
        Dim nPto As Short
        Dim ii1, ii2, ii3 As Short
        Dim ff1, ff2, ff3, ff4, ff5, ff6 As Single
        Dim ErroreEsecuzione As Boolean
        Dim fDsRes As String
        no1 = 0 : no2 = 0 : no3 = 0 : no4 = 0 : no5 = 0
        ' Each collection gets one element at index 0, so a stale import cannot leak in and the
        ' first real station lands at index 1.
        Libretto.LibStaz = New LibrettoTPS(0) {}
        Libretto.LibGPS = New LibrettoGPS(0) {}
        Libretto.LibAllin = New LibrettoAllin(0) {}
        Libretto.LibLatLong = New LibrettoLatLong(0) {}
        Libretto.LibLivell = New LibrettoLivell(0) {}
        Libretto.LibXYZ = New LibrettoXYZ(0) {}
        Libretto.Inquadramenti = New LibrettoInquadramenti(0) {}
        fDsRes = "Trimble 3300 ; Zeiss Elta45/55"
        Dim Riga As String
        Dim In_NomeStaz, In_CodeTipoPto As String
        Dim In_UnitDist, In_UnitAng As String
        Dim Sr As New IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            Do While Sr.EndOfStream = False
                Riga = Sr.ReadLine()
                ' A line reading END stops the import even if more lines follow.
                If Trim(Riga) = "END" Then Exit Do
                ' INPUT lines only update ff1/ff2, from a label at 37-38 with its value at 40-49
                ' or a label at 52-53 with its value at 55-66. The values persist for all later
                ' lines until the next INPUT line.
                If Mid(Riga, 9, 5) = "INPUT" Then
                    If Mid(Riga, 37, 2) = "th" Then ff1 = Val(Trim(Mid(Riga, 40, 10)))
                    If Mid(Riga, 37, 2) = "ih" Then ff2 = Val(Trim(Mid(Riga, 40, 10)))
                    If Mid(Riga, 52, 2) = "th" Then ff1 = Val(Trim(Mid(Riga, 55, 12)))
                    If Mid(Riga, 52, 2) = "ih" Then ff2 = Val(Trim(Mid(Riga, 55, 12)))
                Else
                    'se riga con stazione
                    In_NomeStaz = Mid(Riga, 14, 5)
                    ' Zeros become spaces, then LTrim, then spaces become zeros again, which
                    ' strips only leading zeros: "00100" becomes "  1  ", then "1  ", then "100".
                    In_NomeStaz = Replace(In_NomeStaz, "0", " ")
                    In_NomeStaz = LTrim(In_NomeStaz)
                    In_NomeStaz = Replace(In_NomeStaz, " ", "0")
                    ' A station entry is added on the first data line or when the name differs
                    ' from the current station. Consecutive lines with the same name share one
                    ' station, but a name that reappears after another station gets a new entry.
                    If no1 = 0 Then 'prima battuta
                        no1 += 1
                        nPto = 0
                        ReDim Preserve Libretto.LibStaz(no1)
                        ' Only NomePtoRil is sized here; the other per-point arrays are first
                        ' sized when the station's first point is added below.
                        ReDim Preserve Libretto.LibStaz(no1).NomePtoRil(nPto)
                        Libretto.LibStaz(no1).NomeStaz = In_NomeStaz
                        Libretto.LibStaz(no1).DescrStaz = "stazione"
                        Libretto.LibStaz(no1).HStaz = ff2
                    ElseIf Libretto.LibStaz(no1).NomeStaz <> In_NomeStaz Then
                        no1 += 1
                        nPto = 0
                        ReDim Preserve Libretto.LibStaz(no1)
                        ReDim Preserve Libretto.LibStaz(no1).NomePtoRil(nPto)
                        Libretto.LibStaz(no1).NomeStaz = In_NomeStaz
                        Libretto.LibStaz(no1).DescrStaz = "stazione"
                        Libretto.LibStaz(no1).HStaz = ff2
                    End If

                    'LEGGO INFO PUNTO
                    In_CodeTipoPto = Trim(Mid(Riga, 20, 8))
                    In_CodeTipoPto = Replace(In_CodeTipoPto, "0", " ")
                    In_CodeTipoPto = LTrim(In_CodeTipoPto)
                    In_CodeTipoPto = Replace(In_CodeTipoPto, " ", "0")

                    If In_CodeTipoPto <> "" Then
                        ' Every non-blank point line adds a new point, even if the name repeats an
                        ' earlier one.
                        nPto = nPto + 1
                        ReDim Preserve Libretto.LibStaz(no1).NomePtoRil(nPto)
                        ReDim Preserve Libretto.LibStaz(no1).AzimPtoRil(nPto)
                        ReDim Preserve Libretto.LibStaz(no1).ZenPtoRil(nPto)
                        ReDim Preserve Libretto.LibStaz(no1).HPrPtoRil(nPto)
                        ReDim Preserve Libretto.LibStaz(no1).DistPtoRil(nPto)
                        ReDim Preserve Libretto.LibStaz(no1).DescrPtoRil(nPto)
                        ReDim Preserve Libretto.LibStaz(no1).CodePtoRil(nPto)

                        Libretto.LibStaz(no1).NomePtoRil(nPto) = In_CodeTipoPto

                        ' In_NomeStaz is reused here for the point code in columns 28-31. A blank
                        ' code becomes "nn", stored as the description and in upper case as the
                        ' code.
                        In_NomeStaz = Trim(Mid(Riga, 28, 4))
                        If In_NomeStaz = "" Then In_NomeStaz = "nn"
                        Libretto.LibStaz(no1).DescrPtoRil(nPto) = In_NomeStaz
                        Libretto.LibStaz(no1).CodePtoRil(nPto) = In_NomeStaz.ToUpper
                        Libretto.LibStaz(no1).HPrPtoRil(nPto) = ff1

                        ' Three label/value slots are read in order: label 37-38 with value 40-50,
                        ' label 52-53 with value 55-66, and label 68-69 with value from 71 to the
                        ' end. SD or HD sets the distance, Hz the azimuth, V1 the zenith, and any
                        ' other label is ignored. Val returns 0 for non-numeric text.
                        In_UnitDist = Trim(Mid(Riga, 37, 2))
                        If In_UnitDist = "SD" Or In_UnitDist = "HD" Then
                            Libretto.LibStaz(no1).DistPtoRil(nPto) = Val(Trim(Mid(Riga, 40, 11)))
                        ElseIf In_UnitDist = "Hz" Then
                            Libretto.LibStaz(no1).AzimPtoRil(nPto) = Val(Trim(Mid(Riga, 40, 11)))
                        ElseIf In_UnitDist = "V1" Then
                            Libretto.LibStaz(no1).ZenPtoRil(nPto) = Val(Trim(Mid(Riga, 40, 11)))
                        ElseIf In_UnitDist = "h" Then
                            ' The h case stores the height difference (value - ff2 + ff1) in
                            ' ZenPtoRil, then turns the distance into sqrt(d² + dh²) and the
                            ' zenith into acos(dh / distance) in gon. For example, d=30, value 4
                            ' and ff1=ff2=1.5 give dh=4, distance 30.265 and zenith about 91.56.
                            ' This only works if a distance slot comes earlier on the same line.
                            Libretto.LibStaz(no1).ZenPtoRil(nPto) = Val(Trim(Mid(Riga, 40, 11))) - ff2 + ff1
                            If Libretto.LibStaz(no1).DistPtoRil(nPto) > 0 Then Libretto.LibStaz(no1).DistPtoRil(nPto) = Math.Sqrt((Math.Pow(Libretto.LibStaz(no1).DistPtoRil(nPto), 2)) + (Math.Pow(Libretto.LibStaz(no1).ZenPtoRil(nPto), 2)))
                            If Libretto.LibStaz(no1).DistPtoRil(nPto) > 0 Then
                                Libretto.LibStaz(no1).ZenPtoRil(nPto) = Math.Acos(Libretto.LibStaz(no1).ZenPtoRil(nPto) / Libretto.LibStaz(no1).DistPtoRil(nPto))
                                Libretto.LibStaz(no1).ZenPtoRil(nPto) = Libretto.LibStaz(no1).ZenPtoRil(nPto) * 200 / Math.PI
                            Else
                                ' With no distance yet, the zenith is set to 0, which avoids
                                ' dividing by zero in Acos.
                                Libretto.LibStaz(no1).ZenPtoRil(nPto) = 0
                            End If
                        End If

                        ' This is the second slot, with the same label rules; a distance here
                        ' replaces any value computed from the first slot.
                        In_UnitDist = Trim(Mid(Riga, 52, 2))
                        If In_UnitDist = "SD" Or In_UnitDist = "HD" Then
                            Libretto.LibStaz(no1).DistPtoRil(nPto) = Val(Trim(Mid(Riga, 55, 12)))
                        ElseIf In_UnitDist = "Hz" Then
                            Libretto.LibStaz(no1).AzimPtoRil(nPto) = Val(Trim(Mid(Riga, 55, 12)))
                        ElseIf In_UnitDist = "V1" Then
                            Libretto.LibStaz(no1).ZenPtoRil(nPto) = Val(Trim(Mid(Riga, 55, 12)))
                        ElseIf In_UnitDist = "h" Then
                            Libretto.LibStaz(no1).ZenPtoRil(nPto) = Val(Trim(Mid(Riga, 55, 12))) - ff2 + ff1
                            If Libretto.LibStaz(no1).DistPtoRil(nPto) > 0 Then Libretto.LibStaz(no1).DistPtoRil(nPto) = Math.Sqrt((Math.Pow(Libretto.LibStaz(no1).DistPtoRil(nPto), 2)) + (Math.Pow(Libretto.LibStaz(no1).ZenPtoRil(nPto), 2)))
                            If Libretto.LibStaz(no1).DistPtoRil(nPto) > 0 Then
                                Libretto.LibStaz(no1).ZenPtoRil(nPto) = Math.Acos(Libretto.LibStaz(no1).ZenPtoRil(nPto) / Libretto.LibStaz(no1).DistPtoRil(nPto))
                                Libretto.LibStaz(no1).ZenPtoRil(nPto) = Libretto.LibStaz(no1).ZenPtoRil(nPto) * 200 / Math.PI
                            Else
                                Libretto.LibStaz(no1).ZenPtoRil(nPto) = 0
                            End If

                        End If

                        ' The third slot's value runs to the end of the line rather than to a
                        ' fixed width.
                        In_UnitDist = Trim(Mid(Riga, 68, 2))
                        If In_UnitDist = "SD" Or In_UnitDist = "HD" Then
                            Libretto.LibStaz(no1).DistPtoRil(nPto) = Val(Trim(Mid(Riga, 71)))
                        ElseIf In_UnitDist = "Hz" Then
                            Libretto.LibStaz(no1).AzimPtoRil(nPto) = Val(Trim(Mid(Riga, 71)))
                        ElseIf In_UnitDist = "V1" Then
                            Libretto.LibStaz(no1).ZenPtoRil(nPto) = Val(Trim(Mid(Riga, 71)))
                        ElseIf In_UnitDist = "h" Then
                            Libretto.LibStaz(no1).ZenPtoRil(nPto) = Val(Trim(Mid(Riga, 71))) - ff2 + ff1
                            If Libretto.LibStaz(no1).DistPtoRil(nPto) > 0 Then Libretto.LibStaz(no1).DistPtoRil(nPto) = Math.Sqrt((Math.Pow(Libretto.LibStaz(no1).DistPtoRil(nPto), 2)) + (Math.Pow(Libretto.LibStaz(no1).ZenPtoRil(nPto), 2)))
                            If Libretto.LibStaz(no1).DistPtoRil(nPto) > 0 Then
                                Libretto.LibStaz(no1).ZenPtoRil(nPto) = Math.Acos(Libretto.LibStaz(no1).ZenPtoRil(nPto) / Libretto.LibStaz(no1).DistPtoRil(nPto))
                                Libretto.LibStaz(no1).ZenPtoRil(nPto) = Libretto.LibStaz(no1).ZenPtoRil(nPto) * 200 / Math.PI
                            Else
                                Libretto.LibStaz(no1).ZenPtoRil(nPto) = 0
                            End If
                        End If

                    End If
                End If
            Loop
        Catch ex As Exception
            ' On any exception the reader is closed and False returned. Libretto keeps whatever
            ' stations were filled before the failure.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Sr.Close()
            Return False
        End Try
        Libretto.Titolo = fDsRes
        Libretto.Annotazioni = "Importazione file in formato Trimble 3300 / Zeiss Elta R45/55"
        ' DataOra is the import time, not a date taken from the file.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        Sr.Close()
        Sr.Dispose()

        ' no2 to no5 are never incremented here, so the result depends on whether at least one
        ' station was created.
        If no1 = 0 And no2 = 0 And no3 = 0 And no4 = 0 And no5 = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Else
            Return True
        End If
    End Function

#End Region

#Region "TOPCON GTS formato lbc"
    ''' <summary>
    ''' Section-driven reader: a LAVORO header is followed by the job line and a STAZIONE header by
    ''' the station line. A line starting with PUNTI opens the observation rows of the current
    ''' station.
    ''' </summary>
    Private Function Importa_Topcon_lbc(FileStrum As String) As Boolean
        Dim no1, no2, no3, no4, no5 As Short
        Dim nPto As Short
        Dim ErroreEsecuzione As Boolean
        Dim fDsRes As String
        no1 = 0 : no2 = 0 : no3 = 0 : no4 = 0 : no5 = 0
        Dim Riga As String
        Dim IsDataBlock As Boolean = False
        Libretto.LibStaz = New LibrettoTPS(0) {}
        Libretto.LibGPS = New LibrettoGPS(0) {}
        Libretto.LibAllin = New LibrettoAllin(0) {}
        Libretto.LibLatLong = New LibrettoLatLong(0) {}
        Libretto.LibLivell = New LibrettoLivell(0) {}
        Libretto.LibXYZ = New LibrettoXYZ(0) {}
        Libretto.Inquadramenti = New LibrettoInquadramenti(0) {}
        fDsRes = "Topcon GTS formato lbc"
        ' Now is the default, replaced below by the job line's fourth field when it is not empty.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        'leggo il job name
        Dim Sr As New IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            Do While Sr.EndOfStream = False
                Riga = Sr.ReadLine().Trim
                If Riga.ToUpper = "LAVORO" Then
                    Riga = Sr.ReadLine().Trim
                    ' The line after LAVORO is split on commas into StrEstr. Field 0 becomes the
                    ' title and field 3, if present, the date.
                    Call estrai(",", Riga, 4)
                    TogliAPici()
                    fDsRes = StrEstr(0)
                    If StrEstr(3) <> "" Then Libretto.DataOra = StrEstr(3)
                ElseIf Riga.ToUpper = "STAZIONE" Then 'nuova stazione
                    ' The line after STAZIONE gives the name in field 0, the description in field
                    ' 1 (default "Stazione") and the height in field 4.
                    no1 += 1
                    ReDim Preserve Libretto.LibStaz(no1)
                    ' nPto still holds the previous station's point count at this step, and PUNTI
                    ' resets it before rows are added.
                    ReDim Preserve Libretto.LibStaz(no1).NomePtoRil(nPto)
                    Riga = Sr.ReadLine().Trim
                    Call estrai(",", Riga, 5)
                    TogliAPici()
                    Libretto.LibStaz(no1).NomeStaz = StrEstr(0)
                    Libretto.LibStaz(no1).HStaz = Val(StrEstr(4))
                    If StrEstr(1) = "" Then StrEstr(1) = "Stazione"
                    Libretto.LibStaz(no1).DescrStaz = StrEstr(1)
                ElseIf Riga.ToUpper.StartsWith("PUNTI") Then
                    nPto = 0
                    ' IsDataBlock is never cleared, so after the first PUNTI every line that is
                    ' not a LAVORO, STAZIONE or PUNTI header is read as a point row of the latest
                    ' station.
                    IsDataBlock = True
                    Continue Do
                ElseIf IsDataBlock Then
                    ' A point row gives the code/description in field 0 (default "nn") and the
                    ' name in field 1 (default "non_valido"). Field 2 is the target height, 3 the
                    ' distance, 4 the zenith and 5 the azimuth, all read with Val.
                    Call estrai(",", Riga, 6)
                    TogliAPici()
                    nPto += 1
                    ReDim Preserve Libretto.LibStaz(no1).NomePtoRil(nPto)
                    ReDim Preserve Libretto.LibStaz(no1).AzimPtoRil(nPto)
                    ReDim Preserve Libretto.LibStaz(no1).ZenPtoRil(nPto)
                    ReDim Preserve Libretto.LibStaz(no1).HPrPtoRil(nPto)
                    ReDim Preserve Libretto.LibStaz(no1).DistPtoRil(nPto)
                    ReDim Preserve Libretto.LibStaz(no1).DescrPtoRil(nPto)
                    ReDim Preserve Libretto.LibStaz(no1).CodePtoRil(nPto)
                    If StrEstr(1) = "" Then StrEstr(1) = "non_valido"
                    Libretto.LibStaz(no1).NomePtoRil(nPto) = StrEstr(1)
                    Libretto.LibStaz(no1).HPrPtoRil(nPto) = Val(StrEstr(2).Trim)
                    If StrEstr(0) = "" Then StrEstr(0) = "nn"
                    Libretto.LibStaz(no1).DescrPtoRil(nPto) = StrEstr(0)
                    Libretto.LibStaz(no1).CodePtoRil(nPto) = StrEstr(0).ToUpper
                    Libretto.LibStaz(no1).AzimPtoRil(nPto) = Val(StrEstr(5))
                    Libretto.LibStaz(no1).ZenPtoRil(nPto) = Val(StrEstr(4))
                    Libretto.LibStaz(no1).DistPtoRil(nPto) = Val(StrEstr(3))
                End If
            Loop
        Catch ex As Exception
            ' Errors are handled as in the Trimble reader: a message, the reader is closed, and
            ' False is returned with partial data kept.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Sr.Close()
            Return False
        End Try

        Libretto.Titolo = fDsRes
        Libretto.Annotazioni = "Importazione file in formato Topcon lbc"


        Sr.Close()
        Sr.Dispose()

        ' The import counts as valid only if at least one STAZIONE header was read.
        If no1 = 0 And no2 = 0 And no3 = 0 And no4 = 0 And no5 = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        Else
            Return True
        End If
    End Function
#End Region

#End Region

End Class
