Imports Xbim.Ifc
Imports Xbim.Ifc4
Imports Xbim.Ifc4.MeasureResource
Imports Xbim.Ifc4.ProfileResource
Imports Xbim.ModelGeometry.Scene
Imports Xunit

Public Class SpaceTests

    <Fact>
    Sub PolylineSpaceGivesClosedWorldOutlineInTheStoreysLists()
        Dim model As New IfcStore
        ' The storey stands at (10, 5, 3), turned a quarter counter-clockwise.
        Dim storey = ModelBuilder.Storey(model, Placement(model, Nothing, 10, 5, 3, Direction(model, 0, 1, 0)))
        Dim profile As New IfcArbitraryClosedProfileDef(model) With {.OuterCurve = Polyline(model, 0, 0, 4, 0, 4, 3, 0, 3)}
        Dim space As New ProductExtension.IfcSpace(model) With {.Name = New IfcLabel("R1"), .LongName = New IfcLabel("Kitchen"),
            .GlobalId = New IfcGloballyUniqueId("2abc"),
            .ObjectPlacement = Placement(model, storey.ObjectPlacement, 2, 0, 0),
            .Representation = Shape(model, Extrusion(model, profile, Axes(model, 1, 1, 0), 2.5))}

        Dim level As New IFCStorey(model, storey)
        level.Spaces.Add(New IFCSpace(space, New TransformGraph(model), space, storey))

        Dim result As IFCSpace = level.Spaces.Single()
        Assert.Equal("R1", result.Name)
        Assert.Equal("Kitchen", result.Description)
        Assert.Equal("Level 1", result.Storey)
        Assert.Equal("2abc", result.GlobalID)
        ' (0,0) + solid (1,1) + space (2,0) = (3,1), turned to (-1,3), + storey (10,5) = (9,8).
        AssertOutline(result.Coordinates.Points, 9, 8, 9, 12, 6, 12, 6, 8, 9, 8)
    End Sub

End Class
