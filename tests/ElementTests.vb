Imports Xbim.Ifc
Imports Xbim.Ifc4
Imports Xbim.Ifc4.Interfaces
Imports Xbim.Ifc4.MeasureResource
Imports Xbim.ModelGeometry.Scene
Imports Xunit

Public Class ElementTests

    ''' <summary>
    ''' A wall at (4, 1, 0) turned a quarter, in a storey at (0, 0, 3); its first representation is
    ''' a bounding box, its second a 2 x 0.3 box.
    ''' </summary>
    Private Function Wall(model As IfcStore, storeyPlacement As IIfcObjectPlacement) As SharedBldgElements.IfcWall
        ' RefDirection (0,1,0) turns the wall a quarter, so local X runs along world Y and local Y
        ' along world −X; the 9 x 9 x 9 box is the first representation.
        Dim tWall As New SharedBldgElements.IfcWall(model) With {.Name = New IfcLabel("Wall"), .GlobalId = New IfcGloballyUniqueId("1wall"),
            .ObjectPlacement = Placement(model, storeyPlacement, 4, 1, 0, Direction(model, 0, 1, 0)),
            .Representation = Shape(model, Box(model, 0, 0, 0, 9, 9, 9), Box(model, 0, 0, 0, 2, 0.3, 3))}
        Define(model, tWall, PropertySet(model, "Pset_WallCommon", SingleValue(model, "IsExternal", New IfcLabel("TRUE"))))
        Return tWall
    End Function

    <Fact>
    Sub ElementGivesWorldPositionIdentifiersPropertiesAndLines()
        Dim model As New IfcStore
        Dim storey = ModelBuilder.Storey(model, Placement(model, Nothing, 0, 0, 3))
        Dim tWall = Wall(model, storey.ObjectPlacement)
        Dim graph As New TransformGraph(model)
        ' The two elements come from the same wall and differ only in the last argument; the
        ' assertions expect True to give one line per representation and False to give none.
        Dim level As New IFCStorey(model, storey)
        level.Elements.Add(New IFCElement(graph, tWall, storey, True))
        level.Elements.Add(New IFCElement(graph, tWall, storey, False))

        Dim result As IFCElement = level.Elements(0)
        ' The wall's (4,1,0) plus the storey's (0,0,3).
        Assert.Equal({4.0, 1.0, 3.0}, {result.Position.x, result.Position.y, result.Position.z})
        Assert.Equal("Level 1", result.Storey)
        Assert.Equal("1wall", result.GlobalID)
        Assert.Equal("1wall", result.IFCID)
        ' IFCType is expected to be the wall's concrete class.
        Assert.Equal(GetType(SharedBldgElements.IfcWall), result.IFCType)
        Assert.Equal({"IsExternal=TRUE"}, result.Properties.Select(Function(p) p.Name & "=" & p.Value))
        ' One line for each representation, each the second box turned a quarter and moved.
        Assert.Equal(2, result.Lines.Count)
        For Each line In result.Lines
            ' The second box's corners (0,0), (2,0), (2,0.3) and (0,0.3), turned a quarter, become
            ' (0,0), (0,2), (−0.3,2) and (−0.3,0), then move by (4,1).
            AssertOutline(line, 4, 1, 4, 3, 3.7, 3, 3.7, 1)
        Next
        Assert.Empty(level.Elements(1).Lines)
    End Sub

    <Fact>
    Sub PositionIsTheFirstPlacementThatReferencesTheElement()
        Dim model As New IfcStore
        Dim storey = ModelBuilder.Storey(model, Placement(model, Nothing, 0, 0, 3))
        Dim tWall = Wall(model, storey.ObjectPlacement)
        ' Its PlacementRelTo is the wall's placement, so it is listed in that placement's
        ' ReferencedByPlacements. No product uses it, yet the expected Position is its world
        ' origin.
        Placement(model, tWall.ObjectPlacement, 1, 0, 0)
        Dim result As New IFCElement(New TransformGraph(model), tWall, storey, False)
        ' (1,0,0) turned a quarter is (0,1,0), + (4,1,3).
        Assert.Equal(4, result.Position.x, 12)
        Assert.Equal(2, result.Position.y, 12)
        Assert.Equal(3, result.Position.z, 12)
    End Sub

    <Fact>
    Sub ElementWithoutParentPlacementStandsOnItsOwnPlacement()
        Dim model As New IfcStore
        Dim storey = ModelBuilder.Storey(model, Placement(model, Nothing, 0, 0, 3))
        ' Wall(model, Nothing) leaves PlacementRelTo empty, so Position lacks the storey's z of 3,
        ' while Storey still names the storey that is passed in.
        Dim result As New IFCElement(New TransformGraph(model), Wall(model, Nothing), storey, True)
        Assert.Equal({4.0, 1.0, 0.0}, {result.Position.x, result.Position.y, result.Position.z})
        Assert.Equal("Level 1", result.Storey)
        Assert.Equal("1wall", result.GlobalID)
        Assert.Equal({"IsExternal=TRUE"}, result.Properties.Select(Function(p) p.Name & "=" & p.Value))
        Assert.Equal(2, result.Lines.Count)
        AssertOutline(result.Lines(0), 4, 1, 4, 3, 3.7, 3, 3.7, 1)
    End Sub

End Class
