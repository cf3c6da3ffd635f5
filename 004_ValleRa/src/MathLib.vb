Imports ValleRa.ImageLib

''' <summary>
''' Every member is Shared and the class holds no instance data, so it is used only through its type
''' name.
''' </summary>
Public Class MathLib

#Region " Public Types "

    ''' <summary>
    ''' Plain value type, copied on assignment and when passed ByVal; Normalize and the rotations
    ''' take it ByRef so that they can change the caller's vector.
    ''' </summary>
    Public Structure Vect3
        Dim X As Double
        Dim Y As Double
        Dim Z As Double
    End Structure

    ''' <summary>
    ''' 2-D counterpart used by the line-distance, affine and 2-D vector overloads.
    ''' </summary>
    Public Structure Vect2
        Dim X As Double
        Dim Y As Double
    End Structure

    ''' <summary>
    ''' Holds the six coefficients of U = A*X + B*Y + U0, V = C*X + D*Y + V0, plus four geometric
    ''' values derived from them.
    ''' </summary>
    Public Structure AffineType
        Dim A As Double
        Dim B As Double
        Dim C As Double
        Dim D As Double
        Dim U0 As Double
        Dim V0 As Double
        ''' <summary>
        ''' Alfa, Beta, Theta and Gamma are filled only by AffToGeo; the forward and inverse
        ''' transforms read only A, B, C, D, U0 and V0.
        ''' </summary>
        Dim Alfa As Double
        Dim Beta As Double
        Dim Theta As Double
        Dim Gamma As Double
    End Structure


#End Region

#Region " Constants "

    Public Const TwoPI As Double = 2 * Math.PI
    Public Const PiOverTwo As Double = Math.PI / 2
    ''' <summary>
    ''' Arcseconds per radian, 648000/π ≈ 206264.8.
    ''' </summary>
    Public Const ASPerRad As Double = 180 * 3600 / Math.PI
    ''' <summary>
    ''' A single generator shared by all callers, so every GaussianRandomVariable call advances the
    ''' same sequence.
    ''' </summary>
    Public Shared RanClass As New System.Random()


#End Region

#Region " Scale Conversions "

    Public Shared Function RadToDeg(ByVal Rad As Double) As Double
        '--------------------------------------------------------------------------
        'Convert radians to degrees
        '--------------------------------------------------------------------------
        RadToDeg = Rad * 180 / Math.PI
    End Function

    ''' <summary>
    ''' 12 hours span π radians, so 1 rad ≈ 3.82 h.
    ''' </summary>
    Public Shared Function RadToHr(ByVal Rad As Double) As Double
        '--------------------------------------------------------------------------
        'Convert radians to hour angle
        '--------------------------------------------------------------------------
        RadToHr = Rad * 12 / Math.PI
    End Function

    Public Shared Function DegToRad(ByVal Deg As Double) As Double
        '--------------------------------------------------------------------------
        'Convert degrees to radians
        '--------------------------------------------------------------------------
        DegToRad = Deg * Math.PI / 180
    End Function

    Public Shared Function HrToRad(ByVal Hr As Double) As Double
        '--------------------------------------------------------------------------
        'Convert hour angles to radians
        '--------------------------------------------------------------------------
        HrToRad = Hr * Math.PI / 12
    End Function

#End Region

#Region " Angle Despins "

    ''' <summary>
    ''' Leaves Val in (-π, π]: -π itself becomes +π because the first loop also runs on equality.
    ''' Example: 4 becomes 4 - 2π ≈ -2.283. NaN fails both tests and passes through unchanged.
    ''' </summary>
    Public Shared Sub DeSpinPiToPi(ByRef Val As Double)
        '--------------------------------------------------------------------------
        'Get angle value between -pi,pi
        '--------------------------------------------------------------------------
        While Val <= -Math.PI : Val = Val + TwoPI : End While
        While Val > Math.PI : Val = Val - TwoPI : End While
    End Sub

    ''' <summary>
    ''' Leaves Val in [0, 2π]; exactly 2π is kept, not wrapped to 0, because the second loop needs
    ''' Val strictly above 2π.
    ''' </summary>
    Public Shared Sub DeSpin0To2Pi(ByRef Val As Double)
        '--------------------------------------------------------------------------
        'Get angle value between 0,2*pi
        '--------------------------------------------------------------------------
        While Val < 0 : Val = Val + TwoPI : End While
        While Val > TwoPI : Val = Val - TwoPI : End While
    End Sub

    ''' <summary>
    ''' Same wrapping in degrees, giving [0, 360] with 360 itself kept; e.g. -30 becomes 330.
    ''' </summary>
    Public Shared Sub DeSpin0To360(ByRef Val As Double)
        '--------------------------------------------------------------------------
        'Get angle value between 0-360 deg
        '--------------------------------------------------------------------------
        While Val < 0 : Val = Val + 360 : End While
        While Val > 360 : Val = Val - 360 : End While
    End Sub

#End Region

#Region " Color Conversion "

    ''' <summary>
    ''' Reads Val as blue*65536 + green*256 + red. Example: 197121 = 3*65536 + 2*256 + 1 gives R 1,
    ''' G 2, B 3. Mod binds after the division, so G is ((Val - R)/256) Mod 256. A negative Val
    ''' gives negative remainders, which cannot be stored in a Byte.
    ''' </summary>
    Public Shared Sub GetColor(ByVal Val As Integer, ByRef R As Byte, ByRef G As Byte, ByRef B As Byte)
        '--------------------------------------------------------------------------
        'Convert color integer (BGR) to RGB composits
        '--------------------------------------------------------------------------
        R = CInt(Val Mod 256)
        G = Math.Round((Val - R) / 256 Mod 256)
        B = (Val \ 65536) Mod 256
    End Sub

    ''' <summary>
    ''' Decodes Col through GetColor, so red is in the low byte, and returns an opaque colour
    ''' because the three-argument FromArgb sets alpha to 255.
    ''' </summary>
    Public Shared Function MakeColor(ByVal Col As Integer) As System.Drawing.Color
        '--------------------------------------------------------------------------
        'Convert color integer (BGR) to Drawing.Color
        '--------------------------------------------------------------------------
        Dim R As Byte
        Dim G As Byte
        Dim B As Byte
        Call GetColor(Col, R, G, B)
        MakeColor = System.Drawing.Color.FromArgb(CInt(R), CInt(G), CInt(B))
    End Function

#End Region

#Region " Vector Operations "

    ''' <summary>
    ''' A zero-length vector is left unchanged, so no division by zero takes place.
    ''' </summary>
    Public Shared Sub Normalize(ByRef P As Vect3)
        '----------------------------------------------------------------------
        'Normalize a Vect3 variable
        '----------------------------------------------------------------------
        Dim N As Double
        N = Math.Sqrt(P.X ^ 2 + P.Y ^ 2 + P.Z ^ 2)
        If N > 0 Then
            P.X = P.X / N
            P.Y = P.Y / N
            P.Z = P.Z / N
        End If
    End Sub

    Public Shared Function Vect3Make(ByVal X As Double, ByVal Y As Double, ByVal Z As Double) As Vect3
        '----------------------------------------------------------------------
        'Makes Vect3 point given x,y,z coordinates
        '----------------------------------------------------------------------
        Vect3Make.X = X
        Vect3Make.Y = Y
        Vect3Make.Z = Z
    End Function

    Public Shared Function Vect3Dist(ByVal V1 As Vect3, ByVal V2 As Vect3) As Double
        '----------------------------------------------------------------------
        'Distance between two 3D vectors
        '----------------------------------------------------------------------
        Return Math.Sqrt((V1.X - V2.X) ^ 2 + (V1.Y - V2.Y) ^ 2 + (V1.Z - V2.Z) ^ 2)
    End Function

    ''' <summary>
    ''' Scales V1 along its own direction until its component along the unit normal n equals 1. This
    ''' puts it on the plane n·P = 1, which touches the unit sphere at n. Example: n = (0,0,1), V1 =
    ''' (0.1, 0, 0.5) gives Cos = 0.5 and the result (0.2, 0, 1).
    ''' </summary>
    Public Shared Function ProjectToTangentPlane(ByVal TangentPlaneNorm As Vect3, ByVal V1 As Vect3) As Vect3
        '----------------------------------------------------------------------
        'Projects V1 to tangent plane with normal TangentPlaneNorm
        '----------------------------------------------------------------------
        Dim Cos As Double

        ' Resets the result to the zero vector, which is what comes back when Cos ≤ 0, that is
        ' when V1 is perpendicular to the normal or points away from it.
        ProjectToTangentPlane = Nothing
        ' TangentPlaneNorm is a ByVal copy, so normalizing it here does not change the caller's
        ' vector.
        Call Normalize(TangentPlaneNorm)
        Cos = TangentPlaneNorm.X * V1.X + TangentPlaneNorm.Y * V1.Y + TangentPlaneNorm.Z * V1.Z
        If Cos > 0 Then
            ProjectToTangentPlane.X = V1.X / Cos
            ProjectToTangentPlane.Y = V1.Y / Cos
            ProjectToTangentPlane.Z = V1.Z / Cos
        End If
    End Function

    ''' <summary>
    ''' T1 sets two components to 1 and solves the third from T1·P = 0. It divides by the first
    ''' component of P whose magnitude exceeds 0.2, so the divisor is never tiny. For a unit P at
    ''' least one component is ≥ 1/√3 ≈ 0.577, so a branch is always taken; if no component
    ''' qualifies, T1 keeps whatever the caller passed in. Example: P = (1,0,0) gives T1 = (0,
    ''' 0.707, 0.707).
    ''' </summary>
    Public Shared Sub TangentPlane(ByVal P As Vect3, ByRef T1 As Vect3, ByRef T2 As Vect3)
        '----------------------------------------------------------------------
        'Make two unit vectors T1,T2 that are normal to Vect3 variable P
        '----------------------------------------------------------------------
        If Math.Abs(P.X) > 0.2 Then
            T1.Y = 1
            T1.Z = 1
            T1.X = -(P.Y + P.Z) / P.X
        ElseIf Math.Abs(P.Y) > 0.2 Then
            T1.Z = 1
            T1.X = 1
            T1.Y = -(P.Z + P.X) / P.Y
        ElseIf Math.Abs(P.Z) > 0.2 Then
            T1.X = 1
            T1.Y = 1
            T1.Z = -(P.X + P.Y) / P.Z
        End If
        Call Normalize(T1)
        ' T1×P is perpendicular to both T1 and P; continuing the example gives T2 = (0, 0.707,
        ' -0.707).
        T2 = Vect3Cross(T1, P)
        Call Normalize(T2)
    End Sub

#End Region

#Region " Coordinate systems "

    ''' <summary>
    ''' Turns X toward -Z: P = (1,0,0) with Alfa = π/2 becomes (0,0,-1). X is saved first because
    ''' P.X is overwritten before the Z line uses it.
    ''' </summary>
    Public Shared Sub RotAboutY(ByRef P As Vect3, ByVal Alfa As Double)
        '------------------------------------------------------------------------
        'Rotate P about Y axis by angle Alfa
        '------------------------------------------------------------------------
        Dim X As Double

        X = P.X
        P.X = X * Math.Cos(Alfa) + P.Z * Math.Sin(Alfa)
        P.Z = -X * Math.Sin(Alfa) + P.Z * Math.Cos(Alfa)
    End Sub


    ''' <summary>
    ''' The sign pattern turns Y toward -Z: P = (0,1,0) with Alfa = π/2 becomes (0,0,-1). Its sense
    ''' is therefore opposite to RotAboutZ below, which turns X toward +Y.
    ''' </summary>
    Public Shared Sub RotAboutX(ByRef P As Vect3, ByVal Alfa As Double)
        '------------------------------------------------------------------------
        'Rotate P about x axis by angle Alfa
        '------------------------------------------------------------------------
        Dim Y As Double

        Y = P.Y
        P.Y = Y * Math.Cos(Alfa) + P.Z * Math.Sin(Alfa)
        P.Z = -Y * Math.Sin(Alfa) + P.Z * Math.Cos(Alfa)
    End Sub

    ''' <summary>
    ''' Counter-clockwise about +Z: P = (1,0,0) with Alfa = π/2 becomes (0,1,0).
    ''' </summary>
    Public Shared Sub RotAboutZ(ByRef P As Vect3, ByVal Alfa As Double)
        '------------------------------------------------------------------------
        'Rotate P about z axis by angle Alfa
        '------------------------------------------------------------------------
        Dim X As Double

        X = P.X
        P.X = X * Math.Cos(Alfa) - P.Y * Math.Sin(Alfa)
        P.Y = X * Math.Sin(Alfa) + P.Y * Math.Cos(Alfa)
    End Sub

#End Region

#Region " Matrix Operations "

    ''' <summary>
    ''' Gauss-Jordan elimination with full pivoting on 1-based arrays; entries 1..N are used and row
    ''' and column 0 are ignored. On return Am holds the inverse and Bm the solution, and both
    ''' inputs are overwritten. Returns False if any pivot is exactly zero. The elimination still
    ''' runs to the end using 1e12 as that pivot's reciprocal, so check the result before Bm is
    ''' used.
    ''' </summary>
    Public Shared Function MatrixInversion(ByRef Am(,) As Double, ByRef Bm() As Double, ByVal N As Integer) As Boolean
        '----------------------------------------------------------------------
        'Invert Am and solve Am*X=Bm returning X in Bm
        '----------------------------------------------------------------------
        Dim Lx() As Integer = New Integer(500) {}
        Dim Ly() As Integer = New Integer(500) {}
        Dim WKx() As Integer = New Integer(500) {}
        Dim q As Integer, p, Swap, Temp, R As Double
        Dim rowx, coly, i, ii, jjx, j As Integer
        Dim Bad As Boolean
        Bad = False
        For rowx = 1 To N
            WKx(rowx) = 0
        Next rowx
        ' Each pass picks the largest-magnitude element among rows and columns not yet pivoted.
        ' Example: Am = diag(2,4), Bm = (2,8), N = 2. Pass 1 pivots on 4 at (2,2), making Am(2,2)
        ' = 0.25 and Bm(2) = 2. Pass 2 pivots on 2 at (1,1), making Am(1,1) = 0.5 and Bm(1) = 1.
        ' The solution is (1,2).
        For i = 1 To N
            p = 0.0
            For rowx = 1 To N
                If WKx(rowx) <> 1 Then
                    For jjx = 1 To N
                        If WKx(jjx) = 0 Then
                            ' Using >= lets a later element of equal size win. It also ensures
                            ' some element is chosen even when every remaining candidate is zero;
                            ' that pivot is then zero and sets Bad below.
                            If System.Math.Abs(Am(rowx, jjx)) >= p Then
                                p = System.Math.Abs(Am(rowx, jjx))
                                q = rowx
                                j = jjx
                            End If
                        End If
                    Next jjx
                End If
            Next rowx
            ' WKx counts the pivots taken in each column. Because the pivot row is moved to row j,
            ' the value 1 also removes row j from later searches.
            WKx(j) = WKx(j) + 1
            ' Moves the pivot row into row j so that the pivot sits on the diagonal, swapping Bm
            ' with it to keep each equation paired with its right-hand side.
            If q <> j Then
                For coly = 1 To N
                    Temp = Am(q, coly)
                    Am(q, coly) = Am(j, coly)
                    Am(j, coly) = Temp
                Next coly
                Temp = Bm(q)
                Bm(q) = Bm(j)
                Bm(j) = Temp
            End If
            ' The swap is recorded so that the matching columns of the inverse can be swapped back
            ' at the end.
            Lx(i) = q
            Ly(i) = j
            If Am(j, j) <> 0 Then
                R = 1 / Am(j, j)
            Else
                Bad = True
                R = 1.0E+12
            End If
            ' Setting the diagonal to 1 before scaling leaves R = 1/pivot there after the
            ' multiply, which is the inverse's entry. This is how the inverse is built in place
            ' without a separate identity matrix.
            Am(j, j) = 1
            For coly = 1 To N
                Am(j, coly) = Am(j, coly) * R
            Next coly
            Bm(j) = Bm(j) * R
            ' Clears column j from every other row. Am(ii, j) is zeroed first for the same
            ' in-place reason, so the subtraction leaves -Swap*R there as the inverse's entry.
            For ii = 1 To N
                If ii <> j Then
                    Swap = Am(ii, j)
                    Am(ii, j) = 0.0
                    For coly = 1 To N
                        Am(ii, coly) = Am(ii, coly) - Am(j, coly) * Swap
                    Next coly
                    Bm(ii) = Bm(ii) - Bm(j) * Swap
                End If
            Next ii
        Next i
        ' Each row swap during elimination appears as a column swap in the inverse, so the swaps
        ' are undone in reverse order. Bm already holds the solution in the right order and is not
        ' touched.
        For coly = N To 1 Step -1
            If Lx(coly) <> Ly(coly) Then
                For rowx = 1 To N
                    Swap = Am(rowx, Lx(coly))
                    Am(rowx, Lx(coly)) = Am(rowx, Ly(coly))
                    Am(rowx, Ly(coly)) = Swap
                Next rowx
            End If
        Next coly

        MatrixInversion = Not Bad
    End Function


    ''' <summary>
    ''' Right-handed cross product A×B; e.g. (1,0,0)×(0,1,0) = (0,0,1). The arguments are copies, so
    ''' A and B may be the same vector.
    ''' </summary>
    Public Shared Function Vect3Cross(ByVal A As Vect3, ByVal B As Vect3) As Vect3
        Vect3Cross.Z = A.X * B.Y - A.Y * B.X
        Vect3Cross.X = A.Y * B.Z - A.Z * B.Y
        Vect3Cross.Y = A.Z * B.X - A.X * B.Z
    End Function
    ''' <summary>
    ''' Computes C(i,j) as the sum over k of A(i,k)*B(k,j), for indices 1..N. C is written while A
    ''' and B are still being read, so C must be a different array from both.
    ''' </summary>
    Public Shared Sub MatrixMult(ByVal A(,) As Double, ByVal B(,) As Double, ByVal C(,) As Double, ByVal N As Integer)
        '----------------------------------------------------------------------
        'Multiply two square matrices - does not destroy matrix A and B
        '----------------------------------------------------------------------
        Dim i, j, k As Integer
        For i = 1 To N
            For j = 1 To N
                C(i, j) = 0.0
                For k = 1 To N
                    C(i, j) = C(i, j) + A(i, k) * B(k, j)
                Next k
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Copies only indices 1..N in each dimension, the 1-based layout MatrixInversion uses; row and
    ''' column 0 of B keep their old values.
    ''' </summary>
    Public Shared Sub MatrixCopy(ByVal A(,) As Double, ByVal B(,) As Double, ByVal N As Integer)
        '----------------------------------------------------------------------
        'Copy square matrix A, to B
        '----------------------------------------------------------------------
        For i As Integer = 1 To N
            For j As Integer = 1 To N
                B(i, j) = A(i, j)
            Next j
        Next i
    End Sub

#End Region

#Region " Vector Operations "

    Public Shared Function Dot(ByVal V1 As Vect3, ByVal V2 As Vect3) As Double
        Return V1.X * V2.X + V1.Y * V2.Y + V1.Z * V2.Z
    End Function

    Public Shared Function Dot(ByVal V1 As Vect2, ByVal V2 As Vect2) As Double
        Return V1.X * V2.X + V1.Y * V2.Y
    End Function

    Public Shared Function Add(ByVal V1 As Vect3, ByVal V2 As Vect3) As Vect3
        Add.X = V1.X + V2.X
        Add.Y = V1.Y + V2.Y
        Add.Z = V1.Z + V2.Z
    End Function

    Public Shared Function Add(ByVal V1 As Vect2, ByVal V2 As Vect2) As Vect2
        Add.X = V1.X + V2.X
        Add.Y = V1.Y + V2.Y
    End Function

    Public Shared Function Subtract(ByVal V1 As Vect3, ByVal V2 As Vect3) As Vect3
        Subtract.X = V1.X - V2.X
        Subtract.Y = V1.Y - V2.Y
        Subtract.Z = V1.Z - V2.Z
    End Function

    Public Shared Function Subtract(ByVal V1 As Vect2, ByVal V2 As Vect2) As Vect2
        Subtract.X = V1.X - V2.X
        Subtract.Y = V1.Y - V2.Y
    End Function

    Public Shared Function Multiply(ByVal V1 As Vect3, ByVal M As Double) As Vect3
        Multiply.X = M * V1.X
        Multiply.Y = M * V1.Y
        Multiply.Z = M * V1.Z
    End Function

    Public Shared Function Multiply(ByVal V1 As Vect2, ByVal M As Double) As Vect2
        Multiply.X = M * V1.X
        Multiply.Y = M * V1.Y
    End Function

    ''' <summary>
    ''' V is taken ByRef but is not changed.
    ''' </summary>
    Public Shared Function Length(ByRef V As Vect2) As Double
        '----------------------------------------------------------------------
        'Length of a Vect2 type vector
        '----------------------------------------------------------------------
        Return Math.Sqrt(V.X * V.X + V.Y * V.Y)
    End Function

    Public Shared Function Length(ByRef V As Vect3) As Double
        '----------------------------------------------------------------------
        'Length of a Vect3 type vector
        '----------------------------------------------------------------------
        Return Math.Sqrt(V.X * V.X + V.Y * V.Y + V.Z * V.Z)
    End Function

#End Region

#Region " Geometry "

    ''' <summary>
    ''' Projects Point onto the infinite line through P1 and P2: U is the position along the line
    ''' and P0 the foot point. U is not limited to 0..1, so points past either end are measured to
    ''' the extended line. Example: P1 (0,0), P2 (2,0), Point (3,1) give U = 1.5, P0 = (3,0) and
    ''' distance 1. If P1 equals P2, U is 0/0 and the result is NaN.
    ''' </summary>
    Public Shared Function DistancePointToLine(ByVal P1 As Vect2, ByVal P2 As Vect2, ByVal Point As Vect2) As Double
        '----------------------------------------------------------------------
        'Try to find point along line P1,P2 that is closest to Point
        '----------------------------------------------------------------------
        Dim U As Double, Dx As Double, Dy As Double
        Dim P0 As Vect2
        Dx = P2.X - P1.X
        Dy = P2.Y - P1.Y
        U = ((Point.X - P1.X) * Dx + (Point.Y - P1.Y) * Dy) / (Dx ^ 2 + Dy ^ 2)
        P0.X = P1.X + U * Dx
        P0.Y = P1.Y + U * Dy
        DistancePointToLine = Math.Sqrt((Point.X - P0.X) ^ 2 + (Point.Y - P0.Y) ^ 2)
    End Function

    ''' <summary>
    ''' Same calculation, also handing the foot point P0 back to the caller.
    ''' </summary>
    Public Shared Function DistancePointToLine(ByVal P1 As Vect2, _
            ByVal P2 As Vect2, ByVal Point As Vect2, ByRef P0 As Vect2) As Double
        '----------------------------------------------------------------------
        'Try to find point along line P1,P2 that is closest to Point
        '----------------------------------------------------------------------
        Dim U As Double, Dx As Double, Dy As Double
        Dx = P2.X - P1.X
        Dy = P2.Y - P1.Y
        U = ((Point.X - P1.X) * Dx + (Point.Y - P1.Y) * Dy) / (Dx ^ 2 + Dy ^ 2)
        P0.X = P1.X + U * Dx
        P0.Y = P1.Y + U * Dy
        DistancePointToLine = Math.Sqrt((Point.X - P0.X) ^ 2 + (Point.Y - P0.Y) ^ 2)
    End Function

#End Region

#Region " Zernike Function "

    ''' <summary>
    ''' Evaluates polynomial i at (X, Y) in terms of X, Y and RSq = X² + Y², with no check that the
    ''' point lies inside the unit disk. Each term built from RSq alone closes a block: indices 3,
    ''' 8, 15, 24, 35 and 48 have degrees 2, 4, 6, 8, 10 and 12. Examples: Zernike(8, 1, 0) = 1 - 6
    ''' + 6 = 1, and Zernike(3, 0.5, 0.5) = -1 + 2*0.5 = 0.
    ''' </summary>
    Public Shared Function Zernike(ByVal i As Integer, ByVal X As Double, ByVal Y As Double) As Double
        '-------------------------------------------------------------------------------
        'Returns Zernike Polynomial Value
        '-------------------------------------------------------------------------------

        'Set radial position**2
        Dim RSq As System.Double = X ^ 2 + Y ^ 2

        ' Any i outside 0..48 leaves the result at 0.
        Zernike = 0
        Select Case i
            Case 0
                Zernike = 1
            Case 1
                Zernike = X
            Case 2
                Zernike = Y
            Case 3
                Zernike = -1 + 2 * RSq
            Case 4
                Zernike = X ^ 2 - Y ^ 2
            Case 5
                Zernike = 2 * X * Y
            Case 6
                Zernike = -2 * X + 3 * X * RSq
            Case 7
                Zernike = -2 * Y + 3 * Y * RSq
            Case 8
                Zernike = 1 - 6 * RSq + 6 * RSq ^ 2
            Case 9
                Zernike = X ^ 3 - 3 * X * Y ^ 2
            Case 10
                Zernike = 3 * X ^ 2 * Y - Y ^ 3
            Case 11
                Zernike = -3 * X ^ 2 + 3 * Y ^ 2 + (4 * X ^ 2 - 4 * Y ^ 2) * RSq
            Case 12
                Zernike = -6 * X * Y + 8 * X * Y * RSq
            Case 13
                Zernike = 3 * X - 12 * X * RSq + 10 * X * RSq ^ 2
            Case 14
                Zernike = 3 * Y - 12 * Y * RSq + 10 * Y * RSq ^ 2
            Case 15
                Zernike = -1 + 12 * RSq - 30 * RSq ^ 2 + 20 * RSq ^ 3
            Case 16
                Zernike = X ^ 4 - 6 * X ^ 2 * Y ^ 2 + Y ^ 4
            Case 17
                Zernike = 4 * X ^ 3 * Y - 4 * X * Y ^ 3
            Case 18
                Zernike = -4 * X ^ 3 + 12 * X * Y ^ 2 + 5 * X ^ 3 * RSq - 15 * X * Y ^ 2 * RSq
            Case 19
                Zernike = -12 * X ^ 2 * Y + 4 * Y ^ 3 + 15 * X ^ 2 * Y * RSq - 5 * Y ^ 3 * RSq
            Case 20
                Zernike = 6 * (X ^ 2 - Y ^ 2) + 20 * (Y ^ 2 - X ^ 2) * RSq + 15 * (X ^ 2 - Y ^ 2) * RSq ^ 2
            Case 21
                Zernike = 12 * X * Y - 40 * X * Y * RSq + 30 * X * Y * RSq ^ 2
            Case 22
                Zernike = -4 * X + 30 * X * RSq - 60 * X * RSq ^ 2 + 35 * X * RSq ^ 3
            Case 23
                Zernike = -4 * Y + 30 * Y * RSq - 60 * Y * RSq ^ 2 + 35 * Y * RSq ^ 3
            Case 24
                Zernike = 1 - 20 * RSq + 90 * RSq ^ 2 - 140 * RSq ^ 3 + 70 * RSq ^ 4
            Case 25
                Zernike = X ^ 5 - 10 * X ^ 3 * Y ^ 2 + 5 * X * Y ^ 4
            Case 26
                Zernike = 5 * X ^ 4 * Y - 10 * X ^ 2 * Y ^ 3 + Y ^ 5
            Case 27
                Zernike = -5 * X ^ 4 + 30 * X ^ 2 * Y ^ 2 - 5 * Y ^ 4 + 6 * X ^ 4 * RSq - _
                        36 * X ^ 2 * Y ^ 2 * RSq + 6 * Y ^ 4 * RSq
            Case 28
                Zernike = -20 * X ^ 3 * Y + 20 * X * Y ^ 3 + 24 * X ^ 3 * Y * RSq - 24 * X * Y ^ 3 * RSq
            Case 29
                Zernike = 10 * X ^ 3 - 30 * X * Y ^ 2 - 30 * X ^ 3 * RSq + 90 * X * Y ^ 2 * RSq + _
                        21 * X ^ 3 * RSq ^ 2 - 63 * X * Y ^ 2 * RSq ^ 2
            Case 30
                Zernike = -10 * Y ^ 3 + 30 * Y * X ^ 2 + 30 * Y ^ 3 * RSq - 90 * Y * X ^ 2 * RSq - _
                        21 * Y ^ 3 * RSq ^ 2 + 63 * Y * X ^ 2 * RSq ^ 2
            Case 31
                Zernike = -10 * X ^ 2 + 10 * Y ^ 2 + RSq * (60 * X ^ 2 - 60 * Y ^ 2) + RSq ^ 2 * _
                        (-105 * X ^ 2 + 105 * Y ^ 2) + RSq ^ 3 * (56 * X ^ 2 - 56 * Y ^ 2)
            Case 32
                Zernike = -20 * X * Y + 120 * X * Y * RSq - 210 * X * Y * RSq ^ 2 + 112 * X * Y * RSq ^ 3
            Case 33
                Zernike = 5 * X - 60 * X * RSq + 210 * X * RSq ^ 2 - 280 * X * RSq ^ 3 + 126 * X * RSq ^ 4
            Case 34
                Zernike = 5 * Y - 60 * Y * RSq + 210 * Y * RSq ^ 2 - 280 * Y * RSq ^ 3 + 126 * Y * RSq ^ 4
            Case 35
                Zernike = -1 + 30 * RSq - 210 * RSq ^ 2 + 560 * RSq ^ 3 - 630 * RSq ^ 4 + 252 * RSq ^ 5
            Case 36
                Zernike = X ^ 6 - 15 * X ^ 4 * Y ^ 2 + 15 * X ^ 2 * Y ^ 4 - Y ^ 6
            Case 37
                Zernike = 6 * X ^ 5 * Y - 20 * X ^ 3 * Y ^ 3 + 6 * X * Y ^ 5
            Case 38
                Zernike = -6 * X ^ 5 + 60 * X ^ 3 * Y ^ 2 - 30 * X * Y ^ 4 + 7 * X ^ 5 * RSq - 70 * X ^ 3 * Y ^ 2 * RSq + 35 * X * Y ^ 4 * RSq
            Case 39
                Zernike = -6 * Y ^ 5 + 60 * Y ^ 3 * X ^ 2 - 30 * Y * X ^ 4 + 7 * Y ^ 5 * RSq - 70 * Y ^ 3 * X ^ 2 * RSq + 35 * Y * X ^ 4 * RSq
            Case 40
                Zernike = 15 * X ^ 4 - 90 * X ^ 2 * Y ^ 2 + 15 * Y ^ 4 + RSq * (-42 * X ^ 4 + 252 * X ^ 2 * Y ^ 2 - 42 * Y ^ 4) + RSq ^ 2 * (28 * X ^ 4 - 168 * X ^ 2 * Y ^ 2 + 28 * Y ^ 4)
            Case 41
                Zernike = 60 * X ^ 3 * Y - 60 * X * Y ^ 3 + RSq * (-168 * X ^ 3 * Y + 168 * X * Y ^ 3) + RSq ^ 2 * (112 * X ^ 3 * Y - 112 * X * Y ^ 3)
            Case 42
                Zernike = -20 * X ^ 3 + 60 * X * Y ^ 2 + RSq * (105 * X ^ 3 - 315 * X * Y ^ 2) + RSq ^ 2 * (-168 * X ^ 3 + 504 * X * Y ^ 2) + RSq ^ 3 * (84 * X ^ 3 - 252 * X * Y ^ 2)
            Case 43
                Zernike = -(-20 * Y ^ 3 + 60 * Y * X ^ 2 + RSq * (105 * Y ^ 3 - 315 * Y * X ^ 2) + RSq ^ 2 * (-168 * Y ^ 3 + 504 * Y * X ^ 2) + RSq ^ 3 * (84 * Y ^ 3 - 252 * Y * X ^ 2))
            Case 44
                Zernike = 15 * (X ^ 2 - Y ^ 2) - 140 * RSq * (X ^ 2 - Y ^ 2) + 420 * RSq ^ 2 * _
                    (X ^ 2 - Y ^ 2) - 504 * RSq ^ 3 * (X ^ 2 - Y ^ 2) + 210 * RSq ^ 4 * (X ^ 2 - Y ^ 2)
            Case 45
                Zernike = 30 * X * Y - 280 * X * Y * RSq + 840 * X * Y * RSq ^ 2 - 1008 * X * Y * RSq ^ 3 + 420 * X * Y * RSq ^ 4
            Case 46
                Zernike = -6 * X + 105 * X * RSq - 560 * X * RSq ^ 2 + 1260 * X * RSq ^ 3 - 1260 * X * RSq ^ 4 + 462 * X * RSq ^ 5
            Case 47
                Zernike = -6 * Y + 105 * Y * RSq - 560 * Y * RSq ^ 2 + 1260 * Y * RSq ^ 3 - 1260 * Y * RSq ^ 4 + 462 * Y * RSq ^ 5
            Case 48
                Zernike = 1 - 42 * RSq + 420 * RSq ^ 2 - 1680 * RSq ^ 3 + 3150 * RSq ^ 4 - 2772 * RSq ^ 5 + 924 * RSq ^ 6
        End Select

    End Function


    ''' <summary>
    ''' Forward-difference gradient with step 1e-4, costing three Zernike evaluations and carrying
    ''' an error of about Eps times the second derivative. Example: for i = 4 (X² - Y²) at X = 1,
    ''' dZdX comes out as 2.0001 instead of 2.
    ''' </summary>
    Public Shared Sub ZGrad(ByVal i As Integer, ByVal X As Double, ByVal Y As Double, ByRef dZdX As Double, ByRef dZdY As Double)
        Dim Eps As Double = 0.0001
        Dim ZOrig As Double, ZX As Double, ZY As Double

        ZOrig = MathLib.Zernike(i, X, Y)
        ZX = MathLib.Zernike(i, X + Eps, Y)
        ZY = MathLib.Zernike(i, X, Y + Eps)
        dZdX = (ZX - ZOrig) / Eps
        dZdY = (ZY - ZOrig) / Eps
    End Sub

    ''' <summary>
    ''' Returns d + 1 for the terms built from RSq alone and 2(d + 1) for the others, where d is the
    ''' polynomial's degree in X and Y. For example, index 8 (degree 4) gives 5, and indices 6 and 7
    ''' (degree 3) give 8. Indices outside 0..48 fall back to 1.
    ''' </summary>
    Public Shared Function ZernikeWeight(ByVal N As Integer) As Double
        '-------------------------------------------------------------------------------
        'Equivalent area function for Zernike Polynomial
        '-------------------------------------------------------------------------------
        ZernikeWeight = 1
        Select Case N
            Case 0 : ZernikeWeight = 1
            Case 1, 2 : ZernikeWeight = 4
            Case 3 : ZernikeWeight = 3
            Case 4, 5 : ZernikeWeight = 6
            Case 6, 7 : ZernikeWeight = 8
            Case 8 : ZernikeWeight = 5
            Case 9, 10 : ZernikeWeight = 8
            Case 11, 12 : ZernikeWeight = 10
            Case 13, 14 : ZernikeWeight = 12
            Case 15 : ZernikeWeight = 7
            Case 16, 17 : ZernikeWeight = 10
            Case 18, 19 : ZernikeWeight = 12
            Case 20, 21 : ZernikeWeight = 14
            Case 22, 23 : ZernikeWeight = 16
            Case 24 : ZernikeWeight = 9
            Case 25, 26 : ZernikeWeight = 12
            Case 27, 28 : ZernikeWeight = 14
            Case 29, 30 : ZernikeWeight = 16
            Case 31, 32 : ZernikeWeight = 18
            Case 33, 34 : ZernikeWeight = 20
            Case 35 : ZernikeWeight = 11
            Case 36, 37 : ZernikeWeight = 14
            Case 38, 39 : ZernikeWeight = 16
            Case 40, 41 : ZernikeWeight = 18
            Case 42, 43 : ZernikeWeight = 20
            Case 44, 45 : ZernikeWeight = 22
            Case 46, 47 : ZernikeWeight = 24
            Case 48 : ZernikeWeight = 13
        End Select
    End Function

    ''' <summary>
    ''' Maps an even order from 4 to 12 to the index of the RSq-only term of that degree: 4 → 8, 6 →
    ''' 15, 8 → 24, 10 → 35, 12 → 48. Counting from index 0, a fit of that order has one more term
    ''' than the returned number. Any other order returns 0.
    ''' </summary>
    Public Shared Function GetMaxZernikeNumber(ByVal ZFitOrder As Integer) As Integer
        '----------------------------------------------------------------------
        'Get maximum number of Zernike Polynomials
        '----------------------------------------------------------------------
        GetMaxZernikeNumber = 0
        Select Case ZFitOrder
            Case 12
                GetMaxZernikeNumber = 48
            Case 10
                GetMaxZernikeNumber = 35
            Case 8
                GetMaxZernikeNumber = 24
            Case 6
                GetMaxZernikeNumber = 15
            Case 4
                GetMaxZernikeNumber = 8
        End Select
    End Function

    Public Shared Function ZernikeSurface(ByRef Z() As Double, ByRef Used() As Boolean, _
            ByVal NumZern As Integer, ByVal X As Double, ByVal Y As Double, ByVal Z8Null As Double) As Double
        '-------------------------------------------------------------------------------
        'Zernike Polynomials
        '-------------------------------------------------------------------------------
        Dim I As Integer

        ZernikeSurface = 0
        For I = 0 To NumZern
            If Used(I) Then
                ' Term 8's coefficient is reduced by Z8Null first: Z(8) = 0.3 with Z8Null = 0.1
                ' contributes 0.2*Zernike(8, X, Y). Passing 0 gives the plain sum.
                If I = 8 Then
                    ZernikeSurface = ZernikeSurface + (Z(I) - Z8Null) * MathLib.Zernike(I, X, Y)
                Else
                    ZernikeSurface = ZernikeSurface + Z(I) * MathLib.Zernike(I, X, Y)
                End If
            End If
        Next I

    End Function

    ''' <summary>
    ''' Least-squares fit of Z ≈ Z0 + Z3*(2R² - 1) over the annulus; unless Remove is False, the
    ''' fitted surface is then subtracted from those samples. The two terms are fitted jointly
    ''' because 2R² - 1 does not in general sum to zero over an annulus, so fitting them one at a
    ''' time would mix them.
    ''' </summary>
    Public Shared Sub RemoveDefocus(ByRef Z(,) As Double, ByVal N As Integer, ByVal InnerRadius As Double, _
            ByRef Z0 As Double, ByRef Z3 As Double, Optional ByVal Remove As Boolean = True)
        '----------------------------------------------------------------------
        'Remove from surface Zxy piston and defocus values (i.e. Zernike 0 and 3)
        '   Use radius range between inner (InnerRadius) and 1.
        '   If remove is false, just computes values of coefficients
        '----------------------------------------------------------------------
        Dim Xp As Integer, Yp As Integer
        Dim XO As Double
        Dim R As Double
        Dim SumN As Double, SumW3 As Double
        Dim SumW3Sq As Double, SumZ0 As Double, SumZ3 As Double
        Dim X As Double, Y As Double

        ' XO = N/2 maps pixels 0..N onto -1..1; with N = 100, Xp = 0 gives -1, 50 gives 0 and 100
        ' gives 1. Z must therefore accept indices 0..N on both axes. Samples outside InnerRadius
        ' ≤ R ≤ 1, such as the grid corners, are never read or changed.
        XO = N / 2
        For Xp = 0 To N
            X = (Xp - XO) / XO
            For Yp = 0 To N
                Y = (Yp - XO) / XO
                R = Math.Sqrt(X ^ 2 + Y ^ 2)
                If R <= 1.0 And R >= InnerRadius Then
                    SumZ0 = SumZ0 + Z(Xp, Yp)
                    SumZ3 = SumZ3 + Z(Xp, Yp) * (2 * R ^ 2 - 1)
                    SumN = SumN + 1
                    SumW3 = SumW3 + (2 * R ^ 2 - 1)
                    SumW3Sq = SumW3Sq + (2 * R ^ 2 - 1) ^ 2
                End If
            Next Yp
        Next Xp

        ' Solves the 2x2 normal equations SumZ0 = Z0*SumN + Z3*SumW3 and SumZ3 = Z0*SumW3 +
        ' Z3*SumW3Sq by eliminating Z0, then back-substitutes for Z0. With no samples in the
        ' annulus every sum is 0 and both results are NaN.
        Z3 = (SumZ0 * SumW3 - SumZ3 * SumN) / (SumW3 * SumW3 - SumW3Sq * SumN)
        Z0 = (SumZ0 - Z3 * SumW3) / SumN
        ' With Remove False the coefficients are returned and Z is left untouched.
        If Not Remove Then Exit Sub

        '   Remove the offset and slopes from Zxy
        For Xp = 0 To N
            X = (Xp - XO) / XO
            For Yp = 0 To N
                Y = (Yp - XO) / XO
                R = Math.Sqrt(X ^ 2 + Y ^ 2)
                If R <= 1.0 And R >= InnerRadius Then
                    Z(Xp, Yp) = Z(Xp, Yp) - Z3 * (2 * R ^ 2 - 1) - Z0
                End If
            Next Yp
        Next Xp

    End Sub

    ''' <summary>
    ''' Fits and optionally subtracts Z4*(X² - Y²) + Z5*(2XY) over the annulus, on the same grid
    ''' convention as RemoveDefocus.
    ''' </summary>
    Public Shared Sub RemoveAstigmatism(ByRef Z(,) As Double, ByVal N As Integer, ByVal InnerRadius As Double, _
            ByRef Z4 As Double, ByRef Z5 As Double, Optional ByVal Remove As Boolean = True)
        '----------------------------------------------------------------------
        'Remove from surface Zxy astigmatism (Z4, Z5) values
        '----------------------------------------------------------------------
        Dim Xp As Integer, Yp As Integer
        Dim XO As Double
        Dim R As Double
        Dim SumW4Sq As Double, SumW5Sq As Double
        Dim SumZ4 As Double, SumZ5 As Double
        Dim X As Double, Y As Double

        XO = N / 2
        For Xp = 0 To N
            X = (Xp - XO) / XO
            For Yp = 0 To N
                Y = (Yp - XO) / XO
                R = Math.Sqrt(X ^ 2 + Y ^ 2)
                If R <= 1.0 And R >= InnerRadius Then
                    SumZ4 = SumZ4 + (X ^ 2 - Y ^ 2) * Z(Xp, Yp)
                    SumZ5 = SumZ5 + 2.0 * X * Y * Z(Xp, Yp)
                    SumW4Sq = SumW4Sq + (X ^ 2 - Y ^ 2) ^ 2
                    SumW5Sq = SumW5Sq + (2.0 * X * Y) ^ 2
                End If
            Next Yp
        Next Xp

        ' Each coefficient is a single-term projection with no piston or cross term. This works
        ' because the grid is mirror-symmetric in X, in Y and under swapping X with Y, so X² - Y²
        ' and 2XY sum to zero against each other, against a constant and against any function of
        ' R. An empty annulus gives 0/0 = NaN.
        Z4 = SumZ4 / SumW4Sq
        Z5 = SumZ5 / SumW5Sq
        If Not Remove Then Exit Sub

        '   Remove the values of Z4 and Z5 from surface
        For Xp = 0 To N
            X = (Xp - XO) / XO
            For Yp = 0 To N
                Y = (Yp - XO) / XO
                R = Math.Sqrt(X ^ 2 + Y ^ 2)
                If R <= 1.0 And R >= InnerRadius Then
                    Z(Xp, Yp) = Z(Xp, Yp) - Z4 * (X ^ 2 - Y ^ 2) - Z5 * (2 * X * Y)
                End If
            Next Yp
        Next Xp

    End Sub

    ''' <summary>
    ''' Fits tilt X, Y and coma X(3R² - 2), Y(3R² - 2) over the annulus and, unless Remove is False,
    ''' subtracts all four. The X pair and the Y pair are solved separately: on the mirror-symmetric
    ''' grid every sum between an X-odd and a Y-odd term is zero, and so is every sum between those
    ''' terms and a piston or defocus term.
    ''' </summary>
    Public Shared Sub RemoveTiltComa(ByRef Z(,) As Double, ByVal N As Integer, _
            ByVal InnerRadius As Double, ByRef Z1 As Double, ByRef Z2 As Double, ByRef Z6 As Double, _
            ByRef Z7 As Double, Optional ByVal Remove As Boolean = True)
        '----------------------------------------------------------------------
        'Remove from surface Zxy Tilt and Coma (ie. Z1,Z2,Z6,Z7) from surface
        '----------------------------------------------------------------------
        Dim Xp As Integer, Yp As Integer
        Dim XO As Double
        Dim R As Double
        Dim SumZ1 As Double, SumZ2 As Double
        Dim Sum3W6 As Double, Sum3W7 As Double
        Dim SumW1Sq As Double, SumW2Sq As Double
        Dim SumW3W6 As Double, SumW3W7 As Double
        Dim SumW6Sq As Double, SumW7Sq As Double
        Dim X As Double, Y As Double

        XO = N / 2
        For Xp = 0 To N
            X = (Xp - XO) / XO
            For Yp = 0 To N
                Y = (Yp - XO) / XO
                R = Math.Sqrt(X ^ 2 + Y ^ 2)
                If R <= 1.0 And R >= InnerRadius Then
                    SumZ1 = SumZ1 + Z(Xp, Yp) * X
                    SumZ2 = SumZ2 + Z(Xp, Yp) * Y
                    Sum3W6 = Sum3W6 + X * (3.0 * R ^ 2 - 2.0) * Z(Xp, Yp)
                    Sum3W7 = Sum3W7 + Y * (3.0 * R ^ 2 - 2.0) * Z(Xp, Yp)
                    SumW1Sq = SumW1Sq + X * X
                    SumW2Sq = SumW2Sq + Y * Y
                    SumW3W6 = SumW3W6 + X * (X * (3.0 * R ^ 2 - 2.0))
                    SumW3W7 = SumW3W7 + Y * (Y * (3.0 * R ^ 2 - 2.0))
                    SumW6Sq = SumW6Sq + (X * (3.0 * R ^ 2 - 2.0)) ^ 2
                    SumW7Sq = SumW7Sq + (Y * (3.0 * R ^ 2 - 2.0)) ^ 2
                End If
            Next Yp
        Next Xp

        ' For X, the normal equations are SumZ1 = Z1*SumW1Sq + Z6*SumW3W6 and Sum3W6 = Z1*SumW3W6
        ' + Z6*SumW6Sq. Eliminating Z1 gives Z6, and back-substitution gives Z1. The Y pair (Z2,
        ' Z7) is solved the same way.
        Z6 = (SumZ1 * SumW3W6 - Sum3W6 * SumW1Sq) / (SumW3W6 * SumW3W6 - SumW6Sq * SumW1Sq)
        Z1 = (SumZ1 - Z6 * SumW3W6) / SumW1Sq
        Z7 = (SumZ2 * SumW3W7 - Sum3W7 * SumW2Sq) / (SumW3W7 * SumW3W7 - SumW7Sq * SumW2Sq)
        Z2 = (SumZ2 - Z7 * SumW3W7) / SumW2Sq
        If Not Remove Then Exit Sub

        '   Remove the offset and slopes from Zxy
        For Xp = 0 To N
            X = (Xp - XO) / XO
            For Yp = 0 To N
                Y = (Yp - XO) / XO
                R = Math.Sqrt(X ^ 2 + Y ^ 2)
                If R <= 1.0 And R >= InnerRadius Then
                    Z(Xp, Yp) = Z(Xp, Yp) - (Z6 * X * (3.0 * R ^ 2 - 2.0) + _
                        Z7 * Y * (3.0 * R ^ 2 - 2.0) + Z1 * X + Z2 * Y)
                End If
            Next Yp
        Next Xp

    End Sub


    ''' <summary>
    ''' Runs the same four-term fit as RemoveTiltComa, but always subtracts only the tilt part. Coma
    ''' stays in the surface while Z6 and Z7 are still reported.
    ''' </summary>
    Public Shared Sub RemoveTiltEstimateComa(ByRef Z(,) As Double, ByVal N As Integer, _
            ByVal InnerRadius As Double, ByRef Z1 As Double, ByRef Z2 As Double, ByRef Z6 As Double, _
            ByRef Z7 As Double)
        '----------------------------------------------------------------------
        'Estimate Tilt and Coma (ie. Z1,Z2,Z6,Z7) and remove Tilt from surface Zxy
        '----------------------------------------------------------------------
        Dim Xp As Integer, Yp As Integer
        Dim XO As Double
        Dim R As Double
        Dim SumZ1 As Double, SumZ2 As Double
        Dim Sum3W6 As Double, Sum3W7 As Double
        Dim SumW1Sq As Double, SumW2Sq As Double
        Dim SumW3W6 As Double, SumW3W7 As Double
        Dim SumW6Sq As Double, SumW7Sq As Double
        Dim X As Double, Y As Double

        XO = N / 2
        For Xp = 0 To N
            X = (Xp - XO) / XO
            For Yp = 0 To N
                Y = (Yp - XO) / XO
                R = Math.Sqrt(X ^ 2 + Y ^ 2)
                If R <= 1.0 And R >= InnerRadius Then
                    SumZ1 = SumZ1 + Z(Xp, Yp) * X
                    SumZ2 = SumZ2 + Z(Xp, Yp) * Y
                    Sum3W6 = Sum3W6 + X * (3.0 * R ^ 2 - 2.0) * Z(Xp, Yp)
                    Sum3W7 = Sum3W7 + Y * (3.0 * R ^ 2 - 2.0) * Z(Xp, Yp)
                    SumW1Sq = SumW1Sq + X * X
                    SumW2Sq = SumW2Sq + Y * Y
                    SumW3W6 = SumW3W6 + X * (X * (3.0 * R ^ 2 - 2.0))
                    SumW3W7 = SumW3W7 + Y * (Y * (3.0 * R ^ 2 - 2.0))
                    SumW6Sq = SumW6Sq + (X * (3.0 * R ^ 2 - 2.0)) ^ 2
                    SumW7Sq = SumW7Sq + (Y * (3.0 * R ^ 2 - 2.0)) ^ 2
                End If
            Next Yp
        Next Xp

        Z6 = (SumZ1 * SumW3W6 - Sum3W6 * SumW1Sq) / (SumW3W6 * SumW3W6 - SumW6Sq * SumW1Sq)
        Z1 = (SumZ1 - Z6 * SumW3W6) / SumW1Sq
        Z7 = (SumZ2 * SumW3W7 - Sum3W7 * SumW2Sq) / (SumW3W7 * SumW3W7 - SumW7Sq * SumW2Sq)
        Z2 = (SumZ2 - Z7 * SumW3W7) / SumW2Sq

        '   Remove the tilt from Zxy
        For Xp = 0 To N
            X = (Xp - XO) / XO
            For Yp = 0 To N
                Y = (Yp - XO) / XO
                R = Math.Sqrt(X ^ 2 + Y ^ 2)
                If R <= 1.0 And R >= InnerRadius Then
                    ' Only Z1*X + Z2*Y is removed; the coma values were fitted jointly with tilt,
                    ' so Z1 and Z2 match those from RemoveTiltComa.
                    Z(Xp, Yp) = Z(Xp, Yp) - (Z1 * X + Z2 * Y)
                End If
            Next Yp
        Next Xp

    End Sub

    ''' <summary>
    ''' Joint least-squares fit of piston W0 = 1, defocus W3 = 2R² - 1 and spherical W8 = 1 - 6R² +
    ''' 6R⁴ over the annulus. Unless Remove is False, all three are then subtracted. The three are
    ''' fitted together because on an annulus they are not orthogonal to one another.
    ''' </summary>
    Public Shared Sub RemovePistonDefocusSpherical(ByRef Z(,) As Double, ByVal N As Integer, _
            ByVal InnerRadius As Double, ByRef Z0 As Double, ByRef Z3 As Double, ByRef Z8 As Double, Optional ByVal Remove As Boolean = True)
        '----------------------------------------------------------------------
        'Remove from surface Zxy piston, defocus and spherical (ie. Z0,Z3,Z8)
        '----------------------------------------------------------------------
        Dim A33 As Double, A38 As Double, A83 As Double, A88 As Double
        Dim SumZW0 As Double, SumZW3 As Double, SumZW8 As Double
        Dim W0 As Double, W3 As Double, W8 As Double
        Dim Xp As Integer, Yp As Integer
        Dim SumW0W0 As Double, SumW0W3 As Double, SumW0W8 As Double
        Dim SumW3W3 As Double, SumW3W8 As Double, SumW8W8 As Double
        Dim B3 As Double, B8 As Double
        Dim XO As Double
        Dim R As Double, X As Double, Y As Double

        XO = N / 2
        For Xp = 0 To N
            X = (Xp - XO) / XO
            For Yp = 0 To N
                Y = (Yp - XO) / XO
                R = Math.Sqrt(X ^ 2 + Y ^ 2)
                If R <= 1 And R >= InnerRadius Then
                    W0 = 1.0#
                    W3 = 2.0# * R ^ 2 - 1.0#
                    W8 = 1.0# - 6.0# * R ^ 2 + 6.0# * R ^ 4
                    SumW0W0 = SumW0W0 + W0 * W0
                    SumW0W3 = SumW0W3 + W0 * W3
                    SumW0W8 = SumW0W8 + W0 * W8
                    SumW3W3 = SumW3W3 + W3 * W3
                    SumW3W8 = SumW3W8 + W3 * W8
                    SumW8W8 = SumW8W8 + W8 * W8
                    SumZW0 = SumZW0 + Z(Xp, Yp) * W0
                    SumZW3 = SumZW3 + Z(Xp, Yp) * W3
                    SumZW8 = SumZW8 + Z(Xp, Yp) * W8
                End If
            Next Yp
        Next Xp

        ' Multiplying the piston equation by SumW0W3 and subtracting SumW0W0 times the defocus
        ' equation cancels Z0, giving B3 = A33*Z3 + A38*Z8. The same step with the spherical
        ' equation gives B8 = A83*Z3 + A88*Z8; A83 equals A38 by construction.
        B3 = SumW0W3 * SumZW0 - SumW0W0 * SumZW3
        A33 = SumW0W3 * SumW0W3 - SumW0W0 * SumW3W3
        A38 = SumW0W8 * SumW0W3 - SumW0W0 * SumW3W8
        B8 = SumW0W8 * SumZW0 - SumW0W0 * SumZW8
        A83 = SumW0W8 * SumW0W3 - SumW0W0 * SumW3W8
        A88 = SumW0W8 * SumW0W8 - SumW0W0 * SumW8W8
        ' Eliminates Z3 from the two reduced equations, then back-substitutes for Z3. If the sums
        ' leave the reduced system singular, these divisions give NaN or infinity.
        Z8 = (A83 * B3 - A33 * B8) / (A38 * A83 - A33 * A88)
        Z3 = (B3 - A38 * Z8) / A33
        ' Back-substitutes into the piston equation. SumW0W3 multiplies both the numerator and the
        ' denominator, so the value equals (SumZW0 - SumW0W3*Z3 - SumW0W8*Z8) / SumW0W0.
        Z0 = (SumW0W3 * SumZW0 - SumW0W3 * SumW0W3 * Z3 - SumW0W8 * SumW0W3 * Z8) / (SumW0W0 * SumW0W3)
        If Not Remove Then Exit Sub

        '   Remove the piston defocus, spherical, from surface
        For Xp = 0 To N
            X = (Xp - XO) / XO
            For Yp = 0 To N
                Y = (Yp - XO) / XO
                R = Math.Sqrt(X ^ 2 + Y ^ 2)
                If R <= 1 And R >= InnerRadius Then
                    W0 = 1.0#
                    W3 = 2.0# * R ^ 2 - 1.0#
                    W8 = 1.0# - 6.0# * R ^ 2 + 6.0# * R ^ 4
                    Z(Xp, Yp) = Z(Xp, Yp) - (Z8 * W8 + Z3 * W3 + Z0 * W0)
                End If
            Next Yp
        Next Xp
    End Sub

    ''' <summary>
    ''' Estimates piston, defocus and spherical exactly as RemovePistonDefocusSpherical does, but
    ''' always subtracts only piston and defocus.
    ''' </summary>
    Public Shared Sub RemovePistionDefocusEstimateSpherical(ByRef Z(,) As Double, ByVal N As Integer, _
            ByVal InnerRadius As Double, ByRef Z0 As Double, ByRef Z3 As Double, ByRef Z8 As Double)
        '----------------------------------------------------------------------
        'Estimate piston, defocus and spherical (ie. Z0,Z3,Z8) and remove
        'piston and defocus from surface Zxy
        '----------------------------------------------------------------------
        Dim A33 As Double, A38 As Double, A83 As Double, A88 As Double
        Dim SumZW0 As Double, SumZW3 As Double, SumZW8 As Double
        Dim W0 As Double, W3 As Double, W8 As Double
        Dim Xp As Integer, Yp As Integer
        Dim SumW0W0 As Double, SumW0W3 As Double, SumW0W8 As Double
        Dim SumW3W3 As Double, SumW3W8 As Double, SumW8W8 As Double
        Dim B3 As Double, B8 As Double
        Dim XO As Double
        Dim R As Double, X As Double, Y As Double

        XO = N / 2
        For Xp = 0 To N
            X = (Xp - XO) / XO
            For Yp = 0 To N
                Y = (Yp - XO) / XO
                R = Math.Sqrt(X ^ 2 + Y ^ 2)
                If R <= 1 And R >= InnerRadius Then
                    W0 = 1.0#
                    W3 = 2.0# * R ^ 2 - 1.0#
                    W8 = 1.0# - 6.0# * R ^ 2 + 6.0# * R ^ 4
                    SumW0W0 = SumW0W0 + W0 * W0
                    SumW0W3 = SumW0W3 + W0 * W3
                    SumW0W8 = SumW0W8 + W0 * W8
                    SumW3W3 = SumW3W3 + W3 * W3
                    SumW3W8 = SumW3W8 + W3 * W8
                    SumW8W8 = SumW8W8 + W8 * W8
                    SumZW0 = SumZW0 + Z(Xp, Yp) * W0
                    SumZW3 = SumZW3 + Z(Xp, Yp) * W3
                    SumZW8 = SumZW8 + Z(Xp, Yp) * W8
                End If
            Next Yp
        Next Xp

        B3 = SumW0W3 * SumZW0 - SumW0W0 * SumZW3
        A33 = SumW0W3 * SumW0W3 - SumW0W0 * SumW3W3
        A38 = SumW0W8 * SumW0W3 - SumW0W0 * SumW3W8
        B8 = SumW0W8 * SumZW0 - SumW0W0 * SumZW8
        A83 = SumW0W8 * SumW0W3 - SumW0W0 * SumW3W8
        A88 = SumW0W8 * SumW0W8 - SumW0W0 * SumW8W8
        Z8 = (A83 * B3 - A33 * B8) / (A38 * A83 - A33 * A88)
        Z3 = (B3 - A38 * Z8) / A33
        Z0 = (SumW0W3 * SumZW0 - SumW0W3 * SumW0W3 * Z3 - SumW0W8 * SumW0W3 * Z8) / (SumW0W0 * SumW0W3)
        '   Remove the piston and defocus from surface
        For Xp = 0 To N
            X = (Xp - XO) / XO
            For Yp = 0 To N
                Y = (Yp - XO) / XO
                R = Math.Sqrt(X ^ 2 + Y ^ 2)
                If R <= 1 And R >= InnerRadius Then
                    W0 = 1.0#
                    W3 = 2.0# * R ^ 2 - 1.0#
                    ' With W8 set to 0 the spherical term stays in the surface; Z0 and Z3 are
                    ' still the values fitted jointly with Z8.
                    W8 = 0
                    Z(Xp, Yp) = Z(Xp, Yp) - (Z8 * W8 + Z3 * W3 + Z0 * W0)
                End If
            Next Yp
        Next Xp
    End Sub

#End Region

#Region " Aperture Operations "

    ''' <summary>
    ''' Scans the annulus of the same (N+1)-square grid. The minimum and maximum come back through
    ''' Zmin and Zmax, and the root-mean-square is the function value.
    ''' </summary>
    Public Shared Function ApertureMinMax(ByRef Z(,) As Double, ByVal N As Integer, ByVal InnerRadius As Double, _
            ByRef Zmin As Double, ByRef Zmax As Double) As Double
        '----------------------------------------------------------------------
        'Return min max values of phase map
        '----------------------------------------------------------------------
        Dim Xp As Integer, Yp As Integer
        Dim XO As Double
        Dim R As Double
        Dim SumW As Double, SumZ2 As Double
        Dim X As Double, Y As Double

        XO = N / 2
        ' Sentinels, so that the first sample in the annulus replaces both.
        Zmin = 1.0E+99
        Zmax = -1.0E+99
        For Xp = 0 To N
            X = (Xp - XO) / XO
            For Yp = 0 To N
                Y = (Yp - XO) / XO
                R = Math.Sqrt(X ^ 2 + Y ^ 2)
                If R <= 1.0 And R >= InnerRadius Then
                    Zmin = System.Math.Min(Zmin, Z(Xp, Yp))
                    Zmax = System.Math.Max(Zmax, Z(Xp, Yp))
                    SumW = SumW + 1.0
                    SumZ2 = SumZ2 + (Z(Xp, Yp)) ^ 2
                End If
            Next Yp
        Next Xp

        ' The mean square is measured from zero, not from the mean, so any remaining piston adds
        ' to it. With no samples in the annulus this is 0/0 = NaN, and Zmin and Zmax keep their
        ' sentinels.
        ApertureMinMax = Math.Sqrt(SumZ2 / SumW)
    End Function

#End Region

#Region " Contour Options "

    ''' <summary>
    ''' ReDim replaces the caller's array with 301 new entries, 0..300.
    ''' </summary>
    Public Shared Sub MakeContourColors(ByRef Colors() As RGBType)
        '----------------------------------------------------------------------
        'Makes contour colors
        '----------------------------------------------------------------------
        Dim I As Integer, Grn As Integer, Blu As Integer, Red As Integer, Angle As Double

        ReDim Colors(300)

        For I = 0 To 300
            ' Angle runs from 0 to 2π*300/350 ≈ 5.39 rad, so the three phase-shifted cosines cover
            ' 6/7 of a cycle and the last colour does not wrap back to the first. Blue and red
            ' range over 31..251 and green over 1..221. For example, I = 0 gives R 86, G 56, B
            ' 251.
            Angle = (2 * Math.PI) * I / 350
            Blu = CInt(141 + 110 * Math.Cos(Angle))
            Grn = CInt(111 + 110 * Math.Cos(Angle + 4 * Math.PI / 3))
            Red = CInt(141 + 110 * Math.Cos(Angle + 2 * Math.PI / 3))
            Colors(I).R = Red
            Colors(I).G = Grn
            Colors(I).B = Blu
        Next I

    End Sub

    ''' <summary>
    ''' Fills Colors(0..800) by straight-line interpolation between 17 anchor colours, from dark
    ''' blue through cyan, green, yellow and red to near white; ReDim replaces the caller's array.
    ''' </summary>
    Public Shared Sub MakeColors800(ByRef Colors() As RGBType)
        '----------------------------------------------------------------------
        'Makes 801 contour colors interpolated from a color table
        '----------------------------------------------------------------------
        Dim B As Double, G As Double, R As Double
        Dim I As Integer, J As Integer, NumClrs As Integer
        Dim Angle(20) As Integer
        Dim ClrVect(20) As Vect3
        Dim CC As RGBType

        ReDim Colors(800)

        NumClrs = 17
        ' Anchors sit every 50 steps from 0 to 800, and each ClrVect stores (red, green, blue) in
        ' X, Y and Z.
        Angle(0) = 0 : ClrVect(0) = Vect3Make(0, 0, 25)
        Angle(1) = 50 : ClrVect(1) = Vect3Make(0, 0, 100)
        Angle(2) = 100 : ClrVect(2) = Vect3Make(0, 50, 175)
        Angle(3) = 150 : ClrVect(3) = Vect3Make(0, 100, 225)
        Angle(4) = 200 : ClrVect(4) = Vect3Make(0, 150, 250)
        Angle(5) = 250 : ClrVect(5) = Vect3Make(0, 190, 200)
        Angle(6) = 300 : ClrVect(6) = Vect3Make(0, 200, 110)
        Angle(7) = 350 : ClrVect(7) = Vect3Make(0, 220, 95)
        Angle(8) = 400 : ClrVect(8) = Vect3Make(70, 230, 30)
        Angle(9) = 450 : ClrVect(9) = Vect3Make(150, 250, 0)
        Angle(10) = 500 : ClrVect(10) = Vect3Make(230, 240, 0)
        Angle(11) = 550 : ClrVect(11) = Vect3Make(250, 210, 0)
        Angle(12) = 600 : ClrVect(12) = Vect3Make(250, 150, 0)
        Angle(13) = 650 : ClrVect(13) = Vect3Make(255, 100, 0)
        Angle(14) = 700 : ClrVect(14) = Vect3Make(255, 50, 75)
        Angle(15) = 750 : ClrVect(15) = Vect3Make(255, 100, 150)
        Angle(16) = 800 : ClrVect(16) = Vect3Make(255, 250, 250)

        For I = 0 To 800
            J = 1
            Do While (I > Angle(J))
                J = J + 1
            Loop
            ' Example: I = 125 stops at J = 3 (position 150). The fraction (125 - 100)/50 = 0.5
            ' between (0,50,175) and (0,100,225) gives (0,75,200).
            R = ClrVect(J - 1).X + ((ClrVect(J).X - ClrVect(J - 1).X) * (I - Angle(J - 1)) / (Angle(J) - Angle(J - 1)))
            G = ClrVect(J - 1).Y + ((ClrVect(J).Y - ClrVect(J - 1).Y) * (I - Angle(J - 1)) / (Angle(J) - Angle(J - 1)))
            B = ClrVect(J - 1).Z + ((ClrVect(J).Z - ClrVect(J - 1).Z) * (I - Angle(J - 1)) / (Angle(J) - Angle(J - 1)))

            ' Int drops the fraction (75.9 becomes 75). Every anchor lies in 0..255, so
            ' interpolated values always fit a Byte.
            CC.R = CByte(Int(R))
            CC.G = CByte(Int(G))
            CC.B = CByte(Int(B))
            Colors(I) = CC
        Next I

    End Sub

#End Region

#Region " Affine Transformations "

    ''' <summary>
    ''' Applies U = A*X + B*Y + U0 and V = C*X + D*Y + V0; the overloads below do the same for one
    ''' Vect2 and for an array.
    ''' </summary>
    Public Shared Sub AffineTransform(ByRef Aff As AffineType, ByVal X As Double, _
            ByVal Y As Double, ByRef U As Double, ByRef V As Double)
        '----------------------------------------------------------------------
        'Perform dimensionless position affine transformation (X,Y)->(U,V)
        '----------------------------------------------------------------------
        U = Aff.A * X + Aff.B * Y + Aff.U0
        V = Aff.C * X + Aff.D * Y + Aff.V0
    End Sub

    Public Shared Sub AffineTransform(ByRef Aff As AffineType, ByVal XY As Vect2, ByRef UV As Vect2)
        '----------------------------------------------------------------------
        'Perform dimensionless position affine transformation UV := XY
        '----------------------------------------------------------------------
        UV.X = Aff.A * XY.X + Aff.B * XY.Y + Aff.U0
        UV.Y = Aff.C * XY.X + Aff.D * XY.Y + Aff.V0
    End Sub

    ''' <summary>
    ''' Transforms points 1..NumPoints; element 0 of XY and UV is neither read nor written.
    ''' </summary>
    Public Shared Sub AffineTransform(ByRef Aff As AffineType, ByVal XY() As Vect2, _
            ByRef UV() As Vect2, ByVal NumPoints As Integer)
        '----------------------------------------------------------------------
        'Perform dimensionless position affine transformation UV := XY
        '----------------------------------------------------------------------
        Dim I As Integer
        For I = 1 To NumPoints
            UV(I).X = Aff.A * XY(I).X + Aff.B * XY(I).Y + Aff.U0
            UV(I).Y = Aff.C * XY(I).X + Aff.D * XY(I).Y + Aff.V0
        Next I
    End Sub

    ''' <summary>
    ''' Removes the offsets, then solves the 2x2 linear part using its determinant A*D - C*B.
    ''' Example: A = D = 2, B = C = 0, U0 = 1, V0 = 0 and (U,V) = (5,4) give a determinant of 4 and
    ''' (X,Y) = (2,2), which maps forward back to (5,4).
    ''' </summary>
    Public Shared Sub AffineTransformInverse(ByRef Aff As AffineType, ByVal U As Double, _
            ByVal V As Double, ByRef X As Double, ByRef Y As Double)
        '----------------------------------------------------------------------
        'Perform inverse dimensionless position affine transformation (X,Y)->(U,V)
        '----------------------------------------------------------------------
        '   find determinate of linear matrix
        Dim D As Double
        D = Aff.A * Aff.D - Aff.C * Aff.B
        If D <> 0 Then
            X = (Aff.D * (U - Aff.U0) - Aff.B * (V - Aff.V0)) / D
            Y = (-Aff.C * (U - Aff.U0) + Aff.A * (V - Aff.V0)) / D
        Else
            ' When the determinant is exactly zero the point is set to the origin, so nothing is
            ' divided by zero.
            X = 0
            Y = 0
        End If
    End Sub

    Public Shared Sub AffineTransformInverse(ByRef Aff As AffineType, ByVal UV As Vect2, ByRef XY As Vect2)
        '----------------------------------------------------------------------
        'Perform inverse dimensionless position affine transformation XY := UV
        '----------------------------------------------------------------------
        Dim D As Double
        D = Aff.A * Aff.D - Aff.C * Aff.B
        If D <> 0 Then
            XY.X = (Aff.D * (UV.X - Aff.U0) - Aff.B * (UV.Y - Aff.V0)) / D
            XY.Y = (-Aff.C * (UV.X - Aff.U0) + Aff.A * (UV.Y - Aff.V0)) / D
        Else
            XY.X = 0
            XY.Y = 0
        End If
    End Sub

    ''' <summary>
    ''' Works on points 1..NumPoints. They are cleared to (0,0) first, so a singular transform
    ''' leaves every point at the origin.
    ''' </summary>
    Public Shared Sub AffineTransformInverse(ByRef Aff As AffineType, ByVal UV() As Vect2, _
            ByRef XY() As Vect2, ByVal NumPoints As Integer)
        '----------------------------------------------------------------------
        'Perform inverse dimensionless position affine transformation XY := UV
        '----------------------------------------------------------------------
        Dim J As Integer, D As Double
        For J = 1 To NumPoints
            XY(J).X = 0
            XY(J).Y = 0
        Next J

        D = Aff.A * Aff.D - Aff.C * Aff.B
        If D <> 0 Then
            For J = 1 To NumPoints
                XY(J).X = (Aff.D * (UV(J).X - Aff.U0) - Aff.B * (UV(J).Y - Aff.V0)) / D
                XY(J).Y = (-Aff.C * (UV(J).X - Aff.U0) + Aff.A * (UV(J).Y - Aff.V0)) / D
            Next J
        End If
    End Sub

    ''' <summary>
    ''' Splits the linear part into a scale, a ratio, an angle and Gamma, which is zero when the
    ''' rows (A,B) and (C,D) are perpendicular. For a pure scale-and-rotate, A = s·cosθ, B =
    ''' -s·sinθ, C = s·sinθ, D = s·cosθ, this gives Alfa = s, Beta = 1, Theta = θ and Gamma = 0. If
    ''' A and B are both zero, Alfa is 0 and the divisions give NaN or infinity.
    ''' </summary>
    Public Shared Sub AffToGeo(ByRef Aff As AffineType)
        '----------------------------------------------------------------------
        'Convert affine type to scale factors, ang,squareness, gamma
        '----------------------------------------------------------------------
        '   find norm in affine matrix
        Dim Alfa As Double, Beta As Double, Theta As Double, Gamma As Double, Se As Double, Co As Double

        ' Alfa is the length of the first row, and Beta, on the next line, is the determinant
        ' divided by Alfa², so Beta is 1 when both rows carry the same area scale.
        Alfa = Math.Sqrt(Aff.A ^ 2 + Aff.B ^ 2)
        '   similarity Ellipticity
        Beta = (Aff.A * Aff.D - Aff.B * Aff.C) / (Alfa ^ 2)
        Theta = Math.Atan2(-Aff.B, Aff.A)
        Se = Math.Sin(Theta)
        Co = Math.Cos(Theta)
        ' Gamma is solved from the D equation or the C equation, whichever has the larger trig
        ' factor. The divisor is then at least 1/√2 in size.
        If Math.Abs(Se) > Math.Abs(Co) Then
            Gamma = (Co - (Aff.D / (Alfa * Beta))) / Se
        Else
            Gamma = ((-Se) + (Aff.C / (Alfa * Beta))) / Co
        End If

        Aff.Alfa = Alfa
        Aff.Beta = Beta
        Aff.Gamma = Gamma
        Aff.Theta = Theta
    End Sub

    ''' <summary>
    ''' Least-squares fit of the affine coefficients mapping XY(1..NumPoints) onto UV(1..NumPoints);
    ''' index 0 is ignored. The U and V fits share one 3x3 normal matrix and differ only in their
    ''' right-hand sides. Returns the RMS distance between each UV and its transformed XY.
    ''' </summary>
    Public Shared Function AffineFit(ByRef XY() As Vect2, ByRef UV() As Vect2, _
            ByVal NumPoints As Integer, ByRef Aff As AffineType) As Double
        '----------------------------------------------------------------------
        'Perform Affine transformation fit of x,y to u,v minimizing RssX,RssY
        '---------------------------------------------------------------------

        '   model values
        Dim X0 As Double, Y0 As Double
        '   model values
        Dim U0 As Double, V0 As Double
        '   computed values
        Dim Us As Double, Vs As Double
        '   dist squared
        Dim DxSq As Double
        '   matrices
        Dim Am(3, 3) As Double, AmI(3, 3) As Double
        Dim Bmu(3) As Double, Bmv(3) As Double
        Dim I As Integer, J As Integer, Flg As Boolean
        ' For computing RMS residual (in catalog coords).
        Dim TotErrSq As Double
        ' Total number of data samples
        Dim TotNum As Double
        '   sums of data values
        Dim SumX As Double, SumY As Double, SumXX As Double, SumYY As Double, SumXY As Double
        Dim SumU As Double, SumV As Double, SumUX As Double, SumUY As Double, SumVX As Double, SumVY As Double

        ' Returned unchanged, with Aff untouched, when MatrixInversion reports a zero pivot, as it
        ' does with no points because the sums are then all zero.
        AffineFit = 1.0E+30
        '   compute sums
        For I = 1 To NumPoints
            X0 = XY(I).X
            Y0 = XY(I).Y
            U0 = UV(I).X
            V0 = UV(I).Y
            TotNum = TotNum + 1.0
            SumX = SumX + X0
            SumY = SumY + Y0
            SumXX = SumXX + X0 * X0
            SumYY = SumYY + Y0 * Y0
            SumXY = SumXY + X0 * Y0
            SumU = SumU + U0
            SumV = SumV + V0
            SumUX = SumUX + U0 * X0
            SumUY = SumUY + U0 * Y0
            SumVX = SumVX + V0 * X0
            SumVY = SumVY + V0 * Y0
        Next I
        ' The normal matrix rows are [ΣXX ΣXY ΣX], [ΣXY ΣYY ΣY] and [ΣX ΣY n], for unknowns (A, B,
        ' U0) or (C, D, V0).
        AmI(1, 1) = SumXX
        AmI(1, 2) = SumXY
        AmI(1, 3) = SumX
        AmI(2, 1) = SumXY
        AmI(2, 2) = SumYY
        AmI(2, 3) = SumY
        AmI(3, 1) = SumX
        AmI(3, 2) = SumY
        AmI(3, 3) = TotNum

        '   solve Ami*Bmu=X and Ami*Bmv=Y
        For I = 1 To 3
            For J = 1 To 3
                Am(I, J) = AmI(I, J)
            Next J
        Next I
        Bmu(1) = SumUX
        Bmu(2) = SumUY
        Bmu(3) = SumU
        Bmv(1) = SumVX
        Bmv(2) = SumVY
        Bmv(3) = SumV

        ' MatrixInversion overwrites its matrix, so the first solve uses the copy Am and the
        ' second uses AmI itself; that is why the normal matrix was duplicated above.
        Flg = MatrixInversion(Am, Bmu, 3)
        If Flg Then Flg = MatrixInversion(AmI, Bmv, 3)
        '   see if successful
        If Not Flg Then Return AffineFit
        '   model coefficients
        Aff.A = Bmu(1)
        Aff.B = Bmu(2)
        Aff.U0 = Bmu(3)
        Aff.C = Bmv(1)
        Aff.D = Bmv(2)
        Aff.V0 = Bmv(3)
        '   Compute the rms residual
        TotErrSq = 0 : TotNum = 0
        For I = 1 To NumPoints
            X0 = XY(I).X
            Y0 = XY(I).Y
            U0 = UV(I).X
            V0 = UV(I).Y
            Call AffineTransform(Aff, X0, Y0, Us, Vs)
            DxSq = (U0 - Us) ^ 2 + (V0 - Vs) ^ 2
            TotErrSq = TotErrSq + DxSq
            TotNum = TotNum + 1.0
        Next I
        ' The residual loop repeats the count, so TotNum is 0 only when NumPoints is 0; by then
        ' the singular check above has already returned.
        If TotNum > 0 Then
            AffineFit = Math.Sqrt(TotErrSq / TotNum)
        End If
        ' Fills Alfa, Beta, Theta and Gamma from the new coefficients, so they always match the
        ' fit just made.
        Call AffToGeo(Aff)
    End Function

    ''' <summary>
    ''' Same fit as AffineFit, but reads points 0..NumPoints-1.
    ''' </summary>
    Public Shared Function AffineFit0(ByVal XY() As Vect2, ByVal UV() As Vect2, _
            ByVal NumPoints As Integer, ByRef Aff As AffineType) As Double
        '----------------------------------------------------------------------
        'Perform Affine transformation fit of x,y to u,v minimizing RssX,RssY
        '---------------------------------------------------------------------

        '   model values
        Dim X0 As Double, Y0 As Double
        '   model values
        Dim U0 As Double, V0 As Double
        '   computed values
        Dim Us As Double, Vs As Double
        '   dist squared
        Dim DxSq As Double
        '   matrices
        Dim Am(3, 3) As Double, AmI(3, 3) As Double
        Dim Bmu(3) As Double, Bmv(3) As Double
        Dim I As Integer, J As Integer, Flg As Boolean
        ' For computing RMS residual (in catalog coords).
        Dim TotErrSq As Double
        ' Total number of data samples
        Dim TotNum As Double
        '   sums of data values
        Dim SumX As Double, SumY As Double, SumXX As Double, SumYY As Double, SumXY As Double
        Dim SumU As Double, SumV As Double, SumUX As Double, SumUY As Double, SumVX As Double, SumVY As Double

        AffineFit0 = 1.0E+30
        '   compute sums
        For I = 0 To NumPoints - 1
            X0 = XY(I).X
            Y0 = XY(I).Y
            U0 = UV(I).X
            V0 = UV(I).Y
            TotNum = TotNum + 1.0
            SumX = SumX + X0
            SumY = SumY + Y0
            SumXX = SumXX + X0 * X0
            SumYY = SumYY + Y0 * Y0
            SumXY = SumXY + X0 * Y0
            SumU = SumU + U0
            SumV = SumV + V0
            SumUX = SumUX + U0 * X0
            SumUY = SumUY + U0 * Y0
            SumVX = SumVX + V0 * X0
            SumVY = SumVY + V0 * Y0
        Next I
        AmI(1, 1) = SumXX
        AmI(1, 2) = SumXY
        AmI(1, 3) = SumX
        AmI(2, 1) = SumXY
        AmI(2, 2) = SumYY
        AmI(2, 3) = SumY
        AmI(3, 1) = SumX
        AmI(3, 2) = SumY
        AmI(3, 3) = TotNum

        '   solve Ami*Bmu=X and Ami*Bmv=Y
        For I = 1 To 3
            For J = 1 To 3
                Am(I, J) = AmI(I, J)
            Next J
        Next I
        Bmu(1) = SumUX
        Bmu(2) = SumUY
        Bmu(3) = SumU
        Bmv(1) = SumVX
        Bmv(2) = SumVY
        Bmv(3) = SumV

        Flg = MatrixInversion(Am, Bmu, 3)
        If Flg Then Flg = MatrixInversion(AmI, Bmv, 3)
        '   see if successful
        If Not Flg Then Return AffineFit0
        '   model coefficients
        Aff.A = Bmu(1)
        Aff.B = Bmu(2)
        Aff.U0 = Bmu(3)
        Aff.C = Bmv(1)
        Aff.D = Bmv(2)
        Aff.V0 = Bmv(3)

        '   Compute the rms residual
        TotErrSq = 0 : TotNum = 0
        For I = 0 To NumPoints - 1
            X0 = XY(I).X
            Y0 = XY(I).Y
            U0 = UV(I).X
            V0 = UV(I).Y
            Call AffineTransform(Aff, X0, Y0, Us, Vs)
            DxSq = (U0 - Us) ^ 2 + (V0 - Vs) ^ 2
            TotErrSq = TotErrSq + DxSq
            TotNum = TotNum + 1.0
        Next I
        If TotNum > 0 Then
            AffineFit0 = Math.Sqrt(TotErrSq / TotNum)
        End If
        Call AffToGeo(Aff)
    End Function

#End Region

#Region " Bivariate Polynomial Surfaces "

    ''' <summary>
    ''' Maps powers (i, j) to the term number used by BiPolyGetIndex: (0,0) → 0, (0,1) → 1, (1,0) →
    ''' 2, (0,2) → 3, (1,1) → 4, (2,0) → 5.
    ''' </summary>
    Public Shared Function BiPolyIndex(ByVal i As Integer, ByVal j As Integer) As Integer
        Return CInt(i + (i + j) * (i + j + 1) / 2.0#)
    End Function

    ''' <summary>
    ''' Returns (Q+1)(Q+2)/2 - 1, the highest term index of order Q, one less than the term count: Q
    ''' = 0 → 0, 1 → 2, 2 → 5, 3 → 9. Q is declared without a type, so it arrives as an Object.
    ''' </summary>
    Public Shared Function BiPolyNumTerms(ByVal Q) As Integer
        '------------------------------------------------------------------------------
        'Returns the number of terms in a bivariate polynomial of order Q
        '   k starts at 0
        '------------------------------------------------------------------------------
        BiPolyNumTerms = ((Q + 1) * (Q + 2)) / 2 - 1
        '   k=0 1
        '   k=1 3
        '   k=2 6
        '   k=3 10
    End Function

    ''' <summary>
    ''' Finds the smallest order Q whose last index reaches k, then counts back from that last
    ''' index: j = last - k and i = Q - j. Example: k = 4 gives Q = 2, last 5, j = 1, i = 1, so the
    ''' term is X*Y. A Q passed in is only a starting point for the search and must not exceed k's
    ''' order; on return it holds that order.
    ''' </summary>
    Public Shared Sub BiPolyGetIndex(ByVal k As Integer, ByRef i As Integer, ByRef j As Integer, Optional ByRef Q As Integer = 0)
        '------------------------------------------------------------------------------
        'Returns next set of powers of X and Y terms from BP(k)
        '   k starts at 0
        '------------------------------------------------------------------------------

        While BiPolyNumTerms(Q) < k
            Q = Q + 1
        End While
        ' Within an order, terms run from Y^Q up to X^Q, so the last index of each order is the
        ' pure X power.
        j = BiPolyNumTerms(Q) - k
        i = Q - j
    End Sub

    ''' <summary>
    ''' VB's ^ gives 0^0 = 1, so term 0 is the constant 1 even at X = Y = 0.
    ''' </summary>
    Public Shared Function BipolyTerm(ByVal k As Integer, ByVal X As Double, ByVal Y As Double) As Double
        '-------------------------------------------------------------------------------
        'Return k'th term of BiPoly
        '-------------------------------------------------------------------------------
        Dim i As Integer, j As Integer

        Call BiPolyGetIndex(k, i, j)
        BipolyTerm = X ^ i * Y ^ j
    End Function

    ''' <summary>
    ''' Analytic partial derivatives of term k. The i &gt; 0 and j &gt; 0 tests avoid a negative
    ''' exponent, which at X = 0 or Y = 0 would give 0 times infinity, which is NaN.
    ''' </summary>
    Public Shared Sub BipolyGrad(ByVal k As Integer, ByVal X As Double, ByVal Y As Double, ByRef dZdX As Double, ByRef dZdY As Double)
        Dim i As Integer, j As Integer

        Call BiPolyGetIndex(k, i, j)
        If i > 0 Then dZdX = i * X ^ (i - 1) * Y ^ j Else dZdX = 0
        If j > 0 Then dZdY = j * X ^ i * Y ^ (j - 1) Else dZdY = 0
    End Sub

    ''' <summary>
    ''' Adds BP(k)*X^i*Y^j for k = 0..Num inclusive where Used(k) is True, so BP and Used need Num +
    ''' 1 entries.
    ''' </summary>
    Public Shared Function BipolySurface(ByRef BP() As Double, ByVal Used() As Boolean, ByVal Num As Integer, ByVal X As Double, ByVal Y As Double) As Double
        '---------------------------------------------------------------------------------
        'Return polynomial surface value given factors BP
        '---------------------------------------------------------------------------------
        Dim i As Integer, j As Integer, k As Integer

        BipolySurface = 0
        For k = 0 To Num
            If Used(k) Then
                Call BiPolyGetIndex(k, i, j)
                BipolySurface = BipolySurface + BP(k) * X ^ i * Y ^ j
            End If
        Next k
    End Function

    ''' <summary>
    ''' Same sum with every term included; the fitting routines below use it to measure residuals.
    ''' </summary>
    Public Shared Function BipolySurface(ByRef BP() As Double, ByVal Num As Integer, ByVal X As Double, ByVal Y As Double) As Double
        '---------------------------------------------------------------------------------
        'Return polynomial surface value given factors BP
        '---------------------------------------------------------------------------------
        Dim i As Integer, j As Integer, k As Integer

        BipolySurface = 0
        For k = 0 To Num
            Call BiPolyGetIndex(k, i, j)
            BipolySurface = BipolySurface + BP(k) * X ^ i * Y ^ j
        Next k
    End Function

    ''' <summary>
    ''' Terms 0 through Num are fitted, which is Num + 1 unknowns. They are shifted to indices
    ''' 1..Num+1 for MatrixInversion. BP is reallocated, so any array the caller passed in is
    ''' replaced. With N = 0 the RMS is 0/0, which is NaN, and a singular normal matrix also
    ''' returns NaN.
    ''' </summary>
    Public Shared Function BiPolyFit(ByVal X() As Double, ByVal Y() As Double, ByVal Z() As Double, _
            ByVal N As Integer, ByRef BP() As Double, ByVal Num As Integer) As Double
        '-------------------------------------------------------------------------------
        'Fits surface to x,y,z data arrays with 0<i<N using bivariate terms from 0 to Num-1
        ' returning polynomial values in BP, returns rms error
        '-------------------------------------------------------------------------------
        Dim Am(Num + 1, Num + 1) As Double, Bm(Num + 1) As Double
        Dim i As Integer, k1 As Integer, k2 As Integer

        ' Num is the highest term index, so Num = BiPolyNumTerms(Q) fits the complete polynomial
        ' of order Q. Num = 2 fits 1, Y and X, which is a plane, and Num = 5 fits a full
        ' quadratic.
        ReDim BP(Num)
        For i = 0 To N - 1
            For k1 = 0 To Num
                For k2 = 0 To Num
                    ' Adds each data point's contribution to the normal-equation entries, over
                    ' data indices 0..N-1. The +1 shifts term k to row k+1 for MatrixInversion's
                    ' 1-based layout. BipolyTerm works out the powers again on every call, so the
                    ' cost grows as N*(Num+1)².
                    Am(k1 + 1, k2 + 1) = Am(k1 + 1, k2 + 1) + BipolyTerm(k1, X(i), Y(i)) * BipolyTerm(k2, X(i), Y(i))
                Next k2
                Bm(k1 + 1) = Bm(k1 + 1) + BipolyTerm(k1, X(i), Y(i)) * Z(i)
            Next k1
        Next i

        If Not MatrixInversion(Am, Bm, Num + 1) Then Return Double.NaN
        For i = 0 To Num
            BP(i) = Bm(i + 1)
        Next i

        'Compute rms error
        For i = 0 To N - 1
            ' The function's own name holds the running sum of squared residuals, starting from 0;
            ' the square root on the next line divides it by N.
            BiPolyFit = BiPolyFit + (BipolySurface(BP, Num, X(i), Y(i)) - Z(i)) ^ 2
        Next i
        BiPolyFit = Math.Sqrt(BiPolyFit / N)
    End Function

    ''' <summary>
    ''' Weighted fit: each point's row of the normal equations is scaled by W(i). The returned value
    ''' is sqrt(sum W*r² / sum W), or NaN when the normal matrix is singular.
    ''' </summary>
    Public Shared Function BiPolyFitW(ByVal W() As Double, ByVal X() As Double, ByVal Y() As Double, ByVal Z() As Double, _
            ByVal N As Integer, ByRef BP() As Double, ByVal Num As Integer) As Double
        '-------------------------------------------------------------------------------
        'Fits surface to x,y,z data arrays with 0<i<N using bivariate terms from 0 to Num-1
        ' returning polynomial values in BP, returns rms error
        '-------------------------------------------------------------------------------
        Dim Am(Num + 1, Num + 1) As Double, Bm(Num + 1) As Double
        Dim i As Integer, k1 As Integer, k2 As Integer, SumW As Double

        ReDim BP(Num)
        For i = 0 To N - 1
            For k1 = 0 To Num
                For k2 = 0 To Num
                    ' A zero weight drops a point from both the fit and the RMS. Multiplying every
                    ' weight by the same constant leaves both BP and the returned value unchanged.
                    Am(k1 + 1, k2 + 1) = Am(k1 + 1, k2 + 1) + W(i) * BipolyTerm(k1, X(i), Y(i)) * BipolyTerm(k2, X(i), Y(i))
                Next k2
                Bm(k1 + 1) = Bm(k1 + 1) + W(i) * BipolyTerm(k1, X(i), Y(i)) * Z(i)
            Next k1
        Next i

        If Not MatrixInversion(Am, Bm, Num + 1) Then Return Double.NaN
        For i = 0 To Num
            BP(i) = Bm(i + 1)
        Next i

        'Compute rms error
        For i = 0 To N - 1
            BiPolyFitW = BiPolyFitW + W(i) * (BipolySurface(BP, Num, X(i), Y(i)) - Z(i)) ^ 2
            SumW = SumW + W(i)
        Next i
        BiPolyFitW = Math.Sqrt(BiPolyFitW / SumW)
    End Function

    ''' <summary>
    ''' Same weighted fit, also returning each point's absolute residual in ZDist, the index ibig of
    ''' the largest residual and its size MaxZdist, so the worst-fitting point can be found. If the
    ''' normal matrix is singular it returns NaN before ZDist is filled, leaving ZDist all zeros and
    ''' ibig and MaxZdist with the caller's values.
    ''' </summary>
    Public Shared Function BiPolyFitW(ByVal W() As Double, ByVal X() As Double, ByVal Y() As Double, ByVal Z() As Double, _
            ByVal N As Integer, ByRef BP() As Double, ByVal Num As Integer, ByRef ZDist() As Double, ByRef ibig As Integer, ByRef MaxZdist As Double) As Double
        '-------------------------------------------------------------------------------
        'Fits surface to x,y,z data arrays with 0<i<N using bivariate terms from 0 to Num-1
        ' returning polynomial values in BP, returns rms error
        '-------------------------------------------------------------------------------
        Dim Am(Num + 1, Num + 1) As Double, Bm(Num + 1) As Double
        Dim i As Integer, k1 As Integer, k2 As Integer, SumW As Double

        ReDim BP(Num)
        ' ReDim gives ZDist N + 1 fresh zero entries, of which 0..N-1 are filled below.
        ReDim ZDist(N)
        For i = 0 To N - 1
            For k1 = 0 To Num
                For k2 = 0 To Num
                    Am(k1 + 1, k2 + 1) = Am(k1 + 1, k2 + 1) + W(i) * BipolyTerm(k1, X(i), Y(i)) * BipolyTerm(k2, X(i), Y(i))
                Next k2
                Bm(k1 + 1) = Bm(k1 + 1) + W(i) * BipolyTerm(k1, X(i), Y(i)) * Z(i)
            Next k1
        Next i

        If Not MatrixInversion(Am, Bm, Num + 1) Then Return Double.NaN
        For i = 0 To Num
            BP(i) = Bm(i + 1)
        Next i

        MaxZdist = 0 : ibig = 0
        'Compute rms error
        For i = 0 To N - 1
            ZDist(i) = Math.Abs(BipolySurface(BP, Num, X(i), Y(i)) - Z(i))
            ' Strict > keeps the first of several equally large residuals; if every residual is 0,
            ' ibig stays 0.
            If ZDist(i) > MaxZdist Then MaxZdist = ZDist(i) : ibig = i
            BiPolyFitW = BiPolyFitW + W(i) * (ZDist(i)) ^ 2
            SumW = SumW + W(i)
        Next i
        BiPolyFitW = Math.Sqrt(BiPolyFitW / SumW)
    End Function

#End Region

#Region " Median Filter "

    ''' <summary>
    ''' Works on a copy of A(0..N−1), so the caller's array keeps its order.
    ''' </summary>
    Public Shared Function Median(ByRef A() As Double, ByVal N As Integer) As Double
        '-------------------------------------------------------------------------------
        'Better median filter using sort method!
        '-------------------------------------------------------------------------------
        Dim I As Integer
        ' Sized N + 1, so even N = 0 leaves element 0 to return.
        Dim MinN(N) As Double

        For I = 0 To N - 1
            MinN(I) = A(I)
        Next I
        ' N = 1 returns A(0). N = 0 returns the 0 the new array starts with, and A is not read at
        ' all.
        If N < 2 Then Return MinN(0)
        Call Sort(MinN, N)
        ' For odd N this is the middle value (N = 5 → index 2). For even N it is the upper of the
        ' two middle values, not their average: sorted {1,2,3,4} gives index 2, value 3.
        Median = MinN(N \ 2)
    End Function

    ''' <summary>
    ''' Sorts A(0..N-1) ascending in place with a comb sort, comparing items a gap apart while the
    ''' gap shrinks by 1.3 each round; entries from N on are left alone.
    ''' </summary>
    Public Shared Sub Sort(ByRef A() As Double, ByVal N As Integer)
        '----------------------------------------------------------------------
        'Sort array A containing array values 0<i<N
        '----------------------------------------------------------------------
        Dim Gap As Long, I As Long, J As Long, Swp As Double

        ' For N = 10 the gaps are 5, 3, 2 and 1. Int(1/1.3) = 0 then ends the outer loop after the
        ' gap-1 round, and N < 2 starts with Gap 0, so nothing happens.
        Gap = N \ 2
        While Gap
            '   Find item below item(I) at I+gap distance
            I = Gap
            While I <= N - 1
                '   Do the comparsions
                J = I - Gap
                If A(J) > A(I) Then
                    Swp = A(J)
                    A(J) = A(I)
                    A(I) = Swp
                    If Gap = 1 AndAlso J > 0 Then I = J - 1

                End If
                I = 1 + I
            End While
            Gap = Int(Gap / 1.3)
        End While
    End Sub
#End Region

#Region " Spherastronomical Coords "

    ''' <summary>
    ''' Returns the straight-line (chord) distance between the two positions as unit vectors, not
    ''' the angle between them: 2·sin(d/2) for separation d. The same point gives 0 and opposite
    ''' points give 2. For small separations the value is close to the angle in radians.
    ''' </summary>
    Public Shared Function DistanceRADec(ByVal RA1 As Double, ByVal Dec1 As Double, _
            ByVal RA2 As Double, ByVal Dec2 As Double) As Double
        '----------------------------------------------------------------------
        'Returns radial difference between (ra1,dec1) and (ra2,dec2)
        '----------------------------------------------------------------------
        Dim Theta1 As Double, Theta2 As Double, Phi1 As Double, Phi2 As Double
        Dim P1 As Vect3, P2 As Vect3, Diff As Vect3

        ' Declination is measured from the equator, so the polar angle is π/2 - Dec; all inputs
        ' are in radians.
        Theta1 = PiOverTwo - Dec1
        Theta2 = PiOverTwo - Dec2

        Phi1 = RA1 : Phi2 = RA2

        P1.X = Math.Cos(Phi1) * Math.Sin(Theta1)
        P1.Y = Math.Sin(Phi1) * Math.Sin(Theta1)
        P1.Z = Math.Cos(Theta1)

        P2.X = Math.Cos(Phi2) * Math.Sin(Theta2)
        P2.Y = Math.Sin(Phi2) * Math.Sin(Theta2)
        P2.Z = Math.Cos(Theta2)

        Diff.X = P1.X - P2.X
        Diff.Y = P1.Y - P2.Y
        Diff.Z = P1.Z - P2.Z

        DistanceRADec = Math.Sqrt(Diff.X ^ 2 + Diff.Y ^ 2 + Diff.Z ^ 2)
    End Function

    ''' <summary>
    ''' atan2 of |V1×V2| and V1·V2 stays accurate for very small angles and for angles near π, where
    ''' acos of the dot product loses precision. The result is in [0, π]. Both parts scale by the
    ''' same product of lengths, so V1 and V2 need not be unit length.
    ''' </summary>
    Public Shared Function ArcLength(ByVal V1 As Vect3, ByVal V2 As Vect3) As Double
        '----------------------------------------------------------------------
        'Find arc length between unit vectors V1 and V2
        '----------------------------------------------------------------------
        Dim Sin As Double, Cos As Double, Vc As Vect3

        Vc = Vect3Cross(V1, V2)
        Sin = Length(Vc)
        Cos = Dot(V1, V2)
        Return Math.Atan2(Sin, Cos)
    End Function

    ''' <summary>
    ''' Haversine form of the angular separation, in radians. Example: equal RA with Dec 0 and 0.1
    ''' gives Delta = sin(0.05) and a result of 0.1.
    ''' </summary>
    Public Shared Function ArcLengthRADec(ByVal RA1 As Double, ByVal Dec1 As Double, ByVal RA2 As Double, ByVal Dec2 As Double) As Double
        '----------------------------------------------------------------------
        'Find arc length between (RA1,Dec1) and (RA2,Dec2)
        '----------------------------------------------------------------------
        Dim Delta As Double
        Delta = Math.Sqrt(Math.Sin((Dec2 - Dec1) / 2) ^ 2 + Math.Cos(Dec1) * Math.Cos(Dec2) * Math.Sin((RA2 - RA1) / 2) ^ 2)
        ArcLengthRADec = 2 * Math.Asin(Delta)
    End Function

#End Region

#Region " Random Functions "

    ''' <summary>
    ''' Polar method. A point is drawn uniformly in the square [-1,1)², and draws with W ≥ 1 are
    ''' rejected, about 21% of them. Each call therefore uses at least two NextDouble values from
    ''' the shared RanClass.
    ''' </summary>
    Public Shared Function GaussianRandomVariable(ByVal Mean As Double, ByVal SD As Double) As Double
        '----------------------------------------------------------------------
        'Generate a random number as a normal distribution with mean Mean and 
        'standard deviation SD
        '----------------------------------------------------------------------
        Dim W As Double, X1 As Double, X2 As Double
        Do
            X1 = 2.0 * RanClass.NextDouble - 1.0
            X2 = 2.0 * RanClass.NextDouble - 1.0
            W = X1 ^ 2 + X2 ^ 2
        Loop While W >= 1.0
        ' Turns the accepted radius-squared W into the factor that makes X2*W a standard normal
        ' value; the matching value X1*W is not used.
        W = Math.Sqrt((-2.0 * Math.Log(W)) / W)
        Return Mean + SD * X2 * W
    End Function

#End Region

#Region " Unit Conversions "

    ''' <summary>
    ''' 3,600,000 mas make one degree, so that many mas gives π/180 rad.
    ''' </summary>
    Public Shared Function MasToRad(ByVal Mas As Double) As Double
        '----------------------------------------------------------------------
        'Convert millarcseconds to radians
        '----------------------------------------------------------------------
        Return (Math.PI / 180) * (Mas / (1000 * 3600))
    End Function

    ''' <summary>
    ''' Inverse of MasToRad: π/180 rad gives 3,600,000 mas.
    ''' </summary>
    Public Shared Function RadToMas(ByVal Rad As Double) As Double
        '----------------------------------------------------------------------
        'Convert radians to millarcseconds
        '----------------------------------------------------------------------
        Return Rad * (180 / Math.PI) * (1000 * 3600)
    End Function

#End Region

#Region " Least Square Fits "

    ''' <summary>
    ''' Fits Zernike terms 0..NumZern-1 to the points P(0..NumPoints-1), using P.X and P.Y as
    ''' position and P.Z as height. NumZern is a count here, whereas in ZernikeSurface it is the
    ''' last index. Row and column i of the normal matrix hold term i-1 for MatrixInversion's
    ''' 1-based layout. No result type is declared, so the Boolean from MatrixInversion is returned
    ''' as an Object.
    ''' </summary>
    Public Shared Function ZernikeFit(ByVal P() As Vect3, ByVal NumPoints As Integer, ByRef Zernike() As Double, ByVal NumZern As Integer)
        '----------------------------------------------------------------------
        'Fit Point data to a polynomial surface of Zernikes returning Z[]
        '----------------------------------------------------------------------
        Dim Am(NumZern, NumZern) As Double, Bm(NumZern) As Double
        Dim i As Integer, k As Integer, j As Integer

        ' Reallocated to NumZern + 1 entries; only 0..NumZern-1 are filled and the last stays 0.
        ' This parameter shares its name with the Zernike function, which is why the calls below
        ' are qualified with MathLib.
        ReDim Zernike(NumZern)
        For i = 1 To NumZern
            For j = 1 To NumZern
                Am(i, j) = 0
                For k = 0 To NumPoints - 1
                    Am(i, j) = Am(i, j) + MathLib.Zernike(i - 1, P(k).X, P(k).Y) _
                        * MathLib.Zernike(j - 1, P(k).X, P(k).Y)
                Next k
            Next j
        Next i
        '   copy b array
        For i = 1 To NumZern
            Bm(i) = 0
            For k = 0 To NumPoints - 1
                Bm(i) = Bm(i) + P(k).Z * MathLib.Zernike(i - 1, P(k).X, P(k).Y)
            Next k
        Next i
        '   solve A*C=B
        ZernikeFit = MatrixInversion(Am, Bm, NumZern)
        '   set result z array
        For i = 0 To NumZern - 1
            ' Coefficients are copied whether or not the solve succeeded, so the returned flag
            ' must be checked before they are used.
            Zernike(i) = Bm(i + 1)
        Next i

    End Function

    ''' <summary>
    ''' Least-squares fit of Y = Coeff(0) + Coeff(1)*X + … + Coeff(M)*X^M over points 0..N-1, using
    ''' (M+1)x(M+1) normal equations. Example: M = 1 with points (0,1), (1,3), (2,5) gives XM =
    ''' [[3,3],[3,5]] and Bm = (9,13), so Coeff = (1,2).
    ''' </summary>
    Public Shared Function PolyLSF(ByVal X() As Double, ByVal Y() As Double, ByVal N As Long, _
            ByRef Coeff() As Double, ByVal M As Integer) As Boolean
        '----------------------------------------------------------------------
        'X,Y - arrays of data to fit
        'N - number of data points
        'Coeff - returned coefficents
        'M - order of polynomial to fit to
        'Returns True if a fit is made with coefficents
        'Fits Y(meas)=Sum(coeff[i]*X[meas]^i)
        '----------------------------------------------------------------------
        Dim XM(M + 1, M + 1) As Double, Bm(M + 1) As Double
        Dim i As Integer, k1 As Integer, k2 As Integer

        ' Reallocated to M + 2 entries; only 0..M are filled, so Coeff(M+1) stays 0.
        ReDim Coeff(M + 1)

        '   initialize matrices
        For k1 = 1 To M + 1 : Bm(k1) = 0
            For k2 = 1 To M + 1 : XM(k1, k2) = 0 : Next
        Next

        '   compute power sums XM[k1,k2]
        For k1 = 1 To M + 1
            For k2 = 1 To M + 1
                For i = 0 To N - 1
                    ' XM(k1,k2) sums X^(k1+k2-2). VB's ^ gives 0^0 = 1, so X = 0 still counts in
                    ' the constant column.
                    XM(k1, k2) = XM(k1, k2) + X(i) ^ (k1 - 1) * X(i) ^ (k2 - 1)
                Next
            Next
        Next
        '   compute power
        For k1 = 1 To M + 1
            For i = 0 To N - 1
                Bm(k1) = Bm(k1) + Y(i) * X(i) ^ (k1 - 1)
            Next
        Next

        '   I want to solve XM*K=Bm
        PolyLSF = MatrixInversion(XM, Bm, M + 1)

        ' Copied whether or not the solve succeeded; the returned flag says whether these
        ' coefficients are valid.
        For i = 0 To M : Coeff(i) = Bm(i + 1) : Next

    End Function

#End Region

#Region " Data Min Max "

    ''' <summary>
    ''' Scans Data(0..N-1, 0..N-1), starting from Data(0,0), so N = 0 returns Data(0,0) for both.
    ''' The surface routines use indices 0..N, so covering their whole grid needs N + 1 here. Unlike
    ''' ApertureMinMax, the scan includes corners outside the unit circle.
    ''' </summary>
    Public Shared Sub MinMax(ByVal Data(,) As Double, ByVal N As Integer, ByRef Min As Double, ByRef Max As Double)
        '------------------------------------------------------------------------------
        'Return min, max of data array surface
        '------------------------------------------------------------------------------
        Dim I As Integer, J As Integer
        Min = Data(0, 0)
        Max = Data(0, 0)
        For J = 0 To N - 1
            For I = 0 To N - 1
                Min = System.Math.Min(Min, Data(J, I))
                Max = System.Math.Max(Max, Data(J, I))
            Next I
        Next J

    End Sub

#End Region


End Class
