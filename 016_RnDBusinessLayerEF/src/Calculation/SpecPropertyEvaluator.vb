' Exposes one limit, target or deviation of a parameter specification to the calculation
' evaluator, either as a number or as text. Each accepted name maps to a nullable Double field and
' to a separate String-prefixed field on ParameterPPSGFullDTO. GetValue asks the injected
' ICellValueTypeGetter to classify the spec's own Format and then reads the matching field. The
' FloatValue and StringValue properties let a formula pick either form explicitly. An unknown
' property name is detected only when a value is read, not at construction.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Calculation
    Public Class SpecPropertyEvaluator
        Implements IVariableEvaluator
        Implements IHasFormat

        Private mPropertyName As String
        Private mParameterSpec As ParameterPPSGFullDTO
        Private mCellValueTypeGetter As ICellValueTypeGetter

        Public Sub New(aPropertyName As String, aParameterSpec As ParameterPPSGFullDTO, aCellValueTypeGetter As ICellValueTypeGetter)
            Me.mPropertyName = aPropertyName
            Me.mParameterSpec = aParameterSpec
            Me.mCellValueTypeGetter = aCellValueTypeGetter
        End Sub

        Public Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
            Throw New NoIndexOperatorException()
        End Function

        ''' <summary>
        ''' FloatValue and StringValue bypass the Format-based choice made in GetValue. Each builds
        ''' a PrimitiveCellEvaluator from the value read at this call.
        ''' </summary>
        Public Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
            Select Case aProperty
                Case "FloatValue"
                    Return New PrimitiveCellEvaluator(GetNumericValue)
                Case "StringValue"
                    Return New PrimitiveCellEvaluator(GetStringValue)
                Case Else
                    Throw New NoSpecificPropertyException(aProperty)
            End Select
        End Function

        Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
            ' The spec's Format decides the default form. For example, if the getter classifies it
            ' as Numeric, a HighLimit of 5.5 yields a NumericValue of 5.5 whatever StringHighLimit
            ' holds. Any classification other than Numeric or Text throws
            ' InvalidVariableValueTypeException.
            Select Case Me.mCellValueTypeGetter.GetCellValueType(Me.Format)
                Case CellValueType.Numeric
                    Return GetNumericValue()
                Case CellValueType.Text
                    Return GetStringValue()
                Case Else
                    Throw New InvalidVariableValueTypeException()
            End Select
        End Function

        Private Function GetNumericValue() As IValueType
            Dim lSpecValue As Double?

            ' These seven names are the only accepted ones, and GetStringValue repeats the same
            ' list. A name added to one branch but not the other works in one form and throws in
            ' the other.
            Select Case Me.mPropertyName
                Case "HighLimit"
                    lSpecValue = mParameterSpec.HighLimit
                Case "LowLimit"
                    lSpecValue = mParameterSpec.LowLimit
                Case "Target"
                    lSpecValue = mParameterSpec.Target
                Case "LowSpec"
                    lSpecValue = mParameterSpec.LowSpec
                Case "HighSpec"
                    lSpecValue = mParameterSpec.HighSpec
                Case "HighDeviation"
                    lSpecValue = mParameterSpec.HighDeviation
                Case "LowDeviation"
                    lSpecValue = mParameterSpec.LowDeviation
                Case Else
                    Throw New NoSpecificPropertyException(Me.mPropertyName)
            End Select

            ' A null field becomes EmptyValue.Instance rather than zero. A present value goes
            ' through Convert.ToDecimal, which throws OverflowException for NaN, infinity or
            ' magnitudes beyond Decimal's range.
            If lSpecValue.HasValue Then
                Return New NumericValue(Convert.ToDecimal(lSpecValue))
            Else
                Return EmptyValue.Instance
            End If
        End Function

        Private Function GetStringValue() As IValueType
            Dim lSpecValue As String

            ' Reads the String-prefixed counterpart of each limit, so the text form is stored
            ' independently of the number and may differ from it.
            Select Case Me.mPropertyName
                Case "HighLimit"
                    lSpecValue = mParameterSpec.StringHighLimit
                Case "LowLimit"
                    lSpecValue = mParameterSpec.StringLowLimit
                Case "Target"
                    lSpecValue = mParameterSpec.StringTarget
                Case "LowSpec"
                    lSpecValue = mParameterSpec.StringLowSpec
                Case "HighSpec"
                    lSpecValue = mParameterSpec.StringHighSpec
                Case "HighDeviation"
                    lSpecValue = mParameterSpec.StringHighDeviation
                Case "LowDeviation"
                    lSpecValue = mParameterSpec.StringLowDeviation
                Case Else
                    Throw New NoSpecificPropertyException(Me.mPropertyName)
            End Select

            ' Null or empty text gives EmptyValue.Instance, the same result as a missing numeric
            ' value.
            If String.IsNullOrEmpty(lSpecValue) Then
                Return EmptyValue.Instance
            Else
                Return New StringValue(lSpecValue)
            End If
        End Function

        Public Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
            Throw New NoSpecificPropertyException(aProperty)
        End Function

        Public ReadOnly Property ObjectType As CalculationObject
            Get
                Return CalculationObject.ParameterSpecCell
            End Get
        End Property

        ''' <summary>
        ''' Read from the spec on every call, so GetValue's choice between number and text follows
        ''' the DTO's current Format.
        ''' </summary>
        Public ReadOnly Property Format As String Implements IHasFormat.Format
            Get
                Return mParameterSpec.Format
            End Get
        End Property
    End Class
End Namespace
