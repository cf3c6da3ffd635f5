Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Public Class ImageLib

#Region "Types"
    Structure RGBType
        Dim R As Byte   ' Red channel color
        Dim G As Byte   ' Green channel color
        Dim B As Byte   ' Blue channel color
    End Structure

#Region "ImageType"
    ''' <summary>
    ''' One image with its FITS header values. Pixel data is in DataMP when N3 &gt; 1 and in Data
    ''' otherwise; the histogram, level and filter routines read Data only.
    ''' </summary>
    Structure ImageType

        'File Parameters
        Dim FullFileName As String ' Contains complete file path

        'FITS Header Data
        Dim Header() As String  ' FITS Header
        Dim NumHeader As Integer ' Number of Header Lines
        'Fundamental Data
        Dim Simple As Boolean   ' F for non-standard FITS format
        Dim NAxis As Integer    ' Number of "Axes" in array
        Dim N1 As Integer   ' First dimension of array
        Dim N2 As Integer   ' Second dimension of array
        Dim N3 As Integer   ' Third dimension (if 3 or 1 then monochrome)
        Dim BitsPerPix As Integer   ' 16 for most color CCD images
        Dim BZero As Double ' Add to data when writing image
        Dim BScale As Double    ' Times data when reading image
        'Camera Data
        Dim Pedestal As Double  ' Added to pixels when reading, Subtracted when writing (ST-1001E)
        Dim Bias As Double      ' Additional info needed, usually 0 (ST-1001E)
        'Observation Data
        Dim ObjectStr As String ' Name or description of object
        Dim DateObsStr As String    ' UT in ISO Standard Format: yyyy-mm-ddThh:mm:ss.sss
        Dim JD As Double        ' Julian Date of observation
        Dim JulianEpoch As Double   ' Julian Epoch of observation

        Dim UT As Date          ' UT as DateTime
        Dim HaveDateTime As Boolean ' True if have DateTime

        Dim Exposure As Double  ' In seconds
        Dim Temperature As Double   ' In celcuis, currently negative to 30
        'Equipment Data
        Dim XPixSize As Double ' in Microns
        Dim YPixSize As Double ' in Microns
        Dim XBinning As Integer ' # of pixels in X
        Dim YBinning As Integer ' # of pixels in Y
        Dim XOriginSubFrame As Integer  ' Origin of this data within Full Chip frame
        Dim YOriginSubFrame As Integer  '  in pixels within the chip
        Dim EGain As Double ' # of electrons per A/D unit
        Dim FocalLength As Double   ' in mm for telescope
        Dim AptDiam As Double  ' Aperture Diameter in mm
        Dim AptArea As Double  ' Aperture Area in mm^2
        'Pointing
        Dim RAStr As String ' RA in FITS standard after ToHex 1/24 conversion - 46 90 0
        Dim DecStr As String ' Dec in FITS standard after ToHex conversion - -32 60 0
        Dim RARad As Double ' RA in radians
        Dim DecRad As Double    ' Dec in radians
        'Astrometry Data
        Dim ImageSizeX As Double    ' Image size in X direction in degrees
        Dim ImageSizeY As Double    ' Image size in Y direction in degrees
        Dim XPixSizeAS As Double    ' Pixel size in arc seconds
        Dim YPixSizeAS As Double    ' Pixel size in arc seconds
        Dim PltScale As Double  ' Pixel size, arc seconds/mm - used by TheSky
        'Photometry Data
        Dim Filter As String ' Filter listed in header under FILTER keyword
        'Image Data and Derived Image Data
        Dim Data(,) As Single ' Data in image when not 3-D
        Dim DataMP(,,) As Single ' Data in image when 3-D
        Dim DataMin As Double   ' Mimimum data value for monochrome
        Dim DataMax As Double
        Dim DataMPMin() As Double   ' Minimum data value for 3-D
        Dim DataMPMax() As Double
        Dim HistogramMin As Double
        Dim HistogramMax As Double
        Dim NBins As Integer
        Dim NBinsMP As Integer  ' Number of Bins per color
        Dim Histogram() As Integer
        Dim HistogramTotal As Integer
        Dim HistogramMP(,) As Integer ' Third dimension of Data
        Dim HaveHistogram As Boolean
        'Below here can be function calls, not real data
        Dim BL As Double        ' Black level for display - histogram data
        Dim WL As Double        ' White level for display - histogram data
        Dim HaveLevels As Boolean    ' True when have good BL and WL
        Dim HistDispMin As Double   ' DataMin used in display, usually 0
        Dim HistDispMax As Double   ' DataMax used in display, usually 65535
        Dim Scaling As Integer      ' if data points per display pixel
    End Structure

#End Region

    ''' <summary>
    ''' Filled by RegionStats. During accumulation Xcen, Ycen, Sx2, Sy2 and Sxy hold weighted sums,
    ''' and afterwards centroids and central moments in pixels. Dist and Nearest come from
    ''' FindNeighbors.
    ''' </summary>
    Structure RegionStatsType
        Dim Xcen As Double
        Dim Ycen As Double
        Dim Total As Double
        Dim NumPix As Double
        Dim Nearest As Integer
        Dim Dist As Double
        Dim Sx2 As Double
        Dim Sy2 As Double
        Dim Sxy As Double
        Dim RMS As Double
    End Structure
#End Region

#Region "Load and Process Standard File Types, Not Fits"
    Shared Function LoadImageToByteArray(ByVal FullFileName As String, ByRef ByteArray() As Byte, ByRef NumBytes As Integer, ByRef Width As Integer, ByRef Height As Integer, ByRef Stride As Integer) As Boolean

        ' Note that this returns an array of bytes, not structured data
        '  if you want 3-D interpretation of data then use LoadImageToRGBArray below
        ' Width and Height are in pixels
        ' Stride may be positive or negative, is # of bytes on each line, including padding
        '  if negative, then lines are stored top to bottom

        Try
            Dim I As New Bitmap(FullFileName)

            Dim Rec As Rectangle
            Dim BData As System.Drawing.Imaging.BitmapData
            Dim Scan0 As IntPtr

            Width = I.Width
            Height = I.Height

            Rec = New Rectangle(0, 0, Width, Height)
            ' The bitmap is locked as 24-bit BGR whatever the file holds, which is the 3 bytes a
            ' pixel that LoadImage and LoadImageToRGBArray step by.
            BData = I.LockBits(Rec, System.Drawing.Imaging.ImageLockMode.ReadWrite, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
            Stride = BData.Stride
            Scan0 = BData.Scan0

            ' Stride already includes row padding; a 101-pixel 24-bit row is 303 bytes, padded to
            ' 304.
            NumBytes = Math.Abs(BData.Stride) * I.Height

            ReDim ByteArray(NumBytes - 1)

            Runtime.InteropServices.Marshal.Copy(Scan0, ByteArray, 0, NumBytes)
            LoadImageToByteArray = True

            I.UnlockBits(BData)
            I.Dispose()
        Catch Ex As Exception
            LoadImageToByteArray = False
        End Try

    End Function

    Shared Function LoadImageToRGBArray(ByVal FullFileName As String, ByRef RGBArray(,) As RGBType, ByRef Width As Integer, ByRef Height As Integer) As Boolean
        Dim ByteArray(1) As Byte
        Dim K As Integer
        Dim I As Integer
        Dim J As Integer
        Dim Stride As Integer
        Dim Success As Boolean
        Dim NumBytes As Integer

        Success = LoadImageToByteArray(FullFileName, ByteArray, NumBytes, Width, Height, Stride)
        ' On failure the function returns False and RGBArray is left untouched.
        If Success = False Then Exit Function
        'Convert to Image Array
        ReDim RGBArray(Width - 1, Height - 1)

        For I = 0 To Width - 1
            For J = 0 To Height - 1
                K = 3 * I + J * Stride
                RGBArray(I, J).B = ByteArray(K)
                RGBArray(I, J).G = ByteArray(K + 1)
                RGBArray(I, J).R = ByteArray(K + 2)
            Next J
        Next I

        ReDim ByteArray(0)

        LoadImageToRGBArray = Success

    End Function

#End Region

#Region "Get FITS and Other Matalabish Format"

    Shared Function LoadImage(ByVal FullFileName As String, ByRef Im As ImageType) As Boolean
        Dim ByteArray(1) As Byte
        Dim K As Integer
        Dim I As Integer
        Dim J As Integer
        Dim IL As Integer
        Dim JL As Integer
        Dim Stride As Integer
        Dim Success As Boolean
        Dim NumBytes As Integer

        Success = LoadImageToByteArray(FullFileName, ByteArray, NumBytes, IL, JL, Stride)
        If Success = False Then Exit Function
        'Convert to Image Array
        ReDim Im.DataMP(IL - 1, JL - 1, 2)
        ' Planes are 0 = red, 1 = green, 2 = blue. Only N1, N2, N3, NumHeader and DataMP are set,
        ' so GetMonochrome is needed before the routines that read Data.
        Im.N1 = IL
        Im.N2 = JL
        Im.N3 = 3
        Im.NumHeader = 0

        For I = 0 To IL - 1
            For J = 0 To JL - 1
                K = 3 * I + J * Stride
                Im.DataMP(I, J, 2) = ByteArray(K)
                Im.DataMP(I, J, 1) = ByteArray(K + 1)
                Im.DataMP(I, J, 0) = ByteArray(K + 2)
            Next J
        Next I

        ReDim ByteArray(0)

        LoadImage = Success

    End Function

#End Region

#Region "Image Monochrome Intensity"
    Shared Sub GetIntensityArray(ByVal RGBArray(,) As RGBType, ByRef Intensity(,) As Single)

        Dim Width As Integer
        Dim Height As Integer
        Dim I As Integer
        Dim J As Integer

        Width = RGBArray.GetLength(0)
        Height = RGBArray.GetLength(1)
        ReDim Intensity(Width - 1, Height - 1)

        For I = 0 To Width - 1
            For J = 0 To Height - 1
                ' This is the plain sum of the three channels, from 0 to 765, not a weighted
                ' luminance.
                Intensity(I, J) = (CSng(RGBArray(I, J).R) + CSng(RGBArray(I, J).G) + RGBArray(I, J).B)
            Next J
        Next I

    End Sub
#End Region

#Region "Get Image Statistics"
    Shared Sub ImageStats(ByRef A(,) As Single, ByRef Min As Double, ByRef Max As Double, ByRef Average As Double, ByRef RMS As Double)
        'A is the image
        'returns the min and max pixel values, average, and RMS

        Dim Width As Integer
        Dim Height As Integer
        Dim I As Integer
        Dim J As Integer
        Dim ND As Double
        Dim Ave As Double
        Dim Ave2 As Double
        Dim Val As Single

        Width = A.GetLength(0)
        Height = A.GetLength(1)

        ND = 0
        Ave = 0
        Ave2 = 0

        For I = 0 To Width - 1
            For J = 0 To Height - 1
                Val = A(I, J)
                ND = ND + 1
                Ave = Ave + Val
                Ave2 = Ave2 + Val * Val
                ' Min and Max are not reset here, so the caller's starting values take part in the
                ' comparison.
                Min = Math.Min(Min, Val)
                Max = Math.Max(Max, Val)
            Next J
        Next I

        Average = Ave / ND
        ' This is the population RMS about the mean: values 1 and 3 give Average 2, mean square 5
        ' and RMS = Sqrt(5 - 4) = 1.
        RMS = Math.Sqrt(Ave2 / ND - Average ^ 2)

    End Sub

#End Region

#Region "Find Regions"

    ''' <summary>
    ''' This is a scanline flood fill along the second index. It marks the run through (i, j) in
    ''' column i, then recurses into columns i - 1 and i + 1 from pixels beside that run. Level
    ''' counts the current depth and is restored on return. Region must hold 0 for pixels not yet
    ''' labelled.
    ''' </summary>
    Shared Sub FindRegion(ByRef A(,) As Single, ByVal i As Integer, ByVal j As Integer, ByVal Threshold As Double, ByRef Region(,) As Integer, ByVal RegionNum As Integer, ByRef Level As Integer)

        ' NOT TESTED WELL!
        'Threshold is the threshold over which pixels are associated with a given Region
        'Region is an array that contains the integer designation of the Region number.
        'RegionNum is the region number
        'Level is the recursion depth

        Dim Width As Integer
        Dim Height As Integer
        Dim k As Long
        Dim Keep As Boolean
        Dim yk1 As Long
        Dim yk2 As Long

        Width = A.GetLength(0)
        Height = A.GetLength(1)

        Level += 1
        ' Past a depth of 1000 this call marks nothing. Pixels reached only through deeper calls
        ' stay 0 and may later start a new region in FindRegions.
        If Level > 1000 Then
            'out of memory error - removed msgbox
        ElseIf A(i, j) <= Threshold Then
            ' do nothing
        Else
            If Region(i, j) > 0 Then
                ' Do nothing - already on a Region
            Else
                'Step down j until edge of Region is found
                k = j
                ' The downward scan starts at j itself, so the seed pixel is marked first. It
                ' stops at the first pixel at or below Threshold or already labelled.
                Keep = True
                While Keep And k >= 0
                    If (A(i, CInt(k)) <= Threshold) Or (Region(i, CInt(k)) > 0) Then
                        Keep = False
                    End If
                    If Keep Then
                        Region(i, CInt(k)) = RegionNum
                    End If
                    k -= 1
                End While
                yk1 = k + 1
                If Keep Then yk1 -= 1
                'Step up j until edge of Region is found
                k = j + 1
                Keep = True
                While Keep And k <= Height - 1
                    If (A(i, CInt(k)) <= Threshold) Or (Region(i, CInt(k)) > 0) Then
                        Keep = False
                    End If
                    If Keep Then
                        Region(i, CInt(k)) = RegionNum
                    End If
                    k += 1
                End While
                yk2 = k - 1
                If Keep Then yk2 += 1
                'go to next row if it is within the Width
                If i > 0 Then
                    ' yk1 and yk2 are the rows just outside the run, so the neighbour columns are
                    ' probed from yk1 + 1 to yk2 - 1, along the whole run.
                    For k = yk1 + 1 To yk2 - 1

                        If A(i - 1, CInt(k)) > Threshold Then
                            If Region(i - 1, CInt(k)) = 0 Then
                                FindRegion(A, i - 1, CInt(k), Threshold, Region, RegionNum, Level)
                            End If
                        End If

                    Next
                End If
                'to do the next row up:
                If i < Width - 1 Then
                    For k = yk1 + 1 To yk2 - 1

                        If A(i + 1, CInt(k)) > Threshold Then
                            If Region(i + 1, CInt(k)) = 0 Then
                                FindRegion(A, i + 1, CInt(k), Threshold, Region, RegionNum, Level)
                            End If
                        End If

                    Next
                End If

            End If
        End If

        Level -= 1

    End Sub

    Shared Sub FindRegions(ByRef A(,) As Single, ByVal Threshold As Single, ByRef Region(,) As Integer, ByRef NumRegions As Integer)

        ' really function is combined with above subroutine
        'A is the image to search
        'Threshold is pixel brightness over which the whole region is located
        'Region is the array containing the integer values for region number

        Dim Width As Integer
        Dim Height As Integer
        Dim i As Integer
        Dim j As Integer
        Dim Pix As Single
        Dim Level As Integer

        Width = A.GetLength(0)
        Height = A.GetLength(1)

        ' ReDim clears Region to 0, which means unlabelled. Labels run from 1 to NumRegions in the
        ' order seeds are met, i first, then j.
        ReDim Region(Width - 1, Height - 1)
        NumRegions = 0
        For i = 0 To Width - 1
            For j = 0 To Height - 1
                Pix = A(i, j)
                If Pix > Threshold Then
                    If Region(i, j) = 0 Then
                        NumRegions += 1
                        ' Level is 0 before each seed because FindRegion restores it on return.
                        FindRegion(A, i, j, Threshold, Region, NumRegions, Level)
                    End If
                End If
            Next j
        Next i

    End Sub

#End Region

#Region "Region Statistics"

    ''' <summary>
    ''' Region labels must lie in 1 to NumRegions. Label 0 is background, and Stats(0) stays empty.
    ''' </summary>
    Shared Sub RegionStats(ByRef A(,) As Single, ByRef Region(,) As Integer, ByVal NumRegions As Integer, ByRef Stats() As RegionStatsType)
        'With THE IMAGE CORRECTLY IDENTIFIED WITH NUMERIC REGION VALUES (BY FIND REGIONS OF SUB ABOVE)
        '   A is the image to be searched
        'NumRegions is the number of different star fields within the image
        'calculates location X, location Y, total value
        'Zeroth order moments
        'sum(f)
        '   sum(fi,j)

        Dim Width As Integer
        Dim Height As Integer
        Dim i As Integer
        Dim j As Integer
        Dim Reg As Integer
        Dim Pix As Single
        Dim RM2 As Double

        ReDim Stats(NumRegions)

        Width = A.GetLength(0)
        Height = A.GetLength(1)

        For i = 0 To Width - 1
            For j = 0 To Height - 1
                Reg = Region(i, j)  ' Get Region Number
                If Reg > 0 Then
                    Pix = A(i, j)
                    Stats(Reg).Total += Pix ' Zeroth Order Moment
                    Stats(Reg).NumPix += 1
                    Stats(Reg).Xcen += Pix * i  ' First Order Moment
                    Stats(Reg).Ycen += Pix * j
                    Stats(Reg).Sx2 += Pix * i ^ 2 ' Second Order Moment
                    Stats(Reg).Sy2 += Pix * j ^ 2
                    Stats(Reg).Sxy += Pix * i * j
                End If
            Next j
        Next i

        For Reg = 1 To NumRegions
            Stats(Reg).Xcen = Stats(Reg).Xcen / Stats(Reg).Total
            Stats(Reg).Ycen = Stats(Reg).Ycen / Stats(Reg).Total
            ' These are intensity-weighted central second moments, the mean of i^2 minus the
            ' centroid squared. Example: two pixels of value 1 at i = 2 and 4 give Xcen = 3 and
            ' Sx2 = (4 + 16) / 2 - 9 = 1.
            Stats(Reg).Sx2 = Stats(Reg).Sx2 / Stats(Reg).Total - Stats(Reg).Xcen ^ 2
            Stats(Reg).Sy2 = Stats(Reg).Sy2 / Stats(Reg).Total - Stats(Reg).Ycen ^ 2
            Stats(Reg).Sxy = Stats(Reg).Sxy / Stats(Reg).Total - Stats(Reg).Xcen * Stats(Reg).Ycen
            RM2 = Stats(Reg).Sx2 + Stats(Reg).Sy2
            ' Rounding can make the sum slightly negative for a one-pixel region; that case gives
            ' RMS 0 instead of NaN.
            If RM2 >= 0.0 Then
                Stats(Reg).RMS = Math.Sqrt(RM2)
            Else
                Stats(Reg).RMS = 0  ' RMS Diameter of Image (Gaussian Equivalent)
            End If

        Next Reg

    End Sub

    Shared Sub FindNeighbors(ByRef Stats() As RegionStatsType, ByVal NumRegions As Integer)

        'Takes distance between one Region and every other
        Dim R As Integer
        Dim Dist As Double
        Dim R2 As Integer
        Dim MinDist As Double
        Dim NearestR As Integer

        'loops over every region, another for loop goes over every other region,
        'then it calculates a distance between them in both the x and y coordinates

        For R = 1 To NumRegions

            ' With a single region, Dist stays 1E30 and Nearest stays 0. The work grows as
            ' NumRegions squared.
            MinDist = 1.0E+30

            For R2 = 1 To NumRegions

                If R2 <> R Then

                    Dist = Math.Sqrt((Stats(R2).Xcen - Stats(R).Xcen) ^ 2 + (Stats(R2).Ycen - Stats(R).Ycen) ^ 2)
                    If Dist < MinDist Then
                        MinDist = Dist
                        NearestR = R2
                    End If

                End If

            Next R2

            Stats(R).Dist = MinDist
            Stats(R).Nearest = NearestR

        Next R

    End Sub

#End Region

#Region "Refine Centroids"

    Shared Function RefineCentroids(ByRef A(,) As Single, ByRef Stats() As RegionStatsType, ByVal NumRegions As Integer, ByVal FractionalDist As Double) As Boolean

        'For use with previously found regions
        'FractionalDist determines how far around the peak to look

        'returns true if all centroids were refined on screen
        'returns false if some were not - i.e. too close to edge of screen
        'tries to readjust weight centroids to eliminate systematic error
        ' when only bright pixels are used (a few percent error)

        Dim R2 As Integer
        Dim RX As Double
        Dim RY As Double
        Dim RMX As Double
        Dim RMY As Double
        Dim RMP As Double
        Dim RX1 As Integer
        Dim RX2 As Integer
        Dim RY1 As Integer
        Dim RY2 As Integer
        Dim I As Integer
        Dim J As Integer
        Dim R As Double
        Dim Value As Single
        Dim DGood As Boolean
        Dim Width As Integer
        Dim Height As Integer

        DGood = True

        Width = A.GetLength(0)
        Height = A.GetLength(1)

        For R2 = 1 To NumRegions

            RX = Stats(R2).Xcen
            RY = Stats(R2).Ycen
            ' The window radius is the distance to the nearest region times FractionalDist, with a
            ' one-pixel margin on the box. Example: Dist 20, FractionalDist 0.25 and Xcen 100.3
            ' give R = 5 and a box from 94 to 106.
            R = Stats(R2).Dist * FractionalDist
            RX1 = CInt(Math.Round(RX - R) - 1)
            RX2 = CInt(Math.Round(RX + R) + 1)
            RY1 = CInt(Math.Round(RY - R) - 1)
            RY2 = CInt(Math.Round(RY + R) + 1)

            ' A box touching the outer row or column ends the whole loop. This region and every
            ' later one keep their RegionStats centroids, and the function returns False. A lone
            ' region, whose Dist is 1E30, always ends it.
            If RX1 <= 0 Or RX2 >= Width - 1 Or RY1 <= 0 Or RY2 >= Height - 1 Then
                DGood = False
                Exit For
            End If

            RMP = 0
            RMX = 0
            RMY = 0

            For I = RX1 To RX2

                For J = RY1 To RY2
                    R = Math.Sqrt((I - RX) ^ 2 + (J - RY) ^ 2)

                    If R <= Stats(R2).Dist * FractionalDist Then

                        Value = A(I, J)
                        RMP = RMP + Value
                        RMX = RMX + Value * I
                        RMY = RMY + Value * J

                    End If

                Next J

            Next I

            ' All pixels in the circle are weighted, including those below the region threshold.
            Stats(R2).Xcen = RMX / RMP
            Stats(R2).Ycen = RMY / RMP

        Next R2
        RefineCentroids = DGood
    End Function

#End Region

#Region "FITS Format and Other Data"

    Private Shared Function GetFITSParms(ByRef Im As ImageType, ByRef ErrorStr As String) As Boolean

        ' Enter with Im Structure with Header array and NumHeader set
        ' Goes through all possible relevant FITS Key Words and enters their parms
        ' If there is a problem, returns False and sets ErrorStr

        Dim I As Integer
        With Im
            Dim KeyWord As String
            Dim ParmStr As String
            KeyWord = ""
            ParmStr = ""
            ErrorStr = ""
            ' Every field except Simple is reset before scanning, so values from a previous image
            ' cannot carry over. Simple keeps the caller's value when SIMPLE is absent.
            ' Temperature -1E30 marks it as not given.
            .BitsPerPix = 0
            .NAxis = 0
            .N1 = 0
            .N2 = 0
            .N3 = 0
            .BZero = 0
            .BScale = 1
            .Pedestal = 0
            .Bias = 0
            .ObjectStr = ""
            .DateObsStr = ""
            .HaveDateTime = False
            .JD = 0
            .JulianEpoch = 0
            .Exposure = 0
            .Temperature = -1.0E+30
            .XPixSize = 0
            .YPixSize = 0
            .XBinning = 1
            .YBinning = 1
            .XOriginSubFrame = 0
            .YOriginSubFrame = 0
            .EGain = 0
            .FocalLength = 0
            .AptDiam = 0
            .AptArea = 0
            .Filter = ""
            .RAStr = ""
            .DecStr = ""
            .ImageSizeX = 0
            .ImageSizeY = 0
            .PltScale = 0

            ' Cards are taken in order, so when a keyword repeats the last one wins. RA after
            ' OBJCTRA, or DATE after DATE-OBS, replaces the earlier value. A non-numeric value for
            ' a numeric keyword returns False, and the cards after it are not read.
            For I = 0 To .NumHeader - 1
                KeyWord = Trim(UCase(GetKeyWord(.Header(I), ParmStr)))

                If KeyWord = "SIMPLE" Then
                    If ParmStr = "T" Then .Simple = True
                    If ParmStr = "F" Then .Simple = False
                    If ParmStr <> "T" And ParmStr <> "F" Then
                        ErrorStr = "Nonvalid SIMPLE parameter"
                        Return False
                    End If
                End If

                If KeyWord = "BITPIX" Then
                    If IsNumeric(ParmStr) Then
                        .BitsPerPix = CInt(ParmStr)
                    Else
                        ErrorStr = "Non-numeric BITPIX parameter"
                        Return False
                    End If
                End If

                If KeyWord = "NAXIS" Then
                    If IsNumeric(ParmStr) Then
                        .NAxis = CInt(ParmStr)
                    Else
                        ErrorStr = "Non-numeric NAXIS parameter"
                        Return False
                    End If
                End If

                If KeyWord = "NAXIS1" Then
                    If IsNumeric(ParmStr) Then
                        .N1 = CInt(ParmStr)
                    Else
                        ErrorStr = "Non-numeric NAXIS1 parameter"
                        Return False
                    End If
                End If

                If KeyWord = "NAXIS2" Then
                    If IsNumeric(ParmStr) Then
                        .N2 = CInt(ParmStr)
                    Else
                        ErrorStr = "Non-numeric NAXIS2 parameter"
                        Return False
                    End If
                End If

                If KeyWord = "NAXIS3" Then
                    If IsNumeric(ParmStr) Then
                        .N3 = CInt(ParmStr)
                    Else
                        ErrorStr = "Non-numeric NAXIS3 parameter"
                        Return False
                    End If
                End If

                If KeyWord = "BZERO" Then
                    If IsNumeric(ParmStr) Then
                        .BZero = CDbl(ParmStr)
                    Else
                        ErrorStr = "Non-numeric BZERO parameter"
                        Return False
                    End If
                End If

                If KeyWord = "BSCALE" Then
                    If IsNumeric(ParmStr) Then
                        .BScale = CDbl(ParmStr)
                    Else
                        ErrorStr = "Non-numeric BSCALE parameter"
                        Return False
                    End If
                End If

                If KeyWord = "PEDESTAL" Then
                    If IsNumeric(ParmStr) Then
                        .Pedestal = CDbl(ParmStr)
                    Else
                        ErrorStr = "Non-numeric PEDESTAL parameter"
                        Return False
                    End If
                End If

                If KeyWord = "BIAS" Then
                    If IsNumeric(ParmStr) Then
                        .Bias = CDbl(ParmStr)
                    Else
                        ErrorStr = "Non-numeric BIAS parameter"
                        Return False
                    End If
                End If

                If KeyWord = "OBJECT" Then
                    .ObjectStr = ParmStr
                End If

                If KeyWord = "DATE-OBS" Or KeyWord = "DATE" Then   '  use both
                    .DateObsStr = ParmStr

                    ' JD and JulianEpoch are set whether or not the date parsed; check
                    ' HaveDateTime before using them.
                    .HaveDateTime = StringLib.StrToDateTime(.DateObsStr, .UT)

                    .JD = TimeLib.JD(.UT)
                    .JulianEpoch = TimeLib.JulianEpoch(.JD)

                End If

                If KeyWord = "EXPTIME" Then
                    If IsNumeric(ParmStr) Then
                        .Exposure = CDbl(ParmStr)
                    Else
                        ErrorStr = "Non-numeric EXPTIME parameter"
                        Return False
                    End If
                End If

                If KeyWord = "CCD-TEMP" Then
                    If IsNumeric(ParmStr) Then
                        .Temperature = CDbl(ParmStr)
                    Else
                        ErrorStr = "Non-numeric CCD-TEMP parameter"
                        Return False
                    End If
                End If

                If KeyWord = "PLTSCALE" Then
                    If IsNumeric(ParmStr) Then
                        .PltScale = CDbl(ParmStr)
                    Else
                        ErrorStr = "Non-numeric PLTSCALE parameter"
                        Return False
                    End If
                End If

                If KeyWord = "XPIXSZ" Or KeyWord = "XPIXELSZ" Then
                    If IsNumeric(ParmStr) Then
                        .XPixSize = CDbl(ParmStr)
                    Else
                        ErrorStr = "Non-numeric XPIXSZ parameter"
                        Return False
                    End If
                End If

                If KeyWord = "YPIXSZ" Or KeyWord = "YPIXELSZ" Then
                    If IsNumeric(ParmStr) Then
                        .YPixSize = CDbl(ParmStr)
                    Else
                        ErrorStr = "Non-numeric YPIXSZ parameter"
                        Return False
                    End If
                End If

                If KeyWord = "XBINNING" Then
                    If IsNumeric(ParmStr) Then
                        ' Binning and subframe origin go through CDbl, so decimal text such as 2.0
                        ' is accepted and then rounded to the nearest integer.
                        .XBinning = CInt(CDbl(ParmStr))
                    Else
                        ErrorStr = "Non-numeric XBINNING parameter"
                        Return False
                    End If
                End If
                If KeyWord = "YBINNING" Then
                    If IsNumeric(ParmStr) Then
                        .YBinning = CInt(CDbl(ParmStr))
                    Else
                        ErrorStr = "Non-numeric YBINNING parameter"
                        Return False
                    End If
                End If

                If KeyWord = "XORGSUBF" Then
                    If IsNumeric(ParmStr) Then
                        .XOriginSubFrame = CInt(CDbl(ParmStr))
                    Else
                        ErrorStr = "Non-numeric XORGSUBF parameter"
                        Return False
                    End If
                End If

                If KeyWord = "YORGSUBF" Then
                    If IsNumeric(ParmStr) Then
                        .YOriginSubFrame = CInt(CDbl(ParmStr))
                    Else
                        ErrorStr = "Non-numeric YORGSUBF parameter"
                        Return False
                    End If
                End If

                If KeyWord = "EGAIN" Then
                    If IsNumeric(ParmStr) Then
                        .EGain = CDbl(ParmStr)
                    Else
                        ErrorStr = "Non-numeric EGAIN parameter"
                        Return False
                    End If
                End If

                If KeyWord = "FOCALLEN" Then
                    If IsNumeric(ParmStr) Then
                        .FocalLength = CDbl(ParmStr)
                    Else
                        ErrorStr = "Non-numeric FOCALLEN parameter"
                        Return False
                    End If
                End If

                If KeyWord = "APTDIA" Then
                    If IsNumeric(ParmStr) Then
                        .AptDiam = CDbl(ParmStr)
                    Else
                        ErrorStr = "Non-numeric APTDIA parameter"
                        Return False
                    End If
                End If

                If KeyWord = "APTAREA" Then
                    If IsNumeric(ParmStr) Then
                        .AptArea = CDbl(ParmStr)
                    Else
                        ErrorStr = "Non-numeric APTAREA parameter"
                        Return False
                    End If
                End If

                If KeyWord = "FILTER" Then
                    .Filter = ParmStr
                End If

                If KeyWord = "OBJCTRA" Then ' old format?
                    .RAStr = ParmStr    ' FITS format
                End If

                If KeyWord = "OBJCTDEC" Then
                    .DecStr = ParmStr
                End If

                If KeyWord = "RA" Then ' TheSky format
                    .RAStr = ParmStr    ' FITS format
                End If

                If KeyWord = "DEC" Then
                    .DecStr = ParmStr
                End If

                If KeyWord = "IMAGESZX" Then
                    If IsNumeric(ParmStr) Then
                        .ImageSizeX = CDbl(ParmStr)
                    Else
                        ErrorStr = "Non-numeric IMAGESZX parameter"
                        Return False
                    End If
                End If

                If KeyWord = "IMAGESZY" Then
                    If IsNumeric(ParmStr) Then
                        .ImageSizeY = CDbl(ParmStr)
                    Else
                        ErrorStr = "Non-numeric IMAGESZY parameter"
                        Return False
                    End If
                End If

            Next I

            'Make some derived quantities

            If .ImageSizeX = 0 Or .ImageSizeY = 0 Then
                ' Both sizes are recomputed only when one of them is missing. The focal-length
                ' form is used when focal length and both pixel sizes are positive, and the
                ' plate-scale form only otherwise.
                If .FocalLength > 0 And .XPixSize > 0 And .YPixSize > 0 Then
                    .ImageSizeX = 3.4377467707849396 * .XPixSize * .N1 / .FocalLength '   ImageSize
                    .ImageSizeY = 3.4377467707849396 * .YPixSize * .N2 / .FocalLength '   ImageSize
                Else
                    If .XPixSize > 0 And .YPixSize > 0 And .PltScale > 0 Then
                        .ImageSizeX = .XPixSize * .N1 * .PltScale / 60000 ' Size in degrees
                        .ImageSizeY = .YPixSize * .N2 * .PltScale / 60000 ' Size in degrees

                    End If
                End If
            End If

            ' RARad and DecRad are recomputed from the strings on every call.
            .RARad = StringLib.StrToRARad(.RAStr)
            .DecRad = StringLib.StrToDecRad(.DecStr)

        End With

        Return True

    End Function

    ''' <summary>
    ''' A card with "=" is split at its first "="; a card without one uses fixed columns, with the
    ''' keyword in 1 to 8 and the value from 10. Everything from the first "/" in the value on is
    ''' dropped, except inside a quoted string value, which is returned without its quotes, so
    ''' OBJECT = 'M42' gives ParmStr M42.
    ''' </summary>
    Private Shared Function GetKeyWord(ByRef S As String, ByRef ParmStr As String) As String
        ' Enter with string, takes first 8 characters and returns key word
        ' Also returns up to 9th
        ' character to the last nonblank ( or nonslash?)

        Dim KeyWord As String
        Dim I As Integer

        I = InStr(S, "=")
        If I > 0 Then
            KeyWord = UCase(Trim(StringLib.Extract(S, 1, I - 1)))
            ParmStr = Trim(StringLib.Extract(S, I + 1, 80))
        Else
            KeyWord = UCase(Trim(StringLib.Extract(S, 1, 8)))
            ParmStr = Trim(StringLib.Extract(S, 10, 80))
        End If

        If Left(ParmStr, 1) = "'" Then ParmStr = Trim(Split(ParmStr, "'")(1)) : Return KeyWord
        I = InStr(ParmStr, "/")
        If I > 0 Then
            ParmStr = Trim(StringLib.Extract(ParmStr, 1, I - 1)) 'Trim 03FEB2016
        End If
        Return KeyWord
    End Function

    Shared Sub KillImage(ByRef Im As ImageType)
        ReDim Im.Data(0, 0)
        ReDim Im.DataMP(0, 0, 0)
        ReDim Im.Header(0)
    End Sub

    ''' <summary>
    ''' Im's arrays are reset first, so a failed read leaves Data and DataMP as 1 x 1.
    ''' </summary>
    Shared Function ReadFITS(ByVal FullFileName As String, ByRef Im As ImageType, Optional ByRef PB As PictureBox = Nothing) As Boolean

        ' Reads FITS files

        Dim B1 As Byte
        Dim B2 As Byte
        Dim B3 As Byte
        Dim B4 As Byte

        Dim NC As Char() = New Char(3000) {}
        Dim ErrorStr As String
        Dim HeaderS() As String = New String(3000) {}
        Dim HC As String
        Dim I As Integer
        Dim J As Integer
        Dim Key As String
        Dim NChar As Integer = 80
        Key = ""
        Dim HS As Integer
        Dim ParmStr As String = ""
        ErrorStr = ""

        ReDim Im.Data(0, 0)
        ReDim Im.DataMP(0, 0, 0)
        ReDim Im.Header(0)

        Dim BReader As System.IO.BinaryReader
        Dim K As Integer
        Dim X As Double

        If System.IO.File.Exists(FullFileName) Then
            BReader = New IO.BinaryReader(System.IO.File.Open(FullFileName, IO.FileMode.Open))

            ' Get and process FITS Header
            HS = 0

            'Get Header Data

            Do While UCase(Key) <> "END"
                ' Header cards are 80 characters each. K counts characters within the current
                ' 2880-byte block and wraps to 0 at each full block, so after END it holds the
                ' used part of the last block. The END card itself is kept in Header.
                NC = BReader.ReadChars(NChar)
                K += NChar ' Added 3/24/13
                If K >= 2880 Then K = 0
                HC = New String(NC)

                ' Put it into the Header String Array
                HeaderS(HS) = HC
                HS += 1

                ' if it isn't the end keep going

                Key = GetKeyWord(HC, ParmStr)

                ' This is the capacity of HeaderS; a header reaching 3000 cards is refused.
                If HS = 3000 Then
                    MsgBox("Unable to read FITS file, FITS Header exceeds 3000 lines")
                    BReader.Close()
                    Return False
                End If
            Loop

            ' Skips the rest of the last header block so the stream sits at the first data byte.
            ' Example: a 10-card header leaves K = 800 and reads 2080 more characters. A 36-card
            ' header leaves K = 0 and reads nothing.
            If K > 0 Then NC = BReader.ReadChars(2880 - K) ' Added 3/24/13

            ReDim Im.Header(HS)
            Im.NumHeader = HS
            For I = 0 To HS - 1
                Im.Header(I) = HeaderS(I)
            Next I

            'Now decode the header for those parameters that we can derive from it

            If Not GetFITSParms(Im, ErrorStr) Then
                MsgBox("An error occurred reading one of the FITS parameters. Unable to open image.")
                BReader.Close()
                Return False
            End If

            If Im.Simple = False Then
                MsgBox("Simple = false")
                BReader.Close()
                Return False
            End If

            ' Only these BITPIX values have a read loop below.
            If Im.BitsPerPix <> 8 And Im.BitsPerPix <> 16 And Im.BitsPerPix <> -32 And Im.BitsPerPix <> 32 Then
                MsgBox("BitsPerPix = " & Im.BitsPerPix & " is not supported")
                BReader.Close()
                Return False
            End If

            'Get the data
            If Im.N3 = 0 Then Im.N3 = 1 ' Some stupid software doesn't output NAXIS3 if monochrome

            ' This is computed in Double so large dimensions cannot overflow Integer; 4000 x 3000
            ' x 3 at 16 bits is 72,000,000 bytes. N3 = 0 was turned into 1 just above. The check
            ' runs before any array is allocated, so a header that claims more pixels than the
            ' file holds is refused.
            Dim DataBytes As Double = CDbl(Im.N1) * CDbl(Im.N2) * CDbl(Im.N3) * (Math.Abs(Im.BitsPerPix) \ 8)
            Dim RemainingBytes As Long = BReader.BaseStream.Length - BReader.BaseStream.Position
            If Im.N1 < 0 Or Im.N2 < 0 Or Im.N3 < 1 OrElse DataBytes > RemainingBytes Then
                MsgBox("Unable to read FITS file, image dimensions do not match the file size")
                BReader.Close()
                Return False
            End If

            ' More than one plane goes to DataMP with per-plane limits, and one plane goes to
            ' Data. The other array stays 1 x 1 from the reset at the top. Limits start at +/-1E30
            ' so the first pixel sets them.
            If Im.N3 > 1 Then
                ReDim Im.DataMP(Im.N1 - 1, Im.N2 - 1, Im.N3 - 1)
                ReDim Im.DataMPMin(Im.N3 - 1)
                ReDim Im.DataMPMax(Im.N3 - 1)
                For I = 0 To Im.N3 - 1
                    Im.DataMPMin(I) = 1.0E+30
                    Im.DataMPMax(I) = -1.0E+30
                Next I
            Else
                ReDim Im.Data(Im.N1 - 1, Im.N2 - 1)
                Im.DataMin = 1.0E+30
                Im.DataMax = -1.0E+30
            End If

            If (Im.BitsPerPix = 16) Then

                For K = 0 To Im.N3 - 1

                    For J = 0 To Im.N2 - 1

                        For I = 0 To Im.N1 - 1

                            B1 = BReader.ReadByte() ' MSB
                            B2 = BReader.ReadByte() ' LSB

                            X = B1

                            ' Added 3/22/13

                            ' Fix for bug in ST-7 Software that doesn't add proper sign

                            If X >= 128 Then X -= 256

                            ' Example with BZero 32768: bytes 128, 100 give X = 128 - 256 = -128,
                            ' then 32768 + 256 * -128 + 100 = 100. Bytes 127, 255 give 65535. With
                            ' BZero 0 the same bytes 255, 255 give -1, as 16-bit FITS data is
                            ' signed whatever the BZero. BScale is not applied to 16 or 8 bit data.
                            X = Im.BZero + 256 * X + B2

                            If Im.N3 > 1 Then
                                Im.DataMP(I, J, K) = X
                                Im.DataMPMin(K) = Math.Min(Im.DataMPMin(K), X)
                                Im.DataMPMax(K) = Math.Max(Im.DataMPMax(K), X)
                            Else
                                Im.Data(I, J) = X
                                Im.DataMin = Math.Min(Im.DataMin, X)
                                Im.DataMax = Math.Max(Im.DataMax, X)
                            End If
                        Next I

                        If Not IsNothing(PB) Then
                            If J Mod 10 = 0 Then
                                ' This is the percent complete across all planes, refreshed every
                                ' tenth row. With N3 = 3, plane K = 1 and J half way through, it
                                ' gives 100 * 1.5 / 3 = 50.
                                Progress(PB, 100 * (K + J / Im.N2) / Im.N3)
                            End If
                        End If

                    Next J

                Next K

            End If

            If Im.BitsPerPix = 8 Then

                For K = 0 To Im.N3 - 1

                    For J = 0 To Im.N2 - 1

                        For I = 0 To Im.N1 - 1

                            X = BReader.ReadByte() ' 1 Byte
                            X = Im.BZero + X

                            If Im.N3 > 1 Then
                                Im.DataMP(I, J, K) = X
                                Im.DataMPMin(K) = Math.Min(Im.DataMPMin(K), X)
                                Im.DataMPMax(K) = Math.Max(Im.DataMPMax(K), X)
                            Else
                                Im.Data(I, J) = X
                                Im.DataMin = Math.Min(Im.DataMin, X)
                                Im.DataMax = Math.Max(Im.DataMax, X)
                            End If
                        Next I

                        If Not IsNothing(PB) Then
                            If J Mod 10 = 0 Then
                                Progress(PB, 100 * (K + J / Im.N2) / Im.N3)
                            End If
                        End If

                    Next J

                Next K

            End If

            Dim SArr(3) As Byte


            If Im.BitsPerPix = -32 Then ' Floating Point

                For K = 0 To Im.N3 - 1

                    For J = 0 To Im.N2 - 1

                        For I = 0 To Im.N1 - 1

                            ' FITS floats are big-endian. Filling SArr from index 3 down gives the
                            ' little-endian order BitConverter expects on this platform.
                            SArr(3) = BReader.ReadByte() ' Msb
                            SArr(2) = BReader.ReadByte()
                            SArr(1) = BReader.ReadByte()
                            SArr(0) = BReader.ReadByte() ' Lsb

                            X = BitConverter.ToSingle(SArr, 0)
                            X = X * Im.BScale + Im.BZero

                            If Im.N3 > 1 Then
                                Im.DataMP(I, J, K) = X
                                Im.DataMPMin(K) = Math.Min(Im.DataMPMin(K), X)
                                Im.DataMPMax(K) = Math.Max(Im.DataMPMax(K), X)
                            Else
                                Im.Data(I, J) = X
                                Im.DataMin = Math.Min(Im.DataMin, X)
                                Im.DataMax = Math.Max(Im.DataMax, X)
                            End If
                        Next I

                        If Not IsNothing(PB) Then
                            If J Mod 10 = 0 Then
                                Progress(PB, 100 * (K + J / Im.N2) / Im.N3)
                            End If
                        End If

                    Next J

                Next K

            End If

            If Im.BitsPerPix = 32 Then ' Integers in twos complement

                For K = 0 To Im.N3 - 1

                    For J = 0 To Im.N2 - 1

                        For I = 0 To Im.N1 - 1

                            B1 = BReader.ReadByte() ' Msb
                            B2 = BReader.ReadByte()
                            B3 = BReader.ReadByte()
                            B4 = BReader.ReadByte() ' Lsb

                            ' The big-endian two's complement value is built in Double so no step
                            ' can overflow. A first byte of 128 or more makes it negative. Data is
                            ' Single, so results beyond 16,777,216 in magnitude lose their lowest
                            ' digits.
                            X = B1
                            If X >= 128 Then X -= 256
                            X = (X * 256 + B2) * 256
                            X = (X + B3) * 256
                            X = X + B4
                            X = Im.BZero + Im.BScale * X

                            If Im.N3 > 1 Then
                                Im.DataMP(I, J, K) = X
                                Im.DataMPMin(K) = Math.Min(Im.DataMPMin(K), X)
                                Im.DataMPMax(K) = Math.Max(Im.DataMPMax(K), X)
                            Else

                                Im.Data(I, J) = X
                                Im.DataMin = Math.Min(Im.DataMin, X)
                                Im.DataMax = Math.Max(Im.DataMax, X)
                            End If
                        Next I

                        If Not IsNothing(PB) Then
                            If J Mod 10 = 0 Then
                                Progress(PB, 100 * (K + J / Im.N2) / Im.N3)
                            End If
                        End If

                    Next J

                Next K

            End If

            If Not IsNothing(PB) Then
                Progress(PB, 0)
            End If
            BReader.Close()
            Return True

        Else
            MsgBox("Unable to open FITS file")
            Return False
        End If

    End Function

    Shared Sub GetMonochrome(ByRef Im As ImageType)

        Dim I As Integer
        Dim J As Integer
        Dim K As Integer
        Dim Sum As Double
        Dim Pix As Double

        If Im.N3 = 1 Then Exit Sub ' Nothing to do here

        ReDim Im.Data(Im.N1 - 1, Im.N2 - 1)

        Im.DataMin = 1.0E+30
        Im.DataMax = -1.0E+30

        For I = 0 To Im.N1 - 1
            For J = 0 To Im.N2 - 1
                Sum = 0
                For K = 0 To Im.N3 - 1
                    Sum = Sum + Im.DataMP(I, J, K)
                Next K
                ' This is a plain average of the planes; R 90, G 120 and B 150 give 120.
                Pix = Sum / Im.N3
                Im.Data(I, J) = Pix
                Im.DataMin = Math.Min(Im.DataMin, Pix)
                Im.DataMax = Math.Max(Im.DataMax, Pix)
            Next J
        Next I

    End Sub

    Shared Sub GetHistogramAuto(ByRef Im As ImageType)
        ' NBins is the number of bins it'll use to put data points
        'The wider the range the higher the number of bins should be
        'there is 100 pix minimum for this range of bins it'll use.
        Dim NumPix As Integer
        Dim Bins As Integer
        Dim Inc As Integer

        NumPix = Im.N1 * Im.N2
        If NumPix < 100 Then
            'not enough data to update the histogram
            Exit Sub
        Else
            ' This gives about 30 pixels per bin, kept within 100 to 10000; 640 x 480 = 307200
            ' pixels gives 10240, capped to 10000. Images above 2,000,000 pixels are sampled every
            ' 2nd pixel, and above 6,000,000 every 3rd. DataMin and DataMax are used as they
            ' stand, so they must be current.
            Bins = CInt(NumPix / 30)
            If Bins > 10000 Then Bins = 10000
            If Bins < 100 Then Bins = 100
            Inc = 1
            If NumPix > 2000000 Then Inc = 2
            If NumPix > 6000000 Then Inc = 3
            GetHistogram(Im, Bins, Im.DataMin, Im.DataMax, Inc)
        End If

    End Sub

    ''' <summary>
    ''' The histogram counts every Inc-th pixel in both directions of Data only, so a multi-plane
    ''' image needs GetMonochrome first. Min = Max leaves the previous histogram untouched.
    ''' </summary>
    Shared Sub GetHistogram(ByRef Im As ImageType, Optional ByVal NBins As Integer = 65536, Optional ByVal Min As Double = 0, Optional ByVal Max As Double = 65536, Optional ByVal Inc As Integer = 1)
        Dim I As Integer
        Dim J As Integer
        Dim Y As Double
        Dim B As Double
        Dim P As Double
        If Min = Max Then Exit Sub
        ReDim Im.Histogram(NBins)

        Im.HistogramMin = Min
        Im.HistogramMax = Max
        Im.NBins = NBins
        Im.HistogramTotal = 0

        For I = 0 To Im.N1 - 1 Step Inc
            For J = 0 To Im.N2 - 1 Step Inc
                P = Im.Data(I, J)
                Y = (P - Min) / (Max - Min)
                B = Y * NBins
                ' Values are rounded to the nearest bin, halves to even, and values outside Min to
                ' Max land in the first or last bin. Example: Min 0, Max 1000, 100 bins: 505 gives
                ' 50.5 and bin 50, and 2000 goes to bin 99. The array is sized NBins + 1, but bin
                ' NBins is never filled.
                B = Math.Round(B)
                If B < 0 Then B = 0
                If B > NBins - 1 Then B = NBins - 1
                Im.Histogram(CInt(B)) += 1
                ' HistogramTotal counts only the sampled pixels, so percentages in
                ' GetHistogramLevels stay consistent when Inc > 1.
                Im.HistogramTotal += 1
            Next J
        Next I
        Im.HaveHistogram = True

    End Sub

    Shared Sub SetHistogramLevels(ByRef Im As ImageType, ByVal P1 As Double, ByVal P2 As Double)

        Dim BL As Double
        Dim WL As Double

        GetHistogramLevels(Im, P1, P2, BL, WL)
        Im.BL = BL
        Im.WL = WL
        Im.HaveLevels = True
    End Sub

    ''' <summary>
    ''' Without a histogram, BL and WL are returned unchanged.
    ''' </summary>
    Shared Sub GetHistogramLevels(ByRef Im As ImageType, ByVal P1 As Double, ByVal P2 As Double, ByRef BL As Double, ByRef WL As Double)

        ' P1 is percent of pixels to have black
        ' P2 is percent to be white or brighter
        ' BL is black level for this image, WL is white

        ' Use entire histogram for each color component
        ' This also assumes that DataMin is 0.
        ' If this isn't True, then add
        '   BL = BL + DataMin  and  WL = WL + DataMin

        If Im.HaveHistogram = False Then
            Exit Sub
        End If

        Dim Pct As Single
        Dim T As Long
        Dim NTot As Single

        'this function is used to find the upper and lower bounds of our data
        'while maintaining a good fraction of useful information.

        ' Lower Values - search from Bottom of Histogram

        T = -1
        NTot = 0
        Pct = 0

        ' BL is the first bin where the count from the bottom reaches P1 percent. With P1 = 0 the
        ' loop never runs and T stays -1, so BL comes out one bin width below HistogramMin.
        While Pct < P1 / 100 And T < Im.NBins - 1
            T += 1
            NTot += Im.Histogram(CInt(T))
            Pct = NTot / Im.HistogramTotal
        End While

        BL = T

        ' Upper Values - search from Top of Histogram

        T = Im.NBins
        NTot = 0
        Pct = 0

        ' This counts down from the top until (100 - P2) percent is reached, so P2 = 99.5 puts WL
        ' where the brightest 0.5 percent begins.
        While Pct < (100 - P2) / 100 And T > 0
            T -= 1
            NTot += Im.Histogram(CInt(T))
            Pct = NTot / Im.HistogramTotal
        End While

        WL = T

        ' Converts a bin index back to data units. With HistogramMin 0, HistogramMax 999 and 1000
        ' bins, bin 250 gives 250.
        BL = Im.HistogramMin + BL * (Im.HistogramMax - Im.HistogramMin) / (Im.NBins - 1)
        WL = Im.HistogramMin + WL * (Im.HistogramMax - Im.HistogramMin) / (Im.NBins - 1)

    End Sub

    Shared Sub Progress(ByRef PB As PictureBox, ByVal Progress As Double)
        '   Progress is from 0.00 - 100.00 e.g. 43.5

        Dim bb As New SolidBrush(Color.Blue)
        Dim B As Bitmap
        Dim G As Graphics
        Dim MX As Integer
        Dim MY As Integer
        Dim IX As Integer

        B = New Bitmap(PB.Width, PB.Height)
        G = Graphics.FromImage(B)
        MX = PB.Width
        MY = PB.Height

        ' IX determines length of status bar rectangle

        IX = CInt(MX * (Progress / 100))

        G.Dispose()
        G = Graphics.FromImage(B)
        ' A Progress of 0 gives a rectangle of negative width, which draws nothing, so the bar is
        ' cleared.
        G.FillRectangle(bb, 0, 0, IX - 1, MY - 1)
        G.Dispose()
        bb.Dispose()

        ' The bar drawn last time is released as this one replaces it.
        If PB.Image IsNot Nothing Then PB.Image.Dispose()
        PB.Image = B

    End Sub

    ''' <summary>
    ''' The position is rounded before testing, so X = -0.4 counts as inside and X = N1 - 0.4 does
    ''' not.
    ''' </summary>
    Shared Function IsInside(ByRef Im As ImageType, ByVal Pos As MathLib.Vect2) As Boolean

        'This function check if position after rounding is inside the picture
        'if so it returns true otherwise false
        If (Math.Round(Pos.X) >= 0 And Math.Round(Pos.X) < Im.N1) And (Math.Round(Pos.Y) >= 0 And Math.Round(Pos.Y) < Im.N2) Then Return True
        Return False
    End Function

    Shared Function IsInside(ByRef Im As ImageType, ByVal X As Double, ByVal Y As Double) As Boolean

        'This function check if position after rounding is inside the picture
        'if so it returns true otherwise false
        If (Math.Round(X) >= 0 And Math.Round(X) < Im.N1) And (Math.Round(Y) >= 0 And Math.Round(Y) < Im.N2) Then Return True
        Return False
    End Function
    Shared Function IsInside(ByRef Im As ImageType, ByVal X As Integer, ByVal Y As Integer) As Boolean

        'This function check if position is inside the picture
        'if so it returns true otherwise false
        If (X >= 0 And X < Im.N1) And (Y >= 0 And Y < Im.N2) Then Return True
        Return False
    End Function

#End Region

#Region "Image Analysis"

    Shared Sub SetAutoLevels(ByRef ImageData As ImageType, ByVal StretchLo As Double, ByVal StretchHi As Double)
        'Pulls the upper and lower levels in from the edges of the histogram to sharpen the image

        Dim BL As Double
        Dim WL As Double
        Dim Slope As Long

        GetHistogramLevels(ImageData, 20, 80, BL, WL)

        ' The levels start from the 20th and 80th percentiles and widen by multiples of their
        ' spread, clamped to the histogram range. Slope is a Long, so the spread is rounded to
        ' whole units. Example: BL 1000, WL 1400, StretchLo 0.5 and StretchHi 2 give 800 and 2200.
        Slope = WL - BL
        BL = BL - StretchLo * Slope
        If BL < ImageData.HistogramMin Then BL = ImageData.HistogramMin
        ImageData.BL = BL
        WL = WL + StretchHi * Slope
        If WL > ImageData.HistogramMax Then WL = ImageData.HistogramMax

        ImageData.WL = WL
        ImageData.HaveLevels = True
    End Sub

    Shared Sub MinMax(ByRef ImageData As ImageType)
        'Max and min pixel values

        'sets image data min and max values for intensity

        Dim min As Double
        Dim Max As Double
        Dim I As Integer
        Dim J As Integer
        Dim A As Double

        min = 1.0E+30
        Max = -1.0E+30
        For I = 0 To ImageData.N1 - 1
            For J = 0 To ImageData.N2 - 1
                A = ImageData.Data(I, J)
                min = Math.Min(min, A)
                Max = Math.Max(Max, A)
            Next J
        Next I
        ImageData.DataMin = min
        ImageData.DataMax = Max

    End Sub

    ''' <summary>
    ''' This is a median of the centre pixel and its four side neighbours. The outer border of Im1
    ''' stays 0 and is left out of DataMin and DataMax.
    ''' </summary>
    Shared Sub Median5(ByRef Im0 As ImageType, ByRef Im1 As ImageType)

        'Has not been quite debugged
        'Related to noise filter
        'Separate behind and in-front values to get the actual signal

        Dim I As Integer
        Dim J As Integer

        'z above and below, x to the left and right, y for value in the center
        Dim Zabove As Double
        Dim Zbelow As Double
        Dim Xleft As Double
        Dim Xright As Double
        Dim Yval As Double

        Dim W As Double
        Dim IL As Integer
        Dim JL As Integer
        Dim Max As Double
        Dim min As Double


        IL = Im0.N1
        JL = Im0.N2

        Im1.N1 = IL
        Im1.N2 = JL

        ReDim Im1.Data(IL - 1, JL - 1)

        Max = -1.0E+30
        min = 1.0E+30

        For I = 1 To IL - 2
            For J = 1 To JL - 2

                Zbelow = Im0.Data(I - 1, J)
                Zabove = Im0.Data(I + 1, J)
                Xleft = Im0.Data(I, J - 1)
                Xright = Im0.Data(I, J + 1)
                Yval = Im0.Data(I, J)

                ' Sort these values

                If Zbelow > Zabove Then W = Zbelow : Zbelow = Zabove : Zabove = W
                If Xright > Yval Then W = Xright : Xright = Yval : Yval = W
                If Zbelow > Xright Then W = Zbelow : Zbelow = Xright : Xright = W
                If Zabove > Yval Then W = Zabove : Zabove = Yval : Yval = W
                If Zabove > Xleft Then W = Zabove : Zabove = Xleft : Xleft = W
                If Xleft > Xright Then W = Xleft : Xleft = Xright : Xright = W
                If Zabove > Xleft Then W = Zabove : Zabove = Xleft : Xleft = W

                ' After the seven exchanges, Xleft is taken as the median of the five values.
                Im1.Data(I, J) = CSng(Xleft)

                ' Count out min and Max values
                Max = Math.Max(Max, Xleft)
                min = Math.Min(min, Xleft)
            Next J
        Next I

        Im1.DataMax = Max
        Im1.DataMin = min

    End Sub


    Shared Function DarkSubtract(ByRef Im0 As ImageType, ByRef Dark As ImageType) As Boolean
        Dim I As Integer
        Dim J As Integer
        Dim IL As Integer
        Dim IL2 As Integer
        Dim JL As Integer
        Dim JL2 As Integer
        Dim Max As Double
        Dim min As Double

        IL = Im0.N1
        JL = Im0.N2
        IL2 = Dark.N1
        JL2 = Dark.N2
        ' A size mismatch returns False before Im0 is touched. Otherwise Im0 is changed in place
        ' and its limits recomputed.
        If IL <> IL2 Or JL <> JL2 Then Return False

        Max = -1.0E+30
        min = 1.0E+30

        'subtract dark image data from original image data
        For I = 0 To IL - 1
            For J = 0 To JL - 1
                Im0.Data(I, J) = Im0.Data(I, J) - Dark.Data(I, J)

                Max = Math.Max(Max, Im0.Data(I, J))
                min = Math.Min(min, Im0.Data(I, J))
            Next J
        Next I
        Im0.DataMax = Max
        Im0.DataMin = min
        Return True
    End Function

    Shared Function FlatDivide(ByRef Im0 As ImageType, ByRef Flat As ImageType) As Boolean
        Dim I As Integer
        Dim J As Integer
        Dim IL As Integer
        Dim IL2 As Integer
        Dim JL As Integer
        Dim JL2 As Integer
        Dim Max As Double
        Dim min As Double

        IL = Im0.N1
        JL = Im0.N2
        IL2 = Flat.N1
        JL2 = Flat.N2
        If IL <> IL2 Or JL <> JL2 Then Return False

        Max = -1.0E+30
        min = 1.0E+30

        For I = 0 To IL - 1
            For J = 0 To JL - 1
                ' A flat from FlatNormalize has a 0.2 floor, so no pixel grows more than fivefold;
                ' 1000 over 0.8 gives 1250.
                Im0.Data(I, J) = Im0.Data(I, J) / Flat.Data(I, J)
                Max = Math.Max(Max, Im0.Data(I, J))
                min = Math.Min(min, Im0.Data(I, J))
            Next J
        Next I
        Im0.DataMax = Max
        Im0.DataMin = min
        Return True

    End Function

    Shared Sub FlatNormalize(ByRef Flat As ImageType)

        Dim Ave As Double
        Dim I As Integer
        Dim J As Integer
        Dim IL As Integer
        Dim JL As Integer
        Dim Max As Double
        Dim min As Double
        Dim N As Double
        Dim X As Double

        IL = Flat.N1
        JL = Flat.N2

        Max = -1.0E+30
        min = 1.0E+30

        'calculates the average of the pixels

        Ave = 0
        N = 0
        For I = 0 To IL - 1
            For J = 0 To JL - 1
                Ave += Flat.Data(I, J)
                N += 1
            Next J
        Next I

        Ave /= N

        'divides the pixels by average of all pixels

        For I = 0 To IL - 1
            For J = 0 To JL - 1
                X = Flat.Data(I, J) / Ave
                ' This scales the flat to mean 1 and floors it at 0.2. The mean is taken before
                ' flooring.
                If X > 0.2 Then
                    Flat.Data(I, J) = CSng(X)
                Else
                    Flat.Data(I, J) = 0.2 'sets the minimum to 0.2
                End If
                Max = Math.Max(Max, Flat.Data(I, J))
                min = Math.Min(min, Flat.Data(I, J))
            Next J
        Next I

        Flat.DataMax = Max
        Flat.DataMin = min

    End Sub

    Shared Sub Median3X3(ByRef Im0 As ImageType, ByRef Im1 As ImageType)

        ' 3 x 3 Median
        Dim V(9 - 1) As Double
        Dim IL As Integer
        Dim JL As Integer
        Dim I As Integer
        Dim J As Integer
        Dim Max As Double
        Dim min As Double

        IL = Im0.N1
        JL = Im0.N2

        Im1.N1 = IL
        Im1.N2 = JL

        ReDim Im1.Data(IL - 1, JL - 1)

        Max = -1.0E+30
        min = 1.0E+30

        For I = 1 To IL - 2
            For J = 1 To JL - 2
                V(0) = Im0.Data(I - 1, J)
                V(1) = Im0.Data(I + 1, J)
                V(2) = Im0.Data(I, J - 1)
                V(3) = Im0.Data(I, J + 1)
                V(4) = Im0.Data(I, J)
                V(5) = Im0.Data(I - 1, J - 1)
                V(6) = Im0.Data(I + 1, J - 1)
                V(7) = Im0.Data(I - 1, J + 1)
                V(8) = Im0.Data(I + 1, J + 1)

                MathLib.Sort(V, 9)

                ' V(4) is taken as the middle of the nine values after sorting. The border stays
                ' 0, as in Median5.
                Im1.Data(I, J) = CSng(V(4))
                Max = Math.Max(Max, V(4))
                min = Math.Min(min, V(4))
            Next J
        Next I

        Im1.DataMax = Max
        Im1.DataMin = min

    End Sub

    Shared Function HotPixelFilter(ByRef Im0 As ImageType, Optional ByVal Threshold As Double = 5) As ImageType
        Dim Ix As Integer
        Dim Iy As Integer
        Dim IL As Integer
        Dim JL As Integer
        Dim Im1 As ImageType
        Dim max As Double

        IL = Im0.N1
        JL = Im0.N2

        ' Structure assignment copies only the Data array reference, so Im1 is given its own copy
        ' of Data. Im0 is left as it was and every pixel is compared with the original values.
        Im1 = Im0
        Im1.Data = CType(Im0.Data.Clone(), Single(,))

        For Ix = 1 To IL - 2
            For Iy = 1 To JL - 2
                max = Math.Max(Im0.Data(Ix - 1, Iy), Im0.Data(Ix + 1, Iy))
                max = Math.Max(max, Im0.Data(Ix, Iy - 1))
                max = Math.Max(max, Im0.Data(Ix, Iy + 1))
                ' A pixel is replaced only when it exceeds its brightest side neighbour by more
                ' than Threshold percent. With Threshold 5 and a brightest neighbour of 1000, a
                ' pixel of 1060 becomes 1000 and a pixel of 1040 is kept. The outermost rows and
                ' columns are never examined.
                If Im0.Data(Ix, Iy) > max * (1 + Threshold / 100) Then
                    Im1.Data(Ix, Iy) = CSng(max)
                End If

            Next Iy
        Next Ix

        Return Im1

    End Function

    ''' <summary>
    ''' This works on a subsampled grid of every Ifac-th pixel in both directions. It filters with a
    ''' (2R+1) x (2R+1) window on that grid, then expands back by repeating each cell over its
    ''' block. R is in grid cells, so the reach in image pixels is about R * Ifac. Im0 needs a
    ''' histogram, since its levels set the value range.
    ''' </summary>
    Shared Sub LargeMedianFilter(ByRef Im0 As ImageType, ByRef Im1 As ImageType, ByVal R As Integer, Optional ByVal Percentile As Double = 50, Optional ByVal SubtractBackground As Boolean = False)
        ' YIKES Alters Histogram information - butI use the DataMax and DataMin and assume that is enough
        '   R is radius of median filter, original image is not altered
        '   Percentile is percentile over which the median is found, 50 is medain
        '   SubtractBackground, when true subtracts median, leaves star data only
        '     Otherwise, leaves the low frequency background data - usng a very small R
        '     can be used for flat field correction

        Dim Max0 As Double
        Dim min0 As Double
        Dim DSS(,) As Double
        Dim HIST(100000) As Integer
        Dim Ix As Integer
        Dim Ix0 As Integer
        Dim Iy0 As Integer
        Dim Iy As Integer
        Dim Ir As Integer
        Dim Jr As Integer
        Dim Hval As Integer
        Dim BinVal As Integer
        Dim NBins As Integer
        Dim Val As Double
        Dim PixVal As Double
        Dim Xo As Integer
        Dim Yo As Integer
        Dim Ifac As Integer
        Dim Jfac As Integer
        Dim Ifac0 As Integer
        Dim Jfac0 As Integer
        Dim Inew As Integer
        Dim Jnew As Integer
        Dim N1 As Integer
        Dim N2 As Integer
        Dim NP1 As Integer
        Dim NP2 As Integer
        Dim DMax As Double
        Dim DMin As Double

        N1 = Im0.N1
        N2 = Im0.N2

        ' Calculate Skip Factor - Keep Array Size to < 500 x 500
        Ifac = CInt(Math.Round(N1 / 400))
        ' Ifac aims at about 400 grid cells per side, and the larger factor is used on both axes
        ' so cells stay square. Example: 3000 x 2000 gives Ifac = Round(7.5) = 8 and Jfac = 5.
        ' Both become 8, and the grid is 375 x 250.
        If Ifac < 1 Then Ifac = 1
        Jfac = CInt(Math.Round(N2 / 400))
        If Jfac < 1 Then Jfac = 1
        'choose max between two lengths
        If Jfac > Ifac Then Ifac = Jfac
        If Ifac > Jfac Then Jfac = Ifac
        Ifac0 = Ifac
        Jfac0 = Jfac
        'set radius
        Ir = R
        Jr = R

        NBins = 1000

        '  by default, finds it between 0 and 99.5%
        GetHistogramLevels(Im0, 0, 99.5, min0, Max0)

        ' min0 is taken at 0 percent, which puts it one histogram bin below HistogramMin, and Max0
        ' at 99.5 percent. If Im0 has no histogram, both stay 0 and Val falls back to 1.
        DMax = Max0
        DMin = min0
        ' The bin range is twice the min0 to Max0 spread, centred on it and floored at 0. min0
        ' 2000 and Max0 3000 give Val 2000, DMin 1500 and DMax 3500, which is 2 units per bin with
        ' 1000 bins.
        Val = 2 * (DMax - DMin)
        If Val <= 0 Then Val = 1
        DMin = DMin - Val / 4 ' Better way to do it
        If DMin < 0 Then DMin = 0
        DMax = DMin + Val

        ' The grid rounds up, so a part block at the end has a cell of its own: 1000 columns by
        ' 3 give 334 cells, the last holding column 999 alone.
        NP1 = CInt(Math.Ceiling(N1 / Ifac))
        NP2 = CInt(Math.Ceiling(N2 / Jfac))

        ReDim DSS(NP1, NP2)
        ' Both arrays are one larger than the grid in each direction; Ix \ Ifac0 in the output
        ' loops reaches NP1 - 1 at most.
        Dim DSSOut(NP1, NP2) As Double

        ' Init DSS to values from array skipping by Ifac x Jfac

        For Ix = 0 To NP1 - 1
            For Iy = 0 To NP2 - 1
                DSS(Ix, Iy) = Im0.Data(Ix * Ifac, Iy * Jfac)
            Next Iy
        Next Ix

        ' z values are between DMax and DMin

        'for each x within the NP1 pixels
        For Ix0 = 0 To NP1 - 1

            'set all histogram values to 0
            For BinVal = 0 To NBins
                HIST(BinVal) = 0
            Next

            ' Start Setting the histogram
            Hval = 0
            Iy0 = 0

            'collect the ref values in the histogram
            'within the radius of the current value
            'return the median of all values within a radius

            For Xo = -Ir To Ir

                Ix = Ix0 + Xo
                If Ix >= 0 And Ix < NP1 Then

                    ' The first window of each column starts at row 0, so it covers rows 0 to Jr
                    ' only.
                    For Yo = 0 To Jr

                        Iy = Iy0 + Yo
                        If Iy >= 0 And Iy < NP2 Then

                            PixVal = DSS(Ix, Iy)

                            ' Start searching for the median
                            ' Normalize Data

                            PixVal = (PixVal - DMin) / Val
                            BinVal = CInt(Math.Round(PixVal * NBins))
                            If BinVal < 0 Then BinVal = 0
                            If BinVal > NBins - 1 Then BinVal = NBins - 1
                            HIST(BinVal) += 1
                            Hval += 1

                        End If

                    Next Yo

                End If

            Next Xo

            ' Find Median value for these pixels in consideration and return it
            ' and set its value to DSSOut
            DSSOut(Ix0, Iy0) = FindHistogramMedian(HIST, DMin, DMax, Hval, NBins, Percentile)

            ' New algorithm
            ' Add lower row and subtract upper row for each step
            For Iy0 = 1 To NP2 - 1
                ' In each sliding step, the row Jr + 1 above the new centre leaves the window and
                ' row Iy0 + Jr enters, each within the grid. Hval therefore always equals the
                ' number of samples in HIST. A removed sample must be binned exactly as it was
                ' when added, or HIST drifts.
                Iy = Iy0 - (Jr + 1)
                Inew = Iy0 + Jr

                For Xo = -Ir To Ir

                    Ix = Ix0 + Xo
                    If Ix >= 0 And Ix < NP1 Then
                        If Iy >= 0 And Iy < NP2 Then
                            PixVal = DSS(Ix, Iy)
                            PixVal = (PixVal - DMin) / Val
                            BinVal = CInt(Math.Round(PixVal * NBins))
                            If BinVal < 0 Then BinVal = 0
                            If BinVal > NBins - 1 Then BinVal = NBins - 1
                            HIST(BinVal) -= 1
                            Hval -= 1
                        End If

                        If Inew >= 0 And Inew < NP2 Then
                            PixVal = DSS(Ix, Inew)
                            PixVal = (PixVal - DMin) / Val
                            BinVal = CInt(Math.Round(PixVal * NBins))
                            If BinVal < 0 Then BinVal = 0
                            If BinVal > NBins - 1 Then BinVal = NBins - 1
                            HIST(BinVal) += 1
                            Hval += 1
                        End If
                    End If

                Next Xo

                DSSOut(Ix0, Iy0) = FindHistogramMedian(HIST, DMin, DMax, Hval, NBins, Percentile)

            Next Iy0

        Next Ix0

        '  Output new values into Im1

        ReDim Im1.Data(N1 - 1, N2 - 1)
        Im1.N1 = N1
        Im1.N2 = N2

        If SubtractBackground = False Then

            For Ix = 0 To N1 - 1

                For Iy = 0 To N2 - 1
                    ' Every pixel of an Ifac0 x Jfac0 block takes its grid cell's value.
                    Inew = Ix \ Ifac0
                    Jnew = Iy \ Jfac0

                    Im1.Data(Ix, Iy) = CSng(DSSOut(Inew, Jnew))

                Next Iy

            Next Ix

        Else

            For Ix = 0 To N1 - 1

                For Iy = 0 To N2 - 1
                    Inew = Ix \ Ifac0
                    Jnew = Iy \ Jfac0

                    Im1.Data(Ix, Iy) = CSng(Im0.Data(Ix, Iy) - DSSOut(Inew, Jnew))

                Next Iy

            Next Ix

        End If

        ' Im1's limits and histogram are rebuilt from the new data.
        MinMax(Im1)
        GetHistogramAuto(Im1)

    End Sub

    Private Shared Function FindHistogramMedian(ByVal Histogram() As Integer, ByVal N1 As Double, ByVal N2 As Double, ByVal N As Integer, ByVal Nbins As Integer, ByVal Percentile As Double) As Double
        ' N is the total number of values
        ' Nbins is number of bins in histogram
        ' Need to go from some min to some max
        Dim I As Integer
        Dim N0 As Integer

        'N0 is how many x values is Percentile percent of the total
        'N0 could be something like 50 (total points are 100)

        N0 = CInt(Math.Round(N * Percentile / 100.0, 0))

        ' N0 is the target count, rounded half to even: N = 101 at 50 percent gives Round(50.5) =
        ' 50. The loop counts how many bins are needed to reach N0, and with N0 = 0 the result is
        ' N1.
        N = 0
        I = 0

        While N < N0 And I < Nbins
            N += Histogram(I)
            I += 1
        End While

        Return N1 + (N2 - N1) * I / (Nbins - 1)

    End Function

#End Region

#Region "SpecificMakeRoutines"
    Shared Function MakeRGB(ByVal R As Byte, ByVal G As Byte, ByVal B As Byte) As RGBType
        ' Put into an RGB record
        MakeRGB.R = R
        MakeRGB.G = G
        MakeRGB.B = B
    End Function

#End Region


#Region "Write Fits"
    Shared Sub WriteFITSfromImageData(ByVal FullFileName As String, ByRef Im As ImageType)

        ' Writes a .FIT file out of ImageData 
        '   Writes 16 bit integer format only

        Dim BH As Integer
        Dim BL As Integer
        Dim Bh1 As Byte
        Dim Bl1 As Byte
        Dim ix As Integer
        Dim iy As Integer
        Dim FS As IO.BinaryWriter
        Dim BArray() As Byte
        Dim NB As Integer
        Dim NF As Integer
        Dim fStr As IO.FileStream
        Dim K As Integer
        Dim J As Integer
        Dim NV As Integer
        Dim S As String

        ' Only images with Simple true and NAxis 2 are written. LoadImage sets neither, so its
        ' results need both set first.
        If Im.Simple = False Then Exit Sub

        If Im.NAxis <> 2 Then Exit Sub

        Dim SW As New System.IO.StreamWriter(FullFileName, False)

        'ImageData.BZero is Low Background level

        Im.BScale = 1
        ' Im is ByRef, so these values replace the caller's. Code that later reads this Im sees
        ' BZero 32768 and BitsPerPix 16, whatever the image was loaded with.
        Im.BZero = 32768
        Im.BitsPerPix = 16

        S = StringLib.PadStr(StringLib.PadStr("SIMPLE", 8) + "= T /", 80)
        SW.Write(S)

        S = StringLib.PadStr(StringLib.PadStr("BITPIX", 8) + "= " & Im.BitsPerPix & " /", 80)
        SW.Write(S)

        S = StringLib.PadStr(StringLib.PadStr("NAXIS", 8) + "= " & Im.NAxis & " /", 80)
        SW.Write(S)

        S = StringLib.PadStr(StringLib.PadStr("NAXIS1", 8) + "= " & Im.N1 & " /", 80)
        SW.Write(S)

        S = StringLib.PadStr(StringLib.PadStr("NAXIS2", 8) + "= " & Im.N2 & " /", 80)
        SW.Write(S)

        S = StringLib.PadStr(StringLib.PadStr("BSCALE", 8) + "= " & Im.BScale & " /", 80)
        SW.Write(S)

        S = StringLib.PadStr(StringLib.PadStr("BZERO", 8) + "= " & Im.BZero & " /", 80)
        SW.Write(S)

        S = StringLib.PadStr(StringLib.PadStr("XPIXSZ", 8) + "= " & Im.XPixSize & " /", 80)
        SW.Write(S)

        S = StringLib.PadStr(StringLib.PadStr("YPIXSZ", 8) + "= " & Im.YPixSize & " /", 80)
        SW.Write(S)

        S = StringLib.PadStr(StringLib.PadStr("XBINNING", 8) + "= " & Im.XBinning & " /", 80)
        SW.Write(S)

        S = StringLib.PadStr(StringLib.PadStr("YBINNING", 8) + "= " & Im.YBinning & " /", 80)
        SW.Write(S)

        S = StringLib.PadStr(StringLib.PadStr("XORGSUBF", 8) + "= " & Im.XOriginSubFrame & " /", 80)
        SW.Write(S)

        S = StringLib.PadStr(StringLib.PadStr("YORGSUBF", 8) + "= " & Im.YOriginSubFrame & " /", 80)
        SW.Write(S)

        S = StringLib.PadStr(StringLib.PadStr("FOCALLEN", 8) + "= " & Im.FocalLength & " /", 80)
        SW.Write(S)

        S = StringLib.PadStr(StringLib.PadStr("OBJCTRA", 8) + "= " & StringLib.RARadtoStrHrMinSec(Im.RARad, 0) & " /", 80)
        SW.Write(S)

        S = StringLib.PadStr(StringLib.PadStr("OBJCTDEC", 8) + "= " & StringLib.DecRadtoStrDegMinSec(Im.DecRad, 0) & " /", 80)
        SW.Write(S)

        S = StringLib.PadStr("END", 80)
        SW.Write(S)

        ' end of header

        SW.Close()

        ' The header was written as text through SW. SW must be closed before this second stream
        ' appends the binary part to the same file.
        fStr = New IO.FileStream(FullFileName, IO.FileMode.Append, IO.FileAccess.Write)

        FS = New IO.BinaryWriter(fStr)

        ' Line up to 2880 block for data

        NF = 17         ' Write out 17 or more header lines
        ' NF must equal the number of 80-character cards written above, END included, which is 17
        ' now. Adding a card without raising NF puts the data at the wrong offset. 17 * 80 = 1360
        ' bytes, so 1520 zero bytes pad the header to one 2880-byte block.
        NB = NF * 80    ' Number of Bytes in Header
        NB = NB Mod 2880

        If NB > 0 And NB < 2880 Then
            Bh1 = 0
            For K = NB + 1 To 2880
                FS.Write(Bh1)
            Next K
        End If

        ' The data is padded to a whole 2880-byte block. A 100 x 100 image has 20000 bytes, and
        ' 20000 Mod 2880 = 2720, so NV = 160.
        NB = 2 * Im.N1 * Im.N2
        NB = NB Mod 2880
        If NB > 0 Then
            NV = 2880 - NB
        Else
            NV = 0
        End If

        'length of the string is twice the width and height of the image plus the amount of garbage bytes needed

        ReDim BArray(2 * Im.N1 * Im.N2 + NV - 1)

        K = 0
        ' Pixels go out with ix varying fastest. This is the NAXIS1-first order that ReadFITS
        ' reads back into Data(I, J).
        For iy = 0 To Im.N2 - 1
            For ix = 0 To Im.N1 - 1

                ' This is the reverse of the 16-bit read in ReadFITS. A pixel of 100 gives BH =
                ' -32668, then 32868 after adding 65536. It is written as high byte 128 and low
                ' byte 100, which ReadFITS turns back into 100. CInt rounds halves to even, and
                ' pixels outside 0 to 65535 are clipped to those ends.
                BH = CInt(Im.Data(ix, iy) - Im.BZero)

                ' Round and deal with possible overflow

                If BH < -32768 Then BH = -32768
                If BH > 32767 Then BH = 32767
                If BH < 0 Then BH += 65536
                BL = BH \ 256 ' High byte
                BH -= 256 * BL ' Low byte
                Bh1 = CByte(BL)
                Bl1 = CByte(BH)
                BArray(K) = Bh1
                BArray(K + 1) = Bl1
                K += 2

            Next ix
        Next iy

        If NV > 0 Then
            Bh1 = 0
            For J = 1 To NV
                BArray(K) = Bh1
                K += 1
            Next J
        End If

        FS.Write(BArray)

        FS.Close()
        fStr.Close()

    End Sub

#End Region

#Region "StarsOnImage"

    ''' <summary>
    ''' This adds, not replaces, a circular Gaussian with sigma = RMSDiam / 2 whose total is
    ''' 10^(-(Mag - ZPMag) / 2.5). A star at ZPMag adds 1 unit in all, and one 5 magnitudes brighter
    ''' adds 100.
    ''' </summary>
    Public Shared Sub DrawStarOnImage(ByVal Mag As Double, ByVal ZPMag As Double, ByVal X As Double, ByVal Y As Double, ByVal RMSDiam As Double, ByRef Im As ImageType)

        Dim Sigma As Double
        Dim Ix1 As Integer
        Dim Ix2 As Integer
        Dim Iy1 As Integer
        Dim Iy2 As Integer
        Dim R As Double
        Dim a As Double
        Dim Area As Double
        Dim Ix As Integer
        Dim Iy As Integer
        Dim R2 As Double

        'This subroutine draws a star on the screen assuming a gaussian profile
        'with magnitude from ZPMag and X,Y location

        'Assume X and Y are the centroid of the gaussian

        R = RMSDiam / 2

        'taken to be a gaussian function
        'stars are contained in 4 sigmas

        Ix1 = CInt(Math.Round(X - 4 * R))
        ' The box spans 4 sigma each way and is clipped to columns 0 to N1 - 2 and rows 0 to N2 -
        ' 1.
        If Ix1 < 0 Then Ix1 = 0
        Ix2 = CInt(Math.Round(X + 4 * R))
        If Ix2 >= Im.N1 - 1 Then Ix2 = Im.N1 - 1 - 1
        Iy1 = CInt(Math.Round(Y - 4 * R))
        If Iy1 < 0 Then Iy1 = 0
        Iy2 = CInt(Math.Round(Y + 4 * R))
        If Iy2 >= Im.N2 Then Iy2 = Im.N2 - 1


        Area = 2 * Math.PI * R ^ 2
        ' The peak is the total over 2 pi sigma^2; sigma 2 and total 100 give 100 / 25.13 = 3.98.
        a = Math.Pow(10, -(Mag - ZPMag) / 2.5) / Area ' Peak value

        For Ix = Ix1 To Ix2
            For Iy = Iy1 To Iy2

                R2 = (X - Ix) ^ 2 + (Y - Iy) ^ 2
                Sigma = Math.Exp(-R2 / (2 * R ^ 2))
                Im.Data(Ix, Iy) += Sigma * a

            Next Iy
        Next Ix


    End Sub

    ''' <summary>
    ''' Simple, NAxis 2 and BitsPerPix 16 are set so that WriteFITSfromImageData accepts the result.
    ''' </summary>
    Public Shared Function MakeImageFromUCAC4(ByVal RARad2000 As Double, ByVal DecRad2000 As Double, ByVal Rotation As Double, ByVal N1 As Integer, ByVal N2 As Integer, ByVal XPixSize As Double, ByVal YPixSize As Double, ByVal FL As Double, ByVal ZPMag As Double, ByVal Epoch As Double, ByVal RMSNoise As Double, ByVal RMSDiam As Double) As ImageType
        ' ZPMag is the Zero Point Magnitude, 12.5 is pretty low for a 2 second exposure

        'May fail if Telescope has a mount making it skew or mounted on an altitude/rotation mount

        Dim NC As Integer
        Dim RMS As Double
        Dim UC4Stars() As UCAC4.UC4Type = New UCAC4.UC4Type(250000) {}
        Dim Proj As New Projection(True)

        Dim Ix As Integer
        Dim Iy As Integer
        Dim R As Double
        Dim D As Double
        Dim ImageM As ImageLib.ImageType
        Dim I As Integer
        Dim DMed As Double
        Dim DAve As Double
        Dim Vect As MathLib.Vect2
        Dim OnScreen As Boolean
        Dim X As Double
        Dim Y As Double
        Dim Stars As Integer
        Dim S As Double
        Dim Adj As Double

        Adj = 1000

        'Set default values for the image parameters

        ImageM.N1 = N1
        ImageM.N2 = N2
        ImageM.XPixSize = XPixSize
        ImageM.YPixSize = YPixSize
        ImageM.FocalLength = FL

        ImageM.JulianEpoch = Epoch
        ImageM.RARad = RARad2000
        ImageM.DecRad = DecRad2000

        ImageM.XBinning = 1
        ImageM.YBinning = 1
        ImageM.XOriginSubFrame = 0
        ImageM.YOriginSubFrame = 0
        ImageM.Simple = True
        ImageM.BitsPerPix = 16
        ImageM.NAxis = 2

        ' Data is sized N1 + 1 by N2 + 1, but only 0 to N1 - 1 and 0 to N2 - 1 get noise and
        ' stars.
        ReDim ImageM.Data(ImageM.N1, ImageM.N2)

        For Ix = 0 To N1 - 1 ' May be too slow
            For Iy = 0 To N2 - 1

                S = MathLib.GaussianRandomVariable(Adj, RMSNoise) 'generates random normal values
                ImageM.Data(Ix, Iy) += S 'assigns them over all pixels
            Next Iy
        Next Ix

        ' R is half the sensor diagonal in mm, since pixel sizes are in microns. D = R / FL is the
        ' field radius in radians by small angle. Example: 1000 x 1000 pixels of 9 microns give a
        ' 12.73 mm diagonal and R = 6.36 mm, so with FL 1000 mm D = 0.00636.
        R = (Math.Sqrt((ImageM.N1 * XPixSize / 1000.0) ^ 2 + (N2 * YPixSize / 1000.0) ^ 2)) / 2
        D = R / FL ' FOV Radius

        Proj.SetProjectionJ2000(RARad2000, DecRad2000, Rotation)
        Proj.SetScreen(0, 0, FL)

        RMS = RMSNoise * Math.Sqrt(RMSDiam)

        ' DAve is ZPMag - 2.5 log10(RMSNoise * Sqrt(RMSDiam)) in thousandths of a magnitude, the
        ' unit of UC4Stars(I).Mag, which is divided by 1000 below. Example: RMSNoise 10 and
        ' RMSDiam 4 give RMS 20 and 2.5 log10 20 = 3.25, so ZPMag 12.5 gives 9250.
        DMed = 2.5 * Math.Log10(RMS)
        DAve = ZPMag - DMed
        DAve = DAve * 1000.0

        ' Add stars
        UCAC4.MakeUC4Catalog(RARad2000, DecRad2000, D, CInt(DAve), UC4Stars, Stars, 250000)

        ' R and D are reused for each star's position; the field radius was already passed to
        ' MakeUC4Catalog. UC4Stars holds at most 250000 entries, and the same limit is passed
        ' there.
        For I = 0 To Stars - 1

            UCAC4.UC4ToRad(UC4Stars(I), Epoch, R, D)
            Vect = Proj.J2000ToScreen(R, D, OnScreen)

            If OnScreen Then ' Add Star to image point spread function?

                ' Vect times 1000 over the pixel size in microns gives pixels, so Vect is in mm,
                ' and the projection centre lands at N1 / 2, N2 / 2. The strict > 0 test leaves
                ' out stars on row or column 0.
                X = Vect.X * 1000.0 / XPixSize + N1 / 2
                Y = Vect.Y * 1000.0 / YPixSize + N2 / 2
                If X > 0 And X < N1 And Y > 0 And Y < N2 Then
                    DrawStarOnImage(UC4Stars(I).Mag / 1000, ZPMag, X, Y, RMSDiam, ImageM)
                    NC += 1
                End If

            End If

        Next I

        Return (ImageM)

    End Function

#End Region

End Class
