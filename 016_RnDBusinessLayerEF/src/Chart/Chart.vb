Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Chart
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Attributes.Licenses
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Common.Model
Imports RnD.CustomFunctionTypes
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Chart
''' <summary>
''' One chart (RndvCh) of a chart type (RndvCy) and the datapoints (RndvChDpPa) that the measured
''' parameters of samples put on it. Written from its callers (the business object factory, the
''' scripting API's ChartProcedures, SampleParameters and SampleResultValidation) and from the
''' entities: where no rule could be read from them, the plainest behaviour the names imply is
''' taken, and the member's comment says so.
''' </summary>
Public Class Chart
    Inherits BusinessObject
    Implements IChart

    ''' <summary>
    ''' Status a new chart leaves through the first transition of its life cycle, as for chart
    ''' types (ChartType.CreateChartType).
    ''' </summary>
    Private Const PROTOTYPE_STATUS As Decimal = 1000002D

    ''' <summary>
    ''' CustomMapper.RndvCh_FullDto compiled once, for charts already in memory.
    ''' </summary>
    Private Shared ReadOnly ToDto As Func(Of RndvCh, ChartFullDTO) = CustomMapper.RndvCh_FullDto.Compile()

    Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
    End Sub

#Region "Charts"

    ''' <summary>
    ''' Creates a chart of the chart type (its active version when no version is given), copying
    ''' the chart type's titles, datapoint settings, custom functions and SQC rules. The context
    ''' key values fill CONTEXT_KEY1..5 by their sequence; the assigned object gives OBJECT and
    ''' OBJ_SHORT_DESC. The chart starts in the first status of the chart type's chart life cycle.
    ''' </summary>
    <ChartLicense>
    Public Function Create(ByVal aChartTypeId As Decimal?, ByVal aChartTypeVersion As Decimal?, ByVal aAssignedObject As IEntityWithChartAssignment, ByVal aContextKeyValues As List(Of ContextKeyDTO)) As ChartFullDTO Implements IChart.Create
        If Not aChartTypeId.HasValue Then
            Throw New BusinessException(GetTranslatedException("GetChartTypeFailed"))
        End If
        Dim lVersion As Decimal = If(aChartTypeVersion.HasValue, aChartTypeVersion.Value, VersionValidator.GetActiveVersion(Of RndvCy)(aChartTypeId.Value, -1D))
        Dim lCy As RndvCy = Session.Context.RndvCy.FindFast(Session.Context, aChartTypeId.Value, lVersion)
        If lCy Is Nothing Then
            Throw New BusinessException(GetTranslatedException("GetChartTypeFailed"))
        End If

        Dim lCh As New RndvCh
        lCh.CH = SequenceGenerator.GetSequence(Of RndvCh)()
        lCh.CY = lCy.CY
        lCh.CY_VERSION = lCy.VERSION
        lCh.CONTEXT = lCy.CONTEXT
        If aContextKeyValues IsNot Nothing Then
            For Each lKey In aContextKeyValues
                SetContextKey(lCh, lKey.Sequence, lKey.Value)
            Next
        End If
        SetAssignedObject(lCh, aAssignedObject)
        lCh.DESCRIPTION = lCy.DESCRIPTION
        lCh.CHART_TITLE = lCy.CHART_TITLE
        lCh.X_AXIS_TITLE = lCy.X_AXIS_TITLE
        lCh.Y_AXIS_TITLE = lCy.Y_AXIS_TITLE
        lCh.Y_AXIS_UNIT = lCy.Y_AXIS_UNIT
        lCh.SORT_BY_X = lCy.SORT_BY_X
        lCh.DATAPOINT_CNT = lCy.DATAPOINT_CNT
        lCh.DATAPOINT_UNIT = lCy.DATAPOINT_UNIT
        lCh.XR_MEASUREMENTS = lCy.XR_MEASUREMENTS
        lCh.XR_MAX_CHARTS = lCy.XR_MAX_CHARTS
        lCh.ASSIGN_CF = lCy.ASSIGN_CF
        lCh.VALID_CF = lCy.VALID_CF
        lCh.VISUAL_CF = lCy.VISUAL_CF
        lCh.VALID_SQC_RULE1 = lCy.VALID_SQC_RULE1
        lCh.VALID_SQC_RULE2 = lCy.VALID_SQC_RULE2
        lCh.VALID_SQC_RULE3 = lCy.VALID_SQC_RULE3
        lCh.VALID_SQC_RULE4 = lCy.VALID_SQC_RULE4
        lCh.VALID_SQC_RULE5 = lCy.VALID_SQC_RULE5
        lCh.VALID_SQC_RULE6 = lCy.VALID_SQC_RULE6
        lCh.VALID_SQC_RULE7 = lCy.VALID_SQC_RULE7
        lCh.CH_CLASS = lCy.CY_CLASS
        lCh.CREATION_DATE = TimeZone.ClientTimeZoneNow()
        lCh.AR = RnD.Common.Enums.AccessRight.Write
        SetInitialStatus(lCh, lCy)

        ' The short description is the generated unique code (the chart type's CH_UC mask, else the
        ' default mask).
        Dim lCodeContext As ChartFullDTO = ToDto(lCh)
        lCh.SHORT_DESC = CodeGenerator.Generate(lCodeContext, lCy)
        lCh.WHAT = What.ChartCreated.ToString()
        Session.Context.RndvCh.AddFast(Session.Context, lCh)

        ' A new chart gets the initial access rights configured for charts.
        Dim lInitialAccessRights As List(Of AccessRightDTO) = New AccessRight.AccessRightsManager(Session).GetInitialAccessRights(ObjectType.Chart)
        AccessRights.Update(lInitialAccessRights, New List(Of AccessRightDTO), lCh.CH)

        InsertEvent(New List(Of PrimaryKey) From {New PrimaryKey() With {.Name = "CH", .Value = lCh.CH}}, ObjectType.Chart, lCh.CH, EventType.ChartCreated)

        ' A customer's SQC value initializer (custom function type ChartSqcValueInitializer), when
        ' one is installed, sets the new chart's SQC values.
        Dim lInitializer = CustomFunctionResolver.GetCustomFunction(Of ICustomChartSqcValueInitializerFunction)(CustomFunctionType.ChartSqcValueInitializer.ToString())
        If lInitializer IsNot Nothing Then
            lInitializer.InitializeSqcValuesForChart(lCh.CH)
        End If

        Dim lResult As ChartFullDTO = ToDto(lCh)
        lResult.ObjectType = lCh.OBJECT
        lResult.AccessRights = lInitialAccessRights
        lResult.Attributes = New List(Of AttributeDTO)
        Return lResult
    End Function

    ''' <summary>
    ''' The chart with its access rights; Nothing when there is no chart with this id.
    ''' </summary>
    <ChartLicense>
    Public Function GetFull(ByVal aChartId As Decimal) As ChartFullDTO Implements IChart.GetFull
        Dim lCh As RndvCh = Session.Context.RndvCh.FindFast(Session.Context, aChartId)
        If lCh Is Nothing Then Return Nothing
        Return ToFullDto(lCh)
    End Function

    ''' <summary>
    ''' Writes the changed chart record and its access rights. A chart whose status does not allow
    ''' modification is refused (ReadOnlyItem), as for chart types. Only the editable descriptive
    ''' fields are taken from the DTO; keys, chart type, context, status and SQC values stay as
    ''' stored.
    ''' </summary>
    <ChartLicense>
    Public Sub UpdateChart(ByVal lNewChart As ChartFullDTO, ByVal lOldChart As ChartFullDTO) Implements IChart.UpdateChart
        Dim lCh As RndvCh = Session.Context.RndvCh.FindFast(Session.Context, lNewChart.ID.Value)
        If lCh Is Nothing Then
            Throw New BusinessException(String.Format("Chart with ID: '{0}' was not found!", lNewChart.ID))
        End If
        If lCh.ALLOW_MODIFY <> RnD.Common.Enums.AllowModify.Yes Then
            Throw New BusinessException(GetTranslatedException("ReadOnlyItem"))
        End If

        AccessRights.Update(If(lNewChart.AccessRights, New List(Of AccessRightDTO)), If(lOldChart.AccessRights, New List(Of AccessRightDTO)), lCh.CH)

        Dim lCompareLogic As CompareLogic = CompareObjectsUtils.GetObjectComparer(GetType(ChartFullDTO))
        If Not lCompareLogic.Compare(lNewChart, lOldChart).Differences.Any() Then Exit Sub

        lCh.SHORT_DESC = lNewChart.ShortDescription
        lCh.DESCRIPTION = lNewChart.Description
        lCh.CHART_TITLE = lNewChart.ChartTitle
        lCh.X_AXIS_TITLE = lNewChart.XAxisTitle
        lCh.Y_AXIS_TITLE = lNewChart.YAxisTitle
        lCh.Y_AXIS_UNIT = lNewChart.YAxisUnit
        lCh.SORT_BY_X = lNewChart.SortByX
        lCh.DATAPOINT_CNT = lNewChart.DatapointCount
        lCh.DATAPOINT_UNIT = lNewChart.DatapointUnit
        lCh.XR_MEASUREMENTS = lNewChart.XrMeasurements
        lCh.XR_MAX_CHARTS = lNewChart.XrMaxCharts
        lCh.EXEC_START_DATE = lNewChart.ExecutionStartDate
        lCh.EXEC_END_DATE = lNewChart.ExecutionEndDate
        lCh.ASSIGN_CF = lNewChart.AssignmentCustomFunction
        lCh.VALID_CF = lNewChart.ValidationCustomFunction
        lCh.VISUAL_CF = lNewChart.VisualizationCustomFunction
        lCh.VALID_SQC_RULE1 = lNewChart.ValidSqcRule1
        lCh.VALID_SQC_RULE2 = lNewChart.ValidSqcRule2
        lCh.VALID_SQC_RULE3 = lNewChart.ValidSqcRule3
        lCh.VALID_SQC_RULE4 = lNewChart.ValidSqcRule4
        lCh.VALID_SQC_RULE5 = lNewChart.ValidSqcRule5
        lCh.VALID_SQC_RULE6 = lNewChart.ValidSqcRule6
        lCh.VALID_SQC_RULE7 = lNewChart.ValidSqcRule7
        lCh.LAST_COMMENT = lNewChart.LastComment
        lCh.CH_CLASS = lNewChart.ChartClass
        lCh.WHAT = What.Edit.ToString()
    End Sub

    ''' <summary>
    ''' Short descriptions of the charts holding an active datapoint of the parameter. A key given
    ''' as Nothing matches any value.
    ''' </summary>
    <ChartLicense>
    Public Function GetChartsForParameterWithActiveDatapoints(ByVal aSampleCode As Decimal?, ByVal aParameterGroup As Decimal?, ByVal aParameterGroupNode As Decimal?, ByVal aParameter As Decimal?, ByVal aParameterNode As Decimal?) As List(Of String) Implements IChart.GetChartsForParameterWithActiveDatapoints
        Dim lChartIds = GetChartIdsWithActiveDatapoints(aSampleCode, aParameterGroup, aParameterGroupNode, aParameter, aParameterNode)
        Return Session.Context.RndvCh.Where(Function(x) lChartIds.Contains(x.CH)).OrderBy(Function(x) x.CH).Select(Function(x) x.SHORT_DESC).ToList()
    End Function

    ''' <summary>
    ''' The full charts holding an active datapoint of the parameter, ordered by chart id. A key
    ''' given as Nothing matches any value.
    ''' </summary>
    <ChartLicense>
    Public Function GetFullChartsForParameterWithActiveDataPoints(ByVal aSampleCode As Decimal?, ByVal aParameterGroup As Decimal?, ByVal aParameterGroupNode As Decimal?, ByVal aParameter As Decimal?, ByVal aParameterNode As Decimal?) As List(Of ChartFullDTO) Implements IChart.GetFullChartsForParameterWithActiveDataPoints
        Dim lChartIds = GetChartIdsWithActiveDatapoints(aSampleCode, aParameterGroup, aParameterGroupNode, aParameter, aParameterNode)
        Return Session.Context.RndvCh.Where(Function(x) lChartIds.Contains(x.CH)).OrderBy(Function(x) x.CH).ToList().Select(Function(x) ToFullDto(x)).ToList()
    End Function

    ''' <summary>
    ''' Runs the chart's visualization custom function (VISUAL_CF, an
    ''' ICustomChartVisualizationFunction) for the chart with this short description.
    ''' </summary>
    <ChartLicense>
    Public Function GetChartVisualizationCode(ByVal aChartShortDescription As String) As String Implements IChart.GetChartVisualizationCode
        Dim lCh As RndvCh = GetByShortDescription(aChartShortDescription)
        Dim lFunction = CustomFunctionResolver.GetCustomFunction(Of ICustomChartVisualizationFunction)(lCh.VISUAL_CF)
        If lFunction Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionShortDescNotFound"),
                                                      GetType(ICustomChartVisualizationFunction).Name, lCh.VISUAL_CF))
        End If
        Return lFunction.Execute(lCh.CH)
    End Function

    ''' <summary>
    ''' Runs the merge visualization custom function for charts that can be merged
    ''' (CanMergeCharts). The function is looked up under its type's name
    ''' (CustomFunctionType.ChartMergeVisualization), as SampleResultValidation does for its data
    ''' population function, because no chart or chart type names one.
    ''' </summary>
    <ChartLicense>
    Public Function GetChartVisualizationCode(ByVal aChartShortDescriptions As List(Of String)) As String Implements IChart.GetChartVisualizationCode
        If Not CanMergeCharts(aChartShortDescriptions) Then
            Throw New BusinessException(String.Format("Charts '{0}' cannot be merged!", String.Join(", ", aChartShortDescriptions)))
        End If
        Dim lFunction = CustomFunctionResolver.GetCustomFunction(Of ICustomChartMergeVisualizationFunction)(CustomFunctionType.ChartMergeVisualization.ToString())
        If lFunction Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionShortDescNotFound"),
                                                      GetType(ICustomChartMergeVisualizationFunction).Name, CustomFunctionType.ChartMergeVisualization))
        End If
        Return lFunction.GetVisualizationCode(aChartShortDescriptions)
    End Function

    ''' <summary>
    ''' Charts can be merged into one visualization when every short description names a chart and
    ''' they are all of one chart type (no other rule could be read from the code; this is the
    ''' plainest one the name implies). An empty or missing list cannot be merged.
    ''' </summary>
    <ChartLicense>
    Public Function CanMergeCharts(ByVal aChartShortDescriptions As List(Of String)) As Boolean Implements IChart.CanMergeCharts
        If aChartShortDescriptions Is Nothing OrElse Not aChartShortDescriptions.Any() Then Return False
        Dim lDistinct = aChartShortDescriptions.Distinct().ToList()
        Dim lCharts = Session.Context.RndvCh.Where(Function(x) lDistinct.Contains(x.SHORT_DESC)).ToList()
        If lCharts.Count <> lDistinct.Count Then Return False
        Return lCharts.Select(Function(x) x.CY).Distinct().Count() = 1
    End Function

#End Region

#Region "Datapoints"

    ''' <summary>
    ''' Puts the parameter's result on the charts of the chart types its parameter definition is
    ''' linked to (RndvPrCy). For each link the active chart of that chart type version with the
    ''' link's context keys is used, or created when there is none; the datapoint gets the next
    ''' datapoint sequence, or the next measurement of the last datapoint while it has fewer than
    ''' the chart's XR_MEASUREMENTS. A chart with a validation custom function (VALID_CF, an
    ''' ICustomChartDatapointValidationFunction) validates each new datapoint.
    ''' Returns Nothing when no datapoint was created (no value or no linked chart type), False when
    ''' a validation function rejected a new datapoint, True otherwise.
    ''' </summary>
    <ChartLicense>
    Public Function CreateDatapoints(ByVal aParameterFullDto As ParameterFullDTO) As Boolean? Implements IChart.CreateDatapoints
        If aParameterFullDto Is Nothing OrElse Not aParameterFullDto.ValueF.HasValue Then Return Nothing
        If Not aParameterFullDto.Parameter.HasValue OrElse Not aParameterFullDto.Version.HasValue Then Return Nothing

        Dim lPr As Decimal = aParameterFullDto.Parameter.Value
        Dim lPrVersion As Decimal = aParameterFullDto.Version.Value
        Dim lLinks = Session.Context.RndvPrCy.Where(Function(x) x.PR = lPr AndAlso x.VERSION = lPrVersion).ToList()
        If Not lLinks.Any() Then Return Nothing

        Dim lResult As Boolean? = Nothing
        For Each lLink In lLinks
            Dim lCh As RndvCh = GetOrCreateActiveChart(lLink, aParameterFullDto)
            Dim lDatapointSeq As Decimal
            Dim lMeasureSeq As Decimal
            GetNextSequences(lCh, lDatapointSeq, lMeasureSeq)
            ChartDataPoint.Create(lCh.CH, lDatapointSeq, lMeasureSeq, aParameterFullDto)

            Dim lValid As Boolean = True
            If Not String.IsNullOrWhiteSpace(lCh.VALID_CF) Then
                Dim lValidation = CustomFunctionResolver.GetCustomFunction(Of ICustomChartDatapointValidationFunction)(lCh.VALID_CF)
                If lValidation IsNot Nothing Then
                    lValid = lValidation.Validate(lCh.CH, lDatapointSeq, lMeasureSeq)
                End If
            End If
            lResult = If(lResult, True) AndAlso lValid
        Next
        Return lResult
    End Function

    ''' <summary>
    ''' A reanalysed result no longer stands: the datapoints of the parameter are deactivated.
    ''' Only parameters carry datapoints (RndvChDpPa is keyed by sample parameter), so other
    ''' assigned objects have none to deactivate.
    ''' </summary>
    <ChartLicense>
    Public Sub DeactivateChartDatapointsAfterReanalysis(ByVal aAssignedObject As IEntityWithChartAssignment) Implements IChart.DeactivateChartDatapointsAfterReanalysis
        Dim lParameter = TryCast(aAssignedObject, ParameterHeaderDTO)
        If lParameter Is Nothing OrElse Not lParameter.SampleId.HasValue Then Exit Sub
        DeactivateDataPointsForParameter(lParameter.SampleId.Value, lParameter.ParameterGroup.Value, lParameter.ParameterGroupNode.Value,
                                         lParameter.Parameter.Value, lParameter.ParameterNode.Value)
    End Sub

    ''' <summary>
    ''' Deactivates every active datapoint of the sample parameter. With aRecalculateDatapoints the
    ''' parameter's current result is put on its charts again (CreateDatapoints), so the charts
    ''' show the new value instead of the old one.
    ''' </summary>
    <ChartLicense>
    Public Sub DeactivateDataPointsForParameter(ByVal aSampleCode As Decimal, ByVal aParameterGroup As Decimal, ByVal aParameterGroupNode As Decimal, ByVal aParameter As Decimal, ByVal aParameterNode As Decimal, Optional ByVal aRecalculateDatapoints As Boolean = False) Implements IChart.DeactivateDataPointsForParameter
        Dim lDatapoints = Session.Context.RndvChDpPa.Where(Function(x) x.SC = aSampleCode AndAlso x.PG = aParameterGroup AndAlso x.PGNODE = aParameterGroupNode AndAlso
                                                                     x.PA = aParameter AndAlso x.PANODE = aParameterNode AndAlso x.ACTIVE = NullableBool.True).ToList()
        For Each lDatapoint In lDatapoints
            lDatapoint.ACTIVE = NullableBool.False
        Next

        If aRecalculateDatapoints Then
            Dim lScPa As RndvScPa = Session.Context.RndvScPa.FindFast(Session.Context, aSampleCode, aParameterGroup, aParameterGroupNode, aParameter, aParameterNode)
            If lScPa IsNot Nothing Then
                CreateDatapoints(CustomMapper.RndvScPa_FullDtoCompiled(lScPa))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deactivates every measurement of the chart's datapoint; the rows stay.
    ''' </summary>
    <ChartLicense>
    Public Sub DeactivateDataPoint(ByVal aChartId As Decimal, ByVal aDatapointSequence As Decimal) Implements IChart.DeactivateDataPoint
        For Each lDatapoint In GetDatapointRows(aChartId, aDatapointSequence)
            lDatapoint.ACTIVE = NullableBool.False
        Next
    End Sub

    ''' <summary>
    ''' Removes every measurement of the chart's datapoint.
    ''' </summary>
    <ChartLicense>
    Public Sub DeleteDataPoint(ByVal aChartId As Decimal, ByVal aDatapointSequence As Decimal) Implements IChart.DeleteDataPoint
        For Each lDatapoint In GetDatapointRows(aChartId, aDatapointSequence)
            Session.Context.RndvChDpPa.Remove(lDatapoint)
        Next
    End Sub

#End Region

#Region "Private members"

    Private Function ToFullDto(ByVal aCh As RndvCh) As ChartFullDTO
        Dim lResult As ChartFullDTO = ToDto(aCh)
        lResult.ObjectType = aCh.OBJECT
        lResult.AccessRights = AccessRights.GetHeaders(aCh.CH)
        lResult.Attributes = GetAttributes(aCh.CH)
        Return lResult
    End Function

    ''' <summary>
    ''' The chart's attribute values (RndvChAu), each described by its attribute definition (RndvAu
    ''' of the stored version), ordered by sequence; as AttributeBase.GetAssociatedAttributeEntity
    ''' builds them for the other objects.
    ''' </summary>
    Private Function GetAttributes(ByVal aChartId As Decimal) As List(Of AttributeDTO)
        Dim lResult As New List(Of AttributeDTO)
        For Each lChAu In Session.Context.RndvChAu.Where(Function(x) x.CH = aChartId).ToList()
            Dim lAu As Decimal = lChAu.AU
            Dim lAuVersion As Decimal = lChAu.AU_VERSION
            Dim lDefinition As RndvAu = Session.Context.RndvAu.FirstOrDefault(Function(x) x.AU = lAu AndAlso x.VERSION = lAuVersion)
            Dim lDto As New AttributeDTO
            If lDefinition IsNot Nothing Then CustomMapper.Map(lDefinition, lDto)
            lDto.ParentId = aChartId
            lDto.Sequence = lChAu.AUSEQ
            lDto.Value = lChAu.VALUE
            lResult.Add(lDto)
        Next
        Return lResult.OrderBy(Function(x) x.Sequence).ToList()
    End Function

    Private Function GetByShortDescription(ByVal aChartShortDescription As String) As RndvCh
        Dim lCh = Session.Context.RndvCh.Local.SingleOrDefault(Function(x) x.SHORT_DESC = aChartShortDescription)
        If lCh Is Nothing Then
            lCh = Session.Context.RndvCh.SingleOrDefault(Function(x) x.SHORT_DESC = aChartShortDescription)
        End If
        If lCh Is Nothing Then
            Throw New BusinessException("Chart with ShortDescription: '" & aChartShortDescription & "' was not found!")
        End If
        Return lCh
    End Function

    Private Function GetChartIdsWithActiveDatapoints(ByVal aSampleCode As Decimal?, ByVal aParameterGroup As Decimal?, ByVal aParameterGroupNode As Decimal?, ByVal aParameter As Decimal?, ByVal aParameterNode As Decimal?) As List(Of Decimal)
        Dim lQuery = Session.Context.RndvChDpPa.Where(Function(x) x.ACTIVE = NullableBool.True)
        If aSampleCode.HasValue Then lQuery = lQuery.Where(Function(x) x.SC = aSampleCode.Value)
        If aParameterGroup.HasValue Then lQuery = lQuery.Where(Function(x) x.PG = aParameterGroup.Value)
        If aParameterGroupNode.HasValue Then lQuery = lQuery.Where(Function(x) x.PGNODE = aParameterGroupNode.Value)
        If aParameter.HasValue Then lQuery = lQuery.Where(Function(x) x.PA = aParameter.Value)
        If aParameterNode.HasValue Then lQuery = lQuery.Where(Function(x) x.PANODE = aParameterNode.Value)
        Return lQuery.Select(Function(x) x.CH).Distinct().ToList()
    End Function

    Private Function GetDatapointRows(ByVal aChartId As Decimal, ByVal aDatapointSequence As Decimal) As List(Of RndvChDpPa)
        Return Session.Context.RndvChDpPa.Where(Function(x) x.CH = aChartId AndAlso x.DATAPOINT_SEQ = aDatapointSequence).ToList()
    End Function

    ''' <summary>
    ''' The active chart of the link's chart type version whose context and context keys are the
    ''' link's; a new chart assigned to the parameter when there is none.
    ''' </summary>
    Private Function GetOrCreateActiveChart(ByVal aLink As RndvPrCy, ByVal aParameter As ParameterFullDTO) As RndvCh
        Dim lCh = Session.Context.RndvCh.Where(Function(x) x.CY = aLink.CY AndAlso x.CY_VERSION = aLink.CY_VERSION AndAlso x.ACTIVE = NullableBool.True AndAlso
                                                          x.CONTEXT = aLink.CONTEXT AndAlso x.CONTEXT_KEY1 = aLink.CONTEXT_KEY1 AndAlso x.CONTEXT_KEY2 = aLink.CONTEXT_KEY2 AndAlso
                                                          x.CONTEXT_KEY3 = aLink.CONTEXT_KEY3 AndAlso x.CONTEXT_KEY4 = aLink.CONTEXT_KEY4 AndAlso x.CONTEXT_KEY5 = aLink.CONTEXT_KEY5).
                                                          OrderByDescending(Function(x) x.CH).FirstOrDefault()
        If lCh Is Nothing Then
            Dim lKeys As New List(Of ContextKeyDTO) From {
                New ContextKeyDTO With {.Sequence = 1D, .Value = aLink.CONTEXT_KEY1},
                New ContextKeyDTO With {.Sequence = 2D, .Value = aLink.CONTEXT_KEY2},
                New ContextKeyDTO With {.Sequence = 3D, .Value = aLink.CONTEXT_KEY3},
                New ContextKeyDTO With {.Sequence = 4D, .Value = aLink.CONTEXT_KEY4},
                New ContextKeyDTO With {.Sequence = 5D, .Value = aLink.CONTEXT_KEY5}}
            Dim lNew = Create(aLink.CY, aLink.CY_VERSION, aParameter, lKeys)
            lCh = Session.Context.RndvCh.FindFast(Session.Context, lNew.ID.Value)
        End If
        Return lCh
    End Function

    ''' <summary>
    ''' The next free sequences on the chart: a further measurement of the last datapoint while it
    ''' holds fewer than XR_MEASUREMENTS measurements (one when unset), else measurement 1 of the
    ''' next datapoint.
    ''' </summary>
    Private Sub GetNextSequences(ByVal aCh As RndvCh, ByRef aDatapointSeq As Decimal, ByRef aMeasureSeq As Decimal)
        Dim lChartId As Decimal = aCh.CH
        Dim lRows = Session.Context.RndvChDpPa.Local.Where(Function(x) x.CH = lChartId).ToList()
        lRows.AddRange(Session.Context.RndvChDpPa.Where(Function(x) x.CH = lChartId).ToList())
        If Not lRows.Any() Then
            aDatapointSeq = 1D
            aMeasureSeq = 1D
            Return
        End If
        Dim lLastSeq As Decimal = lRows.Max(Function(x) x.DATAPOINT_SEQ)
        Dim lLastMeasure As Decimal = lRows.Where(Function(x) x.DATAPOINT_SEQ = lLastSeq).Max(Function(x) x.MEASURE_SEQ)
        Dim lMeasurements As Decimal = If(aCh.XR_MEASUREMENTS.HasValue AndAlso aCh.XR_MEASUREMENTS.Value > 1D, aCh.XR_MEASUREMENTS.Value, 1D)
        If lLastMeasure < lMeasurements Then
            aDatapointSeq = lLastSeq
            aMeasureSeq = lLastMeasure + 1D
        Else
            aDatapointSeq = lLastSeq + 1D
            aMeasureSeq = 1D
        End If
    End Sub

    Private Shared Sub SetContextKey(ByVal aCh As RndvCh, ByVal aSequence As Decimal, ByVal aValue As String)
        Select Case aSequence
            Case 1D : aCh.CONTEXT_KEY1 = aValue
            Case 2D : aCh.CONTEXT_KEY2 = aValue
            Case 3D : aCh.CONTEXT_KEY3 = aValue
            Case 4D : aCh.CONTEXT_KEY4 = aValue
            Case 5D : aCh.CONTEXT_KEY5 = aValue
        End Select
    End Sub

    ''' <summary>
    ''' OBJECT and OBJ_SHORT_DESC name what the chart was created for: the parameter (its short
    ''' description) or the equipment of an equipment constant (the constant's name, the only
    ''' short text that DTO carries).
    ''' </summary>
    Private Shared Sub SetAssignedObject(ByVal aCh As RndvCh, ByVal aAssignedObject As IEntityWithChartAssignment)
        If TypeOf aAssignedObject Is ParameterHeaderDTO Then
            aCh.OBJECT = ObjectType.Parameter
            aCh.OBJ_SHORT_DESC = DirectCast(aAssignedObject, ParameterHeaderDTO).ShortDescription
        ElseIf TypeOf aAssignedObject Is EquipmentConstantDTO Then
            aCh.OBJECT = ObjectType.Equipment
            aCh.OBJ_SHORT_DESC = DirectCast(aAssignedObject, EquipmentConstantDTO).Constant
        End If
    End Sub

    ''' <summary>
    ''' The chart takes the chart type's chart life cycle (CH_LC), else the default life cycle of
    ''' charts, and starts in the target status of that life cycle's first transition.
    ''' </summary>
    Private Sub SetInitialStatus(ByVal aCh As RndvCh, ByVal aCy As RndvCy)
        Dim lLc As Decimal? = aCy.CH_LC
        If Not lLc.HasValue Then
            Dim lDefault = Session.Context.RndvObjects.Where(Function(x) x.OBJECT = ObjectType.Chart).FirstOrDefault()
            If lDefault IsNot Nothing Then
                lLc = lDefault.DEF_LC
                aCh.LOG_HS = lDefault.LOG_HS
            End If
        End If
        If Not lLc.HasValue Then Exit Sub

        aCh.LC = lLc
        aCh.LC_VERSION = If(aCy.CH_LC.HasValue AndAlso aCy.CH_LC_VERSION.HasValue, aCy.CH_LC_VERSION, VersionValidator.GetActiveVersion(Of RndvLc)(lLc, -1D))
        Dim lLcValue As Decimal = lLc.Value
        Dim lTransition = Session.Context.RndvLcTr.Where(Function(x) x.LC = lLcValue AndAlso x.SS_FROM = PROTOTYPE_STATUS).FirstOrDefault()
        If lTransition Is Nothing Then Exit Sub
        Dim lSs = Session.Context.RndvSs.Where(Function(x) x.SS = lTransition.SS_TO).FirstOrDefault()
        aCh.SS = lTransition.SS_TO
        If lSs IsNot Nothing Then
            aCh.ACTIVE = lSs.ACTIVE
            aCh.ALLOW_MODIFY = lSs.ALLOW_MODIFY
        End If
    End Sub

#End Region

#Region "Helper objects"

    Private mAccessRights As ChartAccessRights
    Private ReadOnly Property AccessRights As ChartAccessRights
        Get
            If mAccessRights Is Nothing Then
                mAccessRights = New ChartAccessRights(Session)
            End If
            Return mAccessRights
        End Get
    End Property

    Private mTimeZone As Timezone.TimeZone
    Private ReadOnly Property TimeZone As Timezone.TimeZone
        Get
            If mTimeZone Is Nothing Then
                mTimeZone = New Timezone.TimeZone(Session)
            End If
            Return mTimeZone
        End Get
    End Property

    Private mChartDataPoint As ChartDataPoint
    Private ReadOnly Property ChartDataPoint As ChartDataPoint
        Get
            If mChartDataPoint Is Nothing Then
                mChartDataPoint = New ChartDataPoint(Session)
            End If
            Return mChartDataPoint
        End Get
    End Property

    Private mCodeGenerator As ChartCodeGenerator
    Private ReadOnly Property CodeGenerator As ChartCodeGenerator
        Get
            If mCodeGenerator Is Nothing Then
                mCodeGenerator = New ChartCodeGenerator(Session)
            End If
            Return mCodeGenerator
        End Get
    End Property

#End Region

End Class
End Namespace
