Imports RnD.CustomFunctionTypes
Imports RnD.Model
Imports RnD.Model.BaseTypes

Namespace API.Procedures
    ''' <summary>
    ''' Charts are addressed by id or by short description. Datapoints inside a chart are addressed
    ''' by a datapoint sequence, and a single measurement also needs a measurement sequence.
    ''' </summary>
    Public Interface IChartProcedures
        '' Operations on all charts
        '' Get
        Function GetChart(aChartId As Decimal?) As IChart
        ''' <summary>
        ''' A Nothing literal converts to both Decimal? and String, so GetChart(Nothing) does not
        ''' resolve to either overload.
        ''' </summary>
        Function GetChart(aChartShortDesc As String) As IChart
        '' Create
        Function CreateChart(aChartTypeId As Decimal?, aChartTypeVersion As Decimal?, aChartObject As IAssignableToChart,
                          aContextKeyValues As List(Of IChartContextKeyValue)) As IChart
        ''' <summary>
        ''' This overload names the chart type by short description instead of by type id and
        ''' version.
        ''' </summary>
        Function CreateChart(aShortDescription As String, aChartObject As IAssignableToChart,
                          aContextKeyValues As List(Of IChartContextKeyValue)) As IChart
        '' Datapoints
        Function GetDataPointsForChart(aChartId As Decimal) As List(Of IChartDataPoint)
        ''' <summary>
        ''' Deativates all the datapoints for the given parameter for a sample with the given samplecode
        ''' </summary>
        ''' <param name="aSampleCode">The instance</param>
        ''' <param name="aParameterGroup">The paramter group</param>
        ''' <param name="aParameterGroupNode">The parameter group node</param>
        ''' <param name="aParameter">The parameter</param>
        ''' <param name="aParameterNode">The parameter node</param>
        ''' <param name="aRecalculateDatapoints">Flag to indicate that datapoint related parameters should be recalculated</param>
        ''' <remarks>If <paramref name="aRecalculateDatapoints"/> is set to TRUE, only TrendCharts with a single Y-parameter will be recalculated</remarks>
        Sub DeactivateDataPointsForParameter(aSampleCode As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal, Optional aRecalculateDatapoints As Boolean = False)
        ''' <summary>
        ''' Deactivating and deleting take the same key of chart id and datapoint sequence. Only the
        ''' member name tells them apart, so choose deliberately.
        ''' </summary>
        Sub DeactivateDataPoint(aChartId As Decimal, aDatapointSequence As Decimal)
        Sub DeleteDataPoint(aChartId As Decimal, aDatapointSequence As Decimal)

        '' Assigned Charts
        Function GetAssignedActiveCharts(aChartTypeShortDesc As String, aCustomisationItem As IAssignableToChart,
                                         aContextKeyValues As List(Of IChartContextKeyValue)) As List(Of Decimal)

        '' Get Datapoints
        Function GetFirstDatapointSequences(aChartId As Decimal, aOnlyActive As Boolean) As DatapointSequences
        Function GetLastDatapointSequences(aChartId As Decimal, aOnlyActive As Boolean) As DatapointSequences
        ''' <summary>
        ''' This lookup needs the measurement sequence as well. The deactivate and delete calls take
        ''' only the datapoint sequence.
        ''' </summary>
        Function GetDatapoint(aChartId As Decimal, aDatapointSequence As Decimal, aMeasurementSequence As Decimal) As IChartDataPoint
        Function GetActiveDatapointCount(aChartId As Decimal) As Decimal

        ''Chart Styles
        Function GetChartTypeStyles(aVisualStyle As String, aChartTypeId As Decimal, aChartTypeVersion As Decimal) As IEnumerable(Of IStyle)
        ''' <summary>
        ''' The argument order differs from GetChartTypeStyles. Here the chart type id and version
        ''' come before the visual style, so positional calls copied between them will mismatch.
        ''' </summary>
        Function GetChartTypeStyle(aChartTypeId As Decimal, aChartTypeVersion As Decimal, aVisualStyle As String, aPropertyName As String) As IStyle
        Function GetChartTypeStylePropertyValue(aChartTypeId As Decimal, aChartTypeVersion As Decimal, aVisualStyle As String, aPropertyName As String) As String

        ''Charts for Parameter
        Function GetChartsForParameter(aSampleCode As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, aParameter As Decimal?, aParameterNode As Decimal?) As List(Of String)

        ''Get the visualization code related to a trend/scatter chart
        Function GetChartVisualizationCode(aChartShortDescription As String) As String

        '' Datapoint values
        Function GetMaxDatapointValue(aChartId As Decimal, Optional aIncludeInactive As Boolean = False) As Double?
        ''' <summary>
        ''' Both extremes are nullable, so check HasValue before doing arithmetic or comparisons
        ''' with them.
        ''' </summary>
        Function GetMinDatapointValue(aChartId As Decimal, Optional aIncludeInactive As Boolean = False) As Double?

        ''' <summary>
        ''' The status id is nullable here, while most other ChangeStatus members take a plain
        ''' Decimal.
        ''' </summary>
        Sub ChangeStatus(aChart As IChart, aStatusId As Decimal?)

    End Interface
End Namespace
