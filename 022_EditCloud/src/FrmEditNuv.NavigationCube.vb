' Draws the 3D view's navigation cube with its compass, a reference grid and a gradient
' background, and rebuilds the off-screen 3D buffers when the picture box changes size. Every
' drawing routine projects points through From3Dto2DX and From3Dto2DY with the same four view
' values s1, c1, s2, c2, so the cube, the grid and the scene only line up when callers pass the
' same values to each. The cube is assembled in its own 126-pixel bitmap, with faces depth-sorted
' farthest first, and is then stamped onto the caller's buffer near its top-right corner. The grid
' and the background paint straight onto the Graphics they receive. The resize handler recomputes
' FinX3D, FinY3D and FattScreen3D, swaps in fresh buffers and then redraws through
' DisegnaGrafica3D.
Option Explicit On

Imports Microsoft
Imports System.Drawing
Imports System.Math
Imports System.Windows.Forms


Partial Public Class FrmEditNuv
    Inherits System.Windows.Forms.Form


#Region "Sezione Disegno 3D"

    '***************************************************************
    'Disegno Cubo Navigazione 3D
    '***************************************************************
    Private Sub DisegnaCubo3D(ByVal BufferGraphic As Graphics, ByVal s1 As Double, ByVal c1 As Double, ByVal s2 As Double, ByVal c2 As Double)
        ' Points 1 to 16 are used and index 0 stays empty. Points 1 to 8 are the cube corners at
        ' plus or minus 45. Points 9 to 12 are the compass square at plus or minus 63 on the
        ' bottom plane z = -45. Points 13 to 16 are the anchors for the cardinal letters, 72.45
        ' out along the axes.
        Dim CooTemp(16) As Co3D
        Dim Coo2 As Co3D
        Dim EsseX As Short
        Dim EsseY As Short
        ' Holds ten drawable items, six quad faces and four letter carriers. Fields v1 to v4 index
        ' CooTemp, baric is the point measured for depth, Colore indexes ColorTable and Txt
        ' selects the VectCubo lettering drawn with the item.
        Dim Cubo() As FacciaCubo
        ' Lettering made of straight segments. Segment i joins Vertex(2i-1) to Vertex(2i), so each
        ' entry needs at least 2*nt vertex slots.
        Dim VectCubo() As VectTxt
        ' The sort keys use indexes 1 to 10, aligned with Cubo, so that the shared sort below can
        ' reorder both arrays together.
        Dim DistCuboVis(10) As Double
        Dim D1X As Double
        Dim D1Y As Double
        Dim D1Z As Double
        Dim i As Short
        Dim k As Short
        Dim POLY(4) As PointF
        Dim P As Pen
        Dim Pen2 As Pen
        Dim B As SolidBrush
        Dim Bitmap As Bitmap
        Dim gBitmap As Graphics

        ReDim Cubo(10)
        ReDim VectCubo(10)

        P = New Pen(Color.Gray)
        Pen2 = New Pen(Color.FromArgb(255, 25, 25, 25))
        B = New SolidBrush(Color.Green)
        ' Fixed canvas for the cube. EsseX = 63 is half its width, so a projected x of 0 lands on
        ' the centre column.
        Bitmap = New Bitmap(126, 126)
        gBitmap = Graphics.FromImage(Bitmap)

        gBitmap.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        gBitmap.CompositingQuality = Drawing2D.CompositingQuality.HighQuality
        gBitmap.PixelOffsetMode = Drawing2D.PixelOffsetMode.HighQuality

        EsseX = 63
        ' EsseY cancels FinY3D in the Y formula below: FinY3D - projY - (FinY3D - 63) = 63 -
        ' projY. A projected y of 0 therefore lands on row 63, and positive projected y goes up
        ' the bitmap.
        EsseY = FinY3D - 63

        ' Corners 1 to 4 form the ring at z = -45 and corners 5 to 8 the ring at z = +45, each
        ' taken in the same rotational order, so the face index quadruples below trace closed
        ' outlines.
        CooTemp(1).x = -45
        CooTemp(1).y = -45
        CooTemp(1).z = -45
        CooTemp(2).x = 45
        CooTemp(2).y = -45
        CooTemp(2).z = -45
        CooTemp(3).x = 45
        CooTemp(3).y = 45
        CooTemp(3).z = -45
        CooTemp(4).x = -45
        CooTemp(4).y = 45
        CooTemp(4).z = -45
        CooTemp(5).x = -45
        CooTemp(5).y = -45
        CooTemp(5).z = 45
        CooTemp(6).x = 45
        CooTemp(6).y = -45
        CooTemp(6).z = 45
        CooTemp(7).x = 45
        CooTemp(7).y = 45
        CooTemp(7).z = 45
        CooTemp(8).x = -45
        CooTemp(8).y = 45
        CooTemp(8).z = 45
        ' The compass square lies in the bottom face's plane but reaches 63 instead of 45, so its
        ' rim stays visible around the cube's base.
        CooTemp(9).x = -62.999998927116394
        CooTemp(9).y = -62.999998927116394
        CooTemp(9).z = -45
        CooTemp(10).x = 62.999998927116394
        CooTemp(10).y = -62.999998927116394
        CooTemp(10).z = -45
        CooTemp(11).x = 62.999998927116394
        CooTemp(11).y = 62.999998927116394
        CooTemp(11).z = -45
        CooTemp(12).x = -62.999998927116394
        CooTemp(12).y = 62.999998927116394
        CooTemp(12).z = -45
        'Punti per scritte dei punti cardinali
        'N
        CooTemp(13).x = 0
        CooTemp(13).y = 72.44999726414683
        CooTemp(13).z = -45
        'E
        CooTemp(14).x = 72.44999726414683
        CooTemp(14).y = 0
        CooTemp(14).z = -45
        'S
        CooTemp(15).x = 0
        CooTemp(15).y = -72.44999726414683
        CooTemp(15).z = -45
        'O
        CooTemp(16).x = -72.44999726414683
        CooTemp(16).y = 0
        CooTemp(16).z = -45

        ' Face 1 joins corners 1, 2, 6 and 5, which all have y = -45. The other faces follow the
        ' same pattern: face 2 lies on x = +45, face 3 on y = +45, face 4 on x = -45, face 5 on z
        ' = -45 and face 6 on z = +45.
        Cubo(1).v1 = 1
        Cubo(1).v2 = 2
        Cubo(1).v3 = 6
        Cubo(1).v4 = 5
        ' The baric point is read only by the distance loop, where it decides the painting order.
        Cubo(1).baric.x = 45
        Cubo(1).baric.y = 0
        Cubo(1).baric.z = 45
        Cubo(1).Colore = 16
        Cubo(1).Txt = 1

        Cubo(2).v1 = 2
        Cubo(2).v2 = 3
        Cubo(2).v3 = 7
        Cubo(2).v4 = 6
        Cubo(2).baric.x = 90
        Cubo(2).baric.y = 45
        Cubo(2).baric.z = 45
        Cubo(2).Colore = 92
        Cubo(2).Txt = 2

        Cubo(3).v1 = 3
        Cubo(3).v2 = 7
        Cubo(3).v3 = 8
        Cubo(3).v4 = 4
        Cubo(3).baric.x = 45
        Cubo(3).baric.y = 90
        Cubo(3).baric.z = 45
        Cubo(3).Colore = 10
        Cubo(3).Txt = 3

        Cubo(4).v1 = 1
        Cubo(4).v2 = 4
        Cubo(4).v3 = 8
        Cubo(4).v4 = 5
        Cubo(4).baric.x = 0
        Cubo(4).baric.y = 45
        Cubo(4).baric.z = 45
        Cubo(4).Colore = 98
        Cubo(4).Txt = 4

        Cubo(5).v1 = 1
        Cubo(5).v2 = 2
        Cubo(5).v3 = 3
        Cubo(5).v4 = 4
        Cubo(5).baric.x = 45
        Cubo(5).baric.y = 45
        Cubo(5).baric.z = 0
        Cubo(5).Colore = 136
        Cubo(5).Txt = 5

        Cubo(6).v1 = 5
        Cubo(6).v2 = 6
        Cubo(6).v3 = 7
        Cubo(6).v4 = 8
        Cubo(6).baric.x = 45
        Cubo(6).baric.y = 45
        Cubo(6).baric.z = 90
        Cubo(6).Colore = 130
        Cubo(6).Txt = 6

        'Punti Cardinali Griglia Cubo 3D
        'N
        Cubo(7).v1 = 13
        Cubo(7).v2 = 13
        Cubo(7).v3 = 13
        Cubo(7).v4 = 13
        Cubo(7).baric = CooTemp(13)
        Cubo(7).Colore = 130
        Cubo(7).Txt = 7
        'E
        Cubo(8).v1 = 14
        Cubo(8).v2 = 14
        Cubo(8).v3 = 14
        Cubo(8).v4 = 14
        Cubo(8).baric = CooTemp(14)
        Cubo(8).Colore = 130
        Cubo(8).Txt = 8
        'S
        Cubo(9).v1 = 15
        Cubo(9).v2 = 15
        Cubo(9).v3 = 15
        Cubo(9).v4 = 15
        Cubo(9).baric = CooTemp(15)
        Cubo(9).Colore = 130
        Cubo(9).Txt = 9
        'O
        Cubo(10).v1 = 16
        Cubo(10).v2 = 16
        Cubo(10).v3 = 16
        Cubo(10).v4 = 16
        Cubo(10).baric = CooTemp(16)
        Cubo(10).Colore = 130
        Cubo(10).Txt = 10

        '****************************************
        '** Costruzione testi delle facce      **
        '****************************************
        '**FACCIA SUD**
        ReDim VectCubo(1).Vertex(8)
        VectCubo(1).nt = 4

        VectCubo(1).Vertex(1).x = 0
        VectCubo(1).Vertex(1).z = 0
        VectCubo(1).Vertex(1).y = -45

        VectCubo(1).Vertex(2).x = -15 * 1
        VectCubo(1).Vertex(2).z = 15
        VectCubo(1).Vertex(2).y = -45

        VectCubo(1).Vertex(3).x = 0
        VectCubo(1).Vertex(3).z = 0
        VectCubo(1).Vertex(3).y = -45

        VectCubo(1).Vertex(4).x = 15 * 1
        VectCubo(1).Vertex(4).z = 15
        VectCubo(1).Vertex(4).y = -45

        VectCubo(1).Vertex(5).x = 0
        VectCubo(1).Vertex(5).z = 0
        VectCubo(1).Vertex(5).y = -45

        VectCubo(1).Vertex(6).x = 0
        VectCubo(1).Vertex(6).z = -15
        VectCubo(1).Vertex(6).y = -45

        VectCubo(1).Vertex(7).x = -15 * 2.25
        VectCubo(1).Vertex(7).z = 0
        VectCubo(1).Vertex(7).y = -45

        VectCubo(1).Vertex(8).x = -15 * 1.5
        VectCubo(1).Vertex(8).z = 0
        VectCubo(1).Vertex(8).y = -45

        '**FACCIA EST**
        ReDim VectCubo(2).Vertex(8)
        VectCubo(2).nt = 4

        VectCubo(2).Vertex(1).x = 45
        VectCubo(2).Vertex(1).z = 15
        VectCubo(2).Vertex(1).y = 15

        VectCubo(2).Vertex(2).x = 45
        VectCubo(2).Vertex(2).z = -15
        VectCubo(2).Vertex(2).y = -15

        VectCubo(2).Vertex(3).x = 45
        VectCubo(2).Vertex(3).z = 15
        VectCubo(2).Vertex(3).y = -15

        VectCubo(2).Vertex(4).x = 45
        VectCubo(2).Vertex(4).z = -15
        VectCubo(2).Vertex(4).y = 15

        VectCubo(2).Vertex(5).x = 45
        VectCubo(2).Vertex(5).z = 0
        VectCubo(2).Vertex(5).y = -15 * 2.25

        VectCubo(2).Vertex(6).x = 45
        VectCubo(2).Vertex(6).z = 0
        VectCubo(2).Vertex(6).y = -15 * 1.5

        VectCubo(2).Vertex(7).x = 45
        VectCubo(2).Vertex(7).z = 15 * 0.375
        VectCubo(2).Vertex(7).y = -15 * 1.875

        VectCubo(2).Vertex(8).x = 45
        VectCubo(2).Vertex(8).z = -15 * 0.375
        VectCubo(2).Vertex(8).y = -15 * 1.875


        '**FACCIA NORD**
        ReDim VectCubo(3).Vertex(10)
        VectCubo(3).nt = 5

        VectCubo(3).Vertex(1).x = 0
        VectCubo(3).Vertex(1).z = 0
        VectCubo(3).Vertex(1).y = 45

        VectCubo(3).Vertex(2).x = 15
        VectCubo(3).Vertex(2).z = 15
        VectCubo(3).Vertex(2).y = 45

        VectCubo(3).Vertex(3).x = 0
        VectCubo(3).Vertex(3).z = 0
        VectCubo(3).Vertex(3).y = 45

        VectCubo(3).Vertex(4).x = -15
        VectCubo(3).Vertex(4).z = 15
        VectCubo(3).Vertex(4).y = 45

        VectCubo(3).Vertex(5).x = 0
        VectCubo(3).Vertex(5).z = 0
        VectCubo(3).Vertex(5).y = 45

        VectCubo(3).Vertex(6).x = 0
        VectCubo(3).Vertex(6).z = -15
        VectCubo(3).Vertex(6).y = 45

        VectCubo(3).Vertex(7).x = 15 * 2.25
        VectCubo(3).Vertex(7).z = 0
        VectCubo(3).Vertex(7).y = 45

        VectCubo(3).Vertex(8).x = 15 * 1.5
        VectCubo(3).Vertex(8).z = 0
        VectCubo(3).Vertex(8).y = 45

        VectCubo(3).Vertex(9).x = 15 * 1.875
        VectCubo(3).Vertex(9).z = 15 * 0.375
        VectCubo(3).Vertex(9).y = 45

        VectCubo(3).Vertex(10).x = 15 * 1.875
        VectCubo(3).Vertex(10).z = -15 * 0.375
        VectCubo(3).Vertex(10).y = 45

        '**FACCIA OVEST**
        ReDim VectCubo(4).Vertex(8)
        ' With nt = 3 the segment loop reads only Vertex 1 to 6 of the eight allocated.
        VectCubo(4).nt = 3

        VectCubo(4).Vertex(1).x = -45
        VectCubo(4).Vertex(1).z = 15
        VectCubo(4).Vertex(1).y = 15

        VectCubo(4).Vertex(2).x = -45
        VectCubo(4).Vertex(2).z = -15
        VectCubo(4).Vertex(2).y = -15

        VectCubo(4).Vertex(3).x = -45
        VectCubo(4).Vertex(3).z = 15
        VectCubo(4).Vertex(3).y = -15

        VectCubo(4).Vertex(4).x = -45
        VectCubo(4).Vertex(4).z = -15
        VectCubo(4).Vertex(4).y = 15

        VectCubo(4).Vertex(5).x = -45
        VectCubo(4).Vertex(5).z = 0
        VectCubo(4).Vertex(5).y = 15 * 2.25

        VectCubo(4).Vertex(6).x = -45
        VectCubo(4).Vertex(6).z = 0
        VectCubo(4).Vertex(6).y = 15 * 1.5

        '**FACCIA Z = -45**
        ReDim VectCubo(5).Vertex(8)
        VectCubo(5).nt = 4

        'Cubo nodo costruzione
        VectCubo(5).Vertex(1).x = 15
        VectCubo(5).Vertex(1).y = -15
        VectCubo(5).Vertex(1).z = -45

        VectCubo(5).Vertex(2).x = -15
        VectCubo(5).Vertex(2).y = 15
        VectCubo(5).Vertex(2).z = -45

        VectCubo(5).Vertex(3).x = 15
        VectCubo(5).Vertex(3).y = -15
        VectCubo(5).Vertex(3).z = -45

        VectCubo(5).Vertex(4).x = -15
        VectCubo(5).Vertex(4).y = -15
        VectCubo(5).Vertex(4).z = -45

        VectCubo(5).Vertex(5).x = -15
        VectCubo(5).Vertex(5).y = 15
        VectCubo(5).Vertex(5).z = -45

        VectCubo(5).Vertex(6).x = 15
        VectCubo(5).Vertex(6).y = 15
        VectCubo(5).Vertex(6).z = -45

        VectCubo(5).Vertex(7).x = -15 * 2.25
        VectCubo(5).Vertex(7).y = 0
        VectCubo(5).Vertex(7).z = -45

        VectCubo(5).Vertex(8).x = -15 * 1.5
        VectCubo(5).Vertex(8).y = 0
        VectCubo(5).Vertex(8).z = -45

        '**FACCIA Z = 45**
        ReDim VectCubo(6).Vertex(10)
        VectCubo(6).nt = 5

        'Cubo nodo costruzione
        VectCubo(6).Vertex(1).x = 15
        VectCubo(6).Vertex(1).y = 15
        VectCubo(6).Vertex(1).z = 45

        VectCubo(6).Vertex(2).x = -15
        VectCubo(6).Vertex(2).y = -15
        VectCubo(6).Vertex(2).z = 45

        VectCubo(6).Vertex(3).x = 15
        VectCubo(6).Vertex(3).y = 15
        VectCubo(6).Vertex(3).z = 45

        VectCubo(6).Vertex(4).x = -15
        VectCubo(6).Vertex(4).y = 15
        VectCubo(6).Vertex(4).z = 45

        VectCubo(6).Vertex(5).x = -15
        VectCubo(6).Vertex(5).y = -15
        VectCubo(6).Vertex(5).z = 45

        VectCubo(6).Vertex(6).x = 15
        VectCubo(6).Vertex(6).y = -15
        VectCubo(6).Vertex(6).z = 45

        VectCubo(6).Vertex(7).x = -15 * 2.25
        VectCubo(6).Vertex(7).y = 0
        VectCubo(6).Vertex(7).z = 45

        VectCubo(6).Vertex(8).x = -15 * 1.5
        VectCubo(6).Vertex(8).y = 0
        VectCubo(6).Vertex(8).z = 45

        VectCubo(6).Vertex(9).x = -15 * 1.875
        VectCubo(6).Vertex(9).y = 15 * 0.375
        VectCubo(6).Vertex(9).z = 45
        VectCubo(6).Vertex(10).x = -15 * 1.875
        VectCubo(6).Vertex(10).y = -15 * 0.375
        VectCubo(6).Vertex(10).z = 45


        '**PUNTI CARDINALI**
        'N
        ReDim VectCubo(7).Vertex(6)
        VectCubo(7).nt = 3

        'Cubo nodo costruzione
        VectCubo(7).Vertex(1).x = -15 * 0.75
        VectCubo(7).Vertex(1).z = -15 * 3
        VectCubo(7).Vertex(1).y = CooTemp(13).y

        VectCubo(7).Vertex(2).x = -15 * 0.75
        VectCubo(7).Vertex(2).z = -45
        VectCubo(7).Vertex(2).y = 98.16428297843254

        VectCubo(7).Vertex(3).x = -15 * 0.75
        VectCubo(7).Vertex(3).z = -45
        VectCubo(7).Vertex(3).y = 98.16428297843254

        VectCubo(7).Vertex(4).x = 15 * 0.75
        VectCubo(7).Vertex(4).z = -45
        VectCubo(7).Vertex(4).y = CooTemp(13).y

        VectCubo(7).Vertex(5).x = 15 * 0.75
        VectCubo(7).Vertex(5).z = -15 * 3
        VectCubo(7).Vertex(5).y = CooTemp(13).y

        VectCubo(7).Vertex(6).x = 15 * 0.75
        VectCubo(7).Vertex(6).z = -45
        VectCubo(7).Vertex(6).y = 98.16428297843254

        'E
        ReDim VectCubo(8).Vertex(8)
        VectCubo(8).nt = 4

        VectCubo(8).Vertex(1).x = CooTemp(14).x
        VectCubo(8).Vertex(1).z = -45
        VectCubo(8).Vertex(1).y = -12.857142857142858

        VectCubo(8).Vertex(2).x = CooTemp(14).x
        VectCubo(8).Vertex(2).z = -45
        VectCubo(8).Vertex(2).y = 12.857142857142858

        VectCubo(8).Vertex(3).x = CooTemp(14).x
        VectCubo(8).Vertex(3).z = -45
        VectCubo(8).Vertex(3).y = -12.857142857142858

        VectCubo(8).Vertex(4).x = 94.94999726414683
        VectCubo(8).Vertex(4).z = -45
        VectCubo(8).Vertex(4).y = -12.857142857142858

        VectCubo(8).Vertex(5).x = CooTemp(14).x
        VectCubo(8).Vertex(5).z = -45
        VectCubo(8).Vertex(5).y = 12.857142857142858

        VectCubo(8).Vertex(6).x = 94.94999726414683
        VectCubo(8).Vertex(6).z = -45
        VectCubo(8).Vertex(6).y = 12.857142857142858

        VectCubo(8).Vertex(7).x = CooTemp(14).x
        VectCubo(8).Vertex(7).z = -45
        VectCubo(8).Vertex(7).y = 0

        VectCubo(8).Vertex(8).x = 90.44999726414683
        VectCubo(8).Vertex(8).z = -45
        VectCubo(8).Vertex(8).y = 0

        'S
        ReDim VectCubo(9).Vertex(10)
        VectCubo(9).nt = 5

        'Cubo nodo costruzione
        VectCubo(9).Vertex(1).x = -15 * 0.75
        VectCubo(9).Vertex(1).z = -45
        VectCubo(9).Vertex(1).y = -98.16428297843254

        VectCubo(9).Vertex(2).x = 15 * 0.75
        VectCubo(9).Vertex(2).z = -45
        VectCubo(9).Vertex(2).y = -98.16428297843254

        VectCubo(9).Vertex(3).x = 15 * 0.75
        VectCubo(9).Vertex(3).z = -45
        VectCubo(9).Vertex(3).y = -98.16428297843254

        VectCubo(9).Vertex(4).x = 15 * 0.75
        VectCubo(9).Vertex(4).z = -45
        VectCubo(9).Vertex(4).y = -85.30714012128969

        VectCubo(9).Vertex(5).x = 15 * 0.75
        VectCubo(9).Vertex(5).z = -45
        VectCubo(9).Vertex(5).y = -85.30714012128969

        VectCubo(9).Vertex(6).x = -15 * 0.75
        VectCubo(9).Vertex(6).z = -45
        VectCubo(9).Vertex(6).y = -85.30714012128969

        VectCubo(9).Vertex(7).x = -15 * 0.75
        VectCubo(9).Vertex(7).z = -45
        VectCubo(9).Vertex(7).y = -85.30714012128969

        VectCubo(9).Vertex(8).x = -15 * 0.75
        VectCubo(9).Vertex(8).z = -45
        VectCubo(9).Vertex(8).y = CooTemp(15).y

        VectCubo(9).Vertex(9).x = -15 * 0.75
        VectCubo(9).Vertex(9).z = -45
        VectCubo(9).Vertex(9).y = CooTemp(15).y

        VectCubo(9).Vertex(10).x = 15 * 0.75
        VectCubo(9).Vertex(10).z = -45
        VectCubo(9).Vertex(10).y = CooTemp(15).y

        'O
        ReDim VectCubo(10).Vertex(8)
        VectCubo(10).nt = 4

        'Cubo nodo costruzione
        VectCubo(10).Vertex(1).x = CooTemp(16).x
        VectCubo(10).Vertex(1).z = -45
        VectCubo(10).Vertex(1).y = -12.857142857142858

        VectCubo(10).Vertex(2).x = -94.94999726414683
        VectCubo(10).Vertex(2).z = -45
        VectCubo(10).Vertex(2).y = -12.857142857142858

        VectCubo(10).Vertex(3).x = -94.94999726414683
        VectCubo(10).Vertex(3).z = -45
        VectCubo(10).Vertex(3).y = -12.857142857142858

        VectCubo(10).Vertex(4).x = -94.94999726414683
        VectCubo(10).Vertex(4).z = -45
        VectCubo(10).Vertex(4).y = 12.857142857142858

        VectCubo(10).Vertex(5).x = -94.94999726414683
        VectCubo(10).Vertex(5).z = -45
        VectCubo(10).Vertex(5).y = 12.857142857142858

        VectCubo(10).Vertex(6).x = CooTemp(16).x
        VectCubo(10).Vertex(6).z = -45
        VectCubo(10).Vertex(6).y = 12.857142857142858

        VectCubo(10).Vertex(7).x = CooTemp(16).x
        VectCubo(10).Vertex(7).z = -45
        VectCubo(10).Vertex(7).y = 12.857142857142858

        VectCubo(10).Vertex(8).x = CooTemp(16).x
        VectCubo(10).Vertex(8).z = -45
        VectCubo(10).Vertex(8).y = -12.857142857142858


        'Posizione dell'osservatore
        Coo2.x = DistPtoVis * s1
        Coo2.y = -DistPtoVis * c1
        Coo2.z = DistPtoVis * c2

        'Calcolo la distanza di ciascuna faccia dall'osservatore
        For k = 1 To 10
            D1X = Coo2.x - Cubo(k).baric.x
            D1Y = Coo2.y - Cubo(k).baric.y
            D1Z = Coo2.z - Cubo(k).baric.z
            ' The distance is negated so that an ascending sort puts the farthest item first. With
            ' the viewer at (0, -1000, 0), face 1 (baric y 0) gets about -1002 and face 3 (baric y
            ' 90) gets about -1091, so face 3 is sorted ahead of face 1 and painted first.
            DistCuboVis(k) = Sqrt(D1X * D1X + D1Y * D1Y + D1Z * D1Z) * -1
        Next

        ' Sorts elements 1 to 10 of both arrays together by key and leaves index 0 untouched.
        ' Afterwards Cubo(1) is the farthest item. VectCubo is not reordered, because each item's
        ' Txt still points to its own lettering.
        Array.Sort(DistCuboVis, Cubo, 1, 10)

        ' The AngVert threshold decides the layering of the compass square. At 100 or below it is
        ' painted before the faces, so the cube covers it; above 100 the same square is painted
        ' after them, on top.
        If AngVert <= 100 Then
            P.Width = 3
            'Bussola vettore
            POLY(0).X = From3Dto2DX(CooTemp(9).x, CooTemp(9).y, CooTemp(9).z, s1, c1, s2, c2) + EsseX
            POLY(0).Y = FinY3D - From3Dto2DY(CooTemp(9).x, CooTemp(9).y, CooTemp(9).z, s1, c1, s2, c2) - EsseY
            POLY(1).X = From3Dto2DX(CooTemp(10).x, CooTemp(10).y, CooTemp(10).z, s1, c1, s2, c2) + EsseX
            POLY(1).Y = FinY3D - From3Dto2DY(CooTemp(10).x, CooTemp(10).y, CooTemp(10).z, s1, c1, s2, c2) - EsseY
            POLY(2).X = From3Dto2DX(CooTemp(11).x, CooTemp(11).y, CooTemp(11).z, s1, c1, s2, c2) + EsseX
            POLY(2).Y = FinY3D - From3Dto2DY(CooTemp(11).x, CooTemp(11).y, CooTemp(11).z, s1, c1, s2, c2) - EsseY
            POLY(3).X = From3Dto2DX(CooTemp(12).x, CooTemp(12).y, CooTemp(12).z, s1, c1, s2, c2) + EsseX
            POLY(3).Y = FinY3D - From3Dto2DY(CooTemp(12).x, CooTemp(12).y, CooTemp(12).z, s1, c1, s2, c2) - EsseY
            ' Repeats the first corner so all five slots of POLY hold a point of the same outline.
            POLY(4) = POLY(0)
            gBitmap.DrawPolygon(P, POLY)
        End If

        P.Width = 1

        ' Painter's order: nearer items are drawn later and overwrite farther ones, so no
        ' hidden-surface test is needed.
        For k = 1 To 10
            'faccia
            POLY(0).X = From3Dto2DX(CooTemp(Cubo(k).v1).x, CooTemp(Cubo(k).v1).y, CooTemp(Cubo(k).v1).z, s1, c1, s2, c2) + EsseX
            POLY(0).Y = FinY3D - From3Dto2DY(CooTemp(Cubo(k).v1).x, CooTemp(Cubo(k).v1).y, CooTemp(Cubo(k).v1).z, s1, c1, s2, c2) - EsseY
            POLY(1).X = From3Dto2DX(CooTemp(Cubo(k).v2).x, CooTemp(Cubo(k).v2).y, CooTemp(Cubo(k).v2).z, s1, c1, s2, c2) + EsseX
            POLY(1).Y = FinY3D - From3Dto2DY(CooTemp(Cubo(k).v2).x, CooTemp(Cubo(k).v2).y, CooTemp(Cubo(k).v2).z, s1, c1, s2, c2) - EsseY
            POLY(2).X = From3Dto2DX(CooTemp(Cubo(k).v3).x, CooTemp(Cubo(k).v3).y, CooTemp(Cubo(k).v3).z, s1, c1, s2, c2) + EsseX
            POLY(2).Y = FinY3D - From3Dto2DY(CooTemp(Cubo(k).v3).x, CooTemp(Cubo(k).v3).y, CooTemp(Cubo(k).v3).z, s1, c1, s2, c2) - EsseY
            POLY(3).X = From3Dto2DX(CooTemp(Cubo(k).v4).x, CooTemp(Cubo(k).v4).y, CooTemp(Cubo(k).v4).z, s1, c1, s2, c2) + EsseX
            POLY(3).Y = FinY3D - From3Dto2DY(CooTemp(Cubo(k).v4).x, CooTemp(Cubo(k).v4).y, CooTemp(Cubo(k).v4).z, s1, c1, s2, c2) - EsseY
            POLY(4) = POLY(0)
            ' The fill colour comes from the index stored on the item. Letter items 7 to 10 use
            ' index 130 like face 6, but their zero-area polygon paints almost nothing.
            B.Color = ColorTable(Cubo(k).Colore)
            gBitmap.FillPolygon(B, POLY)
            gBitmap.DrawPolygon(P, POLY)
            'testo faccia
            For i = 1 To VectCubo(Cubo(k).Txt).nt
                POLY(0).X = From3Dto2DX(VectCubo(Cubo(k).Txt).Vertex(i * 2 - 1).x, VectCubo(Cubo(k).Txt).Vertex(i * 2 - 1).y, VectCubo(Cubo(k).Txt).Vertex(i * 2 - 1).z, s1, c1, s2, c2) + EsseX
                POLY(0).Y = FinY3D - From3Dto2DY(VectCubo(Cubo(k).Txt).Vertex(i * 2 - 1).x, VectCubo(Cubo(k).Txt).Vertex(i * 2 - 1).y, VectCubo(Cubo(k).Txt).Vertex(i * 2 - 1).z, s1, c1, s2, c2) - EsseY
                POLY(1).X = From3Dto2DX(VectCubo(Cubo(k).Txt).Vertex(i * 2).x, VectCubo(Cubo(k).Txt).Vertex(i * 2).y, VectCubo(Cubo(k).Txt).Vertex(i * 2).z, s1, c1, s2, c2) + EsseX
                POLY(1).Y = FinY3D - From3Dto2DY(VectCubo(Cubo(k).Txt).Vertex(i * 2).x, VectCubo(Cubo(k).Txt).Vertex(i * 2).y, VectCubo(Cubo(k).Txt).Vertex(i * 2).z, s1, c1, s2, c2) - EsseY
                ' Faces with Txt 1, 4 or 5 get light strokes and faces with Txt 2, 3 or 6 get dark
                ' strokes, one pixel wide. The cardinal letters, Txt 7 to 10, fall to the Else
                ' branch and are drawn gray at two pixels.
                If Cubo(k).Txt = 1 Or Cubo(k).Txt = 4 Or Cubo(k).Txt = 5 Then
                    Pen2.Color = Color.FromArgb(255, 225, 225, 225)
                    Pen2.Width = 1
                ElseIf Cubo(k).Txt = 2 Or Cubo(k).Txt = 3 Or Cubo(k).Txt = 6 Then
                    Pen2.Color = Color.FromArgb(255, 25, 25, 25)
                    Pen2.Width = 1
                Else
                    Pen2.Color = Color.Gray
                    Pen2.Width = 2
                End If
                gBitmap.DrawLine(Pen2, POLY(0), POLY(1))
            Next
        Next

        ' This is the complement of the earlier AngVert test, so the compass square is drawn
        ' exactly once per call.
        If AngVert > 100 Then
            P.Width = 3
            'Bussola vettore
            POLY(0).X = From3Dto2DX(CooTemp(9).x, CooTemp(9).y, CooTemp(9).z, s1, c1, s2, c2) + EsseX
            POLY(0).Y = FinY3D - From3Dto2DY(CooTemp(9).x, CooTemp(9).y, CooTemp(9).z, s1, c1, s2, c2) - EsseY
            POLY(1).X = From3Dto2DX(CooTemp(10).x, CooTemp(10).y, CooTemp(10).z, s1, c1, s2, c2) + EsseX
            POLY(1).Y = FinY3D - From3Dto2DY(CooTemp(10).x, CooTemp(10).y, CooTemp(10).z, s1, c1, s2, c2) - EsseY
            POLY(2).X = From3Dto2DX(CooTemp(11).x, CooTemp(11).y, CooTemp(11).z, s1, c1, s2, c2) + EsseX
            POLY(2).Y = FinY3D - From3Dto2DY(CooTemp(11).x, CooTemp(11).y, CooTemp(11).z, s1, c1, s2, c2) - EsseY
            POLY(3).X = From3Dto2DX(CooTemp(12).x, CooTemp(12).y, CooTemp(12).z, s1, c1, s2, c2) + EsseX
            POLY(3).Y = FinY3D - From3Dto2DY(CooTemp(12).x, CooTemp(12).y, CooTemp(12).z, s1, c1, s2, c2) - EsseY
            POLY(4) = POLY(0)
            gBitmap.DrawPolygon(P, POLY)
        End If
        ' The pens and the brush are no longer needed once the cube bitmap is complete.
        Pen2.Dispose()
        P.Dispose()
        B.Dispose()

        ' Places the cube at x = FinX3D - 121 and y = -5. With FinX3D = 800 the bitmap spans
        ' columns 679 to 805, so its outer 5 pixels fall beyond the right and top edges.
        BufferGraphic.DrawImage(Bitmap, FinX3D - 126 + 5, -5, 126, 126)
        ' The bitmap and its Graphics are disposed only after DrawImage has copied them.
        gBitmap.Dispose()
        Bitmap.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a grid on the plane z = MinZ_V3D across the X and Y ranges. Each line end is
    ''' projected, converted with RealToScreenX3D and RealToScreenY3D, and the line is drawn only
    ''' when OutOfScreen3D returns False for it.
    ''' </summary>
    Private Sub DisegnaGriglia(ByVal MinX_V3D As Double, ByVal MaxX_V3D As Double, ByVal MinY_V3D As Double, ByVal MaxY_V3D As Double, ByVal MinZ_V3D As Double, ByVal MaxZ_V3D As Double, ByVal BufferGraphic As Graphics, ByVal Clr As Short, ByVal s1 As Double, ByVal c1 As Double, ByVal s2 As Double, ByVal c2 As Double)
        Dim x1 As Single
        Dim y1 As Single
        Dim x2 As Single
        Dim y2 As Single
        Dim i As Double
        Dim P As Pen
        P = New Pen(Color.Gray)
        ' Clr 0 gives gray and Clr 1 gives dark gray; any other value keeps the gray the pen was
        ' created with.
        Select Case Clr
            Case 0
                P.Color = Color.Gray
            Case 1
                P.Color = Color.FromArgb(255, 48, 48, 48)
        End Select
        ' Dividing by 10.01 rather than 10 gives 11 lines, keeping the last one from being dropped
        ' by rounding. For a range of 0 to 100 the step is about 9.99, lines fall at 0, 9.99 and
        ' so on up to 99.9, and the next value, 109.9, ends the loop.
        For i = MinX_V3D To MaxX_V3D Step (MaxX_V3D - MinX_V3D) / 10.01
            x1 = RealToScreenX3D(From3Dto2DX(i, MinY_V3D, MinZ_V3D, s1, c1, s2, c2))
            y1 = RealToScreenY3D(From3Dto2DY(i, MinY_V3D, MinZ_V3D, s1, c1, s2, c2))
            x2 = RealToScreenX3D(From3Dto2DX(i, MaxY_V3D, MinZ_V3D, s1, c1, s2, c2))
            y2 = RealToScreenY3D(From3Dto2DY(i, MaxY_V3D, MinZ_V3D, s1, c1, s2, c2))
            If OutOfScreen3D(x1, y1, x2, y2) = False Then
                BufferGraphic.DrawLine(P, x1, y1, x2, y2)
            End If
        Next i
        ' The second family of lines runs along x at each y step, on the same z plane, to complete
        ' the grid.
        For i = MinY_V3D To MaxY_V3D Step (MaxY_V3D - MinY_V3D) / 10.01
            x1 = RealToScreenX3D(From3Dto2DX(MinX_V3D, i, MinZ_V3D, s1, c1, s2, c2))
            y1 = RealToScreenY3D(From3Dto2DY(MinX_V3D, i, MinZ_V3D, s1, c1, s2, c2))
            x2 = RealToScreenX3D(From3Dto2DX(MaxX_V3D, i, MinZ_V3D, s1, c1, s2, c2))
            y2 = RealToScreenY3D(From3Dto2DY(MaxX_V3D, i, MinZ_V3D, s1, c1, s2, c2))
            If OutOfScreen3D(x1, y1, x2, y2) = False Then
                BufferGraphic.DrawLine(P, x1, y1, x2, y2)
            End If
        Next i
        P.Dispose()
    End Sub


    ''' <summary>
    ''' A gradient at 90 degrees runs from light gray at the top of the picture box to near black at
    ''' the bottom, covering the whole client size.
    ''' </summary>
    Private Sub SfondoGradiente3D(ByVal BufferGraphic As Graphics)
        Dim sfondo As Rectangle = New Rectangle(0, 0, PicCAD3D.Width, PicCAD3D.Height)
        Using lineBrush As Drawing2D.LinearGradientBrush = New Drawing2D.LinearGradientBrush(sfondo, Color.FromArgb(255, 195, 198, 203), Color.FromArgb(255, 24, 25, 28), 90.0F, False)
            BufferGraphic.FillRectangle(lineBrush, sfondo)
        End Using
    End Sub

    ''' <summary>
    ''' Recomputes the view extents and the scale factor, replaces the off-screen buffers at the new
    ''' size and redraws the 3D view.
    ''' </summary>
    Private Sub PicCAD3D_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles PicCAD3D.Resize
        Dim Msg As String
        ' A minimized window or a form still loading skips the rebuild entirely, so the existing
        ' buffers and scale are kept.
        If Me.WindowState = System.Windows.Forms.FormWindowState.Minimized Then Exit Sub
        If OnLoading = True Then Exit Sub
        Me.FinX3D = CShort(PicCAD3D.Width)
        Me.FinY3D = CShort(PicCAD3D.Height)
        ' A zero-sized picture box would make zero-sized bitmaps, so the handler stops here, after
        ' FinX3D and FinY3D are already updated.
        If FinX3D <= 0 Or FinY3D <= 0 Then Exit Sub
        ' Takes the smaller of the two axis scales, each leaving a 10-pixel margin, so the whole
        ' model range fits. For a 610 by 410 box and a 100 by 100 range, 600/100 = 6 is at least
        ' 400/100 = 4, so FattScreen3D becomes 4.
        If (FinX3D - 10) / (Me.MaxX3D - Me.MinX3D) >= (FinY3D - 10) / (Me.MaxY3D - Me.MinY3D) Then
            Me.FattScreen3D = (FinY3D - 10) / (Me.MaxY3D - Me.MinY3D)
        Else
            Me.FattScreen3D = (FinX3D - 10) / (Me.MaxX3D - Me.MinX3D)
        End If

        Try
            ' The old buffers are held until their replacements exist, so the fields never refer
            ' to disposed objects while new ones are being built.
            Dim OldBitmap3D As Bitmap = BufferBitmap3D
            Dim OldBitmapTemp As Bitmap = BufferBitmapTemp
            Dim OldGraphic3D As Graphics = BufferGraphic3D
            Using gPic As Graphics = PicCAD3D.CreateGraphics()
                ' The new bitmaps are created from the picture box's Graphics so they take its
                ' resolution.
                BufferBitmap3D = New Bitmap(PicCAD3D.Size.Width, PicCAD3D.Size.Height, gPic)
                BufferBitmapTemp = New Bitmap(PicCAD3D.Size.Width, PicCAD3D.Size.Height, gPic)
            End Using
            BufferGraphic3D = Graphics.FromImage(BufferBitmap3D)
            ' The new drawing surface is configured through SetGDIPerformance before any drawing
            ' uses it.
            SetGDIPerformance(BufferGraphic3D, 0)
            ' The old Graphics is released before the bitmap it draws on.
            If OldGraphic3D IsNot Nothing Then OldGraphic3D.Dispose()
            If OldBitmap3D IsNot Nothing Then OldBitmap3D.Dispose()
            If OldBitmapTemp IsNot Nothing Then OldBitmapTemp.Dispose()
        Catch ex As Exception
            ' The failure is reported to the user and the handler returns without redrawing.
            Msg = ex.Message
            MessageBox.Show(Msg & "Errore imprevisto nella grafica 3D. Salvare il lavoro e riavviare il programma", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End Try
        ' Repaints into the freshly created buffer with the new size and scale.
        Me.DisegnaGrafica3D(BufferGraphic3D, False)
    End Sub

#End Region '"Sezione Disegno 3D"


End Class
