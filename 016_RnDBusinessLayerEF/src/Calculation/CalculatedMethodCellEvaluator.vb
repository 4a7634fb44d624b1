' Exposes a formula-driven method cell to the calculation engine and records the outcome of
' evaluating its formula in the wrapped DTO's ValueF, ValueS and Value_R fields.
' SetResultWithStringAndRaw converts the evaluator's result by its value type, passes it to the
' value formatter, and HandleFormatResult stores a valid formatted result or calls
' CalculationFailed, which clears all three fields. The Resolved, Failed and
' FailedAfterRecalculate flags decide what other cells see when they read this one: the stored
' value once resolved, UnresolvedValue while evaluation is pending, and EmptyValue once a failure
' is final. Formulas containing "isnull" get one extra attempt after their first failure.
Imports RnD.BusinessLayer.EF.MeasurementRanges
Imports RnD.Common.Model
Imports RnD.BusinessLayer.EF.MethodDefinition
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces
Imports RnD.Common.Globalization

Namespace Calculation

    Partial Public Class CalculatedMethodCellEvaluator
        Inherits MethodCellEvaluator
        Implements ICalculatedMethodCell

        ''' <summary>
        ''' Formatter that turns an evaluation result into the stored values; its
        ''' FormattedValueDTO.IsValid can reject a result and make the cell fail.
        ''' </summary>
        Private mValueFormatter As IOnExpressionEvaluationFinishedHandler

        Private _MeasurementRanges As RnD.BusinessLayer.EF.MeasurementRanges.MeasurementRanges

        Private ReadOnly Property MeasurementRanges As RnD.BusinessLayer.EF.MeasurementRanges.MeasurementRanges
            Get
                Return _MeasurementRanges
            End Get
        End Property

        ''' <summary>
        ''' All flags start False, so the cell reads as unresolved until SetResult or
        ''' CalculationFailed runs.
        ''' </summary>
        Public Sub New(aMethodCell As MethodCellHeaderDTO, mCellValueTypeGetter As ICellValueTypeGetter, aValueFormatter As IOnExpressionEvaluationFinishedHandler)
            MyBase.New(aMethodCell, mCellValueTypeGetter)
            Resolved = False
            Failed = False
            FailedAfterRecalculate = False
            mValueFormatter = aValueFormatter
        End Sub

        Public ReadOnly Property Formula As String Implements ICalculatedMethodCell.Formula
            Get
                Return mMethodCell.CalculationFormula
            End Get
        End Property

        Public Property Resolved As Boolean Implements ICalculatedMethodCell.Resolved

        Public Property Failed As Boolean Implements ICalculatedMethodCell.Failed

        ''' <summary>
        ''' Set when the single retry allowed by RecalculationNeeded also fails; nothing in this
        ''' class clears it, so from then on failures are final.
        ''' </summary>
        Private Property FailedAfterRecalculate As Boolean Implements ICanBeCalculated.FailedAfterRecalculate

        Public ReadOnly Property RecalculationNeeded As Boolean Implements ICalculatedMethodCell.RecalculationNeeded
            Get
                ' Matches "isnull" case-insensitively. Example: a cell with formula "IsNull(A1)"
                ' that failed once and is unresolved returns True; after a second failure
                ' FailedAfterRecalculate is True and this returns False.
                Return Not Resolved AndAlso Failed AndAlso Not FailedAfterRecalculate AndAlso Not String.IsNullOrEmpty(Formula) AndAlso Formula.ToLower.Contains("isnull")
            End Get
        End Property

        ''' <summary>
        ''' RecalculationNeeded is checked before Failed is set, so a first failure only sets Failed
        ''' and a repeat failure of an isnull formula marks the retry as used up.
        ''' </summary>
        Public Sub CalculationFailed() Implements ICalculatedMethodCell.CalculationFailed
            Resolved = False
            If RecalculationNeeded Then
                FailedAfterRecalculate = True
            End If
            Failed = True
            mMethodCell.ValueF = Nothing
            mMethodCell.ValueS = Nothing
            mMethodCell.Value_R = Nothing
        End Sub

        ''' <summary>
        ''' Passes empty string and raw overrides, so only aResult itself is formatted and stored.
        ''' </summary>
        Public Sub SetResult(aResult As IValueType) Implements ICalculatedMethodCell.SetResult
            SetResultWithStringAndRaw(aResult, EmptyValue.Instance, EmptyValue.Instance)
        End Sub

        Public Sub SetResultWithStringAndRaw(aResult As IValueType, aStringValueSet As IValueType, aRawValueSet As IValueType) Implements ICalculatedMethodCell.SetResultWithStringAndRaw
            Dim lStringValue As String
            Dim lRawValue As Decimal?

            ' Set before formatting because HandleFormatResult may still call CalculationFailed
            ' and undo it. Failed is cleared only at the end, so CalculationFailed still sees an
            ' earlier failure.
            Resolved = True

            If aStringValueSet.IsEmpty Then
                lStringValue = Nothing
            Else
                lStringValue = aStringValueSet.GetValue
            End If

            If aRawValueSet.IsEmpty Then
                lRawValue = Nothing
            Else
                ' Parsed with invariant culture through Double, then converted to Decimal; the
                ' Decimal conversion throws OverflowException for values outside Decimal's range.
                Dim cetValue = Convert.ToDouble(aRawValueSet.GetValue, System.Globalization.CultureInfo.InvariantCulture)
                lRawValue = New Decimal?(CType(cetValue, Decimal))
            End If

            ' Both numeric result kinds are formatted with a decimal value alongside any string
            ' and raw overrides.
            If aResult.ValueType = ValueTypes.DecimalValue Or aResult.ValueType = ValueTypes.NumericValue Then
                Dim lNumericValue As Decimal?
                If aResult.ValueType = ValueTypes.DecimalValue Then
                    Dim doubleValue = Convert.ToDouble(aResult.GetValue, System.Globalization.CultureInfo.InvariantCulture)
                    lNumericValue = New Decimal?(CType(doubleValue, Decimal))
                Else
                    lNumericValue = Convert.ToDecimal(aResult.GetValue, System.Globalization.CultureInfo.InvariantCulture)
                End If
                HandleFormatResult(mValueFormatter.OnExpressionEvaluationFinished(Me, lNumericValue, lStringValue, lRawValue))
            ElseIf aResult.ValueType = ValueTypes.BooleanValue Then
                ' Booleans are passed as 1 or 0, so they are stored as numeric values.
                Dim lBoolValue As Boolean = aResult.GetValue
                HandleFormatResult(mValueFormatter.OnExpressionEvaluationFinished(
                    Me,
                    If(lBoolValue, Decimal.One, Decimal.Zero),
                    lStringValue,
                    lRawValue
                ))
            ElseIf CellValueType = CellValueType.Undefined Then
                ' A result that is neither numeric nor boolean fails when the cell's Format yields
                ' no value type.
                CalculationFailed()
            Else
                ' An explicit string override wins over the result's own text; an empty result
                ' with no override fails the cell.
                If aStringValueSet.IsEmpty Then
                    If aResult.IsEmpty Then
                        CalculationFailed()
                    Else
                        HandleFormatResult(mValueFormatter.OnExpressionEvaluationFinished(
                            Me,
                            Nothing,
                            aResult.GetValue.ToString,
                            lRawValue
                        ))
                    End If
                Else
                    HandleFormatResult(mValueFormatter.OnExpressionEvaluationFinished(
                        Me,
                        Nothing,
                        lStringValue,
                        lRawValue
                    ))
                End If
            End If
            ' Resolved is still True only if no formatting step called CalculationFailed, so a
            ' rejected result leaves Failed set.
            If Resolved Then Failed = False
        End Sub

        ''' <summary>
        ''' A valid result overwrites all three fields, so any part the formatter left as Nothing
        ''' also clears the stored value.
        ''' </summary>
        Private Sub HandleFormatResult(aFormatResult As FormattedValueDTO)
            If Not aFormatResult.IsValid Then
                CalculationFailed()
                Exit Sub
            End If

            mMethodCell.ValueF = If(aFormatResult.DecimalValue Is Nothing, CType(Nothing, Double?), aFormatResult.DecimalValue)
            mMethodCell.ValueS = aFormatResult.StringValue
            mMethodCell.Value_R = If(aFormatResult.RawValue Is Nothing, CType(Nothing, Double?), aFormatResult.RawValue)
        End Sub

        ''' <summary>
        ''' Before resolution, lookups return placeholders instead of the stored fields: EmptyValue
        ''' once the failure is final, UnresolvedValue while evaluation or a retry is still pending.
        ''' </summary>
        Public Overrides Function GetProperty(aProperty As String) As IVariableEvaluator
            If Resolved Then
                Return MyBase.GetProperty(aProperty)
            End If

            If Failed AndAlso Not RecalculationNeeded Then
                Return New EmptyEvaluator(Of EmptyValue)
            End If

            Return New EmptyEvaluator(Of UnresolvedValue)
        End Function

        ''' <summary>
        ''' Applies the same placeholder rule as GetProperty to the cell's whole value.
        ''' </summary>
        Public Overrides Function GetValue() As IValueType
            If Resolved Then
                Return MyBase.GetValue
            End If

            If Failed AndAlso Not RecalculationNeeded Then
                Return EmptyValue.Instance
            Else
                Return UnresolvedValue.Instance
            End If
        End Function

        ''' <summary>
        ''' Returns Nothing whenever the cell is unresolved, even if ValueF still holds data.
        ''' </summary>
        Public Function GetNumericValue() As Decimal? Implements ICalculatedMethodCell.GetNumericValue
            If Resolved AndAlso mMethodCell.ValueF.HasValue Then
                Return Convert.ToDecimal(mMethodCell.ValueF)
            End If
            Return Nothing
        End Function

        Public Function GetStringValue() As String Implements ICalculatedMethodCell.GetStringValue
            ' Unresolved cells report no string value, whatever ValueS holds.
            Return If(Resolved, mMethodCell.ValueS, Nothing)
        End Function

        Public Function GetRawValue() As Decimal? Implements IHasRawValue.GetRawValue
            ' Like GetNumericValue, reads Value_R only while the cell is resolved.
            If Resolved AndAlso mMethodCell.Value_R.HasValue Then
                Return Convert.ToDecimal(mMethodCell.Value_R)
            End If
            Return Nothing
        End Function

    End Class

End Namespace
