' Stand-in for the xBIM toolkit (Xbim.Ifc2x3 classes), which no registry here serves: the local
' placement and the opening element, the two classes that TORTERIO.IFC2 casts to.
Imports Xbim.Common
Imports Xbim.Ifc4.Interfaces

Namespace Xbim.Ifc2x3.GeometricConstraintResource
    Public Class IfcLocalPlacement
        Inherits PersistEntity
        Implements IIfcLocalPlacement

        Public Property PlacementRelTo As IIfcObjectPlacement Implements IIfcLocalPlacement.PlacementRelTo
        Public Property RelativePlacement As IIfcAxis2Placement Implements IIfcLocalPlacement.RelativePlacement

        Public ReadOnly Property PlacesObject As IEnumerable(Of IIfcProduct) Implements IIfcObjectPlacement.PlacesObject
            Get
                Return Model.Instances.OfType(Of IIfcProduct)().Where(Function(p) p.ObjectPlacement Is Me).ToList()
            End Get
        End Property

        Public ReadOnly Property ReferencedByPlacements As IEnumerable(Of IIfcLocalPlacement) Implements IIfcObjectPlacement.ReferencedByPlacements
            Get
                Return Model.Instances.OfType(Of IIfcLocalPlacement)().Where(Function(p) p.PlacementRelTo Is Me).ToList()
            End Get
        End Property

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class
End Namespace

Namespace Xbim.Ifc2x3.ProductExtension
    Public Class IfcOpeningElement
        Inherits Xbim.Ifc4.Kernel.IfcProduct
        Implements IIfcOpeningElement

        ''' <summary>The quantities of the element-quantity sets that define this opening.</summary>
        Public ReadOnly Property PhysicalSimpleQuantities As IEnumerable(Of IIfcPhysicalQuantity)
            Get
                Return IsDefinedBy.Select(Function(r) r.RelatingPropertyDefinition).OfType(Of Xbim.Ifc4.ProductExtension.IfcElementQuantity)().SelectMany(Function(q) q.Quantities).ToList()
            End Get
        End Property

        Public Sub New(model As IModel)
            MyBase.New(model)
        End Sub
    End Class
End Namespace
