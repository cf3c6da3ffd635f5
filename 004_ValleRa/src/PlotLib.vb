Option Explicit On

Imports System.Math
Imports System.Drawing.Drawing2D
Public Class PlotLib

    Private videobuffer As Bitmap 'buffer PictureBox and graph to avoid flicker
    Private HaveBuffer As Boolean
    Private grph As Graphics 'VB Graphics object
    Private PB As PictureBox 'PictureBox to draw on
    Private xtext As String
    Private ytext As String
    Private xPoint(,) As Double 'x-data for all graphs
    Private yPoint(,) As Double 'y-data for all graphs
    Private graphColor() As Color 'color for each dataset
    Private numGraph As Integer 'Number of datasets
    Private numPoints() As Integer 'Number of points per dataset
    Private numSymbol As Integer 'total number of Symbols
    Private xSym() As Double
    Private ySym() As Double
    Private symColor() As Color
    Private symType() As Integer
    Private numLeg As Integer
    Private legString() As String
    Private legSymbol() As Integer
    Private legColor() As Color
    Private legLine() As Boolean
    Private Const LegendFontSize As Single = 9.0!
    Public Const LOG As Boolean = True
    Public Const LINEAR As Boolean = False
    ''' <summary>
    ''' These double as vertical justification codes in DrawText: -1 is top and 1 is bottom.
    ''' </summary>
    Private Const LEFT As Integer = -1
    Private Const CENTER As Integer = 0
    Private Const RIGHT As Integer = 1
    ''' <summary>
    ''' NONE matches no DrawSymbol branch, so it draws nothing. DrawLegend tests Symbol &gt;= 0 to
    ''' leave it out.
    ''' </summary>
    Public Const NONE = -1
    Public Const POINT = 0
    Public Const CIRCLE = 1
    Public Const CROSS = 2
    Public Const PLUS = 3
    Public Const DIAMOND = 4
    Public Const SQUARE = 5

    Public picW As Integer
    Public picH As Integer

    'these variables can be set by the user:
    Public MinorColor As Color 'color for minor gridlines
    Public MajorColor As Color 'color for major gridlines
    Public DecadeColor As Color 'color for decade gridlines (log x and y-axis only)
    Public BorderColor As Color 'color for border
    Public TextColor As Color 'color for text
    Public XAxisType As Boolean 'set true for logarithmic x-axis
    Public YAxisType As Boolean 'set true for logarithmic y-axis
    Public RightMargin As Integer
    Public LeftMargin As Integer
    Public TopMargin As Integer
    Public BottomMargin As Integer
    Public XGridDensity As Integer
    Public YGridDensity As Integer 'approximate number of major gridlines per screen
    Public XAxisLabel As String
    Public YAxisLabel As String
    Public GraphTitle As String
    Public Xmin As Double 'variables defining plot limits
    Public Ymin As Double
    Public Xmax As Double
    Public Ymax As Double

    ''' <summary>
    ''' Creates PlotLib object and sets output to PictureBox
    ''' </summary>
    ''' <param name="pic">PictureBox to draw on</param>
    Public Sub New(ByVal pic As PictureBox)
        Init()
        InitGraphics(pic)
    End Sub

    ''' <summary>
    ''' Sets graphics area
    ''' </summary>
    ''' <param name="pic">PictureBox to draw on</param>
    Public Sub InitGraphics(ByVal pic As PictureBox)
        PB = pic
        ' The size is cached here. All scaling and clipping uses these cached values until
        ' InitGraphics runs again, for example after the PictureBox is resized.
        picW = pic.Width
        picH = pic.Height
        If HaveBuffer Then grph.Dispose() : videobuffer.Dispose()
        ' Each call starts a fresh bitmap, so anything drawn earlier is gone. A zero width or
        ' height makes the Bitmap constructor throw.
        videobuffer = New Bitmap(picW, picH, Imaging.PixelFormat.Format32bppRgb)
        grph = Graphics.FromImage(videobuffer)
        pic.Image = videobuffer
        HaveBuffer = True
    End Sub

    ''' <summary>
    ''' Loads current graph buffer into PictureBox
    ''' </summary>
    Public Sub LoadImage()
        PB.Image = videobuffer
    End Sub

    ''' <summary>
    ''' Sets up plot
    ''' </summary>
    Public Sub Init()
        MinorColor = Color.FromArgb(20, 40, 20)
        MajorColor = Color.FromArgb(40, 70, 40)
        DecadeColor = Color.FromArgb(50, 100, 50)
        BorderColor = Color.FromArgb(150, 170, 200)
        TextColor = Color.FromArgb(220, 210, 200)

        XAxisType = LINEAR
        YAxisType = LINEAR
        RightMargin = 25
        TopMargin = 25
        LeftMargin = 55
        BottomMargin = 40
        XGridDensity = 15
        YGridDensity = 15

        'set default plot limits
        Xmin = 0
        Xmax = 1
        Ymin = 0
        Ymax = 1

        XAxisLabel = ""
        YAxisLabel = ""
        GraphTitle = ""

        ' Capacity is fixed at 11 datasets of 100001 points each, 100001 symbols and 21 legend
        ' entries. Going past these throws IndexOutOfRangeException. Each point array takes about
        ' 8.8 MB (100001 × 11 × 8 bytes).
        ReDim xPoint(100000, 10)
        ReDim yPoint(100000, 10)
        ReDim graphColor(10)
        ReDim numPoints(10)
        numGraph = 0
        numSymbol = 0

        ReDim xSym(100000)
        ReDim ySym(100000)
        ReDim symType(100000)
        ReDim symColor(100000)

        numLeg = 0
        ReDim legLine(20)
        ReDim legSymbol(20)
        ReDim legString(20)
        ReDim legColor(20)

    End Sub

    ''' <summary>
    ''' Sets plot area, which defines transformation from math to screen coordinates
    ''' </summary>
    ''' <param name="Xmin">Bottom left X coordinate</param>
    ''' <param name="Ymin">Bottom left Y coordinate</param>
    ''' <param name="Xmax">Top right X coordinate</param>
    ''' <param name="Ymax">Top right Y coordinate</param>
    Public Sub SetPlotArea(ByVal Xmin As Double, ByVal Ymin As Double, ByVal Xmax As Double, ByVal Ymax As Double)
        Me.Xmin = Xmin
        Me.Ymin = Ymin
        Me.Xmax = Xmax
        Me.Ymax = Ymax
    End Sub

    ''' <summary>
    ''' Sets area between edge of plot area and data area defining axes
    ''' </summary>
    ''' <param name="Top">top of graphics region</param>
    ''' <param name="Right">right edge of graphics region</param>
    ''' <param name="Bottom">bottom of graphics region</param>
    ''' <param name="Left">left edge of graphics region</param>
    Public Sub SetMargins(ByVal Top As Integer, ByVal Right As Integer, ByVal Bottom As Integer, ByVal Left As Integer)
        RightMargin = Right
        LeftMargin = Left
        BottomMargin = Bottom
        TopMargin = Top
    End Sub

    ''' <summary>
    ''' Sets plot labels
    ''' </summary>
    ''' <param name="XAxisLabel">Label to center under X axis</param>
    ''' <param name="YAxisLabel">Label to center next to Y axis</param>
    ''' <param name="GraphTitle">Centered above plot</param>
    Public Sub SetLabels(ByVal XAxisLabel As String, ByVal YAxisLabel As String, ByVal GraphTitle As String)
        Me.XAxisLabel = XAxisLabel
        Me.YAxisLabel = YAxisLabel
        Me.GraphTitle = GraphTitle
    End Sub

    ''' <summary>
    ''' Maps from math coordinates to screen pixel index
    ''' </summary>
    ''' <param name="x">x coordinate to be scaled</param>
    ''' <returns>pixel coordinate</returns>
    Public Function ScaleXtoPixels(ByVal x As Double) As Double
        Dim W As Double = picW - (RightMargin + LeftMargin)
        ' The sentinel 1E+30 is returned for an empty plot area, reversed limits or a non-positive
        ' log input. IsInside rejects it, so such points are not drawn.
        If W <= 0 Then Return 1.0E+30
        If Xmax <= Xmin Then Return 1.0E+30
        If XAxisType Then
            If Xmax <= 0 Or Xmin <= 0 Or x <= 0 Then Return 1.0E+30
            Return LeftMargin + W * (Log10(x) - Log10(Xmin)) / (Log10(Xmax) - Log10(Xmin))
        Else
            ' Example: picW 600 with margins 55 and 25 gives W 520, so x = 0.5 on 0..1 maps to
            ' pixel 315.
            Return LeftMargin + W * (x - Xmin) / (Xmax - Xmin)
        End If
    End Function

    ''' <summary>
    ''' Maps from math coordinates to screen pixel index
    ''' </summary>
    ''' <param name="y">y coordinate to be scaled</param>
    ''' <returns>pixel coordinate</returns>
    Public Function ScaleYtoPixels(ByVal y As Double) As Double
        Dim H As Double = picH - (TopMargin + BottomMargin)
        If H <= 0 Then Return 1.0E+30
        If Ymax <= Ymin Then Return 1.0E+30
        If YAxisType Then
            If Ymax <= 0 Or Ymin <= 0 Or y <= 0 Then Return 1.0E+30
            Return picH - BottomMargin - H * (Log10(y) - Log10(Ymin)) / (Log10(Ymax) - Log10(Ymin))
        Else
            ' Pixel rows grow downward, so the value is subtracted from the bottom edge. Example:
            ' picH 400 with margins 25 and 40 gives H 335, so y = 0.5 on 0..1 maps to 192.5.
            Return picH - BottomMargin - H * (y - Ymin) / (Ymax - Ymin)
        End If
    End Function

    ''' <summary>
    ''' Maps from screen pixel index to math coordinates
    ''' </summary>
    ''' <param name="i">x pixel coordinate</param>
    ''' <returns>math coordinate</returns>
    Public Function ScalePixelsToX(ByVal i As Double) As Double
        Dim W As Double = picW - (RightMargin + LeftMargin)
        If W <= 0 Then Return 1.0E+30
        If Xmax <= Xmin Then Return 1.0E+30
        If XAxisType Then
            If Xmax <= 0 Or Xmin <= 0 Then Return 1.0E+30
            ' This is the inverse of ScaleXtoPixels. Pixels outside the plot area are
            ' extrapolated, not clamped.
            Return 10 ^ ((i - LeftMargin) * (Log10(Xmax) - Log10(Xmin)) / W + Log10(Xmin))
        Else
            Return Xmin + (i - LeftMargin) * (Xmax - Xmin) / W
        End If
    End Function

    ''' <summary>
    ''' Maps from screen pixel index to math coordinates
    ''' </summary>
    ''' <param name="j">y coordinate in pixels</param>
    ''' <returns>y coordinate in math units</returns>
    Public Function ScalePixelsToY(ByVal j As Double) As Double
        Dim H As Double = picH - (TopMargin + BottomMargin)
        If H <= 0 Then Return 1.0E+30
        If Ymax <= Ymin Then Return 1.0E+30
        If YAxisType Then
            If Ymax <= 0 Or Ymin <= 0 Then Return 1.0E+30
            Return 10 ^ ((picH - BottomMargin - j) * (Log10(Ymax) - Log10(Ymin)) / H + Log10(Ymin))
        Else
            Return Ymin + (picH - BottomMargin - j) * (Ymax - Ymin) / H
        End If
    End Function

    ''' <summary>
    ''' Draws gridlines on plot assumes linear x-axis and sets text colors
    ''' major gridlines get labels and are brighter than minor gridlines
    ''' </summary>
    Public Sub DrawLinearXGrid()
        Dim extent As Double
        Dim maxextent As Double
        Dim exponent As Double
        Dim gx As Double
        Dim tx As Double
        Dim [step] As Double
        Dim LogScale As Double
        Dim Shift As Double
        Dim minorStep As Integer
        Dim xy As Integer
        Dim gridColor As Color
        Dim xpix As Double
        Dim Xstring As String
        Dim pscale As Double

        'determine scaling for graph labels by comparing with x=0
        maxextent = Max(Abs(Xmin), Abs(Xmax))
        LogScale = Log10(maxextent)
        Shift = Floor(LogScale)
        ' Labels are rescaled only when the larger absolute limit is 1E5 or more, or below 1E-3.
        ' Example: Xmax 250000 gives Shift 5, so labels read 2.5 and "x 1E5" is shown in the
        ' corner.
        If Shift > 4 Or Shift < -3 Then
            pscale = 10 ^ -Shift
        Else
            pscale = 1
        End If
        If pscale <> 1 Then
            xtext = "x 1E" + Convert.ToString(Shift)
        Else
            xtext = ""
        End If
        extent = picW - (RightMargin + LeftMargin)
        ' This is the data span covered by XGridDensity pixels. The step is rounded up from it, so
        ' minor gridlines are at least XGridDensity pixels apart. Example: range 0..1 over 500 px
        ' with density 15 gives 0.03, exponent -2 and mantissa 3.
        maxextent = XGridDensity * (Xmax - Xmin) * pscale / extent
        exponent = Floor(Log10(maxextent))
        LogScale = maxextent / 10 ^ exponent
        gx = 10.0
        minorStep = 5
        ' The mantissa is rounded up to 2, 2.5, 4, 5 or 10. Continuing the example, mantissa 3
        ' gives a step of 0.04 with every 5th line major, so major lines fall every 0.2 and minor
        ' lines every 20 px.
        If LogScale < 5 Then
            gx = 5
            minorStep = 5
        End If
        If LogScale < 4 Then
            gx = 4
            minorStep = 5
        End If
        If LogScale < 2.5 Then
            gx = 2.5
            minorStep = 4
        End If
        If LogScale < 2 Then
            gx = 2
            minorStep = 5
        End If
        gx = gx * 10 ^ exponent
        ' The start is rounded down to a multiple of the major spacing, so the counter xy (0 at
        ' start, as VB initialises locals) is 0 exactly on major lines. Lines below Xmin are
        ' skipped by the pixel test. Example: Xmin -0.13 with major 0.2 starts at -0.2.
        tx = gx * minorStep * Floor(Xmin * pscale / (minorStep * gx))
        [step] = gx * extent * minorStep / (pscale * (Xmax - Xmin))
        Do While tx <= Xmax * pscale
            If xy = 0 Then
                gridColor = MajorColor
            Else
                gridColor = MinorColor
            End If
            xpix = ScaleXtoPixels(tx / pscale)
            If xpix >= LeftMargin And xpix <= picW - RightMargin Then '*** prevents vertical gridlines from being drawn outside the plot
                Drawline(xpix, TopMargin, xpix, picH - BottomMargin, gridColor) 'gridlines are drawn between margins
                If xy = 0 Then
                    Xstring = Convert.ToString(Round(tx, 7)) 'and major gridlines have numbers beneath them
                    ' The 4 px tick below the axis is drawn only when the label was drawn, so a
                    ' skipped label leaves no tick.
                    If DrawText(Xstring, xpix, picH - BottomMargin + 5, TextColor, CENTER, LEFT, 0, 8, True, False) Then Drawline(xpix, TopMargin, xpix, picH - BottomMargin + 4, gridColor)
                End If
            End If
            ' Repeated addition builds up rounding error. The Round applied to the label text
            ' keeps it from showing.
            tx += gx
            xy += 1
            xy = xy Mod minorStep
        Loop
    End Sub

    ''' <summary>
    ''' Draws gridlines on plot assumes linear y-axis and sets text colors
    ''' major gridlines get labels and are brighter than minor gridlines
    ''' </summary>
    Public Sub DrawLinearYGrid()
        Dim extent As Double
        Dim maxextent As Double
        Dim exponent As Double
        Dim gx As Double
        Dim ty As Double
        Dim [step] As Double
        Dim LogScale As Double
        Dim Shift As Double
        Dim minorstep As Integer
        Dim xy As Integer
        Dim gridColor As Color
        Dim ypix As Double
        Dim Ystring As String
        Dim pscale As Double
        maxextent = Max(Abs(Ymin), Abs(Ymax))
        LogScale = Log10(maxextent)
        Shift = Floor(LogScale)
        If Shift > 4 Or Shift < -3 Then
            pscale = 10 ^ -Shift
        Else
            pscale = 1
        End If
        If pscale <> 1 Then
            ytext = "x 1E" + Convert.ToString(Shift)
        Else
            ytext = ""
        End If
        extent = picH - (TopMargin + BottomMargin)
        maxextent = YGridDensity * (Ymax - Ymin) * pscale / extent
        exponent = Floor(Log10(maxextent))
        LogScale = maxextent / 10 ^ exponent
        gx = 10.0
        minorstep = 5
        If LogScale < 5 Then
            gx = 5
            minorstep = 5
        End If
        If LogScale < 4 Then
            gx = 4
            minorstep = 5
        End If
        If LogScale < 2.5 Then
            gx = 2.5
            minorstep = 4
        End If
        If LogScale < 2 Then
            gx = 2
            minorstep = 5
        End If
        gx = gx * 10 ^ exponent
        ' This is the same rounding down to a major multiple as for x, so the first line with xy =
        ' 0 is a major line.
        ty = gx * minorstep * Floor(Ymin * pscale / (minorstep * gx))
        [step] = gx * extent * minorstep / (pscale * (Ymax - Ymin))
        Do While ty <= Ymax * pscale
            If xy = 0 Then
                gridColor = MajorColor
            Else
                gridColor = MinorColor
            End If
            ypix = ScaleYtoPixels(ty / pscale)
            ' Lines outside the band between the margins, including those below Ymin from the
            ' rounded-down start, are not drawn.
            If ypix >= TopMargin And ypix <= picH - BottomMargin Then
                Drawline(LeftMargin, ypix, picW - RightMargin, ypix, gridColor) 'gridlines are drawn between margins
                If xy = 0 Then
                    Ystring = Convert.ToString(Round(ty, 6)) 'and major gridlines have numbers beside them
                    ' The label is right-justified 5 px left of the axis. The tick is added only
                    ' when the label was drawn.
                    If DrawText(Ystring, LeftMargin - 5, ypix, TextColor, RIGHT, CENTER, 0, 8, True, False) Then Drawline(LeftMargin - 4, ypix, picW - RightMargin, ypix, gridColor)
                End If
            End If
            ty += gx
            xy += 1
            xy = xy Mod minorstep
        Loop
    End Sub

    ''' <summary>
    ''' Draws gridlines on a log scale
    ''' Major gridlines get labels and decade lines are drawn in a brighter color
    ''' </summary>
    Private Sub DrawLogXGrid()
        Dim extent As Double
        Dim gridColor As Color
        Dim X0 As Double
        Dim xstep As Double
        Dim dx As Double
        Dim Shift As Double
        Dim xmul As Integer
        Dim XGridSpacing As Double = 1.0
        Dim xpix As Double
        Dim Xstring As String
        Dim PlotScale As Double
        Dim MajorSpacing As Double
        Dim alow As Double
        Dim ahigh As Double
        Dim pscale As Double
        Dim xy As Integer
        alow = Floor(Log10(Xmin))
        ahigh = Floor(Log10(Xmax))

        'calculate new text and fix magnitude of axis
        If alow < -3 Or ahigh > 5 Then
            ' For log axes the shift starts near the midpoint exponent of the two limits. The
            ' lines below then snap it to a multiple of 3.
            Shift = Round((alow + ahigh - 1.5) / 2)
        Else
            Shift = 0
        End If
        ' VB Mod keeps the sign of the dividend, so negative shifts need the -1 and -2 cases.
        ' Example: decades -6 and -3 give Round(-5.25) = -5, and -5 Mod 3 = -2, so Shift becomes
        ' -6.
        If Shift Mod 3 = 1 Then Shift -= 1
        If Shift Mod 3 = 2 Then Shift += 1
        If Shift Mod 3 = -1 Then Shift += 1
        If Shift Mod 3 = -2 Then Shift -= 1
        pscale = 10 ^ -Shift
        If Shift <> 0 Then
            xtext = "x 1E" + Convert.ToString(Shift)
        Else
            xtext = ""
        End If
        ' X0 is the decade exponent of the scaled Xmin, and ahigh is reused as its leading digit,
        ' 1 to 9. Each outer pass covers one digit interval from d*10^X0 to (d+1)*10^X0.
        X0 = Floor(Log10(Xmin * pscale))
        ahigh = Floor(Xmin * pscale / 10 ^ X0) 'mantissa increiments by 1 from xmin to xmax
        xmul = picW - RightMargin - LeftMargin
        extent = xmul / Log10(Xmax / Xmin)
        While ahigh * 10 ^ X0 <= Xmax * pscale
            ' Digit intervals get narrower on screen as the digit grows, so the spacing is chosen
            ' again for each interval. Example: 200 px per decade at digit 1 gives 100, so
            ' LogGridSpacing(15, 100) picks a step of 0.2*10^X0 with every 5th line major.
            PlotScale = extent / (ahigh + 1)
            LogGridSpacing(XGridDensity, PlotScale, XGridSpacing, MajorSpacing)
            XGridSpacing = XGridSpacing * 10 ^ X0
            dx = X0
            xstep = ahigh * 10 ^ dx
            xy = 0
            While xstep <= (ahigh + 1) * 10 ^ dx
                If xy = 0 Then
                    gridColor = MajorColor
                Else
                    gridColor = MinorColor
                End If
                ' Only values that land exactly on a power of ten get DecadeColor, overriding the
                ' major or minor colour. Shift is a whole exponent, so the scaled decades are the
                ' true decades.
                If Log10(xstep) = Round(Log10(xstep)) Then gridColor = DecadeColor
                xpix = ScaleXtoPixels(xstep / pscale)
                If xpix >= LeftMargin And xpix <= picW - RightMargin Then '*** prevents vertical gridlines from being drawn outside the plot
                    Drawline(xpix, TopMargin, xpix, picH - BottomMargin, gridColor) 'gridlines are drawn between margins
                    If xy = 0 Then
                        Xstring = Convert.ToString(Round(xstep, 5)) 'and major gridlines have numbers beneath them
                        Dim TextSuccess As Boolean = DrawText(Xstring, xpix, picH - BottomMargin + 5, TextColor, CENTER, LEFT, 0, 8, True, False)
                        If TextSuccess Then Drawline(xpix, TopMargin, xpix, picH - BottomMargin + 4, gridColor) 'gridlines are drawn between margins
                    End If
                End If
                xstep += XGridSpacing
                xy = xy + 1
                ' xy wraps every MajorSpacing lines. The first line of each digit interval, and
                ' every MajorSpacing-th line after it, are major and labelled.
                If xy = MajorSpacing Then xy = 0
            End While
            ahigh += 1
            ' After digit 9 the walk moves on to digit 1 of the next decade.
            If ahigh = 10.0 Then ahigh = 1.0 : X0 += 1.0
        End While
    End Sub

    ''' <summary>
    ''' Draws gridlines on a log scale
    ''' Major gridlines get labels and decade lines are drawn in a brighter color
    ''' </summary>
    Private Sub DrawLogYGrid()
        Dim extent As Double
        Dim gridColor As Color
        Dim Y0 As Double
        Dim ystep As Double
        Dim dy As Double
        Dim Shift As Double
        Dim ymul As Integer
        Dim YGridSpacing As Double = 1.0
        Dim ypix As Double
        Dim Ystring As String
        Dim PlotScale As Double
        Dim MajorSpacing As Double
        Dim alow As Double
        Dim ahigh As Double
        Dim pscale As Double
        Dim xy As Integer

        alow = Floor(Log10(Ymin))
        ahigh = Floor(Log10(Ymax))

        'calculate new text and fix magnitude of axis
        If alow < -3 Or ahigh > 5 Then
            Shift = Round((alow + ahigh - 1.5) / 2)
        Else
            Shift = 0
        End If
        If Shift Mod 3 = 1 Then Shift -= 1
        If Shift Mod 3 = 2 Then Shift += 1
        If Shift Mod 3 = -1 Then Shift += 1
        If Shift Mod 3 = -2 Then Shift -= 1
        pscale = 10 ^ -Shift
        If Shift <> 0 Then
            ytext = "x 1E" + Convert.ToString(Shift)
        Else
            ytext = ""
        End If
        Y0 = Floor(Log10(Ymin * pscale))
        ahigh = Floor(Ymin * pscale / 10 ^ Y0) 'mantissa increiments by 1 from ymin to ymax
        ymul = picH - BottomMargin - TopMargin
        extent = ymul / Log10(Ymax / Ymin)
        While ahigh * 10 ^ Y0 <= Ymax * pscale
            PlotScale = extent / (ahigh + 1)
            LogGridSpacing(YGridDensity, PlotScale, YGridSpacing, MajorSpacing)
            YGridSpacing = YGridSpacing * 10 ^ Y0
            dy = Y0
            ystep = ahigh * 10 ^ dy
            xy = 0
            While ystep <= (ahigh + 1) * 10 ^ dy
                If xy = 0 Then
                    gridColor = MajorColor
                Else
                    gridColor = MinorColor
                End If
                If Log10(ystep) = Round(Log10(ystep)) Then gridColor = DecadeColor
                ypix = ScaleYtoPixels(ystep / pscale)
                If ypix >= TopMargin And ypix <= picH - BottomMargin Then
                    Drawline(LeftMargin, ypix, picW - RightMargin, ypix, gridColor) 'gridlines are drawn between margins
                    If xy = 0 Then
                        Ystring = Convert.ToString(Round(ystep, 5)) 'and major gridlines have numbers beside them
                        Dim TextSuccess As Boolean = DrawText(Ystring, LeftMargin - 5, ypix, TextColor, RIGHT, CENTER, 0, 8, True, False)
                        If TextSuccess Then Drawline(LeftMargin - 4, ypix, picW - RightMargin, ypix, gridColor) 'gridlines are drawn between margins
                    End If
                End If
                ystep = ystep + YGridSpacing
                xy = xy + 1
                If xy = MajorSpacing Then xy = 0
            End While
            ahigh = ahigh + 1
            If ahigh = 10.0 Then ahigh = 1.0 : Y0 = Y0 + 1.0
        End While

    End Sub

    ''' <summary>
    ''' Selects spacing for gridlines based on desired density
    ''' </summary>
    ''' <param name="MinDensity">Desired gridline density per screen</param>
    ''' <param name="PlotScale">Scaling in screen pixels per math unit</param>
    ''' <param name="GridSpacing">Selected grid spacing in math units</param>
    ''' <param name="MajorSpacing">Selected factor between major and minor gridlines</param>
    Private Sub LogGridSpacing(ByVal MinDensity As Double, ByVal PlotScale As Double, ByRef GridSpacing As Double, ByRef MajorSpacing As Double)
        Dim extent As Double
        Dim maxextent As Double
        Dim LogScale As Double
        Dim exponent As Double
        extent = MinDensity
        ' maxextent is the span covered by MinDensity pixels. Its mantissa is rounded up to 2,
        ' 2.5, 5 or 10, giving major lines every 10, 10, 10 or 50 units of 10^exponent.
        maxextent = extent / PlotScale
        exponent = Floor(Log10(maxextent))
        LogScale = maxextent / 10 ^ exponent
        GridSpacing = 10.0
        MajorSpacing = 5 'major gridline every 5 minor gridlines
        If LogScale < 5 Then GridSpacing = 5 : MajorSpacing = 2
        If LogScale < 2.5 Then GridSpacing = 2.5 : MajorSpacing = 4
        If LogScale < 2 Then GridSpacing = 2 : MajorSpacing = 5
        GridSpacing = GridSpacing * 10 ^ exponent
    End Sub

    ''' <summary>
    ''' Draws a line in the plot area
    ''' </summary>
    ''' <param name="i0">start x pixel coordinate</param>
    ''' <param name="j0">start y pixel coordinate</param>
    ''' <param name="i1">end x pixel coordinate</param>
    ''' <param name="j1">end y pixel coordinate</param>
    ''' <param name="Color"> color</param>
    Public Sub Drawline(ByVal i0 As Double, ByVal j0 As Double, ByVal i1 As Double, ByVal j1 As Double, ByVal Color As Color)
        Dim pen As New Pen(Color)
        grph.DrawLine(pen, CInt(Round(i0)), CInt(Round(j0)), CInt(Round(i1)), CInt(Round(j1)))
        pen.Dispose()
    End Sub

    '''<summary>
    ''' Draws text in the plot area
    ''' </summary>
    ''' <param name="S">text to draw</param>
    ''' <param name="X">x pixel coordinate</param>
    ''' <param name="Y">y pixel coordinate</param>
    ''' <param name="Col">text color</param>
    ''' <param name="Hjustify">-1 for left justified, 0 for centered, 1 for right justified</param>
    ''' <param name="Vjustify">-1 for top justified, 0 for centered, 1 for bottom justified</param>
    ''' <param name="Angle">text angle (-90 is rotated left, 90 is rotated right)</param>
    ''' <param name="Size">text font size</param>
    ''' <param name="Clip">don't draw if the area under the text contains pixels of same color or lies partly outside the picture</param> 
    ''' <param name="FillBackground">draw background color under text</param>
    Public Function DrawText(ByVal S As String, ByVal X As Double, ByVal Y As Double, ByVal Col As Color, Optional ByVal Hjustify As Integer = LEFT, Optional ByVal Vjustify As Integer = LEFT, Optional ByVal Angle As Double = 0, Optional ByVal Size As Single = 8, Optional ByVal Clip As Boolean = False, Optional ByVal FillBackground As Boolean = False) As Boolean
        Dim o As Matrix = New Matrix()
        Dim brushBG As SolidBrush = New SolidBrush(Color.Black)
        Dim brushText As SolidBrush
        Dim Success As Boolean = False
        grph.ResetTransform()
        ' The rotation is about the anchor point (X, Y), and all justification below is applied
        ' inside that rotated frame. For -90 the horizontal centring therefore moves the text
        ' along the vertical.
        o.RotateAt(CSng(Angle), New PointF(CSng(X), CSng(Y)))
        grph.Transform = o
        brushText = New SolidBrush(Col)
        Dim x0 As Integer = CInt(Round(X))
        Dim y0 As Integer = CInt(Round(Y))
        Dim font As New Font("Arial", Size, FontStyle.Regular, GraphicsUnit.Point, 0)
        Dim size0 As SizeF = grph.MeasureString(S, font)
        Dim W As Integer = CInt(Round(size0.Width))
        Dim H As Integer = CInt(Round(size0.Height))
        ' W / 2 is a Double. Assigning it to the Integer rounds half to even, so an odd width can
        ' shift the text by one pixel.
        If Hjustify = CENTER Then x0 = x0 - W / 2
        If Hjustify = RIGHT Then x0 = x0 - W
        ' Vjustify reuses the horizontal constants: LEFT (-1) means top, CENTER means middle and
        ' RIGHT (1) means bottom.
        If Vjustify = CENTER Then y0 = y0 - H / 2
        If Vjustify = RIGHT Then y0 = y0 - H
        Dim xmin As Integer = x0 - 3
        Dim xmax As Integer = x0 + W + 3
        Dim ymin As Integer = y0 - 3
        Dim ymax As Integer = y0 + H + 3
        Dim px As Integer, py As Integer
        ' For rotated text the area checked by Clip is a fixed strip at the picture edge, 16 px
        ' wide and W tall, centred on y0. The rotated text box itself is not checked.
        If Angle = -90 Then
            xmin = 1
            xmax = 16
            ymin = y0 - W / 2
            ymax = y0 + W / 2
        End If
        If Angle = 90 Then
            xmin = picW - 16
            xmax = picW - 2
            ymin = y0 - W / 2
            ymax = y0 + W / 2
        End If
        ' With Clip set, the text is skipped if the padded box leaves the bitmap or already holds
        ' a pixel in the text colour. This keeps grid labels from overwriting labels drawn
        ' earlier.
        If Clip Then
            Dim Overwrite As Boolean = False
            For px = xmin To xmax
                For py = ymin To ymax
                    If px < 0 Or px > picW - 1 Or py < 0 Or py > picH - 1 Then GoTo DoNotDrawText
                    Dim c As Color = videobuffer.GetPixel(px, py)
                    ' Color equality also compares named-colour state. GetPixel returns an unnamed
                    ' colour, so only a Col built with FromArgb can match here.
                    If c = Col Then Overwrite = True
                Next
            Next
            If Overwrite Then
                GoTo DoNotDrawText
            End If
        End If
        If FillBackground = True Then grph.FillRectangle(brushBG, x0 - 2, y0 - 2, W + 3, H + 3)
        grph.DrawString(S, font, brushText, x0, y0)
        Success = True
DoNotDrawText:
        ' The skip path jumps here too, so the transform is always reset before the next Drawline
        ' call. The function returns True only when the string was actually drawn.
        grph.ResetTransform()
        brushText.Dispose()
        brushBG.Dispose()
        font.Dispose()
        o.Dispose()
        Return Success
    End Function

    ''' <summary>
    ''' Draws border just inside the plot area
    ''' </summary>
    Private Sub DrawBorder()
        Drawline(LeftMargin, TopMargin, picW - RightMargin, TopMargin, BorderColor) 'draw top
        Drawline(LeftMargin, picH - BottomMargin, picW - RightMargin, picH - BottomMargin, BorderColor) 'draw bottom
        Drawline(LeftMargin, TopMargin, LeftMargin, picH - BottomMargin, BorderColor) 'draw left
        Drawline(picW - RightMargin, TopMargin, picW - RightMargin, picH - BottomMargin, BorderColor) 'draw right
    End Sub

    ''' <summary>
    ''' Draws title and labels around plot area
    ''' </summary>
    Private Sub DrawLabels()
        Dim X As Double = (picW - RightMargin + LeftMargin) / 2
        Dim Y As Double = (picH - BottomMargin + TopMargin) / 2
        DrawText(GraphTitle, X, 4, TextColor, CENTER, LEFT,, 10)
        DrawText(XAxisLabel, X, picH - 20, TextColor, CENTER, LEFT,, 10)
        DrawText(YAxisLabel, 4, Y, TextColor, CENTER, LEFT, -90, 10)
        DrawText(ytext, LeftMargin + 3, TopMargin + 3, TextColor, LEFT, LEFT,, 9, False, True)
        DrawText(xtext, picW - RightMargin - 1, picH - BottomMargin - 2, TextColor, RIGHT, RIGHT,, 9, False, True)
    End Sub

    ''' <summary>
    ''' Draws legend table  
    ''' </summary>
    Private Sub DrawLegend()
        Dim j As Integer
        Dim BoxH As Integer
        Dim PlotH As Integer
        Dim H0 As Integer
        Dim y As Integer
        Dim boxX0 As Integer
        Dim boxX1 As Integer
        Dim boxY0 As Integer
        Dim boxY1 As Integer
        Dim SymW As Integer
        Dim TxtW As Integer
        If numLeg = 0 Then Exit Sub
        Dim font As New Font("Arial", LegendFontSize, FontStyle.Regular, GraphicsUnit.Point, 0)
        Dim size0 As SizeF = grph.MeasureString("Tqp", font)
        font.Dispose()
        H0 = Max(Round(size0.Height), H0)
        For j = 0 To numLeg - 1
            Dim font2 As New Font("Arial", LegendFontSize, FontStyle.Regular, GraphicsUnit.Point, 0)
            Dim size As SizeF = grph.MeasureString(legString(j), font2)
            font2.Dispose()
            ' SymW is 20 if any entry has a symbol or a line, and 0 otherwise. Every row's text is
            ' indented by the same amount, so the labels line up.
            If legSymbol(j) >= 0 Then SymW = Max(SymW, 2 * 10)
            If legLine(j) = True Then SymW = Max(SymW, 2 * 10)
            TxtW = Max(Round(size.Width), TxtW)
            ' Each entry adds one text row height plus 3 px. Example: H0 15 and 4 entries give 72,
            ' and with the 10 added below the box is 82 px tall.
            BoxH = BoxH + H0 + 3
        Next
        PlotH = picH - (TopMargin + BottomMargin)
        TxtW = TxtW + 10 + SymW
        BoxH = BoxH + 10
        ' This centres the box vertically on the plot area between the top and bottom margins.
        boxY0 = TopMargin + PlotH / 2 - BoxH / 2
        ' This replaces any RightMargin set by the caller. The box then starts 10 px right of the
        ' plot border and ends 10 px short of the picture edge. Example: a widest label of 60 px
        ' plus SymW 20 gives TxtW 90, so RightMargin is 110 and the box spans picW-100 to picW-10.
        RightMargin = TxtW + 20
        boxX0 = picW - RightMargin + 10
        boxX1 = boxX0 + TxtW
        boxY1 = boxY0 + BoxH
        Dim BoxColor As Color = BorderColor
        Drawline(boxX0, boxY0, boxX0, boxY1, BoxColor)
        Drawline(boxX1, boxY0, boxX1, boxY1, BoxColor)
        Drawline(boxX0, boxY0, boxX1, boxY0, BoxColor)
        Drawline(boxX0, boxY1, boxX1, boxY1, BoxColor)
        For j = 0 To numLeg - 1
            ' Row j sits 14 px below the box top plus j rows of (H0 + 3). The text is centred
            ' vertically on that y, and the symbol and line sample use the same y.
            y = boxY0 + 10 + j * (H0 + 3) + 4
            DrawText(legString(j), boxX0 + 5 + SymW, y, legColor(j), LEFT, CENTER,, 9)
            If legSymbol(j) >= 0 Then DrawSymbol(boxX0 + 2 * 6 + 1, y, legColor(j), legSymbol(j))
            If legLine(j) Then Drawline(boxX0 + 6, y, boxX0 + 2 * 10, y, legColor(j))
        Next
    End Sub

    ''' <summary>
    ''' Draws symbol in the plot area
    ''' </summary>
    ''' <param name="i0">x pixel coordinate</param>
    ''' <param name="j0">y pixel coordinate</param>
    ''' <param name="color">color to draw</param>
    ''' <param name="type">desired symbol (PlotLib.NONE, PlotLib.CIRCLE, PlotLib.CROSS, PlotLib.PLUS, PlotLib.DIAMOND, PlotLib.SQUARE, PlotLib.POINT)</param>
    Private Sub DrawSymbol(ByVal i0 As Integer, ByVal j0 As Integer, ByVal color As Color, ByVal type As Integer)
        Dim pen As New Pen(color)
        ' POINT writes one pixel straight to the bitmap. SetPixel throws for coordinates outside
        ' it.
        If type = POINT Then videobuffer.SetPixel(i0, j0, color)
        If type = CIRCLE Then grph.DrawEllipse(pen, i0 - 4, j0 - 4, 8, 8)
        If type = CROSS Then
            grph.DrawLine(pen, i0 - 3, j0 - 3, i0 + 3, j0 + 3)
            grph.DrawLine(pen, i0 + 3, j0 - 3, i0 - 3, j0 + 3)
        End If
        If type = PLUS Then
            grph.DrawLine(pen, i0 - 4, j0, i0 + 4, j0)
            grph.DrawLine(pen, i0, j0 - 4, i0, j0 + 4)
        End If
        If type = SQUARE Then
            grph.DrawLine(pen, i0 - 3, j0 - 3, i0 + 3, j0 - 3)  'top
            grph.DrawLine(pen, i0 + 3, j0 + 3, i0 + 3, j0 - 3)  'right
            grph.DrawLine(pen, i0 + 3, j0 + 3, i0 - 3, j0 + 3)  'bottom
            grph.DrawLine(pen, i0 - 3, j0 - 3, i0 - 3, j0 + 3)  'left
        End If
        If type = DIAMOND Then
            grph.DrawLine(pen, i0 - 4, j0, i0, j0 - 4)
            grph.DrawLine(pen, i0, j0 - 4, i0 + 4, j0)
            grph.DrawLine(pen, i0 + 4, j0, i0, j0 + 4)
            grph.DrawLine(pen, i0, j0 + 4, i0 - 4, j0)
        End If
        pen.Dispose()
    End Sub

    ''' <summary>
    ''' Draws all symbols in the plot area
    ''' </summary>
    Private Sub DrawSymbols()
        Dim i0 As Double
        Dim j0 As Double
        Dim col As Color
        Dim type As Integer
        Dim sym As Integer
        For sym = 0 To numSymbol - 1
            ' The pixels stay Double until IsInside has passed them, so the sentinel 1E+30 or a
            ' symbol far off the plot is skipped instead of overflowing the Integer conversion.
            i0 = Round(ScaleXtoPixels(xSym(sym)))
            j0 = Round(ScaleYtoPixels(ySym(sym)))
            col = symColor(sym)
            type = symType(sym)
            If IsInside(i0, j0) Then DrawSymbol(i0, j0, col, type)
        Next
    End Sub

    ''' <summary>
    ''' Draws a dataset in the plot area
    ''' Points are connected by straight lines
    ''' </summary>
    ''' <param name="GraphNum">index of dataset to be plotted</param>
    Private Sub DrawXYGraph(ByVal GraphNum As Integer)
        Dim Xnew As Double
        Dim Ynew As Double
        Dim Xold As Double
        Dim Yold As Double
        Dim i As Integer
        Dim Xstart As Double
        Dim Ystart As Double
        Dim oldInside As Boolean
        Dim newInside As Boolean
        Dim pointCount As Integer = numPoints(GraphNum)
        Xnew = ScaleXtoPixels(xPoint(0, GraphNum))
        Ynew = ScaleYtoPixels(yPoint(0, GraphNum))
        ' With fewer than two points the loop does not run and nothing is drawn.
        oldInside = IsInside(Xnew, Ynew)
        For i = 1 To pointCount - 1
            Xold = Xnew
            Yold = Ynew
            Xnew = ScaleXtoPixels(xPoint(i, GraphNum))
            Ynew = ScaleYtoPixels(yPoint(i, GraphNum))
            newInside = IsInside(Xnew, Ynew)
            ' Segments with both ends outside the plot area are never drawn, even if they cross
            ' it.
            If oldInside And newInside Then
                'draw a line between (X0,Y0) and (X1,Y1) using color stream for this dataset
                Drawline(Xold, Yold, Xnew, Ynew, graphColor(GraphNum))
            End If
            ' The outside end goes second, because FindIntersection clips toward its last point.
            If oldInside And Not newInside Then
                'find first intersection (Xstart, Ystart) of line from (X0,Y0) to (X1,Y1) with plot boundary
                FindIntersection(Xold, Yold, Xnew, Ynew, Xstart, Ystart)
                Drawline(Xold, Yold, Xstart, Ystart, graphColor(GraphNum))
                'draw line between (X0, Y0) and (Xstart, Ystart)
            End If
            If Not oldInside And newInside Then
                'find first intersection (Xstart, Ystart) of line from (X1,Y1) to (X0,Y0) with plot boundary
                FindIntersection(Xnew, Ynew, Xold, Yold, Xstart, Ystart)
                Drawline(Xnew, Ynew, Xstart, Ystart, graphColor(GraphNum))
                'draw line from (X1, Y1) to (Xstart, Ystart)
            End If
            Xold = Xnew
            Yold = Ynew
            oldInside = newInside
        Next
    End Sub

    ''' <summary>
    ''' Gets intersection of a line with the plot area boundary
    ''' </summary>
    ''' <param name="x0"></param>
    ''' <param name="y0"></param>
    ''' <param name="x1">coordinates of two points defining the line</param>
    ''' <param name="y1"></param>
    ''' <param name="xclip">point where line segment (x0,y0)-(x1,y1) intersects box</param>
    ''' <param name="yclip"></param>
    Private Sub FindIntersection(ByVal x0 As Double, ByVal y0 As Double, ByVal x1 As Double, ByVal y1 As Double, ByRef xclip As Double, ByRef yclip As Double)
        Dim xmin As Double = LeftMargin
        Dim xmax As Double = picW - RightMargin
        Dim ymin As Double = TopMargin
        Dim ymax As Double = picH - BottomMargin
        ' The y borders are tested first. The x borders are tested on the point found so far, so
        ' they replace the y result only when it still lies beyond a side border.
        xclip = x1 : yclip = y1
        If y1 > ymax Then
            yclip = ymax
            If y1 - y0 <> 0 Then xclip = x0 + (x1 - x0) * (yclip - y0) / (y1 - y0)
        End If
        If y1 < ymin Then
            yclip = ymin
            If y1 - y0 <> 0 Then xclip = x0 + (x1 - x0) * (yclip - y0) / (y1 - y0)
        End If
        If xclip > xmax Then
            xclip = xmax
            If x1 - x0 <> 0 Then yclip = y0 + (y1 - y0) * (xclip - x0) / (x1 - x0)
        End If
        If xclip < xmin Then
            xclip = xmin
            If x1 - x0 <> 0 Then yclip = y0 + (y1 - y0) * (xclip - x0) / (x1 - x0)
        End If
    End Sub

    ''' <summary>
    ''' Determines whether a pixel is inside the plot area
    ''' </summary>
    ''' <param name="x">pixel coordinate to be tested</param>
    ''' <param name="y"></param>
    ''' <returns>True if inside box, False if outside</returns>
    Private Function IsInside(ByVal x As Double, ByVal y As Double) As Boolean
        Dim xmin As Double = LeftMargin
        Dim xmax As Double = picW - RightMargin
        Dim ymin As Double = TopMargin
        Dim ymax As Double = picH - BottomMargin
        ' The border pixels count as inside.
        If x < xmin Or x > xmax Or y < ymin Or y > ymax Then
            Return False
        Else
            Return True
        End If
    End Function

    'the following subroutines are used to add points for the X,Y graphs
    Public Sub AddGraph(ByRef X() As Double, ByRef Y() As Double, ByVal Num As Integer, ByVal color As Color)
        Dim j As Integer
        ' X and Y must hold at least Num values. They are copied into column numGraph.
        numPoints(numGraph) = Num
        graphColor(numGraph) = color
        For j = 0 To numPoints(numGraph) - 1
            xPoint(j, numGraph) = X(j)
            yPoint(j, numGraph) = Y(j)
        Next j
        numGraph += 1
    End Sub

    ''' <summary>
    ''' Draws a single symbol
    ''' </summary>
    ''' <param name="X"></param>
    ''' <param name="Y">math coordinates for symbol</param>
    ''' <param name="Symbol">symbol type</param>
    ''' <param name="color">color to draw</param>
    Public Sub AddSymbol(ByVal X As Double, ByVal Y As Double, ByVal Symbol As Integer, ByVal color As Color)
        xSym(numSymbol) = X
        ySym(numSymbol) = Y
        symType(numSymbol) = Symbol
        symColor(numSymbol) = color
        numSymbol += 1
    End Sub

    ''' <summary>
    ''' Draws arrays of symbols
    ''' </summary>
    ''' <param name="X"></param>
    ''' <param name="Y">math coordinates for symbol</param>
    ''' <param name="Num">number of symbols</param>
    ''' <param name="Symbol">symbol type (PlotLib.NONE, PlotLib.POINT, PlotLib.CIRCLE, PlotLib.CROSS, PlotLib.PLUS, PlotLib.SQUARE, PlotLib.DIAMOND)</param>
    ''' <param name="Color">color to draw</param>
    Public Sub AddSymbols(ByRef X() As Double, ByRef Y() As Double, ByVal Num As Double, ByVal Symbol As Integer, ByVal Color As Color)
        Dim j As Integer
        For j = 0 To Num - 1
            AddSymbol(X(j), Y(j), Symbol, Color)
        Next
    End Sub

    ''' <summary>
    ''' Adds a single legend entry to be drawn in next plot
    ''' </summary>
    ''' <param name="Label">text string</param>
    ''' <param name="Color">column color</param>
    ''' <param name="Symbol">sample symbol to draw (PlotLib.NONE for no symbol)</param>
    ''' <param name="DrawLine">True to draw line through symbol</param>
    Public Sub AddLegend(ByVal Label As String, ByVal Color As Color, Optional ByVal Symbol As Integer = NONE, Optional ByVal DrawLine As Boolean = False)
        legString(numLeg) = Label
        legSymbol(numLeg) = Symbol
        legLine(numLeg) = DrawLine
        legColor(numLeg) = Color
        numLeg = numLeg + 1
    End Sub

    ''' <summary>
    ''' Automatically sets plot limits to accomodate data
    ''' </summary>
    Public Sub AutoSetPlotArea()
        Dim i As Integer
        Dim j As Integer
        ' The limits start from the first point of dataset 0, or from the first symbol when no
        ' dataset has been added. A single point gives Xmax = Xmin, and DrawPlot then draws
        ' nothing.
        Xmin = xPoint(0, 0)
        Ymin = yPoint(0, 0)
        If numGraph = 0 Then Xmin = xSym(0) : Ymin = ySym(0)
        Xmax = Xmin
        Ymax = Ymin
        For j = 0 To numGraph - 1
            For i = 0 To numPoints(j) - 1
                Xmin = Min(xPoint(i, j), Xmin)
                Xmax = Max(xPoint(i, j), Xmax)
                Ymin = Min(yPoint(i, j), Ymin)
                Ymax = Max(yPoint(i, j), Ymax)
            Next
        Next
        For i = 0 To numSymbol - 1
            Xmin = Min(xSym(i), Xmin)
            Xmax = Max(xSym(i), Xmax)
            Ymin = Min(ySym(i), Ymin)
            Ymax = Max(ySym(i), Ymax)
        Next
    End Sub

    ''' <summary>
    ''' Expands plot area to prevent data from being on the edges
    ''' </summary>
    ''' <param name="FractionalScaling">total fractional increase in x and y range</param>
    Public Sub ExpandPlotArea(ByVal FractionalScaling As Double)
        Dim wx As Double = Xmax - Xmin
        Dim wy As Double = Ymax - Ymin
        ' Each side moves out by FractionalScaling times the range. Example: 0..10 with 0.05
        ' becomes -0.5..10.5. On a log axis this can push Xmin to 0 or below, and DrawPlot then
        ' skips the plot.
        Xmin -= FractionalScaling * wx
        Xmax += FractionalScaling * wx
        Ymin -= FractionalScaling * wy
        Ymax += FractionalScaling * wy
    End Sub

    ''' <summary>
    ''' Erases all datasets and legend entries
    ''' </summary>
    Public Sub ResetGraph()
        ' Only the counters are reset. The arrays keep their old values until new data overwrites
        ' them.
        numSymbol = 0
        numGraph = 0
        numLeg = 0
    End Sub

    ''' <summary>
    ''' Returns version number for library file
    ''' </summary>
    ''' <returns>version number</returns>
    Public Function GetVersionString() As String
        ' GetCallingAssembly reports the assembly of the code that calls this method.
        Dim LibName As String = System.Reflection.Assembly.GetCallingAssembly.FullName
        LibName = LibName.Remove(LibName.IndexOf(","))
        Dim Version = System.Reflection.Assembly.GetCallingAssembly.FullName
        Dim x As Integer = Version.IndexOf("=") + 1
        ' This drops everything up to the first "=" and keeps the version up to the next ",".
        Version = Version.Remove(0, x)
        Version = Version.Remove(Version.IndexOf(","))
        Return LibName + " " + Version
    End Function


    ''' <summary>
    ''' Draws a new plot
    ''' </summary>
    ''' <param name="pic">PictureBox to draw on</param>
    Public Sub DrawPlot(ByVal pic As PictureBox)
        InitGraphics(pic)
        ' DrawLegend must run before the plot size is worked out. Whenever there are legend
        ' entries it overwrites RightMargin to make room for the legend box, and every later
        ' scale, grid and clip step reads that margin. The new value also stays in RightMargin
        ' after the call.
        DrawLegend()
        Dim PlotWidth As Double = picW - LeftMargin - RightMargin
        Dim PlotHeight As Double = picH - TopMargin - BottomMargin
        ' When the plot is skipped, only the legend drawn above is shown.
        If PlotWidth < 30 Then 'don't bother drawing graph if margins are bigger than drawing area
            GoTo DoNotDrawGraph
        End If
        If PlotHeight < 30 Then GoTo DoNotDrawGraph
        If Xmax <= Xmin Then GoTo DoNotDrawGraph
        If Ymax <= Ymin Then GoTo DoNotDrawGraph
        ' The log scales and log grids take Log10 of the limits, so a non-positive minimum would
        ' give NaN or infinity.
        If (XAxisType = LOG And Xmin <= 0) Then GoTo DoNotDrawGraph
        If (YAxisType = LOG And Ymin <= 0) Then GoTo DoNotDrawGraph
        ' The grids are drawn first so the data lines and symbols are painted over them.
        If XAxisType = LOG Then DrawLogXGrid() Else DrawLinearXGrid()
        If YAxisType = LOG Then DrawLogYGrid() Else DrawLinearYGrid()
        Dim g As Integer
        For g = 0 To numGraph - 1
            DrawXYGraph(g)
        Next
        DrawSymbols()
        ' xtext and ytext are set only by the grid routines, which always run before this point.
        DrawLabels()
        ' The border is drawn last so it covers the ends of the gridlines and the clipped data
        ' lines.
        DrawBorder()
DoNotDrawGraph:
        LoadImage()
    End Sub

End Class
