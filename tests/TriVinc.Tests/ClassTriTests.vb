Imports System.IO
Imports Xunit

Public Class ClassTriTests
    Public Sub New()
        TestHost.Init()
    End Sub

    ' A 10 x 10 square with a point in the middle, on a tilted plane z = 1 + 0.1x + 0.2y (1-based arrays).
    Private ReadOnly X As Double() = {0, 0, 10, 10, 0, 5}
    ''' <summary>
    ''' Slot 0 is unused; points 1 to 5 are (0,0), (10,0), (10,10), (0,10) and the centre (5,5).
    ''' </summary>
    Private ReadOnly Y As Double() = {0, 0, 0, 10, 10, 5}

    Private Function Z() As Double()
        ' Heights are computed for all six slots, slot 0 included, so the arrays keep the same
        ' length.
        Return Enumerable.Range(0, 6).Select(Function(i) 1 + 0.1 * X(i) + 0.2 * Y(i)).ToArray()
    End Function

    Private Function Triangola(tipoPiano As Short, vincoli As Integer(), inclusione As Integer, ByRef xt As Double(), ByRef yt As Double(), ByRef zt As Double()) As Boolean
        ' Each test gets its own temporary log file.
        Dim tri As New TriVinc.ClassTri(0.001) With {.FileLog = Path.GetTempFileName()}
        ' The output arrays are passed ByRef and come back holding three vertices per triangle,
        ' starting at index 1.
        Return tri.TriangolaPunti(X, Y, Z(), vincoli, inclusione, {0}, {0}, xt, yt, zt, 0, tipoPiano, 0, False)
    End Function

    <Theory>
    <InlineData(0S)>
    <InlineData(1S)>
    Public Sub TriangulatesClockwiseOnEachPlane(tipoPiano As Short)
        Dim xt(0), yt(0), zt(0) As Double
        Assert.True(Triangola(tipoPiano, {0}, 0, xt, yt, zt))
        ' The square with its centre point splits into four triangles, so UBound is 12 and 12 \ 3
        ' is 4.
        Assert.Equal(4, UBound(xt) \ 3)
        For k = 1 To 4
            ' This is the cross product of the two edges from the first vertex, and a negative
            ' value means clockwise. For example, (0,0), (5,5), (10,0) gives 5·0 − 10·5 = −50.
            Dim area = (xt(3 * k - 1) - xt(3 * k - 2)) * (yt(3 * k) - yt(3 * k - 2)) - (xt(3 * k) - xt(3 * k - 2)) * (yt(3 * k - 1) - yt(3 * k - 2))
            Assert.True(area < 0, "triangle " & k & " is not clockwise")
            ' Each vertex keeps its own height.
            Assert.Equal(1 + 0.1 * xt(3 * k) + 0.2 * yt(3 * k), zt(3 * k), 6)
        Next
    End Sub

    <Fact>
    Public Sub KeepsOnlyTrianglesInsideTheInclusionRing()
        ' Ring 1-2-5 (the triangle below the centre): only one triangle stays.
        Dim xt(0), yt(0), zt(0) As Double
        ' vincoli lists the ring vertices 1, 2 and 5 after the unused slot 0.
        Assert.True(Triangola(0, {0, 1, 2, 5}, 3, xt, yt, zt))
        ' A triangle that was dropped is left as zeros, so only triangles with a nonzero
        ' coordinate are counted.
        Dim kept = Enumerable.Range(1, UBound(xt) \ 3).Where(Function(k) xt(3 * k - 2) <> 0 OrElse xt(3 * k - 1) <> 0 OrElse xt(3 * k) <> 0 OrElse yt(3 * k) <> 0 OrElse yt(3 * k - 1) <> 0).Count()
        Assert.Equal(1, kept)
    End Sub

    <Fact>
    Public Sub EveryTriangleUnderTheToleranceBeforeTheThinPass()
        ' Flat square: each triangle (area 25) is below the tolerance 30; RappLati 1 then runs the thin-triangle pass.
        Dim xt(0), yt(0), zt(0) As Double
        Dim tri As New TriVinc.ClassTri(30) With {.FileLog = Path.GetTempFileName()}
        ' All heights are zero here, because New Double(5) {} is all zeros.
        Assert.True(tri.TriangolaPunti(X, Y, New Double(5) {}, {0}, 0, {0}, {0}, xt, yt, zt, 1, 0, 1, False))
        ' UBound 0 means no triangle is left in the output.
        Assert.Equal(0, UBound(xt))
    End Sub

    <Fact>
    Public Sub RunsFromTheStart()
        Dim log = Path.GetTempFileName()
        ' The arrays are given as semicolon lists, and "FileLog=" sets the property between the
        ' constructor argument and the call. Run still returns 0 while the log records the
        ' triangulation errors.
        Assert.Equal(0, Start.Program.Run({"TriVinc.ClassTri", "0.001", "FileLog=" & log, "TriangolaPunti", "0;0;10;10;0;5", "0;0;0;10;10;5", "0;1;2;3;4;9", "0", "0", "0", "0", "0", "0", "0", "0", "1", "0", "False"}))
        Assert.StartsWith("ERRORI NELLA FORMAZIONE DEI TRIANGOLI", File.ReadAllText(log))
    End Sub
End Class
