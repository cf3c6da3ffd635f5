Public Class ComplexTests
    ' A cosine of one cycle over 8 points has all its power in bins 1 and 7 (forward scaled by 1/N);
    ' the inverse gives it back.
    <Fact>
    Public Sub FftOfACosineAndBack()
        Dim D(7) As MathLib.Vect2
        For n = 0 To 7 : D(n).X = Cos(2 * PI * n / 8) : Next
        ComplexLib.CFFT(True, 3, D)
        For n = 0 To 7
            Assert.Equal(If(n = 1 Or n = 7, 0.5, 0.0), MathLib.Length(D(n)), 9)
        Next
        ComplexLib.CFFT(False, 3, D)
        For n = 0 To 7
            Assert.Equal(Cos(2 * PI * n / 8), D(n).X, 9)
            Assert.Equal(0.0, D(n).Y, 9)
        Next
    End Sub

    ' A flat-phase aperture focuses to its brightest point at zero frequency, and the transform keeps
    ' the energy (Parseval); the autocorrelation at zero lag is the sum of squares.
    <Fact>
    Public Sub ApertureFieldFocusesAndKeepsItsEnergy()
        Dim Phase(63, 63) As Double, C(,) As MathLib.Vect2 = Nothing, I(,) As Double = Nothing
        ComplexLib.MakeApertureFromPhase(10, 0, 1, 6, Phase, C)
        Dim E0 As Double = 0
        For Each V In C : E0 += V.X ^ 2 + V.Y ^ 2 : Next
        ComplexLib.CFFT2D(True, 6, C)
        ComplexLib.Intensity(6, C, I)
        Dim E1 As Double = 0, Peak As Double = 0
        For Each V In I : E1 += V : Peak = Max(Peak, V) : Next
        Assert.Equal(Peak, I(0, 0))
        Assert.Equal(1.0, E1 * 64 * 64 / E0, 9)
        Dim AC(,) As MathLib.Vect2 = Nothing
        ComplexLib.Autocorrelate(6, I, AC)
        Dim S2 As Double = 0
        For Each V In I : S2 += V * V : Next
        Assert.Equal(1.0, AC(0, 0).X / S2, 9)
    End Sub
End Class
