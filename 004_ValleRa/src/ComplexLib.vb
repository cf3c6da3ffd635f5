Option Strict Off
Option Explicit On

''' <summary>
''' Every routine here sizes its arrays as N = 2^M and assumes indices 0 to N-1 in each dimension.
''' </summary>
Public Class ComplexLib

  'General functions and subroutines for manipulating complex data
  'Many subroutines/functions work with arrays of complex numbers or
  'arrays of real numbers. The Complex numbers are all passed as a type Vect2
  'which are structures containing X and Y values. These represent a complex
  'number Z=X+iY.
  '
  'Much of this code is translated from the "Numerical Recipes" algorithms into Basic

  Public Shared Sub CFFT(ByVal ForwardDir As Boolean, ByVal M As Integer, ByRef Data() As MathLib.Vect2)

    'This subroutine is a generalized, one-dimensional Complex Fast Fourier Transform
    'It uses the standard NR algorithms for speed.
    '
    'Parameters
    'ForwardDir - The direction to perform the FFT - true=Forward FFT
    'M - The FFT will be performed on N=2^M points of data
    'Data(D) - The FFT will be performed on these data points. After execution
    '          Data(D) will contain the results of the FFT.

    Dim i, j, l, mm, ip, Mmax As Long
    Dim wtemp, wr, wi, wpr, wpi As Double
    Dim tempR, tempI As Double
    Dim N As Long
    Dim T As MathLib.Vect2

    ' Only the first N elements of Data are transformed, so Data must hold at least 2^M entries. M
    ' = 0 gives N = 1 and leaves the value unchanged.
    N = 2 ^ M

    'Bit reversal algorithm to reorder the data
    j = 0  'This line and the next are inherited from Fortran and probably aren't necessary
    ' The last index is its own bit reversal. Stopping at N-2 also keeps j from reaching N-1, the
    ' one value whose carry loop would take mm below 1.
    For i = 0 To N - 2
      ' Swapping only when i < j exchanges each reversed pair once; swapping on both visits would
      ' undo it.
      If i < j Then
        T = Data(i)
        Data(i) = Data(j)
        Data(j) = T
      End If

      ' This adds one to j in bit-reversed order: it clears leading ones from the top bit down,
      ' then sets the first zero.
      mm = N / 2
      Do While (mm <= j)
        j -= mm
        mm /= 2
      Loop

      j += mm

    Next

    ' The first stage has Mmax = 2, so its step angle is pi and the step is cos = -1, sin = 0.
    wpr = -1.0#
    wpi = 0.0#
    Mmax = 1
    For l = 0 To M - 1
      ip = Mmax
      Mmax *= 2

      wr = 1.0#
      wi = 0.0#
      For mm = 0 To ip - 1

        ' Butterfly pairs are ip apart within each block of Mmax; the second element is first
        ' multiplied by the twiddle w.
        For i = mm To N - 1 Step Mmax

          j = i + ip
          tempR = wr * Data(j).X - wi * Data(j).Y
          tempI = wr * Data(j).Y + wi * Data(j).X
          Data(j).X = Data(i).X - tempR
          Data(j).Y = Data(i).Y - tempI
          Data(i).X = Data(i).X + tempR
          Data(i).Y = Data(i).Y + tempI

        Next

        ' Rotating w by the stage step avoids calling Cos and Sin for every twiddle.
        wtemp = wr * wpr - wi * wpi
        wi = wr * wpi + wi * wpr
        wr = wtemp

      Next

      ' Half-angle formulas give the next stage's step. wpi must be found before wpr is
      ' overwritten. Example: (-1, 0) becomes (0, 1) for 90 degrees, then (0.7071, 0.7071) for 45
      ' degrees.
      wpi = Math.Sqrt((1.0# - wpr) / 2.0#)
      If (ForwardDir) Then
        wpi = -wpi
      End If
      wpr = Math.Sqrt((1.0# + wpr) / 2.0#)

    Next

    ' Only the forward pass divides by N. A forward transform followed by an inverse returns the
    ' input; the inverse alone is unscaled.
    If ForwardDir Then
      For i = 0 To N - 1
        Data(i).X /= N
        Data(i).Y /= N
      Next
    End If

  End Sub

  Public Shared Sub CFFT2D(ByVal ForwardDir As Boolean, ByVal M As Integer, ByRef Cdata(,) As MathLib.Vect2)

    'This subroutine performs a generalized, two-dimensional, Complex Fast Fourier
    'Transform using the standard NR algorithms for speed.
    '
    'Parameters
    'ForwardDir - The direction to perform the FFT - true=Forward FFT
    'M - The FFT will be performed on N=(2^M)^2 points of data
    'Cdata(,) - The FFT will be performed on these data points. After execution
    '   Cdata(,) will contain the results of the FFT.


    Dim Xvec(1024) As MathLib.Vect2
    Dim ix, iy As Integer
    Dim N As Integer

    ' Xvec has 1025 slots, so N may be at most 1024 (M <= 10). Cdata must be at least N by N.
    N = 2 ^ M

    ' The 2-D transform is separable, so columns then rows gives the full result. A forward call
    ' divides by N in each pass, N^2 in all.
    For ix = 0 To N - 1
      For iy = 0 To N - 1
        Xvec(iy) = Cdata(iy, ix)
      Next
      CFFT(ForwardDir, M, Xvec)
      For iy = 0 To N - 1
        Cdata(iy, ix) = Xvec(iy)
      Next
    Next

    For iy = 0 To N - 1
      For ix = 0 To N - 1
        Xvec(ix) = Cdata(iy, ix)
      Next
      CFFT(ForwardDir, M, Xvec)
      For ix = 0 To N - 1
        Cdata(iy, ix) = Xvec(ix)
      Next

    Next

  End Sub

  Public Shared Sub ReOrder(ByVal M As Integer, ByRef Cdata(,) As MathLib.Vect2)

    'This subroutine is used in the FFT process. It performs the
    'shift of data values in vectors, so that the actual CFFT processing can
    'be performed.
    '
    'After this subroutine is called with the data stored in the Cdata paramter,
    'CFFT subroutine should be called to perform the actual FFT.  All values in the
    'Cdata() vector should be either observations recorded in quadrants III and IV
    'or values of the impulse response in the corresponding positions.
    '
    'Parameters
    'M - This is the power of 2 needed to specify N as an index in terms
    '    of the value N=2^M. N is the number of points over which
    '    the CFFT will be performed.
    'Cdata(,) - The data to be FFTed and re-arranged

    Dim N As Integer
    Dim i, j As Integer
    Dim T As MathLib.Vect2
    Dim E As Integer

    ' E = N/2 relies on N being even, so M >= 1.
    N = 2 ^ M
    E = N / 2

    ' Swapping halves along each index exchanges diagonal quadrants, moving element (E, E) to (0,
    ' 0). For N = 8, (4, 4) goes to (0, 0). Applying it twice restores the array.
    For i = 0 To E - 1
      For j = 0 To N - 1
        T = Cdata(i, j)
        Cdata(i, j) = Cdata(i + E, j)
        Cdata(i + E, j) = T
      Next
    Next


    For j = 0 To E - 1
      For i = 0 To N - 1
        T = Cdata(i, j)
        Cdata(i, j) = Cdata(i, j + E)
        Cdata(i, j + E) = T
      Next
    Next

  End Sub

  Public Shared Function Apodize(ByVal R As Double, ByVal RCO As Double, ByVal Rap As Double, ByVal Sigma As Double) As Double

    'This function implements a gaussian apodization function.
    'The aperture is one with a central cutout. This sets the
    'value of the apodization to unity for R within 1.1774Sigma
    'of the edge of the obscured region. It is also unity within
    'the same radial distance from the outer edge. From this
    'point the apodization condition drops on the outside
    'of the inner edge as a Gaussian with FWHM=Sigma
    'and on the outside of the outer edge in the same way.
    'Parameters
    'R - The radial position to evaluate the apodization value
    'RCO - The radius of the central cutout (Using Schwarzchild constriction)
    'Rap - the outer radius of the aperture.
    'Sigma - which defines the FWHM of the apodization regions

    Dim a, RInner, ROuter As Double
    Dim Dist As Double

    ' 1.1774 is sqrt(2 ln 2), so the Gaussian below falls to 0.5 at Dist = a. Example: Sigma = 2
    ' gives a = 2.35.
    a = 1.1774 * Sigma   'Relates FWHM to sigma
    RInner = RCO + a
    ROuter = Rap - a
    If R >= RInner And R <= ROuter Then
      Apodize = 1.0#
    Else
      ' If Rap - RCO < 2a the unity band is empty; R can then satisfy both tests, and the
      ' outer-edge distance wins.
      If R < RInner Then Dist = RInner - R
      If R > ROuter Then Dist = R - ROuter
      ' In VB, ^ binds tighter than unary minus, so this is -(Dist^2) and the result stays at or
      ' below 1.
      Apodize = Math.Exp((-Dist ^ 2) / (2.0# * Sigma ^ 2))
    End If

  End Function

  Public Shared Sub MakeApertureFromPhase(ByVal Rap As Double, ByVal RCO As Double, ByVal Sigma As Double, ByVal M As Integer, ByVal Phase(,) As Double, ByRef CData(,) As MathLib.Vect2, Optional ByVal Xtilt As Double = 0.0#, Optional ByVal Ytilt As Double = 0.0#)

    'This subroutine populates the CData() array with the initial
    ' aperture data. This is generated by using the phase parameter
    ' as the initial phase of each complex datum, and an apodization
    'based on an apodized circle function  is used as the magnitude of
    'the initial data.  The total intensity of a wavefront at the initial
    'point must be equal to p, the total energy in the point , where:
    '                  1
    'p=  E*Hbar*----------------
    '          phi * 10^(-MV/2.5)
    'Where:
    'E is the conversion efficiency from input photons hitting the aperture
    '  to photoelectrons generated on the photocathode, typically 0.1
    'Hbar is the reduced Planck's constant hbar = 1.0545727X10^-27 erg-s
    'phi is the angular frequency of visible wavelength light =
    '   3.748045X10^14 s-1
    'MV is the visual magnitude
    'This III/IV quadrant data is transformed and stored into I/IV
    'quadrants to prepare it for the FFT process.
    'This works because the transform of the data in the III/IV quadrants
    ' is the conjugate of transform in the I/II quadrants.
    '
    'Parameters
    'Rap - The radius of the aperture defined by the mirror (set by the optical
    '      configuration, typically a couple of hundred pixels.
    'M - The vectors allocated will be N by N where N=2^M. Values of M
    '    should generally not exceed 9
    'Phase(,) - The phase of the initial aperture function
    'CData(,) - The aperture function is returned here by reference
    'Xtilt,Ytilt - The tilt of the beam in terms of X and Y
    '              used for adding tilts when combining telescopes

    Dim Apod As Double
    Dim M1 As Integer
    Dim ix, iy As Integer
    Dim Theta As Double
    Dim ApScale As Double
    Dim P, Radius, IMax As Double
    Dim ArraySize As Integer

    ArraySize = 2 ^ M
    ' ReDim zeroes CData, so points beyond the M1 square have zero amplitude.
    ReDim CData(ArraySize - 1, ArraySize - 1)
    P = Math.PI * (Rap ^ 2 - RCO ^ 2)  'This is the area of the aperture
    IMax = 1100.0#  'This is the maximum radius of the entire aperture
    ' Example: N = 256, Rap = 25, RCO = 0 gives sqrt(1100) * 1 * 1, about 33.2. RCO equal to Rap
    ' divides by zero.
    ApScale = Math.Sqrt(IMax) * (ArraySize / 256) ^ 2 * (625 / (Rap ^ 2 - RCO ^ 2))

    ' The square extends 5 Sigma past the rim so the Gaussian tail is included. Indices run from
    ' N/2 - M1 to N/2 + M1, so M1 must not exceed N/2 - 1. Example: Rap = 100, Sigma = 2 gives M1
    ' = 110 and needs N >= 256. Phase must be at least as large.
    M1 = Rap + 5 * Sigma

    For ix = -M1 To M1
      For iy = -M1 To M1

        Radius = Math.Sqrt(ix ^ 2 + iy ^ 2)
        Apod = ApScale * Apodize(Radius, RCO, Rap, Sigma)
        ' Linear phase ramp, in radians per pixel, that tilts the beam.
        Theta = ix * Xtilt + iy * Ytilt
        CData(CInt(ix + ArraySize / 2), CInt(iy + ArraySize / 2)).X = Apod * Math.Cos(Phase(CInt(ix + ArraySize / 2), CInt(iy + ArraySize / 2)) + Theta)
        CData(CInt(ix + ArraySize / 2), CInt(iy + ArraySize / 2)).Y = Apod * Math.Sin(Phase(CInt(ix + ArraySize / 2), CInt(iy + ArraySize / 2)) + Theta)

      Next
    Next

  End Sub

  Public Shared Function RMSFromZernikes(ByVal Z() As Double, ByVal NumZern As Integer, ByVal CO As Double) As Double

    'This function takes the array of Zernike coefficients and finds the
    'RMS of the wavefront by sampling it on a 201x201 grid over the
    'annular aperture between the central obscuration CO and the unit radius.

    Dim r, ybase, xbase As Double
    Dim Radius, RCol, RRow As Double
    Dim NumPoints As Double
    Dim Sum2 As Double


    NumPoints = 0.0#
    RRow = -100.0#
    Do While RRow <= 100.0#
      RCol = -100.0#
      Do While RCol <= 100.0#
        Radius = (Math.Sqrt(RRow ^ 2 + RCol ^ 2)) / 100.0#
        ' Samples the annulus CO <= r <= 1 on a grid of step 0.01. If CO > 1, no point qualifies
        ' and the result is 0/0, which is NaN.
        If Radius <= 1.0# And Radius >= CO Then
          xbase = RRow / 100.0#  'convert to fractional vales relatve to 1 CO
          ybase = RCol / 100.0#  'convert to fractional vales relatve to 1 CO

          NumPoints += 1.0#
          r = Wavefront(Z, NumZern, xbase, ybase)
          Sum2 += r ^ 2

        End If
        RCol += 1.0#
      Loop
      RRow += 1.0#
    Loop

    ' RMS about zero: no mean is removed, so a constant term adds to the result.
    RMSFromZernikes = Math.Sqrt(Sum2 / NumPoints)

  End Function

  Private Shared Function Wavefront(ByVal Z() As Double, ByVal NumZern As Integer, ByVal U As Double, ByVal V As Double) As Double
    'Supporting function for RMSFromZernikes
    'Works out value of wavefront at fractional position given by U and V, given the
    'set of Zernike coefficients in NumZern
    Dim i As Integer

    Wavefront = 0.0#
    ' The loop is inclusive, so NumZern + 1 terms are summed and Z must have index NumZern.
    For i = 0 To NumZern
      Wavefront += Z(i) * MathLib.Zernike(i, U, V)
    Next

  End Function

  Public Shared Sub Magnitude(ByVal M As Integer, ByVal Cdata(,) As MathLib.Vect2, ByRef Data(,) As Double)

    'This subroutine takes the CData array of Vect2 structures as input.
    'It extracts the magnitude of each point and returns
    'Sqrt(X^2 + Y^2) in the array location

    Dim ImSize, i, j As Integer

    ImSize = 2 ^ M
    ReDim Data(ImSize - 1, ImSize - 1)

    For i = 0 To ImSize - 1
      For j = 0 To ImSize - 1
        Data(i, j) = Math.Sqrt((Cdata(i, j).X ^ 2 + Cdata(i, j).Y ^ 2))
      Next
    Next

  End Sub

  Public Shared Sub Intensity(ByVal M As Integer, ByVal Cdata(,) As MathLib.Vect2, ByRef Data(,) As Double)

    'This subroutine takes the Cdata() array of Vect2 structures as input.
    'It extracts the intensity of each point (X^2+Y^2) and returns
    'X^2 + Y^2 in the array location

    Dim ImSize, i, j As Integer

    ImSize = 2 ^ M
    ReDim Data(ImSize - 1, ImSize - 1)

    For i = 0 To ImSize - 1
      For j = 0 To ImSize - 1
        Data(i, j) = (Cdata(i, j).X ^ 2 + Cdata(i, j).Y ^ 2)
      Next j
    Next

  End Sub

  Public Shared Sub Gamma(ByVal M As Integer, ByVal Gamma As Double, ByVal Din(,) As Double, ByRef Dout(,) As Double)

    'This subroutine applies a gamma correction to the Din array.
    'Each point is raised to the power 1/Gamma and returned in Dout

    Dim GammaX As Double
    Dim ImSize, i, j As Integer

    GammaX = 1.0# / Gamma
    ImSize = 2 ^ M
    ReDim Dout(ImSize - 1, ImSize - 1)

    For i = 0 To ImSize - 1
      For j = 0 To ImSize - 1
        ' Uses Math.Pow, so a negative Din with a non-integer exponent gives NaN.
        Dout(i, j) = (Din(i, j) ^ GammaX)
      Next j
    Next

  End Sub

  Public Shared Sub Real(ByVal M As Integer, ByVal Cdata(,) As MathLib.Vect2, ByRef Data(,) As Double)

    'This subroutine takes the Cdata() array of Vect2 structures as input.
    'It extracts the real part of each point and returns
    'X in the array’s location

    Dim ImSize, i, j As Integer

    ImSize = 2 ^ M
    ReDim Data(ImSize - 1, ImSize - 1)

    For i = 0 To ImSize - 1
      For j = 0 To ImSize - 1
        Data(i, j) = Cdata(i, j).X
      Next
    Next

  End Sub

  Public Shared Sub MakeASD(ByVal M As Double, ByVal Rfried As Double, ByRef Phase(,) As Double)

    'This subroutine creates an Aperture Seeing Disk representing the
    'atmospheric phase error due to the Fried parameter in the
    'incoming light (caused by seeing ). Here we use the model:
    '      5/6
    '-3.6667
    'D_fried
    'S = 28.4*--------------*F*P
    '           -1/6             f
    'r
    'The 1/3 power Kolmogorov spectrum
    'force 8,
    'Up to k=5,6 with a rms height of about 44nm at 1 arc second.
    'At l/D=16, and at l/D= 256 the power is given as 2.5e-3.
    '
    'The real and imaginary parts of the resulting array contain the real and imaginary aberrations for the ASD
    '
    'Parameters
    'M -  The size of the array to NxN where N=2^M. Generally M<=9
    'Rfried - The Fried parameter
    'Phase(,) - The phase of the aperture disk, taken from the real part
    '   of the transformed complex array
    '
    Const DforTest As Double = 57.0#

    Dim SimSize As Integer
    Dim Phi As Double
    Dim Radius As Double
    Dim ix, iy As Integer
    Dim r As Double
    ' An unseeded Random draws a different screen on each call. On .NET Framework, instances made
    ' within the same clock tick share a seed.
    Dim ran As New Random
    Dim Cdata(,) As MathLib.Vect2

    ReDim Cdata(1, 1)

    ' M is Double here; a non-integer M would make SimSize a rounded non-power of two.
    SimSize = 2 ^ M
    ReDim Phase(SimSize - 1, SimSize - 1)
    ReDim Cdata(SimSize - 1, SimSize - 1)

    For ix = 0 To SimSize - 1
      For iy = 0 To SimSize - 1
        'Working in Polar coordinates
        Radius = Math.Sqrt((ix - SimSize / 2.0#) ^ 2 + (iy - SimSize / 2.0#) ^ 2)
        ' The centre frequency is left at zero: no piston term, and it avoids Radius^(-11/3) at
        ' Radius = 0.
        If (Radius > 0.0#) Then
          ' Amplitude goes as Radius^(-11/6), so power goes as the Kolmogorov k^(-11/3) with an
          ' r0^(-5/3) factor. Doubling Radius scales amplitude by about 0.28.
          r = Math.Sqrt(Rfried ^ (-1.6667) * ran.NextDouble * Radius ^ (-110.0# / 30))
          ' Boosts the lowest frequencies: the factor is 1.67 at Radius = 1 and 1.02 at Radius = 10.
          r = r * (1.0# + Math.Exp(-Radius / 2.5))
          'By trial and error guess at what is the correct value to produce a rough fit to "20 second" for D=256.0#
          r = r * DforTest * (SimSize / 512) ^ 0.83335
          Phi = 2 * Math.PI * ran.NextDouble()
          'this version puts each point into an array
          Cdata(ix, iy).X = r * Math.Cos(Phi)
          Cdata(ix, iy).Y = r * Math.Sin(Phi)

        Else
          'This version puts each point into an array
          Cdata(ix, iy).X = 0.0#
          Cdata(ix, iy).Y = 0.0#
        End If
      Next
    Next

    'Now make a complex array CDATA with the phase data set up
    ReOrder(M, Cdata)
    ' ReOrder has moved the centre to index 0 before this inverse, unscaled transform.
    CFFT2D(False, M, Cdata)
    ' Only the real part is kept as the phase screen.
    Real(M, Cdata, Phase)

  End Sub

  Public Shared Sub AddSource(ByVal M As Integer, ByVal Xpix As Double, ByVal YPix As Double, ByVal Intensity As Double, ByRef CData(,) As MathLib.Vect2)

    Dim ix, iy, ArraySize As Integer
    Dim Phi As Double

    ArraySize = CInt(2 ^ M)

    ' Adds to CData rather than replacing it, so CData must already be N by N.
    For ix = 0 To ArraySize - 1
      For iy = 0 To ArraySize - 1
        'Strategy is to add in a source at an angle given by Xtilt to the
        'satellite beam ...
        Phi = ix * Xpix + iy * YPix
        CData(ix, iy).X += Intensity * Math.Cos(Phi)
        CData(ix, iy).Y += Intensity * Math.Sin(Phi)
      Next
    Next


  End Sub

  Public Shared Sub Autocorrelate(ByVal M As Integer, ByVal Data(,) As Double, ByRef AC(,) As MathLib.Vect2)

    'This function takes the data array (Data), makes an array of complex numbers CDATA, and performs an autocorrelation
    'on the data. The result is to get an array that has the same dimension as the input array. Essentially, we multiply
    'each point in the array by every other point and integrate the product. Each element of CDATA at the end of the calculation
    'is the result of the integration.
    'The end result is a set of complex vectors in AC with real parts that form the autocorrelated array.

    Dim ArraySize, i, j As Integer

    'First turn into a complex vector
    ArraySize = 2 ^ M
    ReDim AC(ArraySize - 1, ArraySize - 1)

    For i = 0 To ArraySize - 1
      For j = 0 To ArraySize - 1
        AC(i, j).X = Data(i, j)
        AC(i, j).Y = 0.0#
      Next
    Next

    ' Unscaled transform; the forward pass below divides by N^2. For real input this gives a
    ' circular autocorrelation with zero lag at (0, 0), where AC(0,0).X = sum of Data^2.
    CFFT2D(False, M, AC)
    For i = 0 To ArraySize - 1
      For j = 0 To ArraySize - 1
        ' |F|^2 is the power spectrum; its transform is the autocorrelation, which wraps around
        ' the edges.
        AC(i, j).X = AC(i, j).X ^ 2 + AC(i, j).Y ^ 2
        AC(i, j).Y = 0.0#
      Next
    Next
    CFFT2D(True, M, AC)

  End Sub

End Class
