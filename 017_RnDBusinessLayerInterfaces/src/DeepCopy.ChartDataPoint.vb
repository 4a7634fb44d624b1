' Copies a ChartDataPointDTO field by field in two forms: one allocates a new DTO, and the other
' overwrites a target that the caller supplies. Both write the same properties in the same order,
' straight from the source. A property added to the DTO therefore has to be added to both lists,
' or one form will drop it. The overwriting form first runs its optional counter through
' HandleCounter and ShouldBreak, which are shared across the DeepCopy parts. When told to stop, it
' quits with Nothing before touching target.
Partial Public Class DeepCopy

  ''' <summary>
  ''' A Nothing source gives Nothing. Otherwise the new instance holds the source's value in every
  ''' property assigned below, and anything else keeps what the DTO constructor sets.
  ''' </summary>
  Public Shared Function Copy(source As Model.ChartDataPointDTO) As Model.ChartDataPointDTO
    If source Is Nothing Then Return Nothing
    Dim target As New Model.ChartDataPointDTO
    target.Sample = source.Sample
    target.Chart = source.Chart
    target.DatapointSequence = source.DatapointSequence
    target.MeasurementSequence = source.MeasurementSequence
    target.XValueF = source.XValueF
    target.XValueS = source.XValueS
    target.XValueD = source.XValueD
    target.DataPointValueF = source.DataPointValueF
    target.DataPointValueS = source.DataPointValueS
    target.DataPointLabel = source.DataPointLabel
    target.DataPointMarker = source.DataPointMarker
    target.DataPointColor = source.DataPointColor
    target.ZValueF = source.ZValueF
    target.ZValueS = source.ZValueS
    target.DataPointRange = source.DataPointRange
    target.SqcAverage = source.SqcAverage
    target.SqcAverageRange = source.SqcAverageRange
    target.SqcStandardDeviation = source.SqcStandardDeviation
    target.SqcStandardDeviationRange = source.SqcStandardDeviationRange
    target.Spec1 = source.Spec1
    target.Spec2 = source.Spec2
    target.Spec3 = source.Spec3
    target.Spec4 = source.Spec4
    target.Spec5 = source.Spec5
    target.Spec6 = source.Spec6
    target.Spec7 = source.Spec7
    target.Spec8 = source.Spec8
    target.Spec9 = source.Spec9
    target.Spec10 = source.Spec10
    target.Spec11 = source.Spec11
    target.Spec12 = source.Spec12
    target.Spec13 = source.Spec13
    target.Spec14 = source.Spec14
    target.Spec15 = source.Spec15
    ' Rule flags map one to one, so Rule3Violated on the source lands in Rule3Violated on the
    ' copy; none are combined or recomputed.
    target.Rule1Violated = source.Rule1Violated
    target.Rule2Violated = source.Rule2Violated
    target.Rule3Violated = source.Rule3Violated
    target.Rule4Violated = source.Rule4Violated
    target.Rule5Violated = source.Rule5Violated
    target.Rule6Violated = source.Rule6Violated
    target.Rule7Violated = source.Rule7Violated
    target.Active = source.Active
    target.SqcMin = source.SqcMin
    target.SqcMax = source.SqcMax

    Return target
  End Function
  ''' <summary>
  ''' Returns the same instance it was given as target. Omitting counter yields an empty array
  ''' through ParamArray, which HandleCounter then replaces.
  ''' </summary>
  Public Shared Function Copy(source As Model.ChartDataPointDTO, target As Model.ChartDataPointDTO, ParamArray counter() As Integer) As Model.ChartDataPointDTO
    counter = HandleCounter(counter)
    If ShouldBreak(counter) Then Return Nothing
    ' This test comes after the break test, so HandleCounter runs even for Nothing arguments.
    ' Either way Nothing comes back and target is left untouched, so a caller cannot tell a break
    ' from a null input by the result alone.
    If source Is Nothing OrElse target Is Nothing Then Return Nothing
    target.Sample = source.Sample
    target.Chart = source.Chart
    target.DatapointSequence = source.DatapointSequence
    target.MeasurementSequence = source.MeasurementSequence
    target.XValueF = source.XValueF
    target.XValueS = source.XValueS
    target.XValueD = source.XValueD
    target.DataPointValueF = source.DataPointValueF
    target.DataPointValueS = source.DataPointValueS
    target.DataPointLabel = source.DataPointLabel
    target.DataPointMarker = source.DataPointMarker
    target.DataPointColor = source.DataPointColor
    target.ZValueF = source.ZValueF
    target.ZValueS = source.ZValueS
    target.DataPointRange = source.DataPointRange
    target.SqcAverage = source.SqcAverage
    target.SqcAverageRange = source.SqcAverageRange
    target.SqcStandardDeviation = source.SqcStandardDeviation
    target.SqcStandardDeviationRange = source.SqcStandardDeviationRange
    target.Spec1 = source.Spec1
    target.Spec2 = source.Spec2
    target.Spec3 = source.Spec3
    target.Spec4 = source.Spec4
    target.Spec5 = source.Spec5
    target.Spec6 = source.Spec6
    target.Spec7 = source.Spec7
    target.Spec8 = source.Spec8
    target.Spec9 = source.Spec9
    target.Spec10 = source.Spec10
    target.Spec11 = source.Spec11
    target.Spec12 = source.Spec12
    target.Spec13 = source.Spec13
    target.Spec14 = source.Spec14
    target.Spec15 = source.Spec15
    target.Rule1Violated = source.Rule1Violated
    target.Rule2Violated = source.Rule2Violated
    target.Rule3Violated = source.Rule3Violated
    target.Rule4Violated = source.Rule4Violated
    target.Rule5Violated = source.Rule5Violated
    target.Rule6Violated = source.Rule6Violated
    target.Rule7Violated = source.Rule7Violated
    target.Active = source.Active
    target.SqcMin = source.SqcMin
    target.SqcMax = source.SqcMax

    Return target
  End Function

End Class
