Option Strict Off
Option Explicit On

''  Conversion von UTM nach Geogr. Koord. und umgekehrt ( im Visual Basic )
''
''  Aufgrund von "Converting Between UTM, MGRS and Geodetic Coordinates"

Public NotInheritable Class UTMUmrechner

  ''' <summary>
  ''' Semi-axes are instance state shared by every conversion on this object; the defaults equal
  ''' Hayford(), and WGS84() or Bessel() must be called before converting when another ellipsoid is
  ''' wanted.
  ''' </summary>
  Public sm_a As Double = 6378388 'Major Halbachse in m,
  Public sm_b As Double = 6356911.9461279465 ' Minor Halbachse in m ,

  Public Const UTMScaleFactor As Double = 0.9996  'Deutschland

  ''' <summary>
  ''' Degrees per radian (180 / pi); dividing by it converts degrees to radians, multiplying
  ''' converts back.
  ''' </summary>
  Const cRohGrad As Double = 57.29577951308232

  Public Sub WGS84()
    sm_a = 6378137
    sm_b = 6356752.314245179
  End Sub

  Public Sub Hayford()
    sm_a = 6378388
    sm_b = 6356911.9461279465
  End Sub

  Public Sub Bessel()
    sm_a = 6377397.155
    sm_b = 6356078.962821751
  End Sub

  Private Shared Function DegToRad(ByVal deg As Double) As Double
    Return deg / 180.0 * Math.PI
  End Function

  Private Shared Function RadToDeg(ByVal Rad As Double) As Double
    Return Rad / Math.PI * 180.0
  End Function

  ''' <summary>
  ''' phi in radians; returns the meridian arc from the equator in metres, negative for southern
  ''' latitudes.
  ''' </summary>
  Private Function ArcLengthOfMeridian(ByVal phi As Double) As Double
    ' /* Precalculate n */
    Dim n As Double = (sm_a - sm_b) / (sm_a + sm_b)
    ' Powers of n, the ellipsoid's third flattening, used by the series below.
    Dim n2 As Double = n * n
    Dim n3 As Double = n * n * n
    Dim n4 As Double = n * n * n * n
    Dim n5 As Double = n * n * n * n * n
    ' /* Precalculate alpha */
    Dim alpha As Double = ((sm_a + sm_b) / 2.0) * (1.0 + (n2 / 4.0) + (n4 / 64.0))
    ' /* Precalculate beta */
    Dim beta As Double = (-3.0 * n / 2.0) + (9.0 * n3 / 16.0) + (-3.0 * n5 / 32.0)
    ' /* Precalculate gamma */
    Dim Gamma As Double = (15.0 * n2 / 16.0) + (-15.0 * n4 / 32.0)
    ' /* Precalculate delta */
    Dim Delta As Double = (-35.0 * n3 / 48.0) + (105.0 * n5 / 256.0)
    ' /* Precalculate epsilon */
    Dim Epsilon As Double = (315.0 * n4 / 512.0)

    ' /* Now calculate the sum of the series and return */
    Return alpha * (phi + (beta * Math.Sin(2.0 * phi)) + (Gamma * Math.Sin(4.0 * phi)) + (Delta * Math.Sin(6.0 * phi)) + (Epsilon * Math.Sin(8.0 * phi)))

  End Function

  Private Shared Function UTMCentralMeridian(ByVal zone As Double) As Double
    ' Zones are 6 degrees wide, starting at 180 W; zone 32 gives -183 + 192 = 9 degrees east.
    Return DegToRad(-183.0 + (zone * 6.0))

  End Function

  ''' <summary>
  ''' Inverse of ArcLengthOfMeridian: y is an unscaled arc length in metres, the result the latitude
  ''' in radians with that arc.
  ''' </summary>
  Private Function FootpointLatitude(ByVal y As Double) As Double
    ' /* Precalculate n (Eq. 10.18) */
    Dim n As Double = (sm_a - sm_b) / (sm_a + sm_b)
    ' /* Precalculate alpha_ (Eq. 10.22) */
    '  /* (Same as alpha in Eq. 10.17) */
    Dim alpha_ As Double = ((sm_a + sm_b) / 2.0) * (1 + (Math.Pow(n, 2.0) / 4.0) + (Math.Pow(n, 4.0) / 64.0))
    ' /* Precalculate y_ (Eq. 10.23) */
    Dim y_ As Double = y / alpha_

    ' /* Precalculate beta_ (Eq. 10.22) */
    Dim beta_ As Double = (3.0 * n / 2.0) + (-27.0 * Math.Pow(n, 3.0) / 32.0) + (269.0 * Math.Pow(n, 5.0) / 512.0)
    ' /* Precalculate gamma_ (Eq. 10.22) */
    Dim gamma_ As Double = (21.0 * Math.Pow(n, 2.0) / 16.0) + (-55.0 * Math.Pow(n, 4.0) / 32.0)
    ' /*  Precalculate delta_ (Eq. 10.22) */
    Dim delta_ As Double = (151.0 * Math.Pow(n, 3.0) / 96.0) + (-417.0 * Math.Pow(n, 5.0) / 128.0)
    ' /*  Precalculate epsilon_ (Eq. 10.22) */
    Dim epsilon_ As Double = (1097.0 * Math.Pow(n, 4.0) / 512.0)

    ' /* Now calculate the sum of the series (Eq. 10.21) */
    Return y_ + (beta_ * Math.Sin(2.0 * y_)) + (gamma_ * Math.Sin(4.0 * y_)) + (delta_ * Math.Sin(6.0 * y_)) + (epsilon_ * Math.Sin(8.0 * y_))
  End Function

  ''' <summary>
  ''' All angles in radians. Output is unscaled and has no false easting or northing; x is negative
  ''' west of lambda0.
  ''' </summary>
  Private Sub MapLatLonToXY(ByVal phi As Double, ByVal lambda As Double, ByVal lambda0 As Double, ByRef xOut As Double, ByRef yout As Double)

    Dim cos_phi As Double = Math.Cos(phi)
    Dim cos2 As Double = cos_phi * cos_phi
    ' /* Precalculate coefficients for transverse mercator with 6th order terms */
    Dim a2 As Double = sm_a * sm_a
    Dim b2 As Double = sm_b * sm_b
    ' Second eccentricity squared; nu2 below scales it with the latitude.
    Dim ep2 As Double = (a2 - b2) / b2
    Dim nu2 As Double = ep2 * cos2
    ' Prime-vertical radius of curvature, a^2 / (b * sqrt(1 + nu2)), in metres.
    Dim N As Double = a2 / (sm_b * Math.Sqrt(1.0 + nu2))
    Dim tan_phi As Double = Math.Tan(phi)
    Dim t As Double = tan_phi * tan_phi
    Dim l As Double = lambda - lambda0
    '/* Must use the form(6.6) or (6.7), the(6.5) form fails.
    Dim l3Coef As Double = 1.0 - t + nu2
    Dim l4Coef As Double = 5.0 - t + 9.0 * nu2 + 4.0 * (nu2 * nu2)
    Dim l5Coef As Double = 5.0 - 18.0 * t + (t * t) + 14.0 * nu2 - 58.0 * t * nu2
    Dim l6Coef As Double = 61.0 - 58.0 * t + (t * t) + 270.0 * nu2 - 330.0 * t * nu2
    Dim l7Coef As Double = 61.0 - 479.0 * t + 179.0 * (t * t) - (t * t * t)
    Dim l8Coef As Double = 1385.0 - 3111.0 * t + 543.0 * (t * t) - (t * t * t)

    ' /* Calculate easting (x) */
    xOut = N * cos_phi * l + (N / 6.0 * Math.Pow(cos_phi, 3.0) * l3Coef * Math.Pow(l, 3.0)) + (N / 120.0 * Math.Pow(cos_phi, 5.0) * l5Coef * Math.Pow(l, 5.0)) + (N / 5040.0 * Math.Pow(cos_phi, 7.0) * l7Coef * Math.Pow(l, 7.0))

    ' /* Calculate northing (y) */
    yout = ArcLengthOfMeridian(phi) + (tan_phi / 2.0 * N * cos2 * Math.Pow(l, 2.0)) + (tan_phi / 24.0 * N * Math.Pow(cos_phi, 4.0) * l4Coef * Math.Pow(l, 4.0)) + (tan_phi / 720.0 * N * Math.Pow(cos_phi, 6.0) * l6Coef * Math.Pow(l, 6.0)) + (tan_phi / 40320.0 * N * Math.Pow(cos_phi, 8.0) * l8Coef * Math.Pow(l, 8.0))
  End Sub

  ''' <summary>
  ''' x is the distance from the central meridian and y the northing, both unscaled in metres; Lat
  ''' and Lon come back in radians.
  ''' </summary>
  Private Sub MapXYToLatLon(ByVal x As Double, ByVal y As Double, ByVal lambda0 As Double, ByRef Lat As Double, ByRef Lon As Double)
    ' /*  Get the value of phif, the footpoint latitude. */
    Dim phif As Double = FootpointLatitude(y)
    ' /*  Precalculate ep2  */
    Dim ep2 As Double = ((Math.Pow(sm_a, 2.0)) - (Math.Pow(sm_b, 2.0))) / Math.Pow(sm_b, 2.0)
    ' /*  Precalculate cos (phif)  */
    Dim cf As Double = Math.Cos(phif)
    ' /*  Precalculate nuf2  */
    Dim nuf2 As Double = ep2 * Math.Pow(cf, 2.0)
    ' /*  Precalculate Nf and initialize Nfpow  */
    Dim Nf As Double = Math.Pow(sm_a, 2.0) / (sm_b * Math.Sqrt(1.0 + nuf2))
    ' Nfpow is raised one power per step below, so x1frac through x8frac use Nf^1 to Nf^8 in that
    ' order.
    Dim Nfpow As Double = Nf

    ' /*  Precalculate tf  */
    Dim tf As Double = Math.Tan(phif)
    Dim tf2 As Double = tf * tf
    Dim tf4 As Double = tf2 * tf2

    ' /*  Precalculate fractional coefficients for x**n in the equations below to simplify the expressions for latitude and longitude. */
    Dim x1frac As Double = 1.0 / (Nfpow * cf)

    Nfpow *= Nf ' /* now equals Nf**2) */
    Dim x2frac As Double = tf / (2.0 * Nfpow)

    Nfpow *= Nf ' /* now equals Nf**3) */
    Dim x3frac As Double = 1.0 / (6.0 * Nfpow * cf)

    Nfpow *= Nf ' /* now equals Nf**4) */
    Dim x4frac As Double = tf / (24.0 * Nfpow)

    Nfpow *= Nf ' /* now equals Nf**5) */
    Dim x5frac As Double = 1.0 / (120.0 * Nfpow * cf)

    Nfpow *= Nf ' /* now equals Nf**6) */
    Dim x6frac As Double = tf / (720.0 * Nfpow)

    Nfpow *= Nf ' /* now equals Nf**7) */
    Dim x7frac As Double = 1.0 / (5040.0 * Nfpow * cf)

    Nfpow *= Nf ' /* now equals Nf**8) */
    Dim x8frac As Double = tf / (40320.0 * Nfpow)

    ' /*  Precalculate polynomial coefficients for x**n.
    '         -- x**1 does not have a polynomial coefficient.  */
    Dim x2poly As Double = -1.0 - nuf2
    Dim x3poly As Double = -1.0 - 2 * tf2 - nuf2

    Dim x4poly As Double = 5.0 + 3.0 * tf2 + 6.0 * nuf2 - 6.0 * tf2 * nuf2 - 3.0 * (nuf2 * nuf2) - 9.0 * tf2 * (nuf2 * nuf2)
    Dim x5poly As Double = 5.0 + 28.0 * tf2 + 24.0 * tf4 + 6.0 * nuf2 + 8.0 * tf2 * nuf2
    Dim x6poly As Double = -61.0 - 90.0 * tf2 - 45.0 * tf4 - 107.0 * nuf2 + 162.0 * tf2 * nuf2
    Dim x7poly As Double = -61.0 - 662.0 * tf2 - 1320.0 * tf4 - 720.0 * (tf4 * tf2)
    Dim x8poly As Double = 1385.0 + 3633.0 * tf2 + 4095.0 * tf4 + 1575.0 * (tf4 * tf2)

    ' /* Calculate latitude */
    Lat = phif + x2frac * x2poly * (x * x) + x4frac * x4poly * Math.Pow(x, 4.0) + x6frac * x6poly * Math.Pow(x, 6.0) + x8frac * x8poly * Math.Pow(x, 8.0)

    ' /*  Calculate longitude  */
    Lon = lambda0 + x1frac * x + x3frac * x3poly * Math.Pow(x, 3.0) + x5frac * x5poly * Math.Pow(x, 5.0) + x7frac * x7poly * Math.Pow(x, 7.0)

  End Sub

  ''' <summary>
  ''' Breite and Laenge are in degrees. There is no hemisphere flag; the sign of the northing
  ''' decides it.
  ''' </summary>
  Public Sub LatLonToUTMXY(ByVal Breite As Double, ByVal Laenge As Double, ByVal zone As Double, ByRef xOut As Double, ByRef yOut As Double)
    ' Converts both angles to radians before projecting.
    Breite /= cRohGrad
    Laenge /= cRohGrad
    MapLatLonToXY(Breite, Laenge, UTMCentralMeridian(zone), xOut, yOut)
    ' /* Adjust easting and northing for UTM system. */
    xOut = xOut * UTMScaleFactor + 500000.0
    yOut = yOut * UTMScaleFactor
    ' Southern points come out with negative northing; adding the 10,000,000 m false northing
    ' keeps them positive.
    If yOut < 0.0 Then
      yOut += 10000000.0
    End If
  End Sub

  ''' <summary>
  ''' lat and lon come back in radians from MapXYToLatLon and are not converted to degrees here,
  ''' unlike GaussGeogr.
  ''' </summary>
  Public Sub UTMXYToLatLon(ByVal x As Double, ByVal y As Double, ByVal zone As Integer, ByVal southhemi As Boolean, ByRef lat As Double, ByRef lon As Double)

    If zone = 0 Then
      ' With zone 0 the zone is read from the millions digit of the easting: 32512345 gives zone
      ' 32 and x = 512345.
      zone = CInt(Math.Floor(x / 1000000))
      x = x Mod 1000000
    End If

    ' An easting that still carries a zone prefix while an explicit zone is given has the prefix
    ' dropped; the passed zone is kept.
    If x > 999999 Then
      x = x Mod 1000000
    End If

    x -= 500000.0
    x /= UTMScaleFactor

    '  /* If in southern hemisphere, adjust y accordingly. */

    If southhemi Then
      y -= 10000000.0
    End If

    y /= UTMScaleFactor

    Dim cm As Double = UTMCentralMeridian(zone)

    MapXYToLatLon(x, y, cm, lat, lon)

  End Sub

  Public Sub GKXYToLatLon(ByVal x As Double, ByVal y As Double, ByVal zone As Integer, ByVal southhemi As Boolean, ByRef lat As Double, ByRef lon As Double)
    ' Only the 500,000 m false easting is removed, so x must come without the zone prefix; no
    ' scale factor is divided out.
    x -= 500000.0 'Streifenbreite 3 Grad

    '  /* If in southern hemisphere, adjust y accordingly. */

    If southhemi Then
      y -= 10000000.0
    End If
    ' The Gauss-Krueger central meridian is 3 degrees times the zone; zone 3 gives 9 degrees.
    Dim cm As Double = DegToRad(3.0 * zone)

    MapXYToLatLon(x, y, cm, lat, lon)

  End Sub

  ''' <summary>
  ''' Laenge and Breite are in degrees, in the opposite order to LatLonToUTMXY. Meridian is read as
  ''' the zone number and is not changed here.
  ''' </summary>
  Public Sub GeogrGauss(ByVal Laenge As Double, ByVal Breite As Double, ByRef Meridian As Integer, ByRef Rechtswert As Double, ByRef Hochwert As Double)

    ' Umrechnung in Gauss-Krüger-Koordinaten, Bessel, Teilprojektion
    Dim phi, l, t, eta2, V, C As Double

    Dim a, b, eta, ea, eb, ec, ed As Double
    Dim ee, ef, eg As Double

    Dim Mer As Integer

    'Ellipsoid-Halbachsen
    a = sm_a
    b = sm_b

    'Exzentrizität
    ea = (a ^ 2 - b ^ 2) / a ^ 2
    eb = (a ^ 2 - b ^ 2) / b ^ 2


    'Mittelpunkt des Projektionsstreifens (in Grad)
    Mer = Meridian * 3

    'Winkelabstand zum Streifenmittelpunkt (im Bogenmaß)
    l = (Laenge - Mer) / cRohGrad

    Breite = Breite / cRohGrad
    phi = Breite

    'Abplattung
    eta = (a - b) / (a + b)
    'Krümmungshalbmesser im Breitengrad phi (in m)

    ec = (a + b) / 2 * (1 + (1 / 4) * eta ^ 2 + (1 / 64) * eta ^ 4)

    ed = -(3 / 2) * eta + (9 / 16) * eta ^ 3 - (3 / 32) * eta ^ 5

    ee = (15 / 16) * eta ^ 2 - (15 / 32) * eta ^ 4

    ef = -(35 / 48) * eta ^ 3 + (105 / 256) * eta ^ 5

    eg = (315 / 512) * eta ^ 4

    'Meridianbogenlänge vom Äquator
    C = ec * (phi + ed * Math.Sin(2 * phi) + ee * Math.Sin(4 * phi) + ef * Math.Sin(6 * phi) + eg * Math.Sin(8 * phi))

    'Zweite num. Exzentrizität
    eta2 = Math.Sqrt((eb) * Math.Cos(phi) ^ 2)

    'Tangente des Breitengrads
    t = Math.Tan(phi)

    'Krümmungshalbmesser im Abstand l vom Streifen-Mittelpunkt (in m)
    V = (a ^ 2) / (b * Math.Sqrt(1 + eta2 ^ 2))

    'Hochwert (Nord) in m
    Hochwert = C + (t / 2) * V * (Math.Cos(phi) ^ 2) * (l ^ 2) + _
                    (t / 24) * V * (Math.Cos(phi) ^ 4) * (5 - (t ^ 2) + 9 * eta2 ^ 2 + 4 * (eta2 ^ 4)) * (l ^ 4) + _
                        (t / 720) * V * (Math.Cos(phi) ^ 6) * (61 - 58 * t ^ 2 + t ^ 4 + 270 * eta2 ^ 2 - 330 * t ^ 2 * eta2 ^ 2) * l ^ 6 + _
                            (t / 40320) * V * (Math.Cos(phi) ^ 8) * (1385 - 3111 * t ^ 2 + 543 * t ^ 4 - t ^ 6) * l ^ 8

    'Rechtswert (East) in m
    Rechtswert = V * Math.Cos(phi) * l + (1 / 6) * V * Math.Cos(phi) ^ 3 * (1 - t ^ 2 + eta2 ^ 2) * l ^ 3 + _
                    (1 / 120) * V * (Math.Cos(phi) ^ 5) * (5 - 18 * t ^ 2 + t ^ 4 + 14 * eta2 ^ 2 - 58 * t ^ 2 * eta2 ^ 2) * (l ^ 5) + _
                        (1 / 5040) * V * (Math.Cos(phi) ^ 7) * (61 - 479 * t ^ 2 + 179 * t ^ 4 - t ^ 6) * (l ^ 7)

    ' Mer / 3 is the zone again, so zone 3 adds 3,500,000 m: zone prefix plus 500,000 m false
    ' easting.
    Rechtswert = Rechtswert + (Mer / 3 + (1 / 2)) * 1000000

  End Sub

  ''' <summary>
  ''' Returns degrees. With Meridian = 0 the zone is taken from the millions digit of Rechtswert and
  ''' written back to the caller.
  ''' </summary>
  Public Sub GaussGeogr(ByVal Rechtswert As Double, ByVal Hochwert As Double, ByRef Laenge As Double, ByRef Breite As Double, ByRef Meridian As Integer)

    ' Umrechnung aus Gauss-Krüger-Koordinaten im
    ' Bessel (Hayford)-Ellipsoid, Teilsystem
    Dim phi, l, t, x, y, eta2, V As Double

    Dim a, b, eta, ea, eb, ec, ed As Double
    Dim ee, ef, eg As Double
    Dim Mer As Integer

    'Ellipsoid-Halbachsen
    a = sm_a
    b = sm_b

    'Exzentrizität
    ea = (a ^ 2 - b ^ 2) / a ^ 2
    eb = (a ^ 2 - b ^ 2) / b ^ 2

    Dim Hoch As Double

    'sichern
    Hoch = Hochwert

    'Mittelpunkt des Projektionsstreifens (in Grad)
    If Meridian = 0 Then Meridian = CInt(CInt(Rechtswert) \ 1000000)
    Mer = Meridian * 3

    ' A Hochwert under 1,000,000 is taken as missing its leading 5 million. Hochwert is copied
    ' beforehand and restored at the end, so the caller's value is unchanged.
    If Hochwert < 1000000 Then Hochwert = Hochwert + 5000000

    ' A Rechtswert without zone prefix gets it added, so the subtraction below always yields the
    ' offset from the central meridian.
    If Rechtswert < 1000000 Then Rechtswert = Rechtswert + Meridian * 1000000

    'Abstand des Punktes vom Mittelmeridian
    x = Rechtswert - Meridian * 1000000.0 - 500000

    'Rechtswert (x) -500000, da 3 Ordnung nicht mehr mit Meridian *1000000,
    'so wie in WWG01 eingetragen

    'Abplattung
    eta = (a - b) / (a + b)

    'Krümmungshalbmesser im Breitengrad phi (in m)
    ec = (a + b) / 2 * (1 + (1 / 4) * eta ^ 2 + (1 / 64) * eta ^ 4)

    ed = (3 / 2) * eta - (27 / 32) * eta ^ 3 + (269 / 512) * eta ^ 5

    ee = (21 / 16) * eta ^ 2 - (55 / 32) * eta ^ 4

    ef = (151 / 96) * eta ^ 3 - (417 / 128) * eta ^ 5

    eg = (1097 / 512) * eta ^ 4

    'Näherung der Breite (im Bogenmaß)
    phi = Hochwert / ec

    'Bestimmung der Fußpunktbreite (im Bogenmaß)
    y = ed * Math.Sin(2 * phi) + ee * Math.Sin(4 * phi) + ef * Math.Sin(6 * phi) + eg * Math.Sin(8 * phi)
    phi = System.Math.Abs(phi + y)

    'Zweite num. Exzentrizität
    eta2 = Math.Sqrt((eb) * Math.Cos(phi) ^ 2)

    'Großer Halbmesser der konformen Kugel (in m)
    V = (a ^ 2) / (b * Math.Sqrt(1 + eta2 ^ 2))
    'Tangente des Breitengrads
    t = Math.Tan(phi)

    'Breite aus der Fußpunktbreite phi
    Breite = phi + t / (2 * V ^ 2) * (-1 - eta2 ^ 2) * x ^ 2 + _
                    t / (24 * V ^ 4) * (5 + 3 * t ^ 2 + 6 * eta2 ^ 2 - 6 * t ^ 2 * eta2 ^ 2 - _
                        3 * eta2 ^ 4 - 9 * t ^ 2 * eta2 ^ 4) * x ^ 4 + t / (720 * V ^ 6) * (-61 - 90 * t ^ 2 - 45 * t ^ 4 - 107 * eta2 ^ 2 + 162 * t ^ 2 * eta2 ^ 2 + _
                            45 * t ^ 4 * eta2 ^ 2) * x ^ 6 + t / (40320 * V ^ 8) * (1385 + 3633 * t ^ 2 + 4095 * t ^ 4 + 1575 * t ^ 6) * x ^ 8

    'Breite in Grad
    Breite = Breite * cRohGrad

    'Bestimmung des Längenunterschieds zum Mittelmeridian (im Bogenmaß)
    l = 1 / (V * Math.Cos(phi)) * x + _
            1 / (6 * V ^ 3 * Math.Cos(phi)) * (-1 - 2 * t ^ 2 - eta2 ^ 2) * x ^ 3 + _
                1 / (120 * V ^ 5 * Math.Cos(phi)) * (5 + 28 * t ^ 2 + 24 * t ^ 4 + 6 * eta2 ^ 2 + 8 * t ^ 2 * eta2 ^ 2) * x ^ 5 + _
                    1 / (5040 * V ^ 7 * Math.Cos(phi)) * (-61 - 662 * t ^ 2 - 1320 * t ^ 4 - 720 * t ^ 6) * x ^ 7

    'Länge in Grad
    Laenge = Mer + l * cRohGrad

    'zurücksetzen
    Hochwert = Hoch

  End Sub


End Class
