' Adapts a material's calculated parameters to the calculation engine.
' FormulationCalculatedParametersEvaluator is the collection cell: AtIndex finds a per-parameter
' evaluator by index and then by the material's unique ID, and its "All" copy attaches every
' evaluator sharing that index as RelatedEvaluators. FormulationCalculatedParameterEvaluator holds
' one parameter's formula and resolution state. The engine records outcomes through SetResult or
' CalculationFailed, and the resulting flags decide whether GetProperty gives real values, a final
' empty value or an unresolved marker. The same flags decide whether one retry is allowed.
Imports System.Globalization
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Common.Interfaces
Imports PostSharp.Patterns.Diagnostics

Namespace Calculation

    Public Class FormulationCalculatedParameterEvaluator
        Implements IVariableCell, ICalculatedCell

        Private ReadOnly mMaterialDTO As FormulationMaterialDTO
        Private ReadOnly mParameterDTO As FormulationCalculatedParameterDTO
        ''' <summary>
        ''' Holds the preprocessed formula once Formula has been read, and Nothing before that.
        ''' </summary>
        Private mFormula As String = Nothing

        Public Sub New(aMaterial As FormulationMaterialDTO, aParameter As FormulationCalculatedParameterDTO)
            mMaterialDTO = aMaterial
            mParameterDTO = aParameter
            Id = String.Format("Material_{0}.CalculatedParameters[{1}]", mMaterialDTO.MaterialUniqueID, mParameterDTO.ParameterID)
        End Sub

        Public ReadOnly Property ObjectType As CalculationObject Implements IVariableCell.ObjectType
            Get
                Return CalculationObject.FormulationCalculatedParameter
            End Get
        End Property

        Public ReadOnly Property Id As String Implements ICanBeCalculated.Id

        Public ReadOnly Property ParameterId As Decimal
            Get
                Return mParameterDTO.ParameterID
            End Get
        End Property

        Public ReadOnly Property MaterialUniqueId As Decimal
            Get
                Return mMaterialDTO.MaterialUniqueID
            End Get
        End Property

        Public Function GetCellDTO() As BaseDTO Implements IVariableCell.GetCellDTO

            Return mParameterDTO

        End Function

        Public Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableCell.AtIndex

            Throw New NoIndexOperatorException

        End Function

        Public Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableCell.GetProperty

            ' An unresolved parameter reports EmptyValue once it has failed for good with no retry
            ' pending. It reports UnresolvedValue while pending or awaiting its one retry, so
            ' dependent formulas can tell a final blank from a value not yet known.
            If Not Resolved Then

                If Failed AndAlso Not RecalculationNeeded Then

                    Return New EmptyEvaluator(Of EmptyValue)
                End If

                Return New EmptyEvaluator(Of UnresolvedValue)
            End If

            ' When the All path has set RelatedEvaluators, values are withheld while any sibling
            ' is neither resolved nor failed. This evaluator is already resolved at this point, so
            ' it never blocks itself.
            If Not (RelatedEvaluators Is Nothing) AndAlso RelatedEvaluators.Any(Function(aEvaluator)
                                                                                    Return Not aEvaluator.Resolved AndAlso Not aEvaluator.Failed
                                                                                End Function) Then

                Return New EmptyEvaluator(Of UnresolvedValue)
            End If

            ' Unknown property names throw NoSpecificPropertyException rather than yielding an
            ' empty value.
            Select Case aProperty

                Case "ShortDescription"

                    Return New PrimitiveCellEvaluator(New StringValue(mParameterDTO.ShortDescription))

                Case "Unit"

                    Return New PrimitiveCellEvaluator(New StringValue(mParameterDTO.Unit))

                Case "Format"

                    Return New PrimitiveCellEvaluator(New StringValue(mParameterDTO.Format))

                Case "Quantity"

                    Return New PrimitiveCellEvaluator(New NumericValue(mParameterDTO.Quantity))

                Case "ContributedQuantity"

                    Return New PrimitiveCellEvaluator(New NumericValue(mParameterDTO.ContributedQuantity))

                Case "StringValue"

                    Return New PrimitiveCellEvaluator(New StringValue(mParameterDTO.ValueS))

                Case Else

                    Throw New NoSpecificPropertyException(aProperty)

            End Select

        End Function

        Public Function GetValue() As IValueType Implements IVariableCell.GetValue

            Throw New NoTerminalValueException

        End Function

        Public Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableCell.GetStringProperty

            Throw New NoStringPropertyOperatorException

        End Function

        Public ReadOnly Property Formula As String Implements ICalculatedCell.Formula
            Get
                ' The formula is preprocessed against the material on first read and then cached.
                ' An empty result is not cached, so it is recomputed on every read.
                If String.IsNullOrEmpty(mFormula) Then

                    Dim variablePreprocessor = New CalcParamVariablePreprocessor(mMaterialDTO)

                    mFormula = variablePreprocessor.PreprocessFormula(mParameterDTO.CalculationFormula)
                End If

                Return mFormula
            End Get
        End Property

        Public Property Resolved As Boolean = False Implements ICanBeCalculated.Resolved

        Public Property Failed As Boolean Implements ICanBeCalculated.Failed

        Private Property FailedAfterRecalculate As Boolean = False Implements ICanBeCalculated.FailedAfterRecalculate

        Public ReadOnly Property RecalculationNeeded As Boolean Implements ICanBeCalculated.RecalculationNeeded
            Get

                ' A retry is considered only after a failure that was not itself a retry.
                ' FailedAfterRecalculate marks a failed retry, which caps retries at one.
                If Not Resolved AndAlso Failed AndAlso Not FailedAfterRecalculate Then

                    ' A formula containing "isnull" in any letter case qualifies for the retry
                    ' whatever the state of the siblings.
                    If Not String.IsNullOrEmpty(Formula) AndAlso Formula.ToLower().Contains("isnull") Then

                        Return True
                    End If

                    ' Otherwise the retry waits until every related evaluator has settled as
                    ' resolved or failed; this evaluator counts as settled because it has failed.
                    ' With no related evaluators there is no retry.
                    If Not (RelatedEvaluators Is Nothing) Then

                        Return RelatedEvaluators.All(Function(aEvaluator)

                                                         Return aEvaluator.Resolved OrElse aEvaluator.Failed
                                                     End Function)
                    End If

                End If

                Return False
            End Get
        End Property

        Public Property RelatedEvaluators As List(Of FormulationCalculatedParameterEvaluator)

        Function GetStringValue() As String Implements ICalculatedCell.GetStringValue

            Return mParameterDTO.ValueS
        End Function

        Function GetNumericValue() As Decimal? Implements ICalculatedCell.GetNumericValue

            ' Quantity is nullable, and Nothing passes through as Nothing instead of becoming
            ' zero.
            Dim value As Double? = mParameterDTO.Quantity

            If value.HasValue Then

                Return Convert.ToDecimal(mParameterDTO.Quantity, CultureInfo.InvariantCulture)
            End If

            Return Nothing
        End Function

        Sub SetResult(aResult As IValueType) Implements ICalculatedCell.SetResult

            ' Set first so that the Else branch's CalculationFailed can still clear it. Failed is
            ' cleared only at the end, so CalculationFailed still sees an earlier failure.
            Resolved = True

            If (aResult.ValueType = ValueTypes.NumericValue _
                 OrElse aResult.ValueType = ValueTypes.Empty) Then

                ' Rounding to 6 decimal places uses the default Decimal midpoint rule, rounding to
                ' even. For example, 1.23456789 is stored as 1.234568 and 0.0000025 as 0.000002.
                Dim resultValue As Decimal = Convert.ToDecimal(aResult.GetValue(), CultureInfo.InvariantCulture)

                CType(mParameterDTO, FormulationParameterHeaderDTO).Quantity = Convert.ToDouble(Math.Round(resultValue, 6))

            ElseIf aResult.ValueType = ValueTypes.StringValue Then

                Dim resultS As String = aResult.GetValue().ToString()

                mParameterDTO.ValueS = resultS
            Else

                CalculationFailed()
            End If
            If Resolved Then Failed = False

        End Sub

        ''' <summary>
        ''' Trace: on a first failure Failed is still False, so RecalculationNeeded is False and
        ''' only Failed gets set. If the retry condition then holds and the retried calculation
        ''' fails too, RecalculationNeeded is True here, so FailedAfterRecalculate becomes True and
        ''' no further retry is offered. Only this method writes that flag, so it stays set for this
        ''' instance.
        ''' </summary>
        Sub CalculationFailed() Implements ICalculatedCell.CalculationFailed

            Resolved = False

            If RecalculationNeeded Then

                FailedAfterRecalculate = True
            End If

            Failed = True

            ' Every stored output is cleared, so GetNumericValue and GetStringValue return Nothing
            ' after a failure instead of an earlier result.
            CType(mParameterDTO, FormulationParameterHeaderDTO).Quantity = Nothing
            CType(mParameterDTO, FormulationParameterHeaderDTO).ContributedQuantity = Nothing
            mParameterDTO.ValueS = Nothing
        End Sub

    End Class


    ''' <summary>
    ''' Collection cell for the calculated parameters of one material. Its DTO is the material
    ''' itself, and it yields data only through indexing.
    ''' </summary>
    Public Class FormulationCalculatedParametersEvaluator
        Implements IVariableCell

        Private ReadOnly mMaterialDTO As FormulationMaterialDTO
        ''' <summary>
        ''' The outer key is the index passed to AtIndex and the inner key is a material unique ID.
        ''' Every copy made by the All property shares these dictionaries.
        ''' </summary>
        Private ReadOnly mCalculatedParameterEvaluators As Dictionary(Of Decimal, Dictionary(Of Decimal, FormulationCalculatedParameterEvaluator))
        Private ReadOnly mDependsOnAllLevels As Boolean = False

        Public Sub New(aMaterial As FormulationMaterialDTO, aParameterEvaluators As Dictionary(Of Decimal, Dictionary(Of Decimal, FormulationCalculatedParameterEvaluator)), Optional aDependsOnAllLevels As Boolean = False)
            mMaterialDTO = aMaterial
            mCalculatedParameterEvaluators = aParameterEvaluators
            mDependsOnAllLevels = aDependsOnAllLevels

            Id = String.Format("Material_{0}.CalculatedParameters", mMaterialDTO.MaterialUniqueID)
        End Sub

        Public ReadOnly Property ObjectType As CalculationObject Implements IVariableCell.ObjectType

            Get
                Return CalculationObject.FormulationCalculatedParameter
            End Get

        End Property

        Public ReadOnly Property Id As String Implements IVariableCell.Id

        Public Function GetCellDTO() As BaseDTO Implements IVariableCell.GetCellDTO

            Return mMaterialDTO

        End Function


        Public Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableCell.AtIndex

            Dim leveledParameters As Dictionary(Of Decimal, FormulationCalculatedParameterEvaluator) = Nothing
            Dim mCalculatedParameterEvaluator As FormulationCalculatedParameterEvaluator = Nothing

            ' Both lookups must succeed. A missing index, or an index with no entry for this
            ' material, raises IndexNotFoundException.
            If mCalculatedParameterEvaluators.TryGetValue(aIndex, leveledParameters) AndAlso leveledParameters.TryGetValue(mMaterialDTO.MaterialUniqueID, mCalculatedParameterEvaluator) Then

                ' The shared evaluator's RelatedEvaluators is overwritten on every lookup, so it
                ' reflects whichever path, plain or All, reached it last. With All, the list holds
                ' the evaluators for this index across all materials, including this one.
                If mDependsOnAllLevels Then
                    mCalculatedParameterEvaluator.RelatedEvaluators = leveledParameters.Values.ToList()
                Else
                    mCalculatedParameterEvaluator.RelatedEvaluators = Nothing
                End If

                Return mCalculatedParameterEvaluator
            Else

                Throw New IndexNotFoundException(aIndex)
            End If

        End Function

        Public Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableCell.GetProperty

            Select Case aProperty

                Case "All"

                    ' Returns a new instance with the flag set that shares the same dictionaries;
                    ' the current instance is left unchanged.
                    Return New FormulationCalculatedParametersEvaluator(mMaterialDTO, mCalculatedParameterEvaluators, True)

                Case Else

                    Throw New NoSpecificPropertyException(aProperty)

            End Select

        End Function

        Public Function GetValue() As IValueType Implements IVariableCell.GetValue

            Throw New NoTerminalValueException

        End Function

        Public Overridable Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableCell.GetStringProperty

            Throw New NoSpecificPropertyException([aProperty])

        End Function

    End Class

End Namespace
