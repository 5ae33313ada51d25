Imports Xbim.Ifc
Imports Xbim.Ifc4
Imports Xbim.Ifc4.MeasureResource
Imports Xbim.Ifc4.GeometricModelResource
Imports Xbim.Ifc4.ProfileResource
Imports Xbim.Ifc4.PropertyResource
Imports Xbim.Ifc4.TopologyResource
Imports Xbim.ModelGeometry.Scene
Imports Xunit

''' <summary>
''' Each test builds a small IFC model in its own IfcStore, wraps an IfcSpace in IFCSpace, and
''' checks the wrapper's text fields, its world outline or its property list, so no entity is shared
''' between tests.
''' </summary>
Public Class SpaceTests

    ''' <summary>
    ''' Walks a polyline profile through three frames: the extrusion's axes, the space's placement
    ''' under the storey, then the storey's turned placement. The expected ring is five points, with
    ''' the first corner repeated at the end.
    ''' </summary>
    <Fact>
    Sub PolylineSpaceGivesClosedWorldOutlineInTheStoreysLists()
        Dim model As New IfcStore
        ' The storey stands at (10, 5, 3), turned a quarter counter-clockwise.
        Dim storey = ModelBuilder.Storey(model, Placement(model, Nothing, 10, 5, 3, Direction(model, 0, 1, 0)))
        ' A 4 by 3 rectangle: (0,0),(4,0),(4,3),(0,3) plus (1,1) and (2,0) gives
        ' (3,1),(7,1),(7,4),(3,4). The turn maps (x,y) to (-y,x), then (10,5) is added, so the
        ' 4-long side ends up along world Y (8 to 12) and X runs from 6 to 9.
        Dim profile As New IfcArbitraryClosedProfileDef(model) With {.OuterCurve = Polyline(model, 0, 0, 4, 0, 4, 3, 0, 3)}
        Dim space As New ProductExtension.IfcSpace(model) With {.Name = New IfcLabel("R1"), .LongName = New IfcLabel("Kitchen"),
            .GlobalId = New IfcGloballyUniqueId("2abc"),
            .ObjectPlacement = Placement(model, storey.ObjectPlacement, 2, 0, 0),
            .Representation = Shape(model, Extrusion(model, profile, Axes(model, 1, 1, 0), 2.5))}

        ' The space is added to the level's list by hand and read back with Single, which throws
        ' unless the list holds exactly one entry.
        Dim level As New IFCStorey(model, storey)
        level.Spaces.Add(New IFCSpace(space, New TransformGraph(model), space, storey))

        Dim result As IFCSpace = level.Spaces.Single()
        Assert.Equal("R1", result.Name)
        ' Description is checked against the space's LongName, not its Name.
        Assert.Equal("Kitchen", result.Description)
        Assert.Equal("Level 1", result.Storey)
        Assert.Equal("2abc", result.GlobalID)
        ' (0,0) + solid (1,1) + space (2,0) = (3,1), turned to (-1,3), + storey (10,5) = (9,8).
        AssertOutline(result.Coordinates.Points, 9, 8, 9, 12, 6, 12, 6, 8, 9, 8)
    End Sub

    ''' <summary>A space under a storey at the origin, placed at (x, y, 0), with these representation items.</summary>
    Private Function SpaceAt(model As IfcStore, x As Double, y As Double, ParamArray items As Interfaces.IIfcRepresentationItem()) As IFCSpace
        ' This storey sits at the origin with no turn, so each expected point is the item's own
        ' coordinate plus (x, y).
        Dim storey = ModelBuilder.Storey(model, Placement(model, Nothing, 0, 0, 0))
        Dim space As New ProductExtension.IfcSpace(model) With {.Name = New IfcLabel("R2"),
            .ObjectPlacement = Placement(model, storey.ObjectPlacement, x, y, 0), .Representation = Shape(model, items)}
        Return New IFCSpace(space, New TransformGraph(model), space, storey)
    End Function

    ''' <summary>
    ''' A 2 by 1 rectangle profile centred on its position comes back as five points, with the first
    ''' repeated. The test checks that no sixth, doubled closing point is added.
    ''' </summary>
    <Fact>
    Sub RectangleRingComesBackClosedAndIsNotClosedAgain()
        Dim model As New IfcStore
        ' The solid stands at (1,0) with its X axis along +Y: corners turn a quarter, then move.
        Dim position = Axes(model, 1, 0, 0, Direction(model, 0, 1, 0))
        ' Axis is set to +Z so the solid is not mirrored; MirroredSolidFlipsX shows what -Z does.
        position.Axis = Direction(model, 0, 0, 1)
        ' After the quarter turn the rectangle's 2-long side runs along Y, so the ring spans Y 4
        ' to 6 and X 5.5 to 6.5.
        Dim result = SpaceAt(model, 5, 5, Extrusion(model, Rectangle(model, 0, 0, 2, 1), position, 3))
        ' (-1,-0.5) turns to (0.5,-1), + (1,0) + (5,5) = (6.5,4).
        AssertOutline(result.Coordinates.Points, 6.5, 4, 6.5, 6, 5.5, 6, 5.5, 4, 6.5, 4)
    End Sub

    ''' <summary>
    ''' With Axis -Z the solid's local X is reversed, so each profile x is negated before the
    ''' space's (5,0) is added. For example, (1,0) becomes (-1,0) and then (4,0), and the
    ''' three-point triangle comes back closed as four points.
    ''' </summary>
    <Fact>
    Sub MirroredSolidFlipsX()
        Dim model As New IfcStore
        Dim position = Axes(model, 0, 0, 0)
        position.Axis = Direction(model, 0, 0, -1)
        Dim profile As New IfcArbitraryClosedProfileDef(model) With {.OuterCurve = Polyline(model, 1, 0, 2, 0, 2, 1)}
        Dim result = SpaceAt(model, 5, 0, Extrusion(model, profile, position, 3))
        AssertOutline(result.Coordinates.Points, 4, 0, 3, 0, 3, 1, 4, 0)
    End Sub

    <Fact>
    Sub FacetedBrepGivesItsLargestHorizontalOutline()
        Dim model As New IfcStore
        Dim shell As New IfcClosedShell(model)
        ' The top face: 2 by 3 at height 2.
        shell.CfsFaces.Add(Face(model, 0, 0, 2, 2, 0, 2, 2, 3, 2, 0, 3, 2))
        ' This face lies in the y = 0 plane, so it has no horizontal area.
        shell.CfsFaces.Add(Face(model, 0, 0, 0, 4, 0, 0, 2, 0, 2, 0, 0, 2))
        ' The floor: 4 by 3 at height 0. Adding the space's (1,2) gives corners
        ' (1,2),(5,2),(5,5),(1,5).
        shell.CfsFaces.Add(Face(model, 0, 0, 0, 4, 0, 0, 4, 3, 0, 0, 3, 0))
        Dim result = SpaceAt(model, 1, 2, New IfcFacetedBrep(model) With {.Outer = shell})
        ' The 4 x 3 floor face beats the 2 x 3 top; the tilted side face is left out. Its segments
        ' chain as A,B,B,C,C,D, and the ring is closed back to A.
        AssertOutline(result.Coordinates.Points, 1, 2, 5, 2, 5, 2, 5, 5, 5, 5, 1, 5, 1, 2)
    End Sub

    <Fact>
    Sub BoundingBoxSpaceGivesTheBoxOutline()
        Dim model As New IfcStore
        ' The first representation's box makes the second representation's item the one read.
        Dim result = SpaceAt(model, 10, 0, Box(model, 0, 0, 0, 9, 9, 3), Box(model, 1, 1, 0, 3, 2, 3))
        AssertOutline(result.Coordinates.Points, 11, 1, 14, 1, 14, 3, 11, 3, 11, 1)
    End Sub

    <Fact>
    Sub PropertySetsGiveEveryKindOfPropertyAndQuantitySetsNothing()
        Dim model As New IfcStore
        ' The enumerated value holds two entries, but only the first, Steel, appears in the
        ' expected Value.
        Dim material As New IfcPropertyEnumeratedValue(model) With {.Name = New IfcIdentifier("Material")}
        material.EnumerationValues.Add(New IfcLabel("Steel"))
        material.EnumerationValues.Add(New IfcLabel("Wood"))
        Dim propertySet = ModelBuilder.PropertySet(model, "Pset_Test", SingleValue(model, "FireRating", New IfcLabel("EI30")), material,
                                                   New IfcPropertyListValue(model) With {.Name = New IfcIdentifier("Sizes")})
        ' A quantity set is also defined on the space. The expected property list has no Height
        ' entry, so quantities must not show up as properties.
        Dim quantities = LengthQuantity(model, "Qto_Test", "Height", 2.5)

        Dim profile As New IfcArbitraryClosedProfileDef(model) With {.OuterCurve = Polyline(model, 0, 0, 1, 0, 1, 1)}
        Dim storey = ModelBuilder.Storey(model, Placement(model, Nothing, 0, 0, 0))
        Dim space As New ProductExtension.IfcSpace(model) With {.Name = New IfcLabel("R3"),
            .ObjectPlacement = Placement(model, storey.ObjectPlacement, 0, 0, 0), .Representation = Shape(model, Extrusion(model, profile, Axes(model, 0, 0, 0), 3))}
        Define(model, space, propertySet)
        Define(model, space, quantities)

        Dim result = New IFCSpace(space, New TransformGraph(model), space, storey)

        ' Assert.Equal compares the sequences in order, so properties must come out in the order
        ' they were added to the set.
        Assert.Equal({"FireRating=EI30", "Material=Steel", "Sizes=NOT Implemented YET"}, result.Properties.Select(Function(p) p.Name & "=" & p.Value))
        Assert.All(result.Properties, Sub(p) Assert.Equal("Pset_Test", p.PropertySet))
    End Sub

End Class
