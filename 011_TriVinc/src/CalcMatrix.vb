''' <summary>
''' Matrix helpers for the least-squares fits (plane of the points here, roto-translation in 014_ArchPunti).
''' Every matrix and vector is 1-based: row and column 0 are unused.
''' </summary>
Public Class CalcMatrix

    ''' <summary>Transpose of A.</summary>
    Public Function Trasposta(ByVal A As Double(,)) As Double(,)
        Dim T(UBound(A, 2), UBound(A, 1)) As Double
        For i As Integer = 0 To UBound(A, 1)
            For j As Integer = 0 To UBound(A, 2)
                T(j, i) = A(i, j)
            Next
        Next
        Return T
    End Function

    ''' <summary>Product A·B.</summary>
    Public Function MMol(ByVal A As Double(,), ByVal B As Double(,)) As Double(,)
        Dim P(UBound(A, 1), UBound(B, 2)) As Double
        For i As Integer = 1 To UBound(A, 1)
            For j As Integer = 1 To UBound(B, 2)
                Dim s As Double = 0
                For k As Integer = 1 To UBound(A, 2)
                    s += A(i, k) * B(k, j)
                Next
                P(i, j) = s
            Next
        Next
        Return P
    End Function

    ''' <summary>
    ''' Solves A·x = b for the UBound(b) unknowns by Gauss elimination with partial pivoting; x is
    ''' written back into b. False when the system is singular.
    ''' </summary>
    Public Function LinEqu(ByRef A As Double(,), ByRef b As Double()) As Boolean
        Dim n As Integer = UBound(b)
        Dim scala As Double = 0
        For i As Integer = 1 To n
            For j As Integer = 1 To n
                scala = Math.Max(scala, Math.Abs(A(i, j)))
            Next
        Next
        If scala = 0 Then Return False
        For k As Integer = 1 To n
            Dim piv As Integer = k
            For i As Integer = k + 1 To n
                If Math.Abs(A(i, k)) > Math.Abs(A(piv, k)) Then piv = i
            Next
            If Math.Abs(A(piv, k)) <= scala * 1.0E-12 Then Return False
            If piv <> k Then
                For j As Integer = 1 To n
                    Dim t As Double = A(k, j) : A(k, j) = A(piv, j) : A(piv, j) = t
                Next
                Dim tb As Double = b(k) : b(k) = b(piv) : b(piv) = tb
            End If
            For i As Integer = k + 1 To n
                Dim f As Double = A(i, k) / A(k, k)
                For j As Integer = k To n
                    A(i, j) -= f * A(k, j)
                Next
                b(i) -= f * b(k)
            Next
        Next
        For i As Integer = n To 1 Step -1
            Dim s As Double = b(i)
            For j As Integer = i + 1 To n
                s -= A(i, j) * b(j)
            Next
            b(i) = s / A(i, i)
        Next
        Return True
    End Function

End Class
