' Presents an information field as a calculation variable cell. It reads either InfoFieldValueF as
' a number or InfoFieldValue as text from the wrapped InfoFieldDTO. GetValue picks between them by
' classifying the DTO's Format through the injected ICellValueTypeGetter, while the StringValue
' and FloatValue properties read one form directly. The same DTO supplies the Id and is returned
' by GetCellDTO. Most members are Overridable and the state is Protected, so a subclass can add
' indexing or other properties.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces

Namespace Calculation
    Public Class VariableInfoFieldEvaluator
        Implements IVariableCell

        Protected InternalDto As InfoFieldDTO
        Protected mCellValueTypeGetter As ICellValueTypeGetter

        Public Sub New(aInfoField As InfoFieldDTO, aCellValueTypeGetter As ICellValueTypeGetter)
            Me.InternalDto = aInfoField
            Me.mCellValueTypeGetter = aCellValueTypeGetter
        End Sub

        ''' <summary>
        ''' Recomputed on each read, so a change to the DTO's Format changes how GetValue treats the
        ''' field.
        ''' </summary>
        Protected ReadOnly Property CellValueType As CellValueType
            Get
                Return mCellValueTypeGetter.GetCellValueType(InternalDto.Format)
            End Get
        End Property

        Public ReadOnly Property Id As String Implements IVariableEvaluatorBase.Id
            Get
                Return InternalDto.Identifier
            End Get
        End Property

        Public Overridable Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
            Throw New NoIndexOperatorException()
        End Function

        ''' <summary>
        ''' Property lookup is independent of Format, so FloatValue can be asked of a text-formatted
        ''' field and StringValue of a numeric one.
        ''' </summary>
        Public Overridable Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
            Select Case aProperty
                Case "StringValue"
                    Return New PrimitiveCellEvaluator(GetStringValue)
                Case "FloatValue"
                    Return New PrimitiveCellEvaluator(GetNumericValue)
                Case Else
                    Throw New NoSpecificPropertyException(aProperty)
            End Select
        End Function

        Public Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
            Throw New NoSpecificPropertyException(aProperty)
        End Function

        ''' <summary>
        ''' Numeric reads the float field and Text the string field. Any other classification throws
        ''' InvalidVariableValueTypeException instead of guessing.
        ''' </summary>
        Public Overridable Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
            Select Case Me.CellValueType
                Case CellValueType.Numeric
                    Return GetNumericValue()
                Case CellValueType.Text
                    Return GetStringValue()
                Case Else
                    Throw New InvalidVariableValueTypeException()
            End Select
        End Function

        Private Function GetNumericValue() As IValueType
            Dim lValue As Double? = InternalDto.InfoFieldValueF
            ' A null value becomes EmptyValue.Instance. A present value is passed to NumericValue
            ' as is, without the Convert.ToDecimal step that SpecPropertyEvaluator uses.
            If lValue.HasValue Then
                Return New NumericValue(lValue)
            Else
                Return EmptyValue.Instance
            End If
        End Function

        Private Function GetStringValue() As IValueType
            Dim lValue As String = InternalDto.InfoFieldValue
            ' Null and empty text both map to EmptyValue.Instance.
            If String.IsNullOrEmpty(lValue) Then
                Return EmptyValue.Instance
            Else
                Return New StringValue(lValue)
            End If
        End Function

        Public Function GetCellDTO() As BaseDTO Implements IHasDTO.GetCellDTO
            Return Me.InternalDto
        End Function

        Public ReadOnly Property ObjectType As CalculationObject Implements IVariableEvaluatorBase.ObjectType
            Get
                Return CalculationObject.InfoField
            End Get
        End Property
    End Class


End Namespace
