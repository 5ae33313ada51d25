' Wraps IFC elements, windows, spaces and doors read through the xBIM interfaces into plain
' objects that hold a name, identifiers, properties and geometry in the TORTERIO point and polygon
' types. Each constructor does all its work at once. It reads the IFC entity, resolves coordinates
' through the TransformGraph passed in (and, for doors, an Xbim3DModelContext), and gathers
' properties and outlines through shared helper functions. The storey is passed along to those
' helpers; elements and spaces also copy its name into Storey. IFCDoor first tries an opening's
' outline and otherwise builds a small rectangle from its bounding box and rotation.
Imports TORTERIO.GeomKernel
Imports Microsoft.VisualBasic
Imports Xbim.Common
Imports Xbim.Common.Geometry
Imports Xbim.Ifc4.Interfaces
Imports Xbim.Ifc4.MeasureResource
Imports Xbim.ModelGeometry.Scene

Public Class IFCElement
    Public Property Position As TORTERIOPoint

    Public Property Name As String

    Public Property IFCID As String

    Public Property Properties As New List(Of TORTERIO.IFC2.IFCProperty)

    Public Lines As New List(Of TORTERIOPointList)

    Public Property GlobalID As String

    Public Property Storey As String

    Public Property IFCType As Type

    ''' <summary>
    ''' Works out the element's world position first; only when that whole step succeeds does it
    ''' copy the storey name, identifiers, runtime type and properties, and, when
    ''' pDrawRepresentationLines is set, add one point list per representation.
    ''' </summary>
    Public Sub New(Graph As TransformGraph, tElement As IIfcElement, Floor As IIfcBuildingStorey, pDrawRepresentationLines As Boolean)

        ''coordinates- origin and elevation
        Dim pos As TORTERIOPoint = Nothing

        Dim success As Boolean = True

        If tElement.GlobalId.ToString() = "3L1Pj8ZYvDR8YXj_j7vEFs" Then
            Debug.Print("")
        End If

        ' Set to the location of the first placement that is placed relative to this element's
        ' placement. It stays Nothing when there is none, or when that placement is not an
        ' IIfcPlacement (the inner Catch swallows the cast failure), and that sends control to the
        ' Else branch below.
        Dim referencingLocation As IIfcCartesianPoint
        Try

            If tElement.ObjectPlacement.ReferencedByPlacements.Count > 0 Then
                Try
                    referencingLocation = CType(tElement.ObjectPlacement.ReferencedByPlacements(0).RelativePlacement, IIfcPlacement).Location
                Catch ex As Exception

                End Try

            End If


            'get the relative placement recursively
            Dim pr As TORTERIOPoint = getRelativeplacement(CType(tElement.ObjectPlacement, IIfcLocalPlacement).PlacementRelTo)
            ' When the graph has no node for the element yet, the element is added, so that the
            ' world matrix can be read on the next line.
            If Graph(tElement) Is Nothing Then
                Graph.AddProduct(tElement)
            End If
            Dim myWorldmatrix As XbimMatrix3D = Graph(tElement).WorldMatrix()


            ' Example: a referencing location of (1,2,0) under a world matrix that only translates
            ' by (10,0,3) gives a Position of (11,2,3).
            If referencingLocation IsNot Nothing Then
                Dim worldPoint As XbimPoint3D = myWorldmatrix.Transform(New XbimPoint3D(referencingLocation.X, referencingLocation.Y, referencingLocation.Z))
                pos = New TORTERIOPoint(worldPoint.X, worldPoint.Y, worldPoint.Z)
            Else
                Dim placementLocation As IIfcCartesianPoint = CType(CType(tElement.ObjectPlacement, IIfcLocalPlacement). _
                    RelativePlacement, IIfcPlacement).Location


                ' When the relative location lies at X=0, Y=0, the first item of the first
                ' representation is checked. A mapped item yields its mapping target's local
                ' origin, and an extruded solid yields its position's location.
                If placementLocation.X = 0 AndAlso placementLocation.Y = 0 Then
                    'Origin is 0
                    If (tElement.Representation IsNot Nothing) Then
                        If TypeOf tElement.Representation.Representations(0).Items(0) Is IIfcMappedItem Then

                            placementLocation = CType(tElement.Representation.Representations(0).Items(0), IIfcMappedItem).MappingTarget.LocalOrigin
                        ElseIf TypeOf tElement.Representation.Representations(0).Items(0) Is IIfcExtrudedAreaSolid Then
                            placementLocation = CType(tElement.Representation. _
                                                               Representations(0).Items(0),  _
                                                               IIfcExtrudedAreaSolid).Position.Location
                        End If


                    Else
                        Debug.Print("")
                    End If
                End If

                ' pos has not been assigned anywhere on this branch, so the local origin (0,0,0)
                ' is passed through the world matrix, and the result is the matrix's translation.
                If pos Is Nothing Then
                    pos = New TORTERIOPoint(0, 0, 0)
                End If
                Dim worldPoint As XbimPoint3D = myWorldmatrix.Transform(New XbimPoint3D(pos.x, pos.y, pos.z))
                pos = New TORTERIOPoint(worldPoint.X, worldPoint.Y, worldPoint.Z)

            End If
        Catch ex As Exception
            ' Any failure while finding the position leaves success False, so name, storey,
            ' identifiers, properties and lines all stay unset.
            success = False
            Debug.Print("New IFCElement Fehler: " & ex.Message)
        End Try

        If success Then

            Storey = Floor.Name.Value
            GlobalID = tElement.GlobalId
            IFCID = tElement.GlobalId
            IFCType = tElement.GetType()

            Position = pos

            ' Replaces the empty default list with the properties read from the element.
            Properties = mIFCFunctions.GetPropertiesFromElement(tElement)
            If pDrawRepresentationLines Then
                If tElement.Representation IsNot Nothing Then
                    For Each Allrepresentation In tElement.Representation.Representations

                        Lines.Add(mIFCFunctions.Get_Points_From_NonSpace(Graph, tElement, Floor))

                    Next
                Else
                    Debug.Print("")
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds up the Location of each placement along the PlacementRelTo chain, ignoring rotations,
    ''' and returns Nothing for a Nothing input. Example: a placement at (10,0,0) relative to one at
    ''' (0,0,3) returns (10,0,3).
    ''' </summary>
    Private Function getRelativeplacement(ByVal trelplacement As IIfcLocalPlacement) As TORTERIOPoint
        Dim temppos As TORTERIOPoint
        If trelplacement Is Nothing Then Return Nothing


        With CType(trelplacement.RelativePlacement, IIfcPlacement).Location
            temppos = New TORTERIOPoint(.X, .Y, .Z)
        End With

        If trelplacement.PlacementRelTo IsNot Nothing Then

            Dim ttempos As TORTERIOPoint = getRelativeplacement(CType(trelplacement.PlacementRelTo, IIfcLocalPlacement))
            temppos.x += ttempos.x
            temppos.y += ttempos.y
            temppos.z += ttempos.z

        Else

        End If

        Return temppos
    End Function

End Class

''' <summary>
''' Holds only the window's name and a polygon built from the points the helper returns for the
''' window on the given storey; IFCID and Properties keep their defaults.
''' </summary>
Public Class IFCWindow
    Public Property Coordinates As TORTERIOPolygon

    Public Property Name As String

    Public Property IFCID As String

    Public Property Properties As New List(Of TORTERIO.IFC2.IFCProperty)

    Public Sub New(Graph As TransformGraph, ByVal tWindow As IIfcWindow, ByVal Floor As IIfcBuildingStorey)
        Name = tWindow.Name.Value
        Dim tpoints As TORTERIOPointList = Get_Points_From_NonSpace(Graph, tWindow, Floor)
        Me.Coordinates = New TORTERIOPolygon(tpoints)
    End Sub
End Class

Public Class IFCSpace


    Public Property Coordinates As TORTERIOPolygon

    Public Property Name As String

    Public Property Description As String

    Public Property Properties As New List(Of TORTERIO.IFC2.IFCProperty)

    Public Property SpaceNumber As String

    Public Property Interior As Boolean = False
    Public Property Exterior As Boolean = False

    Public Property GlobalID As String

    Public Property Storey As String
    ''' <summary>
    ''' Description is the space's LongName as text, and Coordinates comes ready-made as a polygon
    ''' from Get_Points_From_Space. Interior and Exterior keep their False defaults.
    ''' </summary>
    Public Sub New(ByVal tifcspace As IIfcSpace, Graph As TransformGraph, ByVal tSpace As IIfcSpace, ByVal Floor As IIfcBuildingStorey)

        Me.Name = tSpace.Name.Value
        Me.Description = tSpace.LongName.ToString()
        Coordinates = Get_Points_From_Space(Graph, tSpace, Floor)
        Properties = GetPropertiesFromSpace(tSpace)
        Me.GlobalID = tSpace.GlobalId
        Me.Storey = Floor.Name.Value


    End Sub


End Class

''' <summary>
''' A plain name/value record. Value and Unit are strings, so numbers such as the door's overall
''' sizes are stored as text.
''' </summary>
Public Class IFCProperty


    Public Property Name As String

    Public Property Value As String
    Public Property Unit As String


    Public Property PropertySet As String
End Class

Public Class IFCDoor

    Public Property Coordinates As TORTERIOPolygon

    Public Property Name As String

    Public Property IFCID As String

    Public Property Properties As New List(Of TORTERIO.IFC2.IFCProperty)

    Public Property Rotation As Double = 0

    ''' <summary>
    ''' Reads the door's properties and builds its outline. The outline is the outline of the
    ''' opening element the door is placed in, if there is one. Otherwise, when a model context is
    ''' given, it is a rotated rectangle around the door's bounding-box centre; with no context it
    ''' stays empty.
    ''' </summary>
    Public Sub New(Graph As TransformGraph, ByVal tDoor As IIfcDoor, ByVal Floor As IIfcBuildingStorey, context As Xbim3DModelContext)

        Name = tDoor.Name.ToString

        If tDoor.GlobalId.ToString() = "3KUcTuMpv5g8_AiBZ$6zlv" Then
            Debug.Print("")

        End If


        Properties = GetPropertiesFromElement(tDoor)

        Dim oHProperty As New IFCProperty
        Dim oWProperty As New IFCProperty
        oHProperty.Name = "OverallHeight"
        oWProperty.Name = "OverallWidth"
        ' Height and width default to 0. When present, each is parsed as a Double, multiplied by
        ' 100 and rounded to a whole number; for example, 2.01 becomes 201.
        oHProperty.Value = 0
        If tDoor.OverallHeight.HasValue Then
            oHProperty.Value = Math.Round(Double.Parse(tDoor.OverallHeight.Value) * 100, 0)
        End If

        oWProperty.Value = 0
        If tDoor.OverallWidth.HasValue Then oWProperty.Value = Math.Round(Double.Parse(tDoor.OverallWidth.Value) * 100, 0)

        Dim monDoorPoints As New TORTERIOPointList

        If True Then
            ' Takes the first product that uses the placement the door's placement is relative to.
            ' If that product is an opening element, the opening's outline is used as the door
            ' outline.
            Dim myPlacementwrtContainer As IIfcProduct = TryCast(tDoor.ObjectPlacement, IIfcLocalPlacement).PlacementRelTo.PlacesObject(0)
            If myPlacementwrtContainer IsNot Nothing AndAlso TypeOf myPlacementwrtContainer Is IIfcOpeningElement Then
                monDoorPoints = mIFCFunctions.Get_Points_From_NonSpace(Graph, myPlacementwrtContainer, Floor)

            Else
                'Get WallAxis
                'Only if a context is defined
                If context IsNot Nothing Then

                    Dim monGraph As New TransformGraph(tDoor.Model)
                    monGraph.AddProduct(tDoor)
                    Dim monMatrix As XbimMatrix3D = monGraph(tDoor).WorldMatrix()
                    Dim monRotation As Double = 0

                    Dim localPlacement As IIfcLocalPlacement = TryCast(tDoor.ObjectPlacement, IIfcLocalPlacement)
                    If localPlacement IsNot Nothing Then
                        Dim axisPlacement As IIfcAxis2Placement3D = TryCast(localPlacement.RelativePlacement, IIfcAxis2Placement3D)
                        If axisPlacement IsNot Nothing Then
                            If axisPlacement.RefDirection IsNot Nothing Then
                                Dim refDirectionRatios As IItemSet(Of IfcReal) = axisPlacement.RefDirection.DirectionRatios
                                ' Atan2(y, x) of the RefDirection gives, in radians, the angle of
                                ' the door's local X axis within its parent placement; for
                                ' example, (0,1,0) gives π/2. A missing RefDirection leaves both
                                ' the local angle and Rotation at 0.
                                Dim rad As Double = Math.Atan2(refDirectionRatios(1), refDirectionRatios(0))
                                monRotation = rad
                                Rotation = rad
                            End If
                        End If
                    End If


                    ' Expects the context to contain a shape instance whose IfcProductLabel equals
                    ' the door's entity label, since its bounding box is read directly.
                    Dim shapeInstance As XbimShapeInstance = context.ShapeInstances().FirstOrDefault(Function(i) i.IfcProductLabel = tDoor.EntityLabel)

                    Dim boundingBox As XbimRect3D = shapeInstance.BoundingBox
                    Dim min As XbimPoint3D = shapeInstance.Transformation().Transform(boundingBox.Min)
                    Dim mx As XbimPoint3D = shapeInstance.Transformation().Transform(boundingBox.Max)

                    ' Centre of the transformed bounding box in plan, at height 0; for example,
                    ' corners (2,4) and (4,6) give (3,5).
                    Dim monOriginPoint As New TORTERIOPoint((min.X + mx.X) / 2, (min.Y + mx.Y) / 2, 0)

                    ' 0.1 is used as the width when the door has no OverallWidth.
                    Dim monWidth As Double = 0.1
                    If tDoor.OverallWidth.HasValue Then
                        monWidth = tDoor.OverallWidth.Value.Value
                    End If

                    ' The corners are built unrotated: half the width to each side of the centre,
                    ' and a depth of a tenth of the width. For a width of 1.0 they are (x−0.5,y),
                    ' (x+0.5,y), (x+0.5,y+0.1) and (x−0.5,y+0.1). Each corner is then passed
                    ' through RotateVector with the centre and the rotation.
                    monDoorPoints.Add(TORTERIOMath.RotateVector(monOriginPoint, New TORTERIOPoint(monOriginPoint.x - monWidth / 2, monOriginPoint.y), monRotation))
                    monDoorPoints.Add(TORTERIOMath.RotateVector(monOriginPoint, New TORTERIOPoint(monOriginPoint.x + monWidth / 2, monOriginPoint.y), monRotation))
                    monDoorPoints.Add(TORTERIOMath.RotateVector(monOriginPoint, New TORTERIOPoint(monOriginPoint.x + monWidth / 2, monOriginPoint.y + monWidth * 0.1), monRotation))
                    monDoorPoints.Add(TORTERIOMath.RotateVector(monOriginPoint, New TORTERIOPoint(monOriginPoint.x - monWidth / 2, monOriginPoint.y + monWidth * 0.1), monRotation))

                End If
            End If
        Else
            Debug.Print("")
        End If

        ' When there is neither an opening nor a context, monDoorPoints is still empty here, and
        ' the polygon is built from no points.
        Me.Coordinates = New TORTERIOPolygon(monDoorPoints)


        ' The overall height and width are appended after the properties read from the door, so
        ' they appear last in the list.
        Properties.Add(oHProperty)
        Properties.Add(oWProperty)

        IFCID = tDoor.GlobalId

    End Sub

End Class
