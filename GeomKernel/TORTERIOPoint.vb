''' <summary>
''' A point of the kernel; two points are equal when x, y and z agree.
''' </summary>
Public Class TORTERIOPoint
    Public x As Double
    Public y As Double
    Public z As Double

    Public Sub New(x As Double, y As Double, Optional z As Double = 0)
        Me.x = x
        Me.y = y
        Me.z = z
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other As TORTERIOPoint = TryCast(obj, TORTERIOPoint)
        Return other IsNot Nothing AndAlso other.x = x AndAlso other.y = y AndAlso other.z = z
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return HashCode.Combine(x, y, z)
    End Function
End Class

Public Class TORTERIOPointList
    Inherits List(Of TORTERIOPoint)
End Class
