' Reads two text formats of surveying field files into the shared Libretto field book held by the
' ThImport form. Each function first clears every Libretto list. It then reads the file line by
' line, turning station lines into new LibStaz entries and the measurement lines after them into
' parallel arrays on the latest station. Eccentric points with coordinates go to LibXYZ only when
' OpAgg1 is checked. Each line is split with estrai and its fields are read from the shared
' StrEstr array, so values must be copied out before the next estrai call. Both functions show a
' message and return False on an exception or when nothing was imported.
Imports System.IO
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills Libretto from a comma-separated file in which field 1 selects the record: 0 opens a
    ''' station, 2 adds a measured point to the current station and 3 adds an eccentric point with
    ''' coordinates; returns True when at least one station or eccentric point was read.
    ''' </summary>
    Private Function Importa_Nikon_MG_DTM400(ByVal FileStrum As String) As Boolean
        '------------------------------------------------------------------------------
        'Formato:
        'Libero, codice formato, identificativo cod. punto, n° progressivo, descrizione, 
        'distanza, azimuth, inclinazione, delta Hi, 
        '******************************************************************************
        'esempio vcr kontakt
        'Q,0,165,3,146,000,-44.8713879,87.0,0.942600153533,2.46 - 01/01/01 - 00:08
        'Q,0,167,4,146,002,-38.3059177,66.5,1.02318310849,1.51 - 02/01/01 - 22:38
        '------------------------------------------------------------------------------
        Dim Sp As Short, Ris As Boolean, Resp As String
        ' Only NS and NMRIX are incremented in this function; NP, NX and NMRIL stay zero and take
        ' part only in the final emptiness test.
        Dim NS, NP, NX, NMRIL, NMRIX As Short

        NS = 0
        NP = 0
        NX = 0
        NMRIL = 0
        NMRIX = 0
        ' Each list is recreated with just slot 0, which this function leaves unused: stations and
        ' points are counted up before being stored, so real entries start at index 1.
        ReDim Libretto.LibStaz(0), Libretto.LibGPS(0), Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0), Libretto.LibLivell(0), Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Resp = "Nikon DTM MG"

        ' The reader is not wrapped in Using, so it is closed in the Catch block on failure and
        ' after the loop on success.
        Dim objReader As New StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Dim TestoCanc As String
        Try
            Do While objReader.EndOfStream <> True
                TestoCanc = objReader.ReadLine().Trim()
                ' Lines shorter than four characters after trimming, such as blank lines, are
                ' skipped without being split.
                If Len(TestoCanc) >= 4 Then
                    estrai(",", TestoCanc, 9)
                    Select Case StrEstr(1).ToUpper
                        Case "0"
                            NS += 1
                            ' Sp is the point index inside the current station; resetting it makes
                            ' the next point land at index 1, and NomePtoRil is sized to slot 0 so
                            ' the array exists before any point is added.
                            Sp = 0
                            ReDim Preserve Libretto.LibStaz(NS)
                            ReDim Preserve Libretto.LibStaz(NS).NomePtoRil(Sp)
                            Libretto.LibStaz(NS).NomeStaz = StrEstr(3)
                            Libretto.LibStaz(NS).DescrStaz = "stazione"
                            Libretto.LibStaz(NS).HStaz = Val(StrEstr(5))
                        Case "2"
                            '****************************************************************************
                            '  Punto misurato Ril
                            '****************************************************************************
                            If NS > 0 Then
                                ' Point lines that come before any station line are dropped by the
                                ' NS check above. Every per-point array is grown to the same
                                ' length Sp+1, so they stay parallel by index.
                                Sp += 1
                                ReDim Preserve Libretto.LibStaz(NS).NomePtoRil(Sp)
                                ReDim Preserve Libretto.LibStaz(NS).AzimPtoRil(Sp), Libretto.LibStaz(NS).ZenPtoRil(Sp), Libretto.LibStaz(NS).HPrPtoRil(Sp)
                                ReDim Preserve Libretto.LibStaz(NS).DistPtoRil(Sp), Libretto.LibStaz(NS).DescrPtoRil(Sp), Libretto.LibStaz(NS).CodePtoRil(Sp)

                                ' An empty description becomes nn, and the uppercased description
                                ' doubles as the point code.
                                If StrEstr(4).Trim() = "" Then StrEstr(4) = "nn"
                                Libretto.LibStaz(NS).DescrPtoRil(Sp) = StrEstr(4)
                                Libretto.LibStaz(NS).CodePtoRil(Sp) = StrEstr(4).ToUpper
                                Libretto.LibStaz(NS).NomePtoRil(Sp) = StrEstr(3)
                                ' Val reads the leading number of a field and gives 0 for text
                                ' that does not start with a number, so a malformed value is
                                ' stored as zero instead of raising an error.
                                Libretto.LibStaz(NS).DistPtoRil(Sp) = Val(StrEstr(5))
                                Libretto.LibStaz(NS).AzimPtoRil(Sp) = Val(StrEstr(6))
                                Libretto.LibStaz(NS).ZenPtoRil(Sp) = Val(StrEstr(7))
                                Libretto.LibStaz(NS).HPrPtoRil(Sp) = Val(StrEstr(8))
                            End If

                        Case "3"
                            '*********************************************************************************
                            '  Punto misurato excentrico Rox
                            '*********************************************************************************
                            If OpAgg1.Checked = True Then
                                ' These lines are ignored unless the OpAgg1 option is checked, and
                                ' then they do not count toward a successful import.
                                NMRIX += 1
                                ReDim Preserve Libretto.LibXYZ(NMRIX)
                                Libretto.LibXYZ(NMRIX).NomePtoRil = StrEstr(3)
                                Libretto.LibXYZ(NMRIX).PosPtoRil.x = Val(StrEstr(5))
                                Libretto.LibXYZ(NMRIX).PosPtoRil.y = Val(StrEstr(6))
                                Libretto.LibXYZ(NMRIX).PosPtoRil.z = Val(StrEstr(7))
                                Libretto.LibXYZ(NMRIX).DescrPtoRil = StrEstr(4)
                            End If
                    End Select
                End If
            Loop
        Catch ex As Exception
            ' Any exception while reading or storing aborts the whole import; entries already
            ' written to Libretto stay there.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            objReader.Close()
            Return False
        End Try
        ' Header fields are set only after a complete read; DataOra records the moment of import,
        ' not any time found in the file.
        Libretto.Titolo = Resp
        Libretto.Annotazioni = "Importazione file in formato Nikon MG"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        objReader.Close()
        objReader.Dispose()

        ' With NP, NX and NMRIL always zero here, the file counts as valid when it produced at
        ' least one station or one eccentric point.
        If NS = 0 And NP = 0 And NX = 0 And NMRIL = 0 And NMRIX = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Ris = False
        Else
            Ris = True
        End If
        Return Ris
    End Function
    ''' <summary>
    ''' Fills Libretto from a file first checked by SistemaFileTopcon. Lines starting with an
    ''' apostrophe are stations, and lines starting with + are measurements whose second underscore
    ''' field sets the kind: ? or ( for a direct measurement, R for one whose distance is corrected
    ''' with the zenith, and U for an eccentric point with coordinates.
    ''' </summary>
    Private Function Importa_Topcon_GPT_GTS(ByVal FileStrum As String) As Boolean
        '------------------------------------------------------------------------------------
        'formato:
        'stazione(inizia con ')
        ''SR3                 _(Stazione        _i            h) - StazioneRapida con m e :
        ''Recod_2          B  _(              m) - Record tipo 2 ovvero PuntoDettaglio 
        ''________0-021-672_B  *+0-04_7-00-45. 282,_void,_void,_void: ........................: Rilievo con giri :
        'Nota:
        'se è presente la pendenza non c'è void o recod_2, ma c'è una riga sotto:
        ''Recod_3_-_punto_________________Zenit______________Azimuth_____________*S.D.___Hr____Hd.Pd=_
        ''________0-026-677_( ___m______d_*+0-05_2-38-14. 917_318-49-27. 059_*_0043:...:42-566'-)-@:......
        ''       -17.6430 m  5.3735 g  9.9997 t  47.49 d
        ''___________________________________________________________.....................................
        '-------------------------------------------------------------------------------------
        Dim Sp As Short, Resp As String
        ' As in the comma-separated importer, only NS and NMRIX change here.
        Dim NS, NP, NX, NMRIL, NMRIX As Short

        '------------CONTROLLA E SISTEMA FILE-----------------
        If SistemaFileTopcon(FileStrum) = False Then Return False
        '------------------------------------------------------
        NS = 0
        NP = 0
        NX = 0
        NMRIL = 0
        NMRIX = 0
        ' The reset comes after SistemaFileTopcon, so a file rejected there leaves the previous
        ' Libretto content in place.
        ReDim Libretto.LibStaz(0), Libretto.LibGPS(0), Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0), Libretto.LibLivell(0), Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        Resp = "Topcon GPT GTS"

        Dim objReader As New StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Dim TestoCanc As String
        Dim Ang As Double
        Try
            Do While objReader.EndOfStream <> True
                TestoCanc = objReader.ReadLine().Trim()
                If Len(TestoCanc) >= 4 Then
                    If TestoCanc.StartsWith("'") Then
                        ' The two markers around the description become semicolons, so a station
                        ' line splits into name, description and instrument height, in that order.
                        TestoCanc = TestoCanc.Substring(1).Replace("_(", ";").Replace("_)", ";")
                        'Stazione rapida
                        estrai(";", TestoCanc, 3)

                        ' Sp restarts here, so the next point of this station goes to index 1.
                        NS += 1
                        Sp = 0
                        ReDim Preserve Libretto.LibStaz(NS)
                        ReDim Preserve Libretto.LibStaz(NS).NomePtoRil(Sp)

                        Libretto.LibStaz(NS).NomeStaz = StrEstr(0)
                        If StrEstr(1).Trim() = "" Then StrEstr(1) = "stazione"
                        Libretto.LibStaz(NS).DescrStaz = StrEstr(1)
                        Libretto.LibStaz(NS).HStaz = Val(StrEstr(2))

                    ElseIf TestoCanc.StartsWith("+") Then
                        '****************************************************************************
                        '  Punto misurato Ril
                        '****************************************************************************
                        TestoCanc = TestoCanc.Substring(1)
                        ' Once the leading + is removed, the four underscore fields are point
                        ' name, measurement block, code and prism height; the asterisk is stripped
                        ' from the code and the comma from the height.
                        estrai("_", TestoCanc, 4)
                        StrEstr(2) = StrEstr(2).Replace("*", "")
                        StrEstr(3) = StrEstr(3).Replace(",", "")

                        ' The first character of the trimmed measurement block chooses which
                        ' branch handles the line; any other character leaves the line ignored.
                        TestoCanc = StrEstr(1).Trim
                        If TestoCanc.StartsWith("?") Or TestoCanc.StartsWith("(") Then

                            ' There is no NS check here, unlike the comma-separated importer, so a
                            ' measurement before any station line is stored on LibStaz(0).
                            Sp += 1
                            ReDim Preserve Libretto.LibStaz(NS).NomePtoRil(Sp)
                            ReDim Preserve Libretto.LibStaz(NS).AzimPtoRil(Sp), Libretto.LibStaz(NS).ZenPtoRil(Sp), Libretto.LibStaz(NS).HPrPtoRil(Sp)
                            ReDim Preserve Libretto.LibStaz(NS).DistPtoRil(Sp), Libretto.LibStaz(NS).DescrPtoRil(Sp), Libretto.LibStaz(NS).CodePtoRil(Sp)

                            ' Name, description, code and prism height are copied now because the
                            ' estrai calls below overwrite StrEstr.
                            Libretto.LibStaz(NS).NomePtoRil(Sp) = StrEstr(0)
                            If StrEstr(2).Trim() = "" Then StrEstr(2) = "nn"
                            Libretto.LibStaz(NS).DescrPtoRil(Sp) = StrEstr(2)
                            Libretto.LibStaz(NS).CodePtoRil(Sp) = StrEstr(2).ToUpper
                            Libretto.LibStaz(NS).HPrPtoRil(Sp) = Val(StrEstr(3))

                            TestoCanc = TestoCanc.Substring(1)
                            ' After the leading marker is removed, the unit letters become
                            ' separators: the text before m is the distance and the next field
                            ' holds the two angles joined by +.
                            TestoCanc = TestoCanc.Replace("m", ";").Replace("g", ";").Replace("t", ";").Replace("d", ";")
                            estrai(";", TestoCanc, 3)

                            Ang = Val(StrEstr(0))
                            ' The raw width picks the decimal scale: a 9-character value such as
                            ' 000012345 gives 12345 / 1000 = 12.345, and any other width is
                            ' divided by 10000, so 00123456 gives 12.3456.
                            If StrEstr(0).Length = 9 Then
                                Libretto.LibStaz(NS).DistPtoRil(Sp) = Ang / 1000.0#
                            Else
                                Libretto.LibStaz(NS).DistPtoRil(Sp) = Ang / 10000.0#
                            End If

                            ' The + between the two angles becomes a separator, leaving the zenith
                            ' in field 0 and the azimuth in field 1.
                            TestoCanc = StrEstr(1).Replace("+", ";")
                            estrai(";", TestoCanc, 2)

                            Ang = Val(StrEstr(0))
                            ' Seven characters mean four decimals, any other width five: 1002345
                            ' gives 100.2345 and 10023456 gives 100.23456.
                            If StrEstr(0).Length = 7 Then
                                Libretto.LibStaz(NS).ZenPtoRil(Sp) = Ang / 10000.0#
                            Else
                                Libretto.LibStaz(NS).ZenPtoRil(Sp) = Ang / 100000.0#
                            End If

                            Ang = Val(StrEstr(1))
                            If StrEstr(1).Length = 7 Then
                                Libretto.LibStaz(NS).AzimPtoRil(Sp) = Ang / 10000.0#
                            Else
                                Libretto.LibStaz(NS).AzimPtoRil(Sp) = Ang / 100000.0#
                            End If

                        ElseIf TestoCanc.StartsWith("R") Then
                            ' Parsed exactly like the previous branch; only the distance is
                            ' adjusted at the end.
                            Sp += 1
                            ReDim Preserve Libretto.LibStaz(NS).NomePtoRil(Sp)
                            ReDim Preserve Libretto.LibStaz(NS).AzimPtoRil(Sp), Libretto.LibStaz(NS).ZenPtoRil(Sp), Libretto.LibStaz(NS).HPrPtoRil(Sp)
                            ReDim Preserve Libretto.LibStaz(NS).DistPtoRil(Sp), Libretto.LibStaz(NS).DescrPtoRil(Sp), Libretto.LibStaz(NS).CodePtoRil(Sp)

                            Libretto.LibStaz(NS).NomePtoRil(Sp) = StrEstr(0)
                            If StrEstr(2).Trim() = "" Then StrEstr(2) = "nn"
                            Libretto.LibStaz(NS).DescrPtoRil(Sp) = StrEstr(2)
                            Libretto.LibStaz(NS).CodePtoRil(Sp) = StrEstr(2).ToUpper
                            Libretto.LibStaz(NS).HPrPtoRil(Sp) = Val(StrEstr(3))

                            TestoCanc = TestoCanc.Substring(1)
                            TestoCanc = TestoCanc.Replace("m", ";").Replace("g", ";").Replace("t", ";").Replace("d", ";")
                            estrai(";", TestoCanc, 3)

                            Ang = Val(StrEstr(0))
                            If StrEstr(0).Length = 9 Then
                                Libretto.LibStaz(NS).DistPtoRil(Sp) = Ang / 1000.0#
                            Else
                                Libretto.LibStaz(NS).DistPtoRil(Sp) = Ang / 10000.0#
                            End If

                            TestoCanc = StrEstr(1).Replace("+", ";")
                            estrai(";", TestoCanc, 2)

                            Ang = Val(StrEstr(0))
                            If StrEstr(0).Length = 7 Then
                                Libretto.LibStaz(NS).ZenPtoRil(Sp) = Ang / 10000.0#
                            Else
                                Libretto.LibStaz(NS).ZenPtoRil(Sp) = Ang / 100000.0#
                            End If

                            Ang = Val(StrEstr(1))
                            If StrEstr(1).Length = 7 Then
                                Libretto.LibStaz(NS).AzimPtoRil(Sp) = Ang / 10000.0#
                            Else
                                Libretto.LibStaz(NS).AzimPtoRil(Sp) = Ang / 100000.0#
                            End If

                            ' The distance is divided by the sine of the zenith, taken in gon and
                            ' converted to radians with π/200. At 100 gon the sine is 1 and the
                            ' distance is unchanged; at 50 gon, 10.000 becomes about 14.142. A
                            ' zero zenith would divide by zero, so the distance is set to 0
                            ' instead.
                            If Libretto.LibStaz(NS).ZenPtoRil(Sp) <> 0 Then
                                Libretto.LibStaz(NS).DistPtoRil(Sp) = Libretto.LibStaz(NS).DistPtoRil(Sp) / Math.Sin(Libretto.LibStaz(NS).ZenPtoRil(Sp) * Math.PI / 200.0#)
                            Else
                                Libretto.LibStaz(NS).DistPtoRil(Sp) = 0.0#
                            End If

                        ElseIf TestoCanc.StartsWith("U") AndAlso OpAgg1.Checked Then
                            '*********************************************************************************
                            '  Punto misurato excentrico Rox
                            '*********************************************************************************
                            NMRIX += 1
                            ' Reached only for a U block with OpAgg1 checked; with the option off,
                            ' the line is ignored like any unknown kind.
                            ReDim Preserve Libretto.LibXYZ(NMRIX)
                            If StrEstr(2).Trim() = "" Then StrEstr(2) = "nn"
                            Libretto.LibXYZ(NMRIX).NomePtoRil = StrEstr(0)
                            Libretto.LibXYZ(NMRIX).DescrPtoRil = StrEstr(2)
                            Libretto.LibXYZ(NMRIX).CodePtoRil = StrEstr(2).ToUpper

                            ' After the U is dropped, coordinates are read at fixed width:
                            ' characters 0 to 8 are y, 9 to 17 are x and the rest is z, each
                            ' divided by 1000, so 000123456 gives 123.456. A block shorter than 18
                            ' characters makes Substring throw, which ends the whole import
                            ' through the Catch block.
                            TestoCanc = TestoCanc.Substring(1)
                            Ang = Val(TestoCanc.Substring(0, 9))
                            Ang /= 1000.0#
                            Libretto.LibXYZ(NMRIX).PosPtoRil.y = Ang

                            Ang = Val(TestoCanc.Substring(9, 9))
                            Ang /= 1000.0#
                            Libretto.LibXYZ(NMRIX).PosPtoRil.x = Ang

                            Ang = Val(TestoCanc.Substring(18))
                            Ang /= 1000.0#
                            Libretto.LibXYZ(NMRIX).PosPtoRil.z = Ang

                        End If
                    End If
                End If
            Loop
        Catch ex As Exception
            ' As in the other importer, an exception aborts the import and keeps what was already
            ' stored in Libretto.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
            objReader.Close()
            Return False
        End Try
        Libretto.Titolo = Resp
        Libretto.Annotazioni = "Importazione file Topcon GPT GTS"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        objReader.Close()
        objReader.Dispose()

        ' Success means at least one station line or one eccentric point was read.
        If NS = 0 And NP = 0 And NX = 0 And NMRIL = 0 And NMRIX = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Return True
    End Function
End Class
