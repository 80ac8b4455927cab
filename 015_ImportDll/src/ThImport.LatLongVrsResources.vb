' Manages the point data held in the shared Libretto structure. It collapses lat/long survey
' points that share a name into one entry, ensures a "[VRS]" tag appears in at least one point
' description, and links resource file names to GPS points by ID. Those file names can then be
' saved to a side file. A separate helper turns "R,G,B" theme settings into colours. Libretto's
' arrays are walked from index 1, and index 0 is not treated as a point.
Imports System.IO
Imports System.Text
Imports TH_Database
Imports ImportNez
Imports System.Math
Imports TH_Import
Imports ioFile
Imports ImportDll.clsLBD
Imports MediaDevices
Imports ConfigLib
Imports Newtonsoft.Json
Imports System.Net.Mail
Imports Ionic.Zip
Imports CloseExcel

Partial Public Class ThImport
    Inherits System.Windows.Forms.Form

    'DICHIARAZIONI LOCALI DELLE STRUTTURE DATI

    Private Sub EliminaPuntiDoppiLatLong(PuntiTilt() As String)
        'Subroutine di eliminazione punti doppi
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim PtoCaricato As Boolean
        Dim Cont As Integer = 0
        Dim MaxPtoR As Integer = 500
        ' Collects the surviving points from index 1 upward and grows in steps of 500. Index 0
        ' keeps a default record, which is later copied into Libretto.LibLatLong(0).
        Dim LibPtiRil(MaxPtoR) As LibrettoLatLong

        ' Stops one short of the end because each point is compared only with later ones. The last
        ' point is handled after the loop.
        For i = 1 To Libretto.LibLatLong.GetUpperBound(0) - 1
            'controllo nella prima metà del libretto i ptiril
            For k = 1 To Cont
                ' Only the first occurrence of a name is processed. For example, with names A, B,
                ' A, the second A is skipped here when i reaches it.
                If Libretto.LibLatLong(i).NomePtoRil = LibPtiRil(k).NomePtoRil Then GoTo NextPto
            Next
            PtoCaricato = False
            ' Only the first later point with the same name is paired with point i. Any further
            ' repeats are dropped because the name is already stored.
            For j = i + 1 To Libretto.LibLatLong.GetUpperBound(0)
                If Libretto.LibLatLong(i).NomePtoRil = Libretto.LibLatLong(j).NomePtoRil Then
                    'trovato pto doppio
                    PtoCaricato = True
                    Cont = Cont + 1
                    If Cont > MaxPtoR Then
                        MaxPtoR = MaxPtoR + 500
                        ReDim Preserve LibPtiRil(MaxPtoR)
                    End If
                    ' For a tilt point, the first record is kept but takes its latitude, longitude
                    ' and ellipsoid height from the later duplicate, and its antenna height is set
                    ' to 0. Any other point keeps the first record as is.
                    If SiPuntoTilt(PuntiTilt, Libretto.LibLatLong(i).NomePtoRil) Then
                        'attribuzione al primo delle coord del secondo
                        LibPtiRil(Cont) = Libretto.LibLatLong(i)
                        LibPtiRil(Cont).LatPtoRil = Libretto.LibLatLong(j).LatPtoRil
                        LibPtiRil(Cont).LongPtoRil = Libretto.LibLatLong(j).LongPtoRil
                        LibPtiRil(Cont).HEllPtoRil = Libretto.LibLatLong(j).HEllPtoRil
                        LibPtiRil(Cont).HAnt = 0
                    Else
                        LibPtiRil(Cont) = Libretto.LibLatLong(i)
                    End If
                    Exit For
                End If
            Next
            If PtoCaricato = False Then
                'non è stato trovato doppio
                'se non era stato già caricato lo carico   
                For k = 1 To Cont
                    If Libretto.LibLatLong(i).NomePtoRil = LibPtiRil(k).NomePtoRil Then
                        GoTo NextPto
                    End If
                Next
                Cont = Cont + 1
                If Cont > MaxPtoR Then
                    MaxPtoR = MaxPtoR + 500
                    ReDim Preserve LibPtiRil(MaxPtoR)
                End If
                LibPtiRil(Cont) = Libretto.LibLatLong(i)
            End If
NextPto:
        Next
        'controlla anche l'ultimo
        Dim UltimoPto As Integer = Libretto.LibLatLong.GetUpperBound(0)
        Dim PtoCar As Boolean = False
        For k = 1 To Cont
            If Libretto.LibLatLong(UltimoPto).NomePtoRil = LibPtiRil(k).NomePtoRil Then
                PtoCar = True
                Exit For
            End If
        Next
        If PtoCar = False Then
            Cont = Cont + 1
            If Cont > MaxPtoR Then
                MaxPtoR = MaxPtoR + 500
                ReDim Preserve LibPtiRil(MaxPtoR)
            End If
            LibPtiRil(Cont) = Libretto.LibLatLong(UltimoPto)
        End If

        ' The list is trimmed to the points kept, and Libretto.LibLatLong is resized to the same
        ' bound. Array.Copy then overwrites it, including index 0.
        ReDim Preserve LibPtiRil(Cont)
        'ridimensiono Libretto.LibLatLong pari a cont 
        ReDim Preserve Libretto.LibLatLong(Cont)

        Array.Copy(LibPtiRil, Libretto.LibLatLong, Cont + 1)
    End Sub

    Private Function SiPuntoTilt(ByVal PuntiTilt() As String, ByVal NomeP As String) As Boolean
        Dim i As Integer
        ' Uses a linear scan that starts at 1, so a name at PuntiTilt(0) never counts as a tilt
        ' point.
        For i = 1 To PuntiTilt.GetUpperBound(0)
            If PuntiTilt(i) = NomeP Then
                SiPuntoTilt = True
                Exit Function
            End If
        Next
        SiPuntoTilt = False
    End Function
    Private Function GetColorTheme(ByVal TypeC As Int16) As Color
        Try
            Dim t As String
            Select Case TypeC
                Case 1
                    t = ConfigManager.GetSetting("ClrSfondoWin", "218,222,230")
                Case 2
                    t = ConfigManager.GetSetting("ClrSfondoTb", "47,57,71")
                Case 3
                    t = ConfigManager.GetSetting("ClrSfondoLbl", "47,57,71")
                Case 4
                    t = ConfigManager.GetSetting("ClrTextLbl", "255,255,255")
                Case 5
                    t = ConfigManager.GetSetting("ClrTema", "67,151,29")
                Case 6
                    t = ConfigManager.GetSetting("ClrTemaScuro", "49,111,21")
                Case 7
                    t = ConfigManager.GetSetting("ClrScuro", "24,25,28")
                Case Else
                    t = "0,0,0"
            End Select
            ' Parses "R,G,B" by the first and last comma. For "67,151,29", the first comma is at
            ' 2, so R=67. G is the 3 characters after it, giving 151. B is the rest, giving 29.
            t = t.Trim
            Dim z As Int16 = CInt(t.Substring(0, t.IndexOf(",")))
            Dim x As Int16 = CInt(t.Substring(t.IndexOf(",") + 1, t.LastIndexOf(",") - t.IndexOf(",") - 1))
            Dim y As Int16 = CInt(t.Substring(t.LastIndexOf(",") + 1))
            Return Color.FromArgb(z, x, y)
        Catch ex As Exception
            Return Color.Gray
        End Try
    End Function
    Private Function VerificaPresenzaVRS() As Boolean
        Dim i As Int16
        Dim j As Int16
        'ciclo gps
        For i = 1 To Libretto.LibGPS.GetUpperBound(0)
            ' Looks only at stations with a name and points with a name. Matching on "[VRS]" is
            ' case-insensitive because the description is upper-cased first.
            If Libretto.LibGPS(i).NomeStaz.ToUpper <> "" Then
                For j = 1 To Libretto.LibGPS(i).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(i).NomePtoRil(j) <> "" Then
                        If Libretto.LibGPS(i).DescrPtoRil(j).ToUpper.IndexOf("[VRS]") >= 0 Then Return True
                    End If
                Next j
            End If
        Next i
        'ciclo ril
        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(i).NomePtoRil <> "" Then
                If Libretto.LibLatLong(i).DescrPtoRil.ToUpper.IndexOf("[VRS]") >= 0 Then Return True
            End If
        Next

        Return False
    End Function
    Private Sub AggiungiVRS()
        ' The tag is added only when no description already has it. It goes to just the first
        ' named point found, checking GPS points before lat/long points.
        If VerificaPresenzaVRS() = True Then Return
        Dim i As Int16
        Dim j As Int16
        'ciclo gps
        For i = 1 To Libretto.LibGPS.GetUpperBound(0)
            If Libretto.LibGPS(i).NomeStaz.ToUpper <> "" Then
                For j = 1 To Libretto.LibGPS(i).NomePtoRil.GetUpperBound(0)
                    If Libretto.LibGPS(i).NomePtoRil(j) <> "" Then
                        ' Describes a write into the array element itself, so the change stays in
                        ' Libretto.
                        Libretto.LibGPS(i).DescrPtoRil(j) = Libretto.LibGPS(i).DescrPtoRil(j) & "[VRS]"
                        Return
                    End If
                Next j
            End If
        Next i
        'ciclo ril
        For i = 1 To Libretto.LibLatLong.GetUpperBound(0)
            If Libretto.LibLatLong(i).NomePtoRil <> "" Then
                Libretto.LibLatLong(i).DescrPtoRil = Libretto.LibLatLong(i).DescrPtoRil & "[VRS]"
                Return
            End If
        Next

    End Sub

    Private Sub AssociaRisorsaConID(ByRef PuntiGPS() As PuntoGPS, ByVal IdPto As String, ByVal StriRes As String)
        ' Reduces a path with either "\" or "/" separators to its file name. For example,
        ' "dir\sub/foto.jpg" becomes "foto.jpg".
        If Not StriRes.LastIndexOf("\") < 0 Then StriRes = StriRes.Substring(StriRes.LastIndexOf("\") + 1)
        If Not StriRes.LastIndexOf("/") < 0 Then StriRes = StriRes.Substring(StriRes.LastIndexOf("/") + 1)

        Dim i As Int16
        For i = 1 To PuntiGPS.GetUpperBound(0)
            ' Every point with a matching PtoId1 gets the resource, not only the first one.
            If PuntiGPS(i).PtoId1 = IdPto Then
                PuntiGPS(i).Risorsa = StriRes
            End If
        Next i

    End Sub
    Private Sub MemorizzaFileRisorse(ByVal PuntiGPS() As PuntoGPS, ByVal FileRes As String)
        Dim i As Short
        Dim memorizzato As Boolean = False

        ' Overwrites FileRes using the system default encoding. Each line holds the point name and
        ' its resource, separated by Chr(1).
        Using DatoreRes As New StreamWriter(FileRes, False, System.Text.Encoding.Default)

            For i = 1 To PuntiGPS.GetUpperBound(0)
                ' Points with a Nothing or blank resource are skipped and do not count toward
                ' memorizzato.
                If Not IsNothing(PuntiGPS(i).Risorsa) Then
                    If PuntiGPS(i).Risorsa.Trim <> "" Then
                        DatoreRes.WriteLine(PuntiGPS(i).Nome & Chr(1) & PuntiGPS(i).Risorsa)
                        memorizzato = True
                    End If
                End If
            Next i

            DatoreRes.Close()
        End Using

        'se non ho risorse cancello il file
        If memorizzato = False Then
            If File.Exists(FileRes) Then
                File.Delete(FileRes)
            End If
        End If

    End Sub

End Class
