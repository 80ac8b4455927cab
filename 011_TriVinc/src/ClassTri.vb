Imports System.Windows.Forms

Public Class ClassTri

    ''' <summary>
    ''' Directed pair of point indices; Triangola and the constraint routines compare edges in both
    ''' directions to find the ones shared by two triangles.
    ''' </summary>
    Private Structure EDGE
        Dim p1 As Integer
        Dim p2 As Integer
    End Structure

    ''' <summary>
    ''' Three indices into the PuntiTri arrays; setting all three to 0 marks the triangle as removed
    ''' for Escludi_Triangoli, Triangoli_Out and the compaction loops in TriangolaPunti.
    ''' </summary>
    Private Structure Triangle
        Dim p1 As Integer
        Dim p2 As Integer
        Dim p3 As Integer
    End Structure

    Private Structure Co2D
        Dim X As Double
        Dim Y As Double
    End Structure
    Private Structure Co3D
        Dim X As Double
        Dim Y As Double
        Dim z As Double
    End Structure
    ''' <summary>
    ''' Pro holds the point rotated into the triangulation plane and drives every geometric test;
    ''' Real keeps the input coordinates and is used only for the output arrays and the log
    ''' messages.
    ''' </summary>
    Private Structure PuntiTri
        Dim Pro As Co2D
        Dim Real As Co3D
    End Structure
    ''' <summary>
    ''' Vertex list of one exclusion contour in projected coordinates, filled from index 1 and
    ''' passed to Inside.
    ''' </summary>
    Private Structure Contorni
        Dim vertex() As Co2D
    End Structure

    ''' <summary>
    ''' Tolerance from the constructor, used as a coordinate distance in coincidence tests, as the
    ''' minimum triangle area in the output filter, and as an angle in radians in Triangola_Vincolo
    ''' and in the side-offset tests.
    ''' </summary>
    Private teta As Double
    Private Const dec_coord As String = "0.000"
    ''' <summary>
    ''' Set by OrdinaPunti when duplicate points are found; TriangolaPunti and
    ''' PianoInterpolatorePunti read it, clear it and abandon their work.
    ''' </summary>
    Private annulla As Boolean
    ''' <summary>
    ''' Path of the text log; TriangolaPunti deletes any existing file and rewrites it on each call.
    ''' </summary>
    Public Property FileLog As String
    ''' <summary>
    ''' Set True by the constraint routines whenever a constraint could not be enforced cleanly;
    ''' this class never sets it back to False.
    ''' </summary>
    Public Property ErroreTri As Boolean
    ''' <summary>
    ''' Plane coefficients used when TipoPiano is 2, read by MaxPendenzaPiano as z = Cfp1·x + Cfp2·y
    ''' + Cfp3.
    ''' </summary>
    Public Property Cfp1 As Double
    Public Property Cfp2 As Double
    Public Property Cfp3 As Double

    ''' <summary>
    ''' Percentage from 0 to 100 for the current phase, while LabelInfo names the phase itself.
    ''' </summary>
    Public Event ProgBar(ByVal Progress As Short)
    Public Event LabelInfo(ByVal Info As String)

    ''' <summary>
    ''' Log writer shared by the constraint routines; it is open only during a TriangolaPunti call,
    ''' so those routines can only write from inside that call.
    ''' </summary>
    Private MyStream As System.IO.StreamWriter

    ''' <summary>
    ''' Toll becomes teta, so its size matters in several units at once: distance, area and angle.
    ''' </summary>
    Public Sub New(ByVal Toll As Double)
        teta = Toll
    End Sub

    ''' <summary>
    ''' Triangulates PtiX/PtiY/PtiZ (1-based) and writes triangle k to XTri, YTri, ZTri at entries
    ''' 3k-2, 3k-1 and 3k. IndiciVincoli lists point indices in blocks: first the Inclusione points
    ''' of the inclusion contour, then ArrayEsclusione(i) points per exclusion contour, then
    ''' ArrayVincoli(i) points per constraint line. SiDoppi = 0 enables duplicate removal and
    ''' checking, TipoPiano picks the projection plane, and a positive RappLati enables the
    ''' long-thin filter. Returns False when the inclusion contour has 1 or 2 points, when the run
    ''' is cancelled or when no triangle remains.
    ''' </summary>
    Public Function TriangolaPunti(ByVal PtiX As Double(), ByVal PtiY As Double(), _
                                   ByVal PtiZ As Double(), ByVal IndiciVincoli As Integer(), _
                                   ByVal Inclusione As Integer, _
                                   ByVal ArrayEsclusione() As Integer, _
                                   ByVal ArrayVincoli() As Integer, _
                                   ByRef XTri As Double(), ByRef YTri As Double(), ByRef ZTri As Double(), _
                                   ByVal SiDoppi As Short, _
                                   ByVal TipoPiano As Short, ByVal RappLati As Single, _
                                   ByVal AvvisoDoppi As Boolean) As Boolean

        Dim MyAreaTri As Double
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim MyContour As Contorni()
        Dim MyPtiTri As PuntiTri()
        Dim ntri_i As Integer
        Dim Param As Integer
        Dim Prog As Short
        Dim xnp As Double
        Dim ynp As Double
        Dim znp As Double
        Dim Baricentro As Co3D
        Dim Pti As Co2D()
        Dim PtiReal As Co2D()
        Dim nv As Integer
        Dim vrtx As Co2D()
        Dim b As Integer
        Dim v As Triangle()
        Dim f As Double
        Dim AzPend As Double

        ' An inclusion contour needs at least 3 points, while 0 means there is none; this check
        ' runs before the log file is touched.
        If Inclusione > 0 And Inclusione < 3 Then
            MessageBox.Show("Il contorno di inclusione deve essere formato da almeno 3 punti", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End If
        ' The log is recreated on every run so it only holds errors from this call.
        If System.IO.File.Exists(FileLog) = True Then
            System.IO.File.Delete(FileLog)
        End If
        MyStream = New System.IO.StreamWriter(FileLog, False)
        Try
        MyStream.WriteLine("ERRORI NELLA FORMAZIONE DEI TRIANGOLI")
        MyStream.WriteLine("=====================================")
        ' Static buffer reused across calls: entries 1 to 3 hold a triangle and entry 4 repeats
        ' entry 1 so the area loop can walk the closed outline.
        Static PtTri As Co3D() = New Co3D(4) {}
        '-Segnala inizio triangolazione -
        RaiseEvent LabelInfo("Controlli preliminari ...")

        ' Exactly three points (upper bound 3 with index 0 unused) skip triangulation and are
        ' written as a single triangle.
        If PtiX.GetUpperBound(0) = 3 Then ' solo un triangolo

            ntri_i = 1
            ReDim XTri(ntri_i * 3), YTri(ntri_i * 3), ZTri(ntri_i * 3)
            '- Segnala fase memorizz triangoli -
            RaiseEvent LabelInfo("Memorizza triangoli ...")
            ' -------------------------------
            ' memorizza le coordinate dei punti da triangolare
            PtTri(1).X = PtiX(1)
            PtTri(1).Y = PtiY(1)
            PtTri(1).z = PtiZ(1)
            PtTri(2).X = PtiX(2)
            PtTri(2).Y = PtiY(2)
            PtTri(2).z = PtiZ(2)
            PtTri(3).X = PtiX(3)
            PtTri(3).Y = PtiY(3)
            PtTri(3).z = PtiZ(3)
            'ordinamento punti in horario
            PtTri(4).X = PtiX(1)
            PtTri(4).Y = PtiY(1)
            PtTri(4).z = PtiZ(1)
            'calcolo area
            MyAreaTri = 0
            ' Summing (x2 - x1)(y1 + y2)/2 over the closed edges gives a signed area that is
            ' positive for clockwise order with Y upward: (0,0),(0,1),(1,0) gives 0 + 0.5 + 0 =
            ' 0.5.
            For i = 1 To 3
                MyAreaTri = MyAreaTri + (PtTri(i + 1).X - PtTri(i).X) * (PtTri(i).Y + PtTri(i + 1).Y) / 2
            Next
            If MyAreaTri >= 0 Then
                'memorizza direttamente gli elementi per eliminare 4A punto
                XTri(1) = PtiX(1) : YTri(1) = PtiY(1) : ZTri(1) = PtiZ(1)
                XTri(2) = PtiX(2) : YTri(2) = PtiY(2) : ZTri(2) = PtiZ(2)
                XTri(3) = PtiX(3) : YTri(3) = PtiY(3) : ZTri(3) = PtiZ(3)

            End If
            ' A negative sum means counterclockwise input, so points 2 and 3 are swapped to store
            ' the triangle clockwise, as the general path does.
            If MyAreaTri < 0 Then
                'memorizza direttamente gli elementi per eliminare 4A punto in orizzontale
                XTri(1) = PtiX(1) : YTri(1) = PtiY(1) : ZTri(1) = PtiZ(1)
                XTri(2) = PtiX(3) : YTri(2) = PtiY(3) : ZTri(2) = PtiZ(3)
                XTri(3) = PtiX(2) : YTri(3) = PtiY(2) : ZTri(3) = PtiZ(2)
            End If
            'verifica che sia un triangolo con area > toll
            '    e che il lato x-y non sia >= toll
            Dim mylatox, mylatoy, mylatoz, miab As Double
            ' Side lengths are measured in 3D, so the area test below uses the real surface area
            ' rather than the projected one.
            mylatox = Math.Sqrt(Math.Pow(XTri(2) - XTri(1), 2) + Math.Pow(YTri(2) - YTri(1), 2) + Math.Pow(ZTri(2) - ZTri(1), 2))
            mylatoy = Math.Sqrt(Math.Pow(XTri(3) - XTri(2), 2) + Math.Pow(YTri(3) - YTri(2), 2) + Math.Pow(ZTri(3) - ZTri(2), 2))
            mylatoz = Math.Sqrt(Math.Pow(XTri(1) - XTri(3), 2) + Math.Pow(YTri(1) - YTri(3), 2) + Math.Pow(ZTri(1) - ZTri(3), 2))
            ' Heron's formula in product form: sides 3, 4 and 5 give sqrt(12·6·4·2)/4 =
            ' sqrt(576)/4 = 6.
            miab = Math.Sqrt((mylatox + mylatoy + mylatoz) * (-mylatox + mylatoy + mylatoz) * (mylatox - mylatoy + mylatoz) * (mylatox + mylatoy - mylatoz)) / 4
            vrtx = Nothing : PtiReal = Nothing : v = Nothing : MyContour = Nothing
            Pti = Nothing : MyPtiTri = Nothing

            MyStream.Close()
            MyStream.Dispose()

            ' A triangle whose area is below teta is discarded by shrinking the outputs to upper
            ' bound 0, yet the call still returns True.
            If miab < teta Then
                ntri_i = 0
                ReDim XTri(ntri_i), YTri(ntri_i), ZTri(ntri_i)
                Return True
            Else
                Return True
            End If

        End If

        '-------------------------------------------------------------
        Select Case TipoPiano
            ' TipoPiano 0 keeps all plane coefficients at zero, so MaxPendenzaPiano reports no
            ' slope and the projection only translates to the barycentre. 1 fits a least-squares
            ' plane and 2 takes Cfp1 to Cfp3. Any other value leaves both the coefficients and the
            ' barycentre at zero.
            Case 0 'orizzontale
                xnp = 0 : ynp = 0 : znp = 0


                Call CalcolaBaricentroPunti(PtiX, PtiY, PtiZ, Baricentro)
            Case 1 'piano interpolatore
                PianoInterpolatorePunti(PtiX, PtiY, PtiZ, xnp, ynp, znp, Baricentro)
            Case 2
                xnp = Cfp1 : ynp = Cfp2 : znp = Cfp3
                Call CalcolaBaricentroPunti(PtiX, PtiY, PtiZ, Baricentro)

        End Select

        ' nv counts the input points; EliminaPuntiDoppiProiez may lower it, and Triangola uses it
        ' to tell real points from the three super-triangle points appended after them.
        nv = PtiX.GetUpperBound(0)


        Dim myDip As Single
        ' The plane's percent slope and azimuth set the rotation: tetaX is the arctangent of
        ' slope/100 and tetaZ is minus the azimuth. With c1 = 0 and c2 = 0.1, MaxPendenzaPiano
        ' returns slope -10 and azimuth π, so tetaX = atan(-0.1) and tetaZ = -π.
        MaxPendenzaPiano(xnp, ynp, znp, AzPend, myDip)

        'calcola le trasformazioni rotazioni
        'rotazione intorno agli assi x,y,z
        'la simbologia corrisponde a quella scelta 
        'nella definizione del sistema a man destra
        'La simbologie si relaziona al sistema cartografico a man sinistra come segue:
        'rotaz. attorno all'asse x :  terna destrorsa   <-->  terna manosinistrorsa ROLL
        'rotaz. attorno all'asse y :  terna destrorsa   <-->  terna manosinistrorsa PITCH
        'rotaz. attorno all'asse z :  terna manodestrorsa   <-->  terna manosinistrorsa YAW
        Dim tetaX As Double = Math.Atan(myDip / 100)
        Dim tetaY As Double = 0
        Dim tetaZ As Double = -AzPend
        ' Sines and cosines are computed once and passed to RuotaPuntoTriSuXY for every point;
        ' tetaY is zero, so the Y rotation leaves coordinates unchanged.
        Dim SinRotX As Double = Math.Sin(tetaX)
        Dim CosRotX As Double = Math.Cos(tetaX)
        Dim SinRotY As Double = Math.Sin(tetaY)
        Dim CosRotY As Double = Math.Cos(tetaY)
        Dim SinRotZ As Double = Math.Sin(tetaZ)
        Dim CosRotZ As Double = Math.Cos(tetaZ)

        ' MyPtiTri follows the input indexing, so IndiciVincoli addresses it directly until
        ' OrdinaPunti reorders it.
        ReDim MyPtiTri(nv)

        For i = 1 To nv
            'Memorizza i punti in un array ridimensionato
            MyPtiTri(i).Real.X = PtiX(i) : MyPtiTri(i).Real.Y = PtiY(i) : MyPtiTri(i).Real.z = PtiZ(i)

            'ruota punti sul piano di triangolazione
            RuotaPuntoTriSuXY(Baricentro, CosRotX, CosRotY, CosRotZ, SinRotX, SinRotY, SinRotZ, PtiX(i), PtiY(i), PtiZ(i), MyPtiTri(i).Pro.X, MyPtiTri(i).Pro.Y)

        Next

        ' Duplicate removal compacts MyPtiTri, lowers nv and remaps IndiciVincoli, so it must run
        ' before the contour and constraint coordinates are read below.
        If SiDoppi = 0 Then
            '-------------------------------
            Call EliminaPuntiDoppiProiez(MyPtiTri, IndiciVincoli, nv, AvvisoDoppi)
        End If


        ' Inclusion polygon in projected coordinates, used later by Triangoli_Out and by Triangola
        ' to skip constraints with an endpoint outside it.
        ReDim Pti(Inclusione)

        For i = 1 To Inclusione
            Pti(i).X = MyPtiTri(IndiciVincoli(i)).Pro.X
            Pti(i).Y = MyPtiTri(IndiciVincoli(i)).Pro.Y

        Next
        ' b counts constraint endpoints: each segment fills vrtx(b-1) and vrtx(b), and both arrays
        ' grow by 500 when b passes Param.
        b = 0
        Param = 500
        ReDim vrtx(Param), PtiReal(Param)
        ' Consecutive inclusion points become segments, so Inclusione points give Inclusione - 1
        ' segments; with 4 points the pairs (1,2), (2,3), (3,4) leave b = 6. Coordinates rather
        ' than indices are stored because OrdinaPunti later reorders MyPtiTri.
        For i = 1 To Inclusione - 1
            b += 2
            If b > Param Then
                Param += 500
                ReDim Preserve vrtx(Param), PtiReal(Param)
            End If
            vrtx(b - 1).X = MyPtiTri(IndiciVincoli(i)).Pro.X : vrtx(b - 1).Y = MyPtiTri(IndiciVincoli(i)).Pro.Y
            vrtx(b).X = MyPtiTri(IndiciVincoli(i + 1)).Pro.X : vrtx(b).Y = MyPtiTri(IndiciVincoli(i + 1)).Pro.Y
            ' PtiReal keeps the input X and Y of the same endpoints, used only in the log
            ' messages.
            PtiReal(b - 1).X = MyPtiTri(IndiciVincoli(i)).Real.X : PtiReal(b - 1).Y = MyPtiTri(IndiciVincoli(i)).Real.Y
            PtiReal(b).X = MyPtiTri(IndiciVincoli(i + 1)).Real.X : PtiReal(b).Y = MyPtiTri(IndiciVincoli(i + 1)).Real.Y
        Next
        ' k walks IndiciVincoli after the inclusion block. An exclusion contour of n points uses n
        ' consecutive entries and gives n - 1 segments: with Inclusione = 4 and a 5-point contour,
        ' entries 5 to 9 give segments (5,6) to (8,9) and k ends at 9.
        k = Inclusione
        ReDim MyContour(0)
        For i = 1 To ArrayEsclusione.GetUpperBound(0)
            ReDim Preserve MyContour(i)
            ' The contour's own vertex list has one slot per point; the inner loop stores only
            ' each segment's start, so the last vertex is written after it.
            ReDim Preserve MyContour(i).vertex(ArrayEsclusione(i))
            For j = 1 To ArrayEsclusione(i) - 1
                k += 1
                b += 2
                If b > Param Then
                    Param += 500
                    ReDim Preserve vrtx(Param), PtiReal(Param)
                End If
                vrtx(b - 1).X = MyPtiTri(IndiciVincoli(k)).Pro.X : vrtx(b - 1).Y = MyPtiTri(IndiciVincoli(k)).Pro.Y
                vrtx(b).X = MyPtiTri(IndiciVincoli(k + 1)).Pro.X : vrtx(b).Y = MyPtiTri(IndiciVincoli(k + 1)).Pro.Y
                PtiReal(b - 1).X = MyPtiTri(IndiciVincoli(k)).Real.X : PtiReal(b - 1).Y = MyPtiTri(IndiciVincoli(k)).Real.Y
                PtiReal(b).X = MyPtiTri(IndiciVincoli(k + 1)).Real.X : PtiReal(b).Y = MyPtiTri(IndiciVincoli(k + 1)).Real.Y
                MyContour(i).vertex(j).X = MyPtiTri(IndiciVincoli(k)).Pro.X : MyContour(i).vertex(j).Y = MyPtiTri(IndiciVincoli(k)).Pro.Y
            Next
            k += 1
            MyContour(i).vertex(ArrayEsclusione(i)).X = MyPtiTri(IndiciVincoli(k)).Pro.X : MyContour(i).vertex(ArrayEsclusione(i)).Y = MyPtiTri(IndiciVincoli(k)).Pro.Y
        Next
        '-------------------------------
        For i = 1 To UBound(ArrayVincoli)
            ' Constraint lines consume IndiciVincoli the same way as exclusion contours but add
            ' only segments, not polygons.
            For j = 1 To ArrayVincoli(i) - 1
                k += 1
                b += 2
                If b > Param Then
                    Param += 500
                    ReDim Preserve vrtx(Param), PtiReal(Param)
                End If
                vrtx(b - 1).X = MyPtiTri(IndiciVincoli(k)).Pro.X : vrtx(b - 1).Y = MyPtiTri(IndiciVincoli(k)).Pro.Y
                vrtx(b).X = MyPtiTri(IndiciVincoli(k + 1)).Pro.X : vrtx(b).Y = MyPtiTri(IndiciVincoli(k + 1)).Pro.Y
                PtiReal(b - 1).X = MyPtiTri(IndiciVincoli(k)).Real.X : PtiReal(b - 1).Y = MyPtiTri(IndiciVincoli(k)).Real.Y
                PtiReal(b).X = MyPtiTri(IndiciVincoli(k + 1)).Real.X : PtiReal(b).Y = MyPtiTri(IndiciVincoli(k + 1)).Real.Y
            Next
            k += 1
        Next
        ' Trims both arrays to exactly b entries, which Triangola halves to get the segment count.
        ReDim Preserve vrtx(b), PtiReal(b)

        ' v starts empty; Triangola fills it, and its upper bound becomes the triangle count.
        ReDim v(0)

        ' Passed ByRef down the chain, MyPtiTri comes back sorted by projected X and extended by
        ' three super-triangle points, and the indices in v refer to this new order.
        Call OrdinaPunti(MyPtiTri, nv, vrtx, PtiReal, b, Pti, v, SiDoppi)

        ' annulla is set when OrdinaPunti finds duplicate points; it is cleared here so the next
        ' call starts fresh.
        If annulla Then
            annulla = False
            MyStream.Close()
            MyStream.Dispose()

            Return False

        End If
        ' Triangola trims v to its triangle count, so its upper bound is that count.
        ntri_i = UBound(v)
        If ntri_i = 0 Then
            MyStream.Close()
            MyStream.Dispose()
            Return False

        End If

        ' Each exclusion contour zeroes the triangles whose centroid lies strictly inside it.
        For k = 1 To MyContour.GetUpperBound(0)
            Prog = CShort((k / MyContour.GetUpperBound(0)) * 100)
            RaiseEvent ProgBar(Prog)
            Call Escludi_Triangoli(v, ntri_i, MyContour(k).vertex, MyPtiTri)

        Next
        ' Triangles whose centroid lies outside the inclusion polygon are zeroed too, and every
        ' zeroed triangle is then removed.
        If Inclusione > 0 Then
            Call Triangoli_Out(v, ntri_i, Pti, MyPtiTri)
            k = 0
            ' Swap-with-last removal: the last triangle is copied into the zeroed slot and k steps
            ' back so the moved triangle is tested; the loop ends when k reaches the shrinking
            ' count.
            Do
                k += 1
                If v(k).p1 = 0 Or v(k).p2 = 0 Or v(k).p3 = 0 Then
                    v(k) = v(ntri_i)
                    k -= 1 : ntri_i -= 1
                End If
            Loop Until k >= ntri_i
            ReDim Preserve v(ntri_i)
        End If

        If ntri_i = 0 Then
            MyStream.Close()
            MyStream.Dispose()
            Return False
        End If


        ' Each triangle takes three consecutive slots from index 1, and slot 0 stays unused.
        ReDim XTri(ntri_i * 3), YTri(ntri_i * 3), ZTri(ntri_i * 3)

        '- Segnala fase memorizz triangoli -
        RaiseEvent LabelInfo("Memorizza triangoli ...")
        ' -------------------------------
        k = 0
        ' Vertices are taken from Real, so the output is in input coordinates even though the mesh
        ' was built in the projected plane.
        Do
            k += 1
            ' memorizza le coordinate dei punti da triangolare
            PtTri(1).X = MyPtiTri(v(k).p1).Real.X : PtTri(1).Y = MyPtiTri(v(k).p1).Real.Y
            PtTri(2).X = MyPtiTri(v(k).p2).Real.X : PtTri(2).Y = MyPtiTri(v(k).p2).Real.Y
            PtTri(3).X = MyPtiTri(v(k).p3).Real.X : PtTri(3).Y = MyPtiTri(v(k).p3).Real.Y

            'ordinamento punti in horario
            PtTri(4).X = MyPtiTri(v(k).p1).Real.X : PtTri(4).Y = MyPtiTri(v(k).p1).Real.Y
            'calcolo area

            f = 0
            For i = 1 To 3
                f = f + (PtTri(i + 1).X - PtTri(i).X) * (PtTri(i).Y + PtTri(i + 1).Y) / 2

            Next
            ' Same orientation rule as the three-point case: a non-negative sum keeps p1, p2, p3
            ' (clockwise in real XY), otherwise p2 and p3 are swapped. The offset points of
            ' TriangoloIpotenusaEsterna fall outside their triangle only with this order.
            If f >= 0 Then

                'memorizza direttamente gli elementi
                XTri(k * 3 - 2) = MyPtiTri(v(k).p1).Real.X : YTri(k * 3 - 2) = MyPtiTri(v(k).p1).Real.Y : ZTri(k * 3 - 2) = MyPtiTri(v(k).p1).Real.z
                XTri(k * 3 - 1) = MyPtiTri(v(k).p2).Real.X : YTri(k * 3 - 1) = MyPtiTri(v(k).p2).Real.Y : ZTri(k * 3 - 1) = MyPtiTri(v(k).p2).Real.z
                XTri(k * 3) = MyPtiTri(v(k).p3).Real.X : YTri(k * 3) = MyPtiTri(v(k).p3).Real.Y : ZTri(k * 3) = MyPtiTri(v(k).p3).Real.z
            End If

            If f < 0 Then
                'memorizza direttamente gli elementi per eliminare 4A punto 'e considerare tri orientato in orizzontale
                XTri(k * 3 - 2) = MyPtiTri(v(k).p1).Real.X : YTri(k * 3 - 2) = MyPtiTri(v(k).p1).Real.Y : ZTri(k * 3 - 2) = MyPtiTri(v(k).p1).Real.z
                XTri(k * 3 - 1) = MyPtiTri(v(k).p3).Real.X : YTri(k * 3 - 1) = MyPtiTri(v(k).p3).Real.Y : ZTri(k * 3 - 1) = MyPtiTri(v(k).p3).Real.z
                XTri(k * 3) = MyPtiTri(v(k).p2).Real.X : YTri(k * 3) = MyPtiTri(v(k).p2).Real.Y : ZTri(k * 3) = MyPtiTri(v(k).p2).Real.z

            End If
        Loop Until k >= ntri_i

        'elimina triangoli con area inferiore alla tolleranza
        k = 0
        ' Drops triangles whose 3D Heron area is below teta, using the same swap-with-last
        ' removal, so slivers of nearly collinear points end here.
        Do

            k += 1

            Dim a1, b1, c1 As Double
            a1 = Math.Sqrt((XTri(k * 3 - 1) - XTri(k * 3 - 2)) ^ 2 + (YTri(k * 3 - 1) - YTri(k * 3 - 2)) ^ 2 + (ZTri(k * 3 - 1) - ZTri(k * 3 - 2)) ^ 2)
            b1 = Math.Sqrt((XTri(k * 3) - XTri(k * 3 - 1)) ^ 2 + (YTri(k * 3) - YTri(k * 3 - 1)) ^ 2 + (ZTri(k * 3) - ZTri(k * 3 - 1)) ^ 2)
            c1 = Math.Sqrt((XTri(k * 3 - 2) - XTri(k * 3)) ^ 2 + (YTri(k * 3 - 2) - YTri(k * 3)) ^ 2 + (ZTri(k * 3 - 2) - ZTri(k * 3)) ^ 2)

            If (Math.Sqrt(((a1 + b1 + c1) * (-a1 + b1 + c1) * (a1 - b1 + c1) * (a1 + b1 - c1)))) / 4 < teta Then
                XTri(k * 3 - 2) = XTri(ntri_i * 3 - 2) : YTri(k * 3 - 2) = YTri(ntri_i * 3 - 2) : ZTri(k * 3 - 2) = ZTri(ntri_i * 3 - 2)
                XTri(k * 3 - 1) = XTri(ntri_i * 3 - 1) : YTri(k * 3 - 1) = YTri(ntri_i * 3 - 1) : ZTri(k * 3 - 1) = ZTri(ntri_i * 3 - 1)
                XTri(k * 3) = XTri(ntri_i * 3) : YTri(k * 3) = YTri(ntri_i * 3) : ZTri(k * 3) = ZTri(ntri_i * 3)
                k -= 1 : ntri_i -= 1
            End If

        Loop Until k >= ntri_i


        ' Shrinks the outputs to the surviving triangles, because the long-thin filter scans them
        ' by upper bound.
        ReDim Preserve XTri(ntri_i * 3), YTri(ntri_i * 3), ZTri(ntri_i * 3)
        ' RappLati of zero or less disables the long-thin filter.
        If RappLati > 0 Then
            RaiseEvent LabelInfo("Elimina triangoli stretti ...")
            Dim siEliminatoTri As Boolean
            Dim iteraz As Integer = 0
            ' Up to six passes, as iteraz runs from 0 to 5; removing a boundary triangle can leave
            ' a neighbour's side on the boundary, and the loop stops early once a pass removes
            ' nothing.
            Do
                If ntri_i = 0 Then Exit Do
                'elimina triangoli con ipotenusa troppo esterna al dtm
                EliminaTriangoliLunghiStretti(XTri, YTri, ZTri, RappLati, siEliminatoTri)
                ' EliminaTriangoliLunghiStretti marks removed triangles by zeroing their
                ' coordinates; this loop compacts them with swap-with-last and the arrays are then
                ' trimmed.
                k = 0
                Do
                    k += 1
                    'Se la coordinata =0  allora triangolo eliminato
                    If XTri(k * 3 - 2) = 0 And YTri(k * 3 - 2) = 0 And ZTri(k * 3 - 2) = 0 And XTri(k * 3 - 1) = 0 And YTri(k * 3 - 1) = 0 And ZTri(k * 3) = 0 And XTri(k * 3) = 0 And YTri(k * 3) = 0 And ZTri(k * 3) = 0 Then

                        XTri(k * 3 - 2) = XTri(ntri_i * 3 - 2) : YTri(k * 3 - 2) = YTri(ntri_i * 3 - 2) : ZTri(k * 3 - 2) = ZTri(ntri_i * 3 - 2)
                        XTri(k * 3 - 1) = XTri(ntri_i * 3 - 1) : YTri(k * 3 - 1) = YTri(ntri_i * 3 - 1) : ZTri(k * 3 - 1) = ZTri(ntri_i * 3 - 1)
                        XTri(k * 3) = XTri(ntri_i * 3) : YTri(k * 3) = YTri(ntri_i * 3) : ZTri(k * 3) = ZTri(ntri_i * 3)
                        k -= 1 : ntri_i -= 1
                    End If
                Loop Until k >= ntri_i
                ReDim Preserve XTri(ntri_i * 3), YTri(ntri_i * 3), ZTri(ntri_i * 3)

                If siEliminatoTri = False Then
                    Exit Do
                End If
                iteraz += 1
            Loop Until iteraz > 5

        End If

        vrtx = Nothing : PtiReal = Nothing : v = Nothing : MyContour = Nothing
        Pti = Nothing : MyPtiTri = Nothing

        MyStream.Close()
        MyStream.Dispose()

        Return True

        Finally
            ' Runs on every exit, including the Return paths that already closed the writer and
            ' any exception, so the log file handle is released.
            MyStream.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Zeroes each live triangle whose centroid Inside reports as strictly inside the contour (loc
    ''' 4); a centroid on a vertex or side keeps the triangle. Triangles already zeroed are skipped,
    ''' so index 0 is never read as a point.
    ''' </summary>
    Private Sub Escludi_Triangoli(ByRef v() As Triangle, ByVal ntri_i As Integer, _
                                  ByVal vincoli() As Co2D, ByVal punti As PuntiTri())
        Dim FaceCenter As Co2D
        Dim i As Integer
        Dim napex As Integer = vincoli.GetUpperBound(0)
        Dim loc As Short

        For i = 1 To ntri_i

            If Not (v(i).p1 = 0 Or v(i).p2 = 0 Or v(i).p3 = 0) Then
                ' The centroid lies inside its own triangle, so this one point stands for the
                ' triangle in the contour test.
                FaceCenter.X = (punti(v(i).p1).Pro.X + punti(v(i).p2).Pro.X + punti(v(i).p3).Pro.X) / 3
                FaceCenter.Y = (punti(v(i).p1).Pro.Y + punti(v(i).p2).Pro.Y + punti(v(i).p3).Pro.Y) / 3

                Call Inside(vincoli, CShort(napex), FaceCenter.X, FaceCenter.Y, loc)
                If loc = 4 Then
                    v(i).p1 = 0 : v(i).p2 = 0 : v(i).p3 = 0
                End If
            End If

        Next
    End Sub
    ''' <summary>
    ''' Opposite test to Escludi_Triangoli: a triangle is zeroed when its centroid is outside the
    ''' inclusion polygon (loc 1), or when Inside returns 0 for a polygon with fewer than 3
    ''' vertices.
    ''' </summary>
    Private Sub Triangoli_Out(ByRef v() As Triangle, ByVal ntri_i As Integer, _
                                  ByVal vincoli() As Co2D, ByVal punti As PuntiTri())
        Dim FaceCenter As Co2D
        Dim i As Integer
        Dim napex As Integer = vincoli.GetUpperBound(0)
        Dim loc As Short

        For i = 1 To ntri_i

            If Not (v(i).p1 = 0 Or v(i).p2 = 0 Or v(i).p3 = 0) Then
                FaceCenter.X = (punti(v(i).p1).Pro.X + punti(v(i).p2).Pro.X + punti(v(i).p3).Pro.X) / 3
                FaceCenter.Y = (punti(v(i).p1).Pro.Y + punti(v(i).p2).Pro.Y + punti(v(i).p3).Pro.Y) / 3

                Call Inside(vincoli, CShort(napex), FaceCenter.X, FaceCenter.Y, loc)
                If loc <= 1 Then
                    v(i).p1 = 0 : v(i).p2 = 0 : v(i).p3 = 0
                End If
            End If

        Next
    End Sub


    ''' <summary>
    ''' With SiDoppi = 0 it first counts pairs of points closer than teta in both projected
    ''' coordinates and cancels the run if any exist. Then it sorts punti in place by projected X
    ''' ascending with an O(n²) exchange sort and hands over to Triangola. ip_tr is the count of
    ''' real points.
    ''' </summary>
    Private Sub OrdinaPunti(ByRef punti() As PuntiTri, ByRef ip_tr As Integer, ByRef vincoli() As Co2D, _
            ByRef VincoliReal() As Co2D, ByRef ip_vi As Integer, ByRef PtiInclusione() As Co2D, _
            ByRef v() As Triangle, ByRef SiDoppi As Short)

        Dim i As Integer
        Dim j As Integer
        Dim temp As PuntiTri
        Dim Prog As Short
        Dim pp As Integer
        If SiDoppi = 0 Then

            RaiseEvent LabelInfo("Verifica punti ...")

            pp = 0
            ' Every pair is compared, so n points cost n(n-1)/2 tests; pp counts pairs rather than
            ' points, so three coincident points give 3.
            For i = 1 To ip_tr - 1
                For j = i + 1 To ip_tr
                    If Math.Abs(punti(j).Pro.X - punti(i).Pro.X) < teta And Math.Abs(punti(j).Pro.Y - punti(i).Pro.Y) < teta Then
                        pp += 1
                    End If
                Next
                Prog = CShort((i / (ip_tr - 1)) * 100)
                RaiseEvent ProgBar(Prog)
            Next
            If pp > 0 Then
                MessageBox.Show("Punti doppi all'interno della triangolazione (" & pp.ToString.Trim & "). " & _
                                "Verificare all'interno del poligono da triangolare :" & vbCrLf & _
                                "1)  Punti topografici sovrapposti" & vbCrLf & _
                                "2) Polilinee sovrapposte a punti topografici" & vbCrLf & _
                                "3) Polilinee sovrapposte tra loro o con punti in comune" & vbCrLf & _
                                "4) Punti CAD sovrapposti a polilinee o punti topografici" & vbCrLf & _
                                "5) Polilinee con vertici tra loro sovrapposti" & vbCrLf & _
                                "(per individuare facilmente i punti sovrapposti utilizzare la seleziona rapida " & _
                                "dei punti topografici - tasto dx mouse)", _
                                "Attenzione", MessageBoxButtons.OK, _
                                MessageBoxIcon.Warning)

                ' Only the flag is set here; TriangolaPunti checks annulla after this returns and
                ' stops.
                annulla = True
                Exit Sub
            End If

        End If

        RaiseEvent LabelInfo("Ordina punti ...")
        'sequential ordering

        For i = 1 To ip_tr - 1
            ' Triangola's Complete test needs points in increasing projected X: once a
            ' circumcircle ends left of the current point, no later point can fall inside it.
            For j = i + 1 To ip_tr
                If punti(j).Pro.X < punti(i).Pro.X Then
                    temp = punti(i) : punti(i) = punti(j) : punti(j) = temp
                End If
            Next
            'Avanzamento progress bar
            Prog = CShort((i / (ip_tr - 1)) * 100)
            RaiseEvent ProgBar(Prog)
        Next

        Call Triangola(ip_tr, punti, vincoli, VincoliReal, ip_vi, PtiInclusione, v)

    End Sub

    ''' <summary>
    ''' Incremental circumcircle triangulation of the nv sorted points, followed by constraint
    ''' enforcement. Each point removes every triangle whose circumcircle contains it, keeps the
    ''' outline of the hole and joins each outline edge to the point. pxyz grows by three
    ''' super-triangle points, so the caller's array changes size; v receives the triangles with
    ''' upper bound equal to their count.
    ''' </summary>
    Private Sub Triangola(ByRef nv As Integer, ByRef pxyz() As PuntiTri, ByRef vincoli() As Co2D, _
            ByRef VincoliReal() As Co2D, ByRef ip_vi As Integer, ByRef ptiInclusione() As Co2D, ByRef v() As Triangle)
        Dim i As Integer
        Dim j As Integer
        Dim k As Short
        Dim n As Integer

        Dim maxpt As Integer = 1000
        ' e holds the edges of the current hole and Complete flags triangles no longer worth
        ' testing; e grows in steps of maxpt, v and Complete in steps of 1000.
        Dim e() As EDGE = New EDGE(maxpt) {}

        Dim Complete() As Boolean = New Boolean(maxpt) {}
        Dim p As Short
        Dim x, y As Double
        Dim xmin, ymin, xmax, ymax As Double
        Dim xmid, ymid, xcntr, ycntr, rd2 As Double
        Dim xp, yp, x2n, y2n, x3n, y3n As Double
        Dim ntri_i As Integer
        Dim nedge As Short
        Dim maxtri As Integer = 1000
        Dim tmp As Double

        ReDim Complete(maxpt) '	Inhibition flag array

        ReDim v(maxtri)   'Array triangles

        n = maxtri
        'Calculate range
        xmin = pxyz(1).Pro.X
        ' The bounding box of the projected points sizes the super-triangle.
        ymin = pxyz(1).Pro.Y
        xmax = xmin : ymax = ymin
        For i = 2 To nv
            If pxyz(i).Pro.X < xmin Then xmin = pxyz(i).Pro.X
            '-------------------------------
            If pxyz(i).Pro.X > xmax Then xmax = pxyz(i).Pro.X
            '-------------------------------
            If pxyz(i).Pro.Y < ymin Then ymin = pxyz(i).Pro.Y
            If pxyz(i).Pro.Y > ymax Then ymax = pxyz(i).Pro.Y
        Next
        '-------------------------------
        x = xmax - xmin
        y = ymax - ymin
        ' tmp is the larger of the two box extents.
        If x > y Then tmp = x Else tmp = y
        xmid = (xmax + xmin) / 2
        ymid = (ymax + ymin) / 2

        ' Three extra points at nv+1 to nv+3 form a triangle reaching 20 extents from the box
        ' centre. For X from 0 to 10 and Y from 0 to 4, tmp = 10 and the centre is (5,2), giving
        ' (-195,-198), (5,202) and (205,-198).
        ReDim Preserve pxyz(nv + 3)
        pxyz(nv + 1).Pro.X = xmid - 20 * tmp
        pxyz(nv + 1).Pro.Y = ymid - tmp * 20
        pxyz(nv + 2).Pro.X = xmid : pxyz(nv + 2).Pro.Y = ymid + tmp * 20
        pxyz(nv + 3).Pro.X = xmid + 20 * tmp
        pxyz(nv + 3).Pro.Y = ymid - tmp * 20


        'Create super-triangle
        v(1).p1 = nv + 1
        v(1).p2 = nv + 2
        v(1).p3 = nv + 3
        ' Complete(j) True means triangle j is complete and no longer tested.
        Complete(1) = False
        ntri_i = 1

        RaiseEvent LabelInfo("Triangola punti ...")

        ' ntri_i is the live triangle count; deleted triangles are overwritten by the last one, so
        ' v(1..ntri_i) stays compact.
        For i = 1 To nv                    'Include points in triangulation
            p = CShort((i / nv) * 100)
            RaiseEvent ProgBar(p)

            xp = pxyz(i).Pro.X : yp = pxyz(i).Pro.Y
            nedge = 0
            j = 0
            Do
                j = j + 1
                If Not Complete(j) Then

                    x2n = pxyz(v(j).p1).Pro.X : y2n = pxyz(v(j).p1).Pro.Y
                    x3n = pxyz(v(j).p2).Pro.X : y3n = pxyz(v(j).p2).Pro.Y
                    x = pxyz(v(j).p3).Pro.X : y = pxyz(v(j).p3).Pro.Y
                    ' Calc_Elem_Cerch returns the circumcentre and, in rd2, the radius itself
                    ' rather than its square.
                    Calc_Elem_Cerch(x2n, y2n, x3n, y3n, x, y, xcntr, ycntr, rd2)
                    ' Points arrive in increasing X, so a circle whose right edge xcntr + rd2 is
                    ' left of xp can never contain a later point and its triangle is marked
                    ' complete.
                    If xcntr + rd2 < xp Then Complete(j) = True
                    x = xcntr - xp
                    y = ycntr - yp
                    ' The point is inside the circumcircle: the triangle's three edges go to e and
                    ' the triangle is deleted by swapping in the last one, with j stepping back so
                    ' the swapped-in triangle is tested too.
                    If Math.Sqrt(x * x + y * y) < rd2 Then
                        ' e grows before the three writes so nedge + 3 stays in range.
                        If nedge + 3 > n Then
                            n = n + maxpt
                            ReDim Preserve e(n)
                        End If
                        e(nedge + 1).p1 = v(j).p1 : e(nedge + 1).p2 = v(j).p2
                        e(nedge + 2).p1 = v(j).p2 : e(nedge + 2).p2 = v(j).p3
                        e(nedge + 3).p1 = v(j).p3 : e(nedge + 3).p2 = v(j).p1
                        nedge = nedge + 3
                        v(j) = v(ntri_i) : Complete(j) = Complete(ntri_i)
                        j = j - 1 : ntri_i = ntri_i - 1
                    End If
                End If
            Loop Until j >= ntri_i
            ' An edge shared by two deleted triangles appears twice, in either direction, and both
            ' copies are zeroed, leaving only the hole's outline; for triangles (a,b,c) and
            ' (b,a,d) the edges a-b and b-a cancel.
            For j = 1 To nedge - 1                 'Delete rpt. edges
                For k = j + 1 To nedge
                    If e(j).p1 = e(k).p2 And e(j).p2 = e(k).p1 Then
                        e(j).p1 = 0 : e(j).p2 = 0
                        e(k).p1 = 0 : e(k).p2 = 0
                    End If
                    If e(j).p1 = e(k).p1 And e(j).p2 = e(k).p2 Then
                        e(j).p1 = 0 : e(j).p2 = 0
                        e(k).p1 = 0 : e(k).p2 = 0
                    End If
                Next

            Next
            ' Each remaining outline edge forms a new triangle with point i; v and Complete grow
            ' together in steps of 1000.
            For j = 1 To nedge
                If e(j).p1 <> 0 And e(j).p2 <> 0 Then
                    ntri_i = ntri_i + 1
                    If ntri_i > maxtri Then
                        maxtri = maxtri + 1000
                        ReDim Preserve v(maxtri), Complete(maxtri)
                    End If
                    v(ntri_i).p1 = e(j).p1
                    v(ntri_i).p2 = e(j).p2
                    v(ntri_i).p3 = i
                    Complete(ntri_i) = False
                End If
            Next
        Next
        '- Remove triangles with supertriangle vertices
        '- These are triangles which have a vertex number
        '- greater than nv
        j = 0
        ' Triangles touching any super-triangle point (index above nv) are removed with
        ' swap-with-last, leaving only triangles between real points.
        Do
            j = j + 1
            If v(j).p1 > nv Or v(j).p2 > nv Or _
                            v(j).p3 > nv Then
                v(j) = v(ntri_i) : j = j - 1 : ntri_i = ntri_i - 1
            End If
        Loop Until j >= ntri_i
        ' v is trimmed so UBound(v) equals the triangle count read by callers.
        ReDim Preserve v(ntri_i)

        e = Nothing : Complete = Nothing
        RaiseEvent LabelInfo("Controllo vincoli ...")

        Dim CollPoint As Boolean
        Dim a As Short


        ' ip_vi endpoints give ip_vi/2 segments, segment i being vincoli(2i-1) to vincoli(2i).
        For i = 1 To ip_vi / 2
            a = CShort(i / (ip_vi / 2) * 100)
            RaiseEvent ProgBar(a)
            '-------------------------------------
            CollPoint = False
            ' A segment with an endpoint outside the inclusion polygon (loc 1) is not enforced.
            ' Without an inclusion contour Inside returns 0 and every segment is processed;
            ' endpoints that are contour vertices return 2 and are processed too.
            Call Inside(ptiInclusione, CShort(ptiInclusione.GetUpperBound(0)), vincoli(i * 2 - 1).X, vincoli(i * 2 - 1).Y, p)

            If p = 1 Then
                'memorizza il dato e nn esegue controllo.
                CollPoint = True
            End If
            Call Inside(ptiInclusione, CShort(ptiInclusione.GetUpperBound(0)), vincoli(i * 2).X, vincoli(i * 2).Y, p)
            If p = 1 Then CollPoint = True

            If CollPoint = False Then
                x = Math.Abs(vincoli(i * 2).X - vincoli(i * 2 - 1).X)
                y = Math.Abs(vincoli(i * 2).Y - vincoli(i * 2 - 1).Y)
                ' The variant is chosen by the dominant direction so its side test uses a finite
                ' slope: dy/dx for mostly horizontal segments, dx/dy for mostly vertical ones.
                If x >= y Then
                    Call Sistema_Vincolo_Oriz(vincoli(i * 2 - 1), vincoli(i * 2), VincoliReal(i * 2 - 1), VincoliReal(i * 2), v, ntri_i, pxyz)
                Else

                    Call Sistema_Vincolo_Vert(vincoli(i * 2 - 1), vincoli(i * 2), VincoliReal(i * 2 - 1), VincoliReal(i * 2), v, ntri_i, pxyz)
                End If
            End If

        Next

        vincoli = Nothing : VincoliReal = Nothing

    End Sub

    ''' <summary>
    ''' Forces segment v1-v2 into the mesh when it is mostly horizontal. It gathers every triangle
    ''' the segment crosses, splits their points into those above and below the segment's line and
    ''' traces the outline of the removed region. Each side is then retriangulated with
    ''' Triangola_Vincolo, reusing the freed slots of v. v1Real and v2Real only feed the log
    ''' messages, and any failure is written to MyStream and sets ErroreTri.
    ''' </summary>
    Private Sub Sistema_Vincolo_Oriz(ByVal v1 As Co2D, ByVal v2 As Co2D, _
       ByVal v1Real As Co2D, ByVal v2Real As Co2D, ByRef v() As Triangle, ByRef ntri_i As Integer, _
       ByVal punti As PuntiTri())
        Dim i As Integer
        Dim ii As Integer
        Dim j As Short
        Dim jj As Short
        Dim jjj As Short
        Dim k As Short
        Dim kk As Short
        Dim myN As Integer
        Dim kkk As Short
        Dim s As Short
        Dim myv1, myv2 As Integer

        Dim myx As Double
        Dim mycoefang As Double

        'Caso normale, non può essere vert, dx <> 0 
        If v2.X - v1.X <> 0 Then
            mycoefang = (v2.Y - v1.Y) / (v2.X - v1.X)       'ang. coeff. retta
        Else
            ' The large value is used as the slope when dx is exactly zero.
            mycoefang = 9000000000.0#
        End If

        k = 0
        Dim ptri1, ptri2 As Short
        Dim tri_elim, pti_elim As Integer()
        Dim lati As EDGE()
        Dim xcgd, ycgd As Integer()
        Dim nod As Integer()
        Dim trinod As Co2D()
        Dim max_array As Integer
        Dim xtmp, ytmp As Double

        ' Each recorded triangle takes one slot in tri_elim, three in pti_elim and three in lati,
        ' as IntersezioneEsatta lays them out.
        max_array = 500
        ReDim tri_elim(max_array), pti_elim(3 * max_array), lati(3 * max_array)

        ' Each side of a triangle is tested separately, so a triangle crossed on two sides is
        ' recorded twice and deduplicated below. Capacity is checked before every call because
        ' each call may add one triangle.
        For i = 1 To ntri_i
            If k >= max_array Then
                max_array = max_array + 500
                ReDim Preserve tri_elim(max_array), pti_elim(3 * max_array), lati(3 * max_array)
            End If
            Call IntersezioneEsatta(i, v, punti(v(i).p1).Pro.X, punti(v(i).p1).Pro.Y, punti(v(i).p2).Pro.X, punti(v(i).p2).Pro.Y, _
                                    v1, v2, v1Real, v2Real, tri_elim, pti_elim, lati, jjj, k, kkk)

            If k >= max_array Then
                max_array = max_array + 500
                ReDim Preserve tri_elim(max_array), pti_elim(3 * max_array), lati(3 * max_array)
            End If
            Call IntersezioneEsatta(i, v, punti(v(i).p2).Pro.X, punti(v(i).p2).Pro.Y, punti(v(i).p3).Pro.X, punti(v(i).p3).Pro.Y, _
                                    v1, v2, v1Real, v2Real, tri_elim, pti_elim, lati, jjj, k, kkk)

            If k >= max_array Then
                max_array = max_array + 500
                ReDim Preserve tri_elim(max_array), pti_elim(3 * max_array), lati(3 * max_array)
            End If
            Call IntersezioneEsatta(i, v, punti(v(i).p3).Pro.X, punti(v(i).p3).Pro.Y, punti(v(i).p1).Pro.X, punti(v(i).p1).Pro.Y, _
                                    v1, v2, v1Real, v2Real, tri_elim, pti_elim, lati, jjj, k, kkk)

        Next

        ' k = 0 means no triangle side crosses the segment away from its endpoints, so the segment
        ' already lies on mesh edges and nothing changes.
        If k = 0 Then                       'No triangl. contain edge
        Else                                'Found at least one triangle
            ReDim Preserve tri_elim(k), pti_elim(3 * k), lati(3 * k)

            ' Removes duplicate point indices: on a match the last entry overwrites the duplicate,
            ' the count drops and the scan restarts from the top.
            Do
                For jj = 1 To jjj - 1                 'Remove rpt. points
                    For kk = jj + 1 To jjj
                        If pti_elim(kk) = pti_elim(jj) Then
                            pti_elim(jj) = pti_elim(jjj) : jjj = jjj - 1 : GoTo goback
                        End If
                    Next
                Next
                Exit Do
goback:
            Loop
            ' The same restart-on-match removal for triangle indices leaves k as the number of
            ' distinct removed triangles, which is the number of slots Triangola_Vincolo can
            ' refill.
            Do
                For j = 1 To k - 1
                    For kk = j + 1 To k
                        If tri_elim(kk) = tri_elim(j) Then
                            tri_elim(j) = tri_elim(k) : k = k - 1 : GoTo successiv
                        End If
                    Next
                Next
                Exit Do
successiv:
            Loop
            '-----------------------------------------------------------
            For i = 1 To jjj
                'Store index of vincooli(i*2-1) & vincooli(i*2)
                If System.Math.Abs(punti(pti_elim(i)).Pro.X - v1.X) < teta / 100 And _
                    System.Math.Abs(punti(pti_elim(i)).Pro.Y - v1.Y) < teta / 100 Then
                    ' Cavity points within teta/100 of the segment ends are taken out of the list
                    ' and kept as myv1 and myv2, because both sides need them as shared vertices.
                    myv1 = pti_elim(i) : pti_elim(i) = 0
                End If

                If System.Math.Abs(punti(pti_elim(i)).Pro.X - v2.X) < teta / 100 And _
                   System.Math.Abs(punti(pti_elim(i)).Pro.Y - v2.Y) < teta / 100 Then
                    myv2 = pti_elim(i) : pti_elim(i) = 0
                End If
            Next
            ' Compacts the zeros left by the endpoint extraction.
            Do
                For i = 1 To jjj

                    If pti_elim(i) = 0 Then
                        pti_elim(i) = pti_elim(jjj) : jjj = jjj - 1 : GoTo goback1
                    End If
                Next
                Exit Do
goback1:
            Loop
            '-----------------------------------------------------------
            ReDim xcgd(32000), ycgd(32000)
            ' Each side's list starts with the two segment endpoints at positions 1 and 2, ahead
            ' of that side's own points.
            ptri1 = 2 : ptri2 = 2
            xcgd(1) = myv1 : xcgd(2) = myv2
            ycgd(1) = myv1 : ycgd(2) = myv2
            For j = 1 To jjj
                ' myx is the line's Y at the point's X, y = m(x - x1) + y1; points above go to
                ' ycgd, points below to xcgd, and a point exactly on the line joins neither. With
                ' v1 (0,0), v2 (10,2), m = 0.2 and point (5,3), myx = 1, so the point is above.
                myx = (mycoefang * punti(pti_elim(j)).Pro.X) - (mycoefang * v1.X) + (v1.Y)
                If punti(pti_elim(j)).Pro.Y > myx Then
                    ptri2 = ptri2 + 1 : ycgd(ptri2) = pti_elim(j)
                End If
                If punti(pti_elim(j)).Pro.Y < myx Then
                    ptri1 = ptri1 + 1 : xcgd(ptri1) = pti_elim(j)
                End If
            Next

            ReDim Preserve ycgd(ptri2), xcgd(ptri1)

            ' Sides of removed triangles that cross the segment are interior to the cavity and are
            ' dropped; sides touching it only at v1 or v2 stay as outline.
            For j = 1 To kkk
                If Real_Intersection(punti(lati(j).p1).Pro.X, punti(lati(j).p1).Pro.Y, _
                                    punti(lati(j).p2).Pro.X, punti(lati(j).p2).Pro.Y, _
                                    v1.X, v1.Y, _
                                    v2.X, v2.Y, xtmp, ytmp) Then

                    If Not ((System.Math.Abs(xtmp - v1.X) < teta And System.Math.Abs(ytmp - v1.Y) < teta) Or _
                     (System.Math.Abs(xtmp - v2.X) < teta And System.Math.Abs(ytmp - v2.Y) < teta)) Then

                        lati(j).p1 = 0 : lati(j).p2 = 0
                    End If
                End If
            Next

            ' A side listed twice, in either direction, keeps only its first copy.
            For j = 1 To kkk - 1                 'Remove rpt. edges
                For jj = j + 1 To kkk
                    If lati(j).p1 = lati(jj).p1 And lati(j).p2 = lati(jj).p2 _
                                                Or _
                        lati(j).p1 = lati(jj).p2 And lati(j).p2 = lati(jj).p1 Then
                        lati(jj).p1 = 0 : lati(jj).p2 = 0
                    End If
                Next
            Next
            '-- Find continuous boundary segments
            myN = 1000
            ' nod builds a chain of point indices: it starts from the first surviving side, then
            ' repeatedly appends the far end of any unused side touching the last node, consuming
            ' that side.
            ReDim nod(myN)
            s = 2
            For j = 1 To kkk
                If lati(j).p1 <> 0 And lati(j).p2 <> 0 Then
                    nod(1) = lati(j).p1
                    nod(2) = lati(j).p2
                    lati(j).p1 = 0 : lati(j).p2 = 0
                    Exit For
                End If
            Next
find:
            For j = 1 To kkk
                If nod(s) = lati(j).p1 And lati(j).p1 <> 0 Then
                    s = s + 1
                    If s > myN Then
                        myN = myN + 1000
                        ReDim Preserve nod(myN)
                    End If
                    nod(s) = lati(j).p2
                    lati(j).p1 = 0 : lati(j).p2 = 0
                    GoTo find
                ElseIf nod(s) = lati(j).p2 And lati(j).p2 <> 0 Then
                    s = s + 1
                    If s > myN Then
                        myN = myN + 1000
                        ReDim Preserve nod(myN)
                    End If
                    nod(s) = lati(j).p1
                    lati(j).p1 = 0 : lati(j).p2 = 0
                    GoTo find
                End If
            Next
            ' An open chain means the last node leads nowhere: it is dropped and the search
            ' resumes from the node before it; if the chain empties, the constraint is logged as
            ' failed.
            If nod(1) <> nod(s) Then
                s = s - 1
                If s = 0 Then
                    MyStream.WriteLine("Errore in corrispondenza del vincolo che va dalle coordinate :" & vbCrLf & _
                                        "X = " & MyOutFormat(v1Real.X, dec_coord) & " ; Y = " & MyOutFormat(v1Real.Y, dec_coord) & _
                                        vbCrLf & "X = " & MyOutFormat(v2Real.X, dec_coord) & " ; Y = " & MyOutFormat(v2Real.Y, dec_coord) & vbCrLf & _
                                        "Controllare i triangoli vicini." & vbCrLf & _
                                        "Per eliminare l'errore dovrebbe essere sufficiente scomporre " & vbCrLf & _
                                        "il vincolo in 2 parti generando un nuovo trigonometrico (punto medio) - rif. 1")
                    ErroreTri = True
                    Exit Sub

                Else
                    GoTo find
                End If
            End If
            '- Save these points
            ReDim Preserve nod(s)
            ' The closed chain becomes the cavity polygon; Triangola_Vincolo keeps only candidate
            ' triangles whose centroid Inside finds strictly inside it.
            ReDim trinod(s)
            For ii = 1 To s
                trinod(ii).X = punti(nod(ii)).Pro.X : trinod(ii).Y = punti(nod(ii)).Pro.Y
            Next
            ' The above and below sides are filled in turn and share tri_elim, so freed slots are
            ' reused across both.
            Call Triangola_Vincolo(ycgd, ptri2, v, tri_elim, k, punti, trinod, s)
            Call Triangola_Vincolo(xcgd, ptri1, v, tri_elim, k, punti, trinod, s)
            '- Control
            For i = 1 To k
                ' A slot still nonzero was freed but never refilled, so the old triangle stays in
                ' v unchanged and the constraint is logged as failed.
                If tri_elim(i) <> 0 Then
                    MyStream.WriteLine("Errore in corrispondenza del vincolo che va dalle coordinate :" & vbCrLf & _
                "X = " & MyOutFormat(v1Real.X, dec_coord) & " ; Y = " & MyOutFormat(v1Real.Y, dec_coord) & _
                         vbCrLf & "X = " & MyOutFormat(v2Real.X, dec_coord) & " ; Y = " & MyOutFormat(v2Real.Y, dec_coord) & _
                         vbCrLf & "Controllare i triangoli vicini." & vbCrLf & _
                         "Per eliminare l'errore dovrebbe essere sufficiente scomporre " & vbCrLf & _
                         "il vincolo in 2 parti generando un nuovo trigonometrico (punto medio) - rif. 2")
                    ErroreTri = True

                    Exit Sub

                End If

            Next
        End If

    End Sub
    ''' <summary>
    ''' Counterpart of Sistema_Vincolo_Oriz for mostly vertical segments: the steps are the same,
    ''' with X and Y swapped in the slope and in the side test.
    ''' </summary>
    Private Sub Sistema_Vincolo_Vert(ByVal v1 As Co2D, ByVal v2 As Co2D, _
    ByVal v1Real As Co2D, ByVal v2Real As Co2D, ByRef v() As Triangle, ByRef ntri_i As Integer, _
    ByVal punti As PuntiTri())
        Dim i As Integer
        Dim ii As Integer
        Dim j As Short
        Dim jj As Short
        Dim jjj As Short
        Dim k As Short
        Dim kk As Short
        Dim myN As Integer
        Dim kkk As Short
        Dim s As Short
        Dim myv1, myv2 As Integer

        Dim myx As Double
        Dim mycoefang As Double

        'Caso normale, non può essere orizz, dy <> 0 
        If v2.Y - v1.Y <> 0 Then
            ' The slope here is dx/dy, and the large value is used when dy is exactly zero.
            mycoefang = (v2.X - v1.X) / (v2.Y - v1.Y)       'ang. coeff. retta
        Else
            mycoefang = 9000000000.0#
        End If

        k = 0
        Dim ptri1, ptri2 As Short
        Dim tri_elim, pti_elim As Integer()
        Dim lati As EDGE()
        Dim xcgd, ycgd As Integer()
        Dim nod As Integer()
        Dim trinod As Co2D()
        Dim max_array As Integer
        Dim xtmp, ytmp As Double

        max_array = 500
        ReDim tri_elim(max_array), pti_elim(3 * max_array), lati(3 * max_array)

        For i = 1 To ntri_i
            If k >= max_array Then
                max_array = max_array + 500
                ReDim Preserve tri_elim(max_array), pti_elim(3 * max_array), lati(3 * max_array)
            End If
            Call IntersezioneEsatta(i, v, punti(v(i).p1).Pro.X, punti(v(i).p1).Pro.Y, punti(v(i).p2).Pro.X, punti(v(i).p2).Pro.Y, _
                                    v1, v2, v1Real, v2Real, tri_elim, pti_elim, lati, jjj, k, kkk)

            If k >= max_array Then
                max_array = max_array + 500
                ReDim Preserve tri_elim(max_array), pti_elim(3 * max_array), lati(3 * max_array)
            End If
            Call IntersezioneEsatta(i, v, punti(v(i).p2).Pro.X, punti(v(i).p2).Pro.Y, punti(v(i).p3).Pro.X, punti(v(i).p3).Pro.Y, _
                                    v1, v2, v1Real, v2Real, tri_elim, pti_elim, lati, jjj, k, kkk)

            If k >= max_array Then
                max_array = max_array + 500
                ReDim Preserve tri_elim(max_array), pti_elim(3 * max_array), lati(3 * max_array)
            End If
            Call IntersezioneEsatta(i, v, punti(v(i).p3).Pro.X, punti(v(i).p3).Pro.Y, punti(v(i).p1).Pro.X, punti(v(i).p1).Pro.Y, _
                                    v1, v2, v1Real, v2Real, tri_elim, pti_elim, lati, jjj, k, kkk)

        Next

        If k = 0 Then                       'No triangl. contain edge
        Else                                'Found at least one triangle
            ReDim Preserve tri_elim(k), pti_elim(3 * k), lati(3 * k)

            Do
                For jj = 1 To jjj - 1                 'Remove rpt. points
                    For kk = jj + 1 To jjj
                        If pti_elim(kk) = pti_elim(jj) Then
                            pti_elim(jj) = pti_elim(jjj) : jjj = jjj - 1 : GoTo goback
                        End If
                    Next
                Next
                Exit Do
goback:
            Loop
            Do
                For j = 1 To k - 1
                    For kk = j + 1 To k
                        If tri_elim(kk) = tri_elim(j) Then
                            tri_elim(j) = tri_elim(k) : k = k - 1 : GoTo successiv
                        End If
                    Next
                Next
                Exit Do
successiv:
            Loop

            '-----------------------------------------------------------
            For i = 1 To jjj
                'Store index of vincooli(i*2-1) & vincooli(i*2)
                If System.Math.Abs(punti(pti_elim(i)).Pro.X - v1.X) < teta / 100 And _
                    System.Math.Abs(punti(pti_elim(i)).Pro.Y - v1.Y) < teta / 100 Then
                    myv1 = pti_elim(i) : pti_elim(i) = 0
                End If

                If System.Math.Abs(punti(pti_elim(i)).Pro.X - v2.X) < teta / 100 And _
                   System.Math.Abs(punti(pti_elim(i)).Pro.Y - v2.Y) < teta / 100 Then
                    myv2 = pti_elim(i) : pti_elim(i) = 0
                End If
            Next
            Do
                For i = 1 To jjj

                    If pti_elim(i) = 0 Then
                        pti_elim(i) = pti_elim(jjj) : jjj = jjj - 1 : GoTo goback1
                    End If
                Next
                Exit Do
goback1:
            Loop
            '-----------------------------------------------------------
            ReDim xcgd(32000), ycgd(32000)
            ptri1 = 2 : ptri2 = 2
            xcgd(1) = myv1 : xcgd(2) = myv2
            ycgd(1) = myv1 : ycgd(2) = myv2
            For j = 1 To jjj
                ' myx is the line's X at the point's Y, x = m(y - y1) + x1 with m = dx/dy; points
                ' to the right go to ycgd, points to the left to xcgd.
                myx = mycoefang * punti(pti_elim(j)).Pro.Y - mycoefang * v1.Y + v1.X
                If punti(pti_elim(j)).Pro.X > myx Then
                    ptri2 = ptri2 + 1 : ycgd(ptri2) = pti_elim(j)
                End If
                If punti(pti_elim(j)).Pro.X < myx Then
                    ptri1 = ptri1 + 1 : xcgd(ptri1) = pti_elim(j)
                End If
            Next

            ReDim Preserve ycgd(ptri2), xcgd(ptri1)

            For j = 1 To kkk
                If Real_Intersection(punti(lati(j).p1).Pro.X, punti(lati(j).p1).Pro.Y, _
                                    punti(lati(j).p2).Pro.X, punti(lati(j).p2).Pro.Y, _
                                    v1.X, v1.Y, _
                                    v2.X, v2.Y, xtmp, ytmp) Then

                    If Not ((System.Math.Abs(xtmp - v1.X) < teta And System.Math.Abs(ytmp - v1.Y) < teta) Or _
                     (System.Math.Abs(xtmp - v2.X) < teta And System.Math.Abs(ytmp - v2.Y) < teta)) Then

                        lati(j).p1 = 0 : lati(j).p2 = 0
                    End If
                End If
            Next

            For j = 1 To kkk - 1                 'Remove rpt. edges
                For jj = j + 1 To kkk
                    If lati(j).p1 = lati(jj).p1 And lati(j).p2 = lati(jj).p2 _
                                                Or _
                        lati(j).p1 = lati(jj).p2 And lati(j).p2 = lati(jj).p1 Then
                        lati(jj).p1 = 0 : lati(jj).p2 = 0
                    End If
                Next
            Next
            '-- Find continuous boundary segments
            myN = 1000
            ReDim nod(myN)
            s = 2
            For j = 1 To kkk
                If lati(j).p1 <> 0 And lati(j).p2 <> 0 Then
                    nod(1) = lati(j).p1
                    nod(2) = lati(j).p2
                    lati(j).p1 = 0 : lati(j).p2 = 0
                    Exit For
                End If
            Next
find:
            For j = 1 To kkk
                If nod(s) = lati(j).p1 And lati(j).p1 <> 0 Then
                    s = s + 1
                    If s > myN Then
                        myN = myN + 1000
                        ReDim Preserve nod(myN)
                    End If
                    nod(s) = lati(j).p2
                    lati(j).p1 = 0 : lati(j).p2 = 0
                    GoTo find
                ElseIf nod(s) = lati(j).p2 And lati(j).p2 <> 0 Then
                    s = s + 1
                    If s > myN Then
                        myN = myN + 1000
                        ReDim Preserve nod(myN)
                    End If
                    nod(s) = lati(j).p1
                    lati(j).p1 = 0 : lati(j).p2 = 0
                    GoTo find
                End If
            Next
            If nod(1) <> nod(s) Then
                s = s - 1
                If s = 0 Then
                    MyStream.WriteLine("Errore in corrispondenza del vincolo che va dalle coordinate :" & vbCrLf & _
                          "X = " & MyOutFormat(v1Real.X, dec_coord) & " ; Y = " & MyOutFormat(v1Real.Y, dec_coord) & _
                                        vbCrLf & "X = " & MyOutFormat(v2Real.X, dec_coord) & " ; Y = " & MyOutFormat(v2Real.Y, dec_coord) & vbCrLf & _
                                        "Controllare i triangoli vicini." & vbCrLf & _
                                        "Per eliminare l'errore dovrebbe essere sufficiente scomporre " & vbCrLf & _
                                        "il vincolo in 2 parti generando un nuovo trigonometrico (punto medio) - rif. 3")
                    ErroreTri = True

                    Exit Sub

                Else
                    GoTo find
                End If
            End If
            '- Save these points
            ReDim Preserve nod(s)

            ReDim trinod(s)
            For ii = 1 To s
                trinod(ii).X = punti(nod(ii)).Pro.X : trinod(ii).Y = punti(nod(ii)).Pro.Y
            Next
            Call Triangola_Vincolo(ycgd, ptri2, v, tri_elim, k, punti, trinod, s)
            Call Triangola_Vincolo(xcgd, ptri1, v, tri_elim, k, punti, trinod, s)
            '- Control
            For i = 1 To k
                If tri_elim(i) <> 0 Then
                    MyStream.WriteLine("Errore in corrispondenza del vincolo che va dalle coordinate :" & vbCrLf & _
                "X = " & MyOutFormat(v1Real.X, dec_coord) & " ; Y = " & MyOutFormat(v1Real.Y, dec_coord) & _
                         vbCrLf & "X = " & MyOutFormat(v2Real.X, dec_coord) & " ; Y = " & MyOutFormat(v2Real.Y, dec_coord) & _
                         vbCrLf & "Controllare i triangoli vicini." & vbCrLf & _
                         "Per eliminare l'errore dovrebbe essere sufficiente scomporre " & vbCrLf & _
                         "il vincolo in 2 parti generando un nuovo trigonometrico (punto medio) - rif. 4")
                    ErroreTri = True

                    Exit Sub

                End If

            Next
        End If

    End Sub
    ''' <summary>
    ''' Formats a number with the given pattern and turns any comma into a dot, so log coordinates
    ''' read the same whatever the decimal separator; a nonzero Campo pads the result with spaces to
    ''' that width. With a comma separator, Format(2.5, "0.000") gives "2,500", returned as "2.500".
    ''' </summary>
    Private Function MyOutFormat(ByVal MyValue As Object, ByVal MyDecimal As String, Optional ByVal Campo As Short = 0) As String
        Dim myStr As String = Format(MyValue, MyDecimal)
        myStr = myStr.Replace(",", ".")
        If Campo <> 0 Then
            If myStr.Length < Campo Then
                myStr = myStr & Space(Campo - myStr.Length)

            End If
        End If
        Return myStr
    End Function

    ''' <summary>
    ''' Retriangulates one side of a constraint cavity by brute force. A triple of the num points in
    ''' pti is accepted when its points are not collinear, its circumcircle holds no other point of
    ''' the list, and its centroid is strictly inside the cavity outline vertici. Accepted triangles
    ''' refill the freed slots in tri_elim; with none left they are appended to v and logged. The
    ''' work grows with the fourth power of num.
    ''' </summary>
    Private Sub Triangola_Vincolo(ByVal pti As Integer(), ByVal num As Short, _
            ByRef v() As Triangle, ByRef tri_elim() As Integer, ByRef num_tri As Short, _
            ByVal punti() As PuntiTri, ByVal vertici() As Co2D, ByVal nv As Short)
        Dim i As Short
        Dim ii As Integer
        Dim iii As Short
        Dim j As Short
        Dim jjj As Short
        Dim k As Short
        Dim kkk As Short
        Dim loc As Short
        Dim P1, P2, P3, P As Co2D
        Dim d1, d2 As Double, dx, dy As Double
        Dim az1, az2, d As Double
        Dim xcc, ycc, r As Double

        ' The outer two loops fix the pair (i, j) and k runs over later entries, so each unordered
        ' triple is tried once.
        For i = 1 To num - 2
            P1.X = punti(pti(i)).Pro.X : P1.Y = punti(pti(i)).Pro.Y
            For j = i + 1 To num - 1
                P2.X = punti(pti(j)).Pro.X : P2.Y = punti(pti(j)).Pro.Y
                'scaglione n
                kkk = 0 : dx = P1.X - P2.X : dy = P1.Y - P2.Y

                ' d1 is the direction from P2 back to P1 and d2 the direction from P2 to P3, both
                ' azimuths from Azimut.
                Call Azimut(dx, dy, az1)        ' azim. dx - nord
                d1 = az1
                'circa stesso azimut
                For k = j + 1 To num
                    P3.X = punti(pti(k)).Pro.X : P3.Y = punti(pti(k)).Pro.Y
                    dx = P3.X - P2.X : dy = P3.Y - P2.Y
                    Call Azimut(dx, dy, az2)    ' azim. - nord
                    d2 = az2
                    ' A difference near 0 or near π means the three points lie on one line and
                    ' have no circumcircle. And binds tighter than Or, so the test reads (near 0)
                    ' Or (near π).
                    If Math.Abs(d1 - d2) < teta Or _
                       Math.Abs(d1 - d2) > Math.PI - teta And _
                       Math.Abs(d1 - d2) < Math.PI + teta Then
                        GoTo goback  'stesso azim. - vai al successivo
                    End If
                    P.X = (P1.X + P2.X + P3.X) / 3 : P.Y = (P1.Y + P2.Y + P3.Y) / 3
                    Call Calc_Elem_Cerch(P1.X, P1.Y, P2.X, P2.Y, P3.X, P3.Y, xcc, ycc, r)
                    ' Empty-circle check within this side's list only: any other point strictly
                    ' inside the circumcircle rejects the triple.
                    For jjj = 1 To num
                        If jjj <> i And jjj <> j And jjj <> k Then
                            'calcola la distanza punto-centro Circ.
                            dx = xcc - punti(pti(jjj)).Pro.X : dy = ycc - punti(pti(jjj)).Pro.Y
                            d = Math.Sqrt(dx * dx + dy * dy)
                            'circonf. contiene punti
                            If d < r Then
                                GoTo goback  'ciconf. contiene punti
                            End If
                        End If
                    Next
                    'inside the polygon
                    Call Inside(vertici, nv, P.X, P.Y, loc)
                    ' Only a centroid strictly inside the cavity (loc 4) is accepted, which keeps
                    ' new triangles from spilling across the outline.
                    If loc >= 4 Then
                        'cerca triangolo eliminato
                        For iii = 1 To num_tri
                            ' The first nonzero slot is reused and then set to 0 so it is not
                            ' filled twice.
                            If tri_elim(iii) Then
                                v(tri_elim(iii)).p1 = pti(i) : v(tri_elim(iii)).p2 = pti(j) : v(tri_elim(iii)).p3 = pti(k)
                                tri_elim(iii) = 0
                                GoTo goout
                            End If
                        Next
                        '-------------------------------
                        ii = UBound(v)
                        ' With no freed slot left the triangle is appended, and TriangolaPunti
                        ' counts it because it reads the total from UBound(v). The log reports
                        ' pti(1) and pti(2), which are the constraint endpoints.
                        ii = ii + 1
                        ReDim Preserve v(ii)
                        v(ii).p1 = pti(i) : v(ii).p2 = pti(j) : v(ii).p3 = pti(k)

                        MyStream.WriteLine( _
                        "Errore in corrispondenza del vincolo che va dalle coordinate :" & vbCrLf & _
                        "X = " & MyOutFormat(punti(pti(1)).Real.X, dec_coord) & " ; Y = " & MyOutFormat(punti(pti(1)).Real.Y, dec_coord) & _
                        vbCrLf & "X = " & MyOutFormat(punti(pti(2)).Real.X, dec_coord) & " ; Y = " & MyOutFormat(punti(pti(2)).Real.Y, dec_coord) & vbCrLf & _
                        "Controllare i triangoli vicini." & vbCrLf & _
                        "Per eliminare l'errore dovrebbe essere sufficiente scomporre " & vbCrLf & _
                        "il vincolo in 2 parti generando un nuovo trigonometrico (punto medio) - Rif. 5")
                        ErroreTri = True
goout:
                        'al massimo due triangoli per lato
                        kkk = kkk + 1
                        ' kkk counts triangles accepted on the pair (i, j), and after two it moves
                        ' to the next pair, as an edge borders at most two triangles.
                        If kkk = 2 Then Exit For
                    End If
goback:
                Next
            Next
        Next
    End Sub

    ''' <summary>
    ''' Direction of (dx, dy) measured clockwise from +Y, in radians from 0 up to 2π; callers place
    ''' points with X = x + d·sin(az) and Y = y + d·cos(az). For dx = 1, dy = -1: atan(-1) = -π/4,
    ''' plus π for dy &lt; 0 gives 3π/4. A zero vector returns 999.
    ''' </summary>
    Private Sub Azimut(ByVal dx As Double, ByVal dy As Double, ByRef az As Double)

        If dy = 0 Then
            If dx > 0 Then az = Math.PI / 2
            If dx < 0 Then az = Math.PI * 3 / 2
            If dx = 0 Then az = 999
            Exit Sub
        End If

        ' atan gives -π/2 to π/2; adding π for a negative dy, then 2π for a still negative angle,
        ' maps every case into 0..2π: dx = -1, dy = 1 gives -π/4 + 2π = 7π/4.
        az = Math.Atan(dx / dy)

        If dy < 0 Then az = az + Math.PI       '2 Q
        If az < 0 Then az = az + Math.PI * 2      '1 Q

    End Sub
    ''' <summary>
    ''' Tests one triangle side against the constraint segment and, on a real crossing, records
    ''' triangle i: its index in tri_elim(num_tri), its vertices in pti_elim and its sides in lati,
    ''' at slots 3·num_tri-2 to 3·num_tri. The second recorded triangle uses slots 4 to 6. num_p and
    ''' num_lati are set to 3·num_tri rather than accumulated.
    ''' </summary>
    Private Sub IntersezioneEsatta(ByVal i As Integer, ByVal v() As Triangle, ByVal x1np As Double, ByVal y1np As Double, _
                              ByVal x2np As Double, ByVal y2np As Double, ByVal v1 As Co2D, ByVal v2 As Co2D, _
                              ByVal v1Real As Co2D, ByVal v2Real As Co2D, ByRef tri_elim() As Integer, ByRef pti_elim() As Integer, _
                              ByRef lati() As EDGE, ByRef num_p As Integer, ByRef num_tri As Short, ByRef num_lati As Integer)

        Dim x, y As Double
        ' Crossings within teta of v1 or v2 are ignored, since the segment may start or end at a
        ' vertex of this triangle.
        If Real_Intersection(x1np, y1np, x2np, y2np, _
                                    v1.X, v1.Y, _
                                    v2.X, v2.Y, x, y) Then
            '--
            If Not ((System.Math.Abs(x - v1.X) < teta And System.Math.Abs(y - v1.Y) < teta) Or _
                (System.Math.Abs(x - v2.X) < teta And System.Math.Abs(y - v2.Y) < teta)) Then

                'point on segment
                If (System.Math.Abs(x - x1np) < teta And System.Math.Abs(y - y1np) < teta) Or _
                   (System.Math.Abs(x - x2np) < teta And System.Math.Abs(y - y2np) < teta) Then
                    ' The segment passes through a triangle vertex other than its own ends, so the
                    ' crossing does not split into a clean cavity: the triangle is not recorded
                    ' and the case is logged.
                    MyStream.WriteLine("Il segmento di vincolo che va dalle coordinate :" & vbCrLf & _
                            "X = " & MyOutFormat(v1Real.X, dec_coord) & " ; Y = " & MyOutFormat(v1Real.Y, dec_coord) & _
                            vbCrLf & "X = " & MyOutFormat(v2Real.X, dec_coord) & " ; Y = " & MyOutFormat(v2Real.Y, dec_coord) & vbCrLf & _
                            "interseca esattamente un punto del rilievo." & vbCrLf & _
                            "Scomporre il tratto di vincolo in 2 parti altrimenti non verrà considerato nei calcoli della triangolazione." & vbCrLf & _
                            "In alternativa inserire il punto nel contorno di vincolo - Rif. 6")
                    ErroreTri = True

                    Exit Sub
                End If
                '------------------------------------------------
                num_tri = num_tri + 1 : num_p = num_tri * 3 : num_lati = num_tri * 3

                tri_elim(num_tri) = i
                pti_elim(num_p - 2) = v(i).p1 : pti_elim(num_p - 1) = v(i).p2

                pti_elim(num_p) = v(i).p3


                lati(num_lati - 2).p1 = v(i).p1 : lati(num_lati - 2).p2 = v(i).p2
                lati(num_lati - 1).p1 = v(i).p2 : lati(num_lati - 1).p2 = v(i).p3
                lati(num_lati).p1 = v(i).p3 : lati(num_lati).p2 = v(i).p1
            End If

        End If

    End Sub

    ''' <summary>
    ''' Returns True when two segments meet: Intersection gives the meeting point of their lines,
    ''' which must fall within both segments' bounding boxes widened by teta. Intersection reports
    ''' parallel lines as (0,0), which is read here as no intersection.
    ''' </summary>
    Private Function Real_Intersection(ByVal xp1 As Double, ByVal yp1 As Double, _
                         ByVal xp2 As Double, ByVal yp2 As Double, _
                         ByVal xp3 As Double, ByVal yp3 As Double, _
                         ByVal xp4 As Double, ByVal yp4 As Double, _
                         ByRef Xint As Double, ByRef Yint As Double) As Boolean
        Dim max1, max2, max3, max4 As Double
        Dim max5, max6, max7, max8 As Double
        Dim mtemp As Double
        Intersection(xp1, yp1, xp2, yp2, xp3, yp3, xp4, yp4, Xint, Yint)
        If Xint = 0 And Yint = 0 Then
            Return False
        Else
            ' After the swaps, max1, max3, max5 and max7 hold the larger and max2, max4, max6 and
            ' max8 the smaller coordinate of each segment.
            max1 = xp1 : max2 = xp2 : max3 = yp1 : max4 = yp2
            max5 = xp3 : max6 = xp4 : max7 = yp3 : max8 = yp4
            If max2 > max1 Then
                mtemp = max2 : max2 = max1
                max1 = mtemp
            End If
            If max4 > max3 Then
                mtemp = max4 : max4 = max3
                max3 = mtemp
            End If
            If max6 > max5 Then
                mtemp = max6 : max6 = max5
                max5 = mtemp
            End If
            If max8 > max7 Then
                mtemp = max8 : max8 = max7
                max7 = mtemp
            End If
            If Xint >= max2 - teta And Xint <= max1 + teta And Yint >= max4 - teta And _
                    Yint <= max3 + teta Then
                If Xint >= max6 - teta And Xint <= max5 + teta And _
                       Yint >= max8 - teta And Yint <= max7 + teta Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Intersects the infinite lines through P1-P2 and P3-P4 using slopes; a vertical line gets a
    ''' very large slope and its exact X is restored afterwards. Lines whose slopes differ by less
    ''' than teta give (0,0). For (0,0)-(2,2) and (0,2)-(2,0), slopes 1 and -1 give X = (0 - 0 - 0 +
    ''' 2)/2 = 1 and Y = 1.
    ''' </summary>
    Private Sub Intersection(ByVal xp1 As Double, ByVal yp1 As Double, _
                         ByVal xp2 As Double, ByVal yp2 As Double, _
                         ByVal xp3 As Double, ByVal yp3 As Double, _
                         ByVal xp4 As Double, ByVal yp4 As Double, _
                         ByRef Xint As Double, ByRef Yint As Double)
        Dim ang1, ang2 As Double
        ang1 = 90000000000.0# : ang2 = 90000000000.0#
        ' A nonzero difference converts to True, so the slope is computed only when the line is
        ' not exactly vertical.
        If xp2 - xp1 Then ang1 = (yp2 - yp1) / (xp2 - xp1)
        If xp4 - xp3 Then ang2 = (yp4 - yp3) / (xp4 - xp3)
        If Math.Abs(ang1 - ang2) < teta Then
            Xint = 0 : Yint = 0
            Exit Sub
        End If
        Xint = (xp1 * ang1 - yp1 - xp3 * ang2 + yp3) / (ang1 - ang2)
        Yint = Xint * ang1 - xp1 * ang1 + yp1
        ' Snaps the result onto nearly vertical or horizontal lines, where the slope formula loses
        ' precision: a line with |dx| < teta fixes X and one with |dy| < teta fixes Y.
        If Math.Abs(xp2 - xp1) < teta Then Xint = xp1
        If Math.Abs(xp4 - xp3) < teta Then Xint = xp3
        If Math.Abs(yp2 - yp1) < teta Then Yint = yp1
        If Math.Abs(yp4 - yp3) < teta Then Yint = yp3
    End Sub

    ''' <summary>
    ''' Classifies a point against a polygon of napex vertices: 0 when napex &lt; 3, 2 when within
    ''' teta/100 of a vertex, 3 when an edge subtends exactly π, otherwise 4 (inside) or 1
    ''' (outside). Angles are summed over consecutive vertex pairs 1..napex only, so the polygon is
    ''' closed only if its last vertex repeats the first.
    ''' </summary>
    Private Sub Inside(ByVal punti() As Co2D, ByVal napex As Short, ByVal xpt As Double, ByVal ypt As Double, ByRef loc As Integer) '- 1, 2, 3, 4 = outside, coincident, onside, inside
        Dim az, dxx, ang, tmpang, dxo, dyo As Double
        Dim i As Short
        If napex < 3 Then loc = 0 : Exit Sub
        ' Vertex coincidence is checked first with the tighter teta/100, so a point on a vertex
        ' returns 2 before any angle is summed.
        For i = 1 To napex
            If Math.Abs(xpt - punti(i).X) < teta / 100 And Math.Abs(ypt - punti(i).Y) < teta / 100 Then loc = 2 : Exit Sub
        Next
        ang = 0
        For i = 1 To napex - 1
            dxo = punti(i).X - xpt
            dyo = punti(i).Y - ypt
            ' az is the direction to vertex i; rotating vertex i+1's offset by -az and taking
            ' atan2 gives the signed angle from vertex i to vertex i+1 as seen from the point.
            az = Math.Atan2(dyo, dxo)
            dxx = (punti(i + 1).X - xpt) * Math.Cos(az) + _
                  (punti(i + 1).Y - ypt) * Math.Sin(az)
            tmpang = Math.Atan2((punti(i + 1).Y - ypt) * Math.Cos(az) - _
                           (punti(i + 1).X - xpt) * Math.Sin(az), _
                           dxx)
            ' An angle of exactly π means the point lies on that edge between its ends.
            If tmpang = Math.PI Then loc = 3 : Exit Sub

            ang = ang + tmpang
        Next
        ' The signed angles total about ±2π inside and about 0 outside, so π separates the cases.
        ' For the closed unit square and point (0.5,0.5) each edge adds π/2, totalling 2π and
        ' giving 4; for (2,0.5) the angles cancel to 0, giving 1.
        If (Math.Abs(ang)) > Math.PI Then
            loc = 4
        Else
            loc = 1
        End If


    End Sub
    ''' <summary>
    ''' Circumcentre from the two perpendicular-bisector equations solved by Cramer's rule. acd is
    ''' twice the cross product of P1-P2 and P2-P3 and is zero for collinear points, in which case
    ''' Radius is 0 and xct, yct keep whatever they held. For (0,0), (2,0), (0,2): acd = 8, centre
    ''' (1,1), radius √2.
    ''' </summary>
    Private Sub Calc_Elem_Cerch(ByVal x1 As Double, ByVal y1 As Double, _
                            ByVal x2 As Double, ByVal y2 As Double, _
                            ByVal X3 As Double, ByVal Y3 As Double, _
                            ByRef xct As Double, ByRef yct As Double, _
                            ByRef Radius As Double)
        Dim xm, ym, xt, yt As Double
        Dim d, a As Double
        xm = x1 - x2
        ym = y1 - y2
        xt = x2 - X3
        yt = y2 - Y3

        a = x1 * x1 - x2 * x2
        d = y1 * y1 - y2 * y2
        Dim c, e As Double
        c = x2 * x2 - X3 * X3
        e = y2 * y2 - Y3 * Y3
        Dim acd As Double
        acd = 2 * (xm * yt - ym * xt)
        ' A nonzero Double converts to True.
        If acd Then
            xct = (yt * (a + d) - ym * (c + e)) / acd
            yct = (xm * (c + e) - xt * (a + d)) / acd
        Else
            Radius = 0
            Exit Sub
        End If

        Radius = Math.Sqrt((x1 - xct) ^ 2 + (y1 - yct) ^ 2)
    End Sub
    ''' <summary>
    ''' Removes points whose projected position lies within teta of a later point, keeping the later
    ''' one, and remaps IndiciVincoli so constraints point at the survivor. Marking runs first and
    ''' compaction second, so indices stay valid during the pairwise scan. Pti and ip_tr end at the
    ''' surviving count.
    ''' </summary>
    Private Sub EliminaPuntiDoppiProiez(ByRef Pti() As PuntiTri, ByRef IndiciVincoli() As Integer, ByRef ip_tr As Integer, ByVal AvvisoDoppi As Boolean)
        Dim i As Integer
        Dim j As Integer
        Dim ii As Integer

        Dim ultimoIdx As Integer = Pti.GetUpperBound(0)
        ii = 0
        For i = 1 To ultimoIdx - 1
            For j = i + 1 To ultimoIdx
                If Math.Abs(Pti(j).Pro.X - Pti(i).Pro.X) < teta And Math.Abs(Pti(j).Pro.Y - Pti(i).Pro.Y) < teta Then
                    ' All three real coordinates set to -13 form the removal mark; a point already
                    ' marked is not counted or remapped again.
                    If Pti(i).Real.X <> -13 Or _
                        Pti(i).Real.Y <> -13 Or Pti(i).Real.z <> -13 Then
                        ii += 1
                        Pti(i).Real.X = -13
                        Pti(i).Real.Y = -13
                        Pti(i).Real.z = -13
                        'Trasla i vincoli
                        ScambiaIndiciVincoli(IndiciVincoli, i, j)
                    End If
                End If
            Next
        Next
        If ii > 0 Then
            'Canc punti doppi
            j = 0
            ' Survivors shift down to position j, and each shift remaps constraint indices from
            ' the old position to the new one.
            For i = 1 To ultimoIdx
                If Pti(i).Real.X <> -13 Or _
    Pti(i).Real.Y <> -13 Or Pti(i).Real.z <> -13 Then
                    j += 1
                    Pti(j) = Pti(i)
                    If i <> j Then
                        ScambiaIndiciVincoli(IndiciVincoli, i, j)
                    End If
                End If
            Next
            ReDim Preserve Pti(j)
            ip_tr = j
            If AvvisoDoppi Then MessageBox.Show("Individuati punti sovrapposti all'interno della triangolazione. " & _
                                                "I punti sono stati esclusi dal calcolo ma si consiglia di verificare i triangoli in prossimità dei vincoli inseriti.", _
                                               "Attenzione", MessageBoxButtons.OK, _
                                                MessageBoxIcon.Information)

        End If

    End Sub

    ''' <summary>
    ''' Rewrites every entry equal to OldIdx as NewIdx in one pass; no other entry changes.
    ''' </summary>
    Private Sub ScambiaIndiciVincoli(ByRef IndiciVincoli() As Integer, ByVal OldIdx As Integer, ByVal NewIdx As Integer)
        Dim i As Integer
        For i = 1 To IndiciVincoli.GetUpperBound(0)
            If IndiciVincoli(i) = OldIdx Then
                IndiciVincoli(i) = NewIdx
            End If
        Next
    End Sub
    ''' <summary>
    ''' Moves a point into the triangulation frame: it translates so the barycentre is the origin,
    ''' then rotates about Z, about X and about Y using the precomputed sines and cosines. The
    ''' rotated Z is dropped, so only the in-plane position comes back.
    ''' </summary>
    Private Sub RuotaPuntoTriSuXY(ByVal Baric As Co3D, ByVal CosRotX As Double, ByVal CosRotY As Double, _
                                 ByVal CosRotZ As Double, ByVal SinRotX As Double, ByVal SinRotY As Double, _
                                 ByVal SinRotZ As Double, ByVal Xp As Double, ByVal Yp As Double, ByVal Zp As Double, _
                                 ByRef Xpro As Double, ByRef Ypro As Double)

        'trasla all'origine del sistema
        Xp = Xp - Baric.X
        Yp = Yp - Baric.Y
        Zp = Zp - Baric.z

        Dim t1, t2 As Double

        'ruota intorno z
        t1 = Xp * CosRotZ + Yp * SinRotZ
        ' Plane rotation of (X, Y) by the Z angle: with sin 1 and cos 0 the point (1,0) becomes
        ' (0,-1).
        t2 = -Xp * SinRotZ + Yp * CosRotZ
        Xp = t1 : Yp = t2

        'ruota intorno x
        t2 = Yp * CosRotX + Zp * SinRotX
        ' Rotation about X mixes Y and Z by the tilt angle and leaves X unchanged.
        Dim t3 As Double
        t3 = -Yp * SinRotX + Zp * CosRotX
        Yp = t2 : Zp = t3

        'ruota intorno y
        t1 = Xp * CosRotY + Zp * SinRotY
        Dim t4 As Double
        t4 = -Xp * SinRotY + Zp * CosRotY
        Xp = t1 : Zp = t4

        'no Zpro
        Xpro = Xp : Ypro = Yp

    End Sub
    ''' <summary>
    ''' Fits z = c1·x + c2·y + c3 by least squares through all points and also returns their
    ''' barycentre. Rows (x, y, 1) form one matrix and the z values a column; both pass through
    ''' calcM, and c1 to c3 are read back from itemp when LinEqu returns True. On failure a warning
    ''' is shown and all three coefficients are 0, which MaxPendenzaPiano then treats as a flat
    ''' plane.
    ''' </summary>
    Private Sub PianoInterpolatorePunti(ByVal PtiX As Double(), ByVal PtiY As Double(), ByVal PtiZ As Double(), _
                                        ByRef c1 As Double, ByRef c2 As Double, ByRef c3 As Double, ByRef Baric As Co3D)
        Dim mymatrX As Double(,)
        Dim mymatrZ As Double(,)
        Dim itemp As Double()
        Dim myMatrTemp As Double(,)
        Dim calcM As CalcMatrix
        Dim N As Integer = PtiX.GetUpperBound(0)
        Dim i As Integer
        ReDim mymatrX(N, 3), mymatrZ(N, 1)
        '-------------------------------
        Baric.X = 0 : Baric.Y = 0 : Baric.z = 0
        '-------------------------------
        For i = 1 To N
            mymatrX(i, 1) = PtiX(i) : mymatrX(i, 2) = PtiY(i) : mymatrX(i, 3) = 1
            mymatrZ(i, 1) = PtiZ(i)
            '-------------------------------
            Baric.X = Baric.X + PtiX(i)
            Baric.Y = Baric.Y + PtiY(i)
            Baric.z = Baric.z + PtiZ(i)
            '-------------------------------
        Next
        '-------------------------------
        Baric.X = Baric.X / N
        Baric.Y = Baric.Y / N
        Baric.z = Baric.z / N
        '-------------------------------
        calcM = New CalcMatrix
        ReDim myMatrTemp(N, 3)
        myMatrTemp = calcM.Trasposta(mymatrX)
        mymatrX = calcM.MMol(myMatrTemp, mymatrX)
        mymatrZ = calcM.MMol(myMatrTemp, mymatrZ)
        ' A set annulla flag is consumed here: it is cleared and the coefficients are zeroed.
        If annulla Then
            annulla = False
            c1 = 0 : c2 = 0 : c3 = 0
            Exit Sub
        End If
        ReDim itemp(3)
        For i = 1 To 3
            itemp(i) = mymatrZ(i, 1)
        Next
        If calcM.LinEqu(mymatrX, itemp) = False Then
            MessageBox.Show("Soluzione impossibile", "Attenzione", _
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)

            calcM = Nothing
            c1 = 0 : c2 = 0 : c3 = 0
            Return
        End If
        c1 = itemp(1) : c2 = itemp(2) : c3 = itemp(3)
    End Sub

    ''' <summary>
    ''' Mean of points 1 to N, skipping index 0 like the rest of the class.
    ''' </summary>
    Private Sub CalcolaBaricentroPunti(ByVal PtiX As Double(), ByVal PtiY As Double(), ByVal PtiZ As Double(), _
                                        ByRef Baric As Co3D)
        Dim i As Integer
        Dim N As Integer = PtiX.GetUpperBound(0)

        Baric.X = 0 : Baric.Y = 0 : Baric.z = 0
        For i = 1 To N
            Baric.X = Baric.X + PtiX(i)
            Baric.Y = Baric.Y + PtiY(i)
            Baric.z = Baric.z + PtiZ(i)
        Next
        Baric.X = Baric.X / N
        Baric.Y = Baric.Y / N
        Baric.z = Baric.z / N
    End Sub

    ''' <summary>
    ''' Marks a triangle for removal, by zeroing all nine of its coordinates, when its longest side
    ''' lies on the mesh boundary and that side divided by the sum of the other two reaches
    ''' RappLati. SiElim reports whether anything was marked, which ends TriangolaPunti's passes.
    ''' </summary>
    Private Sub EliminaTriangoliLunghiStretti(ByRef XTri() As Double, ByRef YTri() As Double, ByRef ZTri() As Double, _
                                              ByVal RappLati As Single, ByRef SiElim As Boolean)
        SiElim = False
        Dim k As Integer
        Dim lato1, lato2, lato3, maxLato, sumDueLatiMinori As Double
        Dim Prog As Short
        For k = 1 To XTri.GetUpperBound(0) / 3
            Prog = CShort((k / (XTri.GetUpperBound(0) / 3 + 1)) * 100)
            RaiseEvent ProgBar(Prog)
            'Controlla se lato lungo che corre sull'esterno del contorno dt del poligono
            If Not TriangoloIpotenusaEsterna(XTri, YTri, k) Then
                GoTo avanti
            End If

            ' Side lengths use real X and Y only, ignoring Z.
            lato1 = Math.Sqrt((XTri(k * 3 - 1) - XTri(k * 3 - 2)) ^ 2 + (YTri(k * 3 - 1) - YTri(k * 3 - 2)) ^ 2)
            lato2 = Math.Sqrt((XTri(k * 3) - XTri(k * 3 - 1)) ^ 2 + (YTri(k * 3) - YTri(k * 3 - 1)) ^ 2)
            lato3 = Math.Sqrt((XTri(k * 3 - 2) - XTri(k * 3)) ^ 2 + (YTri(k * 3 - 2) - YTri(k * 3)) ^ 2)
            ' The two shorter sides sum to at least the longest, so the ratio is at most 1 and
            ' approaches 1 as the triangle flattens: sides 10, 5.2 and 5 give 10/10.2 ≈ 0.98.
            maxLato = lato1
            sumDueLatiMinori = lato2 + lato3
            If lato2 > maxLato Then
                maxLato = lato2
                sumDueLatiMinori = lato1 + lato3
            End If
            If lato3 > maxLato Then
                maxLato = lato3
                sumDueLatiMinori = lato1 + lato2
            End If

            ' Skips triangles whose shorter sides both have zero length, such as those already
            ' zeroed in this pass, so the ratio never divides by zero.
            If sumDueLatiMinori = 0 Then GoTo avanti

            If Not (maxLato / sumDueLatiMinori >= RappLati) Then GoTo avanti

            XTri(k * 3 - 2) = 0 : YTri(k * 3 - 2) = 0 : ZTri(k * 3 - 2) = 0
            XTri(k * 3 - 1) = 0 : YTri(k * 3 - 1) = 0 : ZTri(k * 3 - 1) = 0
            XTri(k * 3) = 0 : YTri(k * 3) = 0 : ZTri(k * 3) = 0
            SiElim = True
avanti:
        Next

    End Sub
    ''' <summary>
    ''' Returns True when at least one side of triangle idxT has no other triangle just beyond it.
    ''' Each side gets a test point 0.33 of its length from its start, along its azimuth turned
    ''' counterclockwise by teta, so with the clockwise order kept by TriangolaPunti it falls just
    ''' outside the triangle. A side counts as shared when some other triangle contains its point,
    ''' and the search stops once all three are shared.
    ''' </summary>
    Private Function TriangoloEsternoDTM(ByVal XTri() As Double, ByVal YTri() As Double, ByVal idxT As Integer) As Boolean
        'Controlla 
        Dim Az As Double
        Dim r As Integer
        Dim CoordMedioLato1, CoordMedioLato2, CoordMedioLato3 As Co2D
        Dim dx As Double = XTri(idxT * 3 - 1) - XTri(idxT * 3 - 2)
        Dim dy As Double = YTri(idxT * 3 - 1) - YTri(idxT * 3 - 2)
        Dim Dist As Double = Math.Sqrt(dx * dx + dy * dy)
        Dim DistTrasl As Double = Dist * 0.33
        Azimut(dx, dy, Az)


        '------------------------
        Az -= teta

        ' X uses sin and Y uses cos because Azimut measures from +Y; for side (0,0)-(0,1) the
        ' azimuth is 0, so the point lands at slightly negative X, outside a triangle lying at X
        ' >= 0.
        CoordMedioLato1.X = XTri(idxT * 3 - 2) + (DistTrasl * Math.Sin(Az))
        CoordMedioLato1.Y = YTri(idxT * 3 - 2) + (DistTrasl * Math.Cos(Az))
        '-------------------------------
        '-------------------------------
        dx = XTri(idxT * 3) - XTri(idxT * 3 - 1)
        dy = YTri(idxT * 3) - YTri(idxT * 3 - 1)
        Dist = Math.Sqrt(dx * dx + dy * dy)
        DistTrasl = Dist * 0.33
        Azimut(dx, dy, Az)
        '------------------------
        Az -= teta

        CoordMedioLato2.X = XTri(idxT * 3 - 1) + (DistTrasl * Math.Sin(Az))
        CoordMedioLato2.Y = YTri(idxT * 3 - 1) + (DistTrasl * Math.Cos(Az))
        '-------------------------------
        '-------------------------------
        dx = XTri(idxT * 3 - 2) - XTri(idxT * 3)
        dy = YTri(idxT * 3 - 2) - YTri(idxT * 3)
        Dist = Math.Sqrt(dx * dx + dy * dy)
        DistTrasl = Dist * 0.33
        Azimut(dx, dy, Az)
        '------------------------
        Az -= teta

        CoordMedioLato3.X = XTri(idxT * 3) + (DistTrasl * Math.Sin(Az))
        CoordMedioLato3.Y = YTri(idxT * 3) + (DistTrasl * Math.Cos(Az))
        '-------------------------------
        Dim OneLatoSeg1, OneLatoSeg2, OneLatoSeg3 As Boolean
        OneLatoSeg1 = False : OneLatoSeg2 = False : OneLatoSeg3 = False
        For r = 1 To XTri.GetUpperBound(0) / 3
            If r <> idxT Then
                If OneLatoSeg1 = False Then
                    If PointInsideTriangle(XTri(r * 3 - 2), YTri(r * 3 - 2), XTri(r * 3 - 1), YTri(r * 3 - 1), _
                                        XTri(r * 3), YTri(r * 3), _
                                        CoordMedioLato1.X, CoordMedioLato1.Y) Then
                        OneLatoSeg1 = True
                    End If
                End If
                '-----------------
                If OneLatoSeg2 = False Then
                    If PointInsideTriangle(XTri(r * 3 - 2), YTri(r * 3 - 2), XTri(r * 3 - 1), YTri(r * 3 - 1), _
                                        XTri(r * 3), YTri(r * 3), _
                                        CoordMedioLato2.X, CoordMedioLato2.Y) Then
                        OneLatoSeg2 = True
                    End If
                End If
                '-----------------
                If OneLatoSeg3 = False Then
                    If PointInsideTriangle(XTri(r * 3 - 2), YTri(r * 3 - 2), XTri(r * 3 - 1), YTri(r * 3 - 1), _
                                        XTri(r * 3), YTri(r * 3), _
                                        CoordMedioLato3.X, CoordMedioLato3.Y) Then
                        OneLatoSeg3 = True
                    End If
                End If
                '-----------------
                If OneLatoSeg1 And OneLatoSeg2 And OneLatoSeg3 Then
                    Return False
                End If
            End If

        Next
        If Not OneLatoSeg1 Or Not OneLatoSeg2 Or Not OneLatoSeg3 Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Same test as TriangoloEsternoDTM, for the longest side only: True when no other triangle
    ''' contains the point placed just beyond that side, meaning the side is on the mesh boundary.
    ''' Each call scans every triangle, so one pass of EliminaTriangoliLunghiStretti costs n²
    ''' containment tests.
    ''' </summary>
    Private Function TriangoloIpotenusaEsterna(ByVal XTri() As Double, ByVal YTri() As Double, ByVal idxT As Integer) As Boolean
        'Controlla 
        Dim Az, Dist, maxLato As Double
        Dim r As Integer
        Dim CoordMaxLato As Co2D

        Dim dx As Double = XTri(idxT * 3 - 1) - XTri(idxT * 3 - 2)
        Dim dy As Double = YTri(idxT * 3 - 1) - YTri(idxT * 3 - 2)
        Dist = Math.Sqrt(dx * dx + dy * dy)
        Dim DistTrasl As Double = Dist * 0.33
        Azimut(dx, dy, Az)


        '------------------------
        Az -= teta

        ' Offset point for the first side, kept unless a later side is strictly longer.
        CoordMaxLato.X = XTri(idxT * 3 - 2) + (DistTrasl * Math.Sin(Az))
        CoordMaxLato.Y = YTri(idxT * 3 - 2) + (DistTrasl * Math.Cos(Az))
        '-------------------------------

        '-------------------------------
        maxLato = Dist
        ' maxLato holds the longest side length so far; a later side replaces it only when strictly
        ' longer.
        dx = XTri(idxT * 3) - XTri(idxT * 3 - 1)
        dy = YTri(idxT * 3) - YTri(idxT * 3 - 1)
        Dist = Math.Sqrt(dx * dx + dy * dy)
        If Dist > maxLato Then
            maxLato = Dist
            DistTrasl = Dist * 0.33
            Azimut(dx, dy, Az)
            '------------------------
            Az -= teta

            CoordMaxLato.X = XTri(idxT * 3 - 1) + (DistTrasl * Math.Sin(Az))
            CoordMaxLato.Y = YTri(idxT * 3 - 1) + (DistTrasl * Math.Cos(Az))

        End If
        '-------------------------------
        '-------------------------------
        dx = XTri(idxT * 3 - 2) - XTri(idxT * 3)
        dy = YTri(idxT * 3 - 2) - YTri(idxT * 3)
        Dist = Math.Sqrt(dx * dx + dy * dy)
        If Dist > maxLato Then
            maxLato = Dist
            DistTrasl = Dist * 0.33
            Azimut(dx, dy, Az)
            '------------------------
            Az -= teta

            CoordMaxLato.X = XTri(idxT * 3) + (DistTrasl * Math.Sin(Az))
            CoordMaxLato.Y = YTri(idxT * 3) + (DistTrasl * Math.Cos(Az))
        End If
        '--------------------------------------------------


        For r = 1 To XTri.GetUpperBound(0) / 3
            If r <> idxT Then
                If PointInsideTriangle(XTri(r * 3 - 2), YTri(r * 3 - 2), XTri(r * 3 - 1), YTri(r * 3 - 1), _
                                    XTri(r * 3), YTri(r * 3), _
                                    CoordMaxLato.X, CoordMaxLato.Y) Then
                    Return False
                End If
            End If
        Next
        '-----------------
        Return True

    End Function
    ''' <summary>
    ''' Solves P = A + α(B - A) + β(C - A) with cross products and accepts α ≥ 0, β ≥ 0 and α + β ≤
    ''' 1, so points on the sides count as inside, while a degenerate triangle (Den = 0) contains
    ''' nothing. For A(0,0), B(1,0), C(0,1) and P(0.25,0.25), α = β = 0.25.
    ''' </summary>
    Private Function PointInsideTriangle(ByVal xA As Double, ByVal yA As Double, ByVal Xb As Double, ByVal Yb As Double, _
                       ByVal Xc As Double, _
                       ByVal Yc As Double, ByVal ptX As Double, ByVal ptY As Double) As Boolean
        Dim Den As Double
        Dim Alfa, Beta As Single
        Dim PtA As Double = ((ptX - xA) * (Yc - yA)) - ((ptY - yA) * (Xc - xA))
        Dim PtB As Double = ((xA - ptX) * (Yb - yA)) - ((yA - ptY) * (Xb - xA))
        Den = ((Xb - xA) * (Yc - yA)) - ((Yb - yA) * (Xc - xA))

        If Den = 0 Then
            Return False

        End If
        ' Alfa and Beta are Single, so the ratios are rounded to single precision before the
        ' comparisons.
        Alfa = PtA / Den
        Beta = PtB / Den
        If Alfa >= 0 And Beta >= 0 And Alfa + Beta <= 1 Then
            Return True
        Else
            Return False
        End If


    End Function
    ''' <summary>
    ''' Derives the steepest-descent azimuth and percent slope of z = c1·x + c2·y + c3. It takes
    ''' plane points at (0,0), (0,120) and (120,0), draws the contour line at the highest of their
    ''' heights, projects the lowest point onto it, and measures the azimuth from that foot to the
    ''' lowest point. Zero c1 and c2, or zero c2 alone, return zero slope and azimuth before the
    ''' divisions by c2.
    ''' </summary>
    Private Sub MaxPendenzaPiano(ByVal c1 As Double, ByVal c2 As Double, ByVal c3 As Double, ByRef AzPend As Double, ByRef Pend As Single)

        'se c1 e c2 =0 allora pendenza nulla
        If c1 = 0 And c2 = 0 Then Pend = 0 : AzPend = 0 : Exit Sub
        '----------------------------------
        'Calcola tre punti baricentri interp.
        Dim PtBaricCentr1 As Co3D
        With PtBaricCentr1
            .X = 0 : .Y = 0
            .z = c3
        End With
        '----------------------------------
        Dim PtBaricCentr2 As Co3D
        With PtBaricCentr2
            .X = 0 : .Y = 120
            .z = c2 * 120 + c3
        End With
        '----------------------------------
        Dim PtBaricCentr3 As Co3D
        With PtBaricCentr3
            .X = 120 : .Y = 0
            .z = c1 * 120 + c3
        End With
        '----------------------------------
        If c2 = 0 Then Pend = 0 : AzPend = 0 : Exit Sub
        'Calcola due punti alla sezione c1
        '---------------------------------
        'punto appartenente al segmento avente quota min
        Dim myVfind As Double
        ' Picks the lowest of the three points; on ties the earlier one is kept.
        myVfind = PtBaricCentr1.z
        Dim PointMinV As Co2D
        PointMinV.X = PtBaricCentr1.X : PointMinV.Y = PtBaricCentr1.Y
        If myVfind > PtBaricCentr2.z Then
            myVfind = PtBaricCentr2.z
            PointMinV.X = PtBaricCentr2.X : PointMinV.Y = PtBaricCentr2.Y
        End If
        If myVfind > PtBaricCentr3.z Then
            myVfind = PtBaricCentr3.z
            PointMinV.X = PtBaricCentr3.X : PointMinV.Y = PtBaricCentr3.Y
        End If
        '---------------------------------
        'Calcola punto alla sezione c1 avente quota max
        'punto appartenente al segmento avente quota max
        myVfind = PtBaricCentr1.z
        Dim PointMaxV As Co2D
        If myVfind < PtBaricCentr2.z Then
            myVfind = PtBaricCentr2.z
        End If
        If myVfind < PtBaricCentr3.z Then
            myVfind = PtBaricCentr3.z
        End If
        'punto appartenente al asse (on line)
        Dim iiX, iiy As Double
        ' Two points on the contour line y = (zmax - c3 - c1·x)/c2, taken at x = 10 and x = 1000.
        PointMaxV.X = 10
        PointMaxV.Y = -(c1 / c2) * PointMaxV.X - (c3 / c2) + myVfind / c2
        iiX = 1000
        iiy = -(c1 / c2) * iiX - c3 / c2 + myVfind / c2
        'calcola il minimo punto
        Dim PtMinXY As Co2D
        Dim TmpX, TmpY As Double
        ProiectionPointOnLine(PointMaxV.X, PointMaxV.Y, iiX, iiy, PointMinV.X, PointMinV.Y, PtMinXY.X, PtMinXY.Y)
        'calcola l'azimut dal punto minimo a quello massimo
        TmpX = PointMinV.X - PtMinXY.X : TmpY = PointMinV.Y - PtMinXY.Y
        Dim Azm As Double
        Azimut(TmpX, TmpY, Azm)
        ' The unit vector of an azimuth is (sin, cos), so Pend is 100 times the plane's gradient
        ' along the downhill direction. For c1 = 0, c2 = 0.1, c3 = 0: heights 0, 12 and 0, lowest
        ' (0,0), contour y = 120, foot (0,120), azimuth π, Pend = 10·cos π = -10.
        Pend = CSng(c1 * 100 * Math.Sin(Azm) + c2 * 100 * Math.Cos(Azm))
        AzPend = Azm

    End Sub
    ''' <summary>
    ''' Foot of the perpendicular from (xpp, ypp) to the line through the first two points: a second
    ''' point 100 units away along the line's azimuth plus π/2 defines the perpendicular, and
    ''' Intersection meets the two lines.
    ''' </summary>
    Private Sub ProiectionPointOnLine(ByVal xp1 As Double, ByVal yp1 As Double, _
                         ByVal xp2 As Double, ByVal yp2 As Double, _
                         ByVal xpp As Double, ByVal ypp As Double, _
                         ByRef Xint As Double, ByRef Yint As Double)
        Dim x3, y3, dx, dy, Az As Double
        dx = xp2 - xp1 : dy = yp2 - yp1
        Azimut(dx, dy, Az)
        'Trova angolo ortogonale
        Az += Math.PI / 2

        'trova azimut ortogonale
        'calcola coord punto ortogonale

        x3 = xpp + (100 * Math.Sin(Az))
        y3 = ypp + (100 * Math.Cos(Az))
        Intersection(xp1, yp1, xp2, yp2, xpp, ypp, x3, y3, Xint, Yint)

    End Sub


End Class
