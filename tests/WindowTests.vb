Imports Xbim.Ifc
Imports Xbim.Ifc4
Imports Xbim.Ifc4.Interfaces
Imports Xbim.Ifc4.MeasureResource
Imports Xbim.Ifc4.ProfileResource
Imports Xbim.Ifc4.RepresentationResource
Imports Xbim.ModelGeometry.Scene
Imports Xunit

Public Class WindowTests

    ''' <summary>A window under a storey at (10, 5, 3) turned a quarter, placed at (2, 3, 0).</summary>
    Private Function WindowWith(model As IfcStore, item As IIfcRepresentationItem) As IFCWindow
        Dim storey = ModelBuilder.Storey(model, Placement(model, Nothing, 10, 5, 3, Direction(model, 0, 1, 0)))
        Dim window As New SharedBldgElements.IfcWindow(model) With {.Name = New IfcLabel("W1"),
            .ObjectPlacement = Placement(model, storey.ObjectPlacement, 2, 3, 0), .Representation = Shape(model, item)}
        Return New IFCWindow(New TransformGraph(model), window, storey)
    End Function

    <Fact>
    Sub PolylineWindowGivesWorldOutline()
        Dim model As New IfcStore
        Dim profile As New IfcArbitraryClosedProfileDef(model) With {.OuterCurve = Polyline(model, 0, 0, 1, 0, 1, 0.2, 0, 0.2)}
        Dim result = WindowWith(model, Extrusion(model, profile, Axes(model, 0, 0, 0), 1.5))
        Assert.Equal("W1", result.Name)
        ' (1,0) + window (2,3) = (3,3), turned to (-3,3), + storey (10,5) = (7,8).
        AssertOutline(result.Coordinates.Points, 7, 7, 7, 8, 6.8, 8, 6.8, 7)
    End Sub

    <Fact>
    Sub MappedRectangleIsListedTwice()
        Dim model As New IfcStore
        ' RefDirection +Y swaps the dimensions: 0.2 wide and 0.9 deep about (0.5, 0.1).
        Dim source As New IfcShapeRepresentation(model)
        source.Items.Add(Extrusion(model, Rectangle(model, 0, 0, 0.9, 0.2), Axes(model, 0.5, 0.1, 0, Direction(model, 0, 1, 0)), 1.5))
        Dim mapped As New IfcMappedItem(model) With {.MappingSource = New IfcRepresentationMap(model) With {.MappedRepresentation = source}}
        Dim result = WindowWith(model, mapped)
        ' (0.4,-0.35) + (2,3) = (2.4,2.65), turned to (-2.65,2.4), + (10,5) = (7.35,7.4).
        AssertOutline(result.Coordinates.Points, 7.35, 7.4, 7.35, 7.6, 6.45, 7.6, 6.45, 7.4,
                                                 7.35, 7.4, 7.35, 7.6, 6.45, 7.6, 6.45, 7.4)
    End Sub

    <Fact>
    Sub ProfileWithVoidsGivesItsOuterOutline()
        Dim model As New IfcStore
        Dim profile As New IfcArbitraryProfileDefWithVoids(model) With {.OuterCurve = Polyline(model, 0, 0, 3, 0, 3, 3, 0, 3)}
        profile.InnerCurves.Add(Polyline(model, 1, 1, 2, 1, 2, 2))
        Dim result = WindowWith(model, Extrusion(model, profile, Axes(model, 0, 0, 0), 1))
        ' A profile with voids is a closed profile too, so its outer curve is read: (3,0) + (2,3)
        ' = (5,3), turned to (-3,5), + (10,5) = (7,10).
        AssertOutline(result.Coordinates.Points, 7, 7, 7, 10, 4, 10, 4, 7)
    End Sub

End Class
