' Stand-in for the xBIM toolkit (Xbim.ModelGeometry.Scene), which no registry here serves: the
' placement graph that gives world matrices, and a plain stand-in for the geometry engine's model
' context, which is not rebuilt: it reads only bounding-box representation items.
Imports Xbim.Common
Imports Xbim.Common.Geometry
Imports Xbim.Ifc4.Interfaces

Namespace Xbim.ModelGeometry.Scene
    ''' <summary>
    ''' The nodes of a model's local placements, keyed by placement; a product is found by its
    ''' ObjectPlacement once that placement was added.
    ''' </summary>
    Public Class TransformGraph
        Private ReadOnly _nodes As New Dictionary(Of IIfcObjectPlacement, TransformNode)

        Public Sub New(model As IModel)
        End Sub

        ''' <summary>The node of the product's ObjectPlacement, or Nothing while it is not in the graph.</summary>
        Default Public ReadOnly Property Item(product As IIfcProduct) As TransformNode
            Get
                Dim node As TransformNode = Nothing
                If product.ObjectPlacement IsNot Nothing Then _nodes.TryGetValue(product.ObjectPlacement, node)
                Return node
            End Get
        End Property

        ''' <summary>Adds the product's ObjectPlacement and the chain of its PlacementRelTo.</summary>
        Public Sub AddProduct(product As IIfcProduct)
            AddPlacement(CType(product.ObjectPlacement, IIfcLocalPlacement))
        End Sub

        Private Function AddPlacement(placement As IIfcLocalPlacement) As TransformNode
            If placement Is Nothing Then Return Nothing
            Dim node As TransformNode = Nothing
            If Not _nodes.TryGetValue(placement, node) Then
                node = New TransformNode(placement, AddPlacement(CType(placement.PlacementRelTo, IIfcLocalPlacement)))
                _nodes.Add(placement, node)
            End If
            Return node
        End Function
    End Class

    Public Class TransformNode
        Private ReadOnly _placement As IIfcLocalPlacement
        Private ReadOnly _parent As TransformNode

        Friend Sub New(placement As IIfcLocalPlacement, parent As TransformNode)
            _placement = placement
            _parent = parent
        End Sub

        ''' <summary>The local matrix (rows P(0), P(1), P(2), then the Location) times the parent's world matrix.</summary>
        Public Function WorldMatrix() As XbimMatrix3D
            Dim axes As IIfcAxis2Placement3D = CType(_placement.RelativePlacement, IIfcAxis2Placement3D)
            Dim location As New XbimVector3D(axes.Location.X, axes.Location.Y, axes.Location.Z)
            Dim local As New XbimMatrix3D(XbimMatrix3D.RowsOf(axes.P(0), axes.P(1), axes.P(2), location))
            Return If(_parent Is Nothing, local, XbimMatrix3D.Multiply(local, _parent.WorldMatrix()))
        End Function
    End Class

    Public Class XbimShapeInstance
        Public Property IfcProductLabel As Integer
        Public Property BoundingBox As XbimRect3D
        Public Property Transformation As XbimMatrix3D
    End Class

    ''' <summary>
    ''' Plain stand-in for the geometry engine: a shape instance for each product whose
    ''' representations hold a bounding box, with that box and the product's world matrix.
    ''' </summary>
    Public Class Xbim3DModelContext
        Private ReadOnly _model As IModel

        Public Sub New(model As IModel)
            _model = model
        End Sub

        Public Function ShapeInstances() As IEnumerable(Of XbimShapeInstance)
            Dim graph As New TransformGraph(_model)
            Dim instances As New List(Of XbimShapeInstance)
            For Each product As IIfcProduct In _model.Instances.OfType(Of IIfcProduct)()
                If product.Representation Is Nothing Then Continue For
                Dim box As IIfcBoundingBox = product.Representation.Representations.SelectMany(Function(r) r.Items).OfType(Of IIfcBoundingBox)().FirstOrDefault()
                If box Is Nothing Then Continue For
                graph.AddProduct(product)
                Dim corner As New XbimPoint3D(box.Corner.X, box.Corner.Y, box.Corner.Z)
                Dim farCorner As New XbimPoint3D(corner.X + box.XDim.Value, corner.Y + box.YDim.Value, corner.Z + box.ZDim.Value)
                instances.Add(New XbimShapeInstance With {.IfcProductLabel = product.EntityLabel,
                                                          .BoundingBox = New XbimRect3D(corner, farCorner),
                                                          .Transformation = graph(product).WorldMatrix()})
            Next
            Return instances
        End Function
    End Class
End Namespace
