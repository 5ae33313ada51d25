' Holds a storey's name, ID, outline polygon and lists of its spaces, doors, windows and elements.
Imports TORTERIO.GeomKernel
Imports Xbim.Ifc
Imports Xbim.Ifc4
Imports Xbim.Ifc4.Interfaces

Public Class IFCStorey

  Property Name As String
  Property IFCID As String
  Property Coordinates As TORTERIOPolygon
  Property Spaces As List(Of IFCSpace)
  Property Doors As List(Of IFCDoor)
  Property Windows As List(Of IFCWindow)
  Public Elements As List(Of IFCElement)

  ''' <summary>
  ''' The lists start empty, so callers can add to them at once, while Name, IFCID and Coordinates
  ''' stay Nothing until set.
  ''' </summary>
  Sub New(IFCEditor As IfcStore, Floor As IIfcBuildingStorey)
    Spaces = New List(Of IFCSpace)
    Doors = New List(Of IFCDoor)
    Windows = New List(Of IFCWindow)
    Elements = New List(Of IFCElement)
  End Sub

End Class
