Imports ValleRa.ImageLib
Imports ValleRa.MathLib
Imports System.Drawing
Imports System.Windows
Imports System.Windows.Forms
Imports System.Math
Imports System.Runtime
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D


Public Class GraphicsLib
    ' NOTES: (A) The screen orientation has + X pointing to the right. + Y pointing up.

    ' The dimmensions of the windows picture box.
    Dim PB As PictureBox ' Window picture box.
    Dim DrawCounter As Integer

    Public ScreenMin, ScreenMax As Vect2 'min and max points for systematic screen.  Used to draw lines.
    Public picW As Integer ' width of screen
    Public picH As Integer ' height of screen
    ''' <summary>
    ''' This is the base layer. Base drawing methods write here, and nothing shows until
    ''' LoadBaseImage copies it into the bitmap. The fourth byte of each pixel is never written by
    ''' this class.
    ''' </summary>
    Public ByteArray() As Byte
    Public NumBytes As Integer ' Number of bytes in array.

    Dim videobuffer As Bitmap ' This is a bitmap that is used as an augmented video buffer.
    Dim SaveBMP As Bitmap ' we save the base graphics layer in this bitmap.
    Public grph As Graphics
    Private HaveBuffer As Boolean

    ' Variables to add support for color filling with a base layer.
    Public KeepOut(,) As Boolean ' Used to keep out specific regions.
    Public Region(,) As Integer  ' Used to represent the various regions that are being filled in by the flood fill.
    Public MaxLevel, Level As Integer ' Level of tracking for the flood fill procedure.
    Public FloodFillAlfa As Double            ' Blend multiplier for Flood fill procedure.
    Public Rff, Gff, Bff As Byte  ' Color to fill in for flood fill procedure.

    Public HaveSavedImage As Boolean

    Sub New(ByVal pic As PictureBox)
        PB = pic
        Init()
    End Sub

    Public Sub Init()
        picW = PB.Width
        picH = PB.Height
        ' On a second call the old bitmap is released before a new one of the current picture box
        ' size is made. The picture box and grph let go of it first, as before the first
        ' LoadBaseImage.
        If HaveBuffer Then
            PB.Image = Nothing
            If grph IsNot Nothing Then grph.Dispose() : grph = Nothing
            videobuffer.Dispose()
            ReDim ByteArray(0)
        End If

        'If we want byte array offsets more than 16 million, can switch to Format32BppArgB
        videobuffer = New Bitmap(picW, picH, System.Drawing.Imaging.PixelFormat.Format32bppRgb)
        ' Each pixel takes four bytes in B, G, R, unused order, and pixel (i,j) starts at
        ' 4*(j*picW+i). Example: 800 by 600 gives 1,920,000 bytes. At 32 bits per pixel each row
        ' is exactly 4*width bytes, so the array matches the bitmap with no padding.
        NumBytes = videobuffer.Width * videobuffer.Height * 4
        ReDim ByteArray(0 To NumBytes - 1)

        ' Region and KeepOut get 100 spare cells past the right and bottom edges, and AddKeepOut
        ' and IsKeepOut index up to picW and picH inclusive. Reallocating here also clears both
        ' grids.
        ReDim Region(0 To picW + 100, 0 To picH + 100)
        ReDim KeepOut(0 To picW + 100, 0 To picH + 100)

        HaveBuffer = True
        HaveSavedImage = False
        Rff = 150
        Gff = 150
        Bff = 150
        FloodFillAlfa = 0.5
        MaxLevel = 0
    End Sub

    Public Sub SetFloodFillColor(ByVal Alfa As Double, ByVal Color As Integer)
        FloodFillAlfa = Alfa
        GetColor(Color, Rff, Gff, Bff)
    End Sub


    ''' <summary>
    ''' Sets the box used by ClipLine, IsInside, FillOutsideCircle, DrawBaseLine and FloodFill.
    ''' </summary>
    Public Sub SetGraphRegion(ByVal Imin As Double, ByVal Jmin As Double, ByVal Imax As Double, ByVal Jmax As Double)
        ScreenMin.X = Imin
        ScreenMin.Y = Jmin
        ScreenMax.X = Imax
        ScreenMax.Y = Jmax
    End Sub

    Public Sub LoadBaseImage()
        'It looks like lockbits was designed to work with byte array of the form a(b,g,r,b,g,r...b,g,r)

        ' Now lock the bitmap so we can perform image manipulation on it.
        Dim CopyRect As New Rectangle(0, 0, videobuffer.Width, videobuffer.Height)
        ' Locking with the bitmap's own format keeps the locked bytes in the same layout as
        ' ByteArray, so a straight copy of NumBytes is enough.
        Dim CopyData = videobuffer.LockBits(CopyRect, System.Drawing.Imaging.ImageLockMode.ReadWrite, videobuffer.PixelFormat)

        ' Get the starting address for the output image data.
        Dim CopyStart = CopyData.Scan0 ' Starting location for output data.

        ' Now copy the image temp array.
        System.Runtime.InteropServices.Marshal.Copy(ByteArray, 0, CopyStart, NumBytes)

        ' Unlock the bitmap.
        videobuffer.UnlockBits(CopyData)

        ' Attach the video buffer to the picture box.
        PB.Image = videobuffer
        ' grph is first set here, so the Graphics drawing methods need LoadBaseImage to have run;
        ' DrawLine returns silently before then. Anything drawn through grph goes onto the bitmap,
        ' and the next LoadBaseImage overwrites it with the byte array.
        If IsNothing(grph) = False Then grph.Dispose()
        grph = Graphics.FromImage(PB.Image)
    End Sub

    Public Sub ForceRedraw()
        ' Attach the video buffer to the picture box.
        PB.Image = videobuffer
    End Sub

    Public Sub DrawBaseRect(ByVal I0 As Integer, ByVal J0 As Integer, I1 As Integer, J1 As Integer, ByVal R As Byte, ByVal G As Byte, ByVal B As Byte, Optional ByVal AddToRegion As Boolean = False)
        Dim Position As Integer
        Dim i, j As Integer

        For i = I0 To I1
            For j = J0 To J1
                ' Only the byte offset is checked, so an i outside 0..picW-1 lands in a
                ' neighbouring row instead of being skipped. Region is indexed with the same i and
                ' j.
                Position = 4 * (j * picW + i)
                If Position >= 0 And Position < NumBytes Then
                    If AddToRegion Then Region(i, j) = 1
                    ByteArray(Position + 0) = B
                    ByteArray(Position + 1) = G
                    ByteArray(Position + 2) = R
                End If
            Next
        Next
    End Sub

    'code to fill outside a circle
    Public Sub FillOutsideCircle(ByVal Icen As Double, ByVal Jcen As Double, ByVal Radius As Double, ByVal R As Byte, ByVal G As Byte, ByVal B As Byte, Optional ByVal AddToRegion As Boolean = False)
        Dim I, Position, J As Integer
        Dim X2, Y2, R2 As Double
        Dim Ymin, Ymax As Integer
        R2 = Math.Pow(Radius, 2)
        ' In each column of the region every row is filled except those strictly between Ymin and
        ' Ymax; columns the circle does not reach are filled top to bottom. Example: centre
        ' (100,100), radius 10, column 106 gives Ymin 92 and Ymax 108, so rows 93..107 are left.
        For I = ScreenMin.X To ScreenMax.X
            X2 = Math.Pow(I - Icen, 2)
            If X2 < R2 Then
                Y2 = Math.Sqrt(R2 - X2)
                Ymin = Math.Round(Jcen - Y2)
                Ymax = Math.Round(Jcen + Y2)
                For J = ScreenMin.Y To Ymin
                    Position = 4 * (J * picW + I)
                    If Position >= 0 And Position < NumBytes Then
                        If AddToRegion Then Region(I, J) = 1
                        ByteArray(Position + 0) = B
                        ByteArray(Position + 1) = G
                        ByteArray(Position + 2) = R
                    End If
                Next J
                For J = Ymax To ScreenMax.Y
                    Position = 4 * (J * picW + I)
                    If Position >= 0 And Position < NumBytes Then
                        If AddToRegion Then Region(I, J) = 1
                        ByteArray(Position + 0) = B
                        ByteArray(Position + 1) = G
                        ByteArray(Position + 2) = R
                    End If
                Next J
            Else
                For J = ScreenMin.Y To ScreenMax.Y
                    Position = 4 * (J * picW + I)
                    If Position >= 0 And Position < NumBytes Then
                        If AddToRegion Then Region(I, J) = 1
                        ByteArray(Position + 0) = B
                        ByteArray(Position + 1) = G
                        ByteArray(Position + 2) = R
                    End If
                Next J
            End If
        Next I
    End Sub

    Public Sub DrawBasePixel(ByVal I0 As Integer, ByVal J0 As Integer, ByVal R As Byte, ByVal G As Byte, ByVal B As Byte, Optional ByVal AddToRegion As Boolean = False)
        ' Draw a single pixel to a place in the base image.

        Dim Position As Integer

        ' Points off the picture are ignored, so callers need not clip.
        If I0 < 0 Or J0 < 0 Or I0 > picW - 1 Or J0 > picH - 1 Then Exit Sub

        Position = 4 * (J0 * picW + I0)

        If Position >= 0 And Position < NumBytes Then
            If AddToRegion Then Region(I0, J0) = 1
            ByteArray(Position + 0) = B
            ByteArray(Position + 1) = G
            ByteArray(Position + 2) = R
        End If
    End Sub

    Public Sub DrawBasePixel(ByVal I0 As Integer, ByVal J0 As Integer, ByVal C As RGBType, Optional ByVal AddToRegion As Boolean = False)
        ' Draw a single pixel to a place in the base image.

        Dim Position As Integer
        If I0 < 0 Or J0 < 0 Or I0 > picW - 1 Or J0 > picH - 1 Then Exit Sub

        Position = 4 * (J0 * picW + I0)

        If Position >= 0 And Position < NumBytes Then
            If AddToRegion Then Region(I0, J0) = 1
            ByteArray(Position + 0) = C.B
            ByteArray(Position + 1) = C.G
            ByteArray(Position + 2) = C.R
        End If
    End Sub

    Public Sub DrawBasePixelAlfa(ByVal I0 As Integer, ByVal J0 As Integer, ByVal Alfa As Double, ByVal R As Byte, ByVal G As Byte, ByVal B As Byte)
        ' Draw a single pixel to a place in the base image.
        Dim Alfa2, B0, G0, R0 As Double
        Dim Position As Integer
        Alfa2 = 1 - Alfa
        If I0 < 0 Or J0 < 0 Or I0 > picW - 1 Or J0 > picH - 1 Then Exit Sub

        Position = 4 * (J0 * picW + I0)

        If Position >= 0 And Position < NumBytes Then
            B0 = ByteArray(Position + 0)
            G0 = ByteArray(Position + 1)
            R0 = ByteArray(Position + 2)

            ' CByte rounds and throws OverflowException outside 0..255, so Alfa must lie in 0..1.
            ' At 1 the new colour is painted; at 0 the pixel is left unchanged. Example: Alfa
            ' 0.25, new 200 over old 40 gives 80.
            ByteArray(Position + 0) = CByte(B * Alfa + B0 * Alfa2)
            ByteArray(Position + 1) = CByte(G * Alfa + G0 * Alfa2)
            ByteArray(Position + 2) = CByte(R * Alfa + R0 * Alfa2)
        End If
    End Sub

    Public Sub GetBasePixel(ByVal I0 As Integer, ByVal J0 As Integer, ByRef R As Byte, ByRef G As Byte, ByRef B As Byte)
        ' Read a single pixel to a place in the base image.

        Dim Position As Integer

        ' Off-picture points leave R, G and B as the caller passed them.
        If I0 < 0 Or J0 < 0 Or I0 > picW - 1 Or J0 > picH - 1 Then Exit Sub

        Position = 4 * (J0 * picW + I0)

        If Position >= 0 And Position < NumBytes Then
            B = ByteArray(Position + 0)
            G = ByteArray(Position + 1)
            R = ByteArray(Position + 2)
        End If
    End Sub


    Public Sub DrawLine(ByVal I0 As Double, ByVal J0 As Double, ByVal I1 As Double, ByVal J1 As Double, ByVal color As System.Drawing.Color, Optional ByVal Clip As Boolean = False, Optional ByVal Width As Integer = 1)
        If IsNothing(grph) = True Then Exit Sub
        Dim myPen As Pen = New Pen(color, Width)

        If Clip Then
            Dim OK As Boolean
            Dim C0 As Double = I0
            Dim C1 As Double = I1
            Dim R0 As Double = J0
            Dim R1 As Double = J1
            OK = ClipLine(C0, R0, C1, R1)
            If OK Then
                grph.DrawLine(myPen, CInt(C0), CInt(R0), CInt(C1), CInt(R1))
            End If
        Else
            grph.DrawLine(myPen, CInt(I0), CInt(J0), CInt(I1), CInt(J1))
        End If
        myPen.Dispose()
    End Sub

    Public Sub DrawLine(ByVal S0 As Vect2, ByVal S1 As Vect2, ByVal color As System.Drawing.Color, Optional ByVal Clip As Boolean = False, Optional ByVal Width As Integer = 1)
        If IsNothing(grph) = True Then Exit Sub
        Dim myPen As Pen = New Pen(color, Width)

        If Clip Then
            Dim OK As Boolean
            Dim C0 As Double = S0.X
            Dim C1 As Double = S1.X
            Dim R0 As Double = S0.Y
            Dim R1 As Double = S1.Y
            OK = ClipLine(C0, R0, C1, R1)
            If OK Then
                grph.DrawLine(myPen, CInt(C0), CInt(R0), CInt(C1), CInt(R1))
            End If
        Else
            grph.DrawLine(myPen, CInt(S0.X), CInt(S0.Y), CInt(S1.X), CInt(S1.Y))
        End If
        myPen.Dispose()
    End Sub

    ''' <summary>
    ''' (X,Y) is the centre and R the radius; the ellipse gets the square bounding box of side 2R.
    ''' </summary>
    Public Sub DrawCircle(ByVal X As Double, ByVal Y As Double, ByVal R As Double, ByVal color As System.Drawing.Color, Optional ByVal Width As Integer = 1)
        Dim myPen As Pen = New Pen(color, Width)
        grph.DrawEllipse(myPen, CSng(X - R), CSng(Y - R), CSng(2 * R), CSng(2 * R))
        myPen.Dispose()
    End Sub

    Public Sub DrawCircle(ByVal Center As Vect2, ByVal R As Double, ByVal color As System.Drawing.Color, Optional ByVal Width As Integer = 1)
        Dim myPen As Pen = New Pen(color, Width)
        grph.DrawEllipse(myPen, CSng(Center.X - R), CSng(Center.Y - R), CSng(2 * R), CSng(2 * R))
        myPen.Dispose()
    End Sub

    ''' <summary>
    ''' Moves (X1,Y1) along the line from (X0,Y0) onto the region border. The X edges are tested
    ''' last, so they win when a point is past both.
    ''' </summary>
    Private Sub FindIntersection(ByVal X0 As Double, ByVal Y0 As Double, ByRef X1 As Double, ByRef Y1 As Double)
        ' If point 1 is outside the allowed area, find the intersection between
        ' the line and the allowed border.
        Dim Xnew, Ynew As Double
        Xnew = X1
        Ynew = Y1
        If Y1 > ScreenMax.Y Then
            Ynew = ScreenMax.Y
            If Y1 - Y0 <> 0 Then Xnew = X0 + (X1 - X0) * (Ynew - Y0) / (Y1 - Y0)
        End If
        If Y1 < ScreenMin.Y Then
            Ynew = ScreenMin.Y
            If Y1 - Y0 <> 0 Then Xnew = X0 + (X1 - X0) * (Ynew - Y0) / (Y1 - Y0)
        End If
        If X1 > ScreenMax.X Then
            Xnew = ScreenMax.X
            If X1 - X0 <> 0 Then Ynew = Y0 + (Y1 - Y0) * (Xnew - X0) / (X1 - X0)
        End If
        If X1 < ScreenMin.X Then
            Xnew = ScreenMin.X
            If X1 - X0 <> 0 Then Ynew = Y0 + (Y1 - Y0) * (Xnew - X0) / (X1 - X0)
        End If
        X1 = Xnew
        Y1 = Ynew
    End Sub

    ''' <summary>
    ''' This overload allows half a pixel outside the region; the Vect2 overload does not.
    ''' </summary>
    Public Function IsInside(ByVal X As Double, ByVal Y As Double) As Boolean
        IsInside = True
        If X < ScreenMin.X - 0.5 Or X > ScreenMax.X + 0.5 Or Y < ScreenMin.Y - 0.5 Or Y > ScreenMax.Y + 0.5 Then IsInside = False
    End Function
    Public Function IsInside(ByVal ScreenPos As Vect2) As Boolean
        Dim X, Y As Double
        X = ScreenPos.X
        Y = ScreenPos.Y
        IsInside = True
        If X < ScreenMin.X Or X > ScreenMax.X Or Y < ScreenMin.Y Or Y > ScreenMax.Y Then IsInside = False
    End Function
    ''' <summary>
    ''' Clips the segment in place against the ScreenMin..ScreenMax box, one edge at a time (left,
    ''' right, bottom, top), and returns False as soon as both ends lie beyond the same edge. DX and
    ''' DY are taken once from the unclipped ends; this stays valid because every moved end stays on
    ''' the same line. Example: box 0..100, segment (-50,0)-(50,100) becomes (0,50)-(50,100).
    ''' </summary>
    Public Function ClipLine(ByRef X0 As Double, ByRef Y0 As Double, ByRef X1 As Double, ByRef Y1 As Double) As Boolean
        Dim DX, DY As Double
        Dim X1S, X2S, Y1S, Y2S As Double
        DX = X1 - X0
        DY = Y1 - Y0
        X1S = ScreenMin.X
        X2S = ScreenMax.X
        Y1S = ScreenMin.Y
        Y2S = ScreenMax.Y
        ' A zero-length segment has no slope, so it is kept only if the point lies in the box.
        If DX = 0 And DY = 0 Then
            If X0 >= X1S And X0 <= X2S And Y0 >= Y1S And Y0 <= Y2S Then Return True
            Return False
        End If

        Dim PL_First, PL_Last As Boolean
        PL_First = (X0 >= X1S)
        PL_Last = (X1 >= X1S)
        If Not PL_First And Not PL_Last Then Return False
        If (PL_First And Not PL_Last) Then
            X1 = X1S
            ' A divide by DX only happens when the ends straddle this vertical edge, so DX cannot
            ' be zero here; the same holds for DY at the horizontal edges.
            Y1 = Y0 + DY / DX * (X1 - X0)
        End If
        If (PL_Last And Not PL_First) Then
            X0 = X1S
            Y0 = Y1 + DY / DX * (X0 - X1)
        End If
        PL_First = (X0 <= X2S)
        PL_Last = (X1 <= X2S)
        If Not PL_First And Not PL_Last Then Return False
        If (PL_First And Not PL_Last) Then
            X1 = X2S
            Y1 = Y0 + DY / DX * (X1 - X0)
        End If
        If (PL_Last And Not PL_First) Then
            X0 = X2S
            Y0 = Y1 + DY / DX * (X0 - X1)
        End If

        PL_First = (Y0 >= Y1S)
        PL_Last = (Y1 >= Y1S)
        If Not PL_First And Not PL_Last Then Return False
        If (PL_First And Not PL_Last) Then
            Y1 = Y1S
            X1 = X0 + DX / DY * (Y1 - Y0)
        End If
        If (PL_Last And Not PL_First) Then
            Y0 = Y1S
            X0 = X1 + DX / DY * (Y0 - Y1)
        End If
        PL_First = (Y0 <= Y2S)
        PL_Last = (Y1 <= Y2S)
        If Not PL_First And Not PL_Last Then Return False
        If (PL_First And Not PL_Last) Then
            Y1 = Y2S
            X1 = X0 + DX / DY * (Y1 - Y0)
        End If
        If (PL_Last And Not PL_First) Then
            Y0 = Y2S
            X0 = X1 + DX / DY * (Y0 - Y1)
        End If
        Return True
    End Function

    Public Function ClipLine(ByRef Screen0 As Vect2, ByRef Screen1 As Vect2) As Boolean
        Return ClipLine(Screen0.X, Screen0.Y, Screen1.X, Screen1.Y)
    End Function

    ''' <summary>
    ''' Draws S at (X,Y), rotated by Angle degrees about that point, and returns X plus the measured
    ''' text width. With Clip set, the text is skipped if any pixel in its box already has exactly
    ''' the colour Col, or if the box reaches past the picture.
    ''' </summary>
    Public Function DrawText(ByVal S As String, ByVal X As Double, ByVal Y As Double, ByVal Col As Color, Optional ByVal Hjustify As Integer = -1, Optional ByVal Vjustify As Integer = -1, Optional ByVal Angle As Double = 0, Optional ByVal Size As Single = 8, Optional ByVal Clip As Boolean = False, Optional ByVal Italic As Boolean = False)
        ' Notes:
        '       Hjustify and Vjustify: -1 keeps the given point as the upper left corner,
        '       0 centers the text on it and 1 puts the text before or above it.
        '
        ' Since the legacy control could be rotated, we need to use some code to see
        ' if the pixels near the point of interest is already used.
        ' We are no longer interested in saving this information.

        Dim Fnt As Font ' Font to use fordisplaying text using .NET framework.
        Dim iTa, jTa As Integer
        Dim ColorTest As Color
        Dim Oc, Or_ As Integer ' Original text justification point.
        Dim MyBrush As SolidBrush
        Dim Width As Integer
        Dim ta, t1, t2, t3, t4 As Integer
        Dim Fsize As SizeF
        Dim myRotation As New Drawing2D.Matrix
        Dim LeftImage As Boolean ' can keep track if something is going to ruin the display.

        ' Set up the transform spot in rotation.
        grph.ResetTransform()

        ' Now add a rotation.
        myRotation.RotateAt(Angle, New PointF(CSng(X), CSng(Y)))

        ' Tell the display bitmap to use the transform.
        grph.Transform = myRotation

        ' Need a new brush for each color.
        MyBrush = New SolidBrush(Col)

        Oc = CInt(X)
        Or_ = CInt(Y)
        Fnt = New Font("Arial", Size, FontStyle.Regular, GraphicsUnit.Point, 0)
        If Italic = True Then
            Fnt.Dispose()
            Fnt = New Font("Arial", Size, FontStyle.Italic, GraphicsUnit.Point, 0)
        End If

        Fsize = grph.MeasureString(S, Fnt)
        Width = Fsize.Width

        ta = Fsize.Height

        ' Change justification to upper left dot.
        If Hjustify = 0 Then
            ' Example: text 60 wide drawn at X=100 with Hjustify 0 starts at 70.
            Oc = CInt(Oc - Width / 2)
        End If
        If Hjustify = 1 Then
            Oc = Oc - Width
        End If

        If Vjustify = 0 Then
            Or_ = CInt(Or_ - ta / 2)
        End If
        If Vjustify = 1 Then
            Or_ = Or_ - ta
        End If

        t1 = Oc
        t2 = Oc + Width
        t3 = Or_
        t4 = Or_ + ta

        ' Use the screen size to see if the text is within the view screen and let it be written.
        If Angle = -90 Then
            t1 = 1
            t2 = 16
            t3 = CInt(Or_ - Width / 2)
            t4 = CInt(Or_ + Width / 2)
        End If
        If Angle = 90 Then
            t1 = picW - 16
            t2 = picW - 2
            t3 = CInt(Or_ - Width / 2)
            t4 = CInt(Or_ + Width / 2)
        End If

        ' If you don't want regions to overlay text on each other, use the clip command.
        ' Otherwise the program has a tendency to write over itself and text.
        If Clip Then
            For iTa = t1 To t2
                For jTa = t3 To t4
                    If iTa < 0 Or iTa > picW - 1 Or jTa < 0 Or jTa > picH - 1 Then
                        GoTo Skipper
                    End If
                    ColorTest = videobuffer.GetPixel(iTa, jTa)
                    If ColorTest = Col Then LeftImage = True
                Next jTa
            Next iTa
        End If

        If LeftImage = False Then
            grph.DrawString(S, Fnt, MyBrush, Oc, Or_)
        End If
Skipper:
        ' Reset the transform so the object does not get rotated again.
        grph.ResetTransform()

        ' Need a new brush for each color.
        MyBrush.Dispose()
        Fnt.Dispose()
        myRotation.Dispose()

        Return X + Width

    End Function

    Public Function GetPix(ByVal i As Double, ByVal j As Double) As Drawing.Color
        Return videobuffer.GetPixel(i, j)
    End Function

    ''' <summary>
    ''' Gives the size of the primary screen only, not of the picture box.
    ''' </summary>
    Public Shared Function ScreenResolution() As Vect2
        Dim Res As Vect2
        Res.X = Windows.Forms.Screen.PrimaryScreen.Bounds.Width
        Res.Y = Windows.Forms.Screen.PrimaryScreen.Bounds.Height
        Return Res
    End Function


    ''' <summary>
    ''' Draws a Bresenham line on the base layer. The segment is clipped first, rounded to whole
    ''' pixels, then stepped one pixel at a time until the end pixel is reached.
    ''' </summary>
    Public Sub DrawBaseLine(ByVal S0 As Vect2, ByVal S1 As Vect2, ByVal Color As Integer, Optional ByVal AddToRegion As Boolean = False)
        Dim X0, X1, Y0, Y1 As Double
        Dim Dx, Dy As Double
        Dim [error], error2 As Double
        Dim Xinc, Yinc As Integer
        Dim I, J, I1, J1 As Integer
        Dim R, G, B As Byte

        X0 = S0.X
        Y0 = S0.Y
        X1 = S1.X
        Y1 = S1.Y
        GetColor(Color, R, G, B)

        If ClipLine(X0, Y0, X1, Y1) = False Then Exit Sub

        I = CInt(X0)
        J = CInt(Y0)
        I1 = CInt(X1)
        J1 = CInt(Y1)

        Dx = Abs(I1 - I)
        Dy = Abs(J1 - J)

        ' Decide which way the Incrementing is to be done.
        If I < I1 Then
            Xinc = 1
        Else
            Xinc = -1
        End If

        If J < J1 Then
            Yinc = 1
        Else
            Yinc = -1
        End If

        ' Example: from (0,0) to (4,2), Dx 4 and Dy 2 start error at 2, and the pixels drawn are
        ' (0,0), (1,0), (2,1), (3,1), (4,2).
        [error] = Dx - Dy

        While True

            ' Each pixel is tested against the region again, since rounding the clipped ends can
            ' put one just outside it.
            If I >= ScreenMin.X And J >= ScreenMin.Y And I <= ScreenMax.X And J <= ScreenMax.Y Then
                Call DrawBasePixel(I, J, R, G, B)
                If AddToRegion Then Region(I, J) = 1
            End If

            If I = I1 And J = J1 Then Exit While

            error2 = 2.0# * [error]

            If error2 > -Dy Then
                [error] = [error] - Dy
                I = I + Xinc
            End If

            If error2 < Dx Then
                [error] = [error] + Dx
                J = J + Yinc
            End If
        End While
    End Sub
    Public Sub DrawBaseLine(ByVal X0 As Double, ByVal Y0 As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal Color As Integer, Optional ByVal AddToRegion As Boolean = False)
        Dim S0, S1 As Vect2
        S0.X = X0
        S0.Y = Y0
        S1.X = X1
        S1.Y = Y1
        DrawBaseLine(S0, S1, Color, AddToRegion)
    End Sub
    ''' <summary>
    ''' Fills the vertical run through (i,j) up to the nearest nonzero Region cell or the region
    ''' edge, then recurses into the columns to the left and right. Nonzero Region cells act as
    ''' walls, so borders must be drawn with AddToRegion before calling. Every filled cell is set to
    ''' 1, so it is never blended twice. Level must be zero on entry from outside, and it is
    ''' restored on every exit through Finish.
    ''' </summary>
    Public Sub FloodFill(ByVal i As Integer, ByVal j As Integer) ' This function is recursive
        ' It keeps track of how many recursions were used to prevent a stack overflow
        ' This is another way I have used to fill in regions with color.
        Dim Position As Integer
        Dim SearchDone As Boolean
        Dim JU, JL, IR, IL As Integer
        JL = CInt(ScreenMin.Y)
        JU = CInt(ScreenMax.Y)
        IL = CInt(ScreenMin.X)
        IR = CInt(ScreenMax.X)
        Level += 1
        If Level > MaxLevel Then MaxLevel = Level
        If i < IL Or i > IR Or j < JL Or j > JU Then GoTo Finish
        ' Past 10000 nested calls the branch just stops, so a large or winding area can be left
        ' partly unfilled instead of overflowing the stack.
        If Level > 10000 Then
            GoTo Finish
        End If
        If Region(i, j) <> 0 Then GoTo Finish

        Dim My, Mmin, Mmax As Long

        ' Change in the y direction first.
        SearchDone = False
        My = j
        While SearchDone = False And My >= JL
            If Region(i, My) <> 0 Then SearchDone = True
            If SearchDone = False Then
                Region(i, My) = 1
                Position = 4 * (My * picW + i)
                If Position >= 0 And Position < NumBytes Then
                    ' The implicit conversion to Byte rounds and throws OverflowException when the
                    ' result leaves 0..255, so FloodFillAlfa must stay between 0 and 1. Example:
                    ' alfa 0.5, fill 150 over 50 gives 100.
                    ByteArray(Position + 0) = FloodFillAlfa * Bff + (1 - FloodFillAlfa) * ByteArray(Position + 0)
                    ByteArray(Position + 1) = FloodFillAlfa * Gff + (1 - FloodFillAlfa) * ByteArray(Position + 1)
                    ByteArray(Position + 2) = FloodFillAlfa * Rff + (1 - FloodFillAlfa) * ByteArray(Position + 2)
                End If
            End If
            My -= 1
        End While
        Mmin = My + 1
        If Not SearchDone Then Mmin -= 1
        SearchDone = False
        My = j + 1
        While SearchDone = False And My <= JU
            If Region(i, My) <> 0 Then SearchDone = True
            If SearchDone = False Then
                Region(i, My) = 1
                Position = 4 * (My * picW + i)
                If Position >= 0 And Position < NumBytes Then
                    ByteArray(Position + 0) = FloodFillAlfa * Bff + (1 - FloodFillAlfa) * ByteArray(Position + 0)
                    ByteArray(Position + 1) = FloodFillAlfa * Gff + (1 - FloodFillAlfa) * ByteArray(Position + 1)
                    ByteArray(Position + 2) = FloodFillAlfa * Rff + (1 - FloodFillAlfa) * ByteArray(Position + 2)
                End If
            End If
            My += 1
        End While
        Mmax = My - 1
        If Not SearchDone Then Mmax += 1

        ' Mmin and Mmax are the rows just outside the run, so rows Mmin+1 to Mmax-1 in the
        ' neighbour column cover the whole run.
        If i > IL Then
            For my = Mmin + 1 To Mmax - 1
                If Region(i - 1, My) <> 0 Then GoTo Cont1
                If Region(i - 1, My) = 0 Then
                    FloodFill(i - 1, my)
                End If
Cont1:
            Next my
        End If


        If i < IR Then
            For my = Mmin + 1 To Mmax - 1
                If Region(i + 1, My) <> 0 Then GoTo Cont2
                If Region(i + 1, My) = 0 Then
                    FloodFill(i + 1, my)
                End If
Cont2:
            Next my
        End If
Finish:
        Level -= 1
    End Sub
    Public Sub GetTextSize(ByVal S As String, ByVal F As Font, ByRef Width As Double, ByRef Height As Double)
        Dim Q As SizeF
        Q = grph.MeasureString(S, F)
        Width = Round(Q.Width)
        Height = Round(Q.Height)
    End Sub

    ''' <summary>
    ''' Marks the inclusive box, clamped to 0..picW and 0..picH. When X1 &lt; X0 or Y1 &lt; Y0
    ''' nothing is marked. Round uses banker's rounding, so 2.5 becomes 2.
    ''' </summary>
    Public Sub AddKeepOut(ByVal X0 As Double, ByVal Y0 As Double, ByVal X1 As Double, ByVal Y1 As Double)
        Dim I, J As Integer

        X0 = Round(X0)
        Y0 = Round(Y0)
        X1 = Round(X1)
        Y1 = Round(Y1)

        For I = CInt(Math.Max(0, X0)) To CInt(Min(X1, picW))
            For J = CInt(Math.Max(0, Y0)) To CInt(Min(Y1, picH))
                KeepOut(I, J) = True
            Next J
        Next I
    End Sub

    ''' <summary>
    ''' Returns True if any cell of the same clamped inclusive box was marked by AddKeepOut.
    ''' </summary>
    Public Function IsKeepOut(ByVal X0 As Double, ByVal Y0 As Double, ByVal X1 As Double, ByVal Y1 As Double) As Boolean
        Dim I, J As Integer

        X0 = Round(X0)
        Y0 = Round(Y0)
        X1 = Round(X1)
        Y1 = Round(Y1)

        IsKeepOut = False
        For I = CInt(Math.Max(0, X0)) To CInt(Min(X1, picW))
            For J = CInt(Math.Max(0, Y0)) To CInt(Min(Y1, picH))
                If KeepOut(I, J) Then Return True
            Next J
        Next I
    End Function


End Class
