' Turns survey points that carry only latitude, longitude and ellipsoidal height into GPS
' baselines from a reference station, and keeps a single "[VRS]" tag on point descriptions.
' SistemaPuntiLatLongSuBase is the entry point. With no stations, it asks through FrmSelBase which
' lat/long point should be the base, builds that station with AggiungiBaseDaLatLong and then
' converts the other points. With stations present, it appends the lat/long points to the first
' usable station. Each move converts geographic coordinates to geocentric ones with CalcGPS and
' stores the difference from the base as the baseline. All methods share Libretto.LibGPS and
' Libretto.LibLatLong, index their entries from 1, and empty or shrink LibLatLong once points have
' been moved.
Imports Microsoft.VisualBasic.FileIO
Imports Language
Imports ImportDll.LibCube.Prj3MisureDB
Imports System.Drawing
Imports EvreRia
Imports EvreRiaNET48
Imports Thm.ConfigGlobal

Partial Public Class FrmCube
    Inherits System.Windows.Forms.Form

#Region " Eliminazione Reference ai punti "


    ''' <summary>
    ''' Moves the lat/long points under a base station. Three paths run in order: a dialog path when
    ''' no station exists, a fill path when usable stations hold no rover points yet, and an append
    ''' path when they already do. Moved points leave LibLatLong: it is either emptied or compacted
    ''' to the entries left behind.
    ''' </summary>
    Private Sub SistemaPuntiLatLongSuBase()
        ' Every loop here starts at 1, so an upper bound of 0 means the list has no entries; with
        ' neither stations nor lat/long points there is nothing to do.
        Select Case Libretto.LibGPS.GetUpperBound(0) = 0 And Libretto.LibLatLong.GetUpperBound(0) = 0
            Case True
                Exit Sub
            Case Else

                ' Kbase is the index of the chosen base station and Kct is the last used rover
                ' slot; both are Short, so more than 32767 points would overflow.
                Dim CalcG As New CalcGPS
                Dim i, j As Short
                Dim Kbase As Short = 0
                Dim Kct As Short = 0
                Dim Ptt As Co3D

                ' Only lat/long points and no station: the user must decide whether they stay as
                ' plain coordinates or one of them becomes the reference.
                Select Case Libretto.LibGPS.GetUpperBound(0) = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0
                    Case True 'esiste solo latlong e non ci sono stazioni
                        Dim FrmSelBase1 As New FrmSelBase
                        Dim np, t As Short
                        np = 0
                        FrmSelBase1.ListPuntiLL1.Items.Clear()
                        ' Only points with a non-blank name are offered as candidate bases.
                        For t = 1 To Libretto.LibLatLong.GetUpperBound(0)
                            If Libretto.LibLatLong(t).NomePtoRil.Trim <> "" Then
                                FrmSelBase1.ListPuntiLL1.Items.Add(Libretto.LibLatLong(t).NomePtoRil)
                                np = np + 1
                            End If
                        Next
                        ' Preselects the first listed name, so the dialog always opens with a
                        ' candidate highlighted.
                        FrmSelBase1.ListPuntiLL1.SelectedIndex = 0
                        FrmSelBase1.ShowDialog()

                        ' Choosing to keep lat/long points leaves both lists untouched.
                        Select Case FrmSelBase1.OpPuntiLatLon.Checked
                            Case True
                                FrmSelBase1.Close()
                                FrmSelBase1.Dispose()
                                Exit Sub
                            Case Else
                                ' If neither option is checked, control falls through to the
                                ' station scan below; LibGPS has no entries, Kbase stays 0 and
                                ' both later blocks are skipped, so nothing changes.
                                If FrmSelBase1.OpSelBase.Checked = True Then
                                    Dim NomeBase As String
                                    NomeBase = FrmSelBase1.ListPuntiLL1.Text
                                    ' When the name is not found, AggiungiBaseDaLatLong returns
                                    ' False, nothing is converted and the method still closes the
                                    ' dialog and exits.
                                    If AggiungiBaseDaLatLong(NomeBase) = True Then

                                        'AggiugoPunti
                                        Kbase = 1
                                        Kct = 0
                                        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
                                            ' The point chosen as base had its name blanked by
                                            ' AggiungiBaseDaLatLong, so this test skips it and it
                                            ' is not added as its own rover.
                                            If Libretto.LibLatLong(i).NomePtoRil <> "" Then
                                                ' The rover's full ellipsoidal height is used here.
                                                ' Its antenna height is kept separately in HAntenna,
                                                ' whereas the base was reduced by its antenna
                                                ' height.
                                                CalcG.GeograficheToGeocentriche(Libretto.LibLatLong(i).LatPtoRil, Libretto.LibLatLong(i).LongPtoRil, Libretto.LibLatLong(i).HEllPtoRil, 3, Ptt.x, Ptt.y, Ptt.z)
                                                Kct = Kct + 1
                                                ' All fourteen per-point arrays of the station are
                                                ' parallel and must always share the same upper
                                                ' bound, so they are grown together before the new
                                                ' slot is filled.
                                                ReDim Preserve Libretto.LibGPS(Kbase).NomePtoRil(Kct), Libretto.LibGPS(Kbase).BaselinePtoRil(Kct), Libretto.LibGPS(Kbase).HAntenna(Kct), Libretto.LibGPS(Kbase).CodePtoRil(Kct), Libretto.LibGPS(Kbase).DescrPtoRil(Kct), Libretto.LibGPS(Kbase).Matrice(Kct), Libretto.LibGPS(Kbase).Pdop(Kct), Libretto.LibGPS(Kbase).Gdop(Kct), Libretto.LibGPS(Kbase).Hprec(Kct), Libretto.LibGPS(Kbase).Vprec(Kct), Libretto.LibGPS(Kbase).NSat(Kct), Libretto.LibGPS(Kbase).Qual(Kct), Libretto.LibGPS(Kbase).DataRil(Kct), Libretto.LibGPS(Kbase).OraRil(Kct)
                                                Libretto.LibGPS(Kbase).NomePtoRil(Kct) = Libretto.LibLatLong(i).NomePtoRil
                                                ' The baseline is rover minus base in geocentric
                                                ' coordinates. Example: base (4500000, 900000,
                                                ' 4400000) and rover (4500120, 900050, 4399980) give
                                                ' (120, 50, -20).
                                                Libretto.LibGPS(Kbase).BaselinePtoRil(Kct).x = Ptt.x - Libretto.LibGPS(Kbase).Geocentriche.x
                                                Libretto.LibGPS(Kbase).BaselinePtoRil(Kct).y = Ptt.y - Libretto.LibGPS(Kbase).Geocentriche.y
                                                Libretto.LibGPS(Kbase).BaselinePtoRil(Kct).z = Ptt.z - Libretto.LibGPS(Kbase).Geocentriche.z
                                                Libretto.LibGPS(Kbase).HAntenna(Kct) = Libretto.LibLatLong(i).HAnt
                                                Libretto.LibGPS(Kbase).CodePtoRil(Kct) = Libretto.LibLatLong(i).CodePtoRil
                                                Libretto.LibGPS(Kbase).DescrPtoRil(Kct) = Libretto.LibLatLong(i).DescrPtoRil
                                                Libretto.LibGPS(Kbase).Matrice(Kct) = Libretto.LibLatLong(i).Matrice
                                                Libretto.LibGPS(Kbase).Pdop(Kct) = Libretto.LibLatLong(i).PDop
                                                Libretto.LibGPS(Kbase).Gdop(Kct) = Libretto.LibLatLong(i).GDop
                                                Libretto.LibGPS(Kbase).Hprec(Kct) = Libretto.LibLatLong(i).HPrec
                                                Libretto.LibGPS(Kbase).Vprec(Kct) = Libretto.LibLatLong(i).VPrec
                                                Libretto.LibGPS(Kbase).NSat(Kct) = Libretto.LibLatLong(i).NSat
                                                Libretto.LibGPS(Kbase).Qual(Kct) = Libretto.LibLatLong(i).Qual
                                                Libretto.LibGPS(Kbase).DataRil(Kct) = Libretto.LibLatLong(i).DataRil
                                                Libretto.LibGPS(Kbase).OraRil(Kct) = Libretto.LibLatLong(i).OraRil


                                            End If
                                        Next

                                        ' Every named point is now a rover or the base, so the
                                        ' lat/long list is emptied.
                                        ReDim Libretto.LibLatLong(0)

                                    End If

                                    FrmSelBase1.Close()
                                    FrmSelBase1.Dispose()
                                    Exit Sub
                                End If
                        End Select

                    Case Else

                End Select

                ' Picks as base the first station that has a name and three non-zero geocentric
                ' coordinates. Kct sums the named rover points over every such station, not just
                ' the base.
                For j = 1 To Libretto.LibGPS.GetUpperBound(0)
                    If Libretto.LibGPS(j).NomeStaz.ToUpper <> "" And Not Libretto.LibGPS(j).Geocentriche.x = 0 And Not Libretto.LibGPS(j).Geocentriche.y = 0 And Not Libretto.LibGPS(j).Geocentriche.z = 0 Then
                        If Kbase = 0 Then
                            Kbase = j
                        End If
                        For i = 1 To Libretto.LibGPS(j).NomePtoRil.GetUpperBound(0)
                            If Libretto.LibGPS(j).NomePtoRil(i) <> "" Then
                                Kct = Kct + 1
                            End If
                        Next
                    End If
                Next

                ' Usable stations exist but hold no named rover points, so all named lat/long
                ' points are appended to the base from slot 1.
                Select Case Kct = 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And Kbase > 0
                    Case True
                        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
                            If Libretto.LibLatLong(i).NomePtoRil <> "" Then
                                CalcG.GeograficheToGeocentriche(Libretto.LibLatLong(i).LatPtoRil, Libretto.LibLatLong(i).LongPtoRil, Libretto.LibLatLong(i).HEllPtoRil, 3, Ptt.x, Ptt.y, Ptt.z)
                                Kct = Kct + 1
                                ' With Kct starting at 0, this ReDim Preserve shrinks the base's
                                ' arrays to the new size, so any blank slots it held are dropped
                                ' or overwritten.
                                ReDim Preserve Libretto.LibGPS(Kbase).NomePtoRil(Kct), Libretto.LibGPS(Kbase).BaselinePtoRil(Kct), Libretto.LibGPS(Kbase).HAntenna(Kct), Libretto.LibGPS(Kbase).CodePtoRil(Kct), Libretto.LibGPS(Kbase).DescrPtoRil(Kct), Libretto.LibGPS(Kbase).Matrice(Kct), Libretto.LibGPS(Kbase).Pdop(Kct), Libretto.LibGPS(Kbase).Gdop(Kct), Libretto.LibGPS(Kbase).Hprec(Kct), Libretto.LibGPS(Kbase).Vprec(Kct), Libretto.LibGPS(Kbase).NSat(Kct), Libretto.LibGPS(Kbase).Qual(Kct), Libretto.LibGPS(Kbase).DataRil(Kct), Libretto.LibGPS(Kbase).OraRil(Kct)
                                Libretto.LibGPS(Kbase).NomePtoRil(Kct) = Libretto.LibLatLong(i).NomePtoRil
                                Libretto.LibGPS(Kbase).BaselinePtoRil(Kct).x = Ptt.x - Libretto.LibGPS(Kbase).Geocentriche.x
                                Libretto.LibGPS(Kbase).BaselinePtoRil(Kct).y = Ptt.y - Libretto.LibGPS(Kbase).Geocentriche.y
                                Libretto.LibGPS(Kbase).BaselinePtoRil(Kct).z = Ptt.z - Libretto.LibGPS(Kbase).Geocentriche.z
                                Libretto.LibGPS(Kbase).HAntenna(Kct) = Libretto.LibLatLong(i).HAnt
                                Libretto.LibGPS(Kbase).CodePtoRil(Kct) = Libretto.LibLatLong(i).CodePtoRil
                                Libretto.LibGPS(Kbase).DescrPtoRil(Kct) = Libretto.LibLatLong(i).DescrPtoRil
                                Libretto.LibGPS(Kbase).Matrice(Kct) = Libretto.LibLatLong(i).Matrice
                                Libretto.LibGPS(Kbase).Pdop(Kct) = Libretto.LibLatLong(i).PDop
                                Libretto.LibGPS(Kbase).Gdop(Kct) = Libretto.LibLatLong(i).GDop
                                Libretto.LibGPS(Kbase).Hprec(Kct) = Libretto.LibLatLong(i).HPrec
                                Libretto.LibGPS(Kbase).Vprec(Kct) = Libretto.LibLatLong(i).VPrec
                                Libretto.LibGPS(Kbase).NSat(Kct) = Libretto.LibLatLong(i).NSat
                                Libretto.LibGPS(Kbase).Qual(Kct) = Libretto.LibLatLong(i).Qual
                                Libretto.LibGPS(Kbase).DataRil(Kct) = Libretto.LibLatLong(i).DataRil
                                Libretto.LibGPS(Kbase).OraRil(Kct) = Libretto.LibLatLong(i).OraRil


                            End If
                        Next

                        ' Emptying the list also makes the append block below see no lat/long
                        ' entries, so the same points are not added a second time.
                        ReDim Libretto.LibLatLong(0)
                    Case Else
                End Select

                ' Rover points already exist, so lat/long points are added after them and only
                ' when PuntoBaselinePresente reports the name as absent.
                Select Case Kct > 0 And Libretto.LibLatLong.GetUpperBound(0) > 0 And Kbase > 0
                    Case True ' il progresso deve incrementarsi
                        ' Kct held a total over all usable stations; appending must start after
                        ' the base station's own last slot, so it is reset to that station's upper
                        ' bound.
                        Kct = Libretto.LibGPS(Kbase).NomePtoRil.GetUpperBound(0)
                        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
                            If PuntoBaselinePresente(Libretto.LibLatLong(i).NomePtoRil) = False Then
                                CalcG.GeograficheToGeocentriche(Libretto.LibLatLong(i).LatPtoRil, Libretto.LibLatLong(i).LongPtoRil, Libretto.LibLatLong(i).HEllPtoRil, 3, Ptt.x, Ptt.y, Ptt.z)
                                Kct = Kct + 1
                                ReDim Preserve Libretto.LibGPS(Kbase).NomePtoRil(Kct), Libretto.LibGPS(Kbase).BaselinePtoRil(Kct), Libretto.LibGPS(Kbase).HAntenna(Kct), Libretto.LibGPS(Kbase).CodePtoRil(Kct), Libretto.LibGPS(Kbase).DescrPtoRil(Kct), Libretto.LibGPS(Kbase).Matrice(Kct), Libretto.LibGPS(Kbase).Pdop(Kct), Libretto.LibGPS(Kbase).Gdop(Kct), Libretto.LibGPS(Kbase).Hprec(Kct), Libretto.LibGPS(Kbase).Vprec(Kct), Libretto.LibGPS(Kbase).NSat(Kct), Libretto.LibGPS(Kbase).Qual(Kct), Libretto.LibGPS(Kbase).DataRil(Kct), Libretto.LibGPS(Kbase).OraRil(Kct)
                                Libretto.LibGPS(Kbase).NomePtoRil(Kct) = Libretto.LibLatLong(i).NomePtoRil
                                Libretto.LibGPS(Kbase).BaselinePtoRil(Kct).x = Ptt.x - Libretto.LibGPS(Kbase).Geocentriche.x
                                Libretto.LibGPS(Kbase).BaselinePtoRil(Kct).y = Ptt.y - Libretto.LibGPS(Kbase).Geocentriche.y
                                Libretto.LibGPS(Kbase).BaselinePtoRil(Kct).z = Ptt.z - Libretto.LibGPS(Kbase).Geocentriche.z
                                Libretto.LibGPS(Kbase).HAntenna(Kct) = Libretto.LibLatLong(i).HAnt
                                Libretto.LibGPS(Kbase).CodePtoRil(Kct) = Libretto.LibLatLong(i).CodePtoRil
                                Libretto.LibGPS(Kbase).DescrPtoRil(Kct) = Libretto.LibLatLong(i).DescrPtoRil
                                Libretto.LibGPS(Kbase).Matrice(Kct) = Libretto.LibLatLong(i).Matrice
                                Libretto.LibGPS(Kbase).Pdop(Kct) = Libretto.LibLatLong(i).PDop
                                Libretto.LibGPS(Kbase).Gdop(Kct) = Libretto.LibLatLong(i).GDop
                                Libretto.LibGPS(Kbase).Hprec(Kct) = Libretto.LibLatLong(i).HPrec
                                Libretto.LibGPS(Kbase).Vprec(Kct) = Libretto.LibLatLong(i).VPrec
                                Libretto.LibGPS(Kbase).NSat(Kct) = Libretto.LibLatLong(i).NSat
                                Libretto.LibGPS(Kbase).Qual(Kct) = Libretto.LibLatLong(i).Qual
                                Libretto.LibGPS(Kbase).DataRil(Kct) = Libretto.LibLatLong(i).DataRil
                                Libretto.LibGPS(Kbase).OraRil(Kct) = Libretto.LibLatLong(i).OraRil
                                ' A blank name marks the entry as moved, so the compaction below
                                ' removes it.
                                Libretto.LibLatLong(i).NomePtoRil = ""
                            End If

                        Next

                        ' Shifts the entries that were not moved down to the front, keeping their
                        ' order. Example: names A, C and D, where only C was moved, end up as A
                        ' and D with upper bound 2.
                        j = 0
                        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
                            If Libretto.LibLatLong(i).NomePtoRil <> "" Then
                                j = j + 1
                                Libretto.LibLatLong(j) = Libretto.LibLatLong(i)
                            End If
                        Next

                        ReDim Preserve Libretto.LibLatLong(j)
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Turns the lat/long point named NomeB into the only GPS station and returns whether the name
    ''' was found. Every entry with that exact name has its name blanked, so later loops never add
    ''' it as a rover. The first match supplies the station data.
    ''' </summary>
    Private Function AggiungiBaseDaLatLong(NomeB As String) As Boolean
        Dim i As Integer, indexPB As Integer
        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(i).NomePtoRil = NomeB Then
                If indexPB = 0 Then indexPB = i
                Libretto.LibLatLong(i).NomePtoRil = ""
            End If
        Next
        Select Case indexPB
            Case 0
                Return False
            Case Else
                ' Replaces the whole station list with a single fresh station at index 1; any
                ' earlier stations are discarded.
                ReDim Libretto.LibGPS(1)
                Libretto.LibGPS(1).NomeStaz = NomeB
                Libretto.LibGPS(1).Base_RTK = False
                Libretto.LibGPS(1).HBase = 0.0
                Libretto.LibGPS(1).DescrStaz = "Reference"
                Dim CalcG As New CalcGPS
                Dim PtUpper As Co3D
                ' The base position uses the ellipsoidal height minus the antenna height, so the
                ' station sits on the point below the antenna.
                CalcG.GeograficheToGeocentriche(Libretto.LibLatLong(indexPB).LatPtoRil, Libretto.LibLatLong(indexPB).LongPtoRil, Libretto.LibLatLong(indexPB).HEllPtoRil - Libretto.LibLatLong(indexPB).HAnt, 3, PtUpper.x, PtUpper.y, PtUpper.z)
                Libretto.LibGPS(1).Geocentriche = PtUpper
                ' A survey date that parses as a date becomes both the start and the end of the
                ' session; otherwise today's date formatted as dd/MM/yyyy is used. The time below
                ' follows the same rule with HH:mm.
                If IsDate(Libretto.LibLatLong(indexPB).DataRil) Then
                    Libretto.LibGPS(1).DataInizio = Libretto.LibLatLong(indexPB).DataRil
                    Libretto.LibGPS(1).DataFine = Libretto.LibLatLong(indexPB).DataRil
                Else
                    Libretto.LibGPS(1).DataInizio = Format(Now, "dd/MM/yyyy")
                    Libretto.LibGPS(1).DataFine = Format(Now, "dd/MM/yyyy")
                End If
                If IsDate(Libretto.LibLatLong(indexPB).OraRil) Then
                    Libretto.LibGPS(1).OraInizio = Libretto.LibLatLong(indexPB).OraRil
                    Libretto.LibGPS(1).OraFine = Libretto.LibLatLong(indexPB).OraRil
                Else
                    Libretto.LibGPS(1).OraInizio = Format(Now, "HH:mm")
                    Libretto.LibGPS(1).OraFine = Format(Now, "HH:mm")
                End If
                Return True
        End Select

    End Function

    ''' <summary>
    ''' Puts the "[VRS]" tag on the description of exactly one point, and only when no point already
    ''' carries it. The target is the first named rover of the first named station, or else the
    ''' first named lat/long point.
    ''' </summary>
    Private Sub AggiungiVRS()
        If VerificaPresenzaVRS() = True Then Exit Sub
        Dim i As Short, j As Short
        For j = 1 To Libretto.LibGPS.GetUpperBound(0)
            ' Calling ToUpper does not change whether the name is empty, so this only tests for a
            ' named station.
            If Libretto.LibGPS(j).NomeStaz.ToUpper <> "" Then
                For i = 1 To Libretto.LibGPS(j).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(j).NomePtoRil(i) <> "" Then
                        Libretto.LibGPS(j).DescrPtoRil(i) = Libretto.LibGPS(j).DescrPtoRil(i) & "[VRS]"
                        ' Leaves after the first tag, so a later call finds it through
                        ' VerificaPresenzaVRS and adds nothing.
                        Exit Sub
                    End If
                Next
            End If
        Next
        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(i).NomePtoRil <> "" Then
                Libretto.LibLatLong(i).DescrPtoRil = Libretto.LibLatLong(i).DescrPtoRil & "[VRS]"
                Exit Sub
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns True as soon as a named point's description holds "[VRS]" in any letter case.
    ''' Stations are checked first, then the lat/long list; points with blank names are ignored.
    ''' </summary>
    Private Function VerificaPresenzaVRS() As Boolean
        Dim i As Short, j As Short

        For j = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(j).NomeStaz.ToUpper <> "" Then
                For i = 1 To Libretto.LibGPS(j).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(j).NomePtoRil(i) <> "" Then
                        ' Upper-casing the description lets "[vrs]" match as well as the
                        ' upper-case form that AggiungiVRS writes.
                        If Libretto.LibGPS(j).DescrPtoRil(i).ToUpper.IndexOf("[VRS]") >= 0 Then
                            Return True
                        End If
                    End If
                Next
            End If
        Next

        For j = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(j).NomePtoRil <> "" Then
                If Libretto.LibLatLong(j).DescrPtoRil.ToUpper.IndexOf("[VRS]") >= 0 Then
                    Return True
                End If
            End If
        Next

        ' No named point in either list is tagged.
        Return False

    End Function

#End Region


End Class
