''' <summary>
''' Maps between screen pixels, unit direction vectors and sky angles for a view centred on a chosen
''' direction. A world vector is turned into the view frame by rotating it with Qrot. It is then
''' placed on screen either orthographically from the unit sphere or, when TangentPlane is set, on a
''' tangent plane by dividing by the view-frame Z. The Screen-to methods undo these steps with the
''' conjugate rotation, and the J2000 methods convert RA/Dec to Theta = pi/2 − Dec and Phi = −RA
''' before taking the same path. SetScreen must be called before any screen conversion, because
''' PixelsPerRadian is used as a divisor.
''' </summary>
Public Class Projection
    Public Center As MathLib.Vect2
    Public PixelsPerRadian As Double
    Public Qrot As QLib.Quaternion
    Public TangentPlane As Boolean          '.Projects to tagent plane instead of sphere.. 

    Sub New(Optional ByVal ProjToTangentPlane As Boolean = False)
        TangentPlane = ProjToTangentPlane
        ' A zero angle gives the identity quaternion (1,0,0,0), so world and view frames coincide
        ' until SetProjection is called.
        Qrot = QLib.MakeRotationQuaternion(MathLib.Vect3Make(0, 0, 1), 0)
    End Sub
    Public Sub SetScreen(ByVal ScreenCenter As MathLib.Vect2, ByVal PixPerRad As Double)
        Center = ScreenCenter
        PixelsPerRadian = PixPerRad

    End Sub

    Public Sub SetScreen(ByVal Xcen As Double, ByVal YCen As Double, ByVal PixPerRad As Double)
        Dim s2 As New MathLib.Vect2
        s2.X = Xcen
        s2.Y = YCen
        Center = s2

        PixelsPerRadian = PixPerRad

    End Sub
    Public Sub SetProjectionJ2000(ByVal RARad2000 As Double, ByVal DecRad2000 As Double, ByVal Orientation As Double)
        Dim Ph As Double
        Dim Th As Double
        ' Dec 0 gives Theta pi/2, and Dec pi/2 gives Theta 0. RA is negated into Phi, the same
        ' mapping J2000ToScreen uses and ScreenToJ2000 inverts.
        Th = 0.5 * Math.PI - DecRad2000
        Ph = -RARad2000
        SetProjection(Th, Ph, Orientation)
    End Sub

    Public Sub SetProjection(ByVal Theta As Double, ByVal Phi As Double, ByVal Orientation As Double)
        'Orientation is the enticlockwise rotation about Z

        Dim V As New MathLib.Vect3
        Dim QPhi As New QLib.Quaternion
        Dim QTheta As New QLib.Quaternion
        Dim QOri As New QLib.Quaternion

        V = QLib.Make(0, 0, 1)
        QPhi = QLib.MakeRotationQuaternion(V, Math.PI - Phi)
        V = QLib.Make(0, 1, 0)
        QTheta = QLib.MakeRotationQuaternion(V, Theta)
        V = QLib.Make(0, 0, -1)
        QOri = QLib.MakeRotationQuaternion(V, Orientation - 0.5 * Math.PI)

        ' The composite is QOri·QTheta·QPhi. When RotateVQ applies Qrot, the Phi turn about Z acts
        ' first, then Theta about Y, then the orientation turn about −Z. Reordering the factors
        ' changes the result, because quaternion products do not commute.
        Qrot = QLib.Multiply(QTheta, QPhi)
        Qrot = QLib.Multiply(QOri, Qrot)

    End Sub

    Public Sub SetProjection(ByVal Q As QLib.Quaternion)
        Qrot = Q
    End Sub

    Public Function GetProjection() As QLib.Quaternion
        GetProjection = Qrot

    End Function

    Public Sub GetJ2000(ByRef RARad2000 As Double, ByRef DecRad2000 As Double)
        ScreenToJ2000(Center, RARad2000, DecRad2000)

    End Sub
    Public Function GetOrientation() As Double

        Dim ThetaStep As Double
        Dim deltX As Double
        Dim DeltY As Double
        Dim Alfa As Double
        Dim Valid As Boolean
        Dim Theta As Double
        Dim Phi As Double
        Dim S As MathLib.Vect2

        ThetaStep = 0.00001
        Valid = ScreenToThetaPhi(Center, Theta, Phi)
        ' Theta is reduced here and again in the call below, so the probe point lies 2e-5 rad
        ' toward smaller Theta, that is, higher Dec.
        Theta = Theta - ThetaStep

        S = ThetaPhiToScreen(Theta - ThetaStep, Phi, Valid)
        deltX = S.X - Center.X
        DeltY = S.Y - Center.Y

        ' Screen Y grows downward. Adding pi/2 makes a probe straight above the centre, with delta
        ' (0,−d) and Atan2 −pi/2, come out as 0.
        Alfa = Math.Atan2(DeltY, deltX)

        Alfa = Alfa + 0.5 * Math.PI
        MathLib.DeSpinPiToPi(Alfa)
        Return Alfa

    End Function

    Public Function ScreenToSphere(ByVal S As MathLib.Vect2, ByRef Valid As Double) As MathLib.Vect3
        Dim V As New MathLib.Vect3
        Dim R2 As Double
        ' Pixel offsets divided by the scale give view-frame X and Y, with Y negated for the
        ' downward screen axis. Example: Center (400,300), 200 px/rad and S (500,300) give X 0.5,
        ' Y 0 and R2 0.25, so Z = sqrt(0.75) ≈ 0.866.
        V.X = (S.X - Center.X) / PixelsPerRadian
        V.Y = -(S.Y - Center.Y) / PixelsPerRadian

        R2 = V.X ^ 2 + V.Y ^ 2
        If (Not TangentPlane) Then
            ' On the sphere, only points inside a disc of radius PixelsPerRadian pixels map back,
            ' because R2 >= 1 has no real Z.
            If (R2 >= 1) Then
                Valid = False
            Else
                Valid = True
            End If
            If (Valid) Then
                V.Z = Math.Sqrt(1 - R2)
                MathLib.Normalize(V)
                ScreenToSphere = V
            End If
        Else
            '*******if projected to a tangent plane
            Valid = True
            ' The plane point (x,y,1) is scaled to unit length. With x 0.5 this gives Z =
            ' sqrt(1/1.25) ≈ 0.894 and X ≈ 0.447, and SphereToScreen divides by Z again to return
            ' to pixel 500. Every pixel is valid here.
            V.Z = Math.Sqrt(1 / (1 + R2))
            V.X = V.X * V.Z
            V.Y = V.Y * V.Z
            MathLib.Normalize(V)
            ScreenToSphere = V
        End If

    End Function


    Public Function ScreenToX(ByVal ScreenPos As MathLib.Vect2, ByRef Valid As Boolean) As MathLib.Vect3
        Dim V As MathLib.Vect3
        V = ScreenToSphere(ScreenPos, Valid)
        If (Valid) Then
            ' The conjugate undoes the unit rotation Qrot, taking the view-frame vector back to
            ' the world frame that XtoScreen starts from.
            ScreenToX = QLib.RotateVQ(V, QLib.Conjugate(Qrot))
        Else
            ScreenToX = V
        End If

    End Function

    Public Function ThetaPhiToScreen(ByVal Theta As Double, ByVal Phi As Double, ByRef Visible As Boolean) As MathLib.Vect2
        Dim X As New MathLib.Vect3
        X = ACT.ThetaPhiToX(Theta, Phi)
        ThetaPhiToScreen = XtoScreen(X, Visible)

    End Function

    Public Function J2000ToScreen(ByVal RARad2000 As Double, ByVal DecRad2000 As Double, ByRef Visible As Boolean) As MathLib.Vect2
        Dim Ph As Double
        Dim Th As Double
        Th = 0.5 * Math.PI - DecRad2000
        Ph = -RARad2000
        J2000ToScreen = ThetaPhiToScreen(Th, Ph, Visible)

    End Function

    Public Function ScreenToJ2000(ByVal ScreenPos As MathLib.Vect2, ByRef RARad2000 As Double, ByRef DecRad2000 As Double) As Boolean
        Dim Theta As Double
        Dim Phi As Double
        Dim Valid As Boolean
        Valid = ScreenToThetaPhi(ScreenPos, Theta, Phi)
        ' This is the inverse of the J2000ToScreen mapping. When Valid is False, ScreenToThetaPhi
        ' leaves Theta and Phi at 0, so callers must check the return value before using the
        ' angles.
        RARad2000 = -Phi
        DecRad2000 = 0.5 * Math.PI - Theta
        MathLib.DeSpin0To2Pi(RARad2000)
        ScreenToJ2000 = Valid
    End Function


    Public Function ScreenToJ2000(ByVal X As Double, ByVal Y As Double, ByRef RARad2000 As Double, ByRef DecRad2000 As Double) As Boolean
        Dim Theta As Double
        Dim Phi As Double
        Dim S As New MathLib.Vect2
        Dim Valid As Boolean
        S.X = X
        S.Y = Y

        Valid = ScreenToThetaPhi(S, Theta, Phi)
        RARad2000 = -Phi
        DecRad2000 = 0.5 * Math.PI - Theta
        MathLib.DeSpin0To2Pi(RARad2000)
        ScreenToJ2000 = Valid
    End Function

    Public Function ScreenToThetaPhi(ByVal ScreenPos As MathLib.Vect2, ByRef Theta As Double, ByRef Phi As Double) As Boolean
        Dim X As New MathLib.Vect3
        Dim Valid As Boolean

        X = ScreenToX(ScreenPos, Valid)
        If (Valid) Then
            ACT.XtoThetaPhi(X, 1, Theta, Phi)
        End If
        ScreenToThetaPhi = Valid
    End Function

    Public Function SphereToScreen(ByVal V As MathLib.Vect3) As MathLib.Vect2
        Dim S As MathLib.Vect2
        If (Not TangentPlane) Then
            S.X = Center.X + V.X * PixelsPerRadian
            S.Y = Center.Y - V.Y * PixelsPerRadian
        Else
            ' Dividing by |Z| keeps back-hemisphere points on the same side of the centre as their
            ' X and Y, and XtoScreen's Visible flag tells them apart. Z = 0 uses a tiny divisor
            ' instead, pushing the point far off screen.
            If (V.Z <> 0) Then
                S.X = Center.X + V.X * PixelsPerRadian / Math.Abs(V.Z)
                S.Y = Center.Y - V.Y * PixelsPerRadian / Math.Abs(V.Z)
            Else
                S.X = Center.X + V.X * PixelsPerRadian / 1.0E-20
                S.Y = Center.Y - V.Y * PixelsPerRadian / 1.0E-20
            End If
        End If
        Return S

    End Function



    Public Function XtoScreen(ByVal R As MathLib.Vect3, ByRef Visible As Boolean) As MathLib.Vect2
        Dim V As New MathLib.Vect3
        V = QLib.RotateVQ(R, Qrot)
        XtoScreen = SphereToScreen(V)
        ' Visible means positive view-frame Z, in front of the viewer. The screen position is
        ' returned either way.
        If (V.Z > 0) Then
            Visible = True
        Else
            Visible = False
        End If
    End Function

End Class
