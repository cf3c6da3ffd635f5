''' <summary>
''' Quaternion arithmetic for 3-D rotations. Quaternions hold a scalar T and a vector part, are
''' combined with the Hamilton product, and rotate by the sandwich Qrot·Q·conj(Qrot). A vector is
''' rotated by wrapping it as a pure quaternion (T = 0), applying RotateQQ and reading back the
''' vector part. MakeRotationQuaternion builds unit quaternions, which is what lets Conjugate serve
''' as the inverse.
''' </summary>
Public Class QLib
    '***************************************************************
    'QLib Rotation and Angular Mometum Library
    '**************************************************************

    Structure Quaternion
        Public T As Double
        Public X As Double
        Public Y As Double
        Public Z As Double
    End Structure

    Public Shared Function Make(ByVal T As Double, ByVal V As MathLib.Vect3) As Quaternion
        Dim Q As Quaternion
        Q.T = T
        Q.X = V.X
        Q.Y = V.Y
        Q.Z = V.Z
        Return Q
    End Function

    Public Shared Function Make(ByVal T As Double, ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As Quaternion
        Dim Q As Quaternion
        Q.T = T
        Q.X = X
        Q.Y = Y
        Q.Z = Z
        Return Q
    End Function

    ''' <summary>
    ''' Unlike the other overloads, this three-argument Make returns a Vect3, not a quaternion.
    ''' Projection uses it to build rotation axes.
    ''' </summary>
    Public Shared Function Make(ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As MathLib.Vect3
        Dim V As MathLib.Vect3
        V.X = X
        V.Y = Y
        V.Z = Z
        Return V
    End Function

    Public Shared Function Multiply(ByVal Q1 As Quaternion, ByVal Q2 As Quaternion) As Quaternion
        '*******  Q1 x Q2
        Dim Q As Quaternion
        ' This is the Hamilton product, which is not commutative. Used as a rotation,
        ' Multiply(A,B) performs B first, then A.
        Q.T = Q1.T * Q2.T - Q1.X * Q2.X - Q1.Y * Q2.Y - Q1.Z * Q2.Z
        Q.X = Q1.T * Q2.X + Q1.X * Q2.T + Q1.Y * Q2.Z - Q1.Z * Q2.Y
        Q.Y = Q1.T * Q2.Y + Q1.Y * Q2.T + Q1.Z * Q2.X - Q1.X * Q2.Z
        Q.Z = Q1.T * Q2.Z + Q1.Z * Q2.T + Q1.X * Q2.Y - Q1.Y * Q2.X
        Return Q
    End Function

    Public Shared Function GetVector(ByVal Q As Quaternion) As MathLib.Vect3
        Dim V As MathLib.Vect3
        V.X = Q.X
        V.Y = Q.Y
        V.Z = Q.Z
        Return V
    End Function

    Public Shared Function Normalize(ByVal Q As Quaternion) As Quaternion
        Dim Norm As Double
        Dim Qn As Quaternion
        Norm = Math.Sqrt(Q.T * Q.T + Q.X * Q.X + Q.Y * Q.Y + Q.Z * Q.Z)
        ' A zero quaternion comes back as all zeros, since Qn keeps its default fields.
        If (Norm > 0) Then
            Qn.T = Q.T / Norm
            Qn.X = Q.X / Norm
            Qn.Y = Q.Y / Norm
            Qn.Z = Q.Z / Norm
        End If
        Return Qn
    End Function

    Public Shared Function Normalize(ByVal V As MathLib.Vect3) As MathLib.Vect3
        Dim Norm As Double
        Dim Vn As MathLib.Vect3
        Norm = Math.Sqrt(V.X * V.X + V.Y * V.Y + V.Z * V.Z)
        If (Norm > 0) Then
            Vn.X = V.X / Norm
            Vn.Y = V.Y / Norm
            Vn.Z = V.Z / Norm
        Else
            ' A zero vector becomes the X unit vector, so MakeRotationQuaternion given a zero axis
            ' rotates about X instead of dividing by zero.
            Vn.X = 1
            Vn.Y = 0
            Vn.Z = 0
        End If
        Return Vn
    End Function


    Public Shared Function MakeRotationQuaternion(ByVal V As MathLib.Vect3, ByVal Alfa As Double) As Quaternion
        '******* Make a Rotation Quaternion from a Vector and angle
        Dim Q As Quaternion
        Dim SinHalf As Double
        Dim Vn As New MathLib.Vect3
        Vn = Normalize(V)
        ' Half angle example: axis (0,0,2) with Alfa pi normalises to (0,0,1), giving T =
        ' cos(pi/2) ≈ 0 and Z = 1, a half turn about Z.
        SinHalf = Math.Sin(Alfa / 2)
        If (Not IsNumeric(SinHalf)) Then SinHalf = 0
        Q.T = Math.Cos(Alfa / 2)
        Q.X = SinHalf * Vn.X
        Q.Y = SinHalf * Vn.Y
        Q.Z = SinHalf * Vn.Z
        Return Q
    End Function

    Public Shared Function Conjugate(ByVal Q As Quaternion) As Quaternion
        Dim Qc As Quaternion
        Qc.T = Q.T
        Qc.X = -Q.X
        Qc.Y = -Q.Y
        Qc.Z = -Q.Z
        Return Qc
    End Function

    Public Shared Function RotateQQ(ByVal Q As Quaternion, ByVal Qrot As Quaternion) As Quaternion
        '*** Rotate quaternion Q by the rotation described by quaternion Qrot
        '***************** Q2 = Qrot * Q * (Qrot)' *************************
        Dim Q2 As Quaternion
        Dim Qinv As Quaternion
        Qinv = Conjugate(Qrot)
        ' The conjugate equals the inverse only for a unit Qrot. A non-unit Qrot would also scale
        ' the result by its squared norm.
        Q2 = Multiply(Qrot, Multiply(Q, Qinv))
        Return Q2
    End Function

    Public Shared Function RotateVV(ByVal V As MathLib.Vect3, ByVal Vrot As MathLib.Vect3, ByVal Alfa As Double) As MathLib.Vect3
        '******* Rotate a 3-Vector V by angle Alfa about Vector Vrot 
        Dim Qr As Quaternion
        Dim Q As Quaternion
        ' The pure quaternion keeps V's length, and GetVector drops only the T component.
        Q = Make(0, V)
        Qr = MakeRotationQuaternion(Vrot, Alfa)
        Q = RotateQQ(Q, Qr)
        RotateVV = GetVector(Q)
    End Function

    Public Shared Function RotateVQ(ByVal V As MathLib.Vect3, ByVal Qrot As Quaternion) As MathLib.Vect3
        '******* Rotate a 3-Vector V by rotation quaternion Qrot
        Dim Q As Quaternion
        Q = Make(0, V)
        Q = RotateQQ(Q, Qrot)
        Return GetVector(Q)
    End Function

    Public Shared Function QtoStr(ByVal Q As QLib.Quaternion) As String
        Dim S As String
        ' Prints the components in T X Y Z order, separated by two spaces.
        S = StringLib.DoubleToStr(Q.T, 5, False)
        S = S & "  " & StringLib.DoubleToStr(Q.X, 5, False)
        S = S & "  " & StringLib.DoubleToStr(Q.Y, 5, False)
        S = S & "  " & StringLib.DoubleToStr(Q.Z, 5, False)
        Return S
    End Function

End Class
