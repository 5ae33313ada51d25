' Stand-in for the xBIM toolkit (Xbim.Ifc2x3 classes), which no registry here serves: the local
' placement and the opening element of an IFC2x3 model.
Imports Xbim.Common
Imports Xbim.Ifc4.Interfaces

Namespace Xbim.Ifc2x3.GeometricConstraintResource
    ''' <summary>The IFC2x3 local placement; an IFC4 one is not of this class.</summary>
    Public Class IfcLocalPlacement
        Inherits Xbim.Ifc4.GeometricConstraintResource.IfcLocalPlacement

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
