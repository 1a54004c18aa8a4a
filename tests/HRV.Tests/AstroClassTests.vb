''' <summary>
''' xUnit facts and one theory pin each public AstroClass routine to reference values within stated
''' tolerances, converting degrees with Grad and hours with π/12 into radians. The JD helper builds
''' Julian dates the same way the example does. Stunden folds sidereal time into 0–24 h before
''' comparing, so LMST itself need not wrap. Several cases reuse JD 2461025.625 with RA π/2 and Dec
''' 20°, which checks Orbit and HJD at one instant.
''' </summary>
Public Class AstroClassTests

    Private Astro As New AstroClass
    Const Grad As Double = Math.PI / 180

    Private Function JD(ByVal Zeitpunkt As Date) As Double
        Return Astro.DateJD(Zeitpunkt, Zeitpunkt)
    End Function

    Private Function Stunden(ByVal Sternzeit As Double) As Double
        Return ((Sternzeit Mod 24) + 24) Mod 24
    End Function

    <Fact>
    Public Sub DateJD_GivesJulianDateOfDateAndTime()
        ' JD starts at noon, so 19:26:24, which is 0.81 of a day, gives the fraction 0.31.
        Assert.Equal(2451545.0, JD(New Date(2000, 1, 1, 12, 0, 0)), 0.000001)
        Assert.Equal(2436116.31, JD(New Date(1957, 10, 4, 19, 26, 24)), 0.000001)
    End Sub

    <Fact>
    Public Sub DateJD_DatesBefore15Oct1582AreJulian()
        Assert.Equal(1842713.0, JD(New Date(333, 1, 27, 12, 0, 0)), 0.000001)
        ' These two dates are one day apart in JD, so dates from 15 October 1582 on are read as
        ' Gregorian.
        Assert.Equal(2299159.5, JD(New Date(1582, 10, 4)), 0.000001)
        Assert.Equal(2299160.5, JD(New Date(1582, 10, 15)), 0.000001)
    End Sub

    <Fact>
    Public Sub DateJD_FebruaryCountsAsMonth14()
        ' One second is about 0.0000116 d, so this lands just below 2461100.5, within the 0.00001
        ' tolerance.
        Assert.Equal(2461100.49999, JD(New Date(2026, 2, 28, 23, 59, 59)), 0.00001)
    End Sub

    <Fact>
    Public Sub LMST_GivesSiderealHoursForWestPositiveLongitude()
        Assert.Equal(18.6974, Stunden(Astro.LMST(2451545.0, 0)), 0.0001)
        ' A west longitude of π/2 subtracts 6 h: 18.6974 − 6 = 12.6974.
        Assert.Equal(12.6974, Stunden(Astro.LMST(2451545.0, Math.PI / 2)), 0.0001)
    End Sub

    <Fact>
    Public Sub Orbit_GivesEarthVelocityTowardStar()
        Assert.Equal(2.7845, Astro.Orbit(2461025.625, Math.PI / 2, 20 * Grad), 0.002)
        Assert.Equal(-20.3529, Astro.Orbit(2451545.0, 1.0, 0.2), 0.002)
    End Sub

    <Fact>
    Public Sub Rot_IsZeroOnMeridianAndFullEquatorSpeedSixHoursEast()
        Dim Longitude As Double = 13 * Grad
        Dim TSV As Double = Astro.LMST(2461025.625, -Longitude)
        ' An RA equal to local sidereal time puts the star on the meridian with hour angle zero,
        ' so the rotational velocity must vanish.
        Assert.Equal(0, Astro.Rot(2461025.625, 48 * Grad, Longitude, 20 * Grad, TSV * Math.PI / 12), 0.000000001)
        ' At the equator R = 6378.137 km; a star 6 h east of the meridian has hour angle -6 h.
        Assert.Equal(2 * Math.PI * 6378.137 / 86164.09, Astro.Rot(2461025.625, 0, Longitude, 0, (TSV + 6) * Math.PI / 12), 0.0000001)
    End Sub

    <Fact>
    Public Sub Lunar_GivesEarthReflexVelocityTowardStar()
        Assert.Equal(0.011098, Astro.Lunar(2461030.1, 3.0, -0.4), 0.000001)
        Assert.Equal(0.0035209, Astro.Lunar(2451545.0, 1.0, 0.2), 0.000001)
    End Sub

    <Fact>
    Public Sub HJD_CorrectsForLightTimeToSun()
        ' The expected shift of 0.005647 d is about 488 s of light time.
        Assert.Equal(2461025.630647, Astro.HJD(2461025.625, Math.PI / 2, 20 * Grad), 0.000002)
    End Sub

    <Fact>
    Public Sub Epoch_GivesTropicalYear()
        Assert.Equal(1899.999143, Astro.Epoch(2415020.0), 0.000001)
    End Sub

    ' Each row takes another quadrant branch: adds π, nothing, adds 2π.
    <Theory>
    <InlineData(2000, 2050, 6.0, 20.0, 6.04947, 19.9982, 0.0001, 0.0001)>
    <InlineData(2000, 2050, 2.53, 89.26, 3.7923, 89.4508, 0.001, 0.0001)>
    <InlineData(2000, 2100, 20.0, -60.0, 20.1402, -59.7129, 0.0001, 0.0002)>
    Public Sub PreCorr_PrecessesBetweenEpochs(ByVal T1 As Double, ByVal T2 As Double, ByVal Ra1 As Double, ByVal Dec1 As Double,
                                              ByVal Ra2 As Double, ByVal Dec2 As Double, ByVal TolRa As Double, ByVal TolDec As Double)
        Dim Ra, Dec As Double
        ' Near the pole a small shift moves RA a long way, hence the looser 0.001 h RA tolerance
        ' in the second row.
        Astro.PreCorr(T1, T2, Ra1 * Math.PI / 12, Dec1 * Grad, Ra, Dec)
        Assert.Equal(Ra2, Ra * 12 / Math.PI, TolRa)
        Assert.Equal(Dec2, Dec / Grad, TolDec)
    End Sub
End Class
