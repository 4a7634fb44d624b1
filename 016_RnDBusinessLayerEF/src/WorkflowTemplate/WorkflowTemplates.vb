' Serves workflow template queries over the RndvWfTp view for the current session. Paged header
' lists and their counts go through a lazily created DynamicQueryHelper. That helper takes the
' task filters, the ordering and an optional scan filter built from
' FindSingleElementByIdImplementation. The other methods map the view straight to header or full
' DTOs. They return either composable queries, queries with OData options applied, or in-memory
' results after resolving each template's attribute versions.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.WorkflowTemplate
Imports RnD.Common
Imports RnD.Model.EF
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports System.Web.Http.OData.Query

Namespace WorkflowTemplate
    Public Class WorkflowTemplates
        Inherits SessionObject
        Implements IWorkflowTemplates

        Public Sub New(aSession As ISession(Of RnDConnection))
            MyBase.new(aSession)
        End Sub

        Private mDynamicQuery As DynamicQueryHelper
        Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
            Get
                ' The helper is built on first use and then reused for this object's lifetime,
                ' sharing the same Session.
                If mDynamicQuery Is Nothing Then
                    mDynamicQuery = New DynamicQueryHelper(Session)
                End If
                Return mDynamicQuery
            End Get
        End Property

        ''' <summary>
        ''' Get workflow with active version
        ''' </summary>
        ''' <param name="aTaskFilterDtos"></param>
        ''' <param name="aOrderBy"></param>
        ''' <param name="aSkip"></param>
        ''' <param name="aTake"></param>
        ''' <returns></returns>
        Public Function GetActiveHeaders(aTaskFilterDtos As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aScannedElements As Decimal() = Nothing) As ODataWrapper(Of WorkflowTemplateHeaderDTO) Implements IWorkflowTemplates.GetActiveHeaders
            ' The delegate tells the helper how to turn one scanned id into a predicate on WF_TP,
            ' so the helper can combine several ids into ScanExpr.
            Dim FindSingleByIdFunc As New DynamicQueryHelper.FindSingleElementById(Of RndvWfTp, Decimal)(AddressOf FindSingleElementByIdImplementation)
            Dim ScanExpr As Expression(Of Func(Of RndvWfTp, Boolean)) = Nothing
            ' Without scanned elements, ScanExpr stays Nothing and no scan restriction is passed
            ' to the helper.
            If aScannedElements IsNot Nothing Then
                ScanExpr = DynamicQueryHelper.GetScanningExpression(Of RndvWfTp, Decimal)(aScannedElements, FindSingleByIdFunc)
            End If

            Return DynamicQueryHelper.GetTemplateHeaders(Of RndvWfTp, WorkflowTemplateHeaderDTO)(aTaskFilterDtos, CustomMapper.RndvWfTp_HeaderDto, aOrderBy, aSkip, aTake, ScanExpr, Nothing)
        End Function

        Public Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, Optional aScannedElements As Decimal() = Nothing) As Integer Implements IWorkflowTemplates.GetCount
            Dim FindSingleByIdFunc As New DynamicQueryHelper.FindSingleElementById(Of RndvWfTp, Decimal)(AddressOf FindSingleElementByIdImplementation)
            Dim ScanExpr As Expression(Of Func(Of RndvWfTp, Boolean))
            If aScannedElements IsNot Nothing Then
                ScanExpr = DynamicQueryHelper.GetScanningExpression(Of RndvWfTp, Decimal)(aScannedElements, FindSingleByIdFunc)
            End If

            ' Passes the same filters, mapper, ordering and scan expression as GetActiveHeaders,
            ' but with no skip or take.
            Return DynamicQueryHelper.GetCount(Of RndvWfTp, WorkflowTemplateHeaderDTO)(aTaskFilters, CustomMapper.RndvWfTp_HeaderDto, aOrderBy, ScanExpr, Nothing, Nothing)
        End Function

        Friend Function GetAllWorkflowTemplate() As IQueryable(Of WorkflowTemplateHeaderDTO) Implements IWorkflowTemplates.GetAllWorkflowTemplate
            ' A deferred, unfiltered projection that the caller can still compose before it runs.
            Return Session.Context.RndvWfTp.Select(CustomMapper.RndvWfTp_HeaderDto)
        End Function

        Friend Function GetHeaders(aOqo As ODataQueryOptions(Of WorkflowTemplateFullDTO)) As IQueryable(Of WorkflowTemplateFullDTO) Implements IWorkflowTemplates.GetHeaders
            Dim lPartial As IQueryable(Of WorkflowTemplateFullDTO) = Session.Context.RndvWfTp.Select(CustomMapper.RndvWfTp_FullDto)
            Dim lResult As IQueryable(Of WorkflowTemplateFullDTO)
            ' AsNoTracking is applied only on the OData path, and only there are filtering,
            ' ordering and paging from the options added.
            If aOqo Is Nothing Then
                lResult = lPartial
            Else
                lResult = aOqo.ApplyTo(lPartial).AsNoTracking.AsQueryable
            End If
            Return lResult
        End Function

        ''' <summary>
        ''' Get all workflow templates with the disp attributes
        ''' </summary>
        ''' <returns></returns>
        Friend Function GetHeadersWithAttributes() As IQueryable(Of WorkflowTemplateFullDTO) Implements IWorkflowTemplates.GetHeadersWithAttributes
            ' The Include path comes from a lambda, so it follows the property name. ToList runs
            ' the query, so the loops below work on loaded entities with their attribute links.
            Dim Wf As List(Of RndvWfTp) = (From lUvst In Session.Context.RndvWfTp.Include(String.Format("{0}", Utils.GetPropertyName(Of RndvWfTp, ICollection(Of RndvWfTpAu))(Function(x) x.RndvWfTpAu))) Select lUvst).ToList()
            For Each lWfTp As RndvWfTp In WF
                For Each lWfTpAu As RndvWfTpAu In lWfTp.RndvWfTpAu
                    ' A link with AU_VERSION -1 gets its RndvAu set to the row with the same AU
                    ' whose ACTIVE is True.
                    If lWfTpAu.AU_VERSION = -1 Then
                        ' The tracked Local set is checked first to reuse loaded rows, and the
                        ' database is queried only on a miss. SingleOrDefault throws if more than
                        ' one active row matches.
                        Dim lRndvAu As RndvAu = Session.Context.RndvAu.Local.SingleOrDefault(Function(x) x.AU = lWfTpAu.AU AndAlso x.ACTIVE = RnD.Common.Enums.NullableBool.True)
                        If lRndvAu Is Nothing Then
                            lRndvAu = Session.Context.RndvAu.SingleOrDefault(Function(x) x.AU = lWfTpAu.AU AndAlso x.ACTIVE = RnD.Common.Enums.NullableBool.True)
                        End If
                        lWfTpAu.RndvAu = lRndvAu
                    End If
                Next
            Next

            ' The compiled mapper runs in memory over the list, so any query added to the returned
            ' IQueryable runs as LINQ to Objects.
            Return WF.Select(CustomMapper.RndvWfTp_FullDtoCompiled).AsQueryable()
        End Function

        ''' <summary>
        ''' Builds the per-id predicate, for example an id of 42 gives x.WF_TP = 42.
        ''' </summary>
        Friend Shared Function FindSingleElementByIdImplementation(aScannedElement As Decimal) As Expression(Of Func(Of RndvWfTp, Boolean))
            Return Function(x) x.WF_TP = aScannedElement
        End Function
    End Class
End Namespace
