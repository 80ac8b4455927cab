' Two importers read instrument survey files, one for a key=value GEO layout and one for a
' fixed-column Topcon layout, and load the shared Libretto structure with stations, their observed
' points and, for GEO, coordinate points. Each importer resets every Libretto list, reads the file
' line by line, and keeps the indexes of the current station and current point (nStaz, NPtoRil) so
' that later records fill in the point created by an earlier one. Record order therefore matters:
' a point record must follow its station, and angle, distance and height records must follow their
' point. Both importers close the reader on every exit and return True only if something was
' imported.
Imports Language.Lingue.ModGlobalTranslate.TradGlob

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    Private Function Importa_Geotronics_GEO(ByVal FileStrum As String) As Boolean

        ' Of these counters only nStaz and NPtiRil change below; the others stay 0 and are only
        ' read by the final validity check.
        Dim nStazD As Short
        Dim nStazS As Short
        Dim nGPS As Short
        Dim NPtiRil As Short
        Dim NomeJob As String
        Dim NPtoRil As Short
        Dim i As Short
        Dim Appo As String
        Dim nStaz As Short
        Dim FileStrVer As String
        ' Name of the most recent point record (key 5); the coordinate records 37–39 copy it, and
        ' stay inactive until one point has been read.
        Dim firstPt As String = ""
        Dim StreamOwner As IO.StreamReader

        ' Every Libretto list is cut back to slot 0 only; slot 0 is never filled, so real entries
        ' start at index 1, as the loops from 1 to UBound expect.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)

        NomeJob = "Geotronics GEO"

        ' The reader is opened outside the Try, so it is closed explicitly in both the error path
        ' and the normal path below.
        StreamOwner = New IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))

        ' Current point code; it starts at "nn" and is carried over from one point to the next
        ' until another key 4 record changes it.
        FileStrVer = "nn" 'automatica

        Try

            ' The first line is handled apart from the loop: if its key before "=" is 50, its
            ' value becomes the job title, otherwise the default title set above is kept.
            Appo = StreamOwner.ReadLine
            estrai("=", Appo, 0)
            If StrEstr(0) = "50" Then 'riconosce lo strumento da questa 
                NomeJob = StrEstr(1)
            End If

            Do While Not StreamOwner.EndOfStream

                Appo = StreamOwner.ReadLine
                ' Each line is split on "=" and dispatched on the numeric key in StrEstr(0);
                ' unknown keys are ignored.
                estrai("=", Appo, 0)
                Select Case StrEstr(0)
                    Case "2" 'stazione totale con cod
                        ' A station name already seen is resumed instead of duplicated: nStaz and
                        ' NPtoRil point to its last observed point and Exit Select skips the
                        ' append below.
                        For i = 1 To UBound(Libretto.LibStaz)
                            If Libretto.LibStaz(i).NomeStaz = StrEstr(1) Then
                                nStaz = i
                                NPtoRil = UBound(Libretto.LibStaz(nStaz).NomePtoRil)
                                Exit Select
                            End If
                        Next

                        ' New station appended after the last one; NPtoRil resets to 0 so that
                        ' value records are ignored until this station's first point arrives.
                        nStaz = Libretto.LibStaz.GetUpperBound(0) + 1
                        NPtoRil = 0


                        ReDim Preserve Libretto.LibStaz(nStaz)
                        ' Only NomePtoRil gets its slot 0 here; the other per-point arrays are
                        ' first sized when key 5 adds a point.
                        ReDim Preserve Libretto.LibStaz(nStaz).NomePtoRil(NPtoRil)
                        Libretto.LibStaz(nStaz).NomeStaz = StrEstr(1)
                        Libretto.LibStaz(nStaz).DescrStaz = "Stazione"

                    Case "3" 'altezza srumento
                        If nStaz > 0 Then
                            ' The comma is replaced so Val, which only accepts a period, reads
                            ' "1,567" as 1.567 instead of 1; a height arriving before any station
                            ' is dropped.
                            Libretto.LibStaz(nStaz).HStaz = CSng(Val(StrEstr(1).Replace(",", ".")))
                        End If


                    Case "4" 'codice p usato anche nel seguente

                        ' A blank code becomes "nn"; the value stays in FileStrVer for later
                        ' points either way.
                        FileStrVer = StrEstr(1)
                        If FileStrVer.Trim = "" Then
                            FileStrVer = "nn"
                        End If
                        ' With OpAgg1 checked the code belongs to the point already read;
                        ' unchecked, it is only remembered and applied to the next key 5 point.
                        If OpAgg1.Checked Then
                            If NPtoRil > 0 Then
                                Libretto.LibStaz(nStaz).DescrPtoRil(NPtoRil) = FileStrVer
                                Libretto.LibStaz(nStaz).CodePtoRil(NPtoRil) = FileStrVer.ToUpper
                            End If
                        End If

                    Case "5" 'punto usato anche nel seguente
                        If nStaz > 0 Then
                            ' The new index is taken from the array bound, not from the counter,
                            ' so a resumed station continues after its existing points.
                            NPtoRil = UBound(Libretto.LibStaz(nStaz).NomePtoRil)
                            NPtoRil = NPtoRil + 1
                            ' All seven per-point arrays are grown together so that one index
                            ' addresses the same point in each.
                            ReDim Preserve Libretto.LibStaz(nStaz).NomePtoRil(NPtoRil)
                            ReDim Preserve Libretto.LibStaz(nStaz).AzimPtoRil(NPtoRil)
                            ReDim Preserve Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil)
                            ReDim Preserve Libretto.LibStaz(nStaz).HPrPtoRil(NPtoRil)
                            ReDim Preserve Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil)
                            ReDim Preserve Libretto.LibStaz(nStaz).DescrPtoRil(NPtoRil)
                            ReDim Preserve Libretto.LibStaz(nStaz).CodePtoRil(NPtoRil)
                            Libretto.LibStaz(nStaz).NomePtoRil(NPtoRil) = StrEstr(1)
                            firstPt = StrEstr(1)

                            If Not OpAgg1.Checked Then
                                Libretto.LibStaz(nStaz).DescrPtoRil(NPtoRil) = FileStrVer
                                Libretto.LibStaz(nStaz).CodePtoRil(NPtoRil) = FileStrVer.ToUpper
                            End If
                        End If
                    ' A slope distance always overwrites, so it wins over a horizontal distance
                    ' (key 11) whatever the order of the two records.
                    Case "9" 'distanza inclinata
                        If NPtoRil > 0 Then
                            Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil) = CSng(Val(StrEstr(1).Replace(",", ".")))
                        End If
                    Case "11" 'distanza orizzontale
                        If NPtoRil > 0 Then
                            ' A horizontal distance is stored only while no distance has been set
                            ' for this point yet.
                            If Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil) = 0 Then
                                Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil) = CSng(Val(StrEstr(1).Replace(",", ".")))
                            End If
                        End If

                    Case "7" 'rotazione azim
                        If NPtoRil > 0 Then
                            Libretto.LibStaz(nStaz).AzimPtoRil(NPtoRil) = CSng(Val(StrEstr(1).Replace(",", ".")))
                        End If
                    Case "8" 'rotazione zenit
                        If NPtoRil > 0 Then
                            Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) = CSng(Val(StrEstr(1).Replace(",", ".")))
                        End If
                    Case "49" 'in polari da coord
                        If NPtoRil > 0 Then
                            ' The key 49 value is first parked in ZenPtoRil and then turned into a
                            ' zenith angle together with the horizontal distance already stored.
                            Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) = CSng(Val(StrEstr(1).Replace(",", ".")))

                            'controllo che la distanza sia inclinata.. nell'import
                            'dovrebbe essere inclinata perchè orizzontale e quota vengono esportate
                            If Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil) > 0 Then
                                ' Slope distance from horizontal distance and height difference:
                                ' horizontal 3 and value 4 give sqrt(9 + 16) = 5.
                                Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil) = CSng(Math.Sqrt((Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil)) ^ 2 + (Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil)) ^ 2))
                                'sarebbe trigonometria piana perchè le coord ridotte sono nel piano...
                            End If

                            'adesso va trasformata la d in zen
                            If Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil) > 0 Then
                                ' The zenith is the arc cosine of value over slope distance,
                                ' converted from radians to gon (200 per pi): acos(4 / 5) = 0.6435
                                ' rad, about 40.97 gon.
                                Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) = CSng(Math.Acos(Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) / Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil)))
                                Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) = CSng(Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) * 200 / Math.PI)
                            Else
                                ' With no distance the ratio cannot be formed, so the zenith is
                                ' left at 0.
                                Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) = 0
                            End If

                        End If


                    Case "6" 'altezza riflettore da coord in polari
                        If NPtoRil > 0 Then
                            Libretto.LibStaz(nStaz).HPrPtoRil(NPtoRil) = CSng(Val(StrEstr(1).Replace(",", ".")))
                        End If

                    Case "37" 'X da coord in polari
                        ' Coordinates are only imported when OpAgg2 is checked and a point name
                        ' exists; key 37 opens a new LibXYZ entry and keys 38 and 39 complete that
                        ' same entry.
                        If firstPt <> "" And OpAgg2.Checked Then
                            nPtiRil = nPtiRil + 1
                            ReDim Preserve Libretto.LibXYZ(nPtiRil) 'aggiungo pti dati XYZ in #22
                            'lo schema coord è "P,Nord,Est,H
                            Libretto.LibXYZ(nPtiRil).NomePtoRil = firstPt
                            ' The key 37 value goes into y and the key 38 value into x; Val here
                            ' reads the text as it stands, without the comma replacement used
                            ' above.
                            Libretto.LibXYZ(nPtiRil).PosPtoRil.y = Val(StrEstr(1)) 'conv double è automatica
                            Libretto.LibXYZ(nPtiRil).DescrPtoRil = FileStrVer
                        End If

                    Case "38" 'Y identica a sopra non si sa perchè strana...
                        If firstPt <> "" And OpAgg2.Checked Then
                            ' Writes into the entry last opened by key 37; NPtiRil is not advanced
                            ' here.
                            Libretto.LibXYZ(nPtiRil).PosPtoRil.x = Val(StrEstr(1))
                        End If
                    Case "39" 'H identica a sopra non si sa perchè strana...
                        If firstPt <> "" And OpAgg2.Checked Then
                            Libretto.LibXYZ(nPtiRil).PosPtoRil.z = Val(StrEstr(1)) 'conv double è automatica
                        End If
                End Select

            Loop

        Catch errore As Exception
            ' On any exception the reader is closed and False returned; Libretto keeps the entries
            ' filled before the error, while title, notes and date are not set.
            MessageBox.Show(Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & errore.Message, Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            StreamOwner.Close()
            StreamOwner.Dispose()
            Importa_Geotronics_GEO = False
            Exit Function
        End Try

        ' Title, notes and timestamp are written only after the whole file was read without an
        ' exception.
        Libretto.Titolo = NomeJob
        Libretto.Annotazioni = "Importazione Geotronics, Geodat, Trimble GEO"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")


        StreamOwner.Close()
        StreamOwner.Dispose()



        ' The import counts as failed when no station was created and no XYZ point was added; a
        ' file with only a job line ends here.
        If nStaz = 0 And nStazD = 0 And nStazS = 0 And nGPS = 0 And nPtiRil = 0 Then
            MessageBox.Show(Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Importa_Geotronics_GEO = False
        Else
            Importa_Geotronics_GEO = True
        End If
    End Function

    ''' <summary>
    ''' NomeJob comes in as a default title and is replaced by the JOB record if the file has one;
    ''' being ByVal, the caller's value is not changed.
    ''' </summary>
    Private Function Importa_Topcon_GTS700(ByVal FileStrum As String, ByVal NomeJob As String) As Boolean

        Dim nStazD As Short
        Dim nStazS As Short
        Dim nGPS As Short
        Dim NPtiRil As Short
        Dim NPtoRil As Short
        Dim Appo As String
        Dim RowAppo As String
        Dim nStaz As Short
        Dim StreamOwner As IO.StreamReader


        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)


        StreamOwner = New IO.StreamReader(FileStrum, GetFileEncoding(FileStrum))

        Try

            With StreamOwner

                Do While Not .EndOfStream

                    Appo = .ReadLine

                    ' Lines of 10 characters or fewer are skipped; in the others the first 8
                    ' columns hold the record tag and column 9 onward holds comma-separated
                    ' fields, e.g. "STN     S1,1.55,base" gives tag STN and fields S1, 1.55, base.
                    If Appo.Length > 10 Then

                        Select Case Appo.Substring(0, 8).Trim.ToUpper
                            Case "JOB" 'riconosce lo strumento da questa 
                                RowAppo = Mid(Appo, 9)
                                RowAppo = Trim(RowAppo)
                                If RowAppo <> "" Then
                                    NomeJob = RowAppo
                                Else
                                    NomeJob = "Senza nome"
                                End If
                            Case "STN", "STA" 'stazione totale con cod
                                ' Stations are numbered in file order with no lookup by name, so a
                                ' repeated station name produces a second station.
                                nStaz = nStaz + 1
                                NPtoRil = 0
                                ReDim Preserve Libretto.LibStaz(nStaz)
                                ReDim Preserve Libretto.LibStaz(nStaz).NomePtoRil(NPtoRil)

                                RowAppo = Mid(Appo, 9)
                                estrai(",", RowAppo, 3)
                                ' An empty station name stops the whole import with False after
                                ' closing the reader; stations already loaded stay in Libretto.
                                If StrEstr(0) = "" Then
                                    MessageBox.Show(Traduci("Nome stazione non valido.", striLingua, "TabMsg"), Traduci("Errore sul file", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    .Close()
                                    .Dispose()
                                    Importa_Topcon_GTS700 = False
                                    Exit Function
                                End If
                                Libretto.LibStaz(nStaz).NomeStaz = StrEstr(0)
                                ' Heights here are read with Val directly, so only a period works
                                ' as decimal separator.
                                Libretto.LibStaz(nStaz).HStaz = CSng(Val(StrEstr(1)))
                                If Trim(StrEstr(2)) = "" Then
                                    StrEstr(2) = "stazione"
                                End If

                                Libretto.LibStaz(nStaz).DescrStaz = StrEstr(2) 'è descr della staz


                            ' All four point tags are treated the same: a new point under the
                            ' current station with name, prism height and code.
                            Case "SS", "FS", "BS", "SC" '"punto usato anche nel seguente
                                'ricorda un punto con il nome normale del punto di stazione è associato ai pt rilevati
                                NPtoRil = NPtoRil + 1
                                ' The seven per-point arrays are grown together so that one index
                                ' addresses the same point in each.
                                ReDim Preserve Libretto.LibStaz(nStaz).NomePtoRil(NPtoRil)

                                ReDim Preserve Libretto.LibStaz(nStaz).AzimPtoRil(NPtoRil)
                                ReDim Preserve Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil)
                                ReDim Preserve Libretto.LibStaz(nStaz).HPrPtoRil(NPtoRil)
                                ReDim Preserve Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil)
                                ReDim Preserve Libretto.LibStaz(nStaz).DescrPtoRil(NPtoRil)
                                ReDim Preserve Libretto.LibStaz(nStaz).CodePtoRil(NPtoRil)


                                RowAppo = Mid(Appo, 9)
                                estrai(",", RowAppo, 3) 'nome, h prisma (nelle formule hr) e poi la cod.

                                If StrEstr(0) = "" Then
                                    ' Missing names and codes get placeholder values so that later
                                    ' steps never meet an empty name or code.
                                    StrEstr(0) = "non_valido"
                                End If
                                Libretto.LibStaz(nStaz).NomePtoRil(NPtoRil) = StrEstr(0)
                                Libretto.LibStaz(nStaz).HPrPtoRil(NPtoRil) = CSng(Val(StrEstr(1)))
                                If StrEstr(2) = "" Then
                                    StrEstr(2) = "nn"
                                End If
                                Libretto.LibStaz(nStaz).DescrPtoRil(NPtoRil) = StrEstr(2)
                                Libretto.LibStaz(nStaz).CodePtoRil(NPtoRil) = StrEstr(2).ToUpper


                            Case "SD" 'angoli e distanza azimutale oppure nei formati successivi in coord X Y
                                ' Value records arriving before any point of the current station
                                ' are ignored.
                                If NPtoRil > 0 Then
                                    RowAppo = Mid(Appo, 9)
                                    estrai(",", RowAppo, 3) 'aizm, zen, dist
                                    ' SD values are stored as they are read, with no conversion.
                                    Libretto.LibStaz(nStaz).AzimPtoRil(NPtoRil) = CSng(Val(StrEstr(0)))
                                    Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) = CSng(Val(StrEstr(1)))
                                    Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil) = CSng(Val(StrEstr(2)))
                                End If

                            Case "HVD" 'angoli e distanza inclinata
                                If NPtoRil > 0 Then
                                    RowAppo = Mid(Appo, 9)
                                    estrai(",", RowAppo, 3) 'aizm, zen, dist
                                    Libretto.LibStaz(nStaz).AzimPtoRil(NPtoRil) = CSng(Val(StrEstr(0)))
                                    ' Both angles of HVD are divided by 3240 after reading, so a
                                    ' raw 324000 becomes 100.
                                    Libretto.LibStaz(nStaz).AzimPtoRil(NPtoRil) = Libretto.LibStaz(nStaz).AzimPtoRil(NPtoRil) / 3240
                                    Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) = CSng(Val(StrEstr(1)))
                                    Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) = Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) / 3240

                                    Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil) = CSng(Val(StrEstr(2)))
                                End If

                            Case "HD" 'angolo e distanza orizzonale

                                If NPtoRil > 0 Then
                                    RowAppo = Mid(Appo, 9)
                                    estrai(",", RowAppo, 3) 'aizm, zen, dist
                                    Libretto.LibStaz(nStaz).AzimPtoRil(NPtoRil) = CSng(Val(StrEstr(0)))
                                    ' HD fields are reordered: field 1 is the horizontal distance
                                    ' and field 2, parked in ZenPtoRil, is the height difference
                                    ' used just below.
                                    Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) = CSng(Val(StrEstr(2)))
                                    Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil) = CSng(Val(StrEstr(1)))

                                    'controllo che la distanza sia inclinata.. nell'import
                                    'dovrebbe essere inclinata perchè orizzontale e quota vengono esportate
                                    If Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil) > 0 Then
                                        ' Slope distance from horizontal distance and height
                                        ' difference, e.g. 6 and 8 give 10.
                                        Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil) = CSng(Math.Sqrt((Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil)) ^ 2 + (Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil)) ^ 2))
                                        'sarebbe trigonometria piana perchè le coord ridotte sono nel piano...
                                    End If

                                    'adesso va trasformata la d in zen
                                    If Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil) > 0 Then
                                        ' Zenith in gon from the height difference over the slope
                                        ' distance: acos(8 / 10) = 0.6435 rad, about 40.97 gon;
                                        ' with zero distance it is set to 0 instead.
                                        Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) = CSng(Math.Acos(Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) / Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil)))
                                        Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) = CSng(Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) * 200 / Math.PI)
                                    Else
                                        Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) = 0
                                    End If
                                End If

                            Case "HV" 'solo rotazione
                                If NPtoRil > 0 Then
                                    RowAppo = Mid(Appo, 9)
                                    estrai(",", RowAppo, 2) 'aizm, zen
                                    Libretto.LibStaz(nStaz).AzimPtoRil(NPtoRil) = CSng(Val(StrEstr(0)))
                                    Libretto.LibStaz(nStaz).ZenPtoRil(NPtoRil) = CSng(Val(StrEstr(1)))
                                    ' An HV record carries angles only, so any distance stored
                                    ' earlier for this point is cleared.
                                    Libretto.LibStaz(nStaz).DistPtoRil(NPtoRil) = 0

                                End If


                        End Select

                    End If

                Loop

            End With

        Catch errore As Exception
            ' On any exception the reader is closed and False returned; Libretto keeps the entries
            ' filled before the error, but title, notes and date are not set.
            MessageBox.Show(Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & errore.Message, Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            StreamOwner.Close()
            StreamOwner.Dispose()
            Importa_Topcon_GTS700 = False
            Exit Function
        End Try


        Libretto.Titolo = NomeJob
        Libretto.Annotazioni = "Importazione file in formato Topcon/South/Galileo"
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")

        StreamOwner.Close()
        StreamOwner.Dispose()


        ' NPtiRil is never raised in this importer, so success depends only on at least one
        ' station record having been read.
        If nStaz = 0 And nStazD = 0 And nStazS = 0 And nGPS = 0 And nPtiRil = 0 Then
            MessageBox.Show(Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Importa_Topcon_GTS700 = False
        Else
            Importa_Topcon_GTS700 = True
        End If
    End Function

End Class
