' Wraps a method cell DTO so formulas can read it as a variable: its overall value, its
' StringValue, FloatValue and RawValue properties, and its cell Id. GetValue chooses numeric or
' text by the value type that the injected getter derives from the DTO's Format, and missing
' fields map to EmptyValue rather than null. Indexing and string-property access are not supported
' and throw. Derived evaluators override GetValue and GetProperty to gate these reads on
' calculation state.
Imports RnD.BusinessLayer.EF.MeasurementRanges
Imports RnD.Common.Model
Imports RnD.BusinessLayer.EF.MethodDefinition
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.Common.Globalization

Namespace Calculation

    Public Class MethodCellEvaluator
        Implements IVariableCell

        Protected mMethodCell As MethodCellHeaderDTO
        Protected mCellValueTypeGetter As ICellValueTypeGetter

        Public Sub New(aMethodCell As MethodCellHeaderDTO, aCellValueTypeGetter As ICellValueTypeGetter)
            mMethodCell = aMethodCell
            mCellValueTypeGetter = aCellValueTypeGetter
        End Sub

        ''' <summary>
        ''' Recomputed on every access from the DTO's current Format, so a changed Format changes
        ''' what GetValue returns.
        ''' </summary>
        Protected ReadOnly Property CellValueType As CellValueType
            Get
                Return mCellValueTypeGetter.GetCellValueType(mMethodCell.Format)
            End Get
        End Property

        Public ReadOnly Property Id As String Implements IVariableCell.Id
            Get
                Return mMethodCell.Cell
            End Get
        End Property

        ''' <summary>
        ''' Method cells have no elements, so any index access in a formula throws.
        ''' </summary>
        Public Overridable Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableCell.AtIndex
            Throw New NoIndexOperatorException
        End Function

        ''' <summary>
        ''' Property names must match exactly, case included; an unknown name throws
        ''' NoSpecificPropertyException rather than returning an empty value.
        ''' </summary>
        Public Overridable Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableCell.GetProperty
            Select Case aProperty
                Case "StringValue"
                    Return New PrimitiveCellEvaluator(GetStringValue)
                Case "FloatValue"
                    Return New PrimitiveCellEvaluator(GetNumericValue)
                Case "RawValue"
                    Return New PrimitiveCellEvaluator(GetRawValue)
                Case Else
                    Throw New NoSpecificPropertyException(aProperty)
            End Select
        End Function

        Public Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableCell.GetStringProperty
            Throw New NoPropertyOperatorException
        End Function

        ''' <summary>
        ''' Any value type other than Numeric or Text, such as Undefined, throws
        ''' InvalidVariableValueTypeException.
        ''' </summary>
        Public Overridable Function GetValue() As IValueType Implements IVariableCell.GetValue
            Select Case CellValueType
                Case CellValueType.Numeric
                    Return GetNumericValue()
                Case CellValueType.Text
                    Return GetStringValue()
                Case Else
                    Throw New InvalidVariableValueTypeException
            End Select
        End Function

        Private Function GetNumericValue() As IValueType
            ' A missing ValueF becomes EmptyValue, so formulas see an empty value instead of zero.
            If mMethodCell.ValueF IsNot Nothing Then
                Return New NumericValue(mMethodCell.ValueF)
            End If
            Return EmptyValue.Instance
        End Function

        Private Function GetRawValue() As IValueType
            If mMethodCell.Value_R IsNot Nothing Then
                Return New NumericValue(mMethodCell.Value_R)
            End If
            Return EmptyValue.Instance
        End Function

        Private Function GetStringValue() As IValueType
            Dim lStringValue = mMethodCell.ValueS
            ' An empty string is treated the same as a missing one and yields EmptyValue.
            Return If(String.IsNullOrEmpty(lStringValue), EmptyValue.Instance, New StringValue(lStringValue))
        End Function

        ''' <summary>
        ''' Returns the wrapped DTO itself, so changes through the returned object affect this
        ''' evaluator's values.
        ''' </summary>
        Public Function GetCellDTO() As BaseDTO Implements IVariableCell.GetCellDTO
            Return mMethodCell
        End Function

        Public ReadOnly Property ObjectType As CalculationObject Implements IVariableCell.ObjectType
            Get
                Return CalculationObject.MethodCell
            End Get
        End Property
    End Class

End Namespace
