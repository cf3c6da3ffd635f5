Option Strict Off
Option Explicit On

Public Class FakePlate
  Public XSize As Double  'Field Size in radians
  Public Ysize As Double
  Public Rot As Double  'North clockwise from top in radians
  Public MagLim As Double
  Public MagErr As Double
  Public PosErrPix As Double
  Public RARadCenter As Double
  Public DecRadCenter As Double
  Public PixPerRadian As Double
  Public Distortion As Double
  Public MaxStars As Integer
  Public Epoch As Double
  Public TangentPlane As Boolean
  Public NumFalseStars As Integer
  Public HaveStartingCoords As Boolean

  Public Sub New()
    XSize = 1.0# * Math.PI / 180.0#
    Ysize = XSize
    Rot = 0.0#
    MagLim = 14000.0#
    MagErr = 0.0#
    PosErrPix = 0.0#
    RARadCenter = 0.0#
    DecRadCenter = 0.0#
    ' Arcseconds per radian, so one pixel per arcsecond. With the 1 degree default, Nx = 3600.
    PixPerRadian = MathLib.ASPerRad
    Distortion = 0.0#
    MaxStars = 1000
    Epoch = 2013.5
    TangentPlane = False
    NumFalseStars = 0
  End Sub

  ''' <summary>
  ''' Starlist holds 100001 entries, so the kept stars plus NumFalseStars must fit within that.
  ''' </summary>
  Public Sub Make(ByRef PlateList As MatchLib.PlateListType)
    'This subroutine makes a FakePlate object from the UCAC4 Catalog
    'parameters are: XSize,YSize,Rot,MagLim,MagErr,PosErrPix,RARadCenter,DecRadCenter,PixPerRadian,Distortion,
    'MaxStars,Epoch,Tangent Plane. Additionally, the field center needs to be specified.
    Dim UC4(200000) As UCAC4.UC4Type
    Dim Mtotal As Integer
    Dim RATest, DecTest, XCenter As Double
    Dim YCenter, Rsq, RFP, Theta, RA, Dec As Double
    Dim Np, Nmap, Nx, Ny, Nc, Nf As Integer
    Dim Xcen, Ycen As Double
    Dim OnField As Boolean
    Dim XCorrection As Double
    Dim MagRand As Double
    Dim ran As New Random
    Dim RanVal As Double
    Dim V As MathLib.Vect2
    Dim Starlist(100000) As MatchLib.StarStatsType

    'Find the extent of the field
    'Get the local sequences as indicated by the starting RA, Dec, Rotation angle and size of field

    Nx = CInt(PixPerRadian * XSize)
    ' Pixel origin is the plate corner; sky offsets are added to XCenter and YCenter.
    Ny = CInt(PixPerRadian * Ysize)
    XCenter = Nx / 2.0#
    YCenter = Ny / 2.0#
    ReDim PlateList.Plate(100000)
    PlateList.NumPlate = 0

    'Set up the projection about the field center
    Dim Pro As New Projection(False)
    Pro.SetScreen(0, 0, 1)
    Pro.SetProjectionJ2000(RARadCenter, DecRadCenter, Rot)

    'Find the radius of the circle circumscribing the field
    Dim RSqcut As Double
    Dim RCircscribe As Double
    Dim PeakFlux As Double
    Dim RarTmp, DecTmp As Double
    Dim TotalCut As Double

    ' Half the field diagonal, so the catalogue circle covers the corners at any Rot. 1 by 1
    ' degree gives 0.707 degrees.
    RCircscribe = Math.Sqrt(XSize ^ 2 + Ysize ^ 2) / 2.0#
    ' Fetches MagErr fainter than MagLim, since noise may scatter such stars inside the limit.
    TotalCut = MagLim + MagErr
    UCAC4.MakeUC4Catalog(RARadCenter, DecRadCenter, RCircscribe, CInt(TotalCut), UC4, Mtotal, 200000)

    'Now sort by magnitude and make sure we don't exceed the maximum number of stars
    UCAC4.SortUC4byMag(UC4, Mtotal)
    ' Sorting first means the cap drops the faintest stars.
    If Mtotal > 100000 Then
      Mtotal = 100000
    End If

    For Nc = 0 To Mtotal - 1
      'Find the X,Y location of each UCAC4 star

      UCAC4.UC4ToRad(UC4(Nc), Epoch, RarTmp, DecTmp)
      V = Pro.J2000ToScreen(RarTmp, DecTmp, OnField)

      If OnField Then
        RATest = V.X
        DecTest = V.Y

        ' Strict bounds: a star exactly on an edge is excluded.
        If RATest > -XSize / 2.0# And RATest < XSize / 2.0# And DecTest > -Ysize / 2.0# And DecTest < Ysize / 2.0# Then
          Xcen = RATest   'initially set this in radians
          Ycen = DecTest   'initially set this in radians

          'Now we have the position map and we have the magnitude
          RanVal = ran.NextDouble()
          ' Uniform error within plus or minus MagErr.
          MagRand = UC4(Nc).Mag + (RanVal - 0.5) * 2.0# * MagErr
          If MagRand <= MagLim Then  'only include if brighter than MagLim

            'This is the kludge to deal with the distortoin
            Rsq = (Xcen ^ 2 + Ycen ^ 2) / RCircscribe ^ 2
            ' Rsq is 1 at the circumscribing radius, so Distortion is the percent stretch there: 2
            ' gives 1.02. The same factor scales both axes.
            XCorrection = (1.0# + Distortion * Rsq / 100.0#)

            'Now include the random error in the positions
            RanVal = (ran.NextDouble() - 0.5) * 2.0#
            ' Independent uniform noise of up to plus or minus PosErrPix on each axis.
            Starlist(Np).Xcen = XCorrection * Xcen * PixPerRadian + XCenter + PosErrPix * RanVal
            RanVal = (ran.NextDouble() - 0.5) * 2.0#
            Starlist(Np).Ycen = XCorrection * Ycen * PixPerRadian + YCenter + PosErrPix * RanVal

            Starlist(Np).Mag = MagRand
            ' A step of 2500 in Mag is a factor of 10 in Total. Mag 14000 gives 10^-5.6.
            Starlist(Np).Total = 10.0# ^ (-MagRand / 2500.0#)  'flux in arbitrary units
            Starlist(Np).SeqNum = UC4(Nc).SeqNum  'Save the original catalog sequence number for later retrieval
            Starlist(Np).RARad = RarTmp
            Starlist(Np).DecRad = DecTmp
            Np += 1  'This is only incremented by stars that are on the FakePlate
          End If
        End If
      End If
    Next

    'Make up some false stars
    For Nf = 0 To NumFalseStars - 1
      Starlist(Np).Xcen = Nx * ran.NextDouble
      Starlist(Np).Ycen = Ny * ran.NextDouble
      ' A Total of 1 exceeds that of every real star with positive Mag, since theirs is below 1.
      Starlist(Np).Mag = 0.0#
      Starlist(Np).Total = 1.0#
      Np += 1
    Next

    'Now sort in order of decreasing total intensity
    MatchLib.SortByTotal(Starlist, Np)
    'Make sure that we don't exceed the number of stars in MaxStars
    If Np > MaxStars Then
      Np = MaxStars
    End If

    PlateList.NumPlate = Np
    ' Allocates Np + 1 entries; only 0 to Np-1 are filled.
    ReDim PlateList.Plate(Np)

    For Nmap = 0 To Np - 1
      PlateList.Plate(Nmap) = Starlist(Nmap)
    Next

    PlateList.Px = Nx
    PlateList.Py = Ny
    PlateList.XSize = XSize
    PlateList.YSize = Ysize
    PlateList.RARadCen = RARadCenter
    PlateList.DecRadCen = DecRadCenter
    PlateList.HaveStartingCoords = HaveStartingCoords


  End Sub

End Class
