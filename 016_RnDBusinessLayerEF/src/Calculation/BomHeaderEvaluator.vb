' Exposes four numeric amounts of a bill-of-material header to the formula calculator as read-only
' values. GetProperty maps a fixed name to the matching header amount and wraps it in a new
' primitive evaluator on every call, with no caching. A missing amount becomes the empty value
' rather than an error. Index, string-property and terminal-value access throw.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Calculation
    Public Class BomHeaderEvaluator
        Implements IVariableEvaluator

        Private Bom As BillOfMaterialFullDTO

        Public Sub New(aBom As BillOfMaterialFullDTO)
            Bom = aBom
        End Sub

        Public Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
            Throw New NoIndexOperatorException()
        End Function
        '*****************************************************************************************************************
        '******************** Returns the proper evaluator for the property
        '*****************************************************************************************************************
        Public Function GetProperty(aProperty As String) As IVariableEvaluator _
            Implements IVariableEvaluator.GetProperty

            Dim PropertyAmount As Decimal?
            ' Header fields MinQuantity and MaxQuantity are exposed under the same names a row
            ' uses, MinimumQuantity and MaximumQuantity. BaseQuantity exists only here. Any other
            ' name throws.
            Select Case aProperty
                Case "MinimumQuantity"
                    PropertyAmount = Bom.MinQuantity
                Case "MaximumQuantity"
                    PropertyAmount = Bom.MaxQuantity
                Case "BaseQuantity"
                    PropertyAmount = Bom.BaseQuantity
                Case "ConversionFactor"
                    PropertyAmount = Bom.ConversionFactor
                Case Else
                    Throw New NoSpecificPropertyException(aProperty)
            End Select
            ' For example, a BaseQuantity of 100 yields NumericValue(100), while a BaseQuantity of
            ' Nothing yields EmptyValue.Instance.
            If PropertyAmount.HasValue Then
                Return New PrimitiveCellEvaluator(New NumericValue(PropertyAmount))
            End If
            Return New PrimitiveCellEvaluator(EmptyValue.Instance)
        End Function
        '*****************************************************************************************************************
        '******************** Returns the value of the bom header evaluator. It cannot be evaluated like this
        '*****************************************************************************************************************
        Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
            Throw New NoTerminalValueException()
        End Function

        Public Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator _
            Implements IVariableEvaluator.GetStringProperty
            Throw New NoPropertyOperatorException()
        End Function

        ''' <summary>
        ''' Lets callers tell header evaluators (BomHeader) apart from row evaluators (BomItem).
        ''' </summary>
        Public ReadOnly Property ObjectType As CalculationObject
            Get
                Return CalculationObject.BomHeader
            End Get
        End Property
    End Class

End Namespace
