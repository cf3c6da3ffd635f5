Public Class DrawingTests
    ' A horizontal data line at y = 0.5 is drawn in its colour where the plot scale puts it. A symbol
    ' far off the plot is left out. After ResetGraph the limits fit the symbols alone.
    <Fact>
    Public Sub PlotDrawsADataLineOnAPictureBox()
        Using Pic As New PictureBox With {.Width = 300, .Height = 200}
            Dim P As New PlotLib(Pic)
            P.AddGraph({0.0, 1.0}, {0.5, 0.5}, 2, Color.Red)
            P.SetPlotArea(0, 0, 1, 1)
            P.DrawPlot(Pic)
            Assert.Equal(0.3, P.ScalePixelsToX(P.ScaleXtoPixels(0.3)), 9)
            Dim Px As Color = CType(Pic.Image, Bitmap).GetPixel(CInt(P.ScaleXtoPixels(0.5)), CInt(Round(P.ScaleYtoPixels(0.5))))
            Assert.Equal(Color.Red.ToArgb(), Px.ToArgb())
            P.AddSymbol(1.0E+12, 0.5, PlotLib.CROSS, Color.Blue)
            P.DrawPlot(Pic)
            P.ResetGraph()
            P.AddSymbol(2, 3, PlotLib.CROSS, Color.Blue)
            P.AddSymbol(4, 5, PlotLib.CROSS, Color.Blue)
            P.AutoSetPlotArea()
            Assert.Equal({55.0, 275.0, 160.0, 25.0}, {P.ScaleXtoPixels(2), P.ScaleXtoPixels(4), P.ScaleYtoPixels(3), P.ScaleYtoPixels(5)})
        End Using
    End Sub

    ' Colours are packed red, green, blue from the low byte. A wall in column 5 open at row 0 does
    ' not stop the flood fill, which reaches the right part through the gap. Init again for a new
    ' size leaves the picture box and line drawing usable.
    <Fact>
    Public Sub RasterLineColourAndFloodFill()
        Assert.Equal(Color.White.ToArgb(), MathLib.MakeColor(&HFFFFFF).ToArgb())
        Using Pic As New PictureBox With {.Width = 60, .Height = 40}
            Dim G As New GraphicsLib(Pic)
            Dim R, Gr, B As Byte
            G.SetGraphRegion(0, 0, 59, 39)
            G.DrawBaseLine(5, 1, 5, 39, &HFF00, True)
            G.GetBasePixel(5, 10, R, Gr, B)
            Assert.Equal({0, 255, 0}, {CInt(R), CInt(Gr), CInt(B)})
            G.SetFloodFillColor(1.0, &HFF)
            G.FloodFill(2, 10)
            G.LoadBaseImage()
            Assert.Equal(Color.Red.ToArgb(), G.GetPix(20, 20).ToArgb())
            Assert.Equal(Color.Red.ToArgb(), G.GetPix(2, 10).ToArgb())
            Pic.Width = 80
            G.Init()
            G.DrawLine(0, 0, 10, 10, Color.Red)
            Using Shot As New Bitmap(80, 40)
                Pic.DrawToBitmap(Shot, New Rectangle(0, 0, 80, 40))
            End Using
            G.LoadBaseImage()
            Assert.Equal(80, Pic.Image.Width)
        End Using
    End Sub
End Class
