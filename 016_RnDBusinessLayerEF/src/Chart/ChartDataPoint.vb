' Creates and updates the datapoints that link a chart to one sample parameter measurement, keyed
' by chart, datapoint sequence and measurement sequence. Create rejects an existing key, loads the
' chart, and copies the parameter's keys and values into a new entity. It derives the X value by
' evaluating the chart type's X label as a substitution template, then hands the entity to
' CreateInternal, which adds it, logs an event and maps it back to a DTO. UpdateChartDataPoint
' copies the display, SQC, spec and rule fields onto a found datapoint. The Sample, TimeZone and
' SubstitutionSyntax helpers are built on first use from the same session.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.EF.SubstitutionSyntax
Imports RnD.BusinessLayer.EF.Timezone
Imports RnD.BusinessLayer.Interfaces.Chart
Imports RnD.BusinessLayer.Interfaces.ContextProvider
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.MultiTimezone.NodaTime
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Model
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.SubstitutionSyntax
Imports System.Data.Entity


Namespace Chart
Public Class ChartDataPoint
    Inherits BusinessObject
    Implements IChartDataPoint

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="aSession"></param>
    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

    ''' <summary> Creates a new Chart parameter datapoint object. </summary>
    ''' <param name="aChartId">The Chart code.</param>
    ''' <param name="aDatapointSequence">The datapoint_seq.</param>
    ''' <param name="aMeasurementSequence">The measure_seq.</param>
    ''' <param name="aParameterDto">ParameterHeaderDTO containing all non-value data.</param>
    ''' <returns>Dto to the created datapoint object.</returns>
    ''' <remarks>CHFSD018</remarks>
    <ChartLicense>
    Friend Function Create(ByVal aChartId As Decimal, ByVal aDatapointSequence As Decimal, ByVal aMeasurementSequence As Decimal, ByVal aParameterDto As ParameterHeaderDTO) As ChartDataPointParameterDTO Implements IChartDataPoint.Create

        ' The duplicate check runs before the chart lookup, so an existing key is reported even
        ' when the chart itself is missing.
        If Session.Context.RndvChDpPa.FindFast(Session.Context, aChartId, aDatapointSequence, aMeasurementSequence) IsNot Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("DataPointExists"), aChartId, aDatapointSequence, aMeasurementSequence))
        End If

        Dim lCh = Session.Context.RndvCh.FindFast(Session.Context, aChartId)

        If lCh Is Nothing Then
            ' The translated message is used as is; String.Format gets no arguments to insert
            ' here.
            Throw New BusinessException(String.Format(GetTranslatedException("DataPointCreateFailed")))
        End If

        Dim lNewChartDataPoint = New RndvChDpPa
        lNewChartDataPoint.CH = aChartId
        lNewChartDataPoint.DATAPOINT_SEQ = aDatapointSequence
        lNewChartDataPoint.MEASURE_SEQ = aMeasurementSequence
        ' Each key comes from a nullable DTO property read through .Value, so a missing sample,
        ' group, node or parameter throws InvalidOperationException before anything is added.
        lNewChartDataPoint.SC = aParameterDto.SampleId.Value
        lNewChartDataPoint.PG = aParameterDto.ParameterGroup.Value
        lNewChartDataPoint.PGNODE = aParameterDto.ParameterGroupNode.Value
        lNewChartDataPoint.PA = aParameterDto.Parameter.Value
        lNewChartDataPoint.PANODE = aParameterDto.ParameterNode.Value
        lNewChartDataPoint.DATAPOINT_VALUE_F = aParameterDto.ValueF
        lNewChartDataPoint.DATAPOINT_VALUE_S = aParameterDto.ValueS

        'evaluate x_value substitution template, there is no _s value so it must be supplied from x_lable
        Dim lXLabel = (From lCy In Session.Context.RndvCy Where lCy.CY = lCh.CY AndAlso lCy.VERSION = lCh.CY_VERSION Select lCy.X_LABEL).FirstOrDefault()
        ' The label comes from the chart type row matching both the chart's CY and CY_VERSION. If
        ' no row matches, FirstOrDefault yields Nothing and the evaluator returns an empty string.
        lNewChartDataPoint.X_VALUE_S = EvaluateSubstitutionTemplate(lXLabel, aParameterDto)

        'try parse substitution result into date, if ok then store as x_value_D
        Dim lTryParseDate As DateTime
        ' TryParse uses the current culture. An empty or plain-text X value, for example a sample
        ' name, fails to parse.
        If DateTime.TryParse(lNewChartDataPoint.X_VALUE_S, lTryParseDate) Then
            lNewChartDataPoint.X_VALUE_D = lTryParseDate
        Else
            ' When parsing fails, the date X value falls back to the current time in the client's
            ' time zone, so X_VALUE_D is always filled.
            lNewChartDataPoint.X_VALUE_D = TimeZone.ClientTimeZoneNow()
        End If

        lNewChartDataPoint.ACTIVE = NullableBool.True

        ' The other entity fields are left at their defaults; only the keys, values, X values and
        ' ACTIVE are set here.
        Return CreateInternal(lNewChartDataPoint)
    End Function

    ''' <summary>
    ''' Writes the values of a datapoint (chart, datapoint sequence and measurement sequence of the
    ''' new DTO) onto the stored one; its keys and sample parameter stay. Nothing is written when
    ''' the new DTO does not differ from the old one.
    ''' </summary>
    <ChartLicense>
    Public Sub UpdateChartDataPoint(ByVal aNewChartDataPointParameter As ChartDataPointParameterDTO, ByVal aOldChartDataPointParameter As ChartDataPointParameterDTO) Implements IChartDataPoint.UpdateChartDataPoint
        ' The lookup uses the new DTO's keys, so a key change between old and new DTO targets the
        ' record named by the new DTO.
        Dim lChDpPa = Session.Context.RndvChDpPa.FindFast(Session.Context, aNewChartDataPointParameter.Chart, aNewChartDataPointParameter.DatapointSequence, aNewChartDataPointParameter.MeasurementSequence)
        If lChDpPa Is Nothing Then
            Throw New BusinessException(String.Format("Datapoint '{1}' (measurement '{2}') of chart '{0}' was not found!", aNewChartDataPointParameter.Chart, aNewChartDataPointParameter.DatapointSequence, aNewChartDataPointParameter.MeasurementSequence))
        End If

        Dim lCompareLogic = Utilities.CompareObjectsUtils.GetObjectComparer(GetType(ChartDataPointParameterDTO))
        ' When no old DTO is passed, the comparison is skipped and every field below is written.
        If aOldChartDataPointParameter IsNot Nothing AndAlso Not lCompareLogic.Compare(aNewChartDataPointParameter, aOldChartDataPointParameter).Differences.Any() Then Exit Sub

        ' The assignments change the entity returned by FindFast; this method itself calls no
        ' save.
        With aNewChartDataPointParameter
            lChDpPa.X_VALUE_F = .XValueF
            lChDpPa.X_VALUE_S = .XValueS
            lChDpPa.X_VALUE_D = .XValueD
            lChDpPa.DATAPOINT_VALUE_F = .DataPointValueF
            lChDpPa.DATAPOINT_VALUE_S = .DataPointValueS
            lChDpPa.DATAPOINT_LABEL = .DataPointLabel
            lChDpPa.DATAPOINT_MARKER = .DataPointMarker
            lChDpPa.DATAPOINT_COLOUR = .DataPointColor
            lChDpPa.Z_VALUE_F = .ZValueF
            lChDpPa.Z_VALUE_S = .ZValueS
            lChDpPa.DATAPOINT_RANGE = .DataPointRange
            lChDpPa.SQC_AVG = .SqcAverage
            lChDpPa.SQC_AVG_RANGE = .SqcAverageRange
            lChDpPa.SQC_STD_DEV = .SqcStandardDeviation
            lChDpPa.SQC_STD_DEV_RANGE = .SqcStandardDeviationRange
            lChDpPa.SPEC1 = .Spec1
            lChDpPa.SPEC2 = .Spec2
            lChDpPa.SPEC3 = .Spec3
            lChDpPa.SPEC4 = .Spec4
            lChDpPa.SPEC5 = .Spec5
            lChDpPa.SPEC6 = .Spec6
            lChDpPa.SPEC7 = .Spec7
            lChDpPa.SPEC8 = .Spec8
            lChDpPa.SPEC9 = .Spec9
            lChDpPa.SPEC10 = .Spec10
            lChDpPa.SPEC11 = .Spec11
            lChDpPa.SPEC12 = .Spec12
            lChDpPa.SPEC13 = .Spec13
            lChDpPa.SPEC14 = .Spec14
            lChDpPa.SPEC15 = .Spec15
            lChDpPa.RULE1_VIOLATED = .Rule1Violated
            lChDpPa.RULE2_VIOLATED = .Rule2Violated
            lChDpPa.RULE3_VIOLATED = .Rule3Violated
            lChDpPa.RULE4_VIOLATED = .Rule4Violated
            lChDpPa.RULE5_VIOLATED = .Rule5Violated
            lChDpPa.RULE6_VIOLATED = .Rule6Violated
            lChDpPa.RULE7_VIOLATED = .Rule7Violated
            lChDpPa.ACTIVE = .Active
            lChDpPa.SQC_MIN = .SqcMin
            lChDpPa.SQC_MAX = .SqcMax
        End With
    End Sub


    ''' <summary>
    ''' create DP object in database on the correct level
    ''' </summary>
    ''' <param name="aChDpPa"></param> 
    ''' <returns>ChartDataPointParameterDTO with data of dp</returns>
    ''' <remarks>CHFSD019</remarks>
    <ChartLicense>
    Private Function CreateInternal(ByVal aChDpPa As RndvChDpPa) As ChartDataPointParameterDTO
        ' The entity is added through the session context before the event is written, so both go
        ' to the same context.
        Session.Context.RndvChDpPa.AddFast(Session.Context, aChDpPa)
        ' The event's primary key lists all three key columns of the datapoint, in key order.
        Dim lPrimKeys As New List(Of PrimaryKey)
        lPrimKeys.Add(New PrimaryKey() With {.Name = "CH", .Value = aChDpPa.CH})
        lPrimKeys.Add(New PrimaryKey() With {.Name = "DATAPOINT_SEQ", .Value = aChDpPa.DATAPOINT_SEQ})
        lPrimKeys.Add(New PrimaryKey() With {.Name = "MEASURE_SEQ", .Value = aChDpPa.MEASURE_SEQ})
        ' The extra event info repeats the two sequences because the event's object id below is
        ' only the chart id.
        Dim lAddInfo() As CustomKeyValuePair(Of String, Object) = {New CustomKeyValuePair(Of String, Object)("DATAPOINT_SEQ", aChDpPa.DATAPOINT_SEQ), New CustomKeyValuePair(Of String, Object)("MEASURE_SEQ", aChDpPa.MEASURE_SEQ)}
        ' The event is filed as a DataPoint object under the chart with type
        ' ChartDatapointAssigned.
        InsertEvent(lPrimKeys, ObjectType.DataPoint, aChDpPa.CH, EventType.ChartDatapointAssigned, lAddInfo)
        Dim lNewDto As New ChartDataPointParameterDTO
        ' The DTO is mapped from the entity after it is added, so the caller gets the derived X
        ' values and ACTIVE flag as stored on it.
        CustomMapper.Map(aChDpPa, lNewDto)
        Return lNewDto
    End Function

    ''' <summary>
    ''' Evaluates substitution template
    ''' </summary>
    ''' <param name="aTemplate">template string</param>
    ''' <param name="aParameter">parameter</param>
    ''' <returns>evaluated substitution template</returns>
    <ChartLicense>
    Private Function EvaluateSubstitutionTemplate(ByVal aTemplate As String, aParameter As ParameterHeaderDTO) As String
        ' An empty string is the result for a Nothing template; an empty template still goes
        ' through substitution.
        Dim lResult As String = String.Empty
        If aTemplate IsNot Nothing Then
            Dim lContext = New SubstitutionEvaluationContext(Session.CustomizationObjectFactory)
            lContext.ContextProviderFactory = New SubstitutionContextFactory()
            Dim lParameter As New ParameterFullDTO()
            ' The header DTO is mapped into a full DTO because the evaluation context takes full
            ' parameter and sample objects.
            AutoMapper.Mapper.Map(aParameter, lParameter)
            Dim lSample As New SampleFullDTO
            ' The sample header is loaded through the lazy Sample helper using the parameter's own
            ' sample id.
            AutoMapper.Mapper.Map(Sample.GetHeader(aParameter.SampleId), lSample)
            lContext.Parameter = lParameter
            lContext.Sample = lSample

            ' The template is resolved against the parameter and sample set on the context just
            ' above.
            lResult = SubstitutionSyntax.Substitute(aTemplate, lContext)
        End If

        Return lResult
    End Function

#Region "Helper objects"

    ''' <summary>
    ''' Each helper field below stays Nothing until its property is first read, then keeps the one
    ''' instance built on this object's session.
    ''' </summary>
    Private mSample As Sample.Sample
    Private ReadOnly Property Sample As Sample.Sample
        Get
            If mSample Is Nothing Then
                mSample = New Sample.Sample(Session)
            End If
            Return mSample
        End Get
    End Property

    ''' <summary>
    ''' Used only when the X value does not parse as a date, so Create may never build it.
    ''' </summary>
    Private mTimeZone As Timezone.TimeZone
    Private ReadOnly Property TimeZone As Timezone.TimeZone
        Get
            If mTimeZone Is Nothing Then
                mTimeZone = New Timezone.TimeZone(Session)
            End If
            Return mTimeZone
        End Get
    End Property

    ''' <summary>
    ''' Built on the same session as this object and reused for every template evaluated by this
    ''' instance.
    ''' </summary>
    Private mSubstitutionSyntax As SubstitutionSyntax.SubstitutionSyntax
    Private ReadOnly Property SubstitutionSyntax As SubstitutionSyntax.SubstitutionSyntax
        Get
            If mSubstitutionSyntax Is Nothing Then
                mSubstitutionSyntax = New SubstitutionSyntax.SubstitutionSyntax(Session)
            End If
            Return mSubstitutionSyntax
        End Get
    End Property

#End Region

End Class
End Namespace
