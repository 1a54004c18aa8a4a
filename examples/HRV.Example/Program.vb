' Example: radial-velocity corrections for one observation.
Module Program

    Sub Main()
        Dim Astro As New AstroClass
        ' Multiplying by Grad turns degrees into radians, e.g. 48.2 × π/180 ≈ 0.8413 rad, and
        ' dividing by it turns them back for printing.
        Const Grad As Double = Math.PI / 180
        Dim Zeitpunkt As New Date(2026, 12, 16, 3, 0, 0)                ' UT
        Dim Latitude As Double = 48.2 * Grad                            ' Beobachtungsort
        Dim Longitude As Double = 16.4 * Grad                           ' east-positive
        Dim Ra, Dec As Double
        Dim JD, TSV, Vo, Vr, Vl As Double

        ' The same Date goes in as both arguments, as in the tests, and this JD feeds every later
        ' call.
        JD = Astro.DateJD(Zeitpunkt, Zeitpunkt)
        ' Stern für J2000, auf das Datum präzediert
        Astro.PreCorr(2000, Astro.Epoch(JD), 5.2782 * Math.PI / 12, 45.998 * Grad, Ra, Dec)
        TSV = Astro.LMST(JD, -Longitude)                                ' LMST takes west-positive longitude
        Vo = Astro.Orbit(JD, Ra, Dec)
        ' Rot takes Dec before Ra, unlike Orbit and Lunar; its result is summed with theirs, so
        ' all three are in km/s.
        Vr = Astro.Rot(JD, Latitude, Longitude, Dec, Ra)
        Vl = Astro.Lunar(JD, Ra, Dec)

        Console.WriteLine("JD      {0:F6}", JD)
        Console.WriteLine("RA      {0:F5} h   Dec {1:F4} deg", Ra * 12 / Math.PI, Dec / Grad)
        ' The double Mod folds negative hours into 0–24: −1.5 Mod 24 is −1.5, plus 24 gives 22.5.
        Console.WriteLine("LMST    {0:F5} h", ((TSV Mod 24) + 24) Mod 24)
        Console.WriteLine("HJD     {0:F6}", Astro.HJD(JD, Ra, Dec))
        Console.WriteLine("Orbit   {0:F4} km/s", Vo)
        Console.WriteLine("Rot     {0:F4} km/s", Vr)
        Console.WriteLine("Lunar   {0:F4} km/s", Vl)
        Console.WriteLine("Summe   {0:F4} km/s", Vo + Vr + Vl)
    End Sub
End Module
