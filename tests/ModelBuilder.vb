Imports Xbim.Common
Imports Xbim.Ifc2x3.GeometricConstraintResource
Imports Xbim.Ifc4.GeometricModelResource
Imports Xbim.Ifc4.GeometryResource
Imports Xbim.Ifc4.Interfaces
Imports Xbim.Ifc4.Kernel
Imports Xbim.Ifc4.MeasureResource
Imports Xbim.Ifc4.ProfileResource
Imports Xbim.Ifc4.PropertyResource
Imports Xbim.Ifc4.QuantityResource
Imports Xbim.Ifc4.RepresentationResource
Imports Xbim.Ifc4.TopologyResource
Imports Xbim.Ifc4.ProductExtension

''' <summary>
''' Builds the parts of small models with the xBIM stand-in; the tests and the example share it.
''' </summary>
Module ModelBuilder

    ''' <summary>
    ''' Leaving z as NaN, or passing NaN, gives a 2D point with two coordinates. IsNaN is needed
    ''' because NaN never compares equal to itself.
    ''' </summary>
    Function Point(model As IModel, x As Double, y As Double, Optional z As Double = Double.NaN) As IfcCartesianPoint
        Dim p As New IfcCartesianPoint(model)
        p.Coordinates.Add(New IfcLengthMeasure(x))
        p.Coordinates.Add(New IfcLengthMeasure(y))
        If Not Double.IsNaN(z) Then p.Coordinates.Add(New IfcLengthMeasure(z))
        Return p
    End Function

    ''' <summary>
    ''' The three ratios are added as given, without being normalised, so the point always has three
    ''' ratios.
    ''' </summary>
    Function Direction(model As IModel, x As Double, y As Double, z As Double) As IfcDirection
        Dim d As New IfcDirection(model)
        For Each ratio As Double In {x, y, z}
            d.DirectionRatios.Add(New IfcReal(ratio))
        Next
        Return d
    End Function

    ''' <summary>
    ''' Only Location and RefDirection are set, and Axis is left unset; with no refDirection the
    ''' placement is unturned.
    ''' </summary>
    Function Axes(model As IModel, x As Double, y As Double, z As Double, Optional refDirection As IfcDirection = Nothing) As IfcAxis2Placement3D
        Return New IfcAxis2Placement3D(model) With {.Location = Point(model, x, y, z), .RefDirection = refDirection}
    End Function

    ''' <summary>
    ''' IfcLocalPlacement resolves to the IFC2x3 class, because only
    ''' Xbim.Ifc2x3.GeometricConstraintResource is imported. A relTo of Nothing makes this a root
    ''' placement.
    ''' </summary>
    Function Placement(model As IModel, relTo As IIfcObjectPlacement, x As Double, y As Double, z As Double, Optional refDirection As IfcDirection = Nothing) As IfcLocalPlacement
        Return New IfcLocalPlacement(model) With {.PlacementRelTo = relTo, .RelativePlacement = Axes(model, x, y, z, refDirection)}
    End Function

    ''' <summary>
    ''' The name "Level 1" is the one the element tests expect from Storey; the storey gets no
    ''' representation.
    ''' </summary>
    Function Storey(model As IModel, placement As IfcLocalPlacement) As IfcBuildingStorey
        Return New IfcBuildingStorey(model) With {.Name = New IfcLabel("Level 1"), .ObjectPlacement = placement}
    End Function

    ''' <summary>A product shape with one representation for each item, in order.</summary>
    Function Shape(model As IModel, ParamArray items As IIfcRepresentationItem()) As IfcProductDefinitionShape
        ' Each item gets its own IfcShapeRepresentation, so a wall built from two boxes has two
        ' representations; with no items the shape is empty.
        Dim productShape As New IfcProductDefinitionShape(model)
        For Each item As IIfcRepresentationItem In items
            Dim representation As New IfcShapeRepresentation(model)
            representation.Items.Add(item)
            productShape.Representations.Add(representation)
        Next
        Return productShape
    End Function

    ''' <summary>A 2D polyline through the x, y pairs.</summary>
    Function Polyline(model As IModel, ParamArray xy As Double()) As IfcPolyline
        Dim line As New IfcPolyline(model)
        ' Pairs are read two at a time, so an odd count makes xy(i + 1) throw
        ' IndexOutOfRangeException on the last value.
        For i As Integer = 0 To xy.Length - 1 Step 2
            line.Points.Add(Point(model, xy(i), xy(i + 1)))
        Next
        Return line
    End Function

    ''' <summary>A face bounded by one loop through the x, y, z triples.</summary>
    Function Face(model As IModel, ParamArray xyz As Double()) As IfcFace
        Dim polyLoop As New IfcPolyLoop(model)
        ' Triples are read three at a time, giving 3D points; a count that is not a multiple of
        ' three throws on the last group.
        For i As Integer = 0 To xyz.Length - 1 Step 3
            polyLoop.Polygon.Add(Point(model, xyz(i), xyz(i + 1), xyz(i + 2)))
        Next
        Dim result As New IfcFace(model)
        ' The face has a single bound built from the loop, with no inner bounds.
        result.Bounds.Add(New IfcFaceBound(model) With {.Bound = polyLoop})
        Return result
    End Function

    Function Extrusion(model As IModel, profile As IIfcProfileDef, position As IfcAxis2Placement3D, depth As Double) As IfcExtrudedAreaSolid
        Return New IfcExtrudedAreaSolid(model) With {.SweptArea = profile, .Position = position, .Depth = New IfcPositiveLengthMeasure(depth)}
    End Function

    ''' <summary>
    ''' x and y become the Location of the profile's 2D Position, which IFC takes as the rectangle's
    ''' centre; for example, (0.5,0) with an XDim of 1 spans x 0 to 1.
    ''' </summary>
    Function Rectangle(model As IModel, x As Double, y As Double, xDim As Double, yDim As Double) As IfcRectangleProfileDef
        Return New IfcRectangleProfileDef(model) With {.Position = New IfcAxis2Placement2D(model) With {.Location = Point(model, x, y)},
                                                       .XDim = New IfcPositiveLengthMeasure(xDim), .YDim = New IfcPositiveLengthMeasure(yDim)}
    End Function

    ''' <summary>
    ''' Corner is the near corner; Xbim3DModelContext reaches the far corner by adding XDim, YDim
    ''' and ZDim to it.
    ''' </summary>
    Function Box(model As IModel, x As Double, y As Double, z As Double, xDim As Double, yDim As Double, zDim As Double) As IfcBoundingBox
        Return New IfcBoundingBox(model) With {.Corner = Point(model, x, y, z), .XDim = New IfcPositiveLengthMeasure(xDim),
                                               .YDim = New IfcPositiveLengthMeasure(yDim), .ZDim = New IfcPositiveLengthMeasure(zDim)}
    End Function

    ''' <summary>
    ''' NominalValue takes an IIfcValue, so of the value types here only IfcLabel and
    ''' IfcLengthMeasure fit.
    ''' </summary>
    Function SingleValue(model As IModel, name As String, value As IIfcValue) As IfcPropertySingleValue
        Return New IfcPropertySingleValue(model) With {.Name = New IfcIdentifier(name), .NominalValue = value}
    End Function

    ''' <summary>
    ''' The properties keep their given order in HasProperties.
    ''' </summary>
    Function PropertySet(model As IModel, name As String, ParamArray properties As IIfcProperty()) As IfcPropertySet
        Dim result As New IfcPropertySet(model) With {.Name = New IfcLabel(name)}
        For Each item As IIfcProperty In properties
            result.HasProperties.Add(item)
        Next
        Return result
    End Function

    ''' <summary>A quantity set holding one length.</summary>
    Function LengthQuantity(model As IModel, setName As String, name As String, length As Double) As IfcElementQuantity
        ' The set's name goes in as an IfcLabel and the length as an IfcLengthMeasure, inside one
        ' IfcQuantityLength.
        Dim result As New IfcElementQuantity(model) With {.Name = New IfcLabel(setName)}
        result.Quantities.Add(New IfcQuantityLength(model) With {.Name = New IfcLabel(name), .LengthValue = New IfcLengthMeasure(length)})
        Return result
    End Function

    ''' <summary>Relates the property or quantity set to the object.</summary>
    Sub Define(model As IModel, target As IIfcObject, definition As IfcPropertySetDefinition)
        ' The relation is not returned; adding target to RelatedObjects is what lets the object's
        ' IsDefinedBy reach it. Calling Define twice with the same arguments makes two relations.
        Dim relation As New IfcRelDefinesByProperties(model) With {.RelatingPropertyDefinition = definition}
        relation.RelatedObjects.Add(target)
    End Sub
End Module
