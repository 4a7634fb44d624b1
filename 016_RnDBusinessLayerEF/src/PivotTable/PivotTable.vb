' Serves paged pivot-table data for the samples of a request, and writes edited cell values back
' to sample parameters. GetHeaderDataSource and GetDataSource both go through GetSamples.
' GetSamples checks for an active task and layout, loads every sample header with user names and
' attributes, sorts the headers by the layout's sort columns, and only then applies skip and take.
' GetPivotTable adds per-sample parameter and parameter-group lists and the total sample count
' before a helper shapes the DTO. Update validates and saves each edited cell, then throws all
' collected errors together.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.EF.Sample
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace PivotTable
    Partial Public Class PivotTable : Inherits BusinessObject
        Implements RnD.BusinessLayer.Interfaces.PivotTable.IPivotTable
        ''' <summary>
        ''' Only code in the same assembly can construct this object; the session goes to the base
        ''' class and is reused by every helper object created below.
        ''' </summary>
        Friend Sub New(aSession As Interfaces.ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Each of the four helper properties below builds its business object with the shared
        ''' session on first access and keeps it for the life of this instance.
        ''' </summary>
        Private mSampleParameterSpecs As SampleParametersSpecs
        Private ReadOnly Property SampleParameterSpecs As SampleParametersSpecs
            Get
                If mSampleParameterSpecs Is Nothing Then mSampleParameterSpecs = New SampleParametersSpecs(Session)
                Return mSampleParameterSpecs
            End Get
        End Property

        Private mSampleAttributes As SampleAttributes
        Private ReadOnly Property SampleAttributes As SampleAttributes
            Get
                If mSampleAttributes Is Nothing Then mSampleAttributes = New SampleAttributes(Session)
                Return mSampleAttributes
            End Get
        End Property

        Private mLayout As Layout.Layout
        Private ReadOnly Property Layout As Layout.Layout
            Get
                If mLayout Is Nothing Then mLayout = New Layout.Layout(Session)
                Return mLayout
            End Get
        End Property

        Private mSampleParameters As SampleParameters
        Private ReadOnly Property SampleParameters As SampleParameters
            Get
                If mSampleParameters Is Nothing Then mSampleParameters = New SampleParameters(Session)
                Return mSampleParameters
            End Get
        End Property

        ''' <summary>
        ''' The header rows come from GetSamples with the same skip and take as GetDataSource, so
        ''' headers and data line up when both are called with the same arguments.
        ''' </summary>
        Public Function GetHeaderDataSource(aRequestId As Decimal, aSkip As Int32, aTake As Int32) As RnDSuitePivotTableHeaderDTO Implements RnD.BusinessLayer.Interfaces.PivotTable.IPivotTable.GetHeaderDataSource
            Dim lSamples = GetSamples(aRequestId, aSkip, aTake)
            Dim lPivotTableLayoutColumns As List(Of Tuple(Of String, String, String)) = Layout.GetHeaderLayout(Session.Task, Preferences.rqlistScHeaderLy)
            Return Helpers.PivotTableHelper.GetPivotTableHeaderDataSource(lSamples, lPivotTableLayoutColumns)
        End Function

        Public Function GetDataSource(aRequestId As Decimal, aSkip As Int32, aTake As Int32) As PivotTableDataDTO Implements RnD.BusinessLayer.Interfaces.PivotTable.IPivotTable.GetDataSource
            Return Helpers.PivotTableHelper.GetPivotTableDataSource(GetPivotTable(aRequestId, aSkip, aTake))
        End Function

        Public Sub Update(aPivotTableSavableDataDto As PivotTableSavableDataDTO) Implements RnD.BusinessLayer.Interfaces.PivotTable.IPivotTable.Update
            Dim lExceptions = New List(Of Exception)

            For Each iRow As PivotTableSavableDataDTO.RowDTO In aPivotTableSavableDataDto.Rows
                For Each iCell As PivotTableSavableDataDTO.CellDTO In iRow.Cells
                    ' A parameter is identified by five parts. The row supplies the group and
                    ' parameter ids, and each cell supplies the sample and both node numbers.
                    Dim lParameterEntity = Session.Context.RndvScPa.FindFast(Session.Context, iCell.SampleId, iRow.ParameterGroupId, iCell.ParameterGroupNode, iRow.ParameterId, iCell.ParameterNode)
                    If lParameterEntity Is Nothing Then
                        lExceptions.Add(New RnD.Common.Exceptions.BusinessException(String.Format("Parameter with id {0} and node {1} from parameter group with id {2} and node {3} from sample {4} was not found!", iRow.ParameterId, iCell.ParameterNode, iRow.ParameterGroupId, iCell.ParameterGroupNode, iCell.SampleId)))
                        Continue For
                    End If
                    ' A parameter with an execution end date is treated as finished, so its result
                    ' is locked.
                    If lParameterEntity.EXEC_END_DATE.HasValue Then
                        lExceptions.Add(New RnD.Common.Exceptions.BusinessException(String.Format("Parameter with id {0} and node {1} from parameter group with id {2} and node {3} from sample {4} has its execution end date set, its result cannot be changed!", iRow.ParameterId, iCell.ParameterNode, iRow.ParameterGroupId, iCell.ParameterGroupNode, iCell.SampleId)))
                        Continue For
                    End If

                    ' The entity is copied onto a stub, so authorization and saving work on the
                    ' stub rather than on the tracked entity.
                    Dim lParameter = New Stubs.ParameterStub()
                    Common.CustomMapper.Map(lParameterEntity, lParameter)
                    Dim lAuthorization = Session.Authorizer.GetParameterAuthorization(lParameter, False)
                    If lAuthorization.IsAuthorized = False Then
                        lExceptions.Add(New RnD.Common.Exceptions.BusinessException(lAuthorization.AuthorizationResultMessage))
                    Else
                        ' Both the numeric and the text value from the cell overwrite the stored
                        ' values, even when one of them is empty.
                        lParameter.ValueF = iCell.NumericValue
                        lParameter.ValueS = iCell.Value
                        ' Each valid cell is handed to UpdateStub as soon as it passes, so cells
                        ' before or after a failing one are still processed.
                        SampleParameters.UpdateStub(lParameter)
                    End If
                Next
            Next
            ' For example, two unknown cells and one unauthorized cell produce one
            ' AggregateException containing three BusinessExceptions.
            If lExceptions.Any Then
                Throw New AggregateException(lExceptions)
            End If
        End Sub

        Private Function GetSamples(aRequestId As Decimal, aSkip As Int32, aTake As Int32) As List(Of SampleFullDTO)
            ' The task must match both id and type and be flagged active; the session's task id is
            ' converted to Decimal for the comparison.
            Dim lActiveTk = Session.Context.RndvTk.FirstOrDefault(Function(tk) tk.TK = CType(Session.Task.Task, Decimal) AndAlso tk.TK_TP = Session.Task.TaskType AndAlso tk.ACTIVE = NullableBool.True)
            If lActiveTk Is Nothing Then
                Throw New RnD.Common.Exceptions.BusinessException($"There's no active task of type '{Session.Task.TaskType}' and id '{Session.Task.Task}' in the database!")
            End If
            ' The header layout id is resolved from the task type, the active task's short
            ' description and the preference's description, and must point to an active layout
            ' row.
            Dim lLyId = Layout.GetLayoutIdForTaskType(Session.Task.TaskType, lActiveTk.SHORT_DESC, Preferences.rqlistScHeaderLy.GetDescription())
            Dim lActiveLayout = Session.Context.RndvLy.SingleOrDefault(Function(x) x.LY = lLyId AndAlso x.ACTIVE = NullableBool.True)
            If lActiveLayout Is Nothing Then
                Throw New RnD.Common.Exceptions.BusinessException(String.Format("There's no active layout of type '{0}' in the database!", "rnd_sc_header"))
            Else
                ' All headers of the request are loaded into memory, so the sorting below covers
                ' the full set and paging happens only at the end.
                Dim lSamples = New Sample.Samples(Session).GetHeaders(aRequestId).ToList()

                Dim lNameLoader = New Common.UserNameLoader( Session )
                For Each lSample As SampleFullDTO In lSamples
                    lNameLoader.Load( lSample )
                    lSample.Attributes = SampleAttributes.GetHeaders(lSample.ID)
                Next

                ' The list is wrapped as a queryable so it can be ordered by a dynamic sort string
                ' and chained with ThenBy.
                Dim lSortedSamples = lSamples.AsQueryable

                Dim lSortByString = String.Empty
                Dim lSortByVlaue = False
                For Each lRndvLyDetails In lActiveLayout.RndvLyDetails
                    ' COL_TP holds "type@field". A value without "@" leaves only one part, and
                    ' reading index 1 then throws.
                    Dim iCol_TP_Parts = lRndvLyDetails.COL_TP.Split("@"c)
                    Dim lType = iCol_TP_Parts(0)
                    Dim iField = iCol_TP_Parts(1)

                    'column type is attributes
                    If lType = LayoutColumnType.Attribute.GetDescription() Then
                        ' For example, attribute columns X ascending and Y descending build "X,Y
                        ' desc,". The trailing comma is removed before ordering, and the order
                        ' follows the layout detail order, not SEQ.
                        If lRndvLyDetails.COL_ASC = "A" Then
                            lSortByString &= $"{iField},"
                            lSortByVlaue = True
                        End If
                        If lRndvLyDetails.COL_ASC = "D" Then
                            lSortByString &= $"{iField} desc,"
                            lSortByVlaue = True
                        End If
                    End If
                Next
                ' The flag also records that an ordering already exists, which the next loop uses
                ' to choose ThenBy over OrderBy.
                If lSortByVlaue Then
                    lSortByString = lSortByString.Remove(lSortByString.Length - 1, 1)
                    lSortedSamples = lSortedSamples.OrderByMultiple(lSortByString)
                End If

                'sort according to layout seq
                For Each lRndvLyDetails In lActiveLayout.RndvLyDetails.OrderBy(Function(x) x.SEQ)
                    Dim iCol_TP_Parts = lRndvLyDetails.COL_TP.Split("@"c)
                    Dim lType = iCol_TP_Parts(0)
                    Dim iField = iCol_TP_Parts(1)
                    If Not String.IsNullOrEmpty(lRndvLyDetails.COL_ASC) Then
                        'order ascending by Vol/Wt
                        If lRndvLyDetails.COL_ASC = "A" AndAlso lType = "AU_VTP" Then
                            If lSortByVlaue Then
                                ' The cast relies on an earlier ordering step having produced
                                ' lSortedSamples, which the flag guarantees.
                                lSortedSamples = DirectCast(lSortedSamples, IOrderedQueryable(Of SampleFullDTO)) _
                                        .ThenBy(Function(x) If(x.Attributes.OrderBy(Function(y) y.Sequence).FirstOrDefault(Function(z) z.ID.Value = decimal.Parse(iField)) IsNot Nothing, x.Attributes.OrderBy(Function(y) y.Sequence).FirstOrDefault(Function(z) z.ID.Value = decimal.Parse(iField)).Value, Nothing))
                            Else
                                lSortedSamples = lSortedSamples.OrderBy(Function(x) If(x.Attributes.OrderBy(Function(y) y.Sequence).FirstOrDefault(Function(z) z.ID.Value = decimal.Parse(iField)) IsNot Nothing, x.Attributes.OrderBy(Function(y) y.Sequence).FirstOrDefault(Function(z) z.ID.Value = decimal.Parse(iField)).Value, Nothing))
                                ' Setting the flag makes any later AU_VTP column chain with ThenBy
                                ' instead of replacing this order.
                                lSortByVlaue = True
                            End If
                        End If
                        'order descending by Vol/Wt
                        If lRndvLyDetails.COL_ASC = "D" AndAlso lType = "AU_VTP" Then
                            If lSortByVlaue Then
                                ' This is the descending counterpart of the ascending case: it
                                ' chains when an order exists and otherwise starts a new one.
                                lSortedSamples = DirectCast(lSortedSamples, IOrderedQueryable(Of SampleFullDTO)) _
                                        .ThenByDescending(Function(x) If(x.Attributes.OrderBy(Function(y) y.Sequence).FirstOrDefault(Function(z) z.ID.Value = decimal.Parse(iField)) IsNot Nothing, x.Attributes.OrderBy(Function(y) y.Sequence).FirstOrDefault(Function(z) z.ID.Value = decimal.Parse(iField)).Value, Nothing))
                            Else
                                lSortedSamples = lSortedSamples.OrderByDescending(Function(x) If(x.Attributes.OrderBy(Function(y) y.Sequence).FirstOrDefault(Function(z) z.ID.Value = decimal.Parse(iField)) IsNot Nothing, x.Attributes.OrderBy(Function(y) y.Sequence).FirstOrDefault(Function(z) z.ID.Value = decimal.Parse(iField)).Value, Nothing))
                                lSortByVlaue = True
                            End If
                        End If
                    End If
                Next
                'if no column was ordered
                If lSortByVlaue = False Then
                    ' When no layout column sorts, samples are ordered by template, then creation
                    ' date. For example, skip 20 and take 10 return positions 21 to 30 of that
                    ' order.
                    Return lSortedSamples.OrderBy(Function(x) x.TemplateId).ThenBy(Function(x) x.CreationDate).Skip(aSkip).Take(aTake).ToList()
                End If

                Return lSortedSamples.Skip(aSkip).Take(aTake).ToList()
            End If
        End Function

        ''' <summary>
        ''' This counts all sample links of the request, independent of paging.
        ''' </summary>
        Private Function GetNumberOfSampels(aRequestId As Decimal) As Int32
            Return Session.Context.RndvRqSc.Count(Function(x) x.RQ = aRequestId)
        End Function

        Private Function GetPivotTable(aRequestId As Decimal, aSkip As Int32, aTake As Int32) As PivotTableDTO
            Dim lPivotTableDto = New PivotTableDTO()

            Dim lSamples = GetSamples(aRequestId, aSkip, aTake)

            Dim lSampleParameters = New SampleParameters(Session)
            ' The dictionary is keyed by sample id, with parameters ordered by group node. A
            ' sample with a null id, or two samples with the same id, makes ToDictionary throw.
            Dim lSampleParameterAssociations = lSamples.ToDictionary(Of Decimal, IEnumerable(Of ParameterFullDTO))(Function(aSample) aSample.ID.Value, Function(aSample) lSampleParameters.GetAll(aSample.ID).OrderBy(Function(x) x.ParameterGroupNode))

            Dim lSampleParameterGroups = New SampleParameterGroups(Session)
            ' Parameter groups are read straight from the sample-group view, projected to DTOs and
            ' materialized per sample of the current page.
            Dim lSampleParameterGroupAssociastions = lSamples.ToDictionary(Of Decimal, IEnumerable(Of ParameterGroupFullDTO))(Function(aSample) aSample.ID.Value, Function(aSample) Session.Context.RndvScPg.Where(Function(x) x.SC = aSample.ID.Value).Select(Function(x) New ParameterGroupFullDTO With {.SampleId = x.SC, .ParameterGroup = x.PG, .ParameterGroupNode = x.PGNODE, .Description = x.DESCRIPTION}).ToList())

            lPivotTableDto.SampleParameterAssociation = lSampleParameterAssociations
            lPivotTableDto.SampleParameterGroupAssociation = lSampleParameterGroupAssociastions
            lPivotTableDto.Samples = lSamples
            ' NrSamples is the request's total, not the page size, so callers can work out the
            ' number of pages.
            lPivotTableDto.NrSamples = GetNumberOfSampels(aRequestId)
            Return lPivotTableDto
        End Function

    End Class

End Namespace
