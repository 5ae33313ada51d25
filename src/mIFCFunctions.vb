' Reads IFC4 models through the Xbim interfaces in two ways: it turns the property sets attached
' to spaces and elements into IFCProperty records, and it derives plan outlines (XY points with Z
' set to 0) from each product's first representation item. Get_Points_From_Space and
' Get_Points_From_NonSpace choose an extractor by geometry type, and the extractors return points
' in the solid's local frame. Those points then go to the Matrix_Transform_* functions, which add
' the solid's position and the product's world matrix from an Xbim TransformGraph. Faceted
' boundary representations are flattened by chaining segments under rounding tolerances. No
' module-level state is kept, but a TransformGraph passed in gains products as they are looked up.
Imports Xbim.Ifc4
Imports Xbim.Ifc4.Interfaces

Module mIFCFunctions
    ''' <summary>
    ''' Returns List of IFC_Property-Objets from the Structure of the given IFCSpace
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetPropertiesFromSpace(ByVal tElement As Xbim.Ifc4.Interfaces.IIfcSpace) As List(Of IFCProperty)
        ' Each property of each property set becomes one IFCProperty that carries its set's name,
        ' in the order the relations and properties are enumerated.
        Dim PropertyList As New List(Of IFCProperty)

        ' IsDefinedBy yields the space's property relations. Only relations whose definition is an
        ' IIfcPropertySet add records, so quantity sets and other definition kinds contribute
        ' nothing.
        For Each relDefBy As IIfcRelDefinesByProperties In tElement.IsDefinedBy
            If Not (relDefBy Is Nothing) Then
                Dim propertySet As IIfcPropertySetDefinitionSelect = relDefBy.RelatingPropertyDefinition
                ' The set name is taken from the first entry of PropertySetDefinitions and is read
                ' before the type test, so every definition is read this way, including those the
                ' test then skips.
                Dim propertySetName = propertySet.PropertySetDefinitions.ElementAtOrDefault(0).Name.Value.Value
                If TypeOf propertySet Is IIfcPropertySet Then
                    For Each prop As Xbim.Ifc4.Interfaces.IIfcProperty In CType(propertySet, IIfcPropertySet).HasProperties
                        Dim tIFCProperty As New IFCProperty
                        tIFCProperty.PropertySet = propertySetName
                        tIFCProperty.Name = prop.Name.Value
                        ' The Try covers only value extraction. Any exception leaves Value unset,
                        ' and the record is still added below with its set name and property name.
                        Try
                            If TypeOf prop Is IIfcPropertySingleValue Then
                                ' A single value without NominalValue keeps Value unset. Otherwise
                                ' Value receives the underlying value object of the measure or
                                ' label, not its text.
                                If (CType(prop, IIfcPropertySingleValue).NominalValue) IsNot Nothing Then
                                    tIFCProperty.Value = CType(prop, IIfcPropertySingleValue).NominalValue.Value
                                End If
                            ElseIf TypeOf prop Is IIfcPropertyEnumeratedValue Then
                                ' Only the first enumeration value is kept, as text, so further
                                ' values of a multi-valued enumeration are dropped. An empty list
                                ' throws into the Catch and leaves Value unset.
                                tIFCProperty.Value = CType(prop, IIfcPropertyEnumeratedValue).EnumerationValues(0).ToString
                            Else
                                tIFCProperty.Value = "NOT Implemented YET"
                            End If
                        Catch ex As Exception
                        End Try
                        ' The record is added even when extraction failed, so a caller can rely on
                        ' one record per property of every IIfcPropertySet found.
                        PropertyList.Add(tIFCProperty)
                    Next

                End If

            ElseIf TypeOf relDefBy Is Xbim.Ifc4.Interfaces.IIfcRelDefinesByType Then
                Debug.WriteLine(relDefBy.GetType)
            Else
                Debug.WriteLine(relDefBy.GetType)
            End If
        Next
        Return PropertyList
    End Function

    ''' <summary>
    ''' Returns List of IFC_Property-Objets from the Structure of the given IFCElement
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetPropertiesFromElement(ByVal tElement As Xbim.Ifc4.Interfaces.IIfcElement) As List(Of IFCProperty)
        ' Walks the element's IsDefinedBy exactly as GetPropertiesFromSpace walks a space, so both
        ' return records of the same shape and in the same order.
        Dim PropertyList As New List(Of IFCProperty)

        ' Only definitions that are IIfcPropertySet produce records. Each of their properties
        ' produces one record, whatever its value type.
        For Each relDefBy As IIfcRelDefinesByProperties In tElement.IsDefinedBy
            If Not (relDefBy Is Nothing) Then
                Dim propertySet As IIfcPropertySetDefinitionSelect = relDefBy.RelatingPropertyDefinition
                ' As in the space version, the set name comes from the first
                ' PropertySetDefinitions entry and is read before the type test.
                Dim propertySetName = propertySet.PropertySetDefinitions.ElementAtOrDefault(0).Name.Value.Value
                If TypeOf propertySet Is IIfcPropertySet Then
                    For Each prop As Xbim.Ifc4.Interfaces.IIfcProperty In CType(propertySet, IIfcPropertySet).HasProperties
                        Dim tIFCProperty As New IFCProperty
                        tIFCProperty.PropertySet = propertySetName
                        tIFCProperty.Name = prop.Name.Value
                        ' Exceptions from value extraction are swallowed here too, so a failing
                        ' property keeps its name and set but has no Value.
                        Try
                            If TypeOf prop Is IIfcPropertySingleValue Then
                                If (CType(prop, IIfcPropertySingleValue).NominalValue) IsNot Nothing Then
                                    tIFCProperty.Value = CType(prop, IIfcPropertySingleValue).NominalValue.Value
                                End If
                            ElseIf TypeOf prop Is IIfcPropertyEnumeratedValue Then
                                ' For enumerated properties only the first value is kept, as text,
                                ' e.g. a property listing two values yields just the first.
                                tIFCProperty.Value = CType(prop, IIfcPropertyEnumeratedValue).EnumerationValues(0).ToString
                            Else
                                tIFCProperty.Value = "NOT Implemented YET"
                            End If
                        Catch ex As Exception
                        End Try
                        ' Every property is added regardless of whether its value was read.
                        PropertyList.Add(tIFCProperty)
                    Next

                End If

            ElseIf TypeOf relDefBy Is Xbim.Ifc4.Interfaces.IIfcRelDefinesByType Then
                Debug.WriteLine(relDefBy.GetType)
            Else
                Debug.WriteLine(relDefBy.GetType)
            End If
        Next
        Return PropertyList
    End Function


    ''' <summary>
    ''' Zeichnet ein regelloses 3D Polygon aus einer FacePointlist
    ''' </summary>
    ''' <remarks></remarks>
    Function Get_Points_From_NonSpace(Graph As Xbim.ModelGeometry.Scene.TransformGraph, tIFCElement As Xbim.Ifc4.Interfaces.IIfcElement, Floor As Xbim.Ifc4.Interfaces.IIfcBuildingStorey) As TORTERIO.GeomKernel.TORTERIOPointList

        ' Holds one point list per outline or face set found, all in the element's local frame. At
        ' the end each list is transformed to world XY and joined into one list.
        Dim GeomKern_PointListList As New List(Of TORTERIO.GeomKernel.TORTERIOPointList)
        Dim IfcObjectRepresentationitem As Xbim.Ifc4.Interfaces.IIfcRepresentationItem

        ' An element without a Representation produces an empty list. Otherwise only the first
        ' item of the first representation decides which extractor runs.
        If Not tIFCElement.Representation Is Nothing Then

            ' Other representations and items are ignored, except in the bounding box branch,
            ' which reads the second representation.
            IfcObjectRepresentationitem = tIFCElement.Representation.Representations(0).Items(0)

            ' Extruded solids are handled by the type of their swept profile. Their extrusion
            ' depth and direction do not change the plan points in this branch.
            If TypeOf IfcObjectRepresentationitem Is Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid Then
                Dim IfcObjectRepresentationExtruded As Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid
                IfcObjectRepresentationExtruded = TryCast(IfcObjectRepresentationitem, Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid)

                ' For an arbitrary closed profile the outer curve picks the reader. Polylines and
                ' composite curves use the shared helpers, indexed poly curves are read straight
                ' from their coordinate list, and every point is recreated with Z 0.
                If TypeOf IfcObjectRepresentationExtruded.SweptArea Is Xbim.Ifc4.Interfaces.IIfcArbitraryClosedProfileDef Then
                    Dim IfcObjectLines = CType(IfcObjectRepresentationExtruded.SweptArea, Xbim.Ifc4.Interfaces.IIfcArbitraryClosedProfileDef).OuterCurve
                    Dim tPointList As New TORTERIO.GeomKernel.TORTERIOPolygon
                    If TypeOf IfcObjectLines Is Xbim.Ifc4.Interfaces.IIfcPolyline Then
                        Dim tPointL As TORTERIO.GeomKernel.TORTERIOPolygon = GetPointsFromIfcPolyLine(IfcObjectLines)
                        For Each tPoint As TORTERIO.GeomKernel.TORTERIOPoint In tPointL.Points
                            tPointList.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(tPoint.x, tPoint.y, 0))
                        Next
                    ElseIf TypeOf IfcObjectLines Is Xbim.Ifc4.Interfaces.IIfcCompositeCurve Then
                        Dim tPointL As TORTERIO.GeomKernel.TORTERIOPolygon = GetPointsFromCompositeCurve(IfcObjectLines)
                        For Each tPoint As TORTERIO.GeomKernel.TORTERIOPoint In tPointL.Points
                            tPointList.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(tPoint.x, tPoint.y, 0))
                        Next
                    ElseIf TypeOf IfcObjectLines Is Xbim.Ifc4.Interfaces.IIfcIndexedPolyCurve Then
                        ' The cast requires a 2D coordinate list; a 3D point list makes CType
                        ' throw.
                        For Each pntSet In CType(CType(IfcObjectLines, Xbim.Ifc4.Interfaces.IIfcIndexedPolyCurve).Points, Xbim.Ifc4.Interfaces.IIfcCartesianPointList2D).CoordList
                            tPointList.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(pntSet(0), pntSet(1), 0))
                        Next
                    Else
                        Debug.Print("")
                    End If
                    ' The whole profile becomes one point list, taken from the Points of the
                    ' temporary polygon.
                    GeomKern_PointListList.Add(tPointList.Points)
                ElseIf TypeOf IfcObjectRepresentationExtruded.SweptArea Is Xbim.Ifc4.Interfaces.IIfcRectangleProfileDef Then
                    ' The element is passed along so opening elements can have their Y size
                    ' replaced by a DEPTH quantity. The result is a closed five-point list whose
                    ' first corner is repeated at the end.
                    GeomKern_PointListList.Add(Get_IfcRectangleProfileDef_Points(IfcObjectRepresentationExtruded.SweptArea, tIFCElement))
                ElseIf TypeOf IfcObjectRepresentationExtruded.SweptArea Is Xbim.Ifc4.Interfaces.IIfcArbitraryProfileDefWithVoids Then
                    ' Only the outer boundary of a profile with voids is used here. The
                    ' ChildPolygons holding the voids are not passed on.
                    GeomKern_PointListList.Add(Get_IfcArbitraryProfileDefWithVoids_Points(IfcObjectRepresentationExtruded.SweptArea).Points)
                ElseIf TypeOf IfcObjectRepresentationExtruded.SweptArea Is Xbim.Ifc4.Interfaces.IIfcEllipseProfileDef Then
                Else
                    Debug.Print(IfcObjectRepresentationitem.GetType.ToString)
                End If
            ElseIf TypeOf IfcObjectRepresentationitem Is Xbim.Ifc4.Interfaces.IIfcFacetedBrep Then
                ' A faceted boundary representation is merged into one XY list by
                ' GetPointsFromFacetedBRep, which stitches its bounds end to end.
                GeomKern_PointListList.Add(GetPointsFromFacetedBRep(IfcObjectRepresentationitem))
            ElseIf TypeOf IfcObjectRepresentationitem Is Xbim.Ifc4.Interfaces.IIfcBoundingBox Then
                ' This branch reads the second representation's first item, not the item just
                ' tested, so it needs a second representation. GetPointsFromIIfcBoundingBox
                ' returns no points if that item is not a box.
                GeomKern_PointListList.Add(GetPointsFromIIfcBoundingBox(tIFCElement.Representation.Representations(1).Items(0)).Points)
            ElseIf TypeOf IfcObjectRepresentationitem Is Xbim.Ifc4.Interfaces.IIfcMappedItem Then
                ' A mapped item is resolved to its map's source representation, and that
                ' representation's first item picks the extractor. The item's mapping target takes
                ' no part in the points.
                Dim RepresentitemMapItem As Xbim.Ifc4.Interfaces.IIfcMappedItem = CType(IfcObjectRepresentationitem, Xbim.Ifc4.Interfaces.IIfcMappedItem)
                Dim RepresentMapSource As Xbim.Ifc4.Interfaces.IIfcRepresentationMap = RepresentitemMapItem.MappingSource
                Dim MapSourceRepresent As Xbim.Ifc4.Interfaces.IIfcRepresentation = RepresentMapSource.MappedRepresentation
                ' Mapped faceted boundary representations use the same stitching as unmapped ones.
                If TypeOf MapSourceRepresent.Items(0) Is Xbim.Ifc4.Interfaces.IIfcFacetedBrep Then
                    GeomKern_PointListList.Add(GetPointsFromFacetedBRep(CType(MapSourceRepresent.Items(0), Xbim.Ifc4.Interfaces.IIfcFacetedBrep)))
                ElseIf TypeOf MapSourceRepresent.Items(0) Is Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid Then
                    Dim IfcObjectLines As Xbim.Ifc4.Interfaces.IIfcPolyline
                    Dim tPoint As New TORTERIO.GeomKernel.TORTERIOPolygon
                    If TypeOf CType(MapSourceRepresent.Items(0), Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid).SweptArea Is Xbim.Ifc4.Interfaces.IIfcArbitraryClosedProfileDef Then
                        ' Doors are recognised by runtime class name, compared in upper case.
                        If tIFCElement.GetType.Name.ToUpper = "IFCDOOR" Then
                            ' For doors, the rectangle of the second mapped item is used when
                            ' there is one. That item must be an extruded solid, because CType is
                            ' applied before its profile type is tested; otherwise the polygon
                            ' stays empty.
                            If MapSourceRepresent.Items.Count > 1 AndAlso TypeOf CType(MapSourceRepresent.Items(1), Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid).SweptArea Is IIfcRectangleProfileDef Then
                                tPoint = getPointsFromRectangleProfileDef(CType(MapSourceRepresent.Items(1), Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid))
                            Else
                                Debug.Print("")
                            End If
                        Else
                            ' Other elements take the polyline or 2D indexed outer curve of the
                            ' mapped representation's first solid.
                            tPoint = getPointsFromIIfcArbitraryClosedProfileDef(MapSourceRepresent)
                        End If
                    ElseIf TypeOf CType(MapSourceRepresent.Items(0), Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid).SweptArea Is IIfcRectangleProfileDef Then
                        ' A mapped rectangle profile yields its four corners around the solid's
                        ' location, turned in quarter steps by the sign of its RefDirection.
                        tPoint = getPointsFromRectangleProfileDef(CType(MapSourceRepresent.Items(0), Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid))
                    Else
                        Debug.Print("")
                    End If

                    If TypeOf IfcObjectLines Is Xbim.Ifc4.Interfaces.IIfcPolyline Then
                        Dim tPointL As TORTERIO.GeomKernel.TORTERIOPolygon = GetPointsFromIfcPolyLine(IfcObjectLines)
                        For Each tPnt As TORTERIO.GeomKernel.TORTERIOPoint In tPointL.Points
                            tPoint.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(tPnt.x, tPnt.y, 0))
                        Next
                    ElseIf TypeOf IfcObjectLines Is Xbim.Ifc4.Interfaces.IIfcCompositeCurve Then
                        Dim tPointL As TORTERIO.GeomKernel.TORTERIOPolygon = GetPointsFromCompositeCurve(IfcObjectLines)
                        For Each tPnt As TORTERIO.GeomKernel.TORTERIOPoint In tPointL.Points
                            tPoint.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(tPnt.x, tPnt.y, 0))
                        Next
                    ElseIf TypeOf IfcObjectLines Is Xbim.Ifc4.Interfaces.IIfcIndexedPolyCurve Then
                        For Each pntSet In CType(CType(IfcObjectLines, Xbim.Ifc4.Interfaces.IIfcIndexedPolyCurve).Points, Xbim.Ifc4.Interfaces.IIfcCartesianPointList2D).CoordList
                            tPoint.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(pntSet(0), pntSet(1), 0))
                        Next
                    Else
                        Debug.Print(IfcObjectRepresentationitem.GetType.ToString)
                    End If

                    ' The list holds the base ring and then the same ring raised by the solid's
                    ' Depth, so n profile points give 2n entries. For example, 4 corners with
                    ' Depth 2.5 give 8 points, the last four at Z 2.5, and the transform later
                    ' reads only X and Y.
                    Dim tPointList As New TORTERIO.GeomKernel.TORTERIOPointList
                    For t As Integer = 0 To tPoint.Points.Count - 1
                        tPointList.Add(tPoint.Points(t))
                    Next
                    For t As Integer = 0 To tPoint.Points.Count - 1
                        tPointList.Add(New TORTERIO.GeomKernel.TORTERIOPoint(((tPoint.Points(t)).x), ((tPoint.Points(t)).y), ((tPoint.Points(t)).z) + CType(MapSourceRepresent.Items(0), Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid).Depth.Value))
                    Next
                    GeomKern_PointListList.Add(tPointList)

                ElseIf TypeOf MapSourceRepresent.Items(0) Is Xbim.Ifc4.Interfaces.IIfcTriangulatedFaceSet Then
                    ' Tessellated sets contribute their raw coordinate list, each stored vertex
                    ' once, in stored order and with no face grouping.
                    Dim TORTERIOPntListLst = Get2DPointsTriangulatedFaceset(CType(MapSourceRepresent.Items(0), Xbim.Ifc4.Interfaces.IIfcTriangulatedFaceSet))
                    GeomKern_PointListList.AddRange(TORTERIOPntListLst)
                ElseIf TypeOf MapSourceRepresent.Items(0) Is Xbim.Ifc4.Interfaces.IIfcPolygonalFaceSet Then
                    Dim TORTERIOPntListLst = Get2DPointsPolygonalFaceset(CType(MapSourceRepresent.Items(0), Xbim.Ifc4.Interfaces.IIfcPolygonalFaceSet))
                    GeomKern_PointListList.AddRange(TORTERIOPntListLst)
                ElseIf TypeOf MapSourceRepresent.Items(0) Is Xbim.Ifc4.Interfaces.IIfcFaceBasedSurfaceModel Then
                    Dim TORTERIOPntListLst = get2DPointsFromFaceBasedSurfaceModel(CType(MapSourceRepresent.Items(0), Xbim.Ifc4.Interfaces.IIfcFaceBasedSurfaceModel))
                    GeomKern_PointListList.AddRange(TORTERIOPntListLst)
                ElseIf TypeOf MapSourceRepresent.Items(0) Is Xbim.Ifc4.Interfaces.IIfcShellBasedSurfaceModel Then
                    GeomKern_PointListList.AddRange(get2DPointsFromShellBasedSurfaceModel(MapSourceRepresent.Items(0)))
                Else
                    Debug.Print(MapSourceRepresent.GetType.ToString)
                End If

            ElseIf TypeOf IfcObjectRepresentationitem Is Xbim.Ifc4.Interfaces.IIfcPolygonalFaceSet Then
                ' An unmapped polygonal face set is read the same way as a mapped one: one list of
                ' all stored coordinates.
                Dim TORTERIOPntListLst = Get2DPointsPolygonalFaceset(CType(IfcObjectRepresentationitem, Xbim.Ifc4.Interfaces.IIfcPolygonalFaceSet))
                GeomKern_PointListList.AddRange(TORTERIOPntListLst)
            ElseIf TypeOf IfcObjectRepresentationitem Is Xbim.Ifc4.Interfaces.IIfcIndexedPolyCurve Then
                ' When the body item is itself an indexed poly curve, its coordinates form one
                ' list. Z is discarded for both 2D and 3D coordinate lists.
                Dim TORTERIOPntLst As New TORTERIO.GeomKernel.TORTERIOPointList
                If TypeOf CType(IfcObjectRepresentationitem, Xbim.Ifc4.Interfaces.IIfcIndexedPolyCurve).Points Is Xbim.Ifc4.Interfaces.IIfcCartesianPointList2D Then

                    For Each pntSet In CType(CType(IfcObjectRepresentationitem, Xbim.Ifc4.Interfaces.IIfcIndexedPolyCurve).Points, Xbim.Ifc4.Interfaces.IIfcCartesianPointList2D).CoordList
                        TORTERIOPntLst.Add(New TORTERIO.GeomKernel.TORTERIOPoint(pntSet(0), pntSet(1), 0))
                    Next

                Else
                    ' Any point list that is not 2D is cast to the 3D form; X and Y are kept and Z
                    ' becomes 0.
                    For Each pntSet In CType(CType(IfcObjectRepresentationitem, Xbim.Ifc4.Interfaces.IIfcIndexedPolyCurve).Points, Xbim.Ifc4.Interfaces.IIfcCartesianPointList3D).CoordList
                        TORTERIOPntLst.Add(New TORTERIO.GeomKernel.TORTERIOPoint(pntSet(0), pntSet(1), 0))
                    Next
                End If
                GeomKern_PointListList.Add(TORTERIOPntLst)

            ElseIf TypeOf IfcObjectRepresentationitem Is Xbim.Ifc4.Interfaces.IIfcBooleanResult Then
                Debug.Print("")
            ElseIf TypeOf IfcObjectRepresentationitem Is Xbim.Ifc4.Interfaces.IIfcShellBasedSurfaceModel Then
                ' Shell-based surface models add one list per face whose loop lies at a single
                ' height.
                GeomKern_PointListList.AddRange(get2DPointsFromShellBasedSurfaceModel(IfcObjectRepresentationitem))
            Else
                Debug.Print(IfcObjectRepresentationitem.GetType.ToString)
            End If
        End If

        '--------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------------- MATRIX TRAFO
        Dim CoordinationList As New TORTERIO.GeomKernel.TORTERIOPointList
        ' A separate graph holding only this element is built, so the world matrix comes from the
        ' element's own placement chain. The point lists follow one another.
        Dim TGraph = New Xbim.ModelGeometry.Scene.TransformGraph(tIFCElement.Model)
        TGraph.AddProduct(tIFCElement)
        ' Each collected list is transformed on its own through the TORTERIOPointList overload and
        ' appended, so separate outlines end up in one flat list with no separators. Two 4-point
        ' lists, for example, give 8 points.
        For Each OuterShell As TORTERIO.GeomKernel.TORTERIOPointList In GeomKern_PointListList
            CoordinationList.AddRange(Matrix_Transform_NonSpace_Points(OuterShell, TGraph, tIFCElement, Floor))
        Next

        Return CoordinationList

    End Function

    Private Function remove2DDuplicates(TORTERIOPntLst As TORTERIO.GeomKernel.TORTERIOPointList) As TORTERIO.GeomKernel.TORTERIOPointList
        ' Builds a new list of points rounded to 8 decimals with Z 0, keeping the first occurrence
        ' of each XY pair in order. For example, (1.000000001, 2, 5) followed by (1, 2, 0) gives
        ' only (1, 2, 0). The pairwise check makes the cost quadratic in the point count.
        Dim tPtLst As New TORTERIO.GeomKernel.TORTERIOPointList
        For Each pnt In TORTERIOPntLst
            Dim newPnt As New TORTERIO.GeomKernel.TORTERIOPoint(Math.Round(pnt.x, 8), Math.Round(pnt.y, 8), 0)
            Dim add2List As Boolean = True
            For Each t2Pnt As TORTERIO.GeomKernel.TORTERIOPoint In tPtLst

                ' Exact equality is enough here because both points were already rounded to the
                ' same 8 decimals.
                If newPnt.x = t2Pnt.x AndAlso newPnt.y = t2Pnt.y Then
                    add2List = False
                End If
            Next
            If add2List Then tPtLst.Add(newPnt)
        Next
        Return tPtLst
    End Function


    Private Function getPointsFromRectangleProfileDef(ExtrudedAreaSolid As Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid) As TORTERIO.GeomKernel.TORTERIOPolygon
        ' Returns the four corners of an extruded solid's rectangle profile around the solid's
        ' Position location, without repeating the first corner. A Nothing solid gives an empty
        ' polygon.
        Dim tPoint As New TORTERIO.GeomKernel.TORTERIOPolygon
        If Not ExtrudedAreaSolid Is Nothing Then
            Dim Px As Double = ExtrudedAreaSolid.Position.Location.X
            Dim Py As Double = ExtrudedAreaSolid.Position.Location.Y
            Dim Pz As Double = 1
            Dim Len As Double = 1
            Dim DimX As Double = 1
            Dim DimY As Double = 1
            ' Any profile that is not a rectangle keeps DimX and DimY at 1, which gives a unit
            ' square around the location.
            If TypeOf (ExtrudedAreaSolid.SweptArea) Is Xbim.Ifc4.Interfaces.IIfcRectangleProfileDef Then
                DimX = CType(ExtrudedAreaSolid.SweptArea, Xbim.Ifc4.Interfaces.IIfcRectangleProfileDef).XDim.Value
                DimY = CType(ExtrudedAreaSolid.SweptArea, Xbim.Ifc4.Interfaces.IIfcRectangleProfileDef).YDim.Value
            ElseIf TypeOf (ExtrudedAreaSolid.SweptArea) Is Xbim.Ifc4.Interfaces.IIfcArbitraryClosedProfileDef Then
            End If

            ' Only the sign of RefDirection's X or Y is used, so any direction snaps to a quarter
            ' turn. The ElseIf order sets priority: negative X, then negative Y, then positive X
            ' (no change), then positive Y. With direction (0,-1), XDim 2 and YDim 4, DimX becomes
            ' -4 and DimY 2, so location (10,5) gives (12,4), (8,4), (8,6), (12,6).
            If Not (ExtrudedAreaSolid.Position.RefDirection Is Nothing) AndAlso ExtrudedAreaSolid.Position.RefDirection.X < 0.0 Then
                DimX = -DimX
                DimY = DimY
            ElseIf Not (ExtrudedAreaSolid.Position.RefDirection Is Nothing) AndAlso ExtrudedAreaSolid.Position.RefDirection.Y < 0.0 Then
                Dim t As Double = DimX
                DimX = -DimY
                DimY = t
            ElseIf Not (ExtrudedAreaSolid.Position.RefDirection Is Nothing) AndAlso ExtrudedAreaSolid.Position.RefDirection.X > 0.0 Then
            ElseIf Not (ExtrudedAreaSolid.Position.RefDirection Is Nothing) AndAlso ExtrudedAreaSolid.Position.RefDirection.Y > 0.0 Then
                Dim t As Double = DimX
                DimX = DimY
                DimY = t
            End If

            ' Subtracting half of each size, even a negative one, centres the rectangle on the
            ' location however the signs fall.
            Px = Px - DimX / 2
            Py = Py - DimY / 2

            ' Corners run from the shifted origin along X, then Y, then back along X. A negated
            ' size reverses the direction of travel.
            tPoint.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Px, Py, 0))
            tPoint.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Px + DimX, Py, 0))
            tPoint.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Px + DimX, Py + DimY, 0))
            tPoint.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Px, Py + DimY, 0))
        End If
        Return tPoint
    End Function
    Private Function getPointsFromIIfcArbitraryClosedProfileDef(Representation As Xbim.Ifc4.Interfaces.IIfcRepresentation) As TORTERIO.GeomKernel.TORTERIOPolygon
        ' Reads the outer curve of the representation's first item as a flat ring. That item must
        ' be a swept solid with a 3D axis placement, because the casts just below run outside the
        ' Try.
        Dim tPoint As New TORTERIO.GeomKernel.TORTERIOPolygon
        If Not (Representation Is Nothing) Then
            ' Within the Try, any failure returns whatever points were collected so far, possibly
            ' none.
            Dim Px As Double = CType(CType(Representation.Items(0), Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid).Position, Xbim.Ifc4.Interfaces.IIfcAxis2Placement3D).Location.X
            Dim Py As Double = CType(CType(Representation.Items(0), Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid).Position, Xbim.Ifc4.Interfaces.IIfcAxis2Placement3D).Location.Y
            Dim Pz As Double = 1
            Dim Len As Double = 1
            Dim DimX As Double = 1
            Dim DimY As Double = 1
            Dim xz As Integer = 0
            Try
                ' Only the first item, index 0, is examined. A swept solid whose profile is not an
                ' arbitrary closed profile gives an empty polygon.
                If TypeOf Representation.Items(xz) Is Xbim.Ifc4.Interfaces.IIfcSweptAreaSolid Then
                    If TypeOf CType(Representation.Items(xz), Xbim.Ifc4.Interfaces.IIfcSweptAreaSolid).SweptArea Is Xbim.Ifc4.Interfaces.IIfcArbitraryClosedProfileDef Then
                        Dim profile As Xbim.Ifc4.Interfaces.IIfcArbitraryClosedProfileDef =
                             CType(CType(Representation.Items(xz), Xbim.Ifc4.Interfaces.IIfcSweptAreaSolid).SweptArea, Xbim.Ifc4.Interfaces.IIfcArbitraryClosedProfileDef)
                        ' Polyline vertices and 2D indexed coordinates are copied with Z 0. Any
                        ' other outer curve type gives an empty polygon.
                        If (TypeOf profile.OuterCurve Is Xbim.Ifc4.Interfaces.IIfcPolyline) Then
                            Dim polyLine As Xbim.Ifc4.Interfaces.IIfcPolyline = CType(profile.OuterCurve, Xbim.Ifc4.Interfaces.IIfcPolyline)
                            For Each pnt As Xbim.Ifc4.Interfaces.IIfcCartesianPoint In polyLine.Points
                                tPoint.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(pnt.X, pnt.Y, 0))
                            Next
                        ElseIf (TypeOf profile.OuterCurve Is Xbim.Ifc4.Interfaces.IIfcIndexedPolyCurve) Then
                            Dim indexedPolyCurve As Xbim.Ifc4.Interfaces.IIfcIndexedPolyCurve = CType(profile.OuterCurve, Xbim.Ifc4.Interfaces.IIfcIndexedPolyCurve)
                            For Each pnt In CType(indexedPolyCurve.Points, Xbim.Ifc4.Interfaces.IIfcCartesianPointList2D).CoordList
                                tPoint.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(pnt(0), pnt(1), 0))
                                Debug.Print("")
                            Next
                        End If

                    Else

                    End If
                End If
            Catch ex As Exception

            End Try

        End If
        Return tPoint
    End Function
    ''' <summary>
    ''' Indexed Matrix-Transform on Points
    ''' </summary>
    ''' <param name="Graph"></param>
    ''' <param name="tSpace"></param>
    ''' <param name="Floor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Get_Points_From_Space(Graph As Xbim.ModelGeometry.Scene.TransformGraph, tSpace As Xbim.Ifc4.Interfaces.IIfcSpace, Floor As Xbim.Ifc4.Interfaces.IIfcBuildingStorey) As TORTERIO.GeomKernel.TORTERIOPolygon
        ' Reads the space outline from its first representation item in local coordinates, closes
        ' it, and maps it to world XY through Matrix_Transform_Points with the same Graph and
        ' Floor.
        Dim tPoint As New TORTERIO.GeomKernel.TORTERIOPolygon
        If tPoint.ChildPolygons Is Nothing Then tPoint.ChildPolygons = New List(Of TORTERIO.GeomKernel.TORTERIOPolygon)

        Dim IfcObjectRepresentationitem As Xbim.Ifc4.Interfaces.IIfcRepresentationItem

        ' The space must have a representation. Unlike Get_Points_From_NonSpace, this method has
        ' no Nothing check here.
        IfcObjectRepresentationitem = tSpace.Representation.Representations(0).Items(0)
        If TypeOf IfcObjectRepresentationitem Is Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid Then
            Dim IfcObjectRepresentationExtruded As Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid
            IfcObjectRepresentationExtruded = TryCast(IfcObjectRepresentationitem, Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid)
            ' For an arbitrary closed profile, each supported outer curve type is read by its
            ' helper and its points are recreated with Z 0. Other curve types leave the new
            ' polygon empty.
            If TypeOf IfcObjectRepresentationExtruded.SweptArea Is Xbim.Ifc4.Interfaces.IIfcArbitraryClosedProfileDef Then
                Dim IfcObjectLines = CType(IfcObjectRepresentationExtruded.SweptArea, Xbim.Ifc4.Interfaces.IIfcArbitraryClosedProfileDef).OuterCurve
                Dim tPointList As New TORTERIO.GeomKernel.TORTERIOPolygon
                If TypeOf IfcObjectLines Is Xbim.Ifc4.Interfaces.IIfcPolyline Then
                    Dim tPointL As TORTERIO.GeomKernel.TORTERIOPolygon = GetPointsFromIfcPolyLine(IfcObjectLines)
                    For Each tPnt As TORTERIO.GeomKernel.TORTERIOPoint In tPointL.Points
                        tPointList.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(tPnt.x, tPnt.y, 0))
                    Next
                ElseIf TypeOf IfcObjectLines Is Xbim.Ifc4.Interfaces.IIfcCompositeCurve Then
                    Dim tPointL As TORTERIO.GeomKernel.TORTERIOPolygon = GetPointsFromCompositeCurve(IfcObjectLines)
                    For Each tPnt As TORTERIO.GeomKernel.TORTERIOPoint In tPointL.Points
                        tPointList.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(tPnt.x, tPnt.y, 0))
                    Next
                ElseIf TypeOf IfcObjectLines Is Xbim.Ifc4.Interfaces.IIfcIndexedPolyCurve Then
                    Dim tPointL As TORTERIO.GeomKernel.TORTERIOPolygon = GetPointsFromIndexedPolyCurve(IfcObjectLines)
                    For Each tPnt As TORTERIO.GeomKernel.TORTERIOPoint In tPointL.Points
                        tPointList.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(tPnt.x, tPnt.y, 0))
                    Next
                End If
                tPoint = tPointList
            ElseIf TypeOf IfcObjectRepresentationExtruded.SweptArea Is Xbim.Ifc4.Interfaces.IIfcRectangleProfileDef Then
                ' The rectangle's closed five-point list is wrapped in a new polygon, which
                ' replaces the prepared one.
                tPoint = New TORTERIO.GeomKernel.TORTERIOPolygon(Get_IfcRectangleProfileDef_Points(IfcObjectRepresentationExtruded.SweptArea))
            ElseIf TypeOf IfcObjectRepresentationExtruded.SweptArea Is Xbim.Ifc4.Interfaces.IIfcArbitraryProfileDefWithVoids Then
                ' Profiles with voids keep their inner curves as ChildPolygons, which
                ' Matrix_Transform_Points maps with the space's world matrix alone.
                tPoint = Get_IfcArbitraryProfileDefWithVoids_Points(IfcObjectRepresentationExtruded.SweptArea)
            End If
        ElseIf TypeOf IfcObjectRepresentationitem Is Xbim.Ifc4.Interfaces.IIfcFacetedBrep Then
            ' GetPolygonsFromFacetedBRep returns at most one polygon, the largest horizontal ring.
            ' If none is found, tPoint becomes Nothing and Matrix_Transform_Points returns an
            ' empty polygon.
            Dim tPoints = GetPolygonsFromFacetedBRep(IfcObjectRepresentationitem)
            If tPoints.Count > 0 Then
                tPoint = tPoints(0)
            Else
                tPoint = Nothing
            End If

        ElseIf TypeOf IfcObjectRepresentationitem Is Xbim.Ifc4.Interfaces.IIfcBoundingBox Then
            ' As for elements, a bounding box first item makes the method read the second
            ' representation's first item.
            tPoint = GetPointsFromIIfcBoundingBox(tSpace.Representation.Representations(1).Items(0))
        ElseIf TypeOf IfcObjectRepresentationitem Is Xbim.Ifc4.GeometricModelResource.IfcPolygonalFaceSet Then
            ' This test is against the Xbim.Ifc4 class, not the interface, so any other
            ' IIfcPolygonalFaceSet implementation falls through and leaves the empty initial
            ' polygon.
            tPoint = GetPointsFromIfcPolygonalFaceSet(IfcObjectRepresentationitem)
        End If

        ' Missing or empty outlines skip the closing step and reach the transform unchanged.
        If Not tPoint Is Nothing AndAlso tPoint.Points.Count > 0 Then
            ' Closes the ring by appending a copy of the first point unless the last point already
            ' equals it by TORTERIOPoint.Equals; the copy has Z 0.
            If Not tPoint.Points.Last.Equals(tPoint.Points.First) Then
                tPoint.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(tPoint.Points(0).x, tPoint.Points(0).y, 0))
            End If
        End If

        ' The ring is closed before transformation, so the returned outer points also end on their
        ' first point, while child polygons keep whatever closure they had.
        Return Matrix_Transform_Points(tPoint, Graph, tSpace, Floor)

    End Function
    ''' <summary>
    ''' Indexed Matrix-Transform on Points
    ''' </summary>
    ''' <param name="Points"></param>
    ''' <param name="Graph"></param>
    ''' <param name="Space"></param>
    ''' <param name="BuildingStorey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Matrix_Transform_Points(Points As TORTERIO.GeomKernel.TORTERIOPolygon, Graph As Xbim.ModelGeometry.Scene.TransformGraph, Space As Xbim.Ifc4.Interfaces.IIfcSpace, BuildingStorey As Xbim.Ifc4.Interfaces.IIfcBuildingStorey)

        ' Adds the space to the caller's graph on first use. The storey is looked up without this
        ' check, so it must already be in Graph.
        If Graph(Space) Is Nothing Then
            Graph.AddProduct(Space)
        End If

        ' The storey's world matrix is read from the graph, while the points below are placed with
        ' the space's world matrix.
        Dim TransformPlacment As Xbim.Common.Geometry.XbimMatrix3D = Graph(BuildingStorey).WorldMatrix()
        Dim tSpaceMatrix3D As Xbim.Common.Geometry.XbimMatrix3D = Graph(Space).WorldMatrix()

        Dim IfcObjectRepresentationitem As Xbim.Ifc4.Interfaces.IIfcRepresentationItem
        ' The shape matrix is built only when the first item is an extruded solid. It translates
        ' by the solid's XY location, mirrors X when the placement's third axis P(2) has Z -1, and
        ' rotates about Z by the angle of the first axis P(0).
        IfcObjectRepresentationitem = Space.Representation.Representations(0).Items(0)
        Dim GeomKern_ShapeMatrix As New Xbim.Common.Geometry.XbimMatrix3D
        If TypeOf IfcObjectRepresentationitem Is Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid Then
            Dim IfcObjectRepresentationExtruded As Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid
            IfcObjectRepresentationExtruded = TryCast(IfcObjectRepresentationitem, Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid)
            GeomKern_ShapeMatrix = New Xbim.Common.Geometry.XbimMatrix3D(New Xbim.Common.Geometry.XbimVector3D(IfcObjectRepresentationExtruded.Position.Location.X, IfcObjectRepresentationExtruded.Position.Location.Y, 0))
            If Not IfcObjectRepresentationExtruded.Position.Axis Is Nothing Then
                Dim FromP As New TORTERIO.GeomKernel.TORTERIOPoint(0, 0, 0)
                Dim ToP As New TORTERIO.GeomKernel.TORTERIOPoint(IfcObjectRepresentationExtruded.Position.P(0).X, IfcObjectRepresentationExtruded.Position.P(0).Y, 0)
                Dim testAngle As Double = TORTERIO.GeomKernel.TORTERIOMath.AngleFromXAxis(FromP, ToP)
                ' The comparison is exact, so a third axis with Z -0.9999 is not mirrored.
                If IfcObjectRepresentationExtruded.Position.P(2).Z = -1 Then
                    GeomKern_ShapeMatrix.Scale(New Xbim.Common.Geometry.XbimVector3D(-1, 1, 1))
                End If
                GeomKern_ShapeMatrix.RotateAroundZAxis(testAngle)
            Else
                Dim AngleOld = TORTERIO.GeomKernel.TORTERIOMath.AngleFromXAxis(New TORTERIO.GeomKernel.TORTERIOPoint(0, 0, 0),
                                                                     New TORTERIO.GeomKernel.TORTERIOPoint(IfcObjectRepresentationExtruded.Position.P(0).X,
                                                                                          IfcObjectRepresentationExtruded.Position.P(0).Y,
                                                                                          0))

                If IfcObjectRepresentationExtruded.Position.P(2).Z = -1 Then
                    GeomKern_ShapeMatrix.Scale(New Xbim.Common.Geometry.XbimVector3D(-1, 1, 1))
                End If
                GeomKern_ShapeMatrix.RotateAroundZAxis(AngleOld)
            End If
        End If

        Dim Result_PointList As New TORTERIO.GeomKernel.TORTERIOPolygon

        If Result_PointList.ChildPolygons Is Nothing Then Result_PointList.ChildPolygons = New List(Of TORTERIO.GeomKernel.TORTERIOPolygon)

        ' Child polygons (voids) are placed with the space world matrix only. Outer points below
        ' get the shape matrix first and then the world matrix, and all output Z is 0.
        If Not Points Is Nothing AndAlso Not Points.ChildPolygons Is Nothing Then
            For Each CPoly As TORTERIO.GeomKernel.TORTERIOPolygon In Points.ChildPolygons
                Dim tChildPoly As New TORTERIO.GeomKernel.TORTERIOPolygon
                For Each Pnt As TORTERIO.GeomKernel.TORTERIOPoint In CPoly.Points
                    Dim tTranPoint = tSpaceMatrix3D.Transform(New Xbim.Common.Geometry.XbimPoint3D(Pnt.x, Pnt.y, 0))
                    tChildPoly.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(tTranPoint.X, tTranPoint.Y, 0))
                Next
                Result_PointList.ChildPolygons.Add(tChildPoly)
            Next
        End If

        ' A Nothing or empty input yields a polygon with no points and an empty ChildPolygons
        ' list.
        If Not Points Is Nothing AndAlso Points.Points.Count > 0 Then
            For Each Pnt As TORTERIO.GeomKernel.TORTERIOPoint In Points.Points
                Dim Trans_Point As Xbim.Common.Geometry.XbimPoint3D
                ' Each point is reset to Z 0 before each step, so any Z the shape matrix produces
                ' is dropped before the world matrix applies.
                Trans_Point = GeomKern_ShapeMatrix.Transform(New Xbim.Common.Geometry.XbimPoint3D(Pnt.x, Pnt.y, 0))
                Trans_Point = tSpaceMatrix3D.Transform(New Xbim.Common.Geometry.XbimPoint3D(Trans_Point.X, Trans_Point.Y, 0))
                Result_PointList.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Trans_Point.X, Trans_Point.Y, 0))
            Next
        End If


        Return Result_PointList

    End Function
    ''' <summary>
    ''' Matrix-Transform on Point-List
    ''' </summary>
    ''' <param Name="Points"></param>
    ''' <param Name="tMatrix"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Matrix_Transform_NonSpace_Points(Points As TORTERIO.GeomKernel.TORTERIOPointList, tMatrix As Xbim.Common.Geometry.XbimMatrix3D)
        ' Applies the given matrix to each point's XY, with Z forced to 0 before and after.
        ' Nothing or an empty list gives an empty list.
        Dim Result_PointList As New TORTERIO.GeomKernel.TORTERIOPointList
        If Not Points Is Nothing AndAlso Points.Count > 0 Then
            For Each Pnt As TORTERIO.GeomKernel.TORTERIOPoint In Points
                Dim Trans_Point As Xbim.Common.Geometry.XbimPoint3D
                Trans_Point = tMatrix.Transform(New Xbim.Common.Geometry.XbimPoint3D(Pnt.x, Pnt.y, 0))
                Result_PointList.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Trans_Point.X, Trans_Point.Y, 0))
            Next
        End If
        Return Result_PointList
    End Function

    ''' <summary>
    ''' Indexed Matrix-Transform on Points
    ''' </summary>
    ''' <param name="Points"></param>
    ''' <param name="Graph"></param>
    ''' <param name="Element"></param>
    ''' <param name="BuildingStorey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Matrix_Transform_NonSpace_Points(Points As TORTERIO.GeomKernel.TORTERIOPolygon, Graph As Xbim.ModelGeometry.Scene.TransformGraph, Element As Xbim.Ifc4.Interfaces.IIfcElement, BuildingStorey As Xbim.Ifc4.Interfaces.IIfcBuildingStorey, Optional ByVal Wall As Xbim.Ifc4.Interfaces.IIfcWall = Nothing)
        ' Same graph side effect as in Matrix_Transform_Points: the element is added to the
        ' caller's graph when absent.
        If Graph(Element) Is Nothing Then
            Graph.AddProduct(Element)
        End If

        If Element.GetType.Equals(GetType(IIfcDoor)) Then

        End If
        ' The element's world matrix from its placement chain is the base transform for all points
        ' and child polygons.
        Dim tSpaceMatrix3D As Xbim.Common.Geometry.XbimMatrix3D = Graph(Element).WorldMatrix()

        Dim IfcObjectRepresentationitem As Xbim.Ifc4.Interfaces.IIfcRepresentationItem
        IfcObjectRepresentationitem = Element.Representation.Representations(0).Items(0)
        Dim GeomKern_ShapeMatrix As Xbim.Common.Geometry.XbimMatrix3D
        If TypeOf IfcObjectRepresentationitem Is Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid Then
            Dim IfcObjectRepresentationExtruded As Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid
            IfcObjectRepresentationExtruded = TryCast(IfcObjectRepresentationitem, Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid)
            ' Here the translation keeps the solid's Z. Mirroring and rotation are applied to the
            ' world matrix itself, which is then combined with the translation as Multiply(world,
            ' shape); the point-list overload below uses the opposite operand order.
            GeomKern_ShapeMatrix = New Xbim.Common.Geometry.XbimMatrix3D(New Xbim.Common.Geometry.XbimVector3D(IfcObjectRepresentationExtruded.Position.Location.X, IfcObjectRepresentationExtruded.Position.Location.Y, IfcObjectRepresentationExtruded.Position.Location.Z))
            If Not IfcObjectRepresentationExtruded.Position.Axis Is Nothing Then
                Dim AngleOld = TORTERIO.GeomKernel.TORTERIOMath.AngleFromXAxis(New TORTERIO.GeomKernel.TORTERIOPoint(0, 0, 0), New TORTERIO.GeomKernel.TORTERIOPoint(IfcObjectRepresentationExtruded.Position.P(0).X, IfcObjectRepresentationExtruded.Position.P(0).Y, 0))
                ' Mirroring here flips Y (scale 1, -1, 1), while Matrix_Transform_Points flips X.
                If IfcObjectRepresentationExtruded.Position.P(2).Z = -1 Then
                    tSpaceMatrix3D.Scale(New Xbim.Common.Geometry.XbimVector3D(1, -1, 1))
                End If
                tSpaceMatrix3D.RotateAroundZAxis(AngleOld)
            End If
            tSpaceMatrix3D = Xbim.Common.Geometry.XbimMatrix3D.Multiply(tSpaceMatrix3D, GeomKern_ShapeMatrix)
        End If

        Dim Result_PointList As New TORTERIO.GeomKernel.TORTERIOPolygon

        If Result_PointList.ChildPolygons Is Nothing Then Result_PointList.ChildPolygons = New List(Of TORTERIO.GeomKernel.TORTERIOPolygon)

        ' Points must not be Nothing here, because its members are read without a check. Child
        ' polygons get the same combined matrix as the outer points.
        If Not Points.ChildPolygons Is Nothing Then
            For Each CPoly As TORTERIO.GeomKernel.TORTERIOPolygon In Points.ChildPolygons
                Dim tChildPoly As New TORTERIO.GeomKernel.TORTERIOPolygon
                For Each Pnt As TORTERIO.GeomKernel.TORTERIOPoint In CPoly.Points
                    Dim tTranPoint = tSpaceMatrix3D.Transform(New Xbim.Common.Geometry.XbimPoint3D(Pnt.x, Pnt.y, 0))
                    tChildPoly.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(tTranPoint.X, tTranPoint.Y, 0))
                Next
                Result_PointList.ChildPolygons.Add(tChildPoly)
            Next
        End If

        ' Every output point has Z 0, whatever Z the combined matrix produces.
        If Points.Points.Count > 0 Then
            For Each Pnt As TORTERIO.GeomKernel.TORTERIOPoint In Points.Points
                Dim Trans_Point As Xbim.Common.Geometry.XbimPoint3D
                Trans_Point = tSpaceMatrix3D.Transform(New Xbim.Common.Geometry.XbimPoint3D(Pnt.x, Pnt.y, 0))
                Result_PointList.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Trans_Point.X, Trans_Point.Y, 0))
            Next
        End If

        Return Result_PointList

    End Function

    ''' <summary>
    ''' Indexed Matrix-Transform on Point-List
    ''' </summary>
    ''' <param name="Points"></param>
    ''' <param name="Graph"></param>
    ''' <param name="Element"></param>
    ''' <param name="BuildingStorey"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Matrix_Transform_NonSpace_Points(Points As TORTERIO.GeomKernel.TORTERIOPointList, Graph As Xbim.ModelGeometry.Scene.TransformGraph, Element As Xbim.Ifc4.Interfaces.IIfcElement, BuildingStorey As Xbim.Ifc4.Interfaces.IIfcBuildingStorey, Optional ByVal Wall As Xbim.Ifc4.Interfaces.IIfcWall = Nothing) As TORTERIO.GeomKernel.TORTERIOPointList
        ' Called by Get_Points_From_NonSpace with a graph holding only the element. Each point is
        ' mapped with the world matrix combined with a shape matrix taken from the extruded
        ' solid's position.
        If Graph(Element) Is Nothing Then
            Graph.AddProduct(Element)
        End If

        If Element.GetType.Equals(GetType(IIfcDoor)) Then

        End If
        Dim tSpaceMatrix3D As Xbim.Common.Geometry.XbimMatrix3D = Graph(Element).WorldMatrix()

        Dim IfcObjectRepresentationitem As Xbim.Ifc4.Interfaces.IIfcRepresentationItem
        IfcObjectRepresentationitem = Element.Representation.Representations(0).Items(0)
        Dim GeomKern_ShapeMatrix As New Xbim.Common.Geometry.XbimMatrix3D
        If TypeOf IfcObjectRepresentationitem Is Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid Then
            Dim IfcObjectRepresentationExtruded As Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid
            IfcObjectRepresentationExtruded = TryCast(IfcObjectRepresentationitem, Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid)
            ' The shape matrix translates by the solid's location including Z, mirrors Y when the
            ' third axis P(2) has Z -1, and rotates about Z by the angle of the first axis P(0).
            GeomKern_ShapeMatrix = New Xbim.Common.Geometry.XbimMatrix3D(New Xbim.Common.Geometry.XbimVector3D(IfcObjectRepresentationExtruded.Position.Location.X, IfcObjectRepresentationExtruded.Position.Location.Y, IfcObjectRepresentationExtruded.Position.Location.Z))
            If Not IfcObjectRepresentationExtruded.Position.Axis Is Nothing Then
                Dim AngleOld As Double = TORTERIO.GeomKernel.TORTERIOMath.AngleFromXAxis(New TORTERIO.GeomKernel.TORTERIOPoint(0, 0, 0), New TORTERIO.GeomKernel.TORTERIOPoint(IfcObjectRepresentationExtruded.Position.P(0).X, IfcObjectRepresentationExtruded.Position.P(0).Y, 0))
                If IfcObjectRepresentationExtruded.Position.P(2).Z = -1 Then
                    GeomKern_ShapeMatrix.Scale(New Xbim.Common.Geometry.XbimVector3D(1, -1, 1))
                End If
                GeomKern_ShapeMatrix.RotateAroundZAxis(AngleOld)
            Else
                Debug.Print("")
            End If
            ' Multiply(shape, world) is the reverse operand order of the TORTERIOPolygon overload,
            ' so the two overloads can place the same solid differently.
            tSpaceMatrix3D = Xbim.Common.Geometry.XbimMatrix3D.Multiply(GeomKern_ShapeMatrix, tSpaceMatrix3D)
        Else
            ' For any other first item, the element's ObjectPlacement must be an
            ' IIfcLocalPlacement with a 3D axis placement, otherwise these casts throw.
            Dim tPlacement As Xbim.Ifc4.Interfaces.IIfcAxis2Placement3D = CType(CType(Element.ObjectPlacement, Xbim.Ifc4.Interfaces.IIfcLocalPlacement).RelativePlacement, Xbim.Ifc4.Interfaces.IIfcAxis2Placement3D)
            GeomKern_ShapeMatrix = New Xbim.Common.Geometry.XbimMatrix3D(New Xbim.Common.Geometry.XbimVector3D(tPlacement.Location.X, tPlacement.Location.Y, tPlacement.Location.Z))
            Dim AngleOld As Double = TORTERIO.GeomKernel.TORTERIOMath.AngleFromXAxis(New TORTERIO.GeomKernel.TORTERIOPoint(0, 0, 0), New TORTERIO.GeomKernel.TORTERIOPoint(tPlacement.P(0).X, tPlacement.P(0).Y, 0))
            If tPlacement.P(2).Z = -1 Then
                GeomKern_ShapeMatrix.Scale(New Xbim.Common.Geometry.XbimVector3D(1, -1, 1))
            End If
            GeomKern_ShapeMatrix.RotateAroundZAxis(AngleOld)
        End If

        Dim Result_PointList As New TORTERIO.GeomKernel.TORTERIOPointList
        ' Each point is read as XY with Z 0 and written back with Z 0, so the list stays flat.
        If Not Points Is Nothing AndAlso Points.Count > 0 Then
            For Each Pnt As TORTERIO.GeomKernel.TORTERIOPoint In Points
                Dim Trans_Point As Xbim.Common.Geometry.XbimPoint3D
                Trans_Point = tSpaceMatrix3D.Transform(New Xbim.Common.Geometry.XbimPoint3D(Pnt.x, Pnt.y, 0))
                Result_PointList.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Trans_Point.X, Trans_Point.Y, 0))
            Next
        End If

        Return Result_PointList

    End Function
    ''' <summary>
    ''' Resultpoints PolygonalFaceSet
    ''' </summary>
    ''' <param name="PolyFaceSet"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetPointsFromIfcPolygonalFaceSet(PolyFaceSet As Xbim.Ifc4.Interfaces.IIfcPolygonalFaceSet)
        ' Collects the face set's coordinates whose Z is exactly 0, in coordinate-list order. The
        ' face index lists are not read, so points are not ordered by faces.
        Dim tPolygonalFace_Points As New TORTERIO.GeomKernel.TORTERIOPolygon
        If tPolygonalFace_Points.ChildPolygons Is Nothing Then tPolygonalFace_Points.ChildPolygons = New List(Of TORTERIO.GeomKernel.TORTERIOPolygon)

        ' The casts require the Xbim.Ifc4 ItemSet of length measures as each coordinate entry.
        For Each cp As Xbim.Ifc4.ItemSet(Of Xbim.Ifc4.MeasureResource.IfcLengthMeasure) In CType(PolyFaceSet, Interfaces.IIfcTessellatedFaceSet).Coordinates.CoordList
            If cp.Item(2).Value = 0 Then
                Debug.Print(cp.Item(0).Value & "," & cp.Item(1).Value & "," & cp.Item(2).Value)
                tPolygonalFace_Points.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(cp.Item(0).Value, cp.Item(1).Value, 0))
            End If
        Next

        ' Moves the second point to the front: [a, b, c] becomes [b, a, b, c] after the insert and
        ' [b, a, c] after removing index 2.
        If Not tPolygonalFace_Points.Points Is Nothing AndAlso tPolygonalFace_Points.Points.Count > 0 Then
            tPolygonalFace_Points.Points.Insert(0, tPolygonalFace_Points.Points(1))
            tPolygonalFace_Points.Points.RemoveAt(2)
        End If
        Return tPolygonalFace_Points
    End Function

    ''' <summary>
    ''' Resultpoints FaceBrep
    ''' </summary>
    ''' <param name="FacetedBrepPoints"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetPointsFromFacetedBRep(FacetedBrepPoints As Xbim.Ifc4.Interfaces.IIfcFacetedBrep) As TORTERIO.GeomKernel.TORTERIOPointList
        ' Stitches the bounds of every outer-shell face into one flat XY list. Each bound is
        ' flattened and deduplicated, then joined to the growing result at whichever end shares a
        ' point with it, reversed when needed.
        Dim tResult_Points As New TORTERIO.GeomKernel.TORTERIOPointList
        Dim tLinePointsList As New List(Of (TORTERIO.GeomKernel.TORTERIOPoint, TORTERIO.GeomKernel.TORTERIOPoint))

        ' Only the faces of the Outer shell are read, and every bound must be a poly loop, since a
        ' bound of another type becomes Nothing and its points cannot be read.
        For Each Face As Xbim.Ifc4.Interfaces.IIfcFace In CType(FacetedBrepPoints.Outer, Xbim.Ifc4.Interfaces.IIfcConnectedFaceSet).CfsFaces
            Dim tPointList As New TORTERIO.GeomKernel.TORTERIOPolygon
            Dim tArea As Double = 0
            For Each Bound As Xbim.Ifc4.Interfaces.IIfcFaceBound In Face.Bounds
                Dim newPolygon As New TORTERIO.GeomKernel.TORTERIOPolygon


                Dim tPolyLoop As Xbim.Ifc4.Interfaces.IIfcPolyLoop
                tPolyLoop = TryCast(Bound.Bound, Xbim.Ifc4.Interfaces.IIfcPolyLoop)

                Dim Pnt As Xbim.Ifc4.Interfaces.IIfcCartesianPoint = Nothing

                For Each BoundPolyLoop As Xbim.Ifc4.Interfaces.IIfcCartesianPoint In tPolyLoop.Polygon
                    If Not Pnt Is Nothing Then
                        If Math.Round(BoundPolyLoop.Z, 5) = Math.Round(Pnt.Z, 5) AndAlso Math.Round(BoundPolyLoop.Z, 5) = 0 Then
                            tLinePointsList.Add((New TORTERIO.GeomKernel.TORTERIOPoint(Pnt.X, Pnt.Y, 0), New TORTERIO.GeomKernel.TORTERIOPoint(BoundPolyLoop.X, BoundPolyLoop.Y, 0)))
                        Else

                        End If
                    End If
                    Pnt = BoundPolyLoop
                Next

                For Each BoundPolyLoop As Xbim.Ifc4.Interfaces.IIfcCartesianPoint In tPolyLoop.Polygon
                    newPolygon.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(BoundPolyLoop.X, BoundPolyLoop.Y, 0))
                Next

                ' Deduplication removes the repeated closing point of a polyloop, so the end
                ' checks below compare the bound's real first and last vertices.
                newPolygon.Points = remove2DDuplicates(newPolygon.Points)


                ' Keeps the bound with the largest area in this face. Its points are appended once
                ' more after all bounds, and those already present are removed by the
                ' deduplication that follows.
                If newPolygon.area > tArea Then
                    tPointList = newPolygon
                    tArea = newPolygon.area
                End If

                ' The first non-empty bound seeds the result as it stands.
                If tResult_Points.Count = 0 Then
                    For Each Ptemp As TORTERIO.GeomKernel.TORTERIOPoint In newPolygon.Points
                        tResult_Points.Add(Ptemp)
                    Next
                Else
                    If newPolygon.Points.Count > 0 Then
                        ' Joining rules, tried in order with CmpPoint: result end matches new
                        ' start, append the rest; result end matches new end, append the rest
                        ' reversed; result start matches new end, prepend the rest in order;
                        ' result start matches new start, prepend the rest reversed. A result
                        ' ending at (1,0) with bound [(1,0), (1,1), (0,1)] appends (1,1), (0,1). A
                        ' bound that matches none is skipped.
                        If TORTERIO.GeomKernel.TORTERIOMath.CmpPoint(tResult_Points(tResult_Points.Count() - 1), newPolygon.Points(0)) Then
                            For t = 1 To newPolygon.Points.Count() - 1
                                tResult_Points.Add(newPolygon.Points(t))
                            Next
                        Else
                            If TORTERIO.GeomKernel.TORTERIOMath.CmpPoint(tResult_Points(tResult_Points.Count() - 1), newPolygon.Points(newPolygon.Points.Count() - 1)) Then
                                For t = newPolygon.Points.Count() - 2 To 0 Step -1
                                    tResult_Points.Add(newPolygon.Points(t))
                                Next
                            Else
                                If TORTERIO.GeomKernel.TORTERIOMath.CmpPoint(tResult_Points(0), newPolygon.Points(newPolygon.Points.Count() - 1)) Then
                                    For t = newPolygon.Points.Count() - 2 To 0 Step -1
                                        tResult_Points.Insert(0, newPolygon.Points(t))
                                    Next
                                Else
                                    If TORTERIO.GeomKernel.TORTERIOMath.CmpPoint(tResult_Points(0), newPolygon.Points(0)) Then
                                        For t = 1 To newPolygon.Points.Count() - 1
                                            tResult_Points.Insert(0, newPolygon.Points(t))
                                        Next
                                    Else
                                    End If
                                End If
                            End If
                        End If
                    Else
                        Debug.Print("keine 'Coordination_Points")
                    End If

                End If
            Next

            For Each Ptemp As TORTERIO.GeomKernel.TORTERIOPoint In tPointList.Points
                tResult_Points.Add(Ptemp)
            Next
            ' Deduplicating after every face keeps the list free of repeated XY pairs. Points at
            ' different heights that coincide in plan are merged.
            tResult_Points = remove2DDuplicates(tResult_Points)

        Next
        Dim test As List(Of TORTERIO.GeomKernel.TORTERIOPolygon) = lineEndToEndConnection(tLinePointsList, 8)
        Return tResult_Points
    End Function
    ''' <summary>
    ''' Resultpoints FaceBrep
    ''' </summary>
    ''' <param name="FacetedBrepPoints"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetPolygonsFromFacetedBRep(FacetedBrepPoints As Xbim.Ifc4.Interfaces.IIfcFacetedBrep) As List(Of TORTERIO.GeomKernel.TORTERIOPolygon)
        ' Returns a list holding at most one polygon: the ring with the largest area among the
        ' horizontal bounds of the outer shell.
        Dim tLinePointsList As New List(Of (TORTERIO.GeomKernel.TORTERIOPoint, TORTERIO.GeomKernel.TORTERIOPoint))
        Dim tCheckLine_ListList As New List(Of List(Of (TORTERIO.GeomKernel.TORTERIOPoint, TORTERIO.GeomKernel.TORTERIOPoint)))

        ' Z values are compared at 6 decimals to decide whether a bound is horizontal, while the
        ' XY chaining below uses 8 decimals.
        Dim DigitRoundCoord As Integer = 6

        For Each Face As Xbim.Ifc4.Interfaces.IIfcFace In CType(FacetedBrepPoints.Outer, Xbim.Ifc4.Interfaces.IIfcConnectedFaceSet).CfsFaces

            For Each Bound As Xbim.Ifc4.Interfaces.IIfcFaceBound In Face.Bounds
                Dim tPolyLoop As Xbim.Ifc4.Interfaces.IIfcPolyLoop
                tPolyLoop = TryCast(Bound.Bound, Xbim.Ifc4.Interfaces.IIfcPolyLoop)

                ' A bound counts as horizontal when every point's Z rounds to the first point's Z.
                ' Any height qualifies, not only 0.
                Dim FirstZ = tPolyLoop.Polygon.Item(0).Z
                Dim leavesFirstZ As Boolean = False
                Dim Pnt As Xbim.Ifc4.Interfaces.IIfcCartesianPoint = Nothing
                Dim tLine_list As New List(Of (TORTERIO.GeomKernel.TORTERIOPoint, TORTERIO.GeomKernel.TORTERIOPoint))
                ' Segments join consecutive points only. The loop's implicit edge from its last
                ' point back to its first is not among them.
                For Each BoundPolyLoop As Xbim.Ifc4.Interfaces.IIfcCartesianPoint In tPolyLoop.Polygon
                    If Not Pnt Is Nothing Then
                        If Math.Round(BoundPolyLoop.Z, DigitRoundCoord) = Math.Round(FirstZ, DigitRoundCoord) Then
                            tLine_list.Add((New TORTERIO.GeomKernel.TORTERIOPoint(Pnt.X, Pnt.Y, Pnt.Z),
                                                    New TORTERIO.GeomKernel.TORTERIOPoint(BoundPolyLoop.X, BoundPolyLoop.Y, BoundPolyLoop.Z)))
                        Else
                            ' The whole bound is discarded.
                            leavesFirstZ = True
                            tLine_list = New List(Of (TORTERIO.GeomKernel.TORTERIOPoint, TORTERIO.GeomKernel.TORTERIOPoint))
                            Exit For
                        End If
                    End If
                    Pnt = BoundPolyLoop
                Next

                ' Only bounds lying at a single height reach the chaining step, each as its own
                ' segment list.
                If Not leavesFirstZ Then
                    tCheckLine_ListList.Add(tLine_list)
                End If

            Next
        Next


        Dim tResult_PolyList As New List(Of TORTERIO.GeomKernel.TORTERIOPolygon)
        Dim biggestArea As Double = 0
        ' Each bound is chained on its own. Because of the strict greater-than, a later ring of
        ' equal area does not replace an earlier one, and a zero-area ring is never kept.
        For Each tCheckLines As List(Of (TORTERIO.GeomKernel.TORTERIOPoint, TORTERIO.GeomKernel.TORTERIOPoint)) In tCheckLine_ListList
            Dim res As List(Of TORTERIO.GeomKernel.TORTERIOPolygon) = lineEndToEndConnection(tCheckLines, 8)
            For Each temp As TORTERIO.GeomKernel.TORTERIOPolygon In res
                If temp.area > biggestArea Then
                    biggestArea = temp.area
                    tResult_PolyList.Clear()
                    tResult_PolyList.Add(temp)
                End If
            Next
        Next

        Return tResult_PolyList
    End Function

    ''' <summary>
    ''' Check defined segment is already in list in any direction
    ''' </summary>
    ''' <param name="col"></param>
    ''' <param name="tseg"></param>
    ''' <param name="Tolerance">number of digits after comma</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CollContainsSegment(col As List(Of (TORTERIO.GeomKernel.TORTERIOPoint, TORTERIO.GeomKernel.TORTERIOPoint)), tseg As (TORTERIO.GeomKernel.TORTERIOPoint, TORTERIO.GeomKernel.TORTERIOPoint), Tolerance As Integer) As Boolean
        ' Compares by rounded XY only and in both directions, so A-B matches B-A. Reaching the end
        ' without a match returns the Boolean default, False.
        For Each seg In col
            If isSameXYPoint(seg.Item1, tseg.Item1, Tolerance) AndAlso isSameXYPoint(seg.Item2, tseg.Item2, Tolerance) Then Return True
            If isSameXYPoint(seg.Item1, tseg.Item2, Tolerance) AndAlso isSameXYPoint(seg.Item2, tseg.Item1, Tolerance) Then Return True
        Next
    End Function


    ''' <summary>
    ''' Orders Lines end to end and locks for polygon
    ''' </summary>
    ''' <param name="LineCollection">List of Lines</param>
    ''' <param name="DecimalTolerance"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function lineEndToEndConnection(LineCollection As List(Of (TORTERIO.GeomKernel.TORTERIOPoint, TORTERIO.GeomKernel.TORTERIOPoint)), DecimalTolerance As Integer) As List(Of TORTERIO.GeomKernel.TORTERIOPolygon)
        ' Removes duplicate segments first, then grows chains from the first remaining segment
        ' until a chain closes on its start or no segment attaches. Chains with more than two
        ' points become polygons.
        Dim resultPolyList As New List(Of TORTERIO.GeomKernel.TORTERIOPolygon)
        Dim tLinCol As New List(Of (TORTERIO.GeomKernel.TORTERIOPoint, TORTERIO.GeomKernel.TORTERIOPoint))
        For Each Seg As (TORTERIO.GeomKernel.TORTERIOPoint, TORTERIO.GeomKernel.TORTERIOPoint) In LineCollection
            ' Duplicate removal uses a fixed tolerance of 2 decimals; DecimalTolerance only
            ' governs the chaining.
            If Not CollContainsSegment(tLinCol, Seg, 2) Then tLinCol.Add(Seg)
        Next

        Dim cnt As Integer = 0
        ' Each round consumes at least the seed segment, so the loop ends once every segment is
        ' used or 1001 chains have been built.
        While tLinCol.Count > 0
            Dim tPolygon = New TORTERIO.GeomKernel.TORTERIOPolygon
            Dim tRemoveIndex As New List(Of Integer)
            tPolygon.Points.Add(tLinCol(0).Item1)
            tPolygon.Points.Add(tLinCol(0).Item2)
            tLinCol.RemoveAt(0)
            ' Each pass scans all remaining segments against the current last point, which moves
            ' as segments attach, so one pass can add several. Both endpoints of each segment are
            ' appended, so shared points appear twice: A-B, B-C, C-A gives A, B, B, C, C, A, and
            ' the chain stops because it ends on A.
            While Not (isSameXYPoint(tPolygon.Points(0), tPolygon.Points.Last, DecimalTolerance))
                Dim cnt1 = 0
                For t = 0 To tLinCol.Count - 1
                    If isSameXYPoint(tLinCol(t).Item1, tPolygon.Points.Last, DecimalTolerance) Then
                        tPolygon.Points.Add(tLinCol(t).Item1)
                        tPolygon.Points.Add(tLinCol(t).Item2)
                        tRemoveIndex.Add(t)
                    ElseIf isSameXYPoint(tLinCol(t).Item2, tPolygon.Points.Last, DecimalTolerance) Then
                        tPolygon.Points.Add(tLinCol(t).Item2)
                        tPolygon.Points.Add(tLinCol(t).Item1)
                        tRemoveIndex.Add(t)
                    End If
                Next
                If tRemoveIndex.Count = 0 Then Exit While
                ' Matched indexes are removed from highest to lowest so the lower ones stay valid
                ' during removal.
                tRemoveIndex.Sort()
                tRemoveIndex.Reverse()
                For Each Index As Integer In tRemoveIndex
                    tLinCol.RemoveAt(Index)
                Next
                tRemoveIndex = New List(Of Integer)
                cnt1 += 1
                If cnt1 > 1000 Then Exit While
            End While
            ' A lone segment gives two points and is dropped. cnt limits the number of chains to
            ' 1001.
            If tPolygon.Points.Count > 2 Then resultPolyList.Add(tPolygon)
            cnt += 1
            If cnt > 1000 Then Exit While
        End While

        Return resultPolyList
    End Function

    Private Function isSameXYPoint(Pnt1 As TORTERIO.GeomKernel.TORTERIOPoint, Pnt2 As TORTERIO.GeomKernel.TORTERIOPoint, RoundDecimal As Integer) As Boolean
        ' Rounds X and Y to RoundDecimal digits and compares them with Equals; Z is ignored. At 8
        ' digits, 1.234567891 and 1.234567894 both become 1.23456789 and match.
        isSameXYPoint = False
        If Math.Round(Pnt1.x, RoundDecimal).Equals(Math.Round(Pnt2.x, RoundDecimal)) AndAlso Math.Round(Pnt1.y, RoundDecimal).Equals(Math.Round(Pnt2.y, RoundDecimal)) Then
            isSameXYPoint = True
        End If
        Return isSameXYPoint
    End Function

    ''' <summary>
    ''' Resultpoints FaceBrep
    ''' </summary>
    ''' <param name="ExtrudedSolid"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Get2DPointsFromExtrudedSolid(ExtrudedSolid As Xbim.Ifc4.Interfaces.IIfcExtrudedAreaSolid) As List(Of TORTERIO.GeomKernel.TORTERIOPointList)
        ' Returns one list of two points: the solid's location, and the same location with Depth
        ' added to Y while Z is unchanged. Location (2, 3, 0) with Depth 5 gives (2, 3, 0) and (2,
        ' 8, 0).
        Dim GeomKern_PointList As New List(Of TORTERIO.GeomKernel.TORTERIOPointList)
        Dim tPoint As TORTERIO.GeomKernel.TORTERIOPointList
        tPoint = New TORTERIO.GeomKernel.TORTERIOPointList
        Dim Point As New TORTERIO.GeomKernel.TORTERIOPoint(
              ExtrudedSolid.Position.Location.Coordinates(0).Value,
              ExtrudedSolid.Position.Location.Coordinates(1).Value,
              ExtrudedSolid.Position.Location.Coordinates(2).Value)

        tPoint.Add(Point)

        ' The location must have three coordinates, since index 2 is read for both points.
        Dim Point_Height As New TORTERIO.GeomKernel.TORTERIOPoint(
              ExtrudedSolid.Position.Location.Coordinates(0).Value,
              ExtrudedSolid.Position.Location.Coordinates(1).Value + ExtrudedSolid.Depth.Value,
              ExtrudedSolid.Position.Location.Coordinates(2).Value)

        tPoint.Add(Point_Height)

        GeomKern_PointList.Add(tPoint)
        Return GeomKern_PointList


    End Function
    ''' <summary>
    ''' Resultpoints FaceBrep
    ''' </summary>
    ''' <param name="TriangFaceset"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Get2DPointsTriangulatedFaceset(TriangFaceset As Xbim.Ifc4.Interfaces.IIfcTriangulatedFaceSet) As List(Of TORTERIO.GeomKernel.TORTERIOPointList)
        ' Returns one list with every coordinate of the set in stored order, X, Y and Z kept.
        ' Triangle indices are not read, so the points do not form an outline on their own.
        Dim GeomKern_PointList As New List(Of TORTERIO.GeomKernel.TORTERIOPointList)


        Dim tPoint As TORTERIO.GeomKernel.TORTERIOPointList
        tPoint = New TORTERIO.GeomKernel.TORTERIOPointList

        ' Each coordinate entry supplies at least three values, read as X, Y and Z.
        For Each PointInList In CType(TriangFaceset, Interfaces.IIfcTessellatedFaceSet).Coordinates.CoordList

            tPoint.Add(New TORTERIO.GeomKernel.TORTERIOPoint(PointInList(0), PointInList(1), PointInList(2)))

        Next

        GeomKern_PointList.Add(tPoint)

        Return GeomKern_PointList
    End Function

    ''' <summary>
    ''' Resultpoints from_FaceBase
    ''' </summary>
    ''' <param name="FaceBasedSurfaceModel">Die Face-Base</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function get2DPointsFromFaceBasedSurfaceModel(FaceBasedSurfaceModel As Xbim.Ifc4.Interfaces.IIfcFaceBasedSurfaceModel) As List(Of TORTERIO.GeomKernel.TORTERIOPointList)
        ' Produces one point list per face of every connected face set, with all bounds of a face,
        ' outer and inner, concatenated into it. Points use the two-argument TORTERIOPoint
        ' constructor, so their Z is whatever that constructor sets.
        Dim tPointsList As New List(Of TORTERIO.GeomKernel.TORTERIOPointList)

        If Not FaceBasedSurfaceModel.FbsmFaces Is Nothing Then
            For Each Face As Xbim.Ifc4.Interfaces.IIfcConnectedFaceSet In FaceBasedSurfaceModel.FbsmFaces
                For Each cFace As Xbim.Ifc4.Interfaces.IIfcFace In Face.CfsFaces
                    Dim tPointList As New TORTERIO.GeomKernel.TORTERIOPointList
                    For Each bound As Xbim.Ifc4.Interfaces.IIfcFaceBound In cFace.Bounds
                        Dim tPolyLoop As Xbim.Ifc4.Interfaces.IIfcPolyLoop
                        ' Bounds must be poly loops, because CType throws for any other bound
                        ' type.
                        tPolyLoop = CType(bound.Bound, Xbim.Ifc4.Interfaces.IIfcPolyLoop)
                        For Each BoundPolyLoop As Xbim.Ifc4.Interfaces.IIfcCartesianPoint In tPolyLoop.Polygon
                            tPointList.Add(New TORTERIO.GeomKernel.TORTERIOPoint(BoundPolyLoop.X, BoundPolyLoop.Y))
                        Next
                    Next
                    tPointsList.Add(tPointList)
                Next
            Next
        End If

        Return tPointsList
    End Function

    Function get2DPointsFromShellBasedSurfaceModel(ShellBasedSurfaceModel As Xbim.Ifc4.Interfaces.IIfcShellBasedSurfaceModel) As List(Of TORTERIO.GeomKernel.TORTERIOPointList)
        ' Reads only the first shell of the boundary and only the first bound of each face, giving
        ' one list per face that lies at a single height.
        Dim tPointsList As New List(Of TORTERIO.GeomKernel.TORTERIOPointList)
        ' The first shell must be an IIfcConnectedFaceSet for the cast to succeed.
        For Each Face As Xbim.Ifc4.Interfaces.IIfcFace In CType(ShellBasedSurfaceModel.SbsmBoundary.Item(0), Xbim.Ifc4.Interfaces.IIfcConnectedFaceSet).CfsFaces
            Dim tPolyLoop As Xbim.Ifc4.Interfaces.IIfcPolyLoop
            tPolyLoop = CType(Face.Bounds.Item(0).Bound, Xbim.Ifc4.Interfaces.IIfcPolyLoop)
            Dim tPointList As New TORTERIO.GeomKernel.TORTERIOPointList
            Dim loopZ = tPolyLoop.Polygon.Item(0).Z
            Dim loopZ_varies As Boolean = False
            For Each BoundPolyLoop As Xbim.Ifc4.Interfaces.IIfcCartesianPoint In tPolyLoop.Polygon
                ' A vertex that differs in Z excludes the face.
                If Not BoundPolyLoop.Z = loopZ Then
                    loopZ_varies = True
                    Exit For
                End If
                tPointList.Add(New TORTERIO.GeomKernel.TORTERIOPoint(BoundPolyLoop.X, BoundPolyLoop.Y, BoundPolyLoop.Z))

            Next
            ' A kept face is deduplicated in XY, so its repeated closing point and coincident
            ' vertices collapse and its Z becomes 0.
            If Not loopZ_varies Then
                tPointList = remove2DDuplicates(tPointList)
                tPointsList.Add(tPointList)
            End If

        Next

        Return tPointsList
    End Function

    ''' <summary>
    ''' Resultpoints FaceBrep
    ''' </summary>
    ''' <param name="PolygonalFaceSet"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function Get2DPointsPolygonalFaceset(PolygonalFaceSet As Xbim.Ifc4.Interfaces.IIfcPolygonalFaceSet) As List(Of TORTERIO.GeomKernel.TORTERIOPointList)
        ' Same as Get2DPointsTriangulatedFaceset, but for polygonal sets: every stored coordinate
        ' once, in list order and with its Z, and face indices are not read.
        Dim GeomKern_PointList As New List(Of TORTERIO.GeomKernel.TORTERIOPointList)


        Dim tPoint As TORTERIO.GeomKernel.TORTERIOPointList
        tPoint = New TORTERIO.GeomKernel.TORTERIOPointList

        For Each PointInList In CType(PolygonalFaceSet, Interfaces.IIfcTessellatedFaceSet).Coordinates.CoordList

            tPoint.Add(New TORTERIO.GeomKernel.TORTERIOPoint(PointInList(0), PointInList(1), PointInList(2)))

        Next

        GeomKern_PointList.Add(tPoint)

        Return GeomKern_PointList
    End Function

    Function GetLinesFromFacetedBRep(FacetedBrepPoints As Xbim.Ifc4.Interfaces.IIfcFacetedBrep) As List(Of TORTERIO.GeomKernel.TORTERIOPointList)
        Dim GeomKern_PointList As List(Of TORTERIO.GeomKernel.TORTERIOPointList)
        Dim tResult_Points As New TORTERIO.GeomKernel.TORTERIOPolygon
        If tResult_Points.ChildPolygons Is Nothing Then tResult_Points.ChildPolygons = New List(Of TORTERIO.GeomKernel.TORTERIOPolygon)

        GeomKern_PointList = New List(Of TORTERIO.GeomKernel.TORTERIOPointList)
        For Each Face As Xbim.Ifc4.Interfaces.IIfcFace In CType(FacetedBrepPoints.Outer, Xbim.Ifc4.Interfaces.IIfcConnectedFaceSet).CfsFaces
            Dim tPointList As New TORTERIO.GeomKernel.TORTERIOPolygon
            Dim tArea As Double = 0
            For Each Bound As Xbim.Ifc4.Interfaces.IIfcFaceBound In Face.Bounds
                Dim newPolygon As New TORTERIO.GeomKernel.TORTERIOPointList
                Dim tPolyLoop As Xbim.Ifc4.Interfaces.IIfcPolyLoop
                tPolyLoop = TryCast(Bound.Bound, Xbim.Ifc4.Interfaces.IIfcPolyLoop)
                Dim Bound_Z_Coordinate = CType(tPolyLoop.Polygon.First, Xbim.Ifc4.Interfaces.IIfcCartesianPoint).Coordinates(2).Value
                For Each BoundPolyLoop As Xbim.Ifc4.Interfaces.IIfcCartesianPoint In tPolyLoop.Polygon
                    If BoundPolyLoop.Z = 0 Then
                        newPolygon.Add(New TORTERIO.GeomKernel.TORTERIOPoint(BoundPolyLoop.X, BoundPolyLoop.Y, 0))
                    End If
                Next
            Next

        Next
        Return GeomKern_PointList
    End Function

    ''' <summary>
    ''' The OuterCurve gives Points, and each of the InnerCurves a polygon in ChildPolygons. The input
    ''' must be the Xbim.Ifc4 class, not just the interface; the CType throws for any other
    ''' implementation.
    ''' </summary>
    Function Get_IfcArbitraryProfileDefWithVoids_Points(ProfileWithVoids As Xbim.Ifc4.Interfaces.IIfcArbitraryProfileDefWithVoids)
        Dim tVoids = CType(ProfileWithVoids, Xbim.Ifc4.ProfileResource.IfcArbitraryProfileDefWithVoids).InnerCurves
        Dim tPolygonLst As New TORTERIO.GeomKernel.TORTERIOPolygon
        If tPolygonLst.ChildPolygons Is Nothing Then tPolygonLst.ChildPolygons = New List(Of TORTERIO.GeomKernel.TORTERIOPolygon)
        ' Outer curves other than polylines and composite curves leave Points as the constructor
        ' created them.
        If TypeOf ProfileWithVoids.OuterCurve Is Xbim.Ifc4.Interfaces.IIfcPolyline Then
            tPolygonLst.Points = GetPointsFromIfcPolyLine(ProfileWithVoids.OuterCurve).Points
        ElseIf TypeOf ProfileWithVoids.OuterCurve Is Xbim.Ifc4.Interfaces.IIfcCompositeCurve Then
            tPolygonLst.Points = GetPointsFromCompositeCurve(ProfileWithVoids.OuterCurve).Points
        End If
        ' Every inner curve adds a child polygon, which is empty when the curve is neither a
        ' polyline nor a composite curve. Only points with Z 0 are kept.
        For Each InnerCurve As Xbim.Ifc4.GeometryResource.IfcCurve In tVoids

            Dim Polygon As New TORTERIO.GeomKernel.TORTERIOPolygon

            If TypeOf InnerCurve Is Xbim.Ifc4.Interfaces.IIfcPolyline Then
                Dim tPolyLst As TORTERIO.GeomKernel.TORTERIOPolygon = GetPointsFromIfcPolyLine(InnerCurve)
                For Each Point As TORTERIO.GeomKernel.TORTERIOPoint In tPolyLst.Points
                    If Point.z = 0 Then Polygon.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Point.x, Point.y, 0))
                Next
            ElseIf TypeOf InnerCurve Is Xbim.Ifc4.Interfaces.IIfcCompositeCurve Then
                Dim tPoiLst As TORTERIO.GeomKernel.TORTERIOPolygon = GetPointsFromCompositeCurve(InnerCurve)
                For Each Point As TORTERIO.GeomKernel.TORTERIOPoint In tPoiLst.Points
                    If Point.z = 0 Then Polygon.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Point.x, Point.y, 0))
                Next
            End If

            tPolygonLst.ChildPolygons.Add(Polygon)

        Next

        Return tPolygonLst
    End Function


    Function get_IfcEllipseProfileDef_Points(EllipseProfileDef As Xbim.Ifc4.Interfaces.IIfcEllipseProfileDef)
        Debug.Print("")

    End Function

    Function GetPointsFromCompositeCurve(OuterLines As Xbim.Ifc4.Interfaces.IIfcCompositeCurve) As TORTERIO.GeomKernel.TORTERIOPolygon
        Dim Polygon_OuterLines_Point As New TORTERIO.GeomKernel.TORTERIOPolygon
        ' Polyline segments add their points in order, so a vertex shared by two segments appears
        ' twice. A trimmed circle segment adds only the centre that Get_IFCCircle_Points returns,
        ' and its trims are not read. Other segment types add nothing.
        For Each Segment As Xbim.Ifc4.Interfaces.IIfcCompositeCurveSegment In OuterLines.Segments
            If TypeOf Segment.ParentCurve Is Xbim.Ifc4.Interfaces.IIfcPolyline Then
                Dim tPoint_Polygon As TORTERIO.GeomKernel.TORTERIOPolygon = GetPointsFromIfcPolyLine(Segment.ParentCurve)
                For Each Point As TORTERIO.GeomKernel.TORTERIOPoint In tPoint_Polygon.Points
                    If Point.z = 0 Then Polygon_OuterLines_Point.Points.Add(Point)
                Next

            ElseIf TypeOf Segment.ParentCurve Is Xbim.Ifc4.Interfaces.IIfcTrimmedCurve Then
                Dim tPoint_Polygon As TORTERIO.GeomKernel.TORTERIOPolygon
                Dim basisCurveIfcTrimmedCurve As Xbim.Ifc4.Interfaces.IIfcTrimmedCurve =
                    CType(Segment.ParentCurve, Xbim.Ifc4.Interfaces.IIfcTrimmedCurve)
                ' Only circles are handled as the basis of a trimmed curve; other basis curves
                ' contribute no points.
                If TypeOf basisCurveIfcTrimmedCurve.BasisCurve Is Xbim.Ifc4.Interfaces.IIfcCircle Then
                    tPoint_Polygon = Get_IFCCircle_Points(CType(basisCurveIfcTrimmedCurve.BasisCurve,
                                                                Xbim.Ifc4.Interfaces.IIfcCircle))
                    For Each Point As TORTERIO.GeomKernel.TORTERIOPoint In tPoint_Polygon.Points
                        If Point.z = 0 Then Polygon_OuterLines_Point.Points.Add(Point)
                    Next
                End If
            End If
        Next

        Return Polygon_OuterLines_Point
    End Function

    Function GetPointsFromIndexedPolyCurve(OuterLines As Xbim.Ifc4.Interfaces.IIfcIndexedPolyCurve) As TORTERIO.GeomKernel.TORTERIOPolygon
        ' Takes only the vertex list. Any Segments with arcs are not read, so an arc reduces to
        ' its listed points. The cast requires 2D coordinates.
        Dim Polygon_OuterLines_Point As New TORTERIO.GeomKernel.TORTERIOPolygon
        ' Add point for each coordinate
        For Each pntList In CType(OuterLines.Points, Interfaces.IIfcCartesianPointList2D).CoordList
            Dim pnt = CType(pntList, Xbim.Ifc4.ItemSet(Of Xbim.Ifc4.MeasureResource.IfcLengthMeasure))
            Polygon_OuterLines_Point.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(pnt(0), pnt(1)))
        Next

        Return Polygon_OuterLines_Point
    End Function

    Function Get_IfcRectangleProfileDef_Points(RectangleProfile As Xbim.Ifc4.Interfaces.IIfcRectangleProfileDef,
                                     Optional IFCElement As Xbim.Ifc4.Interfaces.IIfcElement = Nothing) As Object

        ' Returns a closed five-point ring, with the first corner repeated, around the profile's
        ' location. NaN coordinates count as 0, and the profile's rotation is not read. Centre (0,
        ' 0), XDim 4 and YDim 2 give (-2, -1), (2, -1), (2, 1), (-2, 1), (-2, -1). The declared
        ' return type is Object, and callers receive a TORTERIOPointList.
        Dim InternalCoordList As New TORTERIO.GeomKernel.TORTERIOPointList

        Dim CenterPoint As Xbim.Common.Geometry.XbimPoint3D
        CenterPoint = iifcCartPointToIfcPoint3d(RectangleProfile.Position.Location)
        Dim XLen As Double = RectangleProfile.XDim.Value    ' Die Breite in m (ACHTUNG auf die Einheiten achten !!!)
        Dim YLen As Double = RectangleProfile.YDim.Value    ' Die Tiefe in m
        '----------------------------------------------------------------------------------------------------------
        If Not IFCElement Is Nothing AndAlso IFCElement.GetType.Name.ToUpper = "IFCOPENINGELEMENT" Then
            Dim tOpening As Xbim.Ifc2x3.ProductExtension.IfcOpeningElement = TryCast(IFCElement, Xbim.Ifc2x3.ProductExtension.IfcOpeningElement)
            If Not tOpening Is Nothing Then
                ' Quantities are matched by name after ToUpper, so "Depth" and "DEPTH" both count.
                ' Only the first match is used.
                Dim tDepthList = tOpening.PhysicalSimpleQuantities.Where(Function(x) CType(x, Xbim.Ifc4.Interfaces.IIfcPhysicalQuantity).Name.Value.ToString.ToUpper = "DEPTH")
                Dim tLength = CType(tDepthList.ElementAtOrDefault(0), Xbim.Ifc4.Interfaces.IIfcQuantityLength)
                If Not tLength Is Nothing Then
                    YLen = tLength.LengthValue.Value
                Else
                    YLen = 20
                End If
                CenterPoint = New Xbim.Common.Geometry.XbimPoint3D(CenterPoint.X, CenterPoint.Y + YLen / 2, CenterPoint.Z)
            End If
        End If

        '----------------------------------------------------------------------------------------------------------

        Dim P1, P2, P3, Pm As Xbim.Common.Geometry.XbimPoint3D

        ' Corners run counter-clockwise from the lower-left one. The profile's Z is kept here, but
        ' the points added below have Z 0.
        Pm = New Xbim.Common.Geometry.XbimPoint3D(CenterPoint.X - (XLen / 2), CenterPoint.Y - (YLen / 2), CenterPoint.Z)
        P1 = New Xbim.Common.Geometry.XbimPoint3D(CenterPoint.X + (XLen / 2), CenterPoint.Y - (YLen / 2), CenterPoint.Z)
        P2 = New Xbim.Common.Geometry.XbimPoint3D(CenterPoint.X + (XLen / 2), CenterPoint.Y + (YLen / 2), CenterPoint.Z)
        P3 = New Xbim.Common.Geometry.XbimPoint3D(CenterPoint.X - (XLen / 2), CenterPoint.Y + (YLen / 2), CenterPoint.Z)

        InternalCoordList.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Pm.X, Pm.Y, 0))
        InternalCoordList.Add(New TORTERIO.GeomKernel.TORTERIOPoint(P1.X, P1.Y, 0))
        InternalCoordList.Add(New TORTERIO.GeomKernel.TORTERIOPoint(P2.X, P2.Y, 0))
        InternalCoordList.Add(New TORTERIO.GeomKernel.TORTERIOPoint(P3.X, P3.Y, 0))
        InternalCoordList.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Pm.X, Pm.Y, 0))

        Return InternalCoordList

    End Function

    ''' <summary>
    ''' Returns the four plan corners of a bounding box, counter-clockwise from its Corner, with Z 0.
    ''' Corner (1,2), XDim 3 and YDim 4 give (1,2), (4,2), (4,6), (1,6). Any other item gives no
    ''' points.
    ''' </summary>
    Function GetPointsFromIIfcBoundingBox(BoundingBoxItem As Xbim.Ifc4.Interfaces.IIfcRepresentationItem) As TORTERIO.GeomKernel.TORTERIOPolygon
        Dim Polygon_Box As New TORTERIO.GeomKernel.TORTERIOPolygon
        If TypeOf BoundingBoxItem Is Xbim.Ifc4.Interfaces.IIfcBoundingBox Then
            Dim tBox As Xbim.Ifc4.Interfaces.IIfcBoundingBox = CType(BoundingBoxItem, Xbim.Ifc4.Interfaces.IIfcBoundingBox)
            Dim Px As Double = tBox.Corner.X
            Dim Py As Double = tBox.Corner.Y
            Polygon_Box.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Px, Py, 0))
            Polygon_Box.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Px + tBox.XDim.Value, Py, 0))
            Polygon_Box.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Px + tBox.XDim.Value, Py + tBox.YDim.Value, 0))
            Polygon_Box.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Px, Py + tBox.YDim.Value, 0))
        Else
            Debug.Print(BoundingBoxItem.GetType.ToString)
        End If
        Return Polygon_Box
    End Function

    Function GetPointsFromIfcPolyLine(PolyLine As Xbim.Ifc4.Interfaces.IIfcPolyline) As TORTERIO.GeomKernel.TORTERIOPolygon



        Dim Polygon_Line As New TORTERIO.GeomKernel.TORTERIOPolygon
        ' Keeps vertices whose Z is 0 or NaN, so points that report NaN for Z stay in, and drops
        ' all others. For example, (0,0,0), (5,0,1), (5,5,0) gives (0,0,0), (5,5,0).
        For Each Point As Xbim.Ifc4.Interfaces.IIfcCartesianPoint In PolyLine.Points
            If Point.Z = 0 OrElse Double.IsNaN(Point.Z) Then
                Polygon_Line.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Point.X, Point.Y, 0))
            End If
        Next
        Return Polygon_Line
    End Function

    Function Get_IFCCircle_Points(Circle As Xbim.Ifc4.Interfaces.IIfcCircle) As TORTERIO.GeomKernel.TORTERIOPolygon

        ' Returns at most one point: the circle's centre from its 2D axis placement, and only when
        ' that point's Z equals 0. The radius is not read, and the cast throws for a 3D placement.
        Dim Polygon_circle As New TORTERIO.GeomKernel.TORTERIOPolygon

        Dim tPosition = CType(Circle.Position, Xbim.Ifc4.Interfaces.IIfcAxis2Placement2D)

        Dim Cartp As Xbim.Ifc4.Interfaces.IIfcCartesianPoint = tPosition.Location

        If Cartp.Z = 0 Then

            Polygon_circle.Points.Add(New TORTERIO.GeomKernel.TORTERIOPoint(Cartp.X, Cartp.Y, 0))
        End If


        Return Polygon_circle
    End Function


    Function iifcCartPointToIfcPoint3d(point As Xbim.Ifc4.Interfaces.IIfcCartesianPoint) As Xbim.Common.Geometry.XbimPoint3D
        ' NaN coordinates become 0, so (3, 4, NaN) gives (3, 4, 0).
        Dim x As Double = If(Double.IsNaN(point.X), 0, point.X)
        Dim y As Double = If(Double.IsNaN(point.Y), 0, point.Y)
        Dim z As Double = If(Double.IsNaN(point.Z), 0, point.Z)
        Return New Xbim.Common.Geometry.XbimPoint3D(x, y, z)
    End Function

    ''' <summary>
    ''' Returns the type of the Element
    ''' </summary>
    ''' <param name="IFCElement"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function getIFCType(ByVal IFCElement) As System.Type
        ' The parameter is untyped Object, so any value is accepted, and the result is its runtime
        ' type.
        getIFCType = IFCElement.GetType()
    End Function


End Module
