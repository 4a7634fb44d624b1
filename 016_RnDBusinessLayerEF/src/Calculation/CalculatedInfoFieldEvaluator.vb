' Wraps an info field whose value comes from a formula, and tracks whether its calculation has
' resolved, has failed, or may be retried once. While the field is unresolved, GetValue and
' GetProperty return an unresolved marker so that dependent formulas wait for it. Once it has
' failed with no retry pending, they return an empty value instead. The calculation engine reports
' each outcome through SetResult or CalculationFailed. SetResult formats the result into the DTO's
' decimal and string values, and GetNumericValue and GetStringValue read those values back only
' while the field is resolved.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Calculation
    Public Class CalculatedInfoFieldEvaluator
        Inherits VariableInfoFieldEvaluator
        Implements ICalculatedCell

        ''' <summary>
        ''' Used by SetResult to turn a raw result into the decimal and string forms stored on the
        ''' DTO.
        ''' </summary>
        Dim mValueFormatter As RnD.BusinessLayer.Interfaces.Common.IValueFormatter


        Public Sub New(aInfoField As InfoFieldDTO, aValueFormatter As RnD.BusinessLayer.Interfaces.Common.IValueFormatter, aCellValueTypeGetter As ICellValueTypeGetter)
            MyBase.New(aInfoField, aCellValueTypeGetter)
            ' A new field starts neither resolved nor failed, so readers see UnresolvedValue until
            ' the engine reports an outcome.
            Resolved = False
            Failed = False
            FailedAfterRecalculate = False
            mValueFormatter = aValueFormatter
        End Sub

        Public Overrides Function GetProperty(aProperty As String) As IVariableEvaluator
            If Resolved Then
                Return MyBase.GetProperty(aProperty)
            Else
                ' A failure with no retry pending yields an empty evaluator rather than an
                ' unresolved one, so dependents go on and treat this field as empty instead of
                ' waiting for it.
                If Failed AndAlso Not RecalculationNeeded Then
                    Return New EmptyEvaluator(Of EmptyValue)()
                Else
                    Return New EmptyEvaluator(Of UnresolvedValue)()
                End If
            End If
        End Function

        Public Overrides Function GetValue() As IValueType
            If Resolved Then
                Return MyBase.GetValue
            Else
                If Failed AndAlso Not RecalculationNeeded Then
                    Return EmptyValue.Instance
                Else
                    Return UnresolvedValue.Instance
                End If
            End If
        End Function

        Public Overloads ReadOnly Property Formula As String Implements ICalculatedCell.Formula
            Get
                Return InternalDto.CalculationFormula
            End Get
        End Property

        Public Property [Resolved] As Boolean Implements ICanBeCalculated.Resolved

        Public Property [Failed] As Boolean Implements ICanBeCalculated.Failed

        ''' <summary>
        ''' Only CalculationFailed sets this flag; it limits the retry that RecalculationNeeded
        ''' allows to a single attempt.
        ''' </summary>
        Private Property FailedAfterRecalculate As Boolean Implements ICanBeCalculated.FailedAfterRecalculate

        Public ReadOnly Property RecalculationNeeded As Boolean Implements ICanBeCalculated.RecalculationNeeded
            Get
                ' A retry is allowed only for an unresolved, failed field whose formula contains
                ' isnull in any letter case and that has not already failed after a retry.
                ' Example: "IsNull(A)" fails once, giving Failed True and FailedAfterRecalculate
                ' False, so this is True; a second failure sets FailedAfterRecalculate, so this
                ' turns False.
                Return Not Resolved AndAlso Failed AndAlso Not FailedAfterRecalculate AndAlso Not String.IsNullOrEmpty(Formula) AndAlso Formula.ToLower.Contains("isnull")
            End Get
        End Property

        Public Sub CalculationFailed() Implements ICanBeCalculated.CalculationFailed
            Resolved = False
            ' This check runs before Failed is set. On a first failure Failed is still False, so
            ' the flag stays clear. On a second failure of an isnull formula, Failed is already
            ' True, so the flag is set and retries end.
            If RecalculationNeeded Then
                FailedAfterRecalculate = True
            End If
            Failed = True
            ' Both DTO values are cleared so that no earlier result survives the failure.
            InternalDto.InfoFieldValueF = Nothing
            InternalDto.InfoFieldValue = Nothing
        End Sub

        Public Overloads Sub SetResult(aResult As IValueType) Implements ICanBeCalculated.SetResult
            ' Resolved is set first because the branches below may call CalculationFailed, which
            ' resets it to False; the check at the end relies on that.
            Resolved = True

            ' A cell type other than Numeric or Text matches no case, so nothing is stored, yet
            ' the field still counts as resolved.
            Select Case CellValueType
                Case CellValueType.Numeric
                    ' A numeric cell accepts only numeric or decimal results; any other result
                    ' type counts as a failure.
                    If aResult.ValueType = ValueTypes.NumericValue OrElse aResult.ValueType = ValueTypes.DecimalValue Then
                        ' The value is read with the invariant culture and then passed to the
                        ' formatter as Decimal, with no text argument.
                        Dim lDoubleValue = Convert.ToDouble(aResult.GetValue(), Globalization.CultureInfo.InvariantCulture)
                        Dim lFormattedValue = mValueFormatter.FormatResult(CDec(lDoubleValue), Nothing, InternalDto.Format)
                        InternalDto.InfoFieldValueF = lFormattedValue.DecimalValue
                        InternalDto.InfoFieldValue = lFormattedValue.StringValue
                    Else
                        CalculationFailed()
                    End If
                Case CellValueType.Text
                    Dim lStringValue As String
                    ' An empty result fails a text cell rather than storing an empty string.
                    If (Not aResult.IsEmpty) Then
                        lStringValue = aResult.GetValue.ToString()
                        Dim lFormattedValue = mValueFormatter.FormatResult(Nothing, lStringValue, InternalDto.Format)
                        InternalDto.InfoFieldValueF = lFormattedValue.DecimalValue
                        InternalDto.InfoFieldValue = lFormattedValue.StringValue
                    Else
                        CalculationFailed()
                    End If
            End Select
            ' Failed is cleared only when no branch above called CalculationFailed.
            If Resolved Then
                Failed = False
            End If
        End Sub

        ''' <summary>
        ''' Returns null both while unresolved and when the DTO holds no decimal value.
        ''' </summary>
        Public Function GetNumericValue() As Decimal? Implements ICalculatedCell.GetNumericValue
            If Resolved Then
                'return the numeric value
                If InternalDto.InfoFieldValueF.HasValue Then
                    Return Convert.ToDecimal(InternalDto.InfoFieldValueF)
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Function

        Public Function GetStringValue() As String Implements ICalculatedCell.GetStringValue
            If Resolved Then
                Return InternalDto.InfoFieldValue
            Else
                Return Nothing
            End If
        End Function

    End Class
End Namespace
