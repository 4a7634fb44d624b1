' Turns a formula result into one named field of a parameter spec set, and answers lookups for
' that field from other formulas. ParameterSpecEvaluator.AddCalculatedProperty builds it around
' the plain evaluator for the same field and the same spec object. Until it is resolved, lookups
' return unresolved or empty markers; once resolved, they are passed to the wrapped evaluator.
' SetResult checks the result against the cell's value type, formats it and stores both its
' decimal and its string form. CalculationFailed clears both. Resolved, Failed and
' FailedAfterRecalculate together allow one retry for formulas that contain isnull.
Imports System.Text.RegularExpressions
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports PostSharp.Patterns.Diagnostics

Namespace Calculation
Public Class CalculatedParameterSpecCellEvaluator
    Implements ICalculatedCell, IVariableEvaluator

    Private ParameterSpec As ParameterSpecSetDTO
    ''' <summary>
    ''' Name of the spec field that this cell writes. It is one of the CalcConsts.ParamaterSpec
    ''' names, and any other name makes SetProperty do nothing.
    ''' </summary>
    Private PropertyName As String
    Private mFormula As CalculationFormulaDTO
    Private mValueFormater As IValueFormatter
    ''' <summary>
    ''' Plain evaluator for the same field. It supplies the format and serves every read once the
    ''' cell is resolved.
    ''' </summary>
    Private propertyEvaluator As IVariableEvaluator
    Private mInfoFieldDto As InfoFieldFullDTO
    Private mCellValueTypeGetter As ICellValueTypeGetter

#Region "ICalculatedCell Implementation"
    Public ReadOnly Property Formula As String Implements ICalculatedCell.Formula
        Get
            Return mFormula.CalculationFormula
        End Get
    End Property

    Public ReadOnly Property Id As String Implements ICanBeCalculated.Id
        Get
            Return GetParsedFormulaIdentifier()
        End Get
    End Property

    Public Property Resolved As Boolean = False Implements ICalculatedCell.Resolved
    Public Property Failed As Boolean = False Implements ICalculatedCell.Failed
    Private Property FailedAfterRecalculate As Boolean = False Implements ICanBeCalculated.FailedAfterRecalculate

    ''' <summary>
    ''' Grants exactly one retry. Example: for a formula such as IsNull(x), the first failure leaves
    ''' this False during CalculationFailed because Failed is still False, then sets Failed. Now
    ''' this is True. The second failure sets FailedAfterRecalculate, so from then on this is False.
    ''' </summary>
    Public ReadOnly Property RecalculationNeeded As Boolean Implements ICanBeCalculated.RecalculationNeeded
        Get
            Return Not Resolved AndAlso Failed AndAlso Not FailedAfterRecalculate AndAlso Not String.IsNullOrEmpty(Formula) AndAlso Formula.ToLower.Contains("isnull")
        End Get
    End Property

    <Log>
    Public Sub CalculationFailed() Implements ICalculatedCell.CalculationFailed
        Resolved = False
        ' This must be checked before Failed is set below; otherwise the first failure would
        ' already count as the failed retry.
        If RecalculationNeeded Then
            FailedAfterRecalculate = True
        End If
        Failed = True
        ' Clears both the numeric and the string form of the field, so a failed cell leaves no
        ' stale value behind.
        SetProperty(Nothing, Nothing)
    End Sub

#End Region

    Public ReadOnly Property CellValueType As CellValueType
        Get
            Return mCellValueTypeGetter.GetCellValueType(Format)
        End Get
    End Property

    Public ReadOnly Property Format As String
        Get
            ' An evaluator without IHasFormat yields an empty format, which CellValueTypeGetter
            ' maps to Numeric.
            If TypeOf propertyEvaluator Is IHasFormat Then
                Return DirectCast(propertyEvaluator, IHasFormat).Format
            End If
            Return String.Empty
        End Get
    End Property

    <Log>
    Private Sub SetProperty(aValue As Double?, aStringValue As String)
        ' ValueS has only a string form, so the numeric value is dropped for it.
        Select Case PropertyName
            Case "Target"
                ParameterSpec.Target = aValue
                ParameterSpec.StringTarget = aStringValue
            Case "HighLimit"
                ParameterSpec.HighLimit = aValue
                ParameterSpec.StringHighLimit = aStringValue
            Case "LowLimit"
                ParameterSpec.LowLimit = aValue
                ParameterSpec.StringLowLimit = aStringValue
            Case "LowSpec"
                ParameterSpec.LowSpec = aValue
                ParameterSpec.StringLowSpec = aStringValue
            Case "HighSpec"
                ParameterSpec.HighSpec = aValue
                ParameterSpec.StringHighSpec = aStringValue
            Case "HighDeviation"
                ParameterSpec.HighDeviation = aValue
                ParameterSpec.StringHighDeviation = aStringValue
            Case "LowDeviation"
                ParameterSpec.LowDeviation = aValue
                ParameterSpec.StringLowDeviation = aStringValue
            Case "ValueS"
                ParameterSpec.ValueS = aStringValue
        End Select
    End Sub

    <Log>
    Public Sub SetResult(aResult As IValueType) Implements ICalculatedCell.SetResult
        Dim lFormatted As FormattedValueDTO
        ' A numeric cell that receives a non-numeric result and a text cell that receives an empty
        ' result both fail without throwing. Only an unknown cell type throws.
        Select Case CellValueType
            Case Calculation.CellValueType.Numeric
                If aResult.ValueType = ValueTypes.NumericValue Then
                    ' The value is converted with the invariant culture, so a string result such
                    ' as "1.5" reads as one and a half whatever the thread culture is.
                    Dim value As Double = Convert.ToDouble(aResult.GetValue(), System.Globalization.CultureInfo.InvariantCulture)
                    Dim lResult As Decimal? = Nothing
                    lResult = value
                    lFormatted = mValueFormater.FormatResult(lResult, Nothing, Format)
                Else
                    CalculationFailed()
                    Exit Sub
                End If
            Case Calculation.CellValueType.Text
                If aResult.IsEmpty Then
                    CalculationFailed()
                    Exit Sub
                Else
                    Dim value As String = aResult.GetValue().ToString
                    lFormatted = mValueFormater.FormatResult(Nothing, value,
                                                             Format)
                End If
            Case Else
                Throw New InvalidVariableValueTypeException()
        End Select
        ' The wrapped evaluator was built over the same spec object, so later reads through it see
        ' the values written here.
        SetProperty(lFormatted.DecimalValue, lFormatted.StringValue)

        Resolved = True
        Failed = False
    End Sub

    <Log>
    Private Function GetParsedFormulaIdentifier() As String
        ' Matches text of the form name['something']. When the identifier has that form, every
        ' quoted copy of the spec's short description is replaced by its sequence number, e.g.
        ' Param['Density'] with ShortDescription Density and Sequence 3 becomes Param[3]. A quoted
        ' text that differs from the short description is left unchanged.
        Dim lRegex = New Regex("(\w|_)+\[\'(.+?)\'\]")
        Dim lResult = mFormula.Identifier
        Dim lMatch = lRegex.Match(lResult)
        If lMatch.Success Then
            lResult = lResult.Replace("'" & ParameterSpec.ShortDescription & "'", ParameterSpec.Sequence.ToString)
        End If
        Return lResult
    End Function

    Public Sub New(lProperty As String, calculationFormula As CalculationFormulaDTO, lParameterSpec As ParameterSpecSetDTO, mValueFormater As IValueFormatter, propertyEvaluator As IVariableEvaluator, aInfoField As InfoFieldFullDTO, aCellValueTypeGetter As ICellValueTypeGetter)
        ParameterSpec = lParameterSpec
        PropertyName = lProperty
        mFormula = calculationFormula
        Me.mValueFormater = mValueFormater
        Me.propertyEvaluator = propertyEvaluator
        mInfoFieldDto = aInfoField
        mCellValueTypeGetter = aCellValueTypeGetter
    End Sub

    <Log>
    Public Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
        ' A failed cell with no retry pending reads as empty. A cell that is not yet calculated,
        ' or that is waiting for its retry, reads as unresolved.
        If Resolved Then
            Return propertyEvaluator.GetProperty(aProperty)
        End If

        If Failed AndAlso Not RecalculationNeeded Then
            Return New EmptyEvaluator(Of EmptyValue)
        End If
        Return New EmptyEvaluator(Of UnresolvedValue)
    End Function

    Public Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
        Throw New NoIndexOperatorException()
    End Function

    <Log>
    Public Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
        Throw New NoSpecificPropertyException(aProperty)
    End Function


    <Log>
    Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
        If Resolved Then
            Return propertyEvaluator.GetValue()
        End If
        If Failed AndAlso Not RecalculationNeeded Then
            Return EmptyValue.Instance
        End If
        Return UnresolvedValue.Instance
    End Function

    <Log>
    Public Function GetNumericValue() As Decimal? Implements ICalculatedCell.GetNumericValue
        ' Reads the FloatValue sub-property of the wrapped evaluator and converts it with the
        ' invariant culture. Before resolution the result is Nothing, not zero.
        If Resolved Then
            Return Convert.ToDecimal(propertyEvaluator.GetProperty("FloatValue").GetValue().GetValue, System.Globalization.CultureInfo.InvariantCulture)
        Else
            Return Nothing
        End If
    End Function

    <Log>
    Public Function GetStringValue() As [String] Implements ICalculatedCell.GetStringValue
        If Resolved Then
            Return propertyEvaluator.GetProperty("StringValue").GetValue.GetValue.ToString
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the info field given at construction, not the parameter spec that is written.
    ''' </summary>
    <Log>
    Public Function GetCellDTO() As BaseDTO Implements ICalculatedCell.GetCellDTO
        Return mInfoFieldDto
    End Function

    Public ReadOnly Property ObjectType As CalculationObject
        Get
            Return CalculationObject.ParameterSpecCell
        End Get
    End Property
End Class
End Namespace
