Partial Public Class MainForm
    Inherits System.Windows.Forms.Form

#Region "Private variables" 'Names are self-explanatory

    'Global variables

    Private Structure POINTAPI
        Dim X As Integer
        Dim y As Integer
    End Structure

    Private Structure MSG
        Dim hwnd As Integer
        Dim Message As Integer
        Dim wParam As Integer
        Dim lParam As Integer
        Dim time As Integer
        Dim pt As POINTAPI
    End Structure

#End Region

    ''' <summary>
    ''' Converts the Lat/Lon fields (degrees) into the North/East fields as RT 90 grid metres.
    ''' Height is never assigned, so it stays 0 and the point is taken on the ellipsoid surface.
    ''' </summary>
    Private Sub Svenska() 'Translation from Degree to RT90 by Svenska Toppografiska Karet

    Dim a As Long
    Dim e2, b_mm, c, d, e, f, g, h, M0 As Double
    Dim N, xM, yM, zM, xMap, yMap, zMap, p, m3, fi_bar, dPhi, dla_bar_rad, Phi, DN As Double
    Dim baser, BS2n, BS3n, BS4n, AS1n, AS2n, AS3n, AS4n As Double
    Dim Height, dla_bar, B As Single

    a = 6378137
    e2 = 0.0066943800229
    b_mm = 3.70731497583841000000E-0005
    g = 2.56937402514295E-0007
    h = 1.94823279410055E-0009
    c = 0.8352252722742940000000E-0003
    d = 0.756304828217490000000E-0006
    e = 0.118691336325907000000E-0008
    f = 0.241419933265260000000E-0011
    M0 = 6.36674252023404E+0006
    ' Central meridian in degrees. The longitude difference dla_bar - LongZero is measured from
    ' it.
    Const LongZero As Double = 15.8082777

    'N.B.!!
    'WGS-84 Coordinates has to be transferred to the Bessel spheroid before
    'calculating the RT 90 (RT = "Rikets triangulationssystem") coordinates.

    'a = Greater radius of the spheroid
    'e2 = the square of the eccentricity
    'Lat = the latitude of the point to be transfered into RT 90
    'Lon = the longitude of the point to be transfered into RT 90

    N = a / (((1 - e2 * (Math.Sin(Lat * Math.PI / 180)) ^ 2)) ^ 0.5)

    ' Geocentric Cartesian coordinates on the WGS-84 ellipsoid, in metres.
    xM = (N + Height) * Math.Cos(Lat * Math.PI / 180) * Math.Cos(Lon * Math.PI / 180) 'the post decimal-point form of the X coordinat.
    yM = (N + Height) * Math.Cos(Lat * Math.PI / 180) * Math.Sin(Lon * Math.PI / 180) 'the post decimal-point form of the Y coordinat.
    zM = ((N * (1 - e2)) + Height) * Math.Sin(Lat * Math.PI / 180) 'the post decimal-point form of the Z coordinat.
    'xM = X coordinate of the point to be transfered into RT 90
    'yM = Y coordinate of the point to be transfered into RT 90
    'zM = Z coordinate of the point to be transfered into RT 90

    ' +++++++++++ The coordinates has to be transferred to the Bessel
    'spheroid first before calculating the RT 90 coordinates.
    'Rt 90 uses values derived from the Bessel spheroid.

    ' The constants all.... will transfer the GPS coordinates into Bessel specfication
    xMap = xM - 0.000038117239 * yM - 0.000008810252 * zM - 416.1546508
    ' A small rotation plus a translation in metres, applied to all three axes together. It moves
    ' the point into the Bessel frame.
    yMap = yM + 0.000038117239 * xM + 0.000004123137 * zM - 98.36878004
    zMap = 0.000008810252 * xM - yM * 0.000004123137 + zM - 585.9905459

    'xMap = X coordinate of the point transfered into RT 90 and converted to the Bessel spheroid defined earth shaped model
    'yMap = Y coordinate of the point transfered into RT 90 and converted to the Bessel spheroid defined earth shaped models
    'zMap = Z coordinate of the point transfered into RT 90 and converted to the Bessel spheroid defined earth shaped model

    'a = Greater radius of the Bessel spheroid
    'e2 = the squared eccentricity of the Bessel spheroid
    a = 6377397
    ' From here on a and e2 hold the Bessel values. Everything above this line must keep using the
    ' WGS-84 values, so these assignments cannot move up.
    e2 = 0.00667437223180215

    ' ArcB and ArcB_res are shared fields that pass the argument to Arctan and carry its result
    ' back. Each call needs ArcB set just before it, and ArcB_res must be read before the next
    ' call.
    ArcB = Val(yMap) / Val(xMap)
    Arctan()
    dla_bar = ArcB_res
    ' Distance from the polar axis.
    p = (xMap ^ 2 + yMap ^ 2) ^ 0.5
    ArcB = zMap / (p * (1 - e2) ^ 0.5)
    Arctan()
    m3 = ArcB_res
    ' One-step Bowring formula. It uses the angle m3 from the line above to get the geodetic
    ' latitude B in degrees.
    ArcB = (zMap + a * e2 / (1 - e2) ^ 0.5 * (Math.Sin(m3 * Math.PI / 180)) ^ 3) / (p - a * e2 * (Math.Cos(m3 * Math.PI / 180)) ^ 3)
    Arctan()
    B = ArcB_res

    ' Conformal latitude in degrees, from a series in powers of sin²B.
    fi_bar = B - (Math.Sin(B * Math.PI / 180) * Math.Cos(B * Math.PI / 180) * (e2 + b_mm * (Math.Sin(B * Math.PI / 180)) ^ 2 + g * (Math.Sin(B * Math.PI / 180)) ^ 4 + h * (Math.Sin(B * Math.PI / 180)) ^ 6) * 180 / Math.PI)

    ArcB = (Math.Tan(fi_bar * Math.PI / 180)) / Math.Cos((dla_bar - LongZero) * Math.PI / 180)
    Arctan()
    dPhi = ArcB_res
    dla_bar_rad = Math.Cos(fi_bar * Math.PI / 180) * Math.Sin((dla_bar - LongZero) * Math.PI / 180)
    ' Odd-power series for the inverse hyperbolic tangent of dla_bar_rad. It converges only while
    ' |dla_bar_rad| < 1.
    Phi = dla_bar_rad + (dla_bar_rad ^ 3) / 3 + (dla_bar_rad ^ 5) / 5 + (dla_bar_rad ^ 7) / 7 + (dla_bar_rad ^ 9) / 9 + (dla_bar_rad ^ 11) / 11 + (dla_bar_rad ^ 13) / 13 + (dla_bar_rad ^ 15) / 15 + (dla_bar_rad ^ 17) / 17 + (dla_bar_rad ^ 19) / 19 + (dla_bar_rad ^ 21) / 21 + (dla_bar_rad ^ 23) / 23 + (dla_bar_rad ^ 25) / 25 + (dla_bar_rad ^ 27) / 27

    ' Taylor series for cosh(2Phi), cosh(4Phi), cosh(6Phi) and cosh(8Phi).
    baser = 1 + (2 * Phi) ^ 2 / 2 + (2 * Phi) ^ 4 / 24 + (2 * Phi) ^ 6 / 720 + (2 * Phi) ^ 8 / 40320 + (2 * Phi) ^ 10 / 3628800 + (2 * Phi) ^ 12 / 479001600 + (2 * Phi) ^ 14 / 87178291200
    BS2n = 1 + (4 * Phi) ^ 2 / 2 + (4 * Phi) ^ 4 / 24 + (4 * Phi) ^ 6 / 720 + (4 * Phi) ^ 8 / 40320 + (4 * Phi) ^ 10 / 3628800 + (4 * Phi) ^ 12 / 479001600 + (4 * Phi) ^ 14 / 87178291200
    BS3n = 1 + (6 * Phi) ^ 2 / 2 + (6 * Phi) ^ 4 / 24 + (6 * Phi) ^ 6 / 720 + (6 * Phi) ^ 8 / 40320 + (6 * Phi) ^ 10 / 3628800 + (6 * Phi) ^ 12 / 479001600 + (6 * Phi) ^ 14 / 87178291200
    BS4n = 1 + (8 * Phi) ^ 2 / 2 + (8 * Phi) ^ 4 / 24 + (8 * Phi) ^ 6 / 720 + (8 * Phi) ^ 8 / 40320 + (8 * Phi) ^ 10 / 3628800 + (8 * Phi) ^ 12 / 479001600 + (8 * Phi) ^ 14 / 87178291200

    ' Taylor series for sinh(2Phi) to sinh(8Phi). The higher multiples take more terms because
    ' their arguments are larger.
    AS1n = 2 * Phi + (2 * Phi) ^ 3 / 6 + (2 * Phi) ^ 5 / 120 + (2 * Phi) ^ 7 / 5040 + (2 * Phi) ^ 9 / 362880 + (2 * Phi) ^ 11 / 39916800
    AS2n = 4 * Phi + (4 * Phi) ^ 3 / 6 + (4 * Phi) ^ 5 / 120 + (4 * Phi) ^ 7 / 5040 + (4 * Phi) ^ 9 / 362880 + (4 * Phi) ^ 11 / 39916800
    AS3n = 6 * Phi + (6 * Phi) ^ 3 / 6 + (6 * Phi) ^ 5 / 120 + (6 * Phi) ^ 7 / 5040 + (6 * Phi) ^ 9 / 362880 + (6 * Phi) ^ 11 / 39916800 + (6 * Phi) ^ 13 / 6227020800 + (6 * Phi) ^ 15 / 1307674368000
    AS4n = 8 * Phi + (8 * Phi) ^ 3 / 6 + (8 * Phi) ^ 5 / 120 + (8 * Phi) ^ 7 / 5040 + (8 * Phi) ^ 9 / 362880 + (8 * Phi) ^ 11 / 39916800 + (8 * Phi) ^ 13 / 6227020800 + (8 * Phi) ^ 15 / 1307674368000 + (8 * Phi) ^ 17 / 355687428096000

    DN = dPhi * Math.PI / 180
    ' M0 scales the dimensionless sum into metres.
    North = M0 * (DN + c * Math.Sin(2 * dPhi * Math.PI / 180) * baser + d * Math.Sin(4 * dPhi * Math.PI / 180) * BS2n + e * Math.Sin(6 * dPhi * Math.PI / 180) * BS3n + f * Math.Sin(8 * dPhi * Math.PI / 180) * BS4n)
    ' 15000000000000 / 10000000 = 1,500,000 m is added as a false easting.
    East = M0 * (Phi + c * Math.Cos(2 * dPhi * Math.PI / 180) * AS1n + d * Math.Cos(4 * dPhi * Math.PI / 180) * AS2n + e * Math.Cos(6 * dPhi * Math.PI / 180) * AS3n + f * Math.Cos(8 * dPhi * Math.PI / 180) * AS4n) + (15000000000000 / 10000000)

    End Sub

    ''' <summary>
    ''' Arctan in degrees: it reads ArcB and writes ArcB_res. For ArcB &gt; 1 it uses 90° -
    ''' atan(1/ArcB), so the series argument stays at or below 1. Example: ArcB = 2 gives x = 0.5,
    ''' atan ≈ 0.4636 rad, result ≈ 63.43°. Inputs must not be below -1, since the direct series
    ''' converges only for |x| ≤ 1.
    ''' </summary>
    Public Sub Arctan()

    Dim x, Y As Double

    ' *** Arctan is built here as a series, the way the maple soft explaines it:
    ' *** using Arctan= X-(x^3/3)+(x^5/5) etc.

    If ArcB > 1 Then
        x = 1 / ArcB
        Y = x - (x ^ 3) / 3 + (x ^ 5) / 5 - (x ^ 7) / 7 + (x ^ 9) / 9 - (x ^ 11) / 11 + (x ^ 13) / 13 - (x ^ 15) / 15 + (x ^ 17) / 17 - (x ^ 19) / 19 + (x ^ 21) / 21 - (x ^ 23) / 23 + (x ^ 25) / 25 - (x ^ 27) / 27 + (x ^ 29) / 29 - (x ^ 31) / 31 + (x ^ 33) / 33 - (x ^ 35) / 35
        ArcB_res = ((Math.PI / 2) - Y) * 180 / Math.PI
    Else
        x = ArcB
        Y = x - (x ^ 3) / 3 + (x ^ 5) / 5 - (x ^ 7) / 7 + (x ^ 9) / 9 - (x ^ 11) / 11 + (x ^ 13) / 13 - (x ^ 15) / 15 + (x ^ 17) / 17 - (x ^ 19) / 19 + (x ^ 21) / 21 - (x ^ 23) / 23 + (x ^ 25) / 25 - (x ^ 27) / 27 + (x ^ 29) / 29 - (x ^ 31) / 31 + (x ^ 33) / 33 - (x ^ 35) / 35
        ArcB_res = Val(Y) * 180 / Math.PI
    End If

    End Sub

    Private Sub Pal_Ruller_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Pal_Ruller.Click
    End Sub

    Private Sub picWattefall_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picWattefall.Click
    End Sub

End Class
