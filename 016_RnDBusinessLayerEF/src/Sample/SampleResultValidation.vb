' Builds a result validation grid for a sample, with a pivot-style header and matching data rows
' in which each column is a sample and each row is a parameter, followed by statistics columns
' driven by a layout. A custom function supplies the samples and parameters. GetSamples runs that
' function and keeps its result in a field, which GetGridData reads later, so each public grid
' method calls GetSamples first. The header and the data use the same column keys, "Cells.CellN"
' and "CellN": the samples on the page take the first indices in page order and the statistics
' columns follow them. The class also checks whether a sample fills the context named by the
' task's result validation preference, and passes a second custom function through to list a
' user's attributes.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.CustomFunctions
Imports RnD.BusinessLayer.Interfaces.Sample
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.Common.Model
Imports RnD.BusinessLayer.EF.Context
Imports RnD.BusinessLayer.EF.Chart
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.EF.PivotTable.Helpers
Imports RnD.CustomFunctionTypes
Imports RnD.Model.EF

Namespace Sample
Partial Public Class SampleResultValidation
    Inherits BusinessObject
    Implements ISampleResultValidation

    Public Sub New(aSession As ISession(Of RnDConnection))
        MyBase.New(aSession)
        ' The formatter shares this object's session and turns chart statistics into display
        ' values with each parameter's format.
        mValueFormatter = New ValueFormatter(aSession)
    End Sub

#Region "Private Variables"
    ''' <summary>
    ''' Shared by all instances, and written to only when the user-attribute custom function throws.
    ''' </summary>
    Private Shared Log As LorriVio.Logger.ILog = LorriVio.Logger.LogManager.GetLogger(GetType(SampleResultValidation))

    Private mValueFormatter As ValueFormatter
    ''' <summary>
    ''' Set by GetSamples and read by GetGridData, so grid data can only be built after GetSamples
    ''' has run on this instance.
    ''' </summary>
    Private mResultValidationDataPopulationResults As ResultValidationDataPopulationResults

    Private mSample As Sample
    ''' <summary>
    ''' This property and the three like it below create their helper on first use with this
    ''' object's session, then reuse that one instance for later calls.
    ''' </summary>
    Private ReadOnly Property Sample As Sample
        Get
            If mSample Is Nothing Then mSample = New Sample(Session)
            Return mSample
        End Get
    End Property

    Private mSampleParameters As SampleParameters
    Private ReadOnly Property SampleParameters As SampleParameters
        Get
            If mSampleParameters Is Nothing Then mSampleParameters = New SampleParameters(Session)
            Return mSampleParameters
        End Get
    End Property


    Private mContext As Context.Context
    Private ReadOnly Property Context As Context.Context
        Get
            If mContext Is Nothing Then mContext = New Context.Context(Session)
            Return mContext
        End Get
    End Property

    Private mChart As Chart.Chart
    Private ReadOnly Property Chart As Chart.Chart
        Get
            If mChart Is Nothing Then mChart = New Chart.Chart(Session)
            Return mChart
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Checks if sample has context
    ''' </summary>
    Public Function CheckSampleHasResultValidationContext(aSampleId As Decimal) As Boolean Implements ISampleResultValidation.CheckSampleHasResultValidationContext
        ' The current task id is stored as text on the session, and Decimal.Parse throws if that
        ' text is not numeric.
        Dim lCurrentTaskId As Decimal = Decimal.Parse(Session.Task.Task)
        Dim lPreferenceName As String = Preferences.resultValPref.ToString()

        Dim lConfirmationContextPreference = Session.Context.RndvTkPref.FirstOrDefault(Function(x) x.TK = lCurrentTaskId AndAlso x.PREF_NAME = lPreferenceName)
        ' A task with no result validation preference counts as having no context.
        If lConfirmationContextPreference Is Nothing Then
            Return False
        End If
        ' The preference value is taken as the id of the context to check, so a non-numeric value
        ' makes Decimal.Parse throw.
        Dim lConfirmationContextId = Decimal.Parse(lConfirmationContextPreference.PREF_VALUE)
        Dim lSampleContexts = Context.GetContextDetailsForSample(lConfirmationContextId, aSampleId)
        ' Only Attribute and Location entries are checked. An entry fails when it names a key but
        ' the sample has no value for it. Entries of other key types, and an empty detail list,
        ' still lead to True.
        For Each lSampleContext In lSampleContexts
            If lSampleContext.KeyType = ContextKeyType.Attribute Then
                If lSampleContext.Key.HasValue AndAlso lSampleContext.Value Is Nothing Then
                    Return False
                End If
            End If
            If lSampleContext.KeyType = ContextKeyType.Location Then
                If lSampleContext.Key.HasValue AndAlso lSampleContext.Value Is Nothing Then
                    Return False
                End If
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Gets result validaiton grid header
    ''' </summary>
    Public Function GetResultValidationHeader(aSampleId As Decimal, aAttributeValue As String, aSkip As Integer,
                                              aTake As Integer) As RnDSuitePivotTableHeaderDTO _
        Implements ISampleResultValidation.GetResultValidationHeader
        ' GetSamples also stores the population result that the header does not need but the data
        ' path does. Header and data must be asked for with the same sample id, attribute value,
        ' skip and take, or their columns will not line up.
        Dim lSamples = GetSamples(aSampleId, aAttributeValue)

        Return GetGridHeader(lSamples, aSkip, aTake)
    End Function

    Public Function GetResultValidationData(aSampleId As Decimal, aAttributeValue As String, aSkip As Integer, aTake As Integer) As ResultValidationGridDTO Implements ISampleResultValidation.GetResultValidationData
        ' This call must come before GetGridData, which reads the parameters that GetSamples
        ' stores in the field.
        Dim lSamples = GetSamples(aSampleId, aAttributeValue)

        Return GetGridData(lSamples, aSkip, aTake)
    End Function

    Public Function GetUserAttributesForResultValidation(aUserId As Decimal) As IEnumerable(Of String) Implements ISampleResultValidation.GetUserAttributesForResultValidation
        ' This function is looked up by the enum member's description, while GetSamples looks its
        ' function up by the enum member's name.
        Dim lFunctionName = CustomFunctionType.ResultValidationParameterFilterAndDesign.GetDescription()
        Dim lFunction As IResultValidationParameterFilterAndDesign = CustomFunctionResolver.GetCustomFunction(Of IResultValidationParameterFilterAndDesign)(lFunctionName)
        If lFunction Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomizationFunction"), lFunctionName))
        End If

        Dim lResult As IEnumerable(Of String)
        Try
            ' The stopwatch scope times the custom code for the session and closes even when the
            ' call throws.
            Using New CustomCodeStopwatchScope(Session, lFunction)
                lResult = lFunction.GetUserAttributesForResultValidation(aUserId)
            End Using
        Catch ex As Exception
            Dim lLogMessage As String = String.Format("Custom function '{0}' invocation failed!", lFunctionName)
            Log.Error(lLogMessage, ex)
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionInvocation"), lFunctionName))
        End Try
        Return lResult
    End Function

#Region "Private Methods"
    ''' <summary>
    ''' Calls custom function in order to get sample list
    ''' </summary>
    Private Function GetSamples(aSampleId As Decimal, aAttributeValue As String) As List(Of SampleFullDTO)
        ' The population function is resolved by the enum member's name, and a missing
        ' registration becomes a BusinessException.
        Dim lResultValidationDataPopulationFunction As ICustomResultValidationDataPopulation =
                CustomFunctionResolver.GetCustomFunction(Of ICustomResultValidationDataPopulation)(
                CustomFunctionType.ResultValidationDataPopulation.ToString())
        If lResultValidationDataPopulationFunction Is Nothing Then
            Throw New BusinessException(String.Format(GetTranslatedException("CustomFunctionShortDescNotFound"),
                                                       GetType(ICustomResultValidationDataPopulation).Name,
                                                       CustomFunctionType.ResultValidationDataPopulation))
        End If

        ' The whole result, samples and parameters both, is kept for GetGridData. Only the samples
        ' are mapped here, into full DTOs through the compiled mapper, and their order is kept for
        ' paging.
        mResultValidationDataPopulationResults = lResultValidationDataPopulationFunction.Execute(aSampleId,
                                                                                                  aAttributeValue)
        Dim lSamples As New List(Of SampleFullDTO)
        lSamples.AddRange(mResultValidationDataPopulationResults.Samples.Select(CustomMapper.RndvSc_FullDtoCompiled) _
                         .Select(Function(lSample) lSample))
        Return lSamples
    End Function

    ''' <summary>
    ''' For given task and layout preference will return layout details
    ''' </summary>
    Private Function GetLayoutDetails(aLayoutType As LayoutType, aPreference As String) _
            As IQueryable(Of LayoutDetailDTO)
        ' This finds the active task row whose id, compared as text, and type match the session's
        ' task, and takes its short description. SingleOrDefault throws if more than one row
        ' matches and gives Nothing if none does.
        Dim lTaskTypeDescription As String =
                Session.Context.RndvTk.Where(
                    Function(tk) tk.TK.ToString().Equals(Session.Task.Task) AndAlso tk.TK_TP.Equals(Session.Task.TaskType) AndAlso
                                 tk.ACTIVE = NullableBool.True).[Select](Function(tk) tk.SHORT_DESC).SingleOrDefault()
        Dim lLayout As New Layout.Layout(Session)
        Dim lLayoutHeader As LayoutHeaderDTO = lLayout.GetLayoutForTaskType(Session.Task.TaskType,
                                                                            lTaskTypeDescription,
                                                                            aPreference)
        ' The layout header is looked up by task type, task description and preference name. Its
        ' detail rows of the requested layout type are returned as a query.
        Return lLayout.GetLayoutDetails(lLayoutHeader.ID.Value, aLayoutType)
    End Function

    Private Function GetGridHeader(aSamples As List(Of SampleFullDTO), aSkip As Integer,
                                   aTake As Integer) As RnDSuitePivotTableHeaderDTO
        ' Paging is applied to the full sample list, so header cell indices start at 0 on every
        ' page.
        Dim lSamples = aSamples.Skip(aSkip).Take(aTake).ToList()
        Dim lHeader As RnDSuitePivotTableHeaderDTO =
                New RnDSuitePivotTableHeaderDTO() With {.Cells = New List(Of RndSuitePivotTableHeaderCellDTO)}

        ' Two fixed columns come first, the parameter group and then the parameter. Sample columns
        ' and then statistics columns follow them.
        lHeader.Cells.Add(New RndSuitePivotTableHeaderCellDTO() With
                         {
                             .Editable = False,
                             .DataObject = NameOf(ResultValidationGridDTO.RowDto.ParameterGroupDescription),
                             .CellRows = New List(Of RndSuitePivotTableHeaderCellRowsDTO) _
                                         From {New RndSuitePivotTableHeaderCellRowsDTO() With
                                         {
                                             .LYPropertyCaption = "Parameter Group",
                                             .DisplayedValue = "Parameter Group",
                                             .FormatValue = ""
                                         }}
                         })

        ' The parameter column's rows carry the captions of the sample header layout, one per row.
        ' Each sample column fills the same rows in the same order, so this column labels them.
        lHeader.Cells.Add(New RndSuitePivotTableHeaderCellDTO() With
                         {
                             .Editable = False,
                             .DataObject = NameOf(ResultValidationGridDTO.RowDto.ParameterDescription),
                             .Style = "color: #464646;",
                             .CellRows = GetResultValidationSampleLayoutFields()
                         })

        PopulateDymanicCells(lHeader, lSamples)

        ' Statistics columns are numbered after the sample columns. With 3 samples and two layout
        ' details the added DataObjects are Cells.Cell3 and Cells.Cell4, the same keys GetGridData
        ' fills for those statistics.
        Dim lNumberOfCells As Integer = lSamples.Count
        Dim lLayoutDetails = GetLayoutDetails(LayoutType.ConfirmationLayoutDetail, Preferences.LayoutDetail.ToString)
        Dim lNumberOfLayoutFields = lLayoutDetails.Count - 1
        If lNumberOfLayoutFields >= 0 Then
            For i As Integer = 0 To lNumberOfLayoutFields
                lHeader.Cells.Add(New RndSuitePivotTableHeaderCellDTO() With
                                 {
                                     .Editable = False,
                                     .DataObject = $"Cells.Cell{lNumberOfCells + i}",
                                     .Style = "color: #006400;",
                                     .CellRows = New List(Of RndSuitePivotTableHeaderCellRowsDTO) _
                                                 From {New RndSuitePivotTableHeaderCellRowsDTO() With
                                                 {
                                                     .LYPropertyCaption = lLayoutDetails.ElementAt(i).DisplayTitle,
                                                     .DisplayedValue = lLayoutDetails.ElementAt(i).DisplayTitle,
                                                     .FormatValue = ""
                                                 }}
                                 })
            Next
        End If

        Return lHeader
    End Function

    Private Function GetResultValidationSampleLayoutFields() As List(Of RndSuitePivotTableHeaderCellRowsDTO)
        ' Item3 of each layout tuple is used as the caption. A Nothing layout yields an empty
        ' list, and the sample columns then fall back to a single code-mask row.
        Dim lFullHeaderLayout = Layout.GetHeaderLayout(Session.Task, Preferences.resultValHeaderLy)
        Dim lHeaderLayout As New List(Of RndSuitePivotTableHeaderCellRowsDTO)
        If lFullHeaderLayout IsNot Nothing Then
            For Each lHeaderField In lFullHeaderLayout
                lHeaderLayout.Add(New RndSuitePivotTableHeaderCellRowsDTO() With
                                         {
                                             .LYPropertyCaption = lHeaderField.Item3,
                                             .DisplayedValue = lHeaderField.Item3,
                                             .FormatValue = ""
                                         })
            Next
        End If

        Return lHeaderLayout
    End Function

    ''' <summary>
    ''' Processes code if sample or parameters are all filters
    ''' </summary>
    Private Function GetGridData(aSamples As List(Of SampleFullDTO), aSkip As Integer, aTake As Integer) _
            As ResultValidationGridDTO
        ' Total counts every sample returned, while rows and cells are built only from the page
        ' taken out of it.
        Dim lSamples = aSamples.Skip(aSkip).Take(aTake).ToList()
        Dim lData As New ResultValidationGridDTO

        lData.Rows = New List(Of ResultValidationGridDTO.RowDto)
        lData.Total = aSamples.Count
        Dim lNumberOfSamples = lSamples.Count
        Const lStatisticsColumns As Integer = 4
        Dim lLayoutDetails = GetLayoutDetails(LayoutType.ConfirmationLayoutDetail, Preferences.LayoutDetail.ToString)
        ' Each row has one cell per sample on the page, then four statistics cells, or one per
        ' layout column when there are more. With 3 samples and four statistics cells a row holds
        ' Cell0..Cell2 for samples and Cell3..Cell6 for statistics. The header numbers its
        ' statistics columns from the same sample count.
        Dim lNumberOfCells As Integer = lNumberOfSamples + Math.Max(lStatisticsColumns, lLayoutDetails.Count)
        Dim lColIndex As Integer = 0

        ' Every parameter from the population result is expanded to its full DTO. Any
        ' AdditionalStyle is appended to StatusStyle1 after a semicolon, so the cell style keeps
        ' the parameter's own status style.
        Dim lParameters = New List(Of ParameterFullDTO)()
        For Each lResultValidationParameter In mResultValidationDataPopulationResults.Parameters
            Dim lParameter = SampleParameters.GetFull(CustomMapper.RndvScPa_FullDtoCompiled(lResultValidationParameter.Parameter))
            If lResultValidationParameter.AdditionalStyle IsNot Nothing Then
                lParameter.StatusStyle1 = lParameter.StatusStyle1 & ";" & lResultValidationParameter.AdditionalStyle
            End If
            lParameters.Add(lParameter)
        Next

        For Each lSample In lSamples
            ' Parameters are matched to the page's samples by SampleId. Parameters whose sample is
            ' not on the page are never placed in a row.
            Dim lSampeResult As IEnumerable(Of ParameterFullDTO) = lParameters.Where(Function(x) x.SampleId = lSample.ID)
            If lSampeResult IsNot Nothing Then
                For Each lParameter In lSampeResult
                    Dim lRow As ResultValidationGridDTO.RowDto = Nothing
                    ' Rows are keyed by parameter short description. The first sample that has a
                    ' parameter creates its row, and later samples with the same description write
                    ' into that row at their own column index.
                    If lData.Rows.Any(Function(p) p.ParameterDescription.Equals(lParameter.ShortDescription)) Then
                        lRow = lData.Rows.Single(Function(p) p.ParameterDescription.Equals(lParameter.ShortDescription))
                    Else
                        lRow = GetNewDataRow(lParameter.ParameterGroup.Value,
                                                       lParameter.ParameterGroupShortDescription,
                                                       lParameter.Parameter.Value,
                                                       lParameter.ShortDescription,
                                                       lParameter.Format, lNumberOfCells)
                        lData.Rows.Add(lRow)
                    End If
                    SetData(lRow, lSample, lParameter, lColIndex)

                    'Set Chart Statistics
                    SetChartStatisticsForParameter(lRow, lParameter, lNumberOfSamples, lLayoutDetails)
                Next
            End If
            ' The column index moves on for every sample, even one without parameters, so data
            ' cell N stays under header column Cells.CellN.
            lColIndex = lColIndex + 1
        Next

        ' Row sequence numbers follow the order in which rows were first created, from 0. This
        ' replaces the placeholder 0 set in GetNewDataRow.
        lColIndex = 0
        For Each lRow In lData.Rows
            lRow.RowSeqNumber = lColIndex
            lColIndex = lColIndex + 1
        Next

        Return lData
    End Function

    Private Function GetNewDataRow(aParameterGroup As Decimal, aParameterGroupShortDescription As String,
                                   aParameter As Decimal, aParameterShortDescription As String,
                                   aFormat As String, aNumberOfCells As Integer) As ResultValidationGridDTO.RowDto
        Dim lDataRow = New ResultValidationGridDTO.RowDto()
        lDataRow.RowSeqNumber = 0
        lDataRow.ParameterDescription = aParameterShortDescription
        lDataRow.ParameterGroupDescription = aParameterGroupShortDescription
        lDataRow.ParameterGroupId = aParameterGroup
        lDataRow.ParameterId = aParameter
        lDataRow.Format = aFormat
        lDataRow.Cells = New Dictionary(Of String, ResultValidationGridDTO.ResultValidationCellDto)()
        ' Every cell key from Cell0 up to the computed count is created up front and marked
        ' NotAvailable. SetData can then look up its key directly, and columns a sample lacks stay
        ' marked unavailable.
        For i As Integer = 0 To aNumberOfCells - 1
            lDataRow.Cells.Add($"Cell{i}",
                               New ResultValidationGridDTO.ResultValidationCellDto() With
                               {
                                   .Status = RnDSuiteGridCellStatus.NotAvailable
                               })
        Next

        Return lDataRow
    End Function

    ''' <summary>
    ''' Dynamically created sample columns
    ''' </summary>
    ''' <param name="mInnerData"></param>
    ''' <param name="aSamples"></param>
    Private Sub PopulateDymanicCells(mInnerData As RnDSuitePivotTableHeaderDTO, aSamples As List(Of SampleFullDTO))
        Dim lHeaderLayout As List(Of Tuple(Of String, String, String))
        ' The same header layout is read once and used for every sample column. Its tuples supply
        ' a property name in Item2 and a caption in Item3.
        lHeaderLayout = Layout.GetHeaderLayout(Session.Task, Preferences.resultValHeaderLy)
        ' The cell index counts samples from 0 in list order, matching the column index
        ' GetGridData uses for the same page.
        Dim lCellIndex As Integer = 0
        For Each lSample In aSamples
            mInnerData.Cells.Add(New RndSuitePivotTableHeaderCellDTO() With
                               {
                                   .Editable = False,
                                   .DataObject = $"Cells.Cell{lCellIndex}",
                                   .Style = lSample.StatusStyle1,
                                   .CellRows = GetSampleCustomHeaderContent(lHeaderLayout, lSample)
                               })
            lCellIndex = lCellIndex + 1
        Next
    End Sub

    Private Function GetSampleCustomHeaderContent(aHeaderLayout As List(Of Tuple(Of String, String, String)),
                                                  aSampleHeaderDto As SampleHeaderDTO) As List(Of RndSuitePivotTableHeaderCellRowsDTO)
        ' With a layout, each row shows the sample property named by Item2, read through
        ' PivotTableHelper.GetProp, under the caption in Item3. Without one, the column holds only
        ' the sample's code mask.
        If aHeaderLayout IsNot Nothing Then
            Dim lCellContent As String
            Dim lShortDescription As String

            Dim lContent As New List(Of RndSuitePivotTableHeaderCellRowsDTO)
            For Each lFields As Tuple(Of String, String, String) In aHeaderLayout
                lCellContent = lFields.Item2
                lShortDescription = lFields.Item3
                lContent.Add(New RndSuitePivotTableHeaderCellRowsDTO() With
                                {
                                    .LYPropertyCaption = lShortDescription,
                                    .DisplayedValue = PivotTableHelper.GetProp(aSampleHeaderDto, lCellContent),
                                    .FormatValue = ""
                                })
            Next

            Return lContent
        Else
            Return New List(Of RndSuitePivotTableHeaderCellRowsDTO) From
                   {
                       New RndSuitePivotTableHeaderCellRowsDTO() With
                       {
                           .LYPropertyCaption = aSampleHeaderDto.CodeMask,
                           .DisplayedValue = aSampleHeaderDto.CodeMask,
                           .FormatValue = ""
                       }
                   }
        End If
    End Function

    Private Sub SetData(aRow As ResultValidationGridDTO.RowDto, aSample As SampleHeaderDTO,
                        aParameter As ParameterFullDTO, aIndex As Integer)
        ' The key must already exist, because GetNewDataRow created it. An index past the created
        ' cells would throw.
        Dim lCell = aRow.Cells($"Cell{aIndex}")
        lCell.SampleId = aSample.ID
        lCell.ParameterGroupNode = aParameter.ParameterGroupNode
        lCell.ParameterGroup = aParameter.ParameterGroup
        lCell.ParameterNode = aParameter.ParameterNode
        lCell.Parameter = aParameter.Parameter
        lCell.Version = aParameter.Version
        lCell.LifeCycle = aParameter.LifeCycle
        lCell.LifeCycleVersion = aParameter.LifeCycleVersion
        lCell.LifeCycleDescription = aParameter.LifeCycleDescription
        lCell.Status = aParameter.Status
        lCell.StatusDescription = aParameter.StatusDescription
        lCell.Active = aParameter.Active
        lCell.AllowModify = aParameter.AllowModify
        lCell.Comment = aParameter.Comment
        lCell.LastComment = aParameter.LastComment
        lCell.Style = aParameter.StatusStyle1
        ' The cell always ends up marked Editable here, for sample cells and statistics cells
        ' alike, whatever status the parameter carried.
        lCell.Status = RnDSuiteGridCellStatus.Editable
        lCell.Value = aParameter.ValueS
        lCell.NumericValue = aParameter.ValueF
        lCell.Unit = aParameter.Unit
        lCell.Format = aParameter.Format
        lCell.HasAttributes = aParameter.HasAttributes
        ' Specs are sorted by Type. When the parameter has no specs the cell keeps whatever Specs
        ' it already held.
        If aParameter.AllSpecs IsNot Nothing Then
            lCell.Specs = (From x In aParameter.AllSpecs
                           Order By x.Type
                           Select New ResultValidationGridDTO.SpecDto() With
                           {
                               .HighDeviation = x.HighDeviation,
                               .HighLimit = x.HighLimit,
                               .HighSpec = x.HighSpec,
                               .LowDeviation = x.LowDeviation,
                               .LowLimit = x.LowLimit,
                               .LowSpec = x.LowSpec,
                               .RelativeHighDeviation = x.RelativeHighDeviation,
                               .RelativeLowDeviation = x.RelativeLowDeviation,
                               .Target = x.Target,
                               .Type = x.Type,
                               .WarningLimit = x.WarningLimit,
                               .WarningSpec = x.WarningSpec,
                               .WarningTarget = x.WarningTarget
                           }).ToList()
        End If
    End Sub

    ''' <summary>
    ''' if there is any layout field for chart differentand than statistics, it will just retrieved S.QC...
    ''' </summary>
    ''' <param name="aRow"></param>
    ''' <param name="aParameter"></param>
    ''' <param name="aNumberOfSamples"></param>
    ''' <param name="aLayoutDetails"></param>
    Private Sub SetChartStatisticsForParameter(aRow As ResultValidationGridDTO.RowDto, aParameter As ParameterFullDTO,
                                               aNumberOfSamples As Integer, aLayoutDetails As IQueryable(Of LayoutDetailDTO))
        ' With no layout details there are no statistics columns. The chart is not queried and the
        ' cells past the sample columns stay NotAvailable.
        If aLayoutDetails.Count <> 0 Then
            ' Only the first active-data-point chart for this sample parameter is used.
            Dim lParameterChart As ChartFullDTO = Chart.GetFullChartsForParameterWithActiveDataPoints(
                aParameter.SampleId,
                aParameter.ParameterGroup, aParameter.ParameterGroupNode,
                aParameter.Parameter, aParameter.ParameterNode).FirstOrDefault()
            ' Each statistics cell gets a negative sample id, -1, -2 and so on by layout column,
            ' which keeps it apart from real sample ids.
            Dim lStatColumn As Integer = -1
            Dim lError As Double = 0
            For lColumnPrefForStatistics As Integer = 0 To aLayoutDetails.Count - 1
                lError = 0
                Dim lChartColumnType As String = aLayoutDetails.ElementAt(lColumnPrefForStatistics).ColumnTypeDescription
                If lParameterChart IsNot Nothing Then
                    ' Each layout column's type description is matched to a chart statistic name.
                    ' An unmatched type, a missing chart or an empty statistic all give 0.
                    Select Case lChartColumnType
                        Case ChartStatisticsColumns.SqcAverage.ToString()
                            lError = If(lParameterChart.SqcAverage.HasValue, lParameterChart.SqcAverage.Value, 0)
                        Case ChartStatisticsColumns.SqcMin.ToString()
                            lError = If(lParameterChart.SqcMin.HasValue, lParameterChart.SqcMin.Value, 0)
                        Case ChartStatisticsColumns.SqcMax.ToString()
                            lError = If(lParameterChart.SqcMax.HasValue, lParameterChart.SqcMax.Value, 0)
                        Case ChartStatisticsColumns.SqcStandardDeviation.ToString()
                            lError = If(lParameterChart.SqcStandardDeviation.HasValue,
                                        lParameterChart.SqcStandardDeviation.Value, 0)
                    End Select
                End If
                Dim lHeader As New SampleHeaderDTO() With
                           {
                              .ID = lStatColumn
                           }

                ' The statistic is formatted with the parameter's own format, and both the
                ' formatted decimal and its string form go into the cell. For example, with 3
                ' samples a layout of SqcAverage then SqcMax fills Cell3 and Cell4 with sample ids
                ' -1 and -2.
                Dim lFormattedError = mValueFormatter.FormatResult(Convert.ToDecimal(lError), String.Empty,
                                                                   aParameter.Format)
                Dim lParameterStat = New ParameterFullDTO() With
                        {
                            .ValueF = CType(lFormattedError.DecimalValue, Double?),
                            .ValueS = lFormattedError.StringValue,
                            .Format = aParameter.Format,
                            .StatusStyle1 = "color: #000000;",
                            .HasAttributes = False
                        }
                SetData(aRow, lHeader, lParameterStat, aNumberOfSamples + lColumnPrefForStatistics)
                lStatColumn -= 1
            Next
        End If
    End Sub
#End Region
End Class
End Namespace
