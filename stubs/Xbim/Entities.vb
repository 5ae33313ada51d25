' Stand-in for the xBIM toolkit (Xbim.Ifc4 entity classes), which no registry here serves: the
' concrete IFC4 entities that the example and the tests create. Inverse attributes are computed
' from the model's Instances when they are read.
Imports Xbim.Common
Imports Xbim.Common.Geometry
Imports Xbim.Ifc4.Interfaces
Imports Xbim.Ifc4.MeasureResource

Namespace Xbim.Ifc4
    Public Class ItemSet(Of T)
        Inherits List(Of T)
        Implements IItemSet(Of T)
    End Class
End Namespace

Namespace Xbim.Ifc4.Kernel
    Public MustInherit Class IfcRoot
        Inherits PersistEntity
        Implements IIfcRoot

        Public Property GlobalId As IfcGloballyUniqueId Implements IIfcRoot.GlobalId
        Public Property Name As IfcLabel? Implements IIfcRoot.Name

        Protected Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public MustInherit Class IfcProduct
        Inherits IfcRoot
        Implements IIfcProduct

        Public Property ObjectPlacement As IIfcObjectPlacement Implements IIfcProduct.ObjectPlacement
        Public Property Representation As IIfcProductRepresentation Implements IIfcProduct.Representation

        Public ReadOnly Property IsDefinedBy As IEnumerable(Of IIfcRelDefinesByProperties) Implements IIfcObject.IsDefinedBy
            Get
                Return Model.Instances.OfType(Of IfcRelDefinesByProperties)().Where(Function(r) r.RelatedObjects.Contains(Me)).ToList()
            End Get
        End Property

        Protected Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcRelDefinesByProperties
        Inherits IfcRoot
        Implements IIfcRelDefinesByProperties

        Public ReadOnly Property RelatedObjects As New ItemSet(Of IIfcObject)
        Public Property RelatingPropertyDefinition As IIfcPropertySetDefinitionSelect Implements IIfcRelDefinesByProperties.RelatingPropertyDefinition

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public MustInherit Class IfcPropertySetDefinition
        Inherits IfcRoot
        Implements IIfcPropertySetDefinition

        Public ReadOnly Property PropertySetDefinitions As IEnumerable(Of IIfcPropertySetDefinition) Implements IIfcPropertySetDefinitionSelect.PropertySetDefinitions
            Get
                Return {Me}
            End Get
        End Property

        Protected Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcPropertySet
        Inherits IfcPropertySetDefinition
        Implements IIfcPropertySet

        Public ReadOnly Property HasProperties As IItemSet(Of IIfcProperty) = New ItemSet(Of IIfcProperty) Implements IIfcPropertySet.HasProperties

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class
End Namespace

Namespace Xbim.Ifc4.ProductExtension
    Public MustInherit Class IfcSpatialElement
        Inherits Kernel.IfcProduct
        Implements IIfcSpatialElement

        Public Property LongName As IfcLabel? Implements IIfcSpatialElement.LongName

        Protected Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcBuildingStorey
        Inherits IfcSpatialElement
        Implements IIfcBuildingStorey

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcSpace
        Inherits IfcSpatialElement
        Implements IIfcSpace

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    ''' <summary>
    ''' This stub does not implement IIfcElementQuantity, so code that looks for that interface
    ''' never finds it, and Quantities is a plain list. xBIM's IfcElementQuantity implements
    ''' IIfcElementQuantity and exposes Quantities through it.
    ''' </summary>
    Public Class IfcElementQuantity
        Inherits Kernel.IfcPropertySetDefinition

        Public ReadOnly Property Quantities As New ItemSet(Of IIfcPhysicalQuantity)

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class
End Namespace

Namespace Xbim.Ifc4.SharedBldgElements
    Public Class IfcDoor
        Inherits Kernel.IfcProduct
        Implements IIfcDoor

        Public Property OverallHeight As IfcPositiveLengthMeasure? Implements IIfcDoor.OverallHeight
        Public Property OverallWidth As IfcPositiveLengthMeasure? Implements IIfcDoor.OverallWidth

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcWindow
        Inherits Kernel.IfcProduct
        Implements IIfcWindow

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcWall
        Inherits Kernel.IfcProduct
        Implements IIfcWall

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class
End Namespace

Namespace Xbim.Ifc4.PropertyResource
    Public MustInherit Class IfcProperty
        Inherits PersistEntity
        Implements IIfcProperty

        Public Property Name As IfcIdentifier Implements IIfcProperty.Name

        Protected Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcPropertySingleValue
        Inherits IfcProperty
        Implements IIfcPropertySingleValue

        Public Property NominalValue As IIfcValue Implements IIfcPropertySingleValue.NominalValue

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcPropertyEnumeratedValue
        Inherits IfcProperty
        Implements IIfcPropertyEnumeratedValue

        Public ReadOnly Property EnumerationValues As IItemSet(Of IIfcValue) = New ItemSet(Of IIfcValue) Implements IIfcPropertyEnumeratedValue.EnumerationValues

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    ''' <summary>A property of a kind that is neither a single nor an enumerated value.</summary>
    Public Class IfcPropertyListValue
        Inherits IfcProperty

        ''' <summary>
        ''' xBIM's IfcPropertyListValue implements IIfcPropertyListValue and carries ListValues and
        ''' Unit. This stub has neither, so it is seen only as an IIfcProperty with a Name.
        ''' </summary>
        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class
End Namespace

Namespace Xbim.Ifc4.QuantityResource
    Public Class IfcQuantityLength
        Inherits PersistEntity
        Implements IIfcQuantityLength

        Public Property Name As IfcLabel Implements IIfcPhysicalQuantity.Name
        Public Property LengthValue As IfcLengthMeasure Implements IIfcQuantityLength.LengthValue

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class
End Namespace

Namespace Xbim.Ifc4.GeometricConstraintResource
    Public Class IfcLocalPlacement
        Inherits PersistEntity
        Implements IIfcLocalPlacement

        Public Property PlacementRelTo As IIfcObjectPlacement Implements IIfcLocalPlacement.PlacementRelTo
        Public Property RelativePlacement As IIfcAxis2Placement Implements IIfcLocalPlacement.RelativePlacement

        Public ReadOnly Property PlacesObject As IEnumerable(Of IIfcProduct) Implements IIfcObjectPlacement.PlacesObject
            Get
                Return Model.Instances.OfType(Of IIfcProduct)().Where(Function(p) p.ObjectPlacement Is Me).ToList()
            End Get
        End Property

        Public ReadOnly Property ReferencedByPlacements As IEnumerable(Of IIfcLocalPlacement) Implements IIfcObjectPlacement.ReferencedByPlacements
            Get
                Return Model.Instances.OfType(Of IIfcLocalPlacement)().Where(Function(p) p.PlacementRelTo Is Me).ToList()
            End Get
        End Property

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class
End Namespace

Namespace Xbim.Ifc4.GeometryResource
    Public Class IfcCartesianPoint
        Inherits PersistEntity
        Implements IIfcCartesianPoint

        Public ReadOnly Property Coordinates As IItemSet(Of IfcLengthMeasure) = New ItemSet(Of IfcLengthMeasure) Implements IIfcCartesianPoint.Coordinates

        Public ReadOnly Property X As Double Implements IIfcCartesianPoint.X
            Get
                Return Coordinates(0).Value
            End Get
        End Property

        Public ReadOnly Property Y As Double Implements IIfcCartesianPoint.Y
            Get
                Return Coordinates(1).Value
            End Get
        End Property

        Public ReadOnly Property Z As Double Implements IIfcCartesianPoint.Z
            Get
                Return If(Coordinates.Count > 2, Coordinates(2).Value, Double.NaN)
            End Get
        End Property

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcDirection
        Inherits PersistEntity
        Implements IIfcDirection

        Public ReadOnly Property DirectionRatios As IItemSet(Of IfcReal) = New ItemSet(Of IfcReal) Implements IIfcDirection.DirectionRatios

        Public ReadOnly Property X As Double Implements IIfcDirection.X
            Get
                Return DirectionRatios(0).Value
            End Get
        End Property

        Public ReadOnly Property Y As Double Implements IIfcDirection.Y
            Get
                Return DirectionRatios(1).Value
            End Get
        End Property

        Friend ReadOnly Property Z As Double
            Get
                Return If(DirectionRatios.Count > 2, DirectionRatios(2).Value, 0)
            End Get
        End Property

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcAxis2Placement2D
        Inherits PersistEntity
        Implements IIfcAxis2Placement2D

        Public Property Location As IIfcCartesianPoint Implements IIfcPlacement.Location

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcAxis2Placement3D
        Inherits PersistEntity
        Implements IIfcAxis2Placement3D

        Public Property Location As IIfcCartesianPoint Implements IIfcPlacement.Location
        Public Property Axis As IIfcDirection Implements IIfcAxis2Placement3D.Axis
        Public Property RefDirection As IIfcDirection Implements IIfcAxis2Placement3D.RefDirection

        ''' <summary>
        ''' Derived: Z is Axis (default +Z), X is RefDirection (default +X) made square to Z,
        ''' Y = Z x X; each of unit length.
        ''' </summary>
        Public ReadOnly Property P As List(Of XbimVector3D) Implements IIfcAxis2Placement3D.P
            Get
                Dim zAxis As XbimVector3D = If(Axis Is Nothing, New XbimVector3D(0, 0, 1), Unit(Axis.X, Axis.Y, CType(Axis, IfcDirection).Z))
                Dim ref As XbimVector3D = If(RefDirection Is Nothing, New XbimVector3D(1, 0, 0), New XbimVector3D(RefDirection.X, RefDirection.Y, CType(RefDirection, IfcDirection).Z))
                Dim along As Double = ref.X * zAxis.X + ref.Y * zAxis.Y + ref.Z * zAxis.Z
                Dim xAxis As XbimVector3D = Unit(ref.X - along * zAxis.X, ref.Y - along * zAxis.Y, ref.Z - along * zAxis.Z)
                Dim yAxis As New XbimVector3D(zAxis.Y * xAxis.Z - zAxis.Z * xAxis.Y, zAxis.Z * xAxis.X - zAxis.X * xAxis.Z, zAxis.X * xAxis.Y - zAxis.Y * xAxis.X)
                Return New List(Of XbimVector3D) From {xAxis, yAxis, zAxis}
            End Get
        End Property

        Private Shared Function Unit(x As Double, y As Double, z As Double) As XbimVector3D
            Dim length As Double = Math.Sqrt(x * x + y * y + z * z)
            Return New XbimVector3D(x / length, y / length, z / length)
        End Function

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public MustInherit Class IfcCurve
        Inherits PersistEntity
        Implements IIfcCurve

        Protected Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcPolyline
        Inherits IfcCurve
        Implements IIfcPolyline

        Public ReadOnly Property Points As IItemSet(Of IIfcCartesianPoint) = New ItemSet(Of IIfcCartesianPoint) Implements IIfcPolyline.Points

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class
End Namespace

Namespace Xbim.Ifc4.RepresentationResource
    Public Class IfcProductDefinitionShape
        Inherits PersistEntity
        Implements IIfcProductRepresentation

        Public ReadOnly Property Representations As IItemSet(Of IIfcRepresentation) = New ItemSet(Of IIfcRepresentation) Implements IIfcProductRepresentation.Representations

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcShapeRepresentation
        Inherits PersistEntity
        Implements IIfcRepresentation

        ''' <summary>
        ''' Only Items is held here. xBIM's IfcShapeRepresentation also has ContextOfItems,
        ''' RepresentationIdentifier and RepresentationType, which code cannot read or set in this
        ''' stub.
        ''' </summary>
        Public ReadOnly Property Items As IItemSet(Of IIfcRepresentationItem) = New ItemSet(Of IIfcRepresentationItem) Implements IIfcRepresentation.Items

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcRepresentationMap
        Inherits PersistEntity
        Implements IIfcRepresentationMap

        Public Property MappedRepresentation As IIfcRepresentation Implements IIfcRepresentationMap.MappedRepresentation

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcMappedItem
        Inherits PersistEntity
        Implements IIfcMappedItem

        Public Property MappingSource As IIfcRepresentationMap Implements IIfcMappedItem.MappingSource
        Public Property MappingTarget As IIfcCartesianTransformationOperator Implements IIfcMappedItem.MappingTarget

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class
End Namespace

Namespace Xbim.Ifc4.GeometricModelResource
    Public Class IfcBoundingBox
        Inherits PersistEntity
        Implements IIfcBoundingBox

        Public Property Corner As IIfcCartesianPoint Implements IIfcBoundingBox.Corner
        Public Property XDim As IfcPositiveLengthMeasure Implements IIfcBoundingBox.XDim
        Public Property YDim As IfcPositiveLengthMeasure Implements IIfcBoundingBox.YDim
        Public Property ZDim As IfcPositiveLengthMeasure Implements IIfcBoundingBox.ZDim

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcExtrudedAreaSolid
        Inherits PersistEntity
        Implements IIfcExtrudedAreaSolid

        Public Property SweptArea As IIfcProfileDef Implements IIfcSweptAreaSolid.SweptArea
        Public Property Position As IIfcAxis2Placement3D Implements IIfcSweptAreaSolid.Position
        ''' <summary>
        ''' xBIM's IfcExtrudedAreaSolid also carries ExtrudedDirection beside Depth. This stub has
        ''' no such property, so no extrusion built with it states a direction.
        ''' </summary>
        Public Property Depth As IfcPositiveLengthMeasure Implements IIfcExtrudedAreaSolid.Depth

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcFacetedBrep
        Inherits PersistEntity
        Implements IIfcFacetedBrep

        Public Property Outer As IIfcClosedShell Implements IIfcFacetedBrep.Outer

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcShellBasedSurfaceModel
        Inherits PersistEntity
        Implements IIfcShellBasedSurfaceModel

        Public ReadOnly Property SbsmBoundary As IItemSet(Of IIfcShell) = New ItemSet(Of IIfcShell) Implements IIfcShellBasedSurfaceModel.SbsmBoundary

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcPolygonalFaceSet
        Inherits PersistEntity
        Implements IIfcPolygonalFaceSet

        ''' <summary>
        ''' Only Coordinates is held here. xBIM's IfcPolygonalFaceSet also has Faces, Closed and
        ''' PnIndex, so a face set made with this stub has points but no faces.
        ''' </summary>
        Public Property Coordinates As IIfcCartesianPointList3D Implements IIfcTessellatedFaceSet.Coordinates

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class
End Namespace

Namespace Xbim.Ifc4.ProfileResource
    Public Class IfcArbitraryClosedProfileDef
        Inherits PersistEntity
        Implements IIfcArbitraryClosedProfileDef

        Public Property OuterCurve As IIfcCurve Implements IIfcArbitraryClosedProfileDef.OuterCurve

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcArbitraryProfileDefWithVoids
        Inherits IfcArbitraryClosedProfileDef
        Implements IIfcArbitraryProfileDefWithVoids

        Public ReadOnly Property InnerCurves As New ItemSet(Of GeometryResource.IfcCurve)

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcRectangleProfileDef
        Inherits PersistEntity
        Implements IIfcRectangleProfileDef

        Public Property Position As IIfcAxis2Placement2D Implements IIfcRectangleProfileDef.Position
        Public Property XDim As IfcPositiveLengthMeasure Implements IIfcRectangleProfileDef.XDim
        Public Property YDim As IfcPositiveLengthMeasure Implements IIfcRectangleProfileDef.YDim

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class
End Namespace

Namespace Xbim.Ifc4.TopologyResource
    Public Class IfcClosedShell
        Inherits PersistEntity
        Implements IIfcClosedShell

        Public ReadOnly Property CfsFaces As IItemSet(Of IIfcFace) = New ItemSet(Of IIfcFace) Implements IIfcConnectedFaceSet.CfsFaces

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcFace
        Inherits PersistEntity
        Implements IIfcFace

        Public ReadOnly Property Bounds As IItemSet(Of IIfcFaceBound) = New ItemSet(Of IIfcFaceBound) Implements IIfcFace.Bounds

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcFaceBound
        Inherits PersistEntity
        Implements IIfcFaceBound

        Public Property Bound As IIfcLoop Implements IIfcFaceBound.Bound

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class

    Public Class IfcPolyLoop
        Inherits PersistEntity
        Implements IIfcPolyLoop

        Public ReadOnly Property Polygon As IItemSet(Of IIfcCartesianPoint) = New ItemSet(Of IIfcCartesianPoint) Implements IIfcPolyLoop.Polygon

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class
End Namespace
