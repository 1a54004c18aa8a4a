Public Class MathClass

    ' Grad in Bogenmaß: AstroClass passes angles in degrees, Math.Sin and Math.Cos take radians.
    Public Function Rad(ByVal Grad As Double) As Double
        Return Grad * Math.PI / 180
    End Function
End Class
