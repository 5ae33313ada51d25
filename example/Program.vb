Imports System.Globalization
Imports TORTERIO.GeomKernel
Imports Xbim.Ifc
Imports Xbim.Ifc4
Imports Xbim.Ifc4.MeasureResource
Imports Xbim.Ifc4.ProfileResource
Imports Xbim.ModelGeometry.Scene

''' <summary>
''' Builds a small model in memory with the xBIM stand-in and does a drawing program's part: reads
''' one storey's spaces, doors, windows and elements with the library and prints them.
''' </summary>
Module Program

    ''' <summary>
    ''' Every entity is created before the graph, the context and the storey wrappers. In the stub,
    ''' the inverse lists (IsDefinedBy, PlacesObject) are scanned from the model's Instances each
    ''' time they are read, so the wrappers see whatever has been created and defined by then.
    ''' </summary>
    Sub Main()
        Dim model As New IfcStore
        ' Every later placement passes the storey's ObjectPlacement, or a placement hung from it,
        ' as its second argument, so each position forms a chain that ends at this storey.
        Dim storey = ModelBuilder.Storey(model, Placement(model, Nothing, 0, 0, 3))

        ' Two spaces: a polyline profile and a rectangle profile, sharing a property set.
        Dim living As New ProductExtension.IfcSpace(model) With {.Name = New IfcLabel("R1"), .LongName = New IfcLabel("Living"),
            .GlobalId = New IfcGloballyUniqueId("0space1"), .ObjectPlacement = Placement(model, storey.ObjectPlacement, 0, 0, 0),
            .Representation = Shape(model, Extrusion(model, New IfcArbitraryClosedProfileDef(model) With {.OuterCurve = Polyline(model, 0, 0, 6, 0, 6, 4, 0, 4)}, Axes(model, 0, 0, 0), 2.5))}
        Dim kitchen As New ProductExtension.IfcSpace(model) With {.Name = New IfcLabel("R2"), .LongName = New IfcLabel("Kitchen"),
            .GlobalId = New IfcGloballyUniqueId("0space2"), .ObjectPlacement = Placement(model, storey.ObjectPlacement, 6, 0, 0),
            .Representation = Shape(model, Extrusion(model, Rectangle(model, 1.5, 2, 3, 4), Axes(model, 0, 0, 0), 2.5))}
        ' One property set is made and attached to both spaces by two Define calls, so the two
        ' spaces share the same set rather than each holding a copy of it.
        Dim finishes = PropertySet(model, "Pset_SpaceCommon", SingleValue(model, "FloorFinish", New IfcLabel("Oak")), SingleValue(model, "NetHeight", New IfcLengthMeasure(2.5)))
        Define(model, living, finishes)
        Define(model, kitchen, finishes)

        ' A wall along the back of both spaces, an opening in it with its depth, a door in the
        ' opening, a second door in no opening, and a window.
        Dim wall As New SharedBldgElements.IfcWall(model) With {.Name = New IfcLabel("Back wall"), .GlobalId = New IfcGloballyUniqueId("0wall"),
            .ObjectPlacement = Placement(model, storey.ObjectPlacement, 0, 4, 0),
            .Representation = Shape(model, Extrusion(model, Rectangle(model, 4.5, 0.15, 9, 0.3), Axes(model, 0, 0, 0), 2.5))}
        ' IsExternal is given as the label text TRUE, not as a boolean value.
        Define(model, wall, PropertySet(model, "Pset_WallCommon", SingleValue(model, "IsExternal", New IfcLabel("TRUE"))))
        ' The opening hangs from the wall's placement and the back door from the opening's, so
        ' D1's position runs from the door through the opening and the wall to the storey.
        Dim opening As New Xbim.Ifc2x3.ProductExtension.IfcOpeningElement(model) With {
            .ObjectPlacement = Placement(model, wall.ObjectPlacement, 2, 0, 0),
            .Representation = Shape(model, Extrusion(model, Rectangle(model, 0.5, 0, 1, 0.3), Axes(model, 0, 0, 0), 2.1))}
        ' The depth of 0.3 equals the 0.3 passed to the wall's Rectangle and to D1's Box.
        Dim openingQuantities = LengthQuantity(model, "Qto_OpeningElementBaseQuantities", "Depth", 0.3)
        Define(model, opening, openingQuantities)
        Dim backDoor As New SharedBldgElements.IfcDoor(model) With {.Name = New IfcLabel("D1"), .GlobalId = New IfcGloballyUniqueId("0door1"),
            .OverallHeight = New IfcPositiveLengthMeasure(2.1), .OverallWidth = New IfcPositiveLengthMeasure(1),
            .ObjectPlacement = Placement(model, opening.ObjectPlacement, 0, 0, 0), .Representation = Shape(model, Box(model, 0, 0, 0, 1, 0.3, 2.1))}
        ' D2 sits in no opening. Its placement hangs straight from the storey and is the only
        ' placement here given a Direction argument.
        Dim innerDoor As New SharedBldgElements.IfcDoor(model) With {.Name = New IfcLabel("D2"), .GlobalId = New IfcGloballyUniqueId("0door2"),
            .OverallHeight = New IfcPositiveLengthMeasure(2.05), .OverallWidth = New IfcPositiveLengthMeasure(0.9),
            .ObjectPlacement = Placement(model, storey.ObjectPlacement, 6, 1, 0, Direction(model, 0, 1, 0)), .Representation = Shape(model, Box(model, 0, 0, 0, 0.9, 0.1, 2.05))}
        ' Like the opening, the window hangs from the wall's placement, but no opening is made for
        ' it.
        Dim window As New SharedBldgElements.IfcWindow(model) With {.Name = New IfcLabel("W1"), .GlobalId = New IfcGloballyUniqueId("0window"),
            .ObjectPlacement = Placement(model, wall.ObjectPlacement, 6.5, 0, 0.9),
            .Representation = Shape(model, Extrusion(model, New IfcArbitraryClosedProfileDef(model) With {.OuterCurve = Polyline(model, 0, 0, 1.5, 0, 1.5, 0.3, 0, 0.3)}, Axes(model, 0, 0, 0), 1.2))}

        ' The caller's part: a graph and a context of the model, and the storey's lists filled.
        Dim graph As New TransformGraph(model)
        Dim context As New Xbim3DModelContext(model)
        Dim level As New IFCStorey(model, storey)
        ' Each wrapper is handed the same graph. Only the doors also take the geometry context;
        ' spaces, windows and the wall do not.
        level.Spaces.Add(New IFCSpace(living, graph, living, storey))
        level.Spaces.Add(New IFCSpace(kitchen, graph, kitchen, storey))
        level.Doors.Add(New IFCDoor(graph, backDoor, storey, context))
        level.Doors.Add(New IFCDoor(graph, innerDoor, storey, context))
        level.Windows.Add(New IFCWindow(graph, window, storey))
        level.Elements.Add(New IFCElement(graph, wall, storey, True))

        For Each tSpace In level.Spaces
            Console.WriteLine($"Space {tSpace.Name} ({tSpace.Description}) on {tSpace.Storey}, {tSpace.GlobalID}: {Outline(tSpace.Coordinates.Points)}")
            PrintProperties(tSpace.Properties)
        Next
        For Each door In level.Doors
            Console.WriteLine($"Door {door.Name}, {door.IFCID}: rotation {Number(door.Rotation)} rad, {Outline(door.Coordinates.Points)}")
            PrintProperties(door.Properties)
        Next
        For Each tWindow In level.Windows
            Console.WriteLine($"Window {tWindow.Name}: {Outline(tWindow.Coordinates.Points)}")
        Next
        For Each element In level.Elements
            ' Position is a single point, wrapped in a one-item list so that Outline can format it
            ' like the outlines above.
            Console.WriteLine($"Element {element.IFCType.Name} {element.GlobalID} on {element.Storey}: position {Outline(New TORTERIOPointList From {element.Position})}")
            PrintProperties(element.Properties)
            ' Each entry of Lines is itself a point list, printed on its own indented line.
            For Each line In element.Lines
                Console.WriteLine($"  line: {Outline(line)}")
            Next
        Next
    End Sub

    ''' <summary>
    ''' Formats with the invariant culture, so the decimal mark is a point whatever the machine's
    ''' locale. The pattern 0.### keeps at most three decimals and drops trailing zeros: 2.5 prints
    ''' as 2.5, 3 as 3 and 1.23456 as 1.235.
    ''' </summary>
    Private Function Number(value As Double) As String
        Return value.ToString("0.###", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' An empty list gives the text "no points" instead of an empty string. Otherwise each point
    ''' becomes (x, y, z) through Number, joined by single spaces, so two points print as (0, 0, 0)
    ''' (6, 0, 0).
    ''' </summary>
    Private Function Outline(points As TORTERIOPointList) As String
        If points.Count = 0 Then Return "no points"
        Return String.Join(" ", points.Select(Function(p) $"({Number(p.x)}, {Number(p.y)}, {Number(p.z)})"))
    End Function

    ''' <summary>
    ''' A property with no PropertySet prints its bare name, while one with a set is prefixed by the
    ''' set name and a dot, as in Pset_SpaceCommon.FloorFinish. Each line is indented by two spaces.
    ''' </summary>
    Private Sub PrintProperties(properties As List(Of IFCProperty))
        For Each item In properties
            Console.WriteLine($"  {If(item.PropertySet Is Nothing, "", item.PropertySet & ".")}{item.Name} = {item.Value}")
        Next
    End Sub

End Module
