' Stand-in for the xBIM toolkit (Xbim.Common, Xbim.Common.Geometry, Xbim.Ifc), which no registry
' here serves: the model, its entities and the geometry values that TORTERIO.IFC2 uses.
Namespace Xbim.Common
    Public Interface IItemSet(Of T)
        Inherits IList(Of T)
    End Interface

    Public Interface IModel
        ''' <summary>Every entity of the model, in the order they were created.</summary>
        ReadOnly Property Instances As IList(Of IPersistEntity)
    End Interface

    Public Interface IPersistEntity
        ReadOnly Property EntityLabel As Integer
        ReadOnly Property Model As IModel
    End Interface

    ''' <summary>
    ''' An entity is created with its model, which takes it into Instances and gives it the next
    ''' EntityLabel.
    ''' </summary>
    Public MustInherit Class PersistEntity
        Implements IPersistEntity

        Public ReadOnly Property EntityLabel As Integer Implements IPersistEntity.EntityLabel
        Public ReadOnly Property Model As IModel Implements IPersistEntity.Model

        Protected Sub New(model As IModel)
            _Model = model
            model.Instances.Add(Me)
            _EntityLabel = model.Instances.Count
        End Sub
    End Class
End Namespace

Namespace Xbim.Ifc
    Public Class IfcStore
        Implements Xbim.Common.IModel

        Public ReadOnly Property Instances As IList(Of Xbim.Common.IPersistEntity) = New List(Of Xbim.Common.IPersistEntity) Implements Xbim.Common.IModel.Instances
    End Class
End Namespace

Namespace Xbim.Common.Geometry
    Public Structure XbimPoint3D
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            _X = x
            _Y = y
            _Z = z
        End Sub
    End Structure

    Public Structure XbimVector3D
        Public ReadOnly Property X As Double
        Public ReadOnly Property Y As Double
        Public ReadOnly Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            _X = x
            _Y = y
            _Z = z
        End Sub
    End Structure

    Public Structure XbimRect3D
        Public ReadOnly Property Min As XbimPoint3D
        Public ReadOnly Property Max As XbimPoint3D

        Public Sub New(min As XbimPoint3D, max As XbimPoint3D)
            _Min = min
            _Max = max
        End Sub
    End Structure

    ''' <summary>
    ''' A 4x4 matrix for row vectors: Transform(p) is p·M, the translation is the fourth row. The
    ''' default value is the identity. Scale and RotateAroundZAxis change the matrix in place and
    ''' act before it.
    ''' </summary>
    Public Structure XbimMatrix3D
        ' Row-major values; Nothing stands for the identity. An array is never changed once set,
        ' so copies of the structure may share it.
        Private _values As Double()

        Friend Sub New(values As Double())
            _values = values
        End Sub

        ''' <summary>A translation by the vector.</summary>
        Public Sub New(translation As XbimVector3D)
            Me.New(RowsOf(New XbimVector3D(1, 0, 0), New XbimVector3D(0, 1, 0), New XbimVector3D(0, 0, 1), translation))
        End Sub

        ''' <summary>The values of a matrix whose first three rows are the axes, then the translation.</summary>
        Friend Shared Function RowsOf(xAxis As XbimVector3D, yAxis As XbimVector3D, zAxis As XbimVector3D, translation As XbimVector3D) As Double()
            Return {xAxis.X, xAxis.Y, xAxis.Z, 0,
                    yAxis.X, yAxis.Y, yAxis.Z, 0,
                    zAxis.X, zAxis.Y, zAxis.Z, 0,
                    translation.X, translation.Y, translation.Z, 1}
        End Function

        Private ReadOnly Property Values As Double()
            Get
                Return If(_values, New XbimMatrix3D(New XbimVector3D(0, 0, 0))._values)
            End Get
        End Property

        ''' <summary>a·b: a point is mapped by a first, then by b.</summary>
        Public Shared Function Multiply(a As XbimMatrix3D, b As XbimMatrix3D) As XbimMatrix3D
            Dim left As Double() = a.Values
            Dim right As Double() = b.Values
            Dim product(15) As Double
            For row As Integer = 0 To 3
                For col As Integer = 0 To 3
                    For k As Integer = 0 To 3
                        product(row * 4 + col) += left(row * 4 + k) * right(k * 4 + col)
                    Next
                Next
            Next
            Return New XbimMatrix3D(product)
        End Function

        Public Function Transform(p As XbimPoint3D) As XbimPoint3D
            Dim m As Double() = Values
            Return New XbimPoint3D(p.X * m(0) + p.Y * m(4) + p.Z * m(8) + m(12),
                                   p.X * m(1) + p.Y * m(5) + p.Z * m(9) + m(13),
                                   p.X * m(2) + p.Y * m(6) + p.Z * m(10) + m(14))
        End Function

        Public Sub Scale(factors As XbimVector3D)
            Dim scaling As New XbimMatrix3D(RowsOf(New XbimVector3D(factors.X, 0, 0), New XbimVector3D(0, factors.Y, 0), New XbimVector3D(0, 0, factors.Z), New XbimVector3D(0, 0, 0)))
            _values = Multiply(scaling, Me).Values
        End Sub

        ''' <summary>Turns counter-clockwise about Z by angle radians.</summary>
        Public Sub RotateAroundZAxis(angle As Double)
            Dim c As Double = Math.Cos(angle)
            Dim s As Double = Math.Sin(angle)
            Dim rotation As New XbimMatrix3D(RowsOf(New XbimVector3D(c, s, 0), New XbimVector3D(-s, c, 0), New XbimVector3D(0, 0, 1), New XbimVector3D(0, 0, 0)))
            _values = Multiply(rotation, Me).Values
        End Sub
    End Structure
End Namespace
