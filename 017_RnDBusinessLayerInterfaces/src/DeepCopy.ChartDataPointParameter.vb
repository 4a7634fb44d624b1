' Copies chart data-point DTOs, which hold sample and chart references, sequence numbers, X,
' data-point and Z values, SQC statistics, fifteen spec slots, seven rule-violation flags and
' parameter identifiers. The one-argument overload fills a new instance. The source/target
' overload first passes counter through HandleCounter and lets ShouldBreak stop the copy, then
' writes onto target. Both overloads assign the same property list in the same order, so a
' property added to the DTO must be added to both to be copied. With Option Strict On, each
' assignment must compile without an implicit narrowing conversion.
Option Explicit On 
Option Strict On

Imports RnD.BusinessLayer.Interfaces.Model

Partial Public Class DeepCopy

    ''' <summary>
    ''' A Nothing source yields Nothing and no instance is created; otherwise each listed property
    ''' is read once from source and set on newTarget.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ChartDataPointParameterDTO) As ChartDataPointParameterDTO
        If source Is Nothing Then Return Nothing
        Dim newTarget As New ChartDataPointParameterDTO

        ' Sample and Chart are assigned directly rather than through a nested Copy call, unlike
        ' AssignedDocument in the competence overloads.
        newTarget.Sample = source.Sample
        newTarget.Chart = source.Chart
        newTarget.DatapointSequence = source.DatapointSequence
        newTarget.MeasurementSequence = source.MeasurementSequence
        newTarget.XValueF = source.XValueF
        newTarget.XValueS = source.XValueS
        newTarget.XValueD = source.XValueD
        newTarget.DataPointValueF = source.DataPointValueF
        newTarget.DataPointValueS = source.DataPointValueS
        newTarget.DataPointLabel = source.DataPointLabel
        newTarget.DataPointMarker = source.DataPointMarker
        newTarget.DataPointColor = source.DataPointColor
        newTarget.ZValueF = source.ZValueF
        newTarget.ZValueS = source.ZValueS
        newTarget.DataPointRange = source.DataPointRange
        newTarget.SqcAverage = source.SqcAverage
        newTarget.SqcAverageRange = source.SqcAverageRange
        newTarget.SqcStandardDeviation = source.SqcStandardDeviation
        newTarget.SqcStandardDeviationRange = source.SqcStandardDeviationRange
        ' The fifteen spec values are copied slot by slot, Spec1 to Spec15; a new slot on the DTO
        ' would need its own line here and in the target overload.
        newTarget.Spec1 = source.Spec1
        newTarget.Spec2 = source.Spec2
        newTarget.Spec3 = source.Spec3
        newTarget.Spec4 = source.Spec4
        newTarget.Spec5 = source.Spec5
        newTarget.Spec6 = source.Spec6
        newTarget.Spec7 = source.Spec7
        newTarget.Spec8 = source.Spec8
        newTarget.Spec9 = source.Spec9
        newTarget.Spec10 = source.Spec10
        newTarget.Spec11 = source.Spec11
        newTarget.Spec12 = source.Spec12
        newTarget.Spec13 = source.Spec13
        newTarget.Spec14 = source.Spec14
        newTarget.Spec15 = source.Spec15
        ' The rule flags follow the same pattern, one assignment per rule number from 1 to 7.
        newTarget.Rule1Violated = source.Rule1Violated
        newTarget.Rule2Violated = source.Rule2Violated
        newTarget.Rule3Violated = source.Rule3Violated
        newTarget.Rule4Violated = source.Rule4Violated
        newTarget.Rule5Violated = source.Rule5Violated
        newTarget.Rule6Violated = source.Rule6Violated
        newTarget.Rule7Violated = source.Rule7Violated
        newTarget.Active = source.Active
        newTarget.SqcMin = source.SqcMin
        newTarget.SqcMax = source.SqcMax
        newTarget.ParameterGroup = source.ParameterGroup
        newTarget.ParameterGroupNode = source.ParameterGroupNode
        newTarget.Parameter = source.Parameter
        newTarget.Version = source.Version
        newTarget.ParameterNode = source.ParameterNode

        Return newTarget
    End Function


    ''' <summary>
    ''' Example: Copy(src, tgt) with no counter passes an empty array to HandleCounter. If
    ''' ShouldBreak then returns False and both objects exist, tgt receives every value below and is
    ''' returned. Copy(src, Nothing) returns Nothing without reading src.
    ''' </summary>
    Public Shared Function Copy(ByVal source As ChartDataPointParameterDTO, ByVal target As ChartDataPointParameterDTO, ByVal ParamArray counter() As Integer) As ChartDataPointParameterDTO
        counter = HandleCounter(counter)
        If ShouldBreak(counter) Then Return Nothing
        If source Is Nothing OrElse target Is Nothing Then Return Nothing

        ' Any property of target not named in this list keeps the value it held before the call.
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
        target.ParameterGroup = source.ParameterGroup
        target.ParameterGroupNode = source.ParameterGroupNode
        target.Parameter = source.Parameter
        target.Version = source.Version
        target.ParameterNode = source.ParameterNode

        Return target
    End Function

End Class
