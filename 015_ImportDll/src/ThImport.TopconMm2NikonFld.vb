' Two importers read instrument survey files line by line and rebuild the shared Libretto record
' from scratch: one handles Topcon Geotop mm2 files, the other Nikon DTM fld files. Each clears
' every Libretto section at the start and appends one station entry per station record. Each
' station gets parallel per-point arrays, and every point record grows all of them by one slot.
' After a pass that raises no exception, each sets the title, note and timestamp, closes the file
' and returns False only if no station was read.
Imports System.Data.SQLite
Imports System.Text.Encoding
Imports System.IO
Imports NorbeRix
Imports EvreRia
Imports MediaDevices
Imports System.Drawing.Imaging
Imports ConfigLib
Imports Newtonsoft.Json
Imports Language.Lingue.ModGlobalTranslate

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Reads a Topcon mm2 file whose fields are split on Chr(29); each point record goes under the
    ''' most recent station. Returns False on an exception or when no station line is found.
    ''' </summary>
    Private Function Importa_Topcon_mm2(ByVal FileStrum As String) As Boolean

        Dim ff, oo, ii As Short
        Dim yy As String
        Dim Tipo_Lib As String

        ' Only NumStaz is incremented here, so the final validity test depends on station lines
        ' alone.
        Dim NumStaz As Short = 0
        Dim NumGPS As Short = 0
        Dim NumLivRil As Short = 0
        Dim NumXYZRil As Short = 0
        Dim NumLatLongRil As Short = 0

        ' Shrinking every section to one slot drops data left by a previous import; stations start
        ' at index 1, so slot 0 of LibStaz holds no station.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)


        ff = 0 : oo = 0 : ii = 0

        Tipo_Lib = "Topcon Geotop mm2"

        ' The reader is created before the Try, so errors from opening the file or reading its
        ' encoding are not caught by this method's handler.
        Dim INPUTStaz As New System.IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))

        Try

            Do While (INPUTStaz.EndOfStream <> True)

                yy = INPUTStaz.ReadLine().Trim


                ' estrai fills the shared StrEstr array; the record tag in field 0 keeps its
                ' trailing pipe, so tags are compared as "L|", "S|" and so on.
                oo = estrai(Chr(29), yy, 7) - 1

                If StrEstr(0) = "L|" Then
                    Tipo_Lib = StrEstr(1) & " , " & StrEstr(2)
                End If

                'stazione
                If StrEstr(0) = "S|" Then

                    ' ff restarts at 0 so this station's point indices run from 1; a P or R line
                    ' before any S line is stored under LibStaz(0).
                    NumStaz += 1
                    ff = 0

                    ReDim Preserve Libretto.LibStaz(NumStaz)

                    ' Only the name array is created here; the other per-point arrays come into
                    ' being when the first point record grows them with ReDim Preserve.
                    ReDim Preserve Libretto.LibStaz(NumStaz).NomePtoRil(ff)

                    Libretto.LibStaz(NumStaz).NomeStaz = StrEstr(1)
                    Libretto.LibStaz(NumStaz).HStaz = Val(StrEstr(3))

                    If StrEstr(2) = "" Then StrEstr(2) = "Stazione"
                    Libretto.LibStaz(NumStaz).DescrStaz = StrEstr(2)

                End If

                ' Prisma misure da angoli
                If StrEstr(0) = "P|" Then

                    ' A P record carries azimuth, zenith and distance directly in fields 4, 5 and
                    ' 6, with no conversion.
                    ff += 1
                    ReDim Preserve Libretto.LibStaz(NumStaz).NomePtoRil(ff)
                    ReDim Preserve Libretto.LibStaz(NumStaz).AzimPtoRil(ff)
                    ReDim Preserve Libretto.LibStaz(NumStaz).ZenPtoRil(ff)
                    ReDim Preserve Libretto.LibStaz(NumStaz).HPrPtoRil(ff)
                    ReDim Preserve Libretto.LibStaz(NumStaz).DistPtoRil(ff)
                    ReDim Preserve Libretto.LibStaz(NumStaz).DescrPtoRil(ff)
                    ReDim Preserve Libretto.LibStaz(NumStaz).CodePtoRil(ff)

                    ' Empty names and descriptions get placeholder values so later steps always
                    ' see a non-empty string; the code is the description in upper case.
                    If StrEstr(1) = "" Then StrEstr(1) = "non_valido"
                    Libretto.LibStaz(NumStaz).NomePtoRil(ff) = StrEstr(1)

                    Libretto.LibStaz(NumStaz).HPrPtoRil(ff) = Val(StrEstr(3).Trim)


                    If StrEstr(2) = "" Then StrEstr(2) = "nn"
                    Libretto.LibStaz(NumStaz).DescrPtoRil(ff) = StrEstr(2)
                    Libretto.LibStaz(NumStaz).CodePtoRil(ff) = StrEstr(2).ToUpper

                    Libretto.LibStaz(NumStaz).AzimPtoRil(ff) = Val(StrEstr(4))
                    Libretto.LibStaz(NumStaz).ZenPtoRil(ff) = Val(StrEstr(5))
                    Libretto.LibStaz(NumStaz).DistPtoRil(ff) = Val(StrEstr(6))

                End If

                ' punti rilevati
                If StrEstr(0) = "R|" Then

                    ' An R record stores horizontal distance in field 5 and a height value in
                    ' field 6, which are turned into slope distance and zenith below.
                    ff += 1
                    ReDim Preserve Libretto.LibStaz(NumStaz).NomePtoRil(ff)
                    ReDim Preserve Libretto.LibStaz(NumStaz).AzimPtoRil(ff)
                    ReDim Preserve Libretto.LibStaz(NumStaz).ZenPtoRil(ff)
                    ReDim Preserve Libretto.LibStaz(NumStaz).HPrPtoRil(ff)
                    ReDim Preserve Libretto.LibStaz(NumStaz).DistPtoRil(ff)
                    ReDim Preserve Libretto.LibStaz(NumStaz).DescrPtoRil(ff)
                    ReDim Preserve Libretto.LibStaz(NumStaz).CodePtoRil(ff)

                    If StrEstr(1) = "" Then StrEstr(1) = "non_valido"
                    Libretto.LibStaz(NumStaz).NomePtoRil(ff) = StrEstr(1)

                    Libretto.LibStaz(NumStaz).HPrPtoRil(ff) = Val(StrEstr(3).Trim)


                    If StrEstr(2) = "" Then StrEstr(2) = "nn"
                    Libretto.LibStaz(NumStaz).DescrPtoRil(ff) = StrEstr(2)
                    Libretto.LibStaz(NumStaz).CodePtoRil(ff) = StrEstr(2).ToUpper

                    ' ZenPtoRil briefly holds the field 6 height value and DistPtoRil the field 5
                    ' horizontal distance, until the two steps below replace them.
                    Libretto.LibStaz(NumStaz).AzimPtoRil(ff) = Val(StrEstr(4))
                    Libretto.LibStaz(NumStaz).ZenPtoRil(ff) = Val(StrEstr(6))
                    Libretto.LibStaz(NumStaz).DistPtoRil(ff) = Val(StrEstr(5))
                    If Libretto.LibStaz(NumStaz).DistPtoRil(ff) > 0 Then
                        ' Slope distance is the hypotenuse: horizontal 30 with height 40 gives
                        ' sqrt(900 + 1600) = 50; a horizontal distance of zero or less is left
                        ' unchanged.
                        Libretto.LibStaz(NumStaz).DistPtoRil(ff) = Math.Sqrt(Libretto.LibStaz(NumStaz).DistPtoRil(ff) ^ 2 + Libretto.LibStaz(NumStaz).ZenPtoRil(ff) ^ 2)
                    End If

                    If Libretto.LibStaz(NumStaz).DistPtoRil(ff) > 0 Then
                        ' The zenith is acos(height / slope), converted from radians to gon by
                        ' 200/π: 40/50 = 0.8 gives 0.6435 rad, which is about 40.97 gon.
                        Libretto.LibStaz(NumStaz).ZenPtoRil(ff) = Math.Acos(Libretto.LibStaz(NumStaz).ZenPtoRil(ff) / Libretto.LibStaz(NumStaz).DistPtoRil(ff))
                        Libretto.LibStaz(NumStaz).ZenPtoRil(ff) = Libretto.LibStaz(NumStaz).ZenPtoRil(ff) * 200 / Math.PI
                    Else
                        ' When no positive distance exists the zenith is set to 0 rather than
                        ' dividing by zero.
                        Libretto.LibStaz(NumStaz).ZenPtoRil(ff) = 0
                    End If


                End If

            Loop

        Catch ex As Exception
            ' Entries already written to Libretto stay in place; an Overflow from the Short
            ' counters past 32767 also ends up here.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            INPUTStaz.Close()
            Return False
        End Try


        ' The title, note and timestamp are written only after a loop that raised no exception;
        ' the title is the "L|" fields if present, otherwise the fixed format name.
        Libretto.Titolo = Tipo_Lib
        Libretto.Annotazioni = "Importazione file in formato Geotop mm2"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        INPUTStaz.Close()
        INPUTStaz.Dispose()

        ' The reader is already closed here, so a False result leaves nothing open.
        If NumStaz = 0 And NumGPS = 0 And NumLivRil = 0 And NumXYZRil = 0 And NumLatLongRil = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Return True

    End Function
    ''' <summary>
    ''' Reads a Nikon fld file of comma-separated records. Each attribute line (HP, ZN, AZ, DT, IP)
    ''' changes the point opened by the latest PT or PN line. Returns False on an exception or when
    ''' no station is found.
    ''' </summary>
    Private Function Importa_Nikon_DTM_fld(ByVal FileStrum As String) As Boolean

        Dim ff, oo, ii As Short
        Dim yy As String
        Dim Tipo_Lib As String

        Dim NumStaz As Short = 0
        Dim NumGPS As Short = 0
        Dim NumLivRil As Short = 0
        Dim NumXYZRil As Short = 0
        Dim NumLatLongRil As Short = 0

        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)


        ff = 0 : oo = 0 : ii = 0

        Tipo_Lib = "Nikon DTM fld"

        Dim INPUTStaz As New System.IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))

        Try

            Do While (INPUTStaz.EndOfStream <> True)

                yy = INPUTStaz.ReadLine().Trim
                ' Lines shorter than four characters after trimming are skipped without parsing.
                If Len(yy) >= 4 Then
                    estrai(",", yy, 0)

                    ' Tags are matched case-insensitively; ZN/ZN1, AZ/AZ1 and DT/DT1 write the
                    ' same field, so when both appear for one point the later line wins.
                    Select Case StrEstr(0).ToUpper()
                        Case "IN" ' intestazione
                            If StrEstr(1) <> "" Then Tipo_Lib = StrEstr(1)
                        Case "ST" ' stazione
                            NumStaz += 1
                            ff = 0
                            ReDim Preserve Libretto.LibStaz(NumStaz)
                            ReDim Preserve Libretto.LibStaz(NumStaz).NomePtoRil(ff)

                            ' Every P, p, S and s is removed from the whole name, not only a
                            ' prefix: "S12" becomes "12" and "PS3" becomes "3".
                            Libretto.LibStaz(NumStaz).NomeStaz = StrEstr(1).Replace("P", "").Replace("p", "").Replace("S", "").Replace("s", "")
                            Libretto.LibStaz(NumStaz).DescrStaz = "stazione"

                            ' The height starts at 0 and stays there unless an HS line follows for
                            ' this station.
                            Libretto.LibStaz(NumStaz).HStaz = 0
                        Case "HS" ' altezza strumento
                            ' This has no station guard, so an HS line before any ST line writes
                            ' to LibStaz(0).
                            Libretto.LibStaz(NumStaz).HStaz = Val(StrEstr(1))
                        Case "PT", "PN" ' Punto batteria
                            ' PT or PN lines before the first station are ignored; the default
                            ' description and code stay unless an IP line follows.
                            If NumStaz > 0 Then
                                ff += 1
                                ReDim Preserve Libretto.LibStaz(NumStaz).NomePtoRil(ff)
                                ReDim Preserve Libretto.LibStaz(NumStaz).AzimPtoRil(ff)
                                ReDim Preserve Libretto.LibStaz(NumStaz).ZenPtoRil(ff)
                                ReDim Preserve Libretto.LibStaz(NumStaz).HPrPtoRil(ff)
                                ReDim Preserve Libretto.LibStaz(NumStaz).DistPtoRil(ff)
                                ReDim Preserve Libretto.LibStaz(NumStaz).DescrPtoRil(ff)
                                ReDim Preserve Libretto.LibStaz(NumStaz).CodePtoRil(ff)

                                Libretto.LibStaz(NumStaz).DescrPtoRil(ff) = "nn"
                                Libretto.LibStaz(NumStaz).CodePtoRil(ff) = "NN"

                                ' D and d are removed as well: "PD7" becomes "7".
                                Libretto.LibStaz(NumStaz).NomePtoRil(ff) = StrEstr(1).Replace("P", "").Replace("p", "").Replace("S", "").Replace("s", "").Replace("D", "").Replace("d", "")
                            End If
                        Case "HP"
                            ' Values go in through Val, which uses '.' as the decimal separator
                            ' whatever the culture, stops at the first character it cannot parse
                            ' and gives 0 for non-numeric text.
                            If NumStaz > 0 AndAlso ff > 0 Then
                                Libretto.LibStaz(NumStaz).HPrPtoRil(ff) = Val(StrEstr(1))
                            End If
                        Case "ZN1", "ZN"
                            If NumStaz > 0 AndAlso ff > 0 Then
                                Libretto.LibStaz(NumStaz).ZenPtoRil(ff) = Val(StrEstr(1))
                            End If
                        Case "AZ1", "AZ"
                            If NumStaz > 0 AndAlso ff > 0 Then
                                Libretto.LibStaz(NumStaz).AzimPtoRil(ff) = Val(StrEstr(1))
                            End If
                        Case "DT1", "DT"
                            If NumStaz > 0 AndAlso ff > 0 Then
                                Libretto.LibStaz(NumStaz).DistPtoRil(ff) = Val(StrEstr(1))
                            End If
                        Case "IP" ' descrizione e codice punto
                            If NumStaz > 0 AndAlso ff > 0 Then
                                Libretto.LibStaz(NumStaz).DescrPtoRil(ff) = StrEstr(1)
                                Libretto.LibStaz(NumStaz).CodePtoRil(ff) = StrEstr(1).ToUpper
                            End If
                    End Select

                End If
            Loop

        Catch ex As Exception
            ' As in the Topcon importer, partial Libretto content stays and the title and
            ' timestamp are not set.
            MessageBox.Show(TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            INPUTStaz.Close()
            Return False
        End Try


        Libretto.Titolo = Tipo_Lib
        Libretto.Annotazioni = "Importazione file in formato Nikon DTM fld"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        INPUTStaz.Close()
        INPUTStaz.Dispose()

        If NumStaz = 0 And NumGPS = 0 And NumLivRil = 0 And NumXYZRil = 0 And NumLatLongRil = 0 Then
            MessageBox.Show(TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If

        Return True

    End Function


End Class
