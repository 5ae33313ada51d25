' Stand-in for the xBIM toolkit (Xbim.Ifc4.Interfaces), which no registry here serves: the IFC4
' interfaces and the members of them that TORTERIO.IFC2 reads.
Imports Xbim.Common
Imports Xbim.Common.Geometry
Imports Xbim.Ifc4.MeasureResource

Namespace Xbim.Ifc4.Interfaces
    Public Interface IIfcValue
        ReadOnly Property Value As Object
    End Interface

    ' Objects and their relations

    Public Interface IIfcRoot
        Inherits IPersistEntity
        ReadOnly Property GlobalId As IfcGloballyUniqueId
        ReadOnly Property Name As IfcLabel?
    End Interface

    Public Interface IIfcObject
        Inherits IIfcRoot
        ''' <summary>The property relations whose RelatedObjects hold this object.</summary>
        ReadOnly Property IsDefinedBy As IEnumerable(Of IIfcRelDefinesByProperties)
    End Interface

    Public Interface IIfcProduct
        Inherits IIfcObject
        ReadOnly Property ObjectPlacement As IIfcObjectPlacement
        ReadOnly Property Representation As IIfcProductRepresentation
    End Interface

    Public Interface IIfcSpatialElement
        Inherits IIfcProduct
        ReadOnly Property LongName As IfcLabel?
    End Interface

    Public Interface IIfcBuildingStorey
        Inherits IIfcSpatialElement
    End Interface

    Public Interface IIfcSpace
        Inherits IIfcSpatialElement
    End Interface

    Public Interface IIfcElement
        Inherits IIfcProduct
    End Interface

    Public Interface IIfcDoor
        Inherits IIfcElement
        ReadOnly Property OverallHeight As IfcPositiveLengthMeasure?
        ReadOnly Property OverallWidth As IfcPositiveLengthMeasure?
    End Interface

    ''' <summary>
    ''' Declares no members in this stub, whereas the IFC4 IfcWindow carries OverallHeight and
    ''' OverallWidth just as the door does.
    ''' </summary>
    Public Interface IIfcWindow
        Inherits IIfcElement
    End Interface

    Public Interface IIfcWall
        Inherits IIfcElement
    End Interface

    Public Interface IIfcOpeningElement
        Inherits IIfcElement
    End Interface

    Public Interface IIfcRelDefinesByProperties
        Inherits IIfcRoot
        ReadOnly Property RelatingPropertyDefinition As IIfcPropertySetDefinitionSelect
    End Interface

    ''' <summary>
    ''' Has no members in this stub, while the IFC4 IfcRelDefinesByType relates its RelatedObjects
    ''' to a RelatingType.
    ''' </summary>
    Public Interface IIfcRelDefinesByType
        Inherits IIfcRoot
    End Interface

    ' Properties and quantities

    Public Interface IIfcPropertySetDefinitionSelect
        ReadOnly Property PropertySetDefinitions As IEnumerable(Of IIfcPropertySetDefinition)
    End Interface

    Public Interface IIfcPropertySetDefinition
        Inherits IIfcRoot, IIfcPropertySetDefinitionSelect
    End Interface

    Public Interface IIfcPropertySet
        Inherits IIfcPropertySetDefinition
        ReadOnly Property HasProperties As IItemSet(Of IIfcProperty)
    End Interface

    Public Interface IIfcProperty
        ReadOnly Property Name As IfcIdentifier
    End Interface

    Public Interface IIfcPropertySingleValue
        Inherits IIfcProperty
        ReadOnly Property NominalValue As IIfcValue
    End Interface

    Public Interface IIfcPropertyEnumeratedValue
        Inherits IIfcProperty
        ReadOnly Property EnumerationValues As IItemSet(Of IIfcValue)
    End Interface

    Public Interface IIfcPhysicalQuantity
        ReadOnly Property Name As IfcLabel
    End Interface

    Public Interface IIfcQuantityLength
        Inherits IIfcPhysicalQuantity
        ReadOnly Property LengthValue As IfcLengthMeasure
    End Interface

    ' Placements

    Public Interface IIfcObjectPlacement
        ''' <summary>The products whose ObjectPlacement is this.</summary>
        ReadOnly Property PlacesObject As IEnumerable(Of IIfcProduct)
        ''' <summary>The local placements whose PlacementRelTo is this.</summary>
        ReadOnly Property ReferencedByPlacements As IEnumerable(Of IIfcLocalPlacement)
    End Interface

    Public Interface IIfcLocalPlacement
        Inherits IIfcObjectPlacement
        ReadOnly Property PlacementRelTo As IIfcObjectPlacement
        ReadOnly Property RelativePlacement As IIfcAxis2Placement
    End Interface

    Public Interface IIfcAxis2Placement
    End Interface

    Public Interface IIfcPlacement
        ReadOnly Property Location As IIfcCartesianPoint
    End Interface

    Public Interface IIfcAxis2Placement2D
        Inherits IIfcPlacement, IIfcAxis2Placement
    End Interface

    Public Interface IIfcAxis2Placement3D
        Inherits IIfcPlacement, IIfcAxis2Placement
        ReadOnly Property Axis As IIfcDirection
        ReadOnly Property RefDirection As IIfcDirection
        ''' <summary>The unit axes X, Y and Z that Axis and RefDirection give.</summary>
        ReadOnly Property P As List(Of XbimVector3D)
    End Interface

    Public Interface IIfcCartesianPoint
        ReadOnly Property Coordinates As IItemSet(Of IfcLengthMeasure)
        ReadOnly Property X As Double
        ReadOnly Property Y As Double
        ''' <summary>Double.NaN for a 2D point.</summary>
        ReadOnly Property Z As Double
    End Interface

    Public Interface IIfcDirection
        ReadOnly Property DirectionRatios As IItemSet(Of IfcReal)
        ReadOnly Property X As Double
        ReadOnly Property Y As Double
    End Interface

    ' Representations

    Public Interface IIfcProductRepresentation
        ReadOnly Property Representations As IItemSet(Of IIfcRepresentation)
    End Interface

    Public Interface IIfcRepresentation
        ReadOnly Property Items As IItemSet(Of IIfcRepresentationItem)
    End Interface

    Public Interface IIfcRepresentationItem
    End Interface

    Public Interface IIfcRepresentationMap
        ReadOnly Property MappedRepresentation As IIfcRepresentation
    End Interface

    Public Interface IIfcCartesianTransformationOperator
        ReadOnly Property LocalOrigin As IIfcCartesianPoint
    End Interface

    Public Interface IIfcMappedItem
        Inherits IIfcRepresentationItem
        ReadOnly Property MappingSource As IIfcRepresentationMap
        ReadOnly Property MappingTarget As IIfcCartesianTransformationOperator
    End Interface

    Public Interface IIfcBoundingBox
        Inherits IIfcRepresentationItem
        ReadOnly Property Corner As IIfcCartesianPoint
        ReadOnly Property XDim As IfcPositiveLengthMeasure
        ReadOnly Property YDim As IfcPositiveLengthMeasure
        ReadOnly Property ZDim As IfcPositiveLengthMeasure
    End Interface

    ''' <summary>
    ''' Empty in this stub, while the IFC4 IfcBooleanResult has Operator, FirstOperand and
    ''' SecondOperand.
    ''' </summary>
    Public Interface IIfcBooleanResult
        Inherits IIfcRepresentationItem
    End Interface

    ' Solids and profiles

    Public Interface IIfcSweptAreaSolid
        Inherits IIfcRepresentationItem
        ReadOnly Property SweptArea As IIfcProfileDef
        ReadOnly Property Position As IIfcAxis2Placement3D
    End Interface

    Public Interface IIfcExtrudedAreaSolid
        Inherits IIfcSweptAreaSolid
        ReadOnly Property Depth As IfcPositiveLengthMeasure
    End Interface

    ''' <summary>
    ''' Empty in this stub, unlike the IFC4 IfcProfileDef, which carries ProfileType and
    ''' ProfileName.
    ''' </summary>
    Public Interface IIfcProfileDef
    End Interface

    Public Interface IIfcArbitraryClosedProfileDef
        Inherits IIfcProfileDef
        ReadOnly Property OuterCurve As IIfcCurve
    End Interface

    Public Interface IIfcArbitraryProfileDefWithVoids
        Inherits IIfcArbitraryClosedProfileDef
    End Interface

    Public Interface IIfcRectangleProfileDef
        Inherits IIfcProfileDef
        ReadOnly Property Position As IIfcAxis2Placement2D
        ReadOnly Property XDim As IfcPositiveLengthMeasure
        ReadOnly Property YDim As IfcPositiveLengthMeasure
    End Interface

    ''' <summary>
    ''' No semi-axes in this stub, whereas the IFC4 IfcEllipseProfileDef carries SemiAxis1 and
    ''' SemiAxis2.
    ''' </summary>
    Public Interface IIfcEllipseProfileDef
        Inherits IIfcProfileDef
    End Interface

    ' Curves

    Public Interface IIfcCurve
        Inherits IIfcRepresentationItem
    End Interface

    Public Interface IIfcPolyline
        Inherits IIfcCurve
        ReadOnly Property Points As IItemSet(Of IIfcCartesianPoint)
    End Interface

    Public Interface IIfcCompositeCurve
        Inherits IIfcCurve
        ReadOnly Property Segments As IItemSet(Of IIfcCompositeCurveSegment)
    End Interface

    Public Interface IIfcCompositeCurveSegment
        ReadOnly Property ParentCurve As IIfcCurve
    End Interface

    Public Interface IIfcTrimmedCurve
        Inherits IIfcCurve
        ReadOnly Property BasisCurve As IIfcCurve
    End Interface

    Public Interface IIfcCircle
        Inherits IIfcCurve
        ReadOnly Property Position As IIfcAxis2Placement
    End Interface

    Public Interface IIfcIndexedPolyCurve
        Inherits IIfcCurve
        ReadOnly Property Points As IIfcCartesianPointList
    End Interface

    Public Interface IIfcCartesianPointList
    End Interface

    Public Interface IIfcCartesianPointList2D
        Inherits IIfcCartesianPointList
        ReadOnly Property CoordList As IItemSet(Of IItemSet(Of IfcLengthMeasure))
    End Interface

    Public Interface IIfcCartesianPointList3D
        Inherits IIfcCartesianPointList
        ReadOnly Property CoordList As IItemSet(Of IItemSet(Of IfcLengthMeasure))
    End Interface

    ' Faces, shells and face sets

    Public Interface IIfcTessellatedFaceSet
        Inherits IIfcRepresentationItem
        ReadOnly Property Coordinates As IIfcCartesianPointList3D
    End Interface

    Public Interface IIfcTriangulatedFaceSet
        Inherits IIfcTessellatedFaceSet
    End Interface

    Public Interface IIfcPolygonalFaceSet
        Inherits IIfcTessellatedFaceSet
    End Interface

    Public Interface IIfcLoop
    End Interface

    Public Interface IIfcPolyLoop
        Inherits IIfcLoop
        ReadOnly Property Polygon As IItemSet(Of IIfcCartesianPoint)
    End Interface

    Public Interface IIfcFaceBound
        ReadOnly Property Bound As IIfcLoop
    End Interface

    Public Interface IIfcFace
        ReadOnly Property Bounds As IItemSet(Of IIfcFaceBound)
    End Interface

    Public Interface IIfcConnectedFaceSet
        ReadOnly Property CfsFaces As IItemSet(Of IIfcFace)
    End Interface

    Public Interface IIfcShell
    End Interface

    Public Interface IIfcClosedShell
        Inherits IIfcConnectedFaceSet, IIfcShell
    End Interface

    Public Interface IIfcFacetedBrep
        Inherits IIfcRepresentationItem
        ReadOnly Property Outer As IIfcClosedShell
    End Interface

    Public Interface IIfcFaceBasedSurfaceModel
        Inherits IIfcRepresentationItem
        ReadOnly Property FbsmFaces As IItemSet(Of IIfcConnectedFaceSet)
    End Interface

    Public Interface IIfcShellBasedSurfaceModel
        Inherits IIfcRepresentationItem
        ReadOnly Property SbsmBoundary As IItemSet(Of IIfcShell)
    End Interface
End Namespace
