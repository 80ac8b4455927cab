' Reads Pentax total-station text exports in two layouts (R1xx and SQC) and loads them into the
' shared Libretto record as stations, each with parallel arrays of sighted points. Each routine
' reads the file line by line, uses estrai to split a line on ":" into StrEstr, and dispatches on
' the key. A station line opens a new LibStaz entry, a point line appends a slot to that station's
' arrays, and the measurement lines that follow fill the newest slot. The two layouts use the same
' keys but swap the roles of STS/STA and PPD/PPT. A routine returns True only when at least one
' station was read.
Option Strict Off
Option Explicit On

Imports System.IO
Imports Newtonsoft.Json
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Region "Importazione Libretto di misura"
    ''' <summary>
    ''' Reads an R1xx file into Libretto. The StreamReader is created outside the Try, so a failure
    ''' to open the file goes to the caller instead of the message box. Any exception raised while
    ''' reading shows a message and returns False, and Libretto keeps whatever was loaded up to that
    ''' line.
    ''' </summary>
    Private Function Importa_Pentax_R115(ByVal FileStrum As String) As Boolean
        ' NTPS is the index of the current station and NGPS is the index of the current point
        ' within it. Index 0 of each array stays unused, so a value of 0 means "none yet". Only
        ' NTPS is advanced in this routine, so the final validity test depends on it alone.
        Dim NTPS, NGPS, NAllin, NLatLong, NLivell, NXYZ As Short
        Dim StrLl As String
        Dim dd As String

        NTPS = 0 : NAllin = 0 : NLatLong = 0 : NLivell = 0 : NXYZ = 0
        'prepariamo il libretto
        ReDim Libretto.LibStaz(0)
        ' Every collection of Libretto is cut back to a single unused slot, so data from an
        ' earlier import never mixes with this one.
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        ' Default title, kept unless an STL line with a non-empty value appears. When there are
        ' several STL lines, the last one wins.
        dd = "Pentax formato R1xx"
        Dim SR As StreamReader = New StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            Do While SR.EndOfStream = False
                StrLl = SR.ReadLine.Trim
                ' Lines shorter than 4 characters after trimming are skipped. This also guarantees
                ' that Substring(4) below cannot fail.
                If Len(StrLl) >= 4 Then
                    'file che iniziano sempre con gruppo non significativo 0
                    'togliamo gruppo non significativo che è di 4 caratteri
                    If StrLl.StartsWith("0") Then
                        ' Drops the 4-character prefix of lines that start with "0". For example,
                        ' "0123STS:A1x" becomes "STS:A1x".
                        StrLl = StrLl.Substring(4)
                    End If
                    ' Removes the last character of every line kept, whether or not a prefix was
                    ' stripped. In the example above, "STS:A1x" becomes "STS:A1".
                    If StrLl.Length > 0 Then StrLl = StrLl.Substring(0, StrLl.Length - 1)
                    ' Only lines that split into exactly two fields are used, so a value
                    ' containing another ":" makes the whole line ignored.
                    If estrai(":", StrLl, 0) = 2 Then 'esegue lo split dei valori nel vettore StrEstr()
                        Select Case StrEstr(0).ToUpper
                            Case Is = "STL"
                                If StrEstr(1) <> "" Then dd = StrEstr(1)
                            Case Is = "STS"
                                ' In this layout STS names the station. A new LibStaz entry is
                                ' added only when CercaStazioneCele returns False for the name.
                                ' NGPS is reset so the point numbering restarts at 1 for the new
                                ' station.
                                If StrEstr(1) <> "" AndAlso CercaStazioneCele(StrEstr(1), NTPS, NGPS) = False Then
                                    'siamo in presenza di una nuova stazione
                                    NTPS += 1 : NGPS = 0
                                    ' ReDim Preserve grows the station array by one and keeps the
                                    ' earlier stations. NomePtoRil is then set to a single empty
                                    ' slot, and the other point arrays are sized when the first
                                    ' point arrives.
                                    ReDim Preserve Libretto.LibStaz(NTPS)
                                    ReDim Preserve Libretto.LibStaz(NTPS).NomePtoRil(NGPS)
                                    Libretto.LibStaz(NTPS).NomeStaz = StrEstr(1)
                                    Libretto.LibStaz(NTPS).DescrStaz = "stazione"
                                    Libretto.LibStaz(NTPS).HStaz = 0
                                End If
                            Case Is = "INH"
                                ' Val reads the leading number using a "." decimal point. Text
                                ' that does not start with a number gives 0. Lines that come
                                ' before any station are ignored.
                                If NTPS > 0 Then Libretto.LibStaz(NTPS).HStaz = Val(StrEstr(1))
                            Case Is = "STA"
                                If StrEstr(1) <> "" And NTPS > 0 Then Libretto.LibStaz(NTPS).DescrStaz = StrEstr(1)
                            Case Is = "PPD"
                                If NTPS > 0 Then
                                    If StrEstr(1) <> "" Then
                                        ' In this layout PPD starts a new sighted point. All seven
                                        ' parallel arrays are grown to the same upper bound, so
                                        ' index NGPS refers to the same point in each of them.
                                        NGPS += 1
                                        ReDim Preserve Libretto.LibStaz(NTPS).NomePtoRil(NGPS)
                                        ReDim Preserve Libretto.LibStaz(NTPS).AzimPtoRil(NGPS)
                                        ReDim Preserve Libretto.LibStaz(NTPS).ZenPtoRil(NGPS)
                                        ReDim Preserve Libretto.LibStaz(NTPS).HPrPtoRil(NGPS)
                                        ReDim Preserve Libretto.LibStaz(NTPS).DistPtoRil(NGPS)
                                        ReDim Preserve Libretto.LibStaz(NTPS).DescrPtoRil(NGPS)
                                        ReDim Preserve Libretto.LibStaz(NTPS).CodePtoRil(NGPS)
                                        ' Placeholder description and code. A later PPT line for
                                        ' the same point replaces them.
                                        Libretto.LibStaz(NTPS).DescrPtoRil(NGPS) = "nn"
                                        Libretto.LibStaz(NTPS).CodePtoRil(NGPS) = "NN"
                                        ' Removes every P, p, S and s anywhere in the name, not
                                        ' only a prefix. For example, "P12" gives "12" and "SP5a"
                                        ' gives "5a".
                                        Libretto.LibStaz(NTPS).NomePtoRil(NGPS) = StrEstr(1).Replace("P", "").Replace("p", "").Replace("S", "").Replace("s", "")
                                    End If
                                End If
                            Case Is = "PPH"
                                ' Measurement lines are written to the most recent point. A
                                ' repeated key overwrites the earlier value, and values that
                                ' arrive before any point are dropped.
                                If NTPS > 0 And NGPS > 0 Then
                                    Libretto.LibStaz(NTPS).HPrPtoRil(NGPS) = Val(StrEstr(1))
                                End If
                            Case Is = "RTV"
                                If NTPS > 0 And NGPS > 0 Then
                                    Libretto.LibStaz(NTPS).ZenPtoRil(NGPS) = Val(StrEstr(1))
                                End If
                            Case Is = "RTH"
                                If NTPS > 0 And NGPS > 0 Then
                                    Libretto.LibStaz(NTPS).AzimPtoRil(NGPS) = Val(StrEstr(1))
                                End If
                            Case Is = "RTD"
                                If NTPS > 0 And NGPS > 0 Then
                                    Libretto.LibStaz(NTPS).DistPtoRil(NGPS) = Val(StrEstr(1))
                                End If
                            Case Is = "PPT"
                                ' PPT fills in both the description as written and an upper-case
                                ' code for the current point.
                                If StrEstr(1) <> "" And NGPS > 0 And NTPS > 0 Then Libretto.LibStaz(NTPS).DescrPtoRil(NGPS) = StrEstr(1)
                                If StrEstr(1) <> "" And NGPS > 0 And NTPS > 0 Then Libretto.LibStaz(NTPS).CodePtoRil(NGPS) = StrEstr(1).ToUpper
                        End Select
                    End If
                End If
            Loop
        Catch ex As Exception
            ' The error message is built from a translated prefix and the exception text. The
            ' reader is closed before returning False.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") &
                            ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            SR.Close()
            Return False
        End Try
        ' Title, notes and a timestamp in day/month/year hour:minute form are set only after the
        ' whole file has been read without an exception.
        Libretto.Titolo = dd
        Libretto.Annotazioni = "Importazione file in formato Pentax R1xx (aux)"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        SR.Close()
        SR.Dispose()
        ' When no station was found, the file is reported as invalid and False is returned.
        ' Libretto is still left with the reset arrays and the new title.
        If NTPS = 0 And NAllin = 0 And NLatLong = 0 And NLivell = 0 And NXYZ = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"),
                TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"),
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Importa_Pentax_R115 = False
        Else
            Importa_Pentax_R115 = True
        End If
    End Function
    ''' <summary>
    ''' Reads an SQC file into Libretto in the same way as the R1xx routine, with the same error
    ''' handling and result. Lines are used as they are, with no prefix or last-character removal.
    ''' The keys are swapped: STA opens a station and STS describes it, PPT opens a point and PPD
    ''' describes it.
    ''' </summary>
    Private Function Importa_Pentax_SQC(ByVal FileStrum As String) As Boolean
        Dim NTPS, NGPS, NAllin, NLatLong, NLivell, NXYZ As Short
        Dim StrLl As String
        Dim dd As String

        NTPS = 0 : NAllin = 0 : NLatLong = 0 : NLivell = 0 : NXYZ = 0
        'prepariamo il libretto
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        dd = "Pentax formato SQC"
        Dim SR As StreamReader = New StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            Do While SR.EndOfStream = False
                StrLl = SR.ReadLine.Trim
                If Len(StrLl) >= 4 Then
                    ' Unlike R1xx, the trimmed line is split directly, so "STA:A1" gives the key
                    ' STA and the value A1.
                    If estrai(":", StrLl, 0) = 2 Then 'esegue lo split dei valori nel vettore StrEstr()
                        Select Case StrEstr(0).ToUpper
                            Case Is = "STL"
                                If StrEstr(1) <> "" Then dd = StrEstr(1)
                            Case Is = "STA"
                                ' CercaStazioneCele is checked here with the STA value. NGPS
                                ' restarts at 0, so the first point of each station gets index 1.
                                If StrEstr(1) <> "" AndAlso CercaStazioneCele(StrEstr(1), NTPS, NGPS) = False Then
                                    'siamo in presenza di una nuova stazione
                                    NTPS += 1 : NGPS = 0
                                    ReDim Preserve Libretto.LibStaz(NTPS)
                                    ReDim Preserve Libretto.LibStaz(NTPS).NomePtoRil(NGPS)
                                    Libretto.LibStaz(NTPS).NomeStaz = StrEstr(1)
                                    Libretto.LibStaz(NTPS).DescrStaz = "stazione"
                                    Libretto.LibStaz(NTPS).HStaz = 0
                                End If
                            Case Is = "INH"
                                If NTPS > 0 Then Libretto.LibStaz(NTPS).HStaz = Val(StrEstr(1))
                            Case Is = "STS"
                                If StrEstr(1) <> "" And NTPS > 0 Then Libretto.LibStaz(NTPS).DescrStaz = StrEstr(1)
                            ' PPT grows the seven parallel point arrays of the current station
                            ' together. It is ignored until a station exists.
                            Case Is = "PPT"
                                If NTPS > 0 Then
                                    If StrEstr(1) <> "" Then
                                        NGPS += 1
                                        ReDim Preserve Libretto.LibStaz(NTPS).NomePtoRil(NGPS)
                                        ReDim Preserve Libretto.LibStaz(NTPS).AzimPtoRil(NGPS)
                                        ReDim Preserve Libretto.LibStaz(NTPS).ZenPtoRil(NGPS)
                                        ReDim Preserve Libretto.LibStaz(NTPS).HPrPtoRil(NGPS)
                                        ReDim Preserve Libretto.LibStaz(NTPS).DistPtoRil(NGPS)
                                        ReDim Preserve Libretto.LibStaz(NTPS).DescrPtoRil(NGPS)
                                        ReDim Preserve Libretto.LibStaz(NTPS).CodePtoRil(NGPS)
                                        Libretto.LibStaz(NTPS).DescrPtoRil(NGPS) = "nn"
                                        Libretto.LibStaz(NTPS).CodePtoRil(NGPS) = "NN"
                                        Libretto.LibStaz(NTPS).NomePtoRil(NGPS) = StrEstr(1).Replace("P", "").Replace("p", "").Replace("S", "").Replace("s", "")
                                    End If
                                End If
                            Case Is = "PPH"
                                If NTPS > 0 And NGPS > 0 Then
                                    Libretto.LibStaz(NTPS).HPrPtoRil(NGPS) = Val(StrEstr(1))
                                End If
                            Case Is = "RTV"
                                If NTPS > 0 And NGPS > 0 Then
                                    Libretto.LibStaz(NTPS).ZenPtoRil(NGPS) = Val(StrEstr(1))
                                End If

                            Case Is = "RTH"
                                If NTPS > 0 And NGPS > 0 Then
                                    Libretto.LibStaz(NTPS).AzimPtoRil(NGPS) = Val(StrEstr(1))
                                End If
                            Case Is = "RTD"
                                If NTPS > 0 And NGPS > 0 Then
                                    Libretto.LibStaz(NTPS).DistPtoRil(NGPS) = Val(StrEstr(1))
                                End If
                            ' PPD sets the description and the upper-case code of the latest
                            ' point, replacing the "nn"/"NN" placeholders.
                            Case Is = "PPD"
                                If StrEstr(1) <> "" And NGPS > 0 And NTPS > 0 Then Libretto.LibStaz(NTPS).DescrPtoRil(NGPS) = StrEstr(1)
                                If StrEstr(1) <> "" And NGPS > 0 And NTPS > 0 Then Libretto.LibStaz(NTPS).CodePtoRil(NGPS) = StrEstr(1).ToUpper
                        End Select
                    End If
                End If
            Loop
        Catch ex As Exception
            ' The reader is closed and False is returned. Stations parsed before the exception
            ' remain in Libretto.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") &
                            ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"),
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
            SR.Close()
            Return False
        End Try
        Libretto.Titolo = dd
        Libretto.Annotazioni = "Importazione file in formato Pentax SQC"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")
        SR.Close()
        SR.Dispose()
        ' The result is True exactly when at least one STA line created a station. Otherwise a
        ' warning is shown.
        If NTPS = 0 And NAllin = 0 And NLatLong = 0 And NLivell = 0 And NXYZ = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"),
                TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"),
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Importa_Pentax_SQC = False
        Else
            Importa_Pentax_SQC = True
        End If
    End Function


#End Region


End Class
