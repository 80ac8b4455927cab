' Reads a comma-separated instrument job export line by line and fills the form's shared Libretto
' field book and its EntCAD drawing list. Field 0 of each line picks the record kind: GPS base,
' rover, quality and covariance rows, total-station observations, intersection and offset
' alignments, reference points, coordinate-system settings and drawing entities. Counters and
' "last record" variables carried from line to line tie later rows to earlier ones. A GPS base row
' must come before the rover rows stored under it, and a QTY or COV row always refers to the
' record made by the most recent GPS row. Once the whole file is read, the coordinate-system rows
' set the transformation fields, an import with nothing in it is rejected, and a fixed chain of
' post-processing calls and an optional drawing save complete the job.
Imports System.IO
Imports System.Math
Imports Language

Partial Public Class FrmXPad
    Inherits System.Windows.Forms.Form

#Region " Importazione file XPAD"
    ''' <summary>
    ''' Returns True when at least one station, GPS base, alignment, lat/long or XYZ record survives
    ''' the import, and False when reading throws or nothing usable was found. The data itself is
    ''' not returned: it is written into Libretto and EntCAD. Which parts are imported depends on
    ''' the check boxes OpImpLL, OpPuntiXPad, OpSistRif, OpElimDoppie and OpEntCAD, read while the
    ''' file is being processed and again at the end.
    ''' </summary>
    Private Function Importa_FileXPAD_Raw(ByVal FileStrum As String) As Boolean

        Dim Rit As Boolean
        Dim NomeStazioneGPS As String
        Dim DesInter As String
        Dim TitoloInter As String
        Dim strRiga As String

        ' Station name from the last STB row's ST tag. It is compared with the current station in
        ' TPS rows and cleared again by STE.
        Dim lastsist As String = ""
        ' Orientation value in gon. An STB AZ tag sets it, TPS rows recompute it as a correction,
        ' and STE resets it to 0.
        Dim lastrifer As Single

        ' index is shared by every field-scanning loop. temp is the slot of the last rover point
        ' under the current GPS base. QTY and COV rows read temp to know which point to update.
        Dim index As Short
        Dim datagps As Date

        Dim temp As Short

        Dim indiceGPS As Short
        Dim IndiceStaz As Short
        Dim IndiceRif As Short
        Dim IdAllin As Short

        ' Set by any coordinate tag found while scanning a row. A lat/long or XYZ record is kept
        ' only if it was set.
        Dim CoordTrovate As Boolean

        Dim indiceInquadr As Short
        ' Converts latitude, longitude and height to geocentric X, Y, Z. The mode argument is
        ' always 3 in this method. The same instance is also passed to AngCorrInterXpad for
        ' intersections.
        Dim CalcoloGPS As New CalcGPS
        ' Name of the GPS reference point. It comes from an L1P GP tag, or from the first LMP
        ' point if no GP tag has been seen yet. After the loop, the point with this name is tagged
        ' "[VRS]", or created if it does not exist.
        Dim idRiferimentoPresenteGPS As String = ""

        ' Approximate reference position taken from L1P or the first LMP row. When TipoSistema is
        ' 1 it is copied into Param1..Param3.
        Dim LatPtoRil As Double = 0
        Dim LongPtoRil As Double = 0
        Dim HEllPtoRil As Single = 0

        ' Codes collected from LOC and LCS rows and mapped to Libretto settings only after the
        ' whole file has been read. The last row of those kinds that sets them wins.
        Dim TipoAlti As Short = 0
        Dim TipoSistema As Short = 0

        ' Set from the STB TP tag: 1 for free station or no orientation, 2 for one-point
        ' backsight, 3 for one-point backsight with azimuth. STE resets it to 0. The TPS
        ' three-reading branch corrects azimuths only when it is 1, or, without a matching
        ' station, on its own angle test.
        Dim OrientaManuale As Short

        ' indiceBaseline counts LibAllin entries: two per GPD row and one per GPO row.
        ' indiceLivell counts LibLivell entries added from non-zero height differences in those
        ' same rows.
        Dim indiceBaseline As Short = 0
        Dim indiceLivell As Short = 0

        Dim IdStaz As Short
        Dim IdCoor As Short

        ' Records where the last GPS row went: 0 nowhere, 1 a rover slot of LibGPS, 2 a LibLatLong
        ' record. QTY and COV rows use it to choose their target.
        Dim Param_GPS As Short

        Dim LatD, LongD, AltD As Double
        Dim CartX, CartY, CartZ As Double 'Geocentriche
        Dim NomeScambio As String
        Dim ValScambio As Single
        Dim giacodice As String
        Dim NumPunti As Short

        ' Every counter starts at 0 and is incremented before its ReDim Preserve. Slot 0 of each
        ' array is never filled, so the first record of each kind is at index 1.
        indiceInquadr = 0
        IndiceStaz = 0
        IdCoor = 0
        IndiceRif = 0
        indiceGPS = 0

        Param_GPS = 0

        'Carica Obbiettivi CAD
        Dim NumIndiceEnt As Short = 0
        ' EntCAD is cut back to the single unused slot 0, so drawing entities from an earlier
        ' import do not mix with this one.
        ReDim EntCAD(NumIndiceEnt)


        ' Each Libretto list is cleared to upper bound 0 before reading, so an earlier import
        ' leaves nothing behind.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        ' Default job date-time. A JOB row later replaces it with the date and time written in the
        ' file.
        Libretto.DataOra = Format(Now(), "dd/MM/yyyy HH:mm")
        ' Fallback title, kept when the file has no JOB row.
        TitoloInter = "Geomax XPAD / Leica GeoForce"

        ' The reader's encoding comes from GetFileEncoding. The reader is created before the Try,
        ' so an error while opening the file reaches the caller instead of the message box below.
        Dim Rdr As New StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try
            Do While Rdr.EndOfStream = False

                strRiga = Rdr.ReadLine
                ' estrai gets the separator, the raw line and 20. Its return value is used as the
                ' field count, and the fields are then read by position from StrEstr. Every
                ' scanning loop stops at index 19.
                Dim NumCampi As Short = estrai(",", strRiga, 20)

                ' Lines with a single field or none carry no tagged data and are skipped.
                If NumCampi > 1 Then
                    ' Field 0 is the record tag. Tags not listed below fall through and are
                    ' ignored.
                    Select Case StrEstr(0)

                        Case "PNT"
                            ' Field 9 is the point type. Only the GPS base is handled in this
                            ' Select. The If blocks that follow are separate tests, so one PNT row
                            ' of a type such as TPGPS_POINT can add both a lat/long record and an
                            ' XYZ record.
                            Select Case StrEstr(9)
                                Case "TPGPS_BASE"
                                    ' A new base becomes the current one, and later GPS rows
                                    ' attach to it. temp is reset so its first rover goes to slot
                                    ' 1. NomePtoRil is sized 0 so the base exists with no rovers
                                    ' yet.
                                    indiceGPS += 1
                                    temp = 0
                                    ReDim Preserve Libretto.LibGPS(indiceGPS)
                                    ReDim Preserve Libretto.LibGPS(indiceGPS).NomePtoRil(temp)
                                    ' Fields in this format start with a two-letter tag.
                                    ' Substring(2) keeps what follows it, so a field shorter than
                                    ' two characters makes this throw, and the Catch then ends the
                                    ' import.
                                    Libretto.LibGPS(indiceGPS).NomeStaz = StrEstr(1).Substring(2)
                                    Libretto.LibGPS(indiceGPS).HBase = 0
                                    ' A bare "NT" tag means no note and is stored as "Nessuna".
                                    ' Otherwise every "NT" in the field is removed.
                                    If StrEstr(10) = "NT" Then StrEstr(10) = "Nessuna" Else StrEstr(10) = StrEstr(10).Replace("NT", "")
                                    Libretto.LibGPS(indiceGPS).DescrStaz = StrEstr(10)
                                    LatD = Val(StrEstr(6).Replace("LT", ""))
                                    LongD = Val(StrEstr(7).Replace("LN", ""))
                                    AltD = Val(StrEstr(8).Replace("HT", ""))
                                    ' The base's geographic coordinates are converted once to
                                    ' geocentric X, Y, Z. Every rover baseline under this base is
                                    ' then computed as rover minus these values.
                                    CalcoloGPS.GeograficheToGeocentriche(LatD, LongD, AltD, 3, CartX, CartY, CartZ)
                                    Libretto.LibGPS(indiceGPS).Geocentriche.x = CartX
                                    Libretto.LibGPS(indiceGPS).Geocentriche.y = CartY
                                    Libretto.LibGPS(indiceGPS).Geocentriche.z = CartZ
                                    ' The date comes from the last JOB row read before this line;
                                    ' without one, datagps still holds Date's default value. The
                                    ' start and end times are the current clock time, not times
                                    ' from the file.
                                    Libretto.LibGPS(indiceGPS).DataInizio = Format(datagps, "dd/MM/yyyy")
                                    Libretto.LibGPS(indiceGPS).DataFine = Format(datagps, "dd/MM/yyyy")
                                    Libretto.LibGPS(indiceGPS).OraInizio = Format(Now, "HH:mm")
                                    Libretto.LibGPS(indiceGPS).OraFine = Format(Now, "HH:mm")

                            End Select

                            ' Types imported as lat/long records. TPGPS_HIDDEN_ALIGNOFF and
                            ' TPGPS_STAKE go only here. TPGPS_POINT, TPGPS_HIDDEN_DISTDIST,
                            ' TPCOGO, TPTPS_POINT and TPIMPORT also feed the XYZ list below.
                            If StrEstr(9) = "TPGPS_POINT" Or StrEstr(9) = "TPGPS_HIDDEN_DISTDIST" Or StrEstr(9) = "TPGPS_HIDDEN_ALIGNOFF" Or
                                StrEstr(9) = "TPCOGO" Or StrEstr(9) = "TPTPS_POINT" Or StrEstr(9) = "TPGPS_STAKE" Or StrEstr(9) = "TPIMPORT" Then
                                ' The record is added first and dropped afterwards if invalid. Its
                                ' text fields are blanked so values left in a reused slot cannot
                                ' leak in.
                                If OpImpLL.Checked Then
                                    IndiceRif += 1
                                    ReDim Preserve Libretto.LibLatLong(IndiceRif)
                                    Libretto.LibLatLong(IndiceRif).DescrPtoRil = ""
                                    Libretto.LibLatLong(IndiceRif).CodePtoRil = ""
                                    Libretto.LibLatLong(IndiceRif).NomePtoRil = ""
                                    ' Default covariance of six comma-separated zeros, the same
                                    ' six-value layout a COV row builds. It stays in place unless
                                    ' a COV row follows.
                                    Libretto.LibLatLong(IndiceRif).Matrice = "0,0,0,0,0,0"
                                    CoordTrovate = False
                                    ' Tags are matched by their first two characters, uppercased,
                                    ' and may appear in any order. If a tag appears twice, the
                                    ' later field overwrites the earlier one.
                                    For index = 0 To 19
                                        If StrEstr(index).Length >= 2 Then
                                            Select Case StrEstr(index).Substring(0, 2).ToUpper
                                                Case Is = "NM"
                                                    ' Replace removes every occurrence of the tag
                                                    ' letters, not only the leading pair, so a name that
                                                    ' contains "NM" loses those letters too.
                                                    Libretto.LibLatLong(IndiceRif).NomePtoRil = StrEstr(index).Replace("NM", "")
                                                Case Is = "LT"
                                                    CoordTrovate = True
                                                    Libretto.LibLatLong(IndiceRif).LatPtoRil = Val(StrEstr(index).Replace("LT", ""))
                                                Case Is = "LN"
                                                    CoordTrovate = True
                                                    Libretto.LibLatLong(IndiceRif).LongPtoRil = Val(StrEstr(index).Replace("LN", ""))
                                                Case Is = "HT"
                                                    CoordTrovate = True
                                                    Libretto.LibLatLong(IndiceRif).HEllPtoRil = Val(StrEstr(index).Replace("HT", ""))
                                                Case Is = "NT"
                                                    If StrEstr(index) = "NT" Then
                                                        Libretto.LibLatLong(IndiceRif).DescrPtoRil = "Nessuna"
                                                    Else
                                                        Libretto.LibLatLong(IndiceRif).DescrPtoRil = StrEstr(index).Replace("NT", "")
                                                    End If
                                                Case Is = "CD"
                                                    ' An empty code takes the uppercased description.
                                                    ' Fields are read left to right, so a CD field
                                                    ' placed before the NT field copies a description
                                                    ' that is still empty.
                                                    If StrEstr(index) = "CD" Or StrEstr(index) = "" Then
                                                        Libretto.LibLatLong(IndiceRif).CodePtoRil = Libretto.LibLatLong(IndiceRif).DescrPtoRil.ToUpper
                                                    Else
                                                        Libretto.LibLatLong(IndiceRif).CodePtoRil = StrEstr(index).Replace("CD", "")
                                                    End If
                                                Case Is = "DT"
                                                    ' Date and time are stored only when IsDate accepts
                                                    ' the text after the tag. Otherwise the fields keep
                                                    ' whatever they held.
                                                    If IsDate(StrEstr(index).Replace("DT", "")) Then
                                                        Libretto.LibLatLong(IndiceRif).DataRil = Format(Convert.ToDateTime(StrEstr(index).Replace("DT", "")), "dd/MM/yyyy")
                                                    End If
                                                Case Is = "HM"
                                                    If IsDate(StrEstr(index).Replace("HM", "")) Then
                                                        Libretto.LibLatLong(IndiceRif).OraRil = Format(Convert.ToDateTime(StrEstr(index).Replace("HM", "")), "HH:mm:ss")
                                                    End If
                                            End Select
                                        End If
                                    Next index

                                    ' And binds tighter than Or, so the record is dropped when it
                                    ' has no name, has no coordinate tag, or has both latitude and
                                    ' longitude exactly 0. For example, lat 45.1 with long 0 is
                                    ' kept. Stepping the counter back lets the next record reuse
                                    ' this slot.
                                    If Libretto.LibLatLong(IndiceRif).NomePtoRil = "" Or CoordTrovate = False Or Libretto.LibLatLong(IndiceRif).LatPtoRil = 0 And Libretto.LibLatLong(IndiceRif).LongPtoRil = 0 Then
                                        IndiceRif -= 1
                                    End If
                                End If
                            End If

                            'Punti XPad
                            If StrEstr(9) = "TPUSER" Or StrEstr(9) = "TPTPS_POINT" Or StrEstr(9) = "TPREFERENCE" Or
                                StrEstr(9) = "TPTPS_STAKE" Or StrEstr(9) = "TPIMPORT" Or StrEstr(9) = "TPGPS_POINT" Or
                                StrEstr(9) = "TPGPS_HIDDEN_DISTDIST" Or StrEstr(9) = "TPCOGO" Or StrEstr(9) = "TPTPS_STATION" Then
                                ' XYZ records are kept only when OpPuntiXPad is checked. The list
                                ' is also cleared after the loop when that box is off.
                                If OpPuntiXPad.Checked Then
                                    IdCoor += 1
                                    ReDim Preserve Libretto.LibXYZ(IdCoor)
                                    Libretto.LibXYZ(IdCoor).DescrPtoRil = ""
                                    Libretto.LibXYZ(IdCoor).CodePtoRil = ""
                                    Libretto.LibXYZ(IdCoor).NomePtoRil = ""
                                    CoordTrovate = False
                                    For index = 0 To 19
                                        If StrEstr(index).Length >= 2 Then
                                            Select Case StrEstr(index).Substring(0, 2).ToUpper
                                                Case Is = "NM"
                                                    Libretto.LibXYZ(IdCoor).NomePtoRil = StrEstr(index).Replace("NM", "")
                                                Case Is = "ET"
                                                    CoordTrovate = True
                                                    ' ET fills x, NO fills y and EL fills z: east, north
                                                    ' and elevation.
                                                    Libretto.LibXYZ(IdCoor).PosPtoRil.x = Val(StrEstr(index).Replace("ET", ""))
                                                Case Is = "NO"
                                                    CoordTrovate = True
                                                    Libretto.LibXYZ(IdCoor).PosPtoRil.y = Val(StrEstr(index).Replace("NO", ""))
                                                Case Is = "EL"
                                                    CoordTrovate = True
                                                    Libretto.LibXYZ(IdCoor).PosPtoRil.z = Val(StrEstr(index).Replace("EL", ""))
                                                Case Is = "NT"
                                                    Libretto.LibXYZ(IdCoor).DescrPtoRil = StrEstr(index).Replace("NT", "")
                                                Case Is = "CD"
                                                    Libretto.LibXYZ(IdCoor).CodePtoRil = StrEstr(index).Replace("CD", "")
                                            End Select
                                        End If
                                    Next index

                                    ' Unlike the lat/long check, there is no zero test here: a
                                    ' named point tagged with zero coordinates is kept.
                                    If Libretto.LibXYZ(IdCoor).NomePtoRil = "" Or CoordTrovate = False Then
                                        IdCoor -= 1
                                    End If

                                End If
                            End If

                        Case "DPN"
                            ' A DPN row names a point by its NM field. That name, with the tag
                            ' removed, is passed to SegnaPuntoEliminato.
                            SegnaPuntoEliminato(StrEstr(1).Replace("NM", ""))


                        Case "JOB"
                            ' JOB fields by position: 4 is the job name (with any ".gfd" removed),
                            ' 6 the note, 2 the date and 3 the time.
                            TitoloInter = StrEstr(4).Replace("NM", "")
                            TitoloInter = TitoloInter.Replace(".gfd", "")
                            DesInter = StrEstr(6).Replace("NT", "")
                            StrEstr(2) = StrEstr(2).Replace("DT", "")
                            StrEstr(3) = StrEstr(3).Replace("HM", "")
                            ' Date and time are joined with a space and converted to Date. Later
                            ' PNT and GPS rows format this value as their survey date, so a JOB
                            ' row placed after them leaves those rows with the earlier value.
                            datagps = StrEstr(2) & " " & StrEstr(3)
                            Libretto.Titolo = TitoloInter
                            ' The notes hold the job description, then a line break, then the file
                            ' name without its folder. For example, "C:\jobs\site.txt" gives
                            ' "site.txt".
                            Libretto.Annotazioni = DesInter & vbCrLf & FileStrum.Substring(FileStrum.LastIndexOf("\") + 1)
                            Libretto.DataOra = datagps

                        ' Only fields 1 and 2 are checked. An HZ field sets TipoSistema: NONE
                        ' gives 0, SINGLE or MULTI give 1, COORDSYS gives 2. A VT field sets
                        ' TipoAlti to 4 only for GEOID, and to 0 for the other listed values.
                        Case "LOC" 'Configurazione Sistema Coordinate e GPS
                            For index = 1 To 2
                                If StrEstr(index).StartsWith("HZ") Then
                                    StrEstr(index) = StrEstr(index).Replace("HZ", "")
                                    Select Case StrEstr(index)
                                        Case Is = "NONE"
                                            TipoSistema = 0
                                        Case Is = "SINGLE"
                                            TipoSistema = 1
                                        Case Is = "MULTI"
                                            TipoSistema = 1
                                        Case Is = "COORDSYS"
                                            TipoSistema = 2
                                    End Select
                                End If
                                If StrEstr(index).StartsWith("VT") Then
                                    StrEstr(index) = StrEstr(index).Replace("VT", "")
                                    Select Case StrEstr(index)
                                        Case Is = "WGS84"
                                            TipoAlti = 0
                                        Case Is = "LOCAL"
                                            TipoAlti = 0
                                        Case Is = "REFELLIPSOID"
                                            TipoAlti = 0
                                        Case Is = "GEOID"
                                            TipoAlti = 4
                                    End Select
                                End If
                            Next index


                        ' Fields 1 to 11 are searched for an NM coordinate-system name. UTM or TM
                        ' zones 31 to 34 give 2, either Gauss-Boaga fuse gives 3, and any other
                        ' name gives 0. This replaces whatever an earlier LOC row set; for
                        ' example, "UTM 32" turns a SINGLE setting into 2.
                        Case "LCS" 'Configurazione Sistema Coordinate e GPS
                            For index = 1 To 11
                                If StrEstr(index).StartsWith("NM") Then
                                    StrEstr(index) = StrEstr(index).Replace("NM", "")
                                    Select Case StrEstr(index)
                                        Case Is = "UTM 31"
                                            TipoSistema = 2
                                        Case Is = "UTM 32"
                                            TipoSistema = 2
                                        Case Is = "UTM 33"
                                            TipoSistema = 2
                                        Case Is = "UTM 34"
                                            TipoSistema = 2
                                        Case Is = "TM 31"
                                            TipoSistema = 2
                                        Case Is = "TM 32"
                                            TipoSistema = 2
                                        Case Is = "TM 33"
                                            TipoSistema = 2
                                        Case Is = "TM 34"
                                            TipoSistema = 2
                                        Case Is = "East Fuse Gauss-Boaga"
                                            TipoSistema = 3
                                        Case Is = "West Fuse Gauss-Boaga"
                                            TipoSistema = 3
                                        Case Else
                                            TipoSistema = 0
                                    End Select
                                End If
                            Next index


                        'Riferimento per stazione GPS, posizione approssimata
                        Case "L1P"
                            ' An L1P row holds the approximate reference position (LT, LN, HT)
                            ' and, in GP, the reference point's name. All are used after the loop
                            ' when TipoSistema is 1.
                            For index = 1 To 8
                                If StrEstr(index).StartsWith("LT") Then
                                    StrEstr(index) = StrEstr(index).Replace("LT", "")
                                    LatPtoRil = Val(StrEstr(index))
                                ElseIf StrEstr(index).StartsWith("LN") Then
                                    StrEstr(index) = StrEstr(index).Replace("LN", "")
                                    LongPtoRil = Val(StrEstr(index))
                                ElseIf StrEstr(index).StartsWith("HT") Then
                                    StrEstr(index) = StrEstr(index).Replace("HT", "")
                                    HEllPtoRil = Val(StrEstr(index))
                                ElseIf StrEstr(index).StartsWith("GP") Then
                                    StrEstr(index) = StrEstr(index).Replace("GP", "")
                                    idRiferimentoPresenteGPS = StrEstr(index)
                                End If
                            Next index

                        ' An LMP row gives one reference point in two forms. Lat/long/height in
                        ' fields 5 to 7 become a LibLatLong record, and plane coordinates in
                        ' fields 10 (east), 9 (north) and 11 (elevation) become a
                        ' Libretto.Inquadramenti entry with the same name.
                        Case "LMP"
                            If OpSistRif.Checked Then
                                IndiceRif += 1
                                ReDim Preserve Libretto.LibLatLong(IndiceRif)
                                ' Field 4 minus its two-letter tag is the point name. It is shared
                                ' by the lat/long record and the Inquadramenti entry.
                                Libretto.LibLatLong(IndiceRif).NomePtoRil = StrEstr(4).Substring(2)
                                Libretto.LibLatLong(IndiceRif).LatPtoRil = Val(StrEstr(5).Replace("LT", ""))
                                Libretto.LibLatLong(IndiceRif).LongPtoRil = Val(StrEstr(6).Replace("LN", ""))
                                Libretto.LibLatLong(IndiceRif).HEllPtoRil = Val(StrEstr(7).Replace("HT", ""))
                                Libretto.LibLatLong(IndiceRif).DescrPtoRil = "Rif"
                                Libretto.LibLatLong(IndiceRif).CodePtoRil = "PR"
                                Libretto.LibLatLong(IndiceRif).Matrice = "0,0,0,0,0,0"
                                indiceInquadr += 1
                                ReDim Preserve Libretto.Inquadramenti(indiceInquadr)
                                Libretto.Inquadramenti(indiceInquadr).NomePto = Libretto.LibLatLong(IndiceRif).NomePtoRil

                                Libretto.Inquadramenti(indiceInquadr).PosPto.x = Val(StrEstr(10).Replace("ET", ""))
                                Libretto.Inquadramenti(indiceInquadr).PosPto.y = Val(StrEstr(9).Replace("NO", ""))
                                Libretto.Inquadramenti(indiceInquadr).PosPto.z = Val(StrEstr(11).Replace("EL", ""))

                                ' Only the first LMP point can seed the reference, and only if no
                                ' L1P GP tag came before it. Later LMP rows leave the reference
                                ' untouched.
                                If idRiferimentoPresenteGPS = "" Then
                                    idRiferimentoPresenteGPS = Libretto.LibLatLong(IndiceRif).NomePtoRil
                                    LatPtoRil = Libretto.LibLatLong(IndiceRif).LatPtoRil
                                    LongPtoRil = Libretto.LibLatLong(IndiceRif).LongPtoRil
                                    HEllPtoRil = Libretto.LibLatLong(IndiceRif).HEllPtoRil
                                End If
                            End If

                        ' With a base already read, the rover is stored under the most recent
                        ' base, LibGPS(indiceGPS). With no base yet, the Else branch keeps it as a
                        ' plain lat/long record instead.
                        Case "GPS"
                            '*S* Punti GPS ---------------------------------------------------
                            If indiceGPS > 0 Then
                                ' Field 3 minus its tag is the base station name, passed to
                                ' CercaStazioneGPS.
                                NomeStazioneGPS = StrEstr(3).Substring(2)
                                ' The rover is added only when CercaStazioneGPS returns True.
                                ' temp, passed along, is then advanced, and all the per-point
                                ' arrays of the base are grown to the same upper bound so they
                                ' stay parallel by index.
                                If CercaStazioneGPS(NomeStazioneGPS, indiceGPS, temp) Then
                                    temp += 1
                                    ReDim Preserve Libretto.LibGPS(indiceGPS).NomePtoRil(temp)
                                    ReDim Preserve Libretto.LibGPS(indiceGPS).BaselinePtoRil(temp)
                                    ReDim Preserve Libretto.LibGPS(indiceGPS).HAntenna(temp)
                                    ReDim Preserve Libretto.LibGPS(indiceGPS).CodePtoRil(temp)
                                    ReDim Preserve Libretto.LibGPS(indiceGPS).DescrPtoRil(temp)
                                    ReDim Preserve Libretto.LibGPS(indiceGPS).Matrice(temp)
                                    ReDim Preserve Libretto.LibGPS(indiceGPS).Pdop(temp)
                                    ReDim Preserve Libretto.LibGPS(indiceGPS).Gdop(temp)
                                    ReDim Preserve Libretto.LibGPS(indiceGPS).Hprec(temp)
                                    ReDim Preserve Libretto.LibGPS(indiceGPS).Vprec(temp)
                                    ReDim Preserve Libretto.LibGPS(indiceGPS).NSat(temp)
                                    ReDim Preserve Libretto.LibGPS(indiceGPS).Qual(temp)
                                    ReDim Preserve Libretto.LibGPS(indiceGPS).DataRil(temp)
                                    ReDim Preserve Libretto.LibGPS(indiceGPS).OraRil(temp)
                                    Libretto.LibGPS(indiceGPS).DataRil(temp) = Format(datagps, "dd/MM/yyyy")
                                    For index = 0 To 19
                                        If StrEstr(index).Length >= 2 Then
                                            Select Case StrEstr(index).Substring(0, 2).ToUpper
                                                Case Is = "PT"
                                                    ' A PT tag names the rover point. The LT, LN and HT
                                                    ' values go into local variables that are converted
                                                    ' below.
                                                    Libretto.LibGPS(indiceGPS).NomePtoRil(temp) = StrEstr(index).Substring(2)
                                                Case Is = "LT"
                                                    LatD = Val(StrEstr(index).Replace("LT", ""))
                                                Case Is = "LN"
                                                    LongD = Val(StrEstr(index).Replace("LN", ""))
                                                Case Is = "HT"
                                                    AltD = Val(StrEstr(index).Replace("HT", ""))
                                                Case Is = "NT"
                                                    If StrEstr(index) = "NT" Then
                                                        StrEstr(index) = "Nessuna"
                                                    Else
                                                        StrEstr(index) = StrEstr(index).Replace("NT", "")
                                                    End If
                                                    Libretto.LibGPS(indiceGPS).DescrPtoRil(temp) = StrEstr(index)
                                                Case Is = "CD"
                                                    If StrEstr(index) = "CD" Then
                                                        StrEstr(index) = "NN"
                                                    Else
                                                        StrEstr(index) = StrEstr(index).Replace("CD", "")
                                                    End If
                                                    Libretto.LibGPS(indiceGPS).CodePtoRil(temp) = StrEstr(index)
                                                Case Is = "UE"
                                                    Libretto.LibGPS(indiceGPS).OraRil(temp) = StrEstr(index).Replace("UE", "")
                                                Case Is = "AH"
                                                    Libretto.LibGPS(indiceGPS).HAntenna(temp) = Val(StrEstr(index).Replace("AH", ""))
                                            End Select
                                        End If
                                    Next index
                                    ' The antenna height is added to the ellipsoidal height before
                                    ' conversion. For example, HT 100.0 with AH 1.8 is converted
                                    ' at 101.8.
                                    AltD = AltD + Libretto.LibGPS(indiceGPS).HAntenna(temp)
                                    CalcoloGPS.GeograficheToGeocentriche(LatD, LongD, AltD, 3, CartX, CartY, CartZ)
                                    ' The baseline is rover minus base in geocentric coordinates.
                                    ' For example, base x 4500000.0 and rover x 4500012.5 give a
                                    ' baseline x of 12.5.
                                    Libretto.LibGPS(indiceGPS).BaselinePtoRil(temp).x = CartX - Libretto.LibGPS(indiceGPS).Geocentriche.x
                                    Libretto.LibGPS(indiceGPS).BaselinePtoRil(temp).y = CartY - Libretto.LibGPS(indiceGPS).Geocentriche.y
                                    Libretto.LibGPS(indiceGPS).BaselinePtoRil(temp).z = CartZ - Libretto.LibGPS(indiceGPS).Geocentriche.z
                                    Libretto.LibGPS(indiceGPS).Matrice(temp) = "0,0,0,0,0,0"
                                    ' Placeholder DOP values. They stay at 2 unless a following
                                    ' QTY row overwrites them.
                                    Libretto.LibGPS(indiceGPS).Pdop(temp) = 2
                                    Libretto.LibGPS(indiceGPS).Gdop(temp) = 2
                                    ' Marks this rover slot as the target for the QTY and COV rows
                                    ' that follow.
                                    Param_GPS = 1
                                End If
                                '--------------------------------------------------------------
                            Else 'Se non trova stazione Base GPS importa ripresa GPS come LatLong
                                '*S* Punti GPS ---------------------------------------------------    
                                IndiceRif += 1
                                ' With no base, the rover becomes a lat/long record. It follows
                                ' the same blank-then-validate steps as the PNT import, with a PT
                                ' tag for the name and an AH tag for the antenna height.
                                ReDim Preserve Libretto.LibLatLong(IndiceRif)
                                Libretto.LibLatLong(IndiceRif).DescrPtoRil = ""
                                Libretto.LibLatLong(IndiceRif).CodePtoRil = ""
                                Libretto.LibLatLong(IndiceRif).NomePtoRil = ""
                                Libretto.LibLatLong(IndiceRif).Matrice = "0,0,0,0,0,0"
                                CoordTrovate = False
                                ' The date comes from the last JOB row read before this one.
                                Libretto.LibLatLong(IndiceRif).DataRil = Format(datagps, "dd/MM/yyyy")
                                For index = 0 To 19
                                    If StrEstr(index).Length >= 2 Then
                                        Select Case StrEstr(index).Substring(0, 2).ToUpper
                                            Case Is = "PT"
                                                Libretto.LibLatLong(IndiceRif).NomePtoRil = StrEstr(index).Replace("PT", "")
                                            Case Is = "LT"
                                                CoordTrovate = True
                                                Libretto.LibLatLong(IndiceRif).LatPtoRil = Val(StrEstr(index).Replace("LT", ""))
                                            Case Is = "LN"
                                                CoordTrovate = True
                                                Libretto.LibLatLong(IndiceRif).LongPtoRil = Val(StrEstr(index).Replace("LN", ""))
                                            Case Is = "HT"
                                                CoordTrovate = True
                                                Libretto.LibLatLong(IndiceRif).HEllPtoRil = Val(StrEstr(index).Replace("HT", ""))
                                            Case Is = "NT"
                                                If StrEstr(index) = "NT" Then
                                                    StrEstr(index) = "Nessuna"
                                                Else
                                                    StrEstr(index) = StrEstr(index).Replace("NT", "")
                                                End If
                                                Libretto.LibLatLong(IndiceRif).DescrPtoRil = StrEstr(index)
                                            Case Is = "CD"
                                                ' Same rule as in the PNT import: an empty code
                                                ' becomes the uppercased description, which is still
                                                ' empty if the NT field comes later in the row.
                                                If StrEstr(index) = "CD" Or StrEstr(index) = "" Then
                                                    StrEstr(index) = Libretto.LibLatLong(IndiceRif).DescrPtoRil.ToUpper
                                                Else
                                                    StrEstr(index) = StrEstr(index).Replace("CD", "")
                                                End If
                                                Libretto.LibLatLong(IndiceRif).CodePtoRil = StrEstr(index)
                                            Case Is = "UE"
                                                Libretto.LibLatLong(IndiceRif).OraRil = StrEstr(index).Replace("UE", "")
                                            Case Is = "AH"
                                                Libretto.LibLatLong(IndiceRif).HAnt = Val(StrEstr(index).Replace("AH", ""))
                                        End Select
                                    End If
                                Next index
                                ' Same drop test as for PNT records. A dropped rover sets
                                ' Param_GPS to 0, so the QTY and COV rows that follow change
                                ' nothing.
                                If Libretto.LibLatLong(IndiceRif).NomePtoRil = "" Or CoordTrovate = False Or Libretto.LibLatLong(IndiceRif).LatPtoRil = 0 And Libretto.LibLatLong(IndiceRif).LongPtoRil = 0 Then
                                    IndiceRif -= 1
                                    Param_GPS = 0
                                Else
                                    Param_GPS = 2
                                    ' The antenna height is added only to accepted records, after
                                    ' the validity test. For example, HT 100.0 with AH 1.8 is
                                    ' stored as 101.8.
                                    Libretto.LibLatLong(IndiceRif).HEllPtoRil = Libretto.LibLatLong(IndiceRif).HEllPtoRil + Libretto.LibLatLong(IndiceRif).HAnt
                                End If
                                '--------------------------------------------------------------
                            End If

                        ' A QTY row updates the rover slot or the lat/long record made by the last
                        ' GPS row, chosen by Param_GPS. Without a valid target the row is ignored.
                        Case "QTY"
                            '*S*          Qualita ripresa GPS               
                            If indiceGPS > 0 And temp > 0 And Param_GPS = 1 Then
                                ' PD, GD, PH and PV fill the PDOP, GDOP and horizontal and
                                ' vertical precision of the current rover slot.
                                For index = 0 To 19
                                    If StrEstr(index).Length >= 2 Then
                                        Select Case StrEstr(index).Substring(0, 2).ToUpper
                                            Case Is = "PD"
                                                Libretto.LibGPS(indiceGPS).Pdop(temp) = Val(StrEstr(index).Replace("PD", ""))
                                            Case Is = "GD"
                                                Libretto.LibGPS(indiceGPS).Gdop(temp) = Val(StrEstr(index).Replace("GD", ""))
                                            Case Is = "PH"
                                                Libretto.LibGPS(indiceGPS).Hprec(temp) = Val(StrEstr(index).Replace("PH", ""))
                                            Case Is = "PV"
                                                Libretto.LibGPS(indiceGPS).Vprec(temp) = Val(StrEstr(index).Replace("PV", ""))
                                            Case Is = "GP", "GS", "GA"
                                                ' The three satellite-count tags are added together.
                                                ' For example, GP8, GS5 and GA3 give 16. The sum is
                                                ' added to whatever the slot already holds.
                                                Libretto.LibGPS(indiceGPS).NSat(temp) = Libretto.LibGPS(indiceGPS).NSat(temp) + Val(StrEstr(index).Replace("GP", "").Replace("GS", "").Replace("GA", ""))
                                            Case Is = "FQ"
                                                ' The solution type becomes a number: RTK_FIXED 4,
                                                ' RTK_FLOAT 5, DGPS 2, AUTO 1, and anything else 0.
                                                Select Case StrEstr(index).Replace("FQ", "")
                                                    Case Is = "RTK_FIXED"
                                                        Libretto.LibGPS(indiceGPS).Qual(temp) = 4
                                                    Case Is = "RTK_FLOAT"
                                                        Libretto.LibGPS(indiceGPS).Qual(temp) = 5
                                                    Case Is = "DGPS"
                                                        Libretto.LibGPS(indiceGPS).Qual(temp) = 2
                                                    Case Is = "AUTO"
                                                        Libretto.LibGPS(indiceGPS).Qual(temp) = 1
                                                    Case Else
                                                        Libretto.LibGPS(indiceGPS).Qual(temp) = 0
                                                End Select
                                        End Select
                                    End If
                                Next index
                            ElseIf IndiceRif > 0 And Param_GPS = 2 Then
                                ' Same tag mapping as above, applied to the lat/long record made
                                ' by a GPS row when no base existed.
                                For index = 0 To 19
                                    If StrEstr(index).Length >= 2 Then
                                        Select Case StrEstr(index).Substring(0, 2).ToUpper
                                            Case Is = "PD"
                                                Libretto.LibLatLong(IndiceRif).PDop = Val(StrEstr(index).Replace("PD", ""))
                                            Case Is = "GD"
                                                Libretto.LibLatLong(IndiceRif).GDop = Val(StrEstr(index).Replace("GD", ""))
                                            Case Is = "PH"
                                                Libretto.LibLatLong(IndiceRif).HPrec = Val(StrEstr(index).Replace("PH", ""))
                                            Case Is = "PV"
                                                Libretto.LibLatLong(IndiceRif).VPrec = Val(StrEstr(index).Replace("PV", ""))
                                            Case Is = "GP", "GS", "GA"
                                                Libretto.LibLatLong(IndiceRif).NSat = Libretto.LibLatLong(IndiceRif).NSat + Val(StrEstr(index).Replace("GP", "").Replace("GS", "").Replace("GA", ""))
                                            Case Is = "FQ"
                                                Select Case StrEstr(index).Replace("FQ", "")
                                                    Case Is = "RTK_FIXED"
                                                        Libretto.LibLatLong(IndiceRif).Qual = 4
                                                    Case Is = "RTK_FLOAT"
                                                        Libretto.LibLatLong(IndiceRif).Qual = 5
                                                    Case Is = "DGPS"
                                                        Libretto.LibLatLong(IndiceRif).Qual = 2
                                                    Case Is = "AUTO"
                                                        Libretto.LibLatLong(IndiceRif).Qual = 1
                                                    Case Else
                                                        Libretto.LibLatLong(IndiceRif).Qual = 0
                                                End Select
                                        End Select
                                    End If
                                Next index
                            End If

                        ' NomeStazioneGPS is reused here as a buffer for the covariance string. It
                        ' is cleared so nothing from the GPS rows stays in it.
                        Case "COV"

                            '*S* Covarianza rineita
                            NomeStazioneGPS = ""

                            ' XX, XY, XZ, YY, YZ and ZZ values are joined with commas in the order
                            ' they appear in the row. For example, XX0.1 and YY0.2 give
                            ' "0.1,0.2,".
                            For index = 0 To 19
                                If StrEstr(index).Length >= 2 Then
                                    Select Case StrEstr(index).Substring(0, 2).ToUpper
                                        Case Is = "XX"
                                            NomeStazioneGPS = NomeStazioneGPS & StrEstr(index).Replace("XX", "") & ","
                                        Case Is = "XY"
                                            NomeStazioneGPS = NomeStazioneGPS & StrEstr(index).Replace("XY", "") & ","
                                        Case Is = "XZ"
                                            NomeStazioneGPS = NomeStazioneGPS & StrEstr(index).Replace("XZ", "") & ","
                                        Case Is = "YY"
                                            NomeStazioneGPS = NomeStazioneGPS & StrEstr(index).Replace("YY", "") & ","
                                        Case Is = "YZ"
                                            NomeStazioneGPS = NomeStazioneGPS & StrEstr(index).Replace("YZ", "") & ","
                                        Case Is = "ZZ"
                                            NomeStazioneGPS = NomeStazioneGPS & StrEstr(index).Replace("ZZ", "") & ","
                                    End Select
                                End If
                            Next index
                            ' The trailing comma is cut off and the string goes through
                            ' VerificaMatrice before it replaces the default matrix. If the row
                            ' had none of the six tags, the string is empty, Substring gets a
                            ' length of -1 and throws, and the Catch ends the import.
                            If indiceGPS > 0 And temp > 0 And Param_GPS = 1 Then
                                NomeStazioneGPS = NomeStazioneGPS.Substring(0, NomeStazioneGPS.Length - 1)
                                VerificaMatrice(NomeStazioneGPS)
                                Libretto.LibGPS(indiceGPS).Matrice(temp) = NomeStazioneGPS
                            ElseIf IndiceRif > 0 And Param_GPS = 2 Then
                                NomeStazioneGPS = NomeStazioneGPS.Substring(0, NomeStazioneGPS.Length - 1)
                                VerificaMatrice(NomeStazioneGPS)
                                Libretto.LibLatLong(IndiceRif).Matrice = NomeStazioneGPS
                            End If

                        Case "NTE"
                            '*S* Ripresa Note
                            StrEstr(1) = StrEstr(1).Replace("DT", "")
                            StrEstr(2) = StrEstr(2).Replace("HM", "")
                            Dim datanota As Date = StrEstr(1) & " " & StrEstr(2)

                            Dim nomefilesemplice As String = "NOTE_" & Format(datanota, "yyyyMMdd") & "_" & Format(datanota, "HHmmss") & "_01HR.jpg"
                            If File.Exists(JobImgFolder & "\" & nomefilesemplice) Then
                            End If


                        ' An STB row opens a station block. Its settings stay in effect for the
                        ' following TPS rows until an STE row.
                        Case "STB"
                            '*S*           Stazione
                            For index = 1 To 19
                                If StrEstr(index).Length >= 2 Then
                                    Select Case StrEstr(index).Substring(0, 2).ToUpper
                                        Case Is = "TP"
                                            Select Case StrEstr(index).Substring(2)
                                                Case Is = "FREE_STATION"
                                                    OrientaManuale = 1
                                                Case Is = "NOORIENTATION"
                                                    OrientaManuale = 1
                                                Case Is = "BACKSIGHT1P"
                                                    OrientaManuale = 2
                                                Case Is = "BACKSIGHT1PAZ"
                                                    OrientaManuale = 3
                                            End Select
                                        Case Is = "ST"
                                            lastsist = StrEstr(index).Substring(2)
                                        Case Is = "AZ"
                                            ' Radians times 200/π gives gon. For example, π/2 rad
                                            ' gives 100 gon.
                                            lastrifer = CSng(Val(StrEstr(index).Substring(2)) * 200 / PI)
                                    End Select
                                End If
                            Next index

                        ' STE ends the station block. Orientation, station name and reference
                        ' angle are cleared so they do not carry over to the next station.
                        Case "STE"
                            lastrifer = 0
                            lastsist = ""
                            OrientaManuale = 0


                        Case "TPS"
                            ' stazione
                            NomeStazioneGPS = StrEstr(4).Substring(2)
                            ' CercaCreaStazioneCele is given the station name from field 4.
                            ' IndiceStaz and IdStaz, passed along, are then used below as the
                            ' station slot and its last observation index.
                            CercaCreaStazioneCele(NomeStazioneGPS, IndiceStaz, IdStaz)

                            ' IndexOf searches the whole raw line for these letter pairs. A row
                            ' containing all six is taken as a two-reading observation plus a
                            ' third HA/VA/SD reading.
                            If strRiga.IndexOf("H1") >= 0 And strRiga.IndexOf("V1") >= 0 And strRiga.IndexOf("S1") >= 0 And strRiga.IndexOf("H2") >= 0 And strRiga.IndexOf("V2") >= 0 And strRiga.IndexOf("S2") >= 0 Then
                                ' Three observation slots are reserved: IdStaz-2 for the H1/V1/S1
                                ' reading, IdStaz-1 for H2/V2/S2, and IdStaz for HA/VA/SD. The
                                ' seven parallel arrays are grown together.
                                IdStaz = IdStaz + 3
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).NomePtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).ZenPtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).HPrPtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).DistPtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz)
                                For index = 1 To 19
                                    If StrEstr(index).Length >= 2 Then
                                        Select Case StrEstr(index).Substring(0, 2).ToUpper
                                            Case Is = "IH"
                                                Libretto.LibStaz(IndiceStaz).HStaz = Val(StrEstr(index).Replace("IH", ""))
                                            Case Is = "PT"
                                                ' The point name, target height, note and code are
                                                ' shared: each is copied into all three slots.
                                                Libretto.LibStaz(IndiceStaz).NomePtoRil(IdStaz - 2) = StrEstr(index).Substring(2)
                                                Libretto.LibStaz(IndiceStaz).NomePtoRil(IdStaz - 1) = StrEstr(index).Substring(2)
                                                Libretto.LibStaz(IndiceStaz).NomePtoRil(IdStaz) = StrEstr(index).Substring(2)
                                            Case Is = "H1"
                                                ' Angles arrive in radians and are stored in gon, as
                                                ' in the STB azimuth.
                                                Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) = CSng(Val(StrEstr(index).Replace("H1", "")) * 200 / PI)
                                            Case Is = "V1"
                                                Libretto.LibStaz(IndiceStaz).ZenPtoRil(IdStaz - 2) = CSng(Val(StrEstr(index).Replace("V1", "")) * 200 / PI)
                                            Case Is = "S1"
                                                Libretto.LibStaz(IndiceStaz).DistPtoRil(IdStaz - 2) = Val(StrEstr(index).Replace("S1", ""))
                                            Case Is = "H2"
                                                Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) = CSng(Val(StrEstr(index).Replace("H2", "")) * 200 / PI)
                                            Case Is = "V2"
                                                Libretto.LibStaz(IndiceStaz).ZenPtoRil(IdStaz - 1) = CSng(Val(StrEstr(index).Replace("V2", "")) * 200 / PI)
                                            Case Is = "S2"
                                                Libretto.LibStaz(IndiceStaz).DistPtoRil(IdStaz - 1) = Val(StrEstr(index).Replace("S2", ""))
                                            Case Is = "TH"
                                                Libretto.LibStaz(IndiceStaz).HPrPtoRil(IdStaz - 2) = Val(StrEstr(index).Replace("TH", ""))
                                                Libretto.LibStaz(IndiceStaz).HPrPtoRil(IdStaz - 1) = Val(StrEstr(index).Replace("TH", ""))
                                                Libretto.LibStaz(IndiceStaz).HPrPtoRil(IdStaz) = Val(StrEstr(index).Replace("TH", ""))
                                            Case Is = "NT"
                                                If StrEstr(index) = "NT" Then StrEstr(index) = "Nessuna" Else StrEstr(index) = StrEstr(index).Replace("NT", "")
                                                Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz - 2) = StrEstr(index)
                                                Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz - 1) = StrEstr(index)
                                                Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz) = StrEstr(index)
                                            Case Is = "CD"
                                                If StrEstr(index) = "CD" Then StrEstr(index) = "NN" Else StrEstr(index) = StrEstr(index).Replace("CD", "")
                                                Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz - 2) = StrEstr(index)
                                                Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz - 1) = StrEstr(index)
                                                Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz) = StrEstr(index)
                                            Case Is = "HA"
                                                Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz) = CSng(Val(StrEstr(index).Replace("HA", "")) * 200 / PI)
                                            Case Is = "VA"
                                                Libretto.LibStaz(IndiceStaz).ZenPtoRil(IdStaz) = CSng(Val(StrEstr(index).Replace("VA", "")) * 200 / PI)
                                            Case Is = "SD"
                                                Libretto.LibStaz(IndiceStaz).DistPtoRil(IdStaz) = Val(StrEstr(index).Replace("SD", ""))
                                        End Select
                                    End If
                                Next index

                                'PUNTO 5 CAMBIA SEMPRE
                                '----------------------------------------------------------------------
                                If Libretto.LibStaz(IndiceStaz).ZenPtoRil(IdStaz - 2) > 200 Then
                                    'Invertire i due allineamenti

                                    NomeScambio = Libretto.LibStaz(IndiceStaz).NomePtoRil(IdStaz - 2)
                                    ' When the first reading's zenith is above 200 gon, the two
                                    ' paired slots are swapped field by field: name, note, code,
                                    ' azimuth, zenith, target height and distance. The third slot
                                    ' is never moved.
                                    Libretto.LibStaz(IndiceStaz).NomePtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).NomePtoRil(IdStaz - 1)
                                    Libretto.LibStaz(IndiceStaz).NomePtoRil(IdStaz - 1) = NomeScambio

                                    NomeScambio = Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz - 2)
                                    Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz - 1)
                                    Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz - 1) = NomeScambio

                                    NomeScambio = Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz - 2)
                                    Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz - 1)
                                    Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz - 1) = NomeScambio

                                    ValScambio = Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2)
                                    Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1)
                                    Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) = ValScambio

                                    ValScambio = Libretto.LibStaz(IndiceStaz).ZenPtoRil(IdStaz - 2)
                                    Libretto.LibStaz(IndiceStaz).ZenPtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).ZenPtoRil(IdStaz - 1)
                                    Libretto.LibStaz(IndiceStaz).ZenPtoRil(IdStaz - 1) = ValScambio

                                    ValScambio = Libretto.LibStaz(IndiceStaz).HPrPtoRil(IdStaz - 2)
                                    Libretto.LibStaz(IndiceStaz).HPrPtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).HPrPtoRil(IdStaz - 1)
                                    Libretto.LibStaz(IndiceStaz).HPrPtoRil(IdStaz - 1) = ValScambio

                                    ValScambio = Libretto.LibStaz(IndiceStaz).DistPtoRil(IdStaz - 2)
                                    Libretto.LibStaz(IndiceStaz).DistPtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).DistPtoRil(IdStaz - 1)
                                    Libretto.LibStaz(IndiceStaz).DistPtoRil(IdStaz - 1) = ValScambio
                                End If
                                '----------------------------------------------------------------------

                                If lastsist = Libretto.LibStaz(IndiceStaz).NomeStaz And OrientaManuale = 1 Then
                                    ' The correction is half of (A1 + A2 − 200) minus A3. For
                                    ' example, A1 50, A2 250 and A3 30 give (50+250−200)/2 − 30 =
                                    ' 20. That turns A1 into 30 and A2 into 230.
                                    lastrifer = (Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) + Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) - 200) / 2
                                    lastrifer = lastrifer - Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz)
                                    Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) - lastrifer
                                    Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) = Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) - lastrifer
                                    ' Corrected azimuths are brought back into 0..400 gon by one
                                    ' add or subtract of 400. For example, −12 becomes 388.
                                    If Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) < 0 Then Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) = 400 + Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1)
                                    If Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) > 400 Then Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) = Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) - 400
                                    If Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) < 0 Then Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) = 400 + Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2)
                                    If Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) > 400 Then Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) - 400
                                    ' "-AC" is added to the note and code of both paired readings
                                    ' to mark that their azimuths were corrected.
                                    Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz - 2) + "-AC"
                                    Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz - 1) = Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz - 1) + "-AC"
                                    Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz - 2) + "-AC"
                                    Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz - 1) = Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz - 1) + "-AC"
                                    ' If the first corrected azimuth is still more than 100 gon
                                    ' from the third reading, the two paired azimuths are swapped.
                                    ' Only the azimuths move.
                                    If Abs(Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) - Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz)) > 100 Then
                                        ValScambio = Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2)
                                        Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1)
                                        Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) = ValScambio
                                    End If
                                ElseIf lastsist = Libretto.LibStaz(IndiceStaz).NomeStaz And OrientaManuale = 2 Then
                                ElseIf (Abs(Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2)) > 0.1 And Abs(Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1)) > 0.1) Then
                                    ' When OrientaManuale is 2 for this station, the empty branch
                                    ' above leaves the azimuths unchanged. Otherwise the
                                    ' correction is applied only if both paired azimuths are above
                                    ' 0.1 gon in absolute value and each is more than 5 gon from
                                    ' the third reading.
                                    If Abs(Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) - Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz)) > 5 And Abs(Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) - Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz)) > 5 Then

                                        lastrifer = (Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) + Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) - 200) / 2
                                        lastrifer = lastrifer - Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz)
                                        Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) - lastrifer
                                        Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) = Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) - lastrifer
                                        If Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) < 0 Then Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) = 400 + Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1)
                                        If Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) > 400 Then Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) = Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) - 400
                                        If Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) < 0 Then Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) = 400 + Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2)
                                        If Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) > 400 Then Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) - 400
                                        Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz - 2) + "-AC"
                                        Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz - 1) = Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz - 1) + "-AC"
                                        Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz - 2) + "-AC"
                                        Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz - 1) = Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz - 1) + "-AC"
                                        If Abs(Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) - Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz)) > 100 Then
                                            ValScambio = Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2)
                                            Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 2) = Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1)
                                            Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz - 1) = ValScambio
                                        End If
                                    End If
                                End If

                            ElseIf strRiga.IndexOf("VO") >= 0 Or strRiga.IndexOf("HO") >= 0 Then 'allineamento srl
                                ' A single reading whose row has HO or VO values. These take
                                ' precedence over HA and VA.
                                IdStaz = IdStaz + 1
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).NomePtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).ZenPtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).HPrPtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).DistPtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz)
                                For index = 0 To 19
                                    If StrEstr(index).Length >= 2 Then
                                        Select Case StrEstr(index).Substring(0, 2).ToUpper
                                            Case Is = "IH"
                                                Libretto.LibStaz(IndiceStaz).HStaz = Val(StrEstr(index).Replace("IH", ""))
                                            Case Is = "PT"
                                                Libretto.LibStaz(IndiceStaz).NomePtoRil(IdStaz) = StrEstr(index).Substring(2)
                                            Case Is = "HA"
                                                ' HA fills the azimuth only while the slot is still
                                                ' 0, and HO always overwrites it. So in both "HA,HO"
                                                ' and "HO,HA" order the HO value wins, unless HO
                                                ' itself is exactly 0. VA and VO work the same way.
                                                If Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz) = 0 Then
                                                    Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz) = CSng(Val(StrEstr(index).Replace("HA", "")) * 200 / PI)
                                                End If
                                            Case Is = "HO"
                                                Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz) = CSng(Val(StrEstr(index).Replace("HO", "")) * 200 / PI)
                                            Case Is = "VA"
                                                If Libretto.LibStaz(IndiceStaz).ZenPtoRil(IdStaz) = 0 Then
                                                    Libretto.LibStaz(IndiceStaz).ZenPtoRil(IdStaz) = CSng(Val(StrEstr(index).Replace("VA", "")) * 200 / PI)
                                                End If
                                            Case Is = "VO"
                                                Libretto.LibStaz(IndiceStaz).ZenPtoRil(IdStaz) = CSng(Val(StrEstr(index).Replace("VO", "")) * 200 / PI)
                                            Case Is = "SD"
                                                Libretto.LibStaz(IndiceStaz).DistPtoRil(IdStaz) = Val(StrEstr(index).Replace("SD", ""))
                                            Case Is = "TH"
                                                Libretto.LibStaz(IndiceStaz).HPrPtoRil(IdStaz) = Val(StrEstr(index).Replace("TH", ""))
                                            Case Is = "NT"
                                                If StrEstr(index) = "NT" Then StrEstr(index) = "Nessuna" Else StrEstr(index) = StrEstr(index).Replace("NT", "")
                                                Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz) = StrEstr(index)
                                            Case Is = "CD"
                                                If StrEstr(index) = "CD" Then StrEstr(index) = "NN" Else StrEstr(index) = StrEstr(index).Replace("CD", "")
                                                Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz) = StrEstr(index)
                                        End Select
                                    End If
                                Next index
                            Else
                                'allineamento srl
                                IdStaz = IdStaz + 1
                                ' A plain single reading: one new slot holding the HA, VA and SD
                                ' values in gon and metres as given.
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).NomePtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).ZenPtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).HPrPtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).DistPtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz)
                                ReDim Preserve Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz)
                                For index = 0 To 19
                                    If StrEstr(index).Length >= 2 Then
                                        Select Case StrEstr(index).Substring(0, 2).ToUpper
                                            Case Is = "IH"
                                                Libretto.LibStaz(IndiceStaz).HStaz = Val(StrEstr(index).Replace("IH", ""))
                                            Case Is = "PT"
                                                Libretto.LibStaz(IndiceStaz).NomePtoRil(IdStaz) = StrEstr(index).Substring(2)
                                            Case Is = "HA"
                                                Libretto.LibStaz(IndiceStaz).AzimPtoRil(IdStaz) = CSng(Val(StrEstr(index).Replace("HA", "")) * 200 / PI)
                                            Case Is = "VA"
                                                Libretto.LibStaz(IndiceStaz).ZenPtoRil(IdStaz) = CSng(Val(StrEstr(index).Replace("VA", "")) * 200 / PI)
                                            Case Is = "SD"
                                                Libretto.LibStaz(IndiceStaz).DistPtoRil(IdStaz) = Val(StrEstr(index).Replace("SD", ""))
                                            Case Is = "TH"
                                                Libretto.LibStaz(IndiceStaz).HPrPtoRil(IdStaz) = Val(StrEstr(index).Replace("TH", ""))
                                            Case Is = "NT"
                                                If StrEstr(index) = "NT" Then StrEstr(index) = "Nessuna" Else StrEstr(index) = StrEstr(index).Replace("NT", "")
                                                Libretto.LibStaz(IndiceStaz).DescrPtoRil(IdStaz) = StrEstr(index)
                                            Case Is = "CD"
                                                If StrEstr(index) = "CD" Then StrEstr(index) = "NN" Else StrEstr(index) = StrEstr(index).Replace("CD", "")
                                                Libretto.LibStaz(IndiceStaz).CodePtoRil(IdStaz) = StrEstr(index)
                                        End Select
                                    End If
                                Next index
                            End If

                        ' A GPD row is an intersection. It creates two alignments that both end on
                        ' the measured point (PT), from reference points R1 and R2, with distances
                        ' D1 and D2. Non-zero V1 and V2 height differences add levelling entries.
                        Case "GPD"


                            '*S* Livellazione Allin 



                            Dim p1fs As String = "nn"
                            ' Default note and code, used when the row lacks NT or CD tags.
                            Dim p1cc As String = "NN"
                            Dim tipo As Short = 0
                            Dim dz1fs As Single = 0
                            Dim dz2fs As Single = 0
                            Dim d1fs As String = ""
                            Dim s1fs As String = ""
                            Dim d2fs As String = ""
                            Dim v1fs As Single
                            Dim v2fs As Single

                            For index = 0 To 19
                                If StrEstr(index).Length >= 2 Then
                                    Select Case StrEstr(index).Substring(0, 2).ToUpper
                                        Case Is = "NT"
                                            p1fs = StrEstr(index).Replace("NT", "")
                                        Case Is = "CD"
                                            p1cc = StrEstr(index).Replace("CD", "")
                                        Case Is = "PT"
                                            d1fs = StrEstr(index).Replace("PT", "")
                                        Case Is = "R1"
                                            s1fs = StrEstr(index).Replace("R1", "")
                                        Case Is = "R2"
                                            d2fs = StrEstr(index).Replace("R2", "")
                                        Case Is = "D1"
                                            v1fs = Val(StrEstr(index).Replace("D1", ""))
                                        Case Is = "D2"
                                            v2fs = Val(StrEstr(index).Replace("D2", ""))
                                        Case Is = "V1"
                                            dz1fs = Val(StrEstr(index).Replace("V1", ""))
                                        Case Is = "V2"
                                            dz2fs = Val(StrEstr(index).Replace("V2", ""))
                                        ' An RH value of Y or N sets a fixed angle correction. Any
                                        ' other value or no RH tag leaves tipo at 0, and the
                                        ' correction is then computed by AngCorrInterXpad.
                                        Case Is = "RH"
                                            If StrEstr(index).Replace("RH", "") = "Y" Then
                                                tipo = 1
                                            ElseIf StrEstr(index).Replace("RH", "") = "N" Then
                                                tipo = 2
                                            End If

                                    End Select
                                End If
                            Next index


                            ' First alignment: from R1 toward R2, with the measured point at
                            ' distance D1.
                            indiceBaseline += 1
                            ReDim Preserve Libretto.LibAllin(indiceBaseline)
                            Libretto.LibAllin(indiceBaseline).PtoStart = s1fs
                            Libretto.LibAllin(indiceBaseline).PtoEnd = d2fs
                            If tipo = 0 Then
                                ' For tipo 1 the angle correction is 50, for tipo 2 it is −50. For
                                ' tipo 0 it is computed by AngCorrInterXpad from the two reference
                                ' points, the measured point and the CalcoloGPS instance.
                                Libretto.LibAllin(indiceBaseline).AngCorr = AngCorrInterXpad(s1fs, d2fs, d1fs, CalcoloGPS)
                            ElseIf tipo = 1 Then
                                Libretto.LibAllin(indiceBaseline).AngCorr = 50
                            ElseIf tipo = 2 Then
                                Libretto.LibAllin(indiceBaseline).AngCorr = -50
                            End If
                            Libretto.LibAllin(indiceBaseline).DescrAllin = "*S* Intersezione"

                            IdAllin = 1
                            ReDim Preserve Libretto.LibAllin(indiceBaseline).NomePtoRil(IdAllin)
                            ReDim Preserve Libretto.LibAllin(indiceBaseline).Distanza(IdAllin)
                            ReDim Preserve Libretto.LibAllin(indiceBaseline).Squadro(IdAllin)
                            ReDim Preserve Libretto.LibAllin(indiceBaseline).DescrPtoRil(IdAllin)
                            ReDim Preserve Libretto.LibAllin(indiceBaseline).CodePtoRil(IdAllin)
                            Libretto.LibAllin(indiceBaseline).NomePtoRil(IdAllin) = d1fs
                            Libretto.LibAllin(indiceBaseline).Distanza(IdAllin) = v1fs
                            Libretto.LibAllin(indiceBaseline).Squadro(IdAllin) = 0
                            Libretto.LibAllin(indiceBaseline).DescrPtoRil(IdAllin) = p1fs
                            Libretto.LibAllin(indiceBaseline).CodePtoRil(IdAllin) = p1cc

                            ' Second alignment: from R2 toward the measured point, with correction
                            ' 0 and distance D2.
                            indiceBaseline += 1
                            ReDim Preserve Libretto.LibAllin(indiceBaseline)
                            Libretto.LibAllin(indiceBaseline).PtoStart = d2fs
                            Libretto.LibAllin(indiceBaseline).PtoEnd = d1fs
                            Libretto.LibAllin(indiceBaseline).AngCorr = 0
                            Libretto.LibAllin(indiceBaseline).DescrAllin = "*S* Intersezione"

                            ' IdAllin becomes 2, so this alignment's point arrays are sized 2 and
                            ' the point is written at index 2.
                            IdAllin = IdAllin + 1
                            ReDim Preserve Libretto.LibAllin(indiceBaseline).NomePtoRil(IdAllin)
                            ReDim Preserve Libretto.LibAllin(indiceBaseline).Distanza(IdAllin)
                            ReDim Preserve Libretto.LibAllin(indiceBaseline).Squadro(IdAllin)
                            ReDim Preserve Libretto.LibAllin(indiceBaseline).DescrPtoRil(IdAllin)
                            ReDim Preserve Libretto.LibAllin(indiceBaseline).CodePtoRil(IdAllin)
                            Libretto.LibAllin(indiceBaseline).NomePtoRil(IdAllin) = d1fs
                            Libretto.LibAllin(indiceBaseline).Distanza(IdAllin) = v2fs
                            Libretto.LibAllin(indiceBaseline).Squadro(IdAllin) = 0
                            Libretto.LibAllin(indiceBaseline).DescrPtoRil(IdAllin) = p1fs
                            Libretto.LibAllin(indiceBaseline).CodePtoRil(IdAllin) = p1cc

                            ' A height difference is stored as a levelling reading with its sign
                            ' flipped. For example, V1 1.25 gives a reading of −1.25 from R1 to
                            ' the measured point.
                            If Not dz1fs = 0 Then
                                indiceLivell += 1
                                ReDim Preserve Libretto.LibLivell(indiceLivell)
                                Libretto.LibLivell(indiceLivell).NomePtoStaz = s1fs
                                Libretto.LibLivell(indiceLivell).HLivello = 0
                                Libretto.LibLivell(indiceLivell).NomePtoOss = d1fs
                                Libretto.LibLivell(indiceLivell).Lettura = -dz1fs
                            End If

                            ' Same as above for V2, measured from R2.
                            If Not dz2fs = 0 Then
                                indiceLivell += 1
                                ReDim Preserve Libretto.LibLivell(indiceLivell)
                                Libretto.LibLivell(indiceLivell).NomePtoStaz = d2fs
                                Libretto.LibLivell(indiceLivell).HLivello = 0
                                Libretto.LibLivell(indiceLivell).NomePtoOss = d1fs
                                Libretto.LibLivell(indiceLivell).Lettura = -dz2fs
                            End If

                        ' A GPO row is an offset alignment. Fields by position: 3 point, 4 code, 5
                        ' and 6 reference points, 7 reverse flag, 8 distance, 9 offset, 10 height
                        ' difference, 11 note.
                        Case "GPO"
                            '*S*          Allin                                 
                            StrEstr(11) = StrEstr(11).Replace("NT", "")
                            ' An empty note becomes "nn". An empty code then takes the note, which
                            ' explains why the note is cleaned first.
                            If StrEstr(11) = "" Then StrEstr(11) = "nn"
                            StrEstr(4) = StrEstr(4).Replace("CD", "") : If StrEstr(4) = "" Then StrEstr(4) = StrEstr(11)
                            StrEstr(7) = StrEstr(7).Replace("RP", "")
                            StrEstr(3) = StrEstr(3).Replace("PT", "")
                            StrEstr(5) = StrEstr(5).Replace("R1", "")
                            StrEstr(6) = StrEstr(6).Replace("R2", "")
                            StrEstr(8) = StrEstr(8).Replace("DS", "")
                            StrEstr(9) = StrEstr(9).Replace("OF", "")
                            StrEstr(10) = StrEstr(10).Replace("HD", "")

                            indiceBaseline += 1
                            ReDim Preserve Libretto.LibAllin(indiceBaseline)
                            ' RP "N" keeps R1→R2 as the start and end. Any other value reverses
                            ' them. The levelling entry below uses the same choice of station
                            ' point.
                            If StrEstr(7) = "N" Then
                                Libretto.LibAllin(indiceBaseline).PtoStart = StrEstr(5)
                                Libretto.LibAllin(indiceBaseline).PtoEnd = StrEstr(6)
                                Libretto.LibAllin(indiceBaseline).AngCorr = 0
                                Libretto.LibAllin(indiceBaseline).DescrAllin = "*S* Allin offset"
                            Else
                                Libretto.LibAllin(indiceBaseline).PtoStart = StrEstr(6)
                                Libretto.LibAllin(indiceBaseline).PtoEnd = StrEstr(5)
                                Libretto.LibAllin(indiceBaseline).AngCorr = 0
                                Libretto.LibAllin(indiceBaseline).DescrAllin = "*S* Allin offset"
                            End If

                            IdAllin = 1
                            ReDim Preserve Libretto.LibAllin(indiceBaseline).NomePtoRil(IdAllin)
                            ReDim Preserve Libretto.LibAllin(indiceBaseline).Distanza(IdAllin)
                            ReDim Preserve Libretto.LibAllin(indiceBaseline).Squadro(IdAllin)
                            ReDim Preserve Libretto.LibAllin(indiceBaseline).DescrPtoRil(IdAllin)
                            ReDim Preserve Libretto.LibAllin(indiceBaseline).CodePtoRil(IdAllin)
                            Libretto.LibAllin(indiceBaseline).NomePtoRil(IdAllin) = StrEstr(3)
                            ' The along-line distance goes to Distanza and the perpendicular
                            ' offset to Squadro.
                            Libretto.LibAllin(indiceBaseline).Distanza(IdAllin) = Val(StrEstr(8))
                            Libretto.LibAllin(indiceBaseline).Squadro(IdAllin) = Val(StrEstr(9))
                            Libretto.LibAllin(indiceBaseline).DescrPtoRil(IdAllin) = StrEstr(11)
                            Libretto.LibAllin(indiceBaseline).CodePtoRil(IdAllin) = StrEstr(4)

                            ' Only a non-blank HD value adds a levelling entry. Its reading is the
                            ' height difference with the sign flipped.
                            If Not Trim(StrEstr(10)) = "" Then
                                indiceLivell += 1
                                ReDim Preserve Libretto.LibLivell(indiceLivell)
                                If StrEstr(7) = "N" Then
                                    Libretto.LibLivell(indiceLivell).NomePtoStaz = StrEstr(5)
                                    Libretto.LibLivell(indiceLivell).HLivello = 0
                                    Libretto.LibLivell(indiceLivell).NomePtoOss = StrEstr(3)
                                    Libretto.LibLivell(indiceLivell).Lettura = -Val(StrEstr(10))
                                Else
                                    Libretto.LibLivell(indiceLivell).NomePtoStaz = StrEstr(6)
                                    Libretto.LibLivell(indiceLivell).HLivello = 0
                                    Libretto.LibLivell(indiceLivell).NomePtoOss = StrEstr(3)
                                    Libretto.LibLivell(indiceLivell).Lettura = -Val(StrEstr(10))
                                End If
                            End If


                        ' A polyline entity: Tipo 8. Flag becomes 1 when the CL tag is Y.
                        Case Is = "DPL" 'POLYLINE

                            'JOBPLY2D, "BUILD_LAYER"LEVEL1, "BUILD_CODE"100613, "BUILD_COLOR"256, "BUILD_STYLE"BYLAYER, "BUILD_WIDTH"BYLAYER, {P10226,P20133,P309923,P406}, 

                            NumIndiceEnt += 1
                            ReDim Preserve EntCAD(NumIndiceEnt)
                            With EntCAD(NumIndiceEnt)
                                .Tipo = 8
                                .Flag = 0
                                .Layer = ""
                                .Stri = ""
                            End With
                            For index = 0 To 19
                                If StrEstr(index).Length >= 2 Then
                                    Select Case StrEstr(index).Substring(0, 2).ToUpper
                                        Case Is = "CD"
                                            giacodice = StrEstr(index).Replace("CD", "")
                                            EntCAD(NumIndiceEnt).idEnt = giacodice
                                            ' Layer and Stri are set from the code only when it is
                                            ' longer than two characters. Shorter codes leave both
                                            ' empty.
                                            If giacodice.Length > 2 Then EntCAD(NumIndiceEnt).Layer = giacodice : EntCAD(NumIndiceEnt).Stri = giacodice
                                        Case Is = "CL"
                                            If StrEstr(index).Replace("CL", "").ToUpper = "Y" Then
                                                EntCAD(NumIndiceEnt).Flag = 1
                                            Else
                                                EntCAD(NumIndiceEnt).Flag = 0
                                            End If
                                        Case Is = "CT"
                                            ' CT gives the expected vertex count, and ListPoint is
                                            ' sized to it before the vertices are read.
                                            EntCAD(NumIndiceEnt).Numv = Val(StrEstr(index).Replace("CT", ""))
                                            ReDim EntCAD(NumIndiceEnt).ListPoint(EntCAD(NumIndiceEnt).Numv)
                                    End Select
                                End If
                            Next index

                            NumPunti = 0
                            ' Vertices are taken from every second field starting at 4, up to the
                            ' last field. For example, NumCampi 10 reads fields 4, 6 and 8. Empty
                            ' and "0" fields are skipped.
                            For index = 4 To NumCampi - 1 Step 2
                                If Not StrEstr(index) = "" And Not StrEstr(index) = "0" Then
                                    NumPunti += 1
                                    EntCAD(NumIndiceEnt).ListPoint(NumPunti) = StrEstr(index)
                                End If
                            Next index

                            ' If the count found differs from CT, Numv and ListPoint are resized
                            ' to the count actually read.
                            If Not NumPunti = EntCAD(NumIndiceEnt).Numv Then
                                EntCAD(NumIndiceEnt).Numv = NumPunti
                                ReDim Preserve EntCAD(NumIndiceEnt).ListPoint(NumPunti)
                            End If


                        ' A line entity: Tipo 3 with Flag 1, code in field 1, and two points in
                        ' fields 2 and 3. Unlike the other entities, Stri is not set from the
                        ' code.
                        Case Is = "DCR" 'LINEA

                            'JOBPTL2DLIN, "BUILD_LAYER"LEVEL1, "BUILD_CODE"100615, "BUILD_COLOR"256, "BUILD_STYLE"BYLAYER, "BUILD_WIDTH"BYLAYER, {P10226,P20134}

                            NumIndiceEnt += 1
                            ReDim Preserve EntCAD(NumIndiceEnt)
                            With EntCAD(NumIndiceEnt)
                                .Tipo = 3
                                .Flag = 1
                                .Layer = ""
                                .Stri = ""
                            End With
                            'Vedo se è stato il layer del codice
                            giacodice = StrEstr(1).Replace("CD", "")
                            If giacodice.Length > 2 Then EntCAD(NumIndiceEnt).Layer = giacodice
                            EntCAD(NumIndiceEnt).Numv = 2
                            ReDim EntCAD(NumIndiceEnt).ListPoint(EntCAD(NumIndiceEnt).Numv)
                            'carica punti
                            EntCAD(NumIndiceEnt).ListPoint(1) = StrEstr(2).Replace("C1", "").Replace("C2", "")
                            EntCAD(NumIndiceEnt).ListPoint(2) = StrEstr(3).Replace("C1", "").Replace("C2", "")

                        ' An arc entity: Tipo 3 with Flag 2, and three points in fields 2 to 4
                        ' with their C1–C3 tags removed.
                        Case Is = "DC3" 'ARCO

                            'JOBARC2D, "BUILD_LAYER"ARCO, "BUILD_CODE"100128, "BUILD_COLOR"17, "BUILD_STYLE"BYLAYER, "BUILD_WIDTH"BYLAYER, {P10115,P20116,P306}, {Arc,343.6680132116226,342.09833786953027,336.7663920681229,1.853739888254907,586.7663920681229,2,Cir,2,317.9291674443632,320.52566822712613}

                            NumIndiceEnt += 1
                            ReDim Preserve EntCAD(NumIndiceEnt)
                            With EntCAD(NumIndiceEnt)
                                .Tipo = 3
                                .Flag = 2
                                .Layer = ""
                                .Stri = ""
                            End With
                            'Vedo se è stato il layer del codice
                            giacodice = StrEstr(1).Replace("CD", "")
                            If giacodice.Length > 2 Then EntCAD(NumIndiceEnt).Layer = giacodice
                            EntCAD(NumIndiceEnt).Numv = 3
                            ReDim EntCAD(NumIndiceEnt).ListPoint(EntCAD(NumIndiceEnt).Numv)
                            'carica punti
                            EntCAD(NumIndiceEnt).ListPoint(1) = StrEstr(2).Replace("C1", "").Replace("C2", "").Replace("C3", "")
                            EntCAD(NumIndiceEnt).ListPoint(2) = StrEstr(3).Replace("C1", "").Replace("C2", "").Replace("C3", "")
                            EntCAD(NumIndiceEnt).ListPoint(3) = StrEstr(4).Replace("C1", "").Replace("C2", "").Replace("C3", "")


                        ' A text entity: Tipo 51, with two points in fields 2 and 3. Layer and
                        ' Stri take the code when it is longer than two characters.
                        Case Is = "DSD" 'TEXT

                            'JOBTXT2DTXT, "BUILD_LAYER"LEVEL1, "BUILD_CODE"100633, "BUILD_COLOR"256, "BUILD_STYLE"BYLAYER, "BUILD_WIDTH"BYLAYER, {P10122,P20123}, {L345.04732276695904,1.322888577639828}, {Default,Auto,Auto,Auto,Auto,400,Filled,0,Above,"ARIAL"}

                            NumIndiceEnt += 1
                            ReDim Preserve EntCAD(NumIndiceEnt)
                            With EntCAD(NumIndiceEnt)
                                .Tipo = 51
                                .Flag = 0
                                .Layer = ""
                                .Stri = ""
                            End With
                            'Vedo se è stato il layer del codice
                            giacodice = StrEstr(1).Replace("CD", "")
                            If giacodice.Length > 2 Then EntCAD(NumIndiceEnt).Layer = giacodice : EntCAD(NumIndiceEnt).Stri = giacodice
                            EntCAD(NumIndiceEnt).Numv = 2
                            ReDim EntCAD(NumIndiceEnt).ListPoint(EntCAD(NumIndiceEnt).Numv)
                            'carica punti
                            EntCAD(NumIndiceEnt).ListPoint(1) = StrEstr(2).Replace("C1", "").Replace("C2", "")
                            EntCAD(NumIndiceEnt).ListPoint(2) = StrEstr(3).Replace("C1", "").Replace("C2", "")


                        ' A symbol entity: Tipo 52. It is built the same way as the text entity.
                        Case Is = "DSC" 'SIMBOLO

                            'JOBSYM2DTXT, "BUILD_LAYER"LEVEL1, "BUILD_CODE"100621, "BUILD_COLOR"256, "BUILD_STYLE"BYLAYER, "BUILD_WIDTH"BYLAYER, {P1977,P20177}, {L319.56183268,80.38897185}, {2,1,0,0,1,0.5}

                            NumIndiceEnt += 1
                            ReDim Preserve EntCAD(NumIndiceEnt)
                            With EntCAD(NumIndiceEnt)
                                .Tipo = 52
                                .Flag = 0
                                .Layer = ""
                                .Stri = ""
                            End With
                            'Vedo se è stato il layer del codice
                            giacodice = StrEstr(1).Replace("CD", "")
                            If giacodice.Length > 2 Then EntCAD(NumIndiceEnt).Layer = giacodice : EntCAD(NumIndiceEnt).Stri = giacodice
                            EntCAD(NumIndiceEnt).Numv = 2
                            ReDim EntCAD(NumIndiceEnt).ListPoint(EntCAD(NumIndiceEnt).Numv)
                            'carica punti
                            EntCAD(NumIndiceEnt).ListPoint(1) = StrEstr(2).Replace("C1", "").Replace("C2", "")
                            EntCAD(NumIndiceEnt).ListPoint(2) = StrEstr(3).Replace("C1", "").Replace("C2", "")

                        ' An entity of a point joined to a line: Tipo 53, with three points in
                        ' fields 2 to 4.
                        Case Is = "DRB" 'PUNTO UNITO A LINEA

                            'JOBPTL2DLIN, "BUILD_LAYER"LEVEL1, "BUILD_CODE"100615, "BUILD_COLOR"256, "BUILD_STYLE"BYLAYER, "BUILD_WIDTH"BYLAYER, {P10226,P20134}

                            NumIndiceEnt += 1
                            ReDim Preserve EntCAD(NumIndiceEnt)
                            With EntCAD(NumIndiceEnt)
                                .Tipo = 53
                                .Flag = 0
                                .Layer = ""
                                .Stri = ""
                            End With
                            'Vedo se è stato il layer del codice
                            giacodice = StrEstr(1).Replace("CD", "")
                            If giacodice.Length > 2 Then EntCAD(NumIndiceEnt).Layer = giacodice : EntCAD(NumIndiceEnt).Stri = giacodice
                            EntCAD(NumIndiceEnt).Numv = 3
                            ReDim EntCAD(NumIndiceEnt).ListPoint(EntCAD(NumIndiceEnt).Numv)
                            'carica punti
                            EntCAD(NumIndiceEnt).ListPoint(1) = StrEstr(2).Replace("C1", "").Replace("C2", "").Replace("C3", "")
                            EntCAD(NumIndiceEnt).ListPoint(2) = StrEstr(3).Replace("C1", "").Replace("C2", "").Replace("C3", "")
                            EntCAD(NumIndiceEnt).ListPoint(3) = StrEstr(4).Replace("C1", "").Replace("C2", "").Replace("C3", "")

                    End Select
                End If

            Loop


        Catch ex As Exception
            ' Any exception while reading ends the import here. The message, translated through
            ' Lingue, shows the exception text, and the method returns False before any
            ' post-processing runs.
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

        ' Coordinate-system settings are applied only when OpSistRif is checked. Otherwise
        ' TipoTrasfGPS is forced to 0.
        If OpSistRif.Checked Then
            Select Case TipoSistema
                Case 1
                    Libretto.TipoTrasfGPS = 0
                    ' Case 1: every base is searched for a rover named like the reference point,
                    ' and the match gets "[VRS]" added to its description. Exit For leaves only
                    ' the inner loop, so each base can have one tagged point.
                    For index = 1 To Libretto.LibGPS.GetUpperBound(0)
                        For indicePto As Integer = 1 To Libretto.LibGPS(index).NomePtoRil.GetUpperBound(0)
                            If Libretto.LibGPS(index).NomePtoRil(indicePto) = idRiferimentoPresenteGPS Then
                                Libretto.LibGPS(index).DescrPtoRil(indicePto) = Libretto.LibGPS(index).DescrPtoRil(indicePto) & "[VRS]"
                                Libretto.TipoTrasfGPS = 1
                                Exit For
                            End If
                        Next indicePto
                    Next index
                    ' If no rover matched, the lat/long records are searched, and only the first
                    ' match is tagged.
                    If Libretto.TipoTrasfGPS = 0 Then
                        For index = 1 To Libretto.LibLatLong.GetUpperBound(0)
                            If Libretto.LibLatLong(index).NomePtoRil = idRiferimentoPresenteGPS Then
                                Libretto.LibLatLong(index).DescrPtoRil = Libretto.LibLatLong(index).DescrPtoRil & "[VRS]"
                                Libretto.TipoTrasfGPS = 1
                                Exit For
                            End If
                        Next index
                    End If
                    ' If nothing matched, a new lat/long record is created at the approximate
                    ' reference position so that a "[VRS]" origin always exists in case 1.
                    If Libretto.TipoTrasfGPS = 0 Then
                        IndiceRif += 1
                        ReDim Preserve Libretto.LibLatLong(IndiceRif)
                        Libretto.LibLatLong(IndiceRif).NomePtoRil = idRiferimentoPresenteGPS
                        Libretto.LibLatLong(IndiceRif).DescrPtoRil = "Origine sistema[VRS]"
                        Libretto.LibLatLong(IndiceRif).CodePtoRil = "VRS"
                        Libretto.LibLatLong(IndiceRif).HAnt = 0
                        Libretto.LibLatLong(IndiceRif).LatPtoRil = LatPtoRil
                        Libretto.LibLatLong(IndiceRif).LongPtoRil = LongPtoRil
                        Libretto.LibLatLong(IndiceRif).HEllPtoRil = HEllPtoRil
                        Libretto.LibLatLong(IndiceRif).Matrice = "0,0,0,0,0,0"
                        Libretto.TipoTrasfGPS = 1
                    End If
                    ' The reference position is also kept in Param1 to Param3, with Param4 set to
                    ' 1, FusoUTM 0 and RifGPS 0.
                    Libretto.Param1 = LatPtoRil
                    Libretto.Param2 = LongPtoRil
                    Libretto.Param3 = HEllPtoRil
                    Libretto.Param4 = 1
                    Libretto.FusoUTM = 0
                    Libretto.RifGPS = 0
                ' A named grid system (code 2) sets TipoTrasfGPS 2 with RifGPS 1. Gauss-Boaga
                ' (code 3) sets TipoTrasfGPS 3 with RifGPS 0.
                Case 2
                    Libretto.TipoTrasfGPS = 2
                    Libretto.RifGPS = 1
                Case 3
                    Libretto.TipoTrasfGPS = 3
                    Libretto.RifGPS = 0
                Case Else
                    Libretto.TipoTrasfGPS = 0
            End Select
            ' Only the geoid height type (4) is passed on. Every other value gives 0.
            Select Case TipoAlti
                Case 1
                    Libretto.TipoAltiGPS = 0
                Case 4
                    Libretto.TipoAltiGPS = 4
                Case Else
                    Libretto.TipoAltiGPS = 0
            End Select
        Else
            Libretto.TipoTrasfGPS = 0
        End If

        ' The reader is closed only on this path. The Catch above returns without reaching it.
        Rdr.Close()
        Rdr.Dispose()

        'Nessun punto importato
        If Not OpPuntiXPad.Checked Then
            ' With OpPuntiXPad off, the XYZ list is emptied and its counter reset, so those points
            ' neither count toward the check below nor reach Libretto.
            IdCoor = 0
            ReDim Libretto.LibXYZ(0)
        End If

        ' The import fails when all five record counters are 0. Levelling entries and drawing
        ' entities are not counted, so a file holding only those is rejected.
        If IndiceStaz = 0 And indiceGPS = 0 And indiceBaseline = 0 And IndiceRif = 0 And IdCoor = 0 Then
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Rit = False
            Return Rit
        Else
            ' After a successful import the post-processing runs in this order: optional removal
            ' of duplicate GPS measurements, SistemaPuntiLatLongSuBase, EliminaInquadramentiDoppi,
            ' then AggiungiVRS.
            If OpElimDoppie.Checked Then EliminaMisureGpsDoppie()
            SistemaPuntiLatLongSuBase()
            EliminaInquadramentiDoppi()
            AggiungiVRS()

            ' The old drawing file is deleted first, so one from a previous import cannot remain
            ' when this import saves no entities.
            If File.Exists(ThpTempDir & "\cadstrum.tdl") Then File.Delete(ThpTempDir & "\cadstrum.tdl")
            ' The drawing file is written only when OpEntCAD is checked and at least one entity
            ' was read.
            If OpEntCAD.Checked And NumIndiceEnt > 0 Then MemorizzaFileCAD(ThpTempDir & "\cadstrum.tdl")

            Rit = True
        End If

        Return Rit

    End Function
#End Region

End Class
