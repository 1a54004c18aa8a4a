''' <summary>
''' Computes observation corrections from a date and a star position: Julian Date, local sidereal
''' time, heliocentric Julian Date, fractional epoch, precessed coordinates, and velocity components
''' toward the star from Earth's orbit, Earth's rotation and the Moon. DateJD produces the JD that
''' the other public methods take, with right ascension, declination and site coordinates in
''' radians. Orbit calls the private Koordinaten twice and reads the solar position back from the
''' shared fields X, Y and Z, which LMST also overwrites through Z. Rot uses LMST for the hour
''' angle, Lunar uses Mondkoord for two frame rotations, and PreCorr uses Premat for its matrix.
''' </summary>
Public Class AstroClass

    Private Mat As New MathClass
    Const T0 As Integer = 2415020                           '1900 January 0.5
    Const JUL As Integer = 36525                            'Anzahl Tage in einem Julianischen Jahrhundert

    ''' <summary>
    ''' Koordinaten writes all three fields and Orbit reads them between two calls; LMST also writes
    ''' Z, so a call to LMST in between would change what Orbit reads.
    ''' </summary>
    Dim X As Double                                         ' Koordinanten des Sonnenzentrums relativ zur Erde, X-Richtung
    Dim Y As Double                                         ' Y-Richtung
    Dim Z As Double                                         ' Z-Richtung und Zeitgleichung

    ''' <summary>
    ''' Takes the day from Datum and the clock time from Zeit. Tracing 2000-01-01 12:00:00 gives
    ''' A=730134, B=428, D=1.5 and JD=2451558, then the Gregorian term -13, so the result is
    ''' 2451545.
    ''' </summary>
    Public Function DateJD(ByVal Datum As Date, ByVal Zeit As Date)
        Dim Day As UInt32
        Dim Month As UInt32
        Dim Year As UInt32
        Dim Stunde As UInt32
        Dim Minute As UInt32
        Dim Sekunde As UInt32
        Dim Datum0 As Double
        Dim Zeit0 As Double
        Dim C As Double
        Dim A As Double
        Dim m As Double
        Dim y As Double
        Dim D As Double
        Dim JD As Double
        Dim B As Double
        Dim JDM As Double


        Day = Datum.Day
        Month = Datum.Month
        Year = Datum.Year

        Stunde = Zeit.Hour
        Minute = Zeit.Minute
        Sekunde = Zeit.Second

        ' Packs the date into one comparable number, e.g. 1582-10-15 becomes 1582.1015, so a
        ' single comparison picks the Gregorian correction (C=2) from that day on.
        Datum0 = Year + (Month / 100) + (Day / 10000)
        Zeit0 = Stunde + (Minute / 60) + (Sekunde / 3600)

        If Datum0 < 1582.1015 Then
            C = 1
        Else : C = 2

        End If

        ' January and February count as months 13 and 14 of the previous year, so the leap day
        ' falls at the end of the counted year.
        If Month > 2 Then
            y = Year
            m = Month
        Else
            y = Year - 1
            m = Month + 12
        End If
        A = Int(365.25 * y)
        B = Int(30.6001 * (m + 1))
        D = Day + Zeit0 / 24
        JD = A + B + D + 1720994.5
        ' Gregorian term from the century number: for y=1999, A=19 and B=2-19+4=-13; it is added
        ' only when C is 2.
        A = Int(y / 100)
        B = 2 - A + Int(A / 4)

        If C >= 2 Then

            JDM = JD + B
        Else

            JDM = JD

        End If
        Return (JDM)
    End Function
    ''' <summary>
    ''' Returns local sidereal time in hours. Longitude is in radians and is subtracted, so it
    ''' counts positive westward; the result is not wrapped into 0-24 h.
    ''' </summary>
    Public Function LMST(ByVal JD As Double, ByVal Longitude As Double) As Double
        Dim JD0 As Single
        Dim D As Double
        Dim S0 As Double
        Dim T As Double
        Dim TSV As Double
        ' JD values end in .5 at midnight, so JD0 is the nearest 0h UT at or above Int(JD), and D
        ' is the offset from it as an angle between -π and π.
        JD0 = Int(JD) + (1 / 2)
        D = 2 * Math.PI * (JD - JD0)
        T = (JD0 - T0) / JUL
        S0 = 1.739935934667999 + 628.3319509909095 * T + 0.000006755878646261384 * T * T
        S0 = S0 Mod (2 * Math.PI)
        ' 1.00273790934 turns elapsed solar time into sidereal time; this value is also left in
        ' the shared field Z.
        Z = (1.00273790934 * D) + S0 - Longitude
        TSV = Z * 24 / (2 * Math.PI)
        Return TSV
    End Function
    ''' <summary>
    ''' Computes the Sun's geocentric equatorial rectangular coordinates in AU for the instant JD+F
    ''' and stores them in X, Y and Z instead of returning them; angles are worked in degrees.
    ''' </summary>
    Private Sub Koordinaten(ByVal JD, ByVal F)
        Dim T As Double
        Dim M, W, e, C, Wd, Md, Bd, Bds, Rd, Lw, Eps As Double
        T = ((JD + F) - T0) / JUL                       ' Julian Centuries from epoch 1900.0

        W = (279.69668 + 36000.76892 * T + 0.0003025 * T ^ 2) Mod 360 ' Mittlere Länge
        ' VB's Mod keeps the sign of the dividend, so a date before T0 can leave W negative;
        ' adding 360 brings it back into 0-360.
        If W < 0 Then

            Wd = W + 360
        Else : Wd = W


        End If
        M = (358.47583 + 35999.04975 * T - 0.00015 * T ^ 2 - 0.0000033 * T ^ 3) Mod 360 ' Mittlere Anomalie
        If M < 0 Then

            Md = M + 360
        Else : Md = M


        End If
        e = 0.01675104 - 0.0000418 * T - 0.000000126 * T ^ 3                    'Exzentrizität
        C = (1.91946 - 0.004789 * T - 0.000014 * T ^ 2) * Math.Sin(Mat.Rad(Md)) +
                (0.020094 - 0.0001 * T) * Math.Sin(Mat.Rad(2 * Md)) + 0.000293 * Math.Sin(Mat.Rad(3 * Md))
        ' A negative equation of centre is shifted by 360, which the Mod 360 below removes again.
        If C < 0 Then
            Bd = C + 360
        Else
            Bd = C
        End If

        Lw = (Wd + Bd) Mod 360                                                                  ' Wahre Länge
        Bds = (Md + Bd) Mod 360
        ' Radius vector from the ellipse r = a(1-e²)/(1+e cos ν), with Bds as the true anomaly.
        Rd = 1.0000002 * (1 - e ^ 2) / (1 + e * Math.Cos(Mat.Rad(Bds)))
        Eps = 23.452294 - 0.0130125 * T - 0.00000164 * T ^ 2 + 0.000000503 * T ^ 3    ' Neigung der Ekliptik
        X = Rd * Math.Cos(Mat.Rad(Lw))                                                           ' 3-dim Sonnenkoordinaten
        Y = Rd * Math.Sin(Mat.Rad(Lw)) * Math.Cos(Mat.Rad(Eps))
        Z = Rd * Math.Sin(Mat.Rad(Lw)) * Math.Sin(Mat.Rad(Eps))
    End Sub

    ''' <summary>
    ''' The Sun's position change from JD-0.5 to JD+0.5 stands in for its velocity in AU per day;
    ''' Rektaszension and Deklination are in radians.
    ''' </summary>
    Public Function Orbit(ByVal JD, ByVal Rektaszension, ByVal Deklination) As Double
        Dim C, D, E As Double

        ' The first result must be copied out of X, Y and Z before the second call overwrites
        ' them.
        Koordinaten(JD, 0.5)
        C = X
        D = Y
        E = Z
        Koordinaten(JD, -0.5)
        ' Dot product with the star's unit vector; 1731.5 converts AU/day to km/s, and the minus
        ' sign turns the Sun's apparent motion into Earth's motion.
        Return -1731.5 * ((C - X) * Math.Cos(Rektaszension) * Math.Cos(Deklination) +
                         (D - Y) * Math.Sin(Rektaszension) * Math.Cos(Deklination) +
                         (E - Z) * Math.Sin(Deklination))
    End Function

    ''' <summary>
    ''' Latitude, Deklination and Rektaszension are radians; Longitude is negated before LMST, so
    ''' here it counts positive eastward.
    ''' </summary>
    Public Function Rot(ByVal JD, ByVal Latitude, ByVal Longitude, ByVal Deklination, ByVal Rektaszension) As Double
        Dim R, P, V, TSV As Double
        R = 6378.137 * (0.9983271 + 0.0016764 * Math.Cos(2 * Latitude) - 0.0000035 * Math.Cos(4 * Latitude)) 'Geozentrischer Erdradius
        P = Math.PI * 2 * R * Math.Cos(Latitude)                                                  'Umfang des Breitenkreises
        ' 86164.09 s is the sidereal day. At the equator R = 6378.137 km, P ≈ 40075 km and V ≈
        ' 0.465 km/s.
        V = P / 86164.09                                                                              ' Geschwindigkeit am Beobachtungsort
        TSV = LMST(JD, -Longitude)                                                               'Sternzeit
        ' Hour angle: RA times 12/π gives hours, which are subtracted from sidereal time, shifted
        ' by 24, wrapped and scaled to degrees; e.g. 8 h sidereal time and RA π/3 (4 h) give 60°.
        TSV = ((((TSV - 12 / Math.PI * Rektaszension) + 24) Mod 24) * 360) / 24

        ' On the equator with declination 0 and hour angle 90° this is about -0.465 km/s; on the
        ' meridian it is zero.
        Return -V * Math.Cos(Deklination) * Math.Sin(Mat.Rad(TSV))
    End Function
    ''' <summary>
    ''' Rotates the point (a1, b1) into a new spherical frame and returns it through a2 and b2, all
    ''' in radians. ao and bo set rotations about z and then y, and (ap, bp) is the new frame's
    ''' pole, which fixes the last rotation about x.
    ''' </summary>
    Private Sub Mondkoord(ByVal ao As Double, ByVal bo As Double, ByVal ap As Double, ByVal bp As Double, ByVal a1 As Double, ByVal b1 As Double, ByRef a2 As Double, ByRef b2 As Double)
        Dim x1, y1, z1, x2, y2, z2, xs, ys, zs, xb, yb As Double
        x1 = Math.Cos(a1) * Math.Cos(b1)
        y1 = Math.Sin(a1) * Math.Cos(b1)
        z1 = Math.Sin(b1)

        x2 = Math.Cos(ap) * Math.Cos(bp)
        y2 = Math.Sin(ap) * Math.Cos(bp)
        z2 = Math.Sin(bp)

        xs = Math.Sin(ao)
        ys = Math.Cos(ao)
        xb = Math.Sin(bo)
        yb = Math.Cos(bo)

        ' Point and pole get the same rotations, first about z by -ao and then about y by bo, so
        ' they stay in one frame.
        zs = -x2 * xs + y2 * ys
        x2 = x2 * ys + y2 * xs
        y2 = zs

        zs = -x1 * xs + y1 * ys
        x1 = x1 * ys + y1 * xs
        y1 = zs

        zs = -x2 * xb + z2 * yb
        x2 = x2 * yb + z2 * xb
        z2 = zs

        zs = -x1 * xb + z1 * yb
        x1 = x1 * yb + z1 * xb
        z1 = zs

        ' The rotated pole's y2 and z2 act as sine and cosine of the last rotation, which turns a
        ' pole lying in the y-z plane onto the z axis.
        xs = z2
        ys = y2
        zs = y1 * ys + z1 * xs
        y1 = y1 * xs - z1 * ys
        z1 = zs

        a2 = Math.Atan2(y1, x1)
        b2 = Math.Asin(z1)
    End Sub
    ''' <summary>
    ''' Mean lunar elements are worked in degrees from T and then converted; the star is moved into
    ''' ecliptic and then lunar-orbit coordinates before the projection.
    ''' </summary>
    Public Function Lunar(ByVal JD As Double, ByVal ra As Double, ByVal dec As Double) As Double
        Dim T As Double
        Dim eps As Double
        Dim lon, pp, a, c, m, v, l, r, b, B2 As Double
        Dim e As Double
        Dim i As Double
        Dim Anomalie As Double
        Dim Al As Double
        T = (JD - T0) / JUL
        eps = 23.452294 - T * (0.0130125 + T * (0.00000164 - T * 0.000000503))                   ' Erdbahnneigung
        lon = 259.183275 - T * (1934.142008 + T * (0.002078 + T * 0.000002))                         ' Länge Mondknoten
        pp = 270.434164 + T * (481267.88315 + T * (-0.001133 + T * 0.0000019)) - lon                  ' Mittlere Länge des Mondes, vom Knoten gezählt
        Al = 334.329556 + T * (4069.034029 - T * (0.010325 + T * 0.000012)) - lon                     ' Länge Mondperigäum, vom Knoten gezählt
        e = 0.054900489
        i = Mat.Rad(5.1453964)
        Al = Mat.Rad(Al)
        pp = Mat.Rad(pp)
        eps = Mat.Rad(eps)
        lon = Mat.Rad(lon)
        Anomalie = pp - Al                                                              ' Mittlere Anomalie des Mondes
        ' True anomaly from the mean anomaly by the equation-of-centre series in e up to e³.
        a = Anomalie + (2 * e - (1 / 4) * e ^ 3) * Math.Sin(Anomalie) + (5 / 4) * e ^ 2 * Math.Sin(2 * Anomalie) + ((13 / 12) * e ^ 3 * Math.Sin(3 * Anomalie))
        c = a + Al
        m = 1.0231656038286774 / Math.Sqrt(1 - e ^ 2)
        ' With the pole at RA -90° and Dec 90°-eps, this call turns equatorial (ra, dec) into
        ' ecliptic (l, b).
        Mondkoord(0, 0, -Math.PI / 2, (Math.PI / 2) - eps,
                           ra, dec, l, b)
        ' Origin at the node longitude and pole tilted by i give the star's longitude v from the
        ' node and latitude r in the Moon's orbital plane.
        Mondkoord(lon, 0, lon - Math.PI / 2, Math.PI / 2 - i,
                           l, b, v, r)
        ' The angles c and Al are both counted from the node, like v; cos(r) scales out the star's
        ' distance from the orbital plane.
        B2 = m * Math.Cos(r) * (Math.Sin(c - v) + e * Math.Sin(Al - v))

        Return B2 / 81.53
    End Function
    ''' <summary>
    ''' Repeats the solar theory of Koordinaten for JD itself but keeps it local, leaving X, Y and Z
    ''' unchanged.
    ''' </summary>
    Public Function HJD(ByVal JD, ByVal Rektaszension, ByVal Deklination) As Double
        Dim R, Eps As Double
        Dim a, Bd As Double
        Dim T As Double
        Dim W, M As Double
        Dim e As Double
        Dim C, Wd, Md, Lw As Double
        T = (JD - T0) / JUL
        W = (279.69668 + 36000.76892 * T + 0.0003025 * T * T) Mod 360                     ' Mittlere Länge
        If W < 0 Then

            Wd = W + 360
        Else : Wd = W


        End If
        M = (358.47583 + 35999.04975 * T - 0.00015 * T ^ 2 - 0.0000033 * T ^ 3) Mod 360 ' Mittlere Anomalie
        If M < 0 Then

            Md = M + 360
        Else : Md = M


        End If
        e = 0.01675104 - 0.0000418 * T - 0.000000126 * T ^ 3                    'Exzentrizität
        C = (1.91946 - 0.004789 * T - 0.000014 * T ^ 2) * Math.Sin(Mat.Rad(Md)) +
                (0.020094 - 0.0001 * T) * Math.Sin(Mat.Rad(2 * Md)) +
                0.000293 * Math.Sin(Mat.Rad(3 * Md))
        If C < 0 Then
            Bd = C + 360
        Else
            Bd = C
        End If
        Lw = (Wd + Bd) Mod 360
        Md = (Md + Bd) Mod 360
        R = 1.0000002 * (1 - e ^ 2) / (1 + e * Math.Cos(Mat.Rad(Md)))
        Eps = 23.452294 - 0.0130125 * T - 0.00000164 * T ^ 2 + 0.000000503 * T ^ 3      ' Neigung der Ekliptik
        a = 0.005775518304412128 ' Light-time constant (d/AU)
        ' The bracket is the Sun's geocentric vector dotted with the star's unit vector; for a
        ' star in the Sun's direction at R=1 the date moves back 0.0057755 d, about 499 s.
        Return JD - (a * R * Math.Cos(Mat.Rad(Lw)) * Math.Cos(Rektaszension) * Math.Cos(Deklination) +
                      a * R * (Math.Sin(Mat.Rad(Lw)) * (Math.Sin(Mat.Rad(Eps)) * Math.Sin(Deklination) +
                              Math.Cos(Mat.Rad(Eps)) * Math.Cos(Deklination) * Math.Sin(Rektaszension))))
    End Function
    ''' <summary>
    ''' Fractional year from T0 using the tropical year; JD 2451545 gives about 2000.0013.
    ''' </summary>
    Public Function Epoch(ByVal JD) As Double
        Return (JD - T0 - 0.313) / 365.24219572 + 1900
    End Function

    ''' <summary>
    ''' Fills the caller's 3×3 array M, which must already be sized (2, 2), with a rotation built
    ''' from the angles Zeta, Za and Theta for epochs T1 and T2 given in years.
    ''' </summary>
    Public Sub Premat(ByVal T1 As Double, ByVal T2 As Double, ByRef M As Double(,))
        Dim D As Double
        Dim T As Double
        Dim S As Double
        Dim Zeta As Double
        Dim Za As Double
        Dim Theta As Double
        Dim SinZeta, SinZa, SinTheta, CosZeta, CosZa, CosTheta As Double
        D = 0.017453292519943295 / 3600
        ' The 0.001 factor puts both differences in millennia, so the coefficients below are in
        ' arcseconds per millennium, and D turns them into radians.
        T = 0.001 * (T1 - T2)                                                           'Epochendifferenz zwischen J1 und J2  
        S = 0.001 * (T1 - 2000)                                                         'Epochendifferenz zwischen J1 und J2000      
        Zeta = D * T * (23062.181 + S * (139.656 + 0.0139 * S) + T * (30.188 - 0.344 * S + 17.998 * T))
        Za = D * T * T * (79.28 + 0.41 * S + 0.205 * T) + Zeta
        Theta = D * T * (20043.109 - S * (85.33 + 0.217 * S) + T * (-42.665 - 0.217 * S - 41.833 * T))
        SinZeta = Math.Sin(Zeta)
        SinZa = Math.Sin(Za)
        SinTheta = Math.Sin(Theta)
        CosZeta = Math.Cos(Zeta)
        CosZa = Math.Cos(Za)
        CosTheta = Math.Cos(Theta)
        M(0, 0) = CosZeta * CosZa * CosTheta - SinZeta * SinZa
        M(0, 1) = SinZeta * CosZa + CosZeta * SinZa * CosTheta
        M(0, 2) = CosZeta * SinTheta
        M(1, 0) = -CosZeta * SinZa - SinZeta * CosZa * CosTheta
        M(1, 1) = CosZeta * CosZa - SinZeta * SinZa * CosTheta
        M(1, 2) = -SinZeta * SinTheta
        M(2, 0) = -CosZa * SinTheta
        M(2, 1) = -SinZa * SinTheta
        M(2, 2) = CosTheta
    End Sub
    ''' <summary>
    ''' Ra1 and Dec1 in radians go in; Ra2 and Dec2 come out in radians, with Ra2 in [0, 2π).
    ''' </summary>
    Public Sub PreCorr(ByVal T1 As Double, ByVal T2 As Double, ByVal Ra1 As Double, ByVal Dec1 As Double, ByRef Ra2 As Double, ByRef Dec2 As Double)
        Dim V1(2) As Double
        Dim V2(2) As Double
        Dim M(2, 2) As Double                                                           'Präzessionsmatrix        
        Premat(T1, T2, M)                                                               'Präzessions-Matrizeneinträge holen
        V2(0) = Math.Cos(Dec1) * Math.Cos(Ra1)
        V2(1) = Math.Cos(Dec1) * Math.Sin(Ra1)
        V2(2) = Math.Sin(Dec1)
        V1(0) = V2(0) * M(0, 0) + V2(1) * M(0, 1) + V2(2) * M(0, 2)
        V1(1) = V2(0) * M(1, 0) + V2(1) * M(1, 1) + V2(2) * M(1, 2)
        V1(2) = V2(0) * M(2, 0) + V2(1) * M(2, 1) + V2(2) * M(2, 2)
        Dec2 = Math.Asin(V1(2))
        ' Atan only covers ±π/2, so the signs restore the quadrant: X=-1, Y=0 gives π, and X>0
        ' with Y<0 gets 2π added.
        If V1(0) <> 0 Then                                                              'X = 0? Wenn nicht...
            Ra2 = Math.Atan(V1(1) / V1(0))
            If V1(0) < 0 Then
                Ra2 = Ra2 + Math.PI                                                     'oder eben verändern
            ElseIf V1(1) < 0 Then
                Ra2 = Ra2 + 2 * Math.PI
            End If
        Else
            If V1(1) > 0 Then                                                           'Alpha immer zwischen 0 und 360 Grad
                Ra2 = Math.PI / 2
            Else
                Ra2 = 3 * Math.PI / 2
            End If
        End If
    End Sub
End Class
