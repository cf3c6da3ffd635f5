''' <summary>
''' Checks the linear-algebra and fitting routines on exact data: matrix inversion with a solve,
''' polynomial, affine, bivariate polynomial and Zernike least-squares fits, and median and sort.
''' The Tol comparer lets Assert.Equal compare whole arrays of doubles within an absolute tolerance.
''' </summary>
Public Class FitTests
    <Fact>
    Public Sub MatrixInversionSolvesAndInverts()
        ' Row and column 0 are unused; the 3x3 system occupies indices 1 to 3.
        Dim A(,) As Double = {{0, 0, 0, 0}, {0, 2, 1, 1}, {0, 1, 3, 2}, {0, 1, 0, 0}}
        Dim Am As Double(,) = CType(A.Clone(), Double(,))
        Dim B() As Double = {0, 4, 5, 6}
        ' Am comes back as the inverse and B as the solution, and both are checked against the
        ' untouched copy A.
        Assert.True(MathLib.MatrixInversion(Am, B, 3))
        Dim C(3, 3) As Double
        MathLib.MatrixMult(A, Am, C, 3)
        For i = 1 To 3
            Assert.Equal({0, 4, 5, 6}(i), A(i, 1) * B(1) + A(i, 2) * B(2) + A(i, 3) * B(3), 9)
            For j = 1 To 3
                Assert.Equal(If(i = j, 1.0, 0.0), C(i, j), 9)
            Next
        Next
    End Sub

    ' Exact data: each fit returns the model it was made from.
    <Fact>
    Public Sub PolyAffineBiPolyAndZernikeFitsRecoverTheirModels()
        Dim X() As Double = {0, 1, 2, 3, 4, 5}, Y(5) As Double, Co() As Double = Nothing
        For i = 0 To 5 : Y(i) = 1 + 2 * X(i) + 3 * X(i) ^ 2 : Next
        Assert.True(MathLib.PolyLSF(X, Y, 6, Co, 2))
        Assert.Equal({1.0, 2.0, 3.0}, {Co(0), Co(1), Co(2)}, New Tol(1.0E-9))

        Dim XY(4), UV(4) As MathLib.Vect2, Aff As MathLib.AffineType
        Dim Xs(24), Ys(24), Zs(24) As Double, P(24) As MathLib.Vect3
        For k = 0 To 24
            ' 5x5 grid from -0.4 to 0.4 in steps of 0.2.
            Xs(k) = (k Mod 5) / 5 - 0.4 : Ys(k) = (k \ 5) / 5 - 0.4
            Zs(k) = 1 + 2 * Xs(k) - Ys(k) + 0.5 * Xs(k) * Ys(k)
            P(k).X = Xs(k) : P(k).Y = Ys(k)
            P(k).Z = 0.3 * MathLib.Zernike(3, Xs(k), Ys(k)) + 0.1 * MathLib.Zernike(1, Xs(k), Ys(k))
        Next
        For k = 1 To 4
            XY(k).X = k : XY(k).Y = k * k
            ' U = 2X - 3Y + 5 and V = 0.5X + Y - 1 with X = k and Y = k^2, so the fit residual is
            ' zero.
            UV(k).X = 2 * k - 3 * k * k + 5 : UV(k).Y = 0.5 * k + k * k - 1
        Next
        Assert.Equal(0.0, MathLib.AffineFit(XY, UV, 4, Aff), 9)
        Assert.Equal({2.0, -3.0, 5.0, 0.5, 1.0, -1.0}, {Aff.A, Aff.B, Aff.U0, Aff.C, Aff.D, Aff.V0}, New Tol(1.0E-9))
        Dim BP() As Double = Nothing
        Assert.Equal(0.0, MathLib.BiPolyFit(Xs, Ys, Zs, 25, BP, MathLib.BiPolyNumTerms(2)), 9)
        Assert.Equal(1 + 2 * 0.3 - 0.7 + 0.5 * 0.3 * 0.7, MathLib.BipolySurface(BP, 5, 0.3, 0.7), 9)
        Dim Zr() As Double = Nothing
        Assert.True(MathLib.ZernikeFit(P, 25, Zr, 8))
        ' Coefficients land at the Zernike index they were built with: 0.1 at 1 and 0.3 at 3.
        Assert.Equal({0.0, 0.1, 0.0, 0.3}, {Zr(0), Zr(1), Zr(2), Zr(3)}, New Tol(1.0E-9))
    End Sub

    <Fact>
    Public Sub MedianAndSortOfSmallArrays()
        Assert.Equal(3.0, MathLib.Median({5.0, 1, 4, 2, 3}, 5))
        Dim A() As Double = {2.0, 1.0}
        MathLib.Sort(A, 2)
        Assert.Equal({1.0, 2.0}, A)
    End Sub
End Class

Friend Class Tol
    Implements Collections.Generic.IEqualityComparer(Of Double)
    Private ReadOnly T As Double
    Sub New(T As Double)
        Me.T = T
    End Sub
    Public Overloads Function Equals(A As Double, B As Double) As Boolean Implements Collections.Generic.IEqualityComparer(Of Double).Equals
        Return Abs(A - B) <= T
    End Function
    ''' <summary>
    ''' A constant hash sends every pair to Equals, so the tolerance alone decides.
    ''' </summary>
    Public Overloads Function GetHashCode(A As Double) As Integer Implements Collections.Generic.IEqualityComparer(Of Double).GetHashCode
        Return 0
    End Function
End Class
