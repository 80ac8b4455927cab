' Loads survey stations and their observed points from two Pentax total-station export formats
' into the shared Libretto structure, replacing whatever it held before. Both import functions
' reset Libretto's collections and read the file with the encoding chosen by GetFileEncoding. They
' parse each line through estrai into StrEstr and grow LibStaz and each station's per-point arrays
' one slot at a time, leaving slot 0 unused so that stations and points start at 1. The
' direct-download reader is driven by tags and keeps a current station and a current point across
' lines, while the file reader takes every value of a point from a single space-separated line.
' Each function shows a message and returns False on an exception or when nothing usable was read,
' and returns True otherwise.
Imports System.Data.OleDb
Imports System.IO
Imports System.Math
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form


#Region "Pentax r100"

    ''' <summary>
    ''' Parses a tagged record file in which each line holds a tag and a value separated by a colon.
    ''' RtO is the index of the current station and RtP the index of the current point within it, so
    ''' every value record applies to whatever station and point were opened last and must follow
    ''' them in the file.
    ''' </summary>
    Private Function Importa_Pentax_r100300_dir(ByVal FileStrum As String) As Boolean
        'Importazione file formato Pentax crude
        Dim r As Short
        Dim rt As Short
        Dim RtP As Short
        Dim RtO As Short
        Dim nrPr As Short
        Dim nrDiscDista As Short
        Dim nrDiscArtif As Short
        Dim nrAzim As Short
        Dim ellisse_from_wgs84 As String
        Dim TipoMisura As Short

        rt = 0
        RtP = 0
        RtO = 0
        nrPr = 0
        nrDiscDista = 0
        nrDiscArtif = 0
        nrAzim = 0
        ' Starting at -1 makes the first qualifying line count as 0.
        TipoMisura = -1
        r = 0
        ' Shrinking every collection to one element discards any earlier import, and slot 0 stays
        ' as a placeholder.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        Dim FileLetto As String

        Dim DC As Date
        Dim DT As Date
        Dim s As System.IO.StreamReader
        Libretto.Titolo = "Pentax R100/300 (scarico diretto)"
        s = New System.IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))
        'Legge tutto il file
        Try
            Do While s.EndOfStream = False
                FileLetto = s.ReadLine()
                ' Lines shorter than nine characters, measured before trimming, are skipped and
                ' are not counted by TipoMisura.
                If Len(FileLetto) >= 9 Then
                    FileLetto = LTrim(FileLetto)

                    TipoMisura = TipoMisura + 1
                    ' The leading cut widens once the count passes 9999. Lines counted 0 to 9999
                    ' lose four characters, and the line counted 10000 and every later one lose
                    ' five.
                    If TipoMisura <= 9999 Then
                        FileLetto = Strings.Right(FileLetto, Len(FileLetto) - 4)
                    Else
                        FileLetto = Strings.Right(FileLetto, Len(FileLetto) - 5)
                    End If
                    ' Dropping the last character leaves only the tag and value for estrai to
                    ' split on the colon, giving the tag in StrEstr(0) and its value in
                    ' StrEstr(1).
                    FileLetto = Strings.Left(FileLetto, Len(FileLetto) - 1)
                    estrai(":", FileLetto, 0)
                    Select Case StrEstr(0)
                        ' A station tag opens a new station: rt counts stations, RtO moves to it,
                        ' RtP restarts at 0, and the point-name array is reset to slot 0. The
                        ' height stays 0 until an INH record arrives.
                        Case "STS", "STL"
                            rt = rt + 1
                            RtO = rt
                            RtP = 0
                            ReDim Preserve Libretto.LibStaz(RtO)
                            ReDim Preserve Libretto.LibStaz(RtO).NomePtoRil(RtP)
                            Libretto.LibStaz(RtO).NomeStaz = StrEstr(1)
                            Libretto.LibStaz(RtO).DescrStaz = "stazione"
                            Libretto.LibStaz(RtO).HStaz = 0
                        Case "STC"
                            ' A blank station comment keeps the default description.
                            If Trim(StrEstr(1)) = "" Then
                                StrEstr(1) = "stazione"
                            End If
                            Libretto.LibStaz(RtO).DescrStaz = StrEstr(1)

                        Case "INH"
                            ' Val reads the leading number with a period as the decimal separator
                            ' and gives 0 for non-numeric text.
                            Libretto.LibStaz(RtO).HStaz = Val(StrEstr(1))
                        Case "PPT"
                            ' nrPr records which point tag came first after the station (1 for
                            ' PPT, 3 for PPC, 2 for PPD). Only that tag advances RtP and grows the
                            ' point arrays; the other two only fill the current point. Example:
                            ' for PPD, PPT, RTH, PPD, PPT, the first PPD opens point 1, PPT sets
                            ' its description, and the second PPD opens point 2.
                            If RtP = 0 Then
                                nrPr = 1
                            End If
                            ' Point tags that appear before any station are ignored, although they
                            ' still set nrPr.
                            If RtO > 0 Then
                                If nrPr = 1 Then
                                    RtP = RtP + 1
                                    ReDim Preserve Libretto.LibStaz(RtO).NomePtoRil(RtP)
                                    ReDim Preserve Libretto.LibStaz(RtO).AzimPtoRil(RtP)
                                    ReDim Preserve Libretto.LibStaz(RtO).ZenPtoRil(RtP)
                                    ReDim Preserve Libretto.LibStaz(RtO).HPrPtoRil(RtP)
                                    ReDim Preserve Libretto.LibStaz(RtO).DistPtoRil(RtP)

                                    ReDim Preserve Libretto.LibStaz(RtO).DescrPtoRil(RtP)
                                    ReDim Preserve Libretto.LibStaz(RtO).CodePtoRil(RtP)
                                End If
                                ' An empty description becomes "nn", and the code is the same text
                                ' in upper case.
                                If StrEstr(1) = "" Then StrEstr(1) = "nn"
                                Libretto.LibStaz(RtO).DescrPtoRil(RtP) = StrEstr(1)
                                Libretto.LibStaz(RtO).CodePtoRil(RtP) = StrEstr(1).ToUpper
                            End If
                        Case "PPC"
                            If RtP = 0 Then
                                nrPr = 3
                            End If
                            If RtO > 0 Then
                                If nrPr = 3 Then
                                    RtP = RtP + 1
                                    ReDim Preserve Libretto.LibStaz(RtO).NomePtoRil(RtP)
                                    ReDim Preserve Libretto.LibStaz(RtO).AzimPtoRil(RtP)
                                    ReDim Preserve Libretto.LibStaz(RtO).ZenPtoRil(RtP)
                                    ReDim Preserve Libretto.LibStaz(RtO).HPrPtoRil(RtP)
                                    ReDim Preserve Libretto.LibStaz(RtO).DistPtoRil(RtP)

                                    ReDim Preserve Libretto.LibStaz(RtO).DescrPtoRil(RtP)
                                    ReDim Preserve Libretto.LibStaz(RtO).CodePtoRil(RtP)
                                End If
                                If StrEstr(1) = "" Then StrEstr(1) = "nn"
                                Libretto.LibStaz(RtO).DescrPtoRil(RtP) = StrEstr(1)
                                Libretto.LibStaz(RtO).CodePtoRil(RtP) = StrEstr(1).ToUpper
                            End If
                        Case "PPD"
                            If RtP = 0 Then
                                nrPr = 2
                            End If
                            If RtO > 0 Then
                                If nrPr = 2 Then
                                    RtP = RtP + 1
                                    ReDim Preserve Libretto.LibStaz(RtO).NomePtoRil(RtP)
                                    ReDim Preserve Libretto.LibStaz(RtO).AzimPtoRil(RtP)
                                    ReDim Preserve Libretto.LibStaz(RtO).ZenPtoRil(RtP)
                                    ReDim Preserve Libretto.LibStaz(RtO).HPrPtoRil(RtP)
                                    ReDim Preserve Libretto.LibStaz(RtO).DistPtoRil(RtP)

                                    ReDim Preserve Libretto.LibStaz(RtO).DescrPtoRil(RtP)
                                    ReDim Preserve Libretto.LibStaz(RtO).CodePtoRil(RtP)

                                End If
                                ' PPD supplies the point name instead of a description.
                                Libretto.LibStaz(RtO).NomePtoRil(RtP) = StrEstr(1)
                            End If

                        ' PPH, RTV, RTH and RTD write the target height, vertical angle,
                        ' horizontal angle and distance into point RtP, so each must follow the
                        ' tag that opened that point.
                        Case "PPH"
                            If RtO > 0 Then
                                Libretto.LibStaz(RtO).HPrPtoRil(RtP) = Val(StrEstr(1))
                            End If
                        Case "RTV"
                            If RtO > 0 Then
                                Libretto.LibStaz(RtO).ZenPtoRil(RtP) = Val(StrEstr(1))
                            End If
                        Case "RTH"
                            If RtO > 0 Then
                                Libretto.LibStaz(RtO).AzimPtoRil(RtP) = Val(StrEstr(1))
                            End If
                        Case "RTD"
                            If RtO > 0 Then
                                Libretto.LibStaz(RtO).DistPtoRil(RtP) = Val(StrEstr(1))
                            End If
                    End Select

                End If
            Loop
        Catch ex As Exception
            ' An exception ends the import with the translated message plus the exception text and
            ' closes the reader before returning False. Libretto keeps whatever was filled up to
            ' that point.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Importa_Pentax_r100300_dir = False
            s.Close()
            Exit Function
        End Try

        ' The title, notes and a dd/MM/yyyy HH:mm stamp of the import time are set only after a
        ' complete read.
        Libretto.Titolo = "Pentax R100/300 (scarico diretto)"
        Libretto.Annotazioni = "Importazione file in formato Pentax R100/300"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        s.Close()
#Disable Warning BC42353 ' Funzione "Importa_Pentax_r100300_dir" non restituisce un valore su tutti i percorsi del codice. Il valore restituito da questa funzione potrebbe risultare Nothing in caso di utilizzo senza un'assegnazione in precedenza.
        s.Dispose()
        ' The file is rejected when no station tag and no point tag was met, which leaves every
        ' counter at 0. Otherwise the result is True, even if some stations have no points.
        If rt = 0 And RtP = 0 And RtO = 0 And nrPr = 0 And nrDiscDista = 0 And nrDiscArtif = 0 And nrAzim = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Importa_Pentax_r100300_dir = False
        Else
            Importa_Pentax_r100300_dir = True
        End If
    End Function

#End Region
#Region "Pentax r300file"
    ''' <summary>
    ''' Reads a space-separated file with one observation per line. Field 0 is the station, 1 the
    ''' point name, 2 a fallback description, 4 the station height, 5 the target height, 6 the
    ''' zenith, 7 the azimuth, 8 the distance and 9 the description.
    ''' </summary>
    Private Function Importa_Pentax_r300file(ByVal FileStrum As String) As Boolean
        'Importazione file formato Pentax
        Dim r As Short
        Dim rt As Short
        Dim RtP As Short
        Dim RtO As Short
        Dim nrPr As Short
        Dim nrDiscDista As Short
        Dim nrDiscArtif As Short
        Dim nrAzim As Short
        Dim ellisse_from_wgs84 As String
        rt = 0
        RtP = 0
        RtO = 0
        nrPr = 0
        nrDiscDista = 0
        nrDiscArtif = 0
        nrAzim = 0
        r = 0
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        Dim FileLetto As String
        Dim DC As Date
        Dim DT As Date
        ' StAppl holds the previous line's station name, and starting empty makes the first line
        ' open a station.
        Dim StAppl As String = ""
        Dim s As System.IO.StreamReader
        s = New System.IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))
        'Legge tutto il file
        Try
            Do While s.EndOfStream = False
                FileLetto = s.ReadLine().Trim
                If FileLetto = "" Then Continue Do
                estrai(" ", FileLetto, 10)
                ' A new station starts whenever field 0 differs from the previous line's, not only
                ' when a name is first seen. Lines at S1, S1, S2, S1 give three stations: S1 with
                ' two points, S2 with one, and a second S1 with one.
                If StAppl <> StrEstr(0) Then
                    rt = rt + 1
                    RtP = 0
                    ReDim Preserve Libretto.LibStaz(rt)
                    ReDim Preserve Libretto.LibStaz(rt).NomePtoRil(RtP)
                    Libretto.LibStaz(rt).NomeStaz = StrEstr(0)
                    Libretto.LibStaz(rt).HStaz = Val(StrEstr(4))
                    Libretto.LibStaz(rt).DescrStaz = "Stazione"
                    StAppl = StrEstr(0)
                End If

                ' Each line adds exactly one point and grows all seven per-point arrays together,
                ' so their lengths stay equal.
                RtP = RtP + 1
                ReDim Preserve Libretto.LibStaz(rt).NomePtoRil(RtP)
                ReDim Preserve Libretto.LibStaz(rt).AzimPtoRil(RtP)
                ReDim Preserve Libretto.LibStaz(rt).ZenPtoRil(RtP)
                ReDim Preserve Libretto.LibStaz(rt).HPrPtoRil(RtP)
                ReDim Preserve Libretto.LibStaz(rt).DistPtoRil(RtP)
                ReDim Preserve Libretto.LibStaz(rt).DescrPtoRil(RtP)
                ReDim Preserve Libretto.LibStaz(rt).CodePtoRil(RtP)
                Libretto.LibStaz(rt).NomePtoRil(RtP) = StrEstr(1)

                Libretto.LibStaz(rt).DistPtoRil(RtP) = Val(StrEstr(8))
                Libretto.LibStaz(rt).ZenPtoRil(RtP) = Val(StrEstr(6))
                Libretto.LibStaz(rt).AzimPtoRil(RtP) = Val(StrEstr(7))
                Libretto.LibStaz(rt).HPrPtoRil(RtP) = Val(StrEstr(5))
                ' The description falls back to field 2, then to "nn" when both are empty, and the
                ' code is its upper-case copy.
                If StrEstr(9) = "" And StrEstr(2) = "" Then
                    StrEstr(9) = "nn"
                End If
                If StrEstr(9) = "" And StrEstr(2) <> "" Then
                    StrEstr(9) = StrEstr(2)
                End If
                Libretto.LibStaz(rt).DescrPtoRil(RtP) = StrEstr(9)
                Libretto.LibStaz(rt).CodePtoRil(RtP) = StrEstr(9).ToUpper()
            Loop
        Catch ex As Exception
            ' On any exception the reader is closed and False is returned, leaving the stations
            ' read so far in Libretto.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") + ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Importa_Pentax_r300file = False
            s.Close()
            Exit Function
        End Try

        Libretto.Titolo = "Pentax R300 (file)"
        Libretto.Annotazioni = "Importazione file in formato Pentax R300"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        s.Close()
#Disable Warning BC42353 ' Funzione "Importa_Pentax_r300file" non restituisce un valore su tutti i percorsi del codice. Il valore restituito da questa funzione potrebbe risultare Nothing in caso di utilizzo senza un'assegnazione in precedenza.
        s.Dispose()
        ' Because rt rises on the first non-empty line, only a file with no non-empty lines is
        ' rejected here.
        If rt = 0 And RtO = 0 And nrDiscDista = 0 And nrDiscArtif = 0 And nrAzim = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Importa_Pentax_r300file = False
        Else
            Importa_Pentax_r300file = True
        End If
    End Function

#End Region


End Class
