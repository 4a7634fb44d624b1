' Builds the data and header objects for a pivot grid in which each row is one parameter of a
' parameter group and each column is one sample. GetPivotTableDataSource gives a PivotTableDTO to
' a private builder. The builder lays out rows from the first sample, then fits each later sample
' into existing rows or inserts new ones, keeping row sequence numbers and a registry of filled
' cells in step. GetPivotTableHeaderDataSource builds the matching header, whose sample columns
' bind to the same Cell{index} keys the data rows use. Both builders need their input set before
' Populate runs, and reading Data earlier throws.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports System.Globalization
Imports LorriVio.Logger
Namespace PivotTable.Helpers
  Public NotInheritable Class PivotTableHelper

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(PivotTableHelper))

    ''' <summary>
    ''' The private constructor keeps the class from being instantiated, since every member is
    ''' Shared or nested.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' A new builder per call keeps row and registry state from carrying over between calls.
    ''' </summary>
    Public Shared Function GetPivotTableDataSource(ByVal aPivotTableDto As PivotTableDTO) As PivotTableDataDTO
      Dim lDs = New PivotTableDataSource() With {
        .PivotTableDto = aPivotTableDto}
      lDs.PopulateData()
      Return lDs.Data
    End Function

    ''' <summary>
    ''' Layout may be Nothing, in which case each sample column shows only its CodeMask.
    ''' </summary>
    Public Shared Function GetPivotTableHeaderDataSource(ByVal aSampleFullDtos As List(Of SampleFullDTO), ByVal aLayout As List(Of Tuple(Of String, String, String))) As RnDSuitePivotTableHeaderDTO
      Dim lHs = New PivotTableHeaderSource() With {
        .SampleFullDtOs = aSampleFullDtos,
        .Layout = aLayout}
      lHs.PopulateHeader()
      Return lHs.Data
    End Function

    ''' <summary>
    ''' Reads a public property by name through reflection on the runtime type and returns it as
    ''' text. A missing property or a Nothing value gives an empty string, and a Nothing object
    ''' throws when GetType is called.
    ''' </summary>
    Friend Shared Function GetProp(ByVal aBaseObject As Object, ByVal aPropertyName As String) As String
      Dim lProperty = aBaseObject.GetType().GetProperty(aPropertyName)
      Dim lValue As Object = Nothing
      If lProperty IsNot Nothing Then
        Dim lPropertyValue As Object = lProperty.GetValue(aBaseObject, Nothing)
        If lPropertyValue IsNot Nothing Then
          lValue = lPropertyValue
        End If
      End If
      ' DateTimeOffset values get a fixed invariant-culture form that includes the offset, so the
      ' text does not depend on the current culture; other values use their own ToString.
      If TypeOf lValue Is DateTimeOffset Then
        lValue = CType(lValue, DateTimeOffset).ToString("yyyy-MM-dd HH:mm:ss zzz", CultureInfo.InvariantCulture)
      End If
      If lValue IsNot Nothing Then
        Return lValue.ToString()
      Else
        Return String.Empty
      End If
    End Function

    ''' <summary>
    ''' Holds the state of one build: the output rows, the registry of filled row and sample pairs,
    ''' and mRowIndex, which counts rows created and so is the append position.
    ''' </summary>
    Private Class PivotTableDataSource

      Private mPivotTableDto As PivotTableDTO
      Private mInnerData As PivotTableDataDTO
      Private mHandledCells As List(Of CellHandlingRegistryItem)
      Private mRowIndex As Integer

      ''' <summary>
      ''' Setting a new DTO discards any earlier result, so Data throws until PopulateData runs
      ''' again.
      ''' </summary>
      Public Property PivotTableDto As PivotTableDTO
        Private Get
          Return mPivotTableDto
        End Get
        Set(ByVal value As PivotTableDTO)
          mInnerData = Nothing
          mPivotTableDto = value
        End Set
      End Property

      Public ReadOnly Property Data As PivotTableDataDTO
        Get
          If mInnerData Is Nothing Then
            Throw New BusinessException("If data-source was not generated its data cannot be retrieved.")
          End If
          Return mInnerData
        End Get
      End Property

      ''' <summary>
      ''' Resets all build state first. The first sample lays out the initial rows, then each later
      ''' sample in order reuses or inserts rows; the index passed on picks the Cell key, so it must
      ''' match the sample's position in Samples.
      ''' </summary>
      Public Sub PopulateData()
        If PivotTableDto Is Nothing Then
          Throw New BusinessException("Pivot table data-source cannot be generated without having a PivotTableDto specified.")
        End If
        mInnerData = New PivotTableDataDTO With {
          .Rows = New List(Of PivotTableDataDTO.RowDto)}
        mHandledCells = New List(Of CellHandlingRegistryItem)
        mRowIndex = 0
        ' With no samples lLastIndex is -1, the loop does not run and Data ends up with no rows.
        Dim lLastIndex = PivotTableDto.Samples.Count - 1
        If lLastIndex > -1 Then
          PopulateFirstDataColumn(PivotTableDto.Samples.First())
        End If
        For lIndex = 1 To lLastIndex
          PopulateDataColumn(PivotTableDto.Samples.Skip(lIndex).First(), lIndex)
        Next
        ' Total is taken from NrSamples, not from the number of samples processed here.
        Data.Total = PivotTableDto.NrSamples
      End Sub

      Private Sub PopulateFirstDataColumn(ByVal aSample As SampleHeaderDTO)
        ' Because LINQ OrderBy is a stable sort, the second OrderBy becomes the primary key and
        ' the first survives as tie-break, so parameters come out ordered by group node, then
        ' parameter node.
        For Each lParameter In PivotTableDto.SampleParameterAssociation(aSample.ID.Value).OrderBy(Function(x) x.ParameterNode).OrderBy(Function(x) x.ParameterGroupNode)
          ' A match means the same group and parameter already appeared for this first sample, so
          ' the repeat gets its own row placed right after the last such row instead of at the
          ' end.
          Dim lQuery = QueryRowsAllowingSimilarItems(lParameter.ParameterGroup.Value, lParameter.Parameter.Value)
          ' First throws if the sample has no group entry matching both the group node and the
          ' group ID of the parameter.
          Dim lParameterGroup = PivotTableDto.SampleParameterGroupAssociation(aSample.ID.Value).First(Function(x) x.ParameterGroupNode.Value = lParameter.ParameterGroupNode.Value AndAlso x.ParameterGroup.Value = lParameter.ParameterGroup.Value)
          Dim lRow As PivotTableDataDTO.RowDto
          If lQuery.Any() Then
            lRow = GetNewDataRowAfterASimilarParameter(lQuery, lParameter.ParameterGroup.Value, lParameterGroup.Description, lParameter.Parameter.Value, lParameter.Description, lParameter.Format)
          Else
            lRow = GetNewDataRow(lParameter.ParameterGroup.Value, lParameterGroup.Description, lParameter.Parameter.Value, lParameter.Description, lParameter.Format)
          End If
          SetData(lRow, aSample, lParameter, 0)
        Next
      End Sub

      Private Sub PopulateDataColumn(ByVal aSample As SampleHeaderDTO, ByVal aIndex As Integer)
        ' Later samples use the same ordering as the first column, but GetUnhandledDataRow decides
        ' whether an existing row can be reused before any row is created.
        For Each lParameter In PivotTableDto.SampleParameterAssociation(aSample.ID.Value).OrderBy(Function(x) x.ParameterNode).OrderBy(Function(x) x.ParameterGroupNode)
          Dim lParameterGroup = PivotTableDto.SampleParameterGroupAssociation(aSample.ID.Value).First(Function(x) x.ParameterGroupNode.Value = lParameter.ParameterGroupNode.Value AndAlso x.ParameterGroup.Value = lParameter.ParameterGroup.Value)
          Dim lRow = GetUnhandledDataRow(aSample.ID.Value, lParameter.ParameterGroup.Value, lParameterGroup.Description, lParameter.Parameter.Value, lParameter.Description, lParameter.Format)
          SetData(lRow, aSample, lParameter, aIndex)
        Next
      End Sub

      ''' <summary>
      ''' The key Cell{aIndex} already exists because every row is created with one cell per sample,
      ''' so the dictionary lookup does not miss.
      ''' </summary>
      Private Sub SetData(ByVal aRow As PivotTableDataDTO.RowDto, ByVal aSample As SampleHeaderDTO, ByVal aParameter As ParameterFullDTO, ByVal aIndex As Integer)
        Dim lCell = aRow.Cells(String.Format("Cell{0}", aIndex))
        lCell.Style = aParameter.StatusStyle1
        ' A cell is editable only when modification is allowed and the parameter has no execution
        ' end date. Cells never reached by SetData keep their NotAvailable status.
        lCell.Status = If(aParameter.AllowModify = AllowModify.Yes AndAlso Not aParameter.ExecutionEndDate.HasValue, RnDSuiteGridCellStatus.Editable, RnDSuiteGridCellStatus.ReadOnly)
        lCell.ParameterGroupNode = aParameter.ParameterGroupNode
        lCell.ParameterNode = aParameter.ParameterNode
        lCell.SampleId = aSample.ID
        lCell.Value = aParameter.ValueS
        lCell.NumericValue = aParameter.ValueF
        lCell.Unit = aParameter.Unit
        lCell.Format = aParameter.Format
        lCell.HasAttributes = aParameter.HasAttributes
        lCell.StatusID = aParameter.Status
        lCell.LifeCycleID = aParameter.LifeCycle
        lCell.LifeCycleDescription = aParameter.LifeCycleDescription
        lCell.ReanalysisAllowed = aParameter.ReanalysisAllowed
        ' When AllSpecs is Nothing the cell's Specs are left untouched; otherwise they are copied
        ' ordered by Type.
        If aParameter.AllSpecs IsNot Nothing Then
          lCell.Specs = aParameter.AllSpecs.OrderBy(Function(x) x.Type).Select(Function(x) New PivotTableDataDTO.SpecDto With {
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
            .WarningTarget = x.WarningTarget}).ToList()
        End If
        ' Registering the row and sample pair stops a later repeat of the same parameter in this
        ' sample from landing in this row again.
        mHandledCells.Add(New CellHandlingRegistryItem With {
          .RowSeqNumber = aRow.RowSeqNumber,
          .SampleId = aSample.ID.Value})
      End Sub

      ''' <summary>
      ''' Without aIndex the row is appended at mRowIndex, which equals the current row count. With
      ''' aIndex, every row and registry entry at or after that position moves down by one, so
      ''' sequence numbers keep matching list positions. Example: with rows 0, 1, 2 and aIndex 2,
      ''' old row 2 becomes 3, the new row takes 2 and mRowIndex goes from 3 to 4.
      ''' </summary>
      Private Function GetNewDataRow(ByVal aParameterGroup As Decimal, ByVal aParameterGroupShortDescription As String, ByVal aParameter As Decimal, ByVal aParameterShortDescription As String, ByVal aFormat As String, Optional ByVal aIndex As Integer = -1) As PivotTableDataDTO.RowDto
        If aIndex < 0 Then
          aIndex = mRowIndex
        Else
          For Each lRow In mInnerData.Rows
            If lRow.RowSeqNumber >= aIndex Then
              lRow.RowSeqNumber += 1
            End If
          Next
          For Each lHandled In mHandledCells
            If lHandled.RowSeqNumber >= aIndex Then
              lHandled.RowSeqNumber += 1
            End If
          Next
        End If
        Dim lNewRow = New PivotTableDataDTO.RowDto With {
          .RowSeqNumber = aIndex,
          .ParameterDescription = aParameterShortDescription,
          .ParameterGroupDescription = aParameterGroupShortDescription,
          .ParameterGroupId = aParameterGroup,
          .ParameterId = aParameter,
          .Format = aFormat,
          .Cells = New Dictionary(Of String, PivotTableDataDTO.CellDto)}
        ' Insert comes after the renumbering so the new row itself is not shifted. aIndex must lie
        ' between 0 and the row count, or List.Insert throws.
        mInnerData.Rows.Insert(aIndex, lNewRow)
        Dim lCellIndex = 0
        ' One placeholder cell per sample in Samples, keyed Cell0 to CellN-1, each marked
        ' NotAvailable until SetData fills it.
        For Each lSample In PivotTableDto.Samples
          lNewRow.Cells.Add(String.Format("Cell{0}", lCellIndex), New PivotTableDataDTO.CellDto With {
            .Status = RnDSuiteGridCellStatus.NotAvailable})
          lCellIndex += 1
        Next
        mRowIndex += 1
        Return lNewRow
      End Function

      ''' <summary>
      ''' Picks the row for a parameter of a later sample. It takes the lowest-numbered row with the
      ''' same group and parameter that this sample has not filled yet, or else a new row after the
      ''' last such row, or else a new row at the end. Example: if rows 3 and 7 hold the parameter
      ''' and this sample already filled 3, row 7 is used; if it filled both, a new row 8 is
      ''' inserted.
      ''' </summary>
      Private Function GetUnhandledDataRow(ByVal aSampleId As Decimal, ByVal aParameterGroupId As Decimal, ByVal aParameterGroupShortDescription As String, ByVal aParameterId As Decimal, ByVal aParameterShortDescription As String, ByVal aFormat As String) As PivotTableDataDTO.RowDto
        Dim lRow As PivotTableDataDTO.RowDto
        Dim lQuerySimilarItemsAllowed = QueryRowsAllowingSimilarItems(aParameterGroupId, aParameterId)
        ' The query is deferred, so it reads mHandledCells as it stands each time it is
        ' enumerated.
        Dim lQueryUnhandled = lQuerySimilarItemsAllowed.Where(Function(xRow) Not mHandledCells.Any(Function(x) x.SampleId = aSampleId AndAlso x.RowSeqNumber = xRow.RowSeqNumber))
        If lQueryUnhandled.Any() Then
          lRow = lQueryUnhandled.OrderBy(Function(x) x.RowSeqNumber).First()
        ElseIf lQuerySimilarItemsAllowed.Any() Then
          lRow = GetNewDataRowAfterASimilarParameter(lQuerySimilarItemsAllowed, aParameterGroupId, aParameterGroupShortDescription, aParameterId, aParameterShortDescription, aFormat)
        Else
          lRow = GetNewDataRow(aParameterGroupId, aParameterGroupShortDescription, aParameterId, aParameterShortDescription, aFormat)
        End If
        Return lRow
      End Function

      ''' <summary>
      ''' Matches on both group ID and parameter ID. The result is a deferred view over the live row
      ''' list, so rows inserted after the call are seen on the next enumeration.
      ''' </summary>
      Private Function QueryRowsAllowingSimilarItems(ByVal aParameterGroupId As Decimal, ByVal aParameterId As Decimal) As IQueryable(Of PivotTableDataDTO.RowDto)
        Return mInnerData.Rows.Where(Function(xRow) xRow.ParameterGroupId = aParameterGroupId AndAlso xRow.ParameterId = aParameterId).AsQueryable()
      End Function

      Private Function GetNewDataRowAfterASimilarParameter(ByVal aQuerySimilarItemsAllowed As IQueryable(Of PivotTableDataDTO.RowDto), ByVal aParameterGroupId As Decimal, ByVal aParameterGroupShortDescription As String, ByVal aParameterId As Decimal, ByVal aParameterShortDescription As String, ByVal aFormat As String) As PivotTableDataDTO.RowDto
        ' Callers check that the query has items before calling, so First does not fail here.
        Dim lLastSimilarRow = aQuerySimilarItemsAllowed.OrderByDescending(Function(x) x.RowSeqNumber).First()
        Return GetNewDataRow(aParameterGroupId, aParameterGroupShortDescription, aParameterId, aParameterShortDescription, aFormat, lLastSimilarRow.RowSeqNumber + 1)
      End Function

      ''' <summary>
      ''' One entry per filled cell. RowSeqNumber is renumbered together with the rows whenever a
      ''' row is inserted at or above it.
      ''' </summary>
      Private Class CellHandlingRegistryItem
        Public Property SampleId As Decimal
        Public Property RowSeqNumber As Integer
      End Class

    End Class

    ''' <summary>
    ''' Builds the grid header: a fixed group column, a parameter column whose rows caption the
    ''' layout fields, and one column per sample whose rows hold that sample's values for the same
    ''' fields.
    ''' </summary>
    Friend Class PivotTableHeaderSource

      Private mInnerData As RnDSuitePivotTableHeaderDTO
      Private mSampleFullDTOs As List(Of SampleFullDTO)
      Private mLayout As List(Of Tuple(Of String, String, String))

      Public ReadOnly Property Data As RnDSuitePivotTableHeaderDTO
        Get
          If mInnerData Is Nothing Then
            Throw New BusinessException("If data-source was not generated its data cannot be retrieved.")
          End If
          Return mInnerData
        End Get
      End Property

      ''' <summary>
      ''' Like Layout, setting this clears any earlier result.
      ''' </summary>
      Public Property SampleFullDtOs As List(Of SampleFullDTO)
        Private Get
          Return mSampleFullDTOs
        End Get
        Set(ByVal value As List(Of SampleFullDTO))
          mInnerData = Nothing
          mSampleFullDTOs = value
        End Set
      End Property

      Public Property Layout As List(Of Tuple(Of String, String, String))
        Private Get
          Return mLayout
        End Get
        Set(ByVal value As List(Of Tuple(Of String, String, String)))
          mInnerData = Nothing
          mLayout = value
        End Set
      End Property

      ''' <summary>
      ''' Only the sample list is required; Layout may stay Nothing.
      ''' </summary>
      Public Sub PopulateHeader()
        If SampleFullDtOs Is Nothing Then
          Throw New BusinessException("Pivot table header-data-source cannot be generated without having a list of Sample headers specified.")
        End If
        mInnerData = New RnDSuitePivotTableHeaderDTO With {
          .Cells = New List(Of RndSuitePivotTableHeaderCellDTO)}
        mInnerData.Cells.Add(New RndSuitePivotTableHeaderCellDTO With {
          .Editable = False,
          .DataObject = "ParameterGroupDescription",
          .CellRows = New List(Of RndSuitePivotTableHeaderCellRowsDTO) From {
            New RndSuitePivotTableHeaderCellRowsDTO With {
              .LYPropertyCaption = "Parameter Group",
              .DisplayedValue = "Parameter Group",
              .FormatValue = ""}}})
        ' This column's rows are the layout captions, one per field, so they sit beside the sample
        ' rows built from the same layout. With no layout the column has no rows.
        mInnerData.Cells.Add(New RndSuitePivotTableHeaderCellDTO With {
          .Editable = False,
          .DataObject = "ParameterDescription",
          .Style = "color: #464646;",
          .CellRows = GetPivotTableSampleLayoutFields()})
        PopulateDymanicCells()
      End Sub

      ''' <summary>
      ''' Columns bind to Cells.Cell{index} by list position, so they line up with the data cells
      ''' only when this list is in the same order as the samples used for the data.
      ''' </summary>
      Private Sub PopulateDymanicCells()
        Dim lIndex = 0
        For Each lSample In SampleFullDtOs
          mInnerData.Cells.Add(New RndSuitePivotTableHeaderCellDTO With {
            .Editable = True,
            .DataObject = String.Format("Cells.Cell{0}", lIndex),
            .Style = lSample.StatusStyle1,
            .CellRows = GetSampleCustomHeaderContent(lSample)})
          lIndex += 1
        Next
      End Sub

      ''' <summary>
      ''' Without a layout, each sample column shows just its CodeMask as both caption and value.
      ''' </summary>
      Private Function GetSampleCustomHeaderContent(ByVal aSampleFullDto As SampleFullDTO) As List(Of RndSuitePivotTableHeaderCellRowsDTO)
        Dim lResult As List(Of RndSuitePivotTableHeaderCellRowsDTO)
        If Me.Layout IsNot Nothing Then
          lResult = GetLayoutResult(aSampleFullDto, Me.Layout)
        Else
          lResult = New List(Of RndSuitePivotTableHeaderCellRowsDTO) From {
            New RndSuitePivotTableHeaderCellRowsDTO With {
              .LYPropertyCaption = aSampleFullDto.CodeMask,
              .DisplayedValue = aSampleFullDto.CodeMask,
              .FormatValue = "C20"}}
        End If
        Return lResult
      End Function

      Private Function GetPivotTableSampleLayoutFields() As List(Of RndSuitePivotTableHeaderCellRowsDTO)
        Dim lResult = New List(Of RndSuitePivotTableHeaderCellRowsDTO)
        If Me.Layout IsNot Nothing Then
          For Each lField In Me.Layout
            lResult.Add(New RndSuitePivotTableHeaderCellRowsDTO With {
              .LYPropertyCaption = lField.Item3,
              .DisplayedValue = lField.Item3,
              .FormatValue = ""})
          Next
        End If
        Return lResult
      End Function

      ''' <summary>
      ''' Each layout tuple is read as type, then property name or attribute ID, then caption.
      ''' AU_VTP fields collect every attribute with that ID, the ShortDescription standard property
      ''' gets format C20, and any other field reads the named property through GetProp with no
      ''' format.
      ''' </summary>
      Public Shared Function GetLayoutResult(ByVal aDto As IHasInfocardsAndAttributes, ByVal aLayout As List(Of Tuple(Of String, String, String))) As List(Of RndSuitePivotTableHeaderCellRowsDTO)
        Dim lResult = New List(Of RndSuitePivotTableHeaderCellRowsDTO)
        For Each lField In aLayout
          Dim lIsAttribute = lField.Item1 = "AU_VTP"
          Dim lPropertyName = lField.Item2
          Dim lCaption = lField.Item3
          If lIsAttribute Then
            ' Decimal.Parse uses the current culture and throws if the field name is not a number.
            Dim lAttributes = aDto.Attributes.Where(Function(x) x.ID.Value = Decimal.Parse(lPropertyName)).ToList()
            ' When no attribute matches, no row is added, so the result can be shorter than the
            ' layout.
            If lAttributes.Any() Then
              Dim lValues = String.Empty
              Dim lFormats = String.Empty
              For Each lAttribute In lAttributes
                ' Each pass adds a separator before the new item, so both strings start with a
                ' separator that Remove drops (", " for values, "," for formats). For example,
                ' formats F1 and F2 give ",F1,F2", which becomes "F1,F2".
                lValues = String.Format("{0}, {1}", lValues, lAttribute.Value)
                lFormats = String.Format("{0},{1}", lFormats, lAttribute.Format)
              Next
              lResult.Add(New RndSuitePivotTableHeaderCellRowsDTO With {
                .LYPropertyCaption = lCaption,
                .DisplayedValue = lValues.Remove(0, 2),
                .FormatValue = lFormats.Remove(0, 1)})
            End If
          ElseIf lField.Item1.Equals("STDPROP_VTP") AndAlso lField.Item2.Equals("ShortDescription") Then
            lResult.Add(New RndSuitePivotTableHeaderCellRowsDTO With {
              .LYPropertyCaption = lCaption,
              .DisplayedValue = PivotTableHelper.GetProp(aDto, lPropertyName),
              .FormatValue = "C20"})
          Else
            lResult.Add(New RndSuitePivotTableHeaderCellRowsDTO With {
              .LYPropertyCaption = lCaption,
              .DisplayedValue = PivotTableHelper.GetProp(aDto, lPropertyName),
              .FormatValue = ""})
          End If
        Next
        Return lResult
      End Function

    End Class

  End Class
End Namespace
