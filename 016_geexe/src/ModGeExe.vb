Imports System.Globalization
Imports System.IO
''' <summary>
''' ge_exe.exe, started by 021_MappeInternet (cls_mappe.CoordFromGoogleEarth) with one argument
''' "1~FileGrid~FileOut": shows frm_CoordGoog over the Google Earth view and, unless cancelled, writes
''' latitude, longitude (degrees) and ellipsoidal height (quota + EGM2008 undulation from FileGrid), one a line.
''' </summary>
Module ModGeExe
    Private StrEstr() As String
    Private GridEGM2008(,) As Single
    Private OrigLatEGM2008 As Double
    Private OrigLongEGM2008 As Double
    Private Const EGM2008_sampling As Double = 0.0005817764173314432

    Sub Main(ByVal args() As String)
        ' Only the last argument is used, as the caller passes one quoted string.
        If args IsNot Nothing AndAlso args.Length > 0 AndAlso estrai("~", args(args.Length - 1).Trim) >= 3 AndAlso StrEstr(0) = "1" Then
            CoordinateGE(StrEstr(1), StrEstr(2))
        Else
            Console.WriteLine("Parametri di comando non validi...")
        End If
    End Sub

    Private Function estrai(ByVal cr As String, ByVal StriTot As String) As Short
        Dim delimStr(0) As String
        delimStr(0) = cr
        StrEstr = StriTot.Split(delimStr, System.StringSplitOptions.None)
        estrai = StrEstr.GetUpperBound(0) + 1
    End Function

    Private Sub CoordinateGE(ByVal FileGrid As String, ByVal FileOut As String)
        Dim FormCoord As New frm_CoordGoog
        Dim QtEll As Double
        Dim FuoriGriglia As Boolean
        FormCoord.ShowDialog()
        If Not FormCoord.Annulla Then
            ' Outside the grid, or without it, the height above sea level is written.
            QtEll = FormCoord.Quota
            If File.Exists(FileGrid) AndAlso CaricaGrigliaEGM2008(FileGrid) Then
                Dim N As Single = OndulazioneEGM2008(FormCoord.Latitudine * Math.PI / 180, FormCoord.Longitudine * Math.PI / 180, FuoriGriglia)
                If Not FuoriGriglia Then QtEll += N
            End If
            Using sw As New StreamWriter(FileOut, False, Text.Encoding.Default)
                sw.WriteLine(FormCoord.Latitudine.ToString(CultureInfo.InvariantCulture))
                sw.WriteLine(FormCoord.Longitudine.ToString(CultureInfo.InvariantCulture))
                sw.WriteLine(QtEll.ToString("0.000", CultureInfo.InvariantCulture))
            End Using
        End If
        FormCoord.Close()
        FormCoord.Dispose()
    End Sub

    ''' <summary>
    ''' The grid file holds the row count, the column count, the origin latitude and longitude in radians,
    ''' then one value per line, all columns of row 1 first (the format 018 and 021 read).
    ''' </summary>
    Private Function CaricaGrigliaEGM2008(ByVal FileGridEGM As String) As Boolean
        Dim i, j As Integer
        Using FiLetGrid As New StreamReader(FileGridEGM, Text.Encoding.Default)
            i = Convert.ToInt32(FiLetGrid.ReadLine)
            j = Convert.ToInt32(FiLetGrid.ReadLine)
            ReDim GridEGM2008(i, j)
            OrigLatEGM2008 = Val(FiLetGrid.ReadLine)
            OrigLongEGM2008 = Val(FiLetGrid.ReadLine)
            For i = 1 To GridEGM2008.GetUpperBound(0)
                For j = 1 To GridEGM2008.GetUpperBound(1)
                    GridEGM2008(i, j) = Val(FiLetGrid.ReadLine)
                Next j
            Next i
        End Using
        Return True
    End Function

    ''' <summary>Bilinear interpolation of the geoid grid at a point in radians; OutGrid is set outside it.</summary>
    Private Function OndulazioneEGM2008(ByVal LatRad As Double, ByVal LongRad As Double, ByRef OutGrid As Boolean) As Single
        Dim r As Integer = Math.Floor((LatRad - OrigLatEGM2008) / EGM2008_sampling) + 1
        Dim c As Integer = Math.Floor((LongRad - OrigLongEGM2008) / EGM2008_sampling) + 1
        ' The cell's far corners (r + 1, c + 1) must lie in the grid too.
        If r < 1 Or c < 1 Or r >= GridEGM2008.GetUpperBound(0) Or c >= GridEGM2008.GetUpperBound(1) Then
            OutGrid = True
            Return 0
        End If
        Dim dLon = (LongRad - (OrigLongEGM2008 + (c - 1) * EGM2008_sampling)) / EGM2008_sampling
        Dim dLat = (LatRad - (OrigLatEGM2008 + (r - 1) * EGM2008_sampling)) / EGM2008_sampling
        Return GridEGM2008(r, c) * (1 - dLon) * (1 - dLat) + GridEGM2008(r, c + 1) * dLon * (1 - dLat) +
               GridEGM2008(r + 1, c) * (1 - dLon) * dLat + GridEGM2008(r + 1, c + 1) * dLon * dLat
    End Function
End Module
