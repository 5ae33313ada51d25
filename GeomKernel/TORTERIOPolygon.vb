''' <summary>
''' An outline of points; ChildPolygons stays Nothing until a caller sets it.
''' </summary>
Public Class TORTERIOPolygon
    Public Property Points As New TORTERIOPointList

    Public Property ChildPolygons As List(Of TORTERIOPolygon)

    Public Sub New()
    End Sub

    Public Sub New(points As TORTERIOPointList)
        Me.Points = points
    End Sub

    ''' <summary>
    ''' The enclosed plan area by the shoelace formula over x and y, positive for either winding.
    ''' </summary>
    Public ReadOnly Property area As Double
        Get
            Dim sum As Double = 0
            For i As Integer = 0 To Points.Count - 1
                Dim p1 As TORTERIOPoint = Points(i)
                Dim p2 As TORTERIOPoint = Points((i + 1) Mod Points.Count)
                sum += p1.x * p2.y - p2.x * p1.y
            Next
            Return Math.Abs(sum) / 2
        End Get
    End Property
End Class
