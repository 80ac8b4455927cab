' Reads a Sokkia SDR2x text file line by line into the shared Libretto survey book, choosing what
' to do from the two-character record type at the start of each line. Station records open a new
' total-station setup and later observation records attach to it; base records open a GPS base and
' later baseline records attach to it; coordinate records are stored as separate points. Prism and
' antenna heights are carried forward from their own records to later observations, so the order
' of records in the file matters. The function shows a message and returns False on a bad station
' or base name, on any exception, or when nothing usable was read.
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits Form


    ''' <summary>
    ''' Rebuilds Libretto from scratch, so any book loaded before is discarded. Fields are
    ''' fixed-width and read with 1-based Mid positions. Val parses the leading number of each slice
    ''' and gives 0 for blank or non-numeric text.
    ''' </summary>
    Private Function Importa_Sokkia_SDR2x(ByVal FileStrum As String) As Boolean
        ' Each counter is also the highest used index of its array. Index 0 of every array stays
        ' empty, so the first record lands at index 1.
        Dim StazLetti As Short = 0, BaseLetta As Short = 0, RilLetti As Short = 0, RilCorrenti As Short = 0
        Dim PuntiXYZLetti As Short = 0
        Dim RilStazLetti As Short, RilBaseLetti As Short
        Dim Riga As String, Stringa As String, StrValore As String

        ' ValPOL holds the last prism height and ValAzimZeroSt the last antenna height. Both start
        ' at 0 and apply to every later observation until another 03 or 57 record changes them.
        Dim ValPOL As Single
        Dim i_new As Integer
        Dim ValAzimZeroSt As Single
        Dim XBase As Double, YBase As Double, ZBase As Double
        Dim ConvGeoCentriche As New CalcGPS
        Dim XGeoC As Double, YGeoC As Double, ZGeoC As Double

        'Dichiarazione Libretto delle misure
        ReDim Libretto.LibStaz(0)
        ' Every array is reset to one unused slot. LibAllin, LibLatLong, LibLivell and
        ' Inquadramenti are filled by no record type here, so they stay that way.
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        ' Default title, replaced by the model name if a 10 record appears.
        StrValore = "Sokkia formato SDR2x"
        ' The reader uses the encoding that GetFileEncoding returns for the same file. It is
        ' closed on each exit path below.
        Dim objReader As New System.IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            Do While Not objReader.EndOfStream
                ' Because of the trim, columns are counted from the first non-blank character, so
                ' leading spaces would shift every field.
                Riga = objReader.ReadLine.Trim
                ' Lines of five characters or fewer are skipped. If a longer line ends before a
                ' field, Mid returns an empty string, which Val reads as 0.
                If Riga.Length > 5 Then
                    Select Case Riga.Substring(0, 2)
                        Case "02"
                            StazLetti += 1
                            RilStazLetti = 0
                            ' A new station grows LibStaz by one and restarts its observation
                            ' counter, so later 09 records fill this station's arrays from index
                            ' 1.
                            ReDim Preserve Libretto.LibStaz(StazLetti)
                            ReDim Preserve Libretto.LibStaz(StazLetti).NomePtoRil(RilStazLetti)
                            Stringa = Trim(Microsoft.VisualBasic.Mid(Riga, 5, 4))
                            ' The name in columns 5–8 must parse as a nonzero number: "0012"
                            ' passes, while "A1" or "0000" aborts the import. The trimmed text is
                            ' stored rather than the number, so leading zeros are kept.
                            i_new = Val(Stringa)
                            If i_new = 0 Then
                                MessageBox.Show(TradGlob.Traduci("Nome stazione non valido.", striLingua, "TabMsg"), TradGlob.Traduci("Importa file SDR2x", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                ' Stations read before this one stay in Libretto when the function
                                ' returns False.
                                objReader.Close()
                                objReader.Dispose()
                                Importa_Sokkia_SDR2x = False
                                Exit Function
                            Else
                                Libretto.LibStaz(StazLetti).NomeStaz = Stringa
                            End If

                            ' Instrument height comes from columns 39–48 and is 0 when blank. The
                            ' description runs from column 49 to the end of the line.
                            Stringa = Mid(Riga, 39, 10)
                            If Trim(Stringa) = "" Then Stringa = "0.00"
                            Libretto.LibStaz(StazLetti).HStaz = Val(Stringa)
                            Stringa = Mid(Riga, 49)
                            If Trim(Stringa) = "" Then Stringa = "stazione"
                            Libretto.LibStaz(StazLetti).DescrStaz = Stringa

                        Case "03"    'altezza prisma
                            Stringa = Trim(Microsoft.VisualBasic.Mid(Riga, 5))
                            ValPOL = Val(Stringa)

                        Case "09"    'osservazioni
                            ' Observations that come before any station line are dropped.
                            If StazLetti > 0 Then
                                RilStazLetti += 1
                                ' All seven arrays grow together, so each index describes one
                                ' sighting from the current station.
                                ReDim Preserve Libretto.LibStaz(StazLetti).NomePtoRil(RilStazLetti)
                                ReDim Preserve Libretto.LibStaz(StazLetti).AzimPtoRil(RilStazLetti)
                                ReDim Preserve Libretto.LibStaz(StazLetti).ZenPtoRil(RilStazLetti)
                                ReDim Preserve Libretto.LibStaz(StazLetti).HPrPtoRil(RilStazLetti)
                                ReDim Preserve Libretto.LibStaz(StazLetti).DistPtoRil(RilStazLetti)
                                ReDim Preserve Libretto.LibStaz(StazLetti).DescrPtoRil(RilStazLetti)
                                ReDim Preserve Libretto.LibStaz(StazLetti).CodePtoRil(RilStazLetti)
                                'Punti Rilevati in Stazione
                                Stringa = Trim(Microsoft.VisualBasic.Mid(Riga, 9, 4))
                                ' Numeric names are normalized: "0012" becomes 12, then "12" once
                                ' the leading space from Str is trimmed. Names that read as 0,
                                ' such as "a1", are kept as upper-case text "A1".
                                i_new = Val(Stringa)
                                If i_new = 0 Then
                                    Stringa = UCase(Stringa)
                                Else
                                    Stringa = Trim(Str(i_new))
                                End If

                                Libretto.LibStaz(StazLetti).NomePtoRil(RilStazLetti) = Stringa
                                ' Distance, zenith and azimuth come from three 10-character fields
                                ' starting at columns 13, 23 and 33. They are stored as read, with
                                ' no unit conversion.
                                Stringa = Mid(Riga, 13, 10)
                                Libretto.LibStaz(StazLetti).DistPtoRil(RilStazLetti) = Val(Stringa)
                                Stringa = Mid(Riga, 23, 10)
                                Libretto.LibStaz(StazLetti).ZenPtoRil(RilStazLetti) = Val(Stringa)
                                Stringa = Mid(Riga, 33, 10)
                                Libretto.LibStaz(StazLetti).AzimPtoRil(RilStazLetti) = Val(Stringa)
                                Stringa = Mid(Riga, 43)
                                Stringa = Trim(Stringa)
                                ' The free text from column 43 serves as both the description and
                                ' the upper-case code, with "nn" used when it is blank.
                                If Stringa = "" Then Stringa = "nn"

                                Libretto.LibStaz(StazLetti).DescrPtoRil(RilStazLetti) = Stringa
                                Libretto.LibStaz(StazLetti).CodePtoRil(RilStazLetti) = Stringa.ToUpper
                                ' Uses the most recent 03 prism height, or 0 if none came before.
                                Libretto.LibStaz(StazLetti).HPrPtoRil(RilStazLetti) = ValPOL
                            End If

                        Case "10" 'Modello strumento
                            Stringa = Trim(Microsoft.VisualBasic.Mid(Riga, 5, 16))
                            StrValore = Stringa

                        Case "08", "18"    'punti XYZ
                            ' Coordinate records are independent of stations and bases. The name
                            ' in columns 5–8 is stored as text, without the numeric check.
                            PuntiXYZLetti += 1
                            ReDim Preserve Libretto.LibXYZ(PuntiXYZLetti)
                            Libretto.LibXYZ(PuntiXYZLetti).NomePtoRil = Trim(Microsoft.VisualBasic.Mid(Riga, 5, 4))
                            ' The first 10-character coordinate field goes to y and the second to
                            ' x, followed by z.
                            Libretto.LibXYZ(PuntiXYZLetti).PosPtoRil.y = Val(Trim(Microsoft.VisualBasic.Mid(Riga, 9, 10)))
                            Libretto.LibXYZ(PuntiXYZLetti).PosPtoRil.x = Val(Trim(Microsoft.VisualBasic.Mid(Riga, 19, 10)))
                            Libretto.LibXYZ(PuntiXYZLetti).PosPtoRil.z = Val(Trim(Microsoft.VisualBasic.Mid(Riga, 29, 10)))
                            Libretto.LibXYZ(PuntiXYZLetti).DescrPtoRil = Trim(Microsoft.VisualBasic.Mid(Riga, 39))
                            Libretto.LibXYZ(PuntiXYZLetti).CodePtoRil = UCase(Trim(Microsoft.VisualBasic.Mid(Riga, 39)))

                        Case "15"    'nome e quota base
                            BaseLetta += 1
                            RilBaseLetti = 0
                            ReDim Preserve Libretto.LibGPS(BaseLetta)
                            ReDim Preserve Libretto.LibGPS(BaseLetta).NomePtoRil(RilBaseLetti)
                            Stringa = Trim(Microsoft.VisualBasic.Mid(Riga, 5, 4))
                            ' Same rule as for station names, except that the number is stored
                            ' here, so "0012" becomes "12".
                            i_new = Val(Stringa)
                            If i_new = 0 Then
                                MessageBox.Show(TradGlob.Traduci("Nome base non valido.", striLingua, "TabMsg"), TradGlob.Traduci("Importa file SDR2x", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                                objReader.Close()
                                objReader.Dispose()
                                Importa_Sokkia_SDR2x = False
                                Exit Function
                            Else
                                Stringa = Trim(Str(i_new))
                                Libretto.LibGPS(BaseLetta).NomeStaz = Stringa
                            End If
                            ' Base height comes from columns 68–77 and the description from column
                            ' 79 on. Blanks default to 0 and "base_gps".
                            Stringa = Mid(Riga, 68, 10)
                            If Trim(Stringa) = "" Then Stringa = "0.00"
                            Libretto.LibGPS(BaseLetta).HBase = Val(Stringa)
                            Stringa = Mid(Riga, 79)
                            If Trim(Stringa) = "" Then Stringa = "base_gps"
                            Libretto.LibGPS(BaseLetta).DescrStaz = Stringa

                        Case "19"    'latitudine / longitudine base
                            ' Applies only to the most recent base and is ignored if there is
                            ' none. A second 19 record for the same base overwrites the first.
                            If BaseLetta > 0 Then
                                Stringa = Trim(Microsoft.VisualBasic.Mid(Riga, 6, 16))
                                XBase = Val(Stringa)
                                ' The two 16-character fields are in degrees and are turned into
                                ' radians before conversion; for example, 45 becomes about 0.7854.
                                XBase = XBase * Math.PI / 180
                                Stringa = Trim(Microsoft.VisualBasic.Mid(Riga, 22, 16))
                                YBase = Val(Stringa)
                                YBase = YBase * Math.PI / 180
                                Stringa = Trim(Microsoft.VisualBasic.Mid(Riga, 38, 10))
                                ZBase = Val(Stringa)
                                ' The height from columns 38–47 goes in unchanged. The converter
                                ' writes its results into XGeoC, YGeoC and ZGeoC, which are then
                                ' copied onto the current base.
                                ConvGeoCentriche.GeograficheToGeocentriche(XBase, YBase, ZBase, 3, XGeoC, YGeoC, ZGeoC)
                                Libretto.LibGPS(BaseLetta).Geocentriche.x = XGeoC
                                Libretto.LibGPS(BaseLetta).Geocentriche.y = YGeoC
                                Libretto.LibGPS(BaseLetta).Geocentriche.z = ZGeoC
                            End If

                        Case "57"    'altezza antenna
                            Stringa = Trim(Microsoft.VisualBasic.Mid(Riga, 5))
                            ' ValAzimZeroSt receives the antenna height from column 5 on. Later 16
                            ' records use it when their own antenna field is 0.
                            ValAzimZeroSt = Val(Stringa)

                        Case "16"    'rilevamenti GPS
                            ' Baselines that come before any base line are dropped.
                            If BaseLetta > 0 Then
                                RilBaseLetti = RilBaseLetti + 1
                                ' Fourteen parallel arrays grow together, so each index describes
                                ' one baseline from the current base.
                                ReDim Preserve Libretto.LibGPS(BaseLetta).NomePtoRil(RilBaseLetti)
                                ReDim Preserve Libretto.LibGPS(BaseLetta).BaselinePtoRil(RilBaseLetti)
                                ReDim Preserve Libretto.LibGPS(BaseLetta).HAntenna(RilBaseLetti)
                                ReDim Preserve Libretto.LibGPS(BaseLetta).CodePtoRil(RilBaseLetti)
                                ReDim Preserve Libretto.LibGPS(BaseLetta).DescrPtoRil(RilBaseLetti)
                                ReDim Preserve Libretto.LibGPS(BaseLetta).Matrice(RilBaseLetti)
                                ReDim Preserve Libretto.LibGPS(BaseLetta).Pdop(RilBaseLetti)
                                ReDim Preserve Libretto.LibGPS(BaseLetta).Gdop(RilBaseLetti)
                                ReDim Preserve Libretto.LibGPS(BaseLetta).Hprec(RilBaseLetti)
                                ReDim Preserve Libretto.LibGPS(BaseLetta).Vprec(RilBaseLetti)
                                ReDim Preserve Libretto.LibGPS(BaseLetta).NSat(RilBaseLetti)
                                ReDim Preserve Libretto.LibGPS(BaseLetta).Qual(RilBaseLetti)
                                ReDim Preserve Libretto.LibGPS(BaseLetta).DataRil(RilBaseLetti)
                                ReDim Preserve Libretto.LibGPS(BaseLetta).OraRil(RilBaseLetti)

                                Stringa = Trim(Microsoft.VisualBasic.Mid(Riga, 9, 4))
                                ' Numeric names follow the station rule, but a name that reads as
                                ' 0 is stored as "non_valido" instead of its text.
                                i_new = Val(Stringa)
                                If i_new = 0 Then
                                    Stringa = "non_valido"
                                Else
                                    Stringa = Trim(Str(i_new))
                                End If
                                Libretto.LibGPS(BaseLetta).NomePtoRil(RilBaseLetti) = Stringa
                                ' Baseline components x, y and z come from 10-character fields at
                                ' columns 13, 23 and 33.
                                Stringa = Mid(Riga, 13, 10)
                                Libretto.LibGPS(BaseLetta).BaselinePtoRil(RilBaseLetti).x = Val(Stringa)
                                Stringa = Mid(Riga, 23, 10)
                                Libretto.LibGPS(BaseLetta).BaselinePtoRil(RilBaseLetti).y = Val(Stringa)
                                Stringa = Mid(Riga, 33, 10)
                                Libretto.LibGPS(BaseLetta).BaselinePtoRil(RilBaseLetti).z = Val(Stringa)
                                Stringa = Mid(Riga, 43, 10)

                                ' An antenna field that is blank or 0 falls back to the last 57
                                ' value. For example, a 57 of 1.5 with a blank field here gives
                                ' 1.5, while a field of 1.8 keeps 1.8.
                                If Val(Stringa) = 0 Then
                                    Libretto.LibGPS(BaseLetta).HAntenna(RilBaseLetti) = ValAzimZeroSt
                                Else
                                    Libretto.LibGPS(BaseLetta).HAntenna(RilBaseLetti) = Val(Stringa)
                                End If
                                Stringa = Mid(Riga, 53)
                                Stringa = Trim(Stringa)
                                If Stringa = "" Then Stringa = "nn"


                                Libretto.LibGPS(BaseLetta).DescrPtoRil(RilBaseLetti) = Stringa
                                Libretto.LibGPS(BaseLetta).CodePtoRil(RilBaseLetti) = Stringa.ToUpper
                                ' Nothing here is read from the line: the matrix text is six
                                ' zeros, and PDOP and GDOP are set to 2.
                                Libretto.LibGPS(BaseLetta).Matrice(RilBaseLetti) = "0,0,0,0,0,0"
                                Libretto.LibGPS(BaseLetta).Pdop(RilBaseLetti) = 2
                                Libretto.LibGPS(BaseLetta).Gdop(RilBaseLetti) = 2
                            End If

                        ' Other record types are ignored.
                        Case Else
                    End Select
                End If
            Loop
        Catch ex As Exception
            ' Any read or parse failure ends the import, and the records already stored remain in
            ' Libretto.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            objReader.Close()
            objReader.Dispose()
            Return False
        End Try

        ' Header fields are set only after the whole file has been read without error.
        Libretto.Titolo = StrValore
        Libretto.Annotazioni = "Importazione Sokkia SDR2x"
        ' The timestamp is the import time, not a date taken from the file.
        Libretto.DataOra = Format(Now(), "dd/MM/yyyy HH:mm")

        objReader.Close()
        objReader.Dispose()

        ' The import counts as failed when no station, base or coordinate record was stored, even
        ' though the header was already written above.
        If StazLetti = 0 And BaseLetta = 0 And RilLetti = 0 And RilCorrenti = 0 And PuntiXYZLetti = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' At least one station, base or coordinate record was stored.
        Return True
    End Function

End Class
