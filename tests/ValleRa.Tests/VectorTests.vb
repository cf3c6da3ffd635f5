''' <summary>
''' Checks that the in-place axis rotations match quaternion rotation, and that a projection maps
''' its J2000 centre to the screen centre and round-trips an off-centre pixel.
''' </summary>
Public Class VectorTests
    ' The axis rotations agree with the quaternion rotation about the same axis.
    <Fact>
    Public Sub RotationsAboutAxesAndQuaternions()
        Dim P As MathLib.Vect3 = MathLib.Vect3Make(1, 2, 3)
        ' RotateVV returns a rotated copy while RotAboutZ changes P itself, so both start from the
        ' same point.
        Dim Q As MathLib.Vect3 = QLib.RotateVV(P, MathLib.Vect3Make(0, 0, 1), 0.4)
        MathLib.RotAboutZ(P, 0.4)
        Assert.Equal(0.0, MathLib.Vect3Dist(P, Q), 9)
        Q = QLib.RotateVV(P, MathLib.Vect3Make(0, 1, 0), 0.7)
        MathLib.RotAboutY(P, 0.7)
        Assert.Equal(0.0, MathLib.Vect3Dist(P, Q), 9)
        P = MathLib.Vect3Make(0, 1, 0)
        MathLib.RotAboutX(P, PI / 2)
        ' Only the magnitude is checked, so the sense of the X rotation is not fixed here.
        Assert.Equal(1.0, Abs(P.Z), 9)
    End Sub

    ' J2000 to screen and back; a pixel 50,20 off centre lies atan(sqrt(2900)/1000) from it.
    <Fact>
    Public Sub ProjectionJ2000ToScreenAndBack()
        Dim P As New Projection(True)
        Dim Visible As Boolean
        Dim RA, Dec As Double
        P.SetScreen(400, 300, 1000)
        P.SetProjectionJ2000(1.0, 0.5, 0.3)
        Dim S As MathLib.Vect2 = P.J2000ToScreen(1.0, 0.5, Visible)
        Assert.True(Visible)
        Assert.Equal(400.0, S.X, 6)
        Assert.Equal(300.0, S.Y, 6)
        Assert.True(P.ScreenToJ2000(450, 280, RA, Dec))
        ' The offset is sqrt(50^2 + 20^2) = sqrt(2900) pixels, so 1000 acts as the projection
        ' distance in pixels.
        Assert.Equal(Atan(Sqrt(2900) / 1000), MathLib.ArcLengthRADec(1.0, 0.5, RA, Dec), 9)
        S = P.J2000ToScreen(RA, Dec, Visible)
        Assert.Equal(450.0, S.X, 6)
        Assert.Equal(280.0, S.Y, 6)
    End Sub
End Class
