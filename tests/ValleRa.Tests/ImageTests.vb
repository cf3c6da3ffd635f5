Public Class ImageTests
    Private Shared Function MakeImage(N1 As Integer, N2 As Integer, V As Single) As ImageLib.ImageType
        Dim Im As ImageLib.ImageType
        Im.N1 = N1 : Im.N2 = N2 : Im.Simple = True : Im.NAxis = 2
        Im.Data = New Single(N1 - 1, N2 - 1) {}
        For i = 0 To N1 - 1 : For j = 0 To N2 - 1 : Im.Data(i, j) = V : Next : Next
        Return Im
    End Function

    ' A 16-bit file is whole 2880-byte blocks and reads back; string cards are read without their
    ' quotes, so DATE-OBS and OBJCTRA give a date, a Julian date and an RA. With BZERO 0 the same
    ' signed 16-bit values read as they are, 32768 lower.
    <Fact>
    Public Sub FitsWriteAndRead()
        Dim F As String = Path.GetTempFileName()
        Dim Im As ImageLib.ImageType = MakeImage(5, 4, 0)
        For i = 0 To 4 : For j = 0 To 3 : Im.Data(i, j) = 1000 * j + i : Next : Next
        Im.RARad = Hms(2, 44, 12) : Im.DecRad = -Dms(49, 13, 39)
        ImageLib.WriteFITSfromImageData(F, Im)
        Assert.Equal(0L, New FileInfo(F).Length Mod 2880)
        Dim Rd As ImageLib.ImageType
        Assert.True(ImageLib.ReadFITS(F, Rd))
        Assert.Equal(Im.Data, Rd.Data)
        Near(Im.RARad, Rd.RARad, 0.01)
        Near(Im.DecRad, Rd.DecRad, 0.01)
        Dim B() As Byte = File.ReadAllBytes(F)
        Text.Encoding.ASCII.GetBytes("DATE-OBS= '2026-12-15T01:02:03' / UT".PadRight(80)).CopyTo(B, 13 * 80)
        Text.Encoding.ASCII.GetBytes("OBJCTRA = '12 30 00' / FITS string".PadRight(80)).CopyTo(B, 14 * 80)
        File.WriteAllBytes(F, B)
        Assert.True(ImageLib.ReadFITS(F, Rd))
        Assert.True(Rd.HaveDateTime)
        Assert.Equal(New Date(2026, 12, 15, 1, 2, 3), Rd.UT)
        Assert.Equal(2461389.54309, Rd.JD, 5)
        Assert.Equal(PI * 12.5 / 12, Rd.RARad, 9)
        Text.Encoding.ASCII.GetBytes("BZERO   = 0 /".PadRight(80)).CopyTo(B, 6 * 80)
        File.WriteAllBytes(F, B)
        Assert.True(ImageLib.ReadFITS(F, Rd))
        Assert.Equal({-32768.0F, -29765.0F}, {Rd.Data(0, 0), Rd.Data(3, 3)})
        File.Delete(F)
    End Sub

    ' A 32-bit PNG with alpha comes back with each pixel's own red, green and blue.
    <Fact>
    Public Sub LoadA32BitPng()
        Dim F As String = Path.GetTempFileName()
        Using B As New Bitmap(3, 2, Imaging.PixelFormat.Format32bppArgb)
            B.SetPixel(1, 1, Color.FromArgb(200, 70, 80, 90))
            B.SetPixel(2, 0, Color.FromArgb(255, 10, 20, 30))
            B.Save(F, Imaging.ImageFormat.Png)
        End Using
        Dim Im As ImageLib.ImageType, RGB(,) As ImageLib.RGBType = Nothing, W, H As Integer
        Assert.True(ImageLib.LoadImage(F, Im))
        Assert.Equal({70.0F, 80.0F, 90.0F, 10.0F, 20.0F, 30.0F}, {Im.DataMP(1, 1, 0), Im.DataMP(1, 1, 1), Im.DataMP(1, 1, 2), Im.DataMP(2, 0, 0), Im.DataMP(2, 0, 1), Im.DataMP(2, 0, 2)})
        Assert.True(ImageLib.LoadImageToRGBArray(F, RGB, W, H))
        Assert.Equal(New Byte() {70, 80, 90}, {RGB(1, 1).R, RGB(1, 1).G, RGB(1, 1).B})
        File.Delete(F)
    End Sub

    ' A star of four pixels on the first row and a one-pixel star are two regions, with their
    ' centroids and neighbour distance.
    <Fact>
    Public Sub StatisticsRegionsAndCentroids()
        Dim Im As ImageLib.ImageType = MakeImage(12, 12, 10)
        For j = 0 To 2 : Im.Data(4, j) = 110 : Next
        Im.Data(5, 0) = 110
        Im.Data(1, 1) = 60
        Dim Mn As Double = 1.0E+30, Mx As Double = -1.0E+30, Ave, RMS As Double
        ImageLib.ImageStats(Im.Data, Mn, Mx, Ave, RMS)
        Assert.Equal({10.0, 110.0, 1890 / 144.0}, {Mn, Mx, Ave}, New Tol(1.0E-6))
        Dim Region(,) As Integer = Nothing, N As Integer, St() As ImageLib.RegionStatsType = Nothing
        ImageLib.FindRegions(Im.Data, 50, Region, N)
        Assert.Equal(2, N)
        ImageLib.RegionStats(Im.Data, Region, N, St)
        ImageLib.FindNeighbors(St, N)
        Assert.Equal({1.0, 1.0, 4.25, 0.75, 440.0}, {St(1).Xcen, St(1).Ycen, St(2).Xcen, St(2).Ycen, St(2).Total}, New Tol(1.0E-9))
        Assert.Equal(Sqrt(3.25 ^ 2 + 0.25 ^ 2), St(2).Dist, 9)
    End Sub

    ' Median of nine (one of them 0 in the corner), then dark subtraction and flat division. The
    ' large median of a flat ramp from 0.8 to 1.2, 601 wide, follows the ramp to its last column.
    <Fact>
    Public Sub MedianFilterDarkAndFlat()
        Dim Im As ImageLib.ImageType = MakeImage(3, 3, 0), Out As ImageLib.ImageType
        For k = 0 To 7 : Im.Data(k Mod 3, k \ 3) = 10 * (k + 1) : Next
        ImageLib.Median3X3(Im, Out)
        Assert.Equal(40.0F, Out.Data(1, 1))
        Dim Light As ImageLib.ImageType = MakeImage(2, 2, 100), Flat As ImageLib.ImageType = MakeImage(2, 2, 1)
        Flat.Data(0, 0) = 3 : Flat.Data(1, 1) = 3
        Assert.True(ImageLib.DarkSubtract(Light, MakeImage(2, 2, 20)))
        ImageLib.FlatNormalize(Flat)
        Assert.True(ImageLib.FlatDivide(Light, Flat))
        Assert.Equal({80 / 1.5, 80 / 0.5}, {CDbl(Light.Data(0, 0)), CDbl(Light.Data(0, 1))}, New Tol(0.001))
        Dim Ramp As ImageLib.ImageType = MakeImage(601, 4, 0)
        For i = 0 To 600 : For j = 0 To 3 : Ramp.Data(i, j) = CSng(0.8 + 0.4 * i / 600) : Next : Next
        ImageLib.MinMax(Ramp)
        ImageLib.GetHistogramAuto(Ramp)
        ImageLib.LargeMedianFilter(Ramp, Out, 2)
        Assert.Equal({0.8, 1.0, 1.2}, {CDbl(Out.Data(0, 3)), CDbl(Out.Data(300, 0)), CDbl(Out.Data(600, 3))}, New Tol(0.01))
    End Sub
End Class
