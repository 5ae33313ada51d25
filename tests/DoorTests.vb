Imports Xbim.Ifc
Imports Xbim.Ifc4
Imports Xbim.Ifc4.GeometryResource
Imports Xbim.Ifc4.MeasureResource
Imports Xbim.ModelGeometry.Scene
Imports Xunit

''' <summary>
''' Each test builds a storey at the origin and a door under it. The expected outlines follow the
''' door's bounding box when a geometry context is passed, and the opening's profile when the door
''' sits in an opening. With neither, the outline is empty.
''' </summary>
Public Class DoorTests

    ''' <summary>A door with a 1 x 0.2 x 2.1 bounding box, placed at (5, 2, 0) in placement relTo.</summary>
    Private Function Door(model As IfcStore, relTo As Interfaces.IIfcObjectPlacement, Optional refDirection As IfcDirection = Nothing) As SharedBldgElements.IfcDoor
        ' Placement comes from ModelBuilder, so it is an IFC2x3 local placement; the optional
        ' refDirection becomes its RefDirection and turns the door.
        Return New SharedBldgElements.IfcDoor(model) With {.Name = New IfcLabel("D1"), .GlobalId = New IfcGloballyUniqueId("3door"),
            .ObjectPlacement = Placement(model, relTo, 5, 2, 0, refDirection), .Representation = Shape(model, Box(model, 0, 0, 0, 1, 0.2, 2.1))}
    End Function

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Sub DoorWithContextIsTurnedRectangleOnBoxCentre(ifc4Placement As Boolean)
        Dim model As New IfcStore
        Dim storey = ModelBuilder.Storey(model, Placement(model, Nothing, 0, 0, 0))
        ' RefDirection (0,1,0) lays the door's X axis along world Y, which is a quarter turn, so
        ' the expected Rotation is π/2 and the box's local Y runs along world −X.
        Dim tDoor = Door(model, storey.ObjectPlacement, Direction(model, 0, 1, 0))
        ' An IFC4 model's door has an IFC4 local placement, which turns it just the same.
        If ifc4Placement Then tDoor.ObjectPlacement = New Xbim.Ifc4.GeometricConstraintResource.IfcLocalPlacement(model) With {
            .PlacementRelTo = storey.ObjectPlacement, .RelativePlacement = CType(tDoor.ObjectPlacement, Interfaces.IIfcLocalPlacement).RelativePlacement}
        ' The sizes are given in metres, and the expected properties read 210 and 100, which is
        ' each size times 100.
        tDoor.OverallHeight = New IfcPositiveLengthMeasure(2.1)
        tDoor.OverallWidth = New IfcPositiveLengthMeasure(1)
        ' Define adds the door to the relation's RelatedObjects, which is how IsDefinedBy finds
        ' the set; the expected list puts FireRating before the overall sizes.
        Define(model, tDoor, PropertySet(model, "Pset_DoorCommon", SingleValue(model, "FireRating", New IfcLabel("EI30"))))

        ' The Xbim3DModelContext here yields a shape instance only for a product with a
        ' bounding-box item, and this door has one.
        Dim result As New IFCDoor(New TransformGraph(model), tDoor, storey, New Xbim3DModelContext(model))

        Assert.Equal("D1", result.Name)
        Assert.Equal("3door", result.IFCID)
        Assert.Equal(Math.PI / 2, result.Rotation, 12)
        Assert.Equal({"FireRating=EI30", "OverallHeight=210", "OverallWidth=100"}, result.Properties.Select(Function(p) p.Name & "=" & p.Value))
        ' The box runs from (5,2) to (4.8,3) in the world, so its centre is (4.9,2.5); the 1 x 0.1
        ' rectangle on it is turned a quarter.
        AssertOutline(result.Coordinates.Points, 4.9, 2, 4.9, 3, 4.8, 3, 4.8, 2)
    End Sub

    <Fact>
    Sub DoorWithoutOverallSizesIsTenthWide()
        Dim model As New IfcStore
        Dim storey = ModelBuilder.Storey(model, Placement(model, Nothing, 0, 0, 0))
        Dim result As New IFCDoor(New TransformGraph(model), Door(model, storey.ObjectPlacement), storey, New Xbim3DModelContext(model))
        Assert.Equal(0, result.Rotation)
        Assert.Equal({"OverallHeight=0", "OverallWidth=0"}, result.Properties.Select(Function(p) p.Name & "=" & p.Value))
        ' With no RefDirection the box spans (5,2) to (6,2.2), with its centre at (5.5,2.1). The
        ' expected rectangle is 0.1 wide about x 5.5 and 0.01 deep, from y 2.1 to 2.11.
        AssertOutline(result.Coordinates.Points, 5.45, 2.1, 5.55, 2.1, 5.55, 2.11, 5.45, 2.11)
    End Sub

    <Fact>
    Sub DoorWithNeitherOpeningNorContextHasNoPoints()
        Dim model As New IfcStore
        Dim storey = ModelBuilder.Storey(model, Placement(model, Nothing, 0, 0, 0))
        ' The context is Nothing and the door's placement hangs directly under the storey's, so no
        ' opening lies above it.
        Dim result As New IFCDoor(New TransformGraph(model), Door(model, storey.ObjectPlacement), storey, Nothing)
        Assert.Empty(result.Coordinates.Points)
    End Sub

    <Fact>
    Sub DoorInOpeningGetsOpeningRectangleWithDepthQuantity()
        Dim model As New IfcStore
        Dim storey = ModelBuilder.Storey(model, Placement(model, Nothing, 0, 0, 0))
        ' An IFC2x3 opening at (3,0,0) in the storey; it extrudes by 2.1 a 1 x 0.5 rectangle
        ' centred at (0.5,0).
        Dim opening As New Xbim.Ifc2x3.ProductExtension.IfcOpeningElement(model) With {
            .ObjectPlacement = Placement(model, storey.ObjectPlacement, 3, 0, 0),
            .Representation = Shape(model, Extrusion(model, Rectangle(model, 0.5, 0, 1, 0.5), Axes(model, 0, 0, 0), 2.1))}
        Dim quantities = LengthQuantity(model, "Qto_OpeningElementBaseQuantities", "Depth", 0.3)
        Define(model, opening, quantities)

        ' The door's placement is relative to the opening's. This expected outline has five
        ' points, the last repeating the first, unlike the four-point ones above.
        Dim result As New IFCDoor(New TransformGraph(model), Door(model, opening.ObjectPlacement), storey, Nothing)

        ' The profile's YDim 0.5 gives way to the Depth 0.3, and the rectangle runs from the
        ' profile centre's Y to that Y plus the depth, moved by the opening's (3,0).
        AssertOutline(result.Coordinates.Points, 3, 0, 4, 0, 4, 0.3, 3, 0.3, 3, 0)
    End Sub

End Class
