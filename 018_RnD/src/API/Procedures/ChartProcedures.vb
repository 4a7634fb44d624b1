Imports RnD.API.Procedures
Imports RnD.BusinessLayer.EF.Factory
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.CustomFunctionTypes
Imports RnD.Model
Imports RnD.Model.BaseTypes
Imports RnD.Model.EF

Namespace API.Procedures
    ''' <summary>
    ''' Maps the chart API interface onto the business factory. Charts and chart types given by
    ''' short description are looked up among the tracked entities first, then in the database.
    ''' Datapoint reads go straight to the chart's datapoint rows.
    ''' </summary>
    Friend Class ChartProcedures : Inherits Procedure : Implements IChartProcedures
        ''' <summary>
        ''' Every member below reaches the database context, the factories and the sequence
        ''' generator through the factory handed to the base class here.
        ''' </summary>
        Public Sub New(aBusinessFactorySession As BusinessObjectFactory)
            MyBase.New(aBusinessFactorySession)
        End Sub

#Region "Charts"

        ''' <summary>
        ''' A missing id is rejected with a BusinessException before the factory is called.
        ''' Otherwise the full chart DTO is wrapped together with this API.
        ''' </summary>
        Public Function GetChart(aChartId As Decimal?) As IChart Implements IChartProcedures.GetChart
            If Not aChartId.HasValue Then
                Throw New BusinessException("aChartId argument was not provided!")
            End If
            Return New Model.Chart(BusinessObjectFactory.Chart.GetFull(aChartId.Value), API)
        End Function

        Public Function GetChart(aChartShortDesc As String) As IChart Implements IChartProcedures.GetChart
            Dim lContext = BusinessObjectFactory.GenericFactorySession.Context
            ' Entities already tracked by the context, including added ones not yet saved, are
            ' searched first. SingleOrDefault throws if two of them share the short description.
            Dim lRndvCh = lContext.RndvCh.Local.SingleOrDefault(Function(ix) ix.SHORT_DESC = aChartShortDesc)
            If lRndvCh Is Nothing Then
                ' The database is queried only when nothing tracked matches. Here too, more than
                ' one row with the same short description makes SingleOrDefault throw.
                lRndvCh = lContext.RndvCh.SingleOrDefault(Function(ix) ix.SHORT_DESC = aChartShortDesc)
            End If
            If lRndvCh Is Nothing Then
                Throw New BusinessException("Chart with ShortDescription: '" & aChartShortDesc & "' was not found!")
            End If
            ' Only the row's chart id is used, so the chart is loaded again through the id
            ' overload and the same checks apply.
            Return GetChart(lRndvCh.CH)
        End Function

        ''' <summary>
        ''' The chart object's internal DTO is the assigned object, and each context key value hands
        ''' on its own DTO.
        ''' </summary>
        Public Function CreateChart(aChartTypeId As Decimal?, aChartTypeVersion As Decimal?, aChartObject As IAssignableToChart,
                                    aContextKeyValues As List(Of IChartContextKeyValue)) As IChart Implements IChartProcedures.CreateChart
            ' aChartObject must be a Model.IBaseCustomizationObject whose InternalDTO implements
            ' IEntityWithChartAssignment. Otherwise the casts throw InvalidCastException.
            Dim lAssignedObject = CType(DirectCast(aChartObject, Model.IBaseCustomizationObject).InternalDTO, IEntityWithChartAssignment)
            ' A Nothing list becomes an empty one, so Create always receives a list. Each element
            ' must be a Model.ChartContextKeyValue for the DirectCast to succeed.
            Dim lContextKeys = If(aContextKeyValues Is Nothing, New List(Of ContextKeyDTO),
                                  aContextKeyValues.Select(Function(ix) DirectCast(ix, Model.ChartContextKeyValue).InternalDTO).ToList())
            Dim lChartDTO = BusinessObjectFactory.Chart.Create(aChartTypeId, aChartTypeVersion, lAssignedObject, lContextKeys)
            Return New Model.Chart(lChartDTO, API)
        End Function

        ''' <summary>
        ''' Only an active chart type with this short description matches.
        ''' </summary>
        Public Function CreateChart(aShortDescription As String, aChartObject As IAssignableToChart,
                                    aContextKeyValues As List(Of IChartContextKeyValue)) As IChart Implements IChartProcedures.CreateChart
            ' GetActiveChartType throws when no active type matches. Both the id and the version
            ' of the single active row are passed on.
            Dim lRndvCy = GetActiveChartType(aShortDescription)
            Return CreateChart(lRndvCy.ID, lRndvCy.VERSION, aChartObject, aContextKeyValues)
        End Function

        ''' <summary>
        ''' Returns the ids of the active charts of the chart type (any version) whose context keys
        ''' hold the given values, each value compared with the key of its sequence (1 to 5).
        ''' </summary>
        Public Function GetAssignedActiveCharts(aChartTypeShortDesc As String, aCustomisationItem As IAssignableToChart,
                                                aContextKeyValues As List(Of IChartContextKeyValue)) As List(Of Decimal) Implements IChartProcedures.GetAssignedActiveCharts
            Dim lContext = BusinessObjectFactory.GenericFactorySession.Context
            ' The ids of every chart type row with this short description, active or not, are
            ' collected. Distinct collapses versions, so versions 1 and 2 of type 7 give [7].
            Dim lChartTypeIds = lContext.RndvCy.Where(Function(ix) ix.SHORT_DESC = aChartTypeShortDesc).Select(Function(ix) ix.ID).Distinct().ToList()
            ' ToList loads the charts here, which lets the context-key filter below call
            ' GetContextKey in memory. A chart without a type id never matches.
            Dim lCharts = lContext.RndvCh.Where(Function(ix) ix.CY.HasValue AndAlso lChartTypeIds.Contains(ix.CY.Value) AndAlso ix.ACTIVE = NullableBool.True).ToList()

            If aContextKeyValues IsNot Nothing Then
                For Each lKeyValue In aContextKeyValues
                    ' Each key/value pair narrows the list left by the previous one, so a chart
                    ' must match every pair. ToList applies each filter at once.
                    Dim lSequence = lKeyValue.Sequence
                    Dim lValue = lKeyValue.Value
                    ' A sequence outside 1 to 5 makes GetContextKey return Nothing, so the value
                    ' is compared with Nothing.
                    lCharts = lCharts.Where(Function(ix) GetContextKey(ix, lSequence) = lValue).ToList()
                Next
            End If

            ' The result is an empty list, never Nothing, when no type or no chart matches.
            Return lCharts.Select(Function(ix) ix.CH).ToList()
        End Function

        Public Sub ChangeStatus(aChart As IChart, aStatusId As Decimal?) Implements IChartProcedures.ChangeStatus
            ' Only a Model.Chart is accepted here; the cast throws for any other IChart.
            Dim lChart = DirectCast(aChart, Model.Chart)
            ' aStatusId.Value throws InvalidOperationException when no status id is given.
            BusinessObjectFactory.StatusModifier.ModifyStatusWithAllTransitions(aStatusId.Value, lChart.InternalDTO)
        End Sub

        Public Function GetChartsForParameter(aSampleCode As Decimal?, aParameterGroup As Decimal?, aParameterGroupNode As Decimal?, aParameter As Decimal?, aParameterNode As Decimal?) As List(Of String) Implements IChartProcedures.GetChartsForParameter
            ' The factory does the lookup. Nothing is checked or converted here.
            Return BusinessObjectFactory.Chart.GetChartsForParameterWithActiveDatapoints(aSampleCode, aParameterGroup, aParameterGroupNode, aParameter, aParameterNode)
        End Function

        Public Function GetChartVisualizationCode(aChartShortDescription As String) As String Implements IChartProcedures.GetChartVisualizationCode
            Return BusinessObjectFactory.Chart.GetChartVisualizationCode(aChartShortDescription)
        End Function

#End Region

#Region "Datapoints"

        Public Function GetDataPointsForChart(aChartId As Decimal) As List(Of IChartDataPoint) Implements IChartProcedures.GetDataPointsForChart
            ' The CType to IChartDataPoint makes ToList produce the List(Of IChartDataPoint) the
            ' interface requires.
            Return BusinessObjectFactory.ChartDataPoints.GetHeaders(aChartId).
                Select(Function(ix) CType(New Model.ChartDataPoint(ix, API), IChartDataPoint)).ToList()
        End Function

        Public Sub DeactivateDataPointsForParameter(aSampleCode As Decimal, aParameterGroup As Decimal, aParameterGroupNode As Decimal, aParameter As Decimal, aParameterNode As Decimal, Optional aRecalculateDatapoints As Boolean = False) Implements IChartProcedures.DeactivateDataPointsForParameter
            ' Recalculation runs only when the caller asks for it, because the optional flag
            ' defaults to False.
            BusinessObjectFactory.Chart.DeactivateDataPointsForParameter(aSampleCode, aParameterGroup, aParameterGroupNode, aParameter, aParameterNode, aRecalculateDatapoints)
        End Sub

        Public Sub DeactivateDataPoint(aChartId As Decimal, aDatapointSequence As Decimal) Implements IChartProcedures.DeactivateDataPoint
            BusinessObjectFactory.Chart.DeactivateDataPoint(aChartId, aDatapointSequence)
        End Sub

        Public Sub DeleteDataPoint(aChartId As Decimal, aDatapointSequence As Decimal) Implements IChartProcedures.DeleteDataPoint
            BusinessObjectFactory.Chart.DeleteDataPoint(aChartId, aDatapointSequence)
        End Sub

        ''' <summary>
        ''' The lowest datapoint sequence, with its lowest measurement sequence. Nothing when the
        ''' chart has no (active) datapoint.
        ''' </summary>
        Public Function GetFirstDatapointSequences(aChartId As Decimal, aOnlyActive As Boolean) As DatapointSequences Implements IChartProcedures.GetFirstDatapointSequences
            ' aOnlyActive is inverted into GetDatapointRows' include-inactive flag. Rows (1,2),
            ' (1,1) and (2,1) give datapoint 1, measurement 1.
            Dim lFirst = GetDatapointRows(aChartId, Not aOnlyActive).
                OrderBy(Function(ix) ix.DATAPOINT_SEQ).ThenBy(Function(ix) ix.MEASURE_SEQ).FirstOrDefault()
            Return ToSequences(lFirst)
        End Function

        ''' <summary>
        ''' The highest datapoint sequence, with its highest measurement sequence. Nothing when the
        ''' chart has no (active) datapoint.
        ''' </summary>
        Public Function GetLastDatapointSequences(aChartId As Decimal, aOnlyActive As Boolean) As DatapointSequences Implements IChartProcedures.GetLastDatapointSequences
            ' Both orderings are descending, so rows (1,1), (2,1) and (2,3) give datapoint 2,
            ' measurement 3.
            Dim lLast = GetDatapointRows(aChartId, Not aOnlyActive).
                OrderByDescending(Function(ix) ix.DATAPOINT_SEQ).ThenByDescending(Function(ix) ix.MEASURE_SEQ).FirstOrDefault()
            Return ToSequences(lLast)
        End Function

        ''' <summary>
        ''' Nothing when the chart has no datapoint with these sequences.
        ''' </summary>
        Public Function GetDatapoint(aChartId As Decimal, aDatapointSequence As Decimal, aMeasurementSequence As Decimal) As IChartDataPoint Implements IChartProcedures.GetDatapoint
            ' The first header whose datapoint and measurement sequences both match is taken. Any
            ' later duplicates are ignored.
            Dim lDTO = BusinessObjectFactory.ChartDataPoints.GetHeaders(aChartId).
                FirstOrDefault(Function(ix) ix.DatapointSequence = aDatapointSequence AndAlso ix.MeasurementSequence = aMeasurementSequence)
            If lDTO Is Nothing Then
                Return Nothing
            End If
            Return New Model.ChartDataPoint(lDTO, API)
        End Function

        Public Function GetActiveDatapointCount(aChartId As Decimal) As Decimal Implements IChartProcedures.GetActiveDatapointCount
            ' Passing False limits the count to active rows. The Integer count widens to Decimal.
            Return GetDatapointRows(aChartId, False).Count()
        End Function

        Public Function GetMaxDatapointValue(aChartId As Decimal, Optional aIncludeInactive As Boolean = False) As Double? Implements IChartProcedures.GetMaxDatapointValue
            ' Inactive rows take part only when aIncludeInactive is True. The query provider
            ' computes the maximum over the filtered rows.
            Return GetDatapointRows(aChartId, aIncludeInactive).Max(Function(ix) ix.DATAPOINT_VALUE_F)
        End Function

        Public Function GetMinDatapointValue(aChartId As Decimal, Optional aIncludeInactive As Boolean = False) As Double? Implements IChartProcedures.GetMinDatapointValue
            ' The minimum uses the same row filter as GetMaxDatapointValue.
            Return GetDatapointRows(aChartId, aIncludeInactive).Min(Function(ix) ix.DATAPOINT_VALUE_F)
        End Function

#End Region

#Region "Chart type styles"

        Public Function GetChartTypeStyles(aVisualStyle As String, aChartTypeId As Decimal, aChartTypeVersion As Decimal) As IEnumerable(Of IStyle) Implements IChartProcedures.GetChartTypeStyles
            ' Each style DTO is wrapped together with this API. ToList hands the caller a stored
            ' list rather than a deferred query.
            Return BusinessObjectFactory.Styles.GetChartTypeStyles(aVisualStyle, aChartTypeId, aChartTypeVersion).
                Select(Function(ix) CType(New Model.Style(ix, API), IStyle)).ToList()
        End Function

        ''' <summary>
        ''' Nothing when the chart type has no such style property.
        ''' </summary>
        Public Function GetChartTypeStyle(aChartTypeId As Decimal, aChartTypeVersion As Decimal, aVisualStyle As String, aPropertyName As String) As IStyle Implements IChartProcedures.GetChartTypeStyle
            ' A missing style DTO comes back as Nothing, and Nothing is passed on without
            ' wrapping.
            Dim lDTO = BusinessObjectFactory.Style.GetChartTypeStyleDto(aChartTypeId, aChartTypeVersion, aVisualStyle, aPropertyName)
            If lDTO Is Nothing Then
                Return Nothing
            End If
            Return New Model.Style(lDTO, API)
        End Function

        Public Function GetChartTypeStylePropertyValue(aChartTypeId As Decimal, aChartTypeVersion As Decimal, aVisualStyle As String, aPropertyName As String) As String Implements IChartProcedures.GetChartTypeStylePropertyValue
            Return BusinessObjectFactory.Style.GetChartTypeStylePropertyValue(aChartTypeId, aChartTypeVersion, aVisualStyle, aPropertyName)
        End Function

#End Region

#Region "Helper Functions"

        Private Function GetActiveChartType(aShortDescription As String) As RndvCy
            ' SingleOrDefault throws when more than one active row has this short description, for
            ' example two active versions of one chart type.
            Dim lRndvCy = BusinessObjectFactory.GenericFactorySession.Context.RndvCy.
                Where(Function(ix) ix.SHORT_DESC = aShortDescription AndAlso ix.ACTIVE = NullableBool.True).SingleOrDefault()
            If lRndvCy Is Nothing Then
                ' The not-found case is reported as a BusinessException naming the short
                ' description.
                Throw New BusinessException("Chart Type with ShortDescription: '" & aShortDescription & "' was not found!")
            End If
            Return lRndvCy
        End Function

        ''' <summary>
        ''' The datapoint rows of the chart, only the active ones unless aIncludeInactive is set.
        ''' </summary>
        Private Function GetDatapointRows(aChartId As Decimal, aIncludeInactive As Boolean) As IQueryable(Of RndvChDpPa)
            ' The query is only composed here. Callers add ordering, Count, Max or Min, so the
            ' database runs it once in its final form.
            Dim lRows = BusinessObjectFactory.GenericFactorySession.Context.RndvChDpPa.Where(Function(ix) ix.CH = aChartId)
            If Not aIncludeInactive Then
                ' Inactive rows are dropped unless the caller asked for them, so every caller
                ' decides this through the flag.
                lRows = lRows.Where(Function(ix) ix.ACTIVE = NullableBool.True)
            End If
            Return lRows
        End Function

        Private Shared Function ToSequences(aRow As RndvChDpPa) As DatapointSequences
            ' A Nothing row from FirstOrDefault gives Nothing, which is how the First and Last
            ' lookups report a chart without datapoints.
            If aRow Is Nothing Then
                Return Nothing
            End If
            Return New DatapointSequences With {.DatapointSequence = aRow.DATAPOINT_SEQ, .MeasurementSequence = aRow.MEASURE_SEQ}
        End Function

        Private Shared Function GetContextKey(aChart As RndvCh, aSequence As Decimal) As String
            ' Sequences 1 to 5 select the five context key columns. Any other value, including a
            ' fraction such as 1.5, gives Nothing.
            Select Case aSequence
                Case 1D : Return aChart.CONTEXT_KEY1
                Case 2D : Return aChart.CONTEXT_KEY2
                Case 3D : Return aChart.CONTEXT_KEY3
                Case 4D : Return aChart.CONTEXT_KEY4
                Case 5D : Return aChart.CONTEXT_KEY5
                Case Else : Return Nothing
            End Select
        End Function

#End Region
    End Class
End Namespace
