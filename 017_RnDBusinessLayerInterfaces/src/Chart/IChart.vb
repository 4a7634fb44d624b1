' Declares chart contracts. IChart creates charts for an object that carries a chart assignment,
' reads full charts, and creates, deactivates or deletes data points. Those data points are
' addressed either by chart id plus datapoint sequence or by a sample, parameter-group and
' parameter coordinate. The companion interfaces expose chart access rights, data point headers
' and paged chart lists with counts.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Interfaces

Namespace Chart
    Public Interface IChart
        ''' <summary>
        ''' Works from the assigned object as a whole, whereas DeactivateDataPointsForParameter
        ''' narrows the work to one parameter coordinate.
        ''' </summary>
        Sub DeactivateChartDatapointsAfterReanalysis(aAssignedObject As IEntityWithChartAssignment)

        Function Create(aChartTypeId As Decimal?, aChartTypeVersion As Decimal?, aAssignedObject As IEntityWithChartAssignment, aContextKeyValues As List(Of ContextKeyDTO)) As ChartFullDTO

        Function GetFull(aChartId As Decimal) As ChartFullDTO

        ''' <summary>
        ''' Returns a nullable Boolean, so callers must handle a null outcome as well as True and
        ''' False.
        ''' </summary>
        Function CreateDatapoints(aParameterFullDto As ParameterFullDTO) As Boolean?

        ''' <summary>
        ''' The parameter is identified by five coordinates: sample code, group, group node,
        ''' parameter and parameter node. Data points are not recalculated unless
        ''' aRecalculateDatapoints is passed as True.
        ''' </summary>
        Sub DeactivateDataPointsForParameter(aSampleCode As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal, Optional aRecalculateDatapoints As Boolean = False)

        Sub DeactivateDataPoint(aChartId As Decimal, aDatapointSequence As Decimal)

        ''' <summary>
        ''' Takes the same chart id and datapoint sequence key as DeactivateDataPoint, but is
        ''' declared as a separate delete operation.
        ''' </summary>
        Sub DeleteDataPoint(aChartId As Decimal, aDatapointSequence As Decimal)

        ''' <summary>
        ''' Every coordinate is nullable here, unlike in DeactivateDataPointsForParameter; this
        ''' variant returns strings, while the next one returns full chart DTOs.
        ''' </summary>
        Function GetChartsForParameterWithActiveDatapoints(aSampleCode As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, aParameter As Decimal?, aParameterNode As Decimal?) As List(Of String)

        Function GetFullChartsForParameterWithActiveDataPoints(aSampleCode As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, aParameter As Decimal?, aParameterNode As Decimal?) As List(Of ChartFullDTO)

        Function GetChartVisualizationCode(aChartShortDescription As String) As String
        Function GetChartVisualizationCode(aChartShortDescriptions As List(Of String)) As String
        Function CanMergeCharts(aChartShortDescriptions As List(Of String)) As Boolean

        Sub UpdateChart(lNewChart As ChartFullDTO, lOldChart As ChartFullDTO)
    End Interface

    Public Interface IChartAccessRights
        Function GetHeaders(aChartId As Decimal?) As List(Of AccessRightDTO)
    End Interface

    Public Interface IChartDataPoint
        Sub UpdateChartDataPoint(aNewChartDataPointParameter As ChartDataPointParameterDTO, aOldChartDataPointParameter As ChartDataPointParameterDTO)

        Function Create(aChartId As Decimal, aDatapointSequence As Decimal, aMeasurementSequence As Decimal, aParameterDto As ParameterHeaderDTO) As ChartDataPointParameterDTO
    End Interface

    Public Interface IChartDataPoints
        Function GetHeaders(aChartId As Decimal) As IEnumerable(Of ChartDataPointParameterDTO)
    End Interface
    Public Interface ICharts
        ''' <summary>
        ''' Paged by aSkip and aTake with an order string; scanned elements and the filter
        ''' expression are optional. GetCount takes the same filters without paging, which gives a
        ''' matching total.
        ''' </summary>
        Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aScannedElements() As Decimal = Nothing, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of ChartFullDTO)
        Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, Optional aScannedElements() As Decimal = Nothing, Optional aFilterExpression As String = Nothing) As Integer
    End Interface

End Namespace
