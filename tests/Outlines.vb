Imports TORTERIO.GeomKernel
Imports Xunit

Module Outlines
    ''' <summary>Checks the outline against x, y pairs; every point must have Z 0.</summary>
    Sub AssertOutline(points As TORTERIOPointList, ParamArray xy As Double())
        Assert.Equal(xy.Length \ 2, points.Count)
        For i As Integer = 0 To points.Count - 1
            Assert.Equal(xy(2 * i), points(i).x, 9)
            Assert.Equal(xy(2 * i + 1), points(i).y, 9)
            Assert.Equal(0, points(i).z)
        Next
    End Sub
End Module
