' Reads a Trimble/Zeiss M5 text file line by line into the shared Libretto record, using fixed
' character columns (1-based, as Mid counts). TI/TG lines only update the current target and
' instrument heights. PI lines with a station name open or extend a station and add one observed
' point. PI lines without a station name can add a coordinate point. The heights persist from line
' to line, so each observation takes the last values read before it. The function returns True
' only if at least one station or coordinate point was stored.
Imports System.IO
Imports Language

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

#Region "Importazione strumentale Trimble/Zeiss M5"
    Private Function Importa_TrimbleZeiss_M5(ByVal FileStrum As String) As Boolean
        ' Running counts for each Libretto list; each list is indexed from 1 and slot 0 is left
        ' unused. In the shown code only TpsTmp and XyzTmp are ever incremented, so the final
        ' success test depends on them alone.
        Dim TpsTmp As Short = 0,
            GPSTmp As Short = 0,
            LivellTmp As Short = 0,
            XyzTmp As Short = 0,
            InqTmp As Short = 0,
            Contapti As Short

        Dim appDescr As String

        ' Name of the station currently being filled. A PI line opens a new station only when its
        ' name differs from this, so a station that reappears after another gets a second entry.
        Dim DescStaz As String = ""

        Dim TitoloLib As String

        ' Last target height (hp or th label) and instrument height (hs or ih label) seen in a
        ' TI/TG line. Both start at 0 until such a line is read.
        Dim hPrm As Single
        Dim hSci As Single

        Dim appDistX As Double
        Dim TgZ As Double

        ' Resets every list to a single unused slot 0 so that nothing from an earlier import
        ' survives.
        ReDim Libretto.LibStaz(0)
        ReDim Libretto.LibGPS(0)
        ReDim Libretto.LibAllin(0)
        ReDim Libretto.LibLatLong(0)
        ReDim Libretto.LibLivell(0)
        ReDim Libretto.LibXYZ(0)
        ReDim Libretto.Inquadramenti(0)
        TitoloLib = "Trimble/Zeiss M5"

        Dim rigaAttuale As String
        Dim n As StreamReader = New StreamReader(FileStrum, GetFileEncoding(FileStrum))
        Try

            '------------------------------------------------------------------------------------------------------
            While Not n.EndOfStream

                ' Every record has the same layout: type at column 18, station name at 22 (5
                ' chars), point name at 28 (5 chars), code at 34 (15 chars), then three
                ' label/value blocks whose 2-char labels sit at 50, 73 and 96 and whose 12-char
                ' values start 4 columns later.
                rigaAttuale = n.ReadLine   ' read line as string

                'cerca solo le righe TI (target) o TG che contengono altezze
                If Mid(rigaAttuale, 18, 2) = "TI" Or Mid(rigaAttuale, 18, 2) = "TG" Then
                    ' Any of the three blocks may carry a height. Val reads the leading number
                    ' with a period as decimal separator and gives 0 for blank text.
                    If Mid(rigaAttuale, 50, 2) = "hp" Then hPrm = Val(Trim(Mid(rigaAttuale, 54, 12)))
                    If Mid(rigaAttuale, 50, 2) = "hs" Then hSci = Val(Trim(Mid(rigaAttuale, 54, 12)))
                    If Mid(rigaAttuale, 50, 2) = "th" Then hPrm = Val(Trim(Mid(rigaAttuale, 54, 12)))
                    If Mid(rigaAttuale, 50, 2) = "ih" Then hSci = Val(Trim(Mid(rigaAttuale, 54, 12)))
                    If Mid(rigaAttuale, 73, 2) = "hp" Then hPrm = Val(Trim(Mid(rigaAttuale, 77, 12)))
                    If Mid(rigaAttuale, 73, 2) = "hs" Then hSci = Val(Trim(Mid(rigaAttuale, 77, 12)))
                    If Mid(rigaAttuale, 73, 2) = "th" Then hPrm = Val(Trim(Mid(rigaAttuale, 77, 12)))
                    If Mid(rigaAttuale, 73, 2) = "ih" Then hSci = Val(Trim(Mid(rigaAttuale, 77, 12)))
                    If Mid(rigaAttuale, 96, 2) = "hp" Then hPrm = Val(Trim(Mid(rigaAttuale, 100, 12)))
                    If Mid(rigaAttuale, 96, 2) = "hs" Then hSci = Val(Trim(Mid(rigaAttuale, 100, 12)))
                    If Mid(rigaAttuale, 96, 2) = "th" Then hPrm = Val(Trim(Mid(rigaAttuale, 100, 12)))
                    If Mid(rigaAttuale, 96, 2) = "ih" Then hSci = Val(Trim(Mid(rigaAttuale, 100, 12)))
                    GoTo GiroCerca
                End If

                'cerca solo le righe PI che contengono giùnti
                If Mid(rigaAttuale, 18, 2) = "PI" Then GoTo PiCerca
                ' Lines of any other type are skipped.
                GoTo GiroCerca

PiCerca:

                'inizializza le stazioni del convergente
                appDescr = Trim(Mid(rigaAttuale, 22, 5))
                'Rimuove gli 0 
                appDescr = Replace(appDescr, "0", " ")
                ' Replacing zeros with spaces, left-trimming, then turning spaces back into zeros
                ' removes only the leading zeros. For example "00120" becomes "120", and "000"
                ' becomes empty. A space inside the name would also turn into a zero.
                appDescr = LTrim(appDescr)
                appDescr = Replace(appDescr, " ", "0")
                ' A PI line whose station name is empty or all zeros is not an observation and is
                ' checked as a possible coordinate record instead.
                If appDescr = "" Then GoTo TmpCerca
                If appDescr <> DescStaz Then
                    'Definizione stazione
                    TpsTmp = TpsTmp + 1
                    Contapti = 0
                    ReDim Preserve Libretto.LibStaz(TpsTmp)
                    ' A new station starts with its point arrays holding only the unused slot 0,
                    ' and its height is the instrument height current at that moment.
                    ReDim Preserve Libretto.LibStaz(TpsTmp).NomePtoRil(Contapti)
                    Libretto.LibStaz(TpsTmp).NomeStaz = appDescr
                    Libretto.LibStaz(TpsTmp).HStaz = hSci
                    Libretto.LibStaz(TpsTmp).DescrStaz = "stazione"
                    DescStaz = appDescr
                End If
                'Punto del convergente
                appDescr = Trim(Mid(rigaAttuale, 28, 5))
                'Rimuove gli 0 
                appDescr = Replace(appDescr, "0", " ")
                appDescr = LTrim(appDescr)
                appDescr = Replace(appDescr, " ", "0")

                ' A blank point name ends the line after any station change, so no point is added.
                If appDescr = "" Then GoTo GiroCerca
                Contapti = Contapti + 1
                ' All seven parallel point arrays are grown together so that one index addresses
                ' the same point in each of them.
                ReDim Preserve Libretto.LibStaz(TpsTmp).NomePtoRil(Contapti)
                ReDim Preserve Libretto.LibStaz(TpsTmp).AzimPtoRil(Contapti)
                ReDim Preserve Libretto.LibStaz(TpsTmp).ZenPtoRil(Contapti)
                ReDim Preserve Libretto.LibStaz(TpsTmp).HPrPtoRil(Contapti)
                ReDim Preserve Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti)
                ReDim Preserve Libretto.LibStaz(TpsTmp).DescrPtoRil(Contapti)
                ReDim Preserve Libretto.LibStaz(TpsTmp).CodePtoRil(Contapti)
                Libretto.LibStaz(TpsTmp).NomePtoRil(Contapti) = appDescr
                appDescr = Trim(Mid(rigaAttuale, 34, 15))   'e' il codice punto
                ' A blank point code is stored as "nn".
                If appDescr = "" Then appDescr = "nn"
                Libretto.LibStaz(TpsTmp).CodePtoRil(Contapti) = appDescr
                Libretto.LibStaz(TpsTmp).HPrPtoRil(Contapti) = hPrm
                ' Each of the three blocks is decoded independently and in order 50, 73, 96, so a
                ' later block with the same label overwrites an earlier one. Values are stored as
                ' read, with no unit conversion.
                Select Case Trim(Mid(rigaAttuale, 50, 2))
                    Case "SD", "HD"
                        Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti) = Val(Trim(Mid(rigaAttuale, 54, 12)))
                    Case "Hz"
                        Libretto.LibStaz(TpsTmp).AzimPtoRil(Contapti) = Val(Trim(Mid(rigaAttuale, 54, 12)))
                    Case "V1"
                        Libretto.LibStaz(TpsTmp).ZenPtoRil(Contapti) = Val(Trim(Mid(rigaAttuale, 54, 12)))
                    Case "h"
                        ' Label "h" is a height difference. It is corrected by the heights, held
                        ' briefly in ZenPtoRil, and then turned into a slope distance and a zenith
                        ' angle in gon. Worked example: a corrected difference of 1 with a stored
                        ' distance of 10 gives atan(0.1) ≈ 0.0997 rad, a distance of 10/cos ≈
                        ' 10.05, and a zenith of (π/2 − 0.0997)·200/π ≈ 93.65 gon.
                        Libretto.LibStaz(TpsTmp).ZenPtoRil(Contapti) = Val(Trim(Mid(rigaAttuale, 54, 12))) - hSci + hPrm
                        'trasformo il dislivello in zenitale
                        appDistX = Libretto.LibStaz(TpsTmp).ZenPtoRil(Contapti)
                        ' The distance used here is whatever an earlier block of this same line
                        ' stored. If no earlier block stored one, it is 0, the angle is taken as
                        ' π/2, the distance stays 0 and the zenith becomes 0 gon.
                        If Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti) <> 0 Then
                            TgZ = Math.Atan(appDistX / Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti))
                        Else
                            TgZ = Math.PI / 2
                        End If
                        'Aggiusta la dist.
                        If TgZ <> Math.PI / 2 Then
                            Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti) = Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti) / Math.Cos(TgZ)
                        End If
                        'Angolo in zenie
                        TgZ = Math.PI / 2 - TgZ
                        Libretto.LibStaz(TpsTmp).ZenPtoRil(Contapti) = TgZ * 200 / Math.PI
                End Select
                Select Case Trim(Mid(rigaAttuale, 73, 2))
                    Case "SD", "HD"
                        Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti) = Val(Trim(Mid(rigaAttuale, 77, 12)))
                    Case "Hz"
                        Libretto.LibStaz(TpsTmp).AzimPtoRil(Contapti) = Val(Trim(Mid(rigaAttuale, 77, 12)))
                    Case "V1"
                        Libretto.LibStaz(TpsTmp).ZenPtoRil(Contapti) = Val(Trim(Mid(rigaAttuale, 77, 12)))
                    Case "h"
                        ' Same height-difference handling as in the first block, here using the
                        ' value at column 77.
                        Libretto.LibStaz(TpsTmp).ZenPtoRil(Contapti) = Val(Trim(Mid(rigaAttuale, 77, 12))) - hSci + hPrm
                        'trasformo il dislivello in zenitale
                        appDistX = Libretto.LibStaz(TpsTmp).ZenPtoRil(Contapti)
                        If Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti) <> 0 Then
                            TgZ = Math.Atan(appDistX / Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti))
                        Else
                            TgZ = Math.PI / 2
                        End If
                        'Aggiusta la dist.
                        If TgZ <> Math.PI / 2 Then
                            Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti) = Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti) / Math.Cos(TgZ)
                        End If
                        'Angolo in zenie
                        TgZ = Math.PI / 2 - TgZ
                        Libretto.LibStaz(TpsTmp).ZenPtoRil(Contapti) = TgZ * 200 / Math.PI
                End Select

                Select Case Trim(Mid(rigaAttuale, 96, 2))
                    Case "SD", "HD"
                        Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti) = Val(Trim(Mid(rigaAttuale, 100, 12)))
                    Case "Hz"
                        Libretto.LibStaz(TpsTmp).AzimPtoRil(Contapti) = Val(Trim(Mid(rigaAttuale, 100, 12)))
                    Case "V1"
                        Libretto.LibStaz(TpsTmp).ZenPtoRil(Contapti) = Val(Trim(Mid(rigaAttuale, 100, 12)))
                    Case "h"
                        ' Same handling again for the third block's value at column 100.
                        Libretto.LibStaz(TpsTmp).ZenPtoRil(Contapti) = Val(Trim(Mid(rigaAttuale, 100, 12))) - hSci + hPrm
                        'trasformo il dislivello in zenitale
                        appDistX = Libretto.LibStaz(TpsTmp).ZenPtoRil(Contapti)
                        If Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti) <> 0 Then
                            TgZ = Math.Atan(appDistX / Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti))
                        Else
                            TgZ = Math.PI / 2
                        End If
                        'Aggiusta la dist.
                        If TgZ <> Math.PI / 2 Then
                            Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti) = Libretto.LibStaz(TpsTmp).DistPtoRil(Contapti) / Math.Cos(TgZ)
                        End If
                        'Angolo in zenie
                        TgZ = Math.PI / 2 - TgZ
                        Libretto.LibStaz(TpsTmp).ZenPtoRil(Contapti) = TgZ * 200 / Math.PI
                End Select
                GoTo GiroCerca
TmpCerca:
                ' A station-less PI line counts as a coordinate record only when its third label
                ' is "Z". The three block values are then read as x, y and z.
                appDescr = Trim(Mid(rigaAttuale, 96, 2))
                If appDescr = "Z" Then GoTo OrizCerca
                GoTo GiroCerca

OrizCerca:

                appDescr = Trim(Mid(rigaAttuale, 28, 5))

                ' Coordinate points are kept only when the OpAgg1 option is checked. Their point
                ' name keeps its leading zeros, unlike observed points, and their code is the
                ' description in upper case.
                If appDescr <> "" And OpAgg1.Checked = True Then
                    XyzTmp = XyzTmp + 1
                    ReDim Preserve Libretto.LibXYZ(XyzTmp)
                    Libretto.LibXYZ(XyzTmp).NomePtoRil = appDescr
                    Libretto.LibXYZ(XyzTmp).PosPtoRil.x = Val(Trim(Mid(rigaAttuale, 54, 12)))
                    Libretto.LibXYZ(XyzTmp).PosPtoRil.y = Val(Trim(Mid(rigaAttuale, 77, 12)))
                    Libretto.LibXYZ(XyzTmp).PosPtoRil.z = Val(Trim(Mid(rigaAttuale, 100, 12)))
                    Libretto.LibXYZ(XyzTmp).DescrPtoRil = Trim(Mid(rigaAttuale, 34, 15))
                    Libretto.LibXYZ(XyzTmp).CodePtoRil = Trim(Mid(rigaAttuale, 34, 15)).ToUpper
                End If

GiroCerca:
            End While

        Catch ex As Exception
            ' On any exception the reader is closed and False is returned. Whatever was already
            ' added to Libretto stays in place, and the title and timestamp are not set.
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("Errore imprevisto nell'importazione ", striLingua, "TabMsg") & ex.Message, Lingue.ModGlobalTranslate.TradGlob.Traduci("Attenzione", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            n.Close()
            Return False
        End Try

        Libretto.Titolo = TitoloLib
        Libretto.Annotazioni = "Importazione Trimble/Zeiss M5"
        ' The import timestamp is the current local time, formatted as day/month/year
        ' hours:minutes.
        Libretto.DataOra = Format(Now, "dd/MM/yyyy HH:mm")


        n.Close()
        n.Dispose()

        ' A file that yields no station and no coordinate point is reported as invalid, even
        ' though it was read without error.
        If TpsTmp = 0 And GPSTmp = 0 And LivellTmp = 0 And XyzTmp = 0 And InqTmp = 0 Then
            MessageBox.Show(Lingue.ModGlobalTranslate.TradGlob.Traduci("File non valido, importazione fallita.", striLingua, "TabMsg"), Lingue.ModGlobalTranslate.TradGlob.Traduci("Importazione file strumentale", striLingua, "TabMsg"), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        Else
            Return True
        End If
    End Function
#End Region
End Class
