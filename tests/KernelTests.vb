Imports TORTERIO.GeomKernel
Imports Xunit

Public Class KernelTests

    <Fact>
    Sub AreaIsPositiveForEitherWinding()
        ' A 4 x 3 rectangle, so the area is 12.
        Dim counterClockwise As New TORTERIOPointList From {New TORTERIOPoint(0, 0), New TORTERIOPoint(4, 0), New TORTERIOPoint(4, 3), New TORTERIOPoint(0, 3)}
        Dim clockwise As New TORTERIOPointList
        ' Enumerable.Reverse yields the same four points in the opposite turn and leaves
        ' counterClockwise as it was.
        clockwise.AddRange(Enumerable.Reverse(counterClockwise))
        Assert.Equal(12, New TORTERIOPolygon(counterClockwise).area)
        Assert.Equal(12, New TORTERIOPolygon(clockwise).area)
    End Sub

    <Fact>
    Sub EqualsIsExactWhileCmpPointAllowsTolerance()
        Dim p As New TORTERIOPoint(1, 2, 3)
        ' An offset of 1e-9 breaks Equals but stays within CmpPoint's tolerance, while the 1e-7
        ' offset below falls outside it.
        Dim near As New TORTERIOPoint(1 + 0.000000001, 2, 3)
        Assert.True(p.Equals(New TORTERIOPoint(1, 2, 3)))
        Assert.False(p.Equals(near))
        Assert.True(TORTERIOMath.CmpPoint(p, near))
        Assert.False(TORTERIOMath.CmpPoint(p, New TORTERIOPoint(1 + 0.0000001, 2, 3)))
    End Sub

End Class
