' Stand-in for the xBIM toolkit (Xbim.Ifc4.MeasureResource), which no registry here serves: the
' value types of IFC4 that TORTERIO.IFC2 reads. ToString gives the value; those that serve as
' property values implement IIfcValue.
Imports Xbim.Ifc4.Interfaces

Namespace Xbim.Ifc4.MeasureResource
    Public Structure IfcLabel
        Implements IIfcValue
        Public ReadOnly Property Value As String

        Public Sub New(value As String)
            _Value = value
        End Sub

        Private ReadOnly Property BoxedValue As Object Implements IIfcValue.Value
            Get
                Return Value
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Value
        End Function

        Public Shared Widening Operator CType(label As IfcLabel) As String
            Return label.Value
        End Operator
    End Structure

    Public Structure IfcIdentifier
        Public ReadOnly Property Value As String

        Public Sub New(value As String)
            _Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Value
        End Function
    End Structure

    Public Structure IfcGloballyUniqueId
        Public ReadOnly Property Value As String

        Public Sub New(value As String)
            _Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Value
        End Function

        Public Shared Widening Operator CType(id As IfcGloballyUniqueId) As String
            Return id.Value
        End Operator
    End Structure

    Public Structure IfcLengthMeasure
        Implements IIfcValue
        Public ReadOnly Property Value As Double

        Public Sub New(value As Double)
            _Value = value
        End Sub

        Private ReadOnly Property BoxedValue As Object Implements IIfcValue.Value
            Get
                Return Value
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return Value.ToString()
        End Function

        Public Shared Widening Operator CType(length As IfcLengthMeasure) As Double
            Return length.Value
        End Operator
    End Structure

    ''' <summary>
    ''' Unlike xBIM, where a positive length can serve as a property value, this stub does not
    ''' implement IIfcValue.
    ''' </summary>
    Public Structure IfcPositiveLengthMeasure
        Public ReadOnly Property Value As Double

        Public Sub New(value As Double)
            _Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Value.ToString()
        End Function

        ''' <summary>
        ''' Widens to String through ToString in this stub, whereas xBIM converts
        ''' IfcPositiveLengthMeasure implicitly to Double.
        ''' </summary>
        Public Shared Widening Operator CType(length As IfcPositiveLengthMeasure) As String
            Return length.ToString()
        End Operator
    End Structure

    Public Structure IfcReal
        Public ReadOnly Property Value As Double

        Public Sub New(value As Double)
            _Value = value
        End Sub

        Public Overrides Function ToString() As String
            Return Value.ToString()
        End Function

        Public Shared Widening Operator CType(real As IfcReal) As Double
            Return real.Value
        End Operator
    End Structure
End Namespace
