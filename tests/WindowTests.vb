Imports Xbim.Ifc
Imports Xbim.Ifc4
Imports Xbim.Ifc4.Interfaces
Imports Xbim.Ifc4.MeasureResource
Imports Xbim.Ifc4.ProfileResource
Imports Xbim.Ifc4.RepresentationResource
Imports Xbim.Ifc4.GeometricModelResource
Imports Xbim.Ifc4.TopologyResource
Imports Xbim.ModelGeometry.Scene
Imports Xunit

''' <summary>
''' Every test builds its window under the same turned storey through WindowWith. Each expected
''' point is the item's outline plus (2,3), turned by (x,y) to (-y,x), plus (10,5).
''' </summary>
Public Class WindowTests

    ''' <summary>A window under a storey at (10, 5, 3) turned a quarter, placed at (2, 3, 0).</summary>
    Private Function WindowWith(model As IfcStore, item As IIfcRepresentationItem) As IFCWindow
        Dim storey = ModelBuilder.Storey(model, Placement(model, Nothing, 10, 5, 3, Direction(model, 0, 1, 0)))
        Dim window As New SharedBldgElements.IfcWindow(model) With {.Name = New IfcLabel("W1"),
            .ObjectPlacement = Placement(model, storey.ObjectPlacement, 2, 3, 0), .Representation = Shape(model, item)}
        Return New IFCWindow(New TransformGraph(model), window, storey)
    End Function

    ''' <summary>
    ''' Window outlines come back as four points, with no repeated first corner, unlike the space
    ''' outlines. For example, (0,0) plus (2,3) turns to (-3,2), which becomes (7,7).
    ''' </summary>
    <Fact>
    Sub PolylineWindowGivesWorldOutline()
        Dim model As New IfcStore
        ' A 1 by 0.2 profile; after the turn its 0.2 depth runs along world X, from 6.8 to 7.
        Dim profile As New IfcArbitraryClosedProfileDef(model) With {.OuterCurve = Polyline(model, 0, 0, 1, 0, 1, 0.2, 0, 0.2)}
        Dim result = WindowWith(model, Extrusion(model, profile, Axes(model, 0, 0, 0), 1.5))
        Assert.Equal("W1", result.Name)
        ' (1,0) + window (2,3) = (3,3), turned to (-3,3), + storey (10,5) = (7,8).
        AssertOutline(result.Coordinates.Points, 7, 7, 7, 8, 6.8, 8, 6.8, 7)
    End Sub

    ''' <summary>
    ''' Only the Y order changes between the rows. The 0.9 side lands on world X, from 6.45 to 7.35,
    ''' while the 0.2 side spans 7.4 to 7.6, forward for refY 1 and reversed for refY -1. The same
    ''' four corners are expected twice, eight points in all.
    ''' </summary>
    <Theory>
    <InlineData(1, 7.4, 7.6)>
    <InlineData(-1, 7.6, 7.4)>
    Sub MappedRectangleIsListedTwice(refY As Double, firstY As Double, lastY As Double)
        Dim model As New IfcStore
        ' RefDirection +Y or -Y swaps the dimensions: 0.2 wide and 0.9 deep about (0.5, 0.1).
        Dim source As New IfcShapeRepresentation(model)
        source.Items.Add(Extrusion(model, Rectangle(model, 0, 0, 0.9, 0.2), Axes(model, 0.5, 0.1, 0, Direction(model, 0, refY, 0)), 1.5))
        ' The mapped item points at a separate shape representation, and no mapping target is set
        ' on it.
        Dim mapped As New IfcMappedItem(model) With {.MappingSource = New IfcRepresentationMap(model) With {.MappedRepresentation = source}}
        Dim result = WindowWith(model, mapped)
        ' (0.4,-0.35) + (2,3) = (2.4,2.65), turned to (-2.65,2.4), + (10,5) = (7.35,7.4); with -Y
        ' the corners start at (0.6,-0.35) and run the other way.
        AssertOutline(result.Coordinates.Points, 7.35, firstY, 7.35, lastY, 6.45, lastY, 6.45, firstY,
                                                 7.35, firstY, 7.35, lastY, 6.45, lastY, 6.45, firstY)
    End Sub

    <Fact>
    Sub PositionedSolidIsMovedAndTurnedBeforeThePlacement()
        Dim model As New IfcStore
        Dim profile As New IfcArbitraryClosedProfileDef(model) With {.OuterCurve = Polyline(model, 0, 0, 1, 0, 1, 0.2, 0, 0.2)}
        ' RefDirection +Y with Axis +Z turns the profile a quarter about the solid's origin before
        ' it moves to (1,0.5). So (0,0) becomes (1,0.5), then (3,3.5), turned to (-3.5,3), then
        ' (6.5,8).
        Dim position = Axes(model, 1, 0.5, 0, Direction(model, 0, 1, 0))
        position.Axis = Direction(model, 0, 0, 1)
        Dim result = WindowWith(model, Extrusion(model, profile, position, 1.5))
        ' (1,0) turned a quarter is (0,1), + solid (1,0.5) = (1,1.5), + window (2,3) = (3,4.5),
        ' turned to (-4.5,3), + storey (10,5) = (5.5,8).
        AssertOutline(result.Coordinates.Points, 6.5, 8, 5.5, 8, 5.5, 7.8, 6.5, 7.8)
    End Sub

    <Fact>
    Sub ShellBasedModelGivesEveryHorizontalFaceUnmirrored()
        Dim model As New IfcStore
        Dim shell As New IfcClosedShell(model)
        shell.CfsFaces.Add(Face(model, 0, 0, 0, 1, 0, 0, 1, 0.2, 0, 0, 0.2, 0))
        ' A triangle in the x = 0 plane, with no horizontal area.
        shell.CfsFaces.Add(Face(model, 0, 0, 0, 0, 0, 1, 0, 0.2, 1))
        ' A level face at height 1, 2 along x. Its first corner (2,0) plus (2,3) is (4,3), turned
        ' to (-3,4), plus (10,5) gives (7,9).
        shell.CfsFaces.Add(Face(model, 2, 0, 1, 3, 0, 1, 3, 0.2, 1, 2, 0.2, 1))
        Dim surface As New IfcShellBasedSurfaceModel(model)
        surface.SbsmBoundary.Add(shell)
        Dim result = WindowWith(model, surface)
        ' Both level faces follow one another, x as given; the upright face is left out.
        AssertOutline(result.Coordinates.Points, 7, 7, 7, 8, 6.8, 8, 6.8, 7, 7, 9, 7, 10, 6.8, 10, 6.8, 9)
    End Sub

    <Fact>
    Sub ProfileWithVoidsGivesItsOuterOutline()
        Dim model As New IfcStore
        Dim profile As New IfcArbitraryProfileDefWithVoids(model) With {.OuterCurve = Polyline(model, 0, 0, 3, 0, 3, 3, 0, 3)}
        ' The inner triangle adds no points to the expected outline.
        profile.InnerCurves.Add(Polyline(model, 1, 1, 2, 1, 2, 2))
        Dim result = WindowWith(model, Extrusion(model, profile, Axes(model, 0, 0, 0), 1))
        ' A profile with voids is a closed profile too, so its outer curve is read: (3,0) + (2,3)
        ' = (5,3), turned to (-3,5), + (10,5) = (7,10).
        AssertOutline(result.Coordinates.Points, 7, 7, 7, 10, 4, 10, 4, 7)
    End Sub

End Class
