Public Class TORTERIOMath
    ''' <summary>
    ''' The angle in radians of the vector from fromP to toP, measured from the +X axis.
    ''' </summary>
    Public Shared Function AngleFromXAxis(fromP As TORTERIOPoint, toP As TORTERIOPoint) As Double
        Return Math.Atan2(toP.y - fromP.y, toP.x - fromP.x)
    End Function

    ''' <summary>
    ''' A new point: point turned counter-clockwise about center by angle radians.
    ''' </summary>
    Public Shared Function RotateVector(center As TORTERIOPoint, point As TORTERIOPoint, angle As Double) As TORTERIOPoint
        Dim dx As Double = point.x - center.x
        Dim dy As Double = point.y - center.y
        Return New TORTERIOPoint(center.x + dx * Math.Cos(angle) - dy * Math.Sin(angle),
                                 center.y + dx * Math.Sin(angle) + dy * Math.Cos(angle), point.z)
    End Function

    ''' <summary>
    ''' True when the two points agree in x, y and z within 1E-8.
    ''' </summary>
    Public Shared Function CmpPoint(p1 As TORTERIOPoint, p2 As TORTERIOPoint) As Boolean
        Return Math.Abs(p1.x - p2.x) <= 0.00000001 AndAlso Math.Abs(p1.y - p2.y) <= 0.00000001 AndAlso Math.Abs(p1.z - p2.z) <= 0.00000001
    End Function
End Class
