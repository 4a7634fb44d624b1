' Provides variable evaluators by id for formula evaluation, plus two leaf evaluators that expose
' bill-of-material grid data as numbers. The store never fails a lookup for an unknown id; it
' returns an evaluator of EmptyValue instead. One evaluator parses an attribute's text value, the
' other reads one named quantity field of a BOM item. Neither supports index or property access,
' so formulas can only use them as plain values.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Calculation

Namespace Calculation

    Public Class VariableEvaluatorStore
        Implements IVariableEvaluatorStore

        Private mEvaluators As Dictionary(Of String, IVariableEvaluator)

        Public Sub New(aEvaluators As Dictionary(Of String, IVariableEvaluator))
            mEvaluators = aEvaluators
        End Sub

        Public Function GetEvaluatorFor(aId As String) As IVariableEvaluator Implements IVariableEvaluatorStore.GetEvaluatorFor

            ' An id missing from the dictionary gets a new EmptyEvaluator rather than a
            ' KeyNotFoundException.
            If mEvaluators.ContainsKey(aId) Then
                Return mEvaluators(aId)
            End If

            Return New EmptyEvaluator(Of EmptyValue)()

        End Function

    End Class

    ''' <summary>
    ''' Evaluates one BOM attribute as a number, with its cell value type derived from the
    ''' attribute's Format.
    ''' </summary>
    Public Class BomGridAttributeCellEvaluator
        Implements IVariableEvaluator

        Private mAttributeDTO As AttributeDTO
        Private mCellValueTypeGetter As ICellValueTypeGetter

        Public Sub New(aAttribute As AttributeDTO, aCellValueTypeGetter As ICellValueTypeGetter)

            mAttributeDTO = aAttribute
            mCellValueTypeGetter = aCellValueTypeGetter

        End Sub

        Public ReadOnly Property ObjectType As CalculationObject
            Get
                Return CalculationObject.PrimitiveValue
            End Get
        End Property

        ''' <summary>
        ''' This evaluator is a leaf value, so indexing and both property lookups throw instead of
        ''' returning a nested evaluator.
        ''' </summary>
        Public Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex

            Throw New NoIndexOperatorException

        End Function

        Public Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty

            Throw New NoPropertyOperatorException

        End Function

        Public Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty

            Throw New NoPropertyOperatorException

        End Function

        Public ReadOnly Property CellValueType As CellValueType

            Get
                Return mCellValueTypeGetter.GetCellValueType(mAttributeDTO.Format)
            End Get

        End Property

        Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue

            Dim lValue As Decimal

            ' Only a leading sign and a decimal point are allowed under the invariant culture:
            ' "-12.5" gives -12.5, while "1,000", "1e3" or " 5" fail and yield EmptyValue. The
            ' decimal is then converted to Double, which can lose digits beyond Double precision.
            If Decimal.TryParse(mAttributeDTO.Value, Globalization.NumberStyles.AllowLeadingSign Or Globalization.NumberStyles.AllowDecimalPoint, Globalization.CultureInfo.InvariantCulture, lValue) Then
                Return New NumericValue(Convert.ToDouble(lValue))
            End If

            Return EmptyValue.Instance

        End Function

    End Class

    ''' <summary>
    ''' Evaluates one numeric field of a BOM item, chosen by PropertyName at each GetValue call.
    ''' </summary>
    Public Class BomGridCellEvaluator
        Implements IVariableEvaluator

        Private BomItem As BillOfMaterialItemFullDTO
        Private PropertyName As String

        Public ReadOnly Property ObjectType As CalculationObject
            Get
                Return CalculationObject.PrimitiveValue
            End Get
        End Property

        Public Sub New(aBomItem As BillOfMaterialItemFullDTO, aPropertyName As String)

            BomItem = aBomItem
            PropertyName = aPropertyName

        End Sub

        Public Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex

            Throw New NoIndexOperatorException

        End Function

        Public Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty

            Throw New NoPropertyOperatorException

        End Function

        Public Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty

            Throw New NoPropertyOperatorException

        End Function

        Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue

            Dim lValue = GetPropertyValue()

            ' When the selected field holds no value, the result is EmptyValue rather than zero.
            If lValue IsNot Nothing Then
                Return New NumericValue(Convert.ToDouble(lValue))
            End If

            Return EmptyValue.Instance

        End Function

        ''' <summary>
        ''' PropertyName must match one of the four names produced by NameOf here, such as
        ''' "Quantity"; any other name throws NoSpecificPropertyException.
        ''' </summary>
        Friend Function GetPropertyValue() As Decimal?

            Select Case PropertyName

                Case NameOf(BomItem.Quantity)
                    Return BomItem.Quantity
                Case NameOf(BomItem.MaximumQuantity)
                    Return BomItem.MaximumQuantity
                Case NameOf(BomItem.MinimumQuantity)
                    Return BomItem.MinimumQuantity
                Case NameOf(BomItem.ConversionFactor)
                    Return BomItem.ConversionFactor

            End Select

            Throw New NoSpecificPropertyException(PropertyName)

        End Function

    End Class


End Namespace
