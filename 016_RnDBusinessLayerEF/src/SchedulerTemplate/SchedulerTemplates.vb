' Serves scheduler template header lists as full DTOs, either through OData query options or
' through task filters, layout fields, ordering, paging and scanned ids. GetHeaders and GetCount
' build the same scanning predicate from scanned template ids and the same DTO projection, so a
' count matches the rows a header query would page through. Both hand the query work to a
' DynamicQueryHelper that is created on first use and then kept for the life of this instance.
Imports RnD.BusinessLayer.Interfaces.ProcessAttribute
Imports RnD.BusinessLayer.Interfaces.ProcessAttributeGroup
Imports RnD.BusinessLayer.Interfaces.SchedulerTemplate
Imports RnD.BusinessLayer.EF.Base
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports System.Web.Http.OData
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.EF.Metadata
Imports RnD.BusinessLayer.EF.Common.DynamicQueryHelper
Imports RnD.Common.ExpressionFactoryHelper
Imports RnD.BusinessLayer.EF.Attribute
Imports RnD.BusinessLayer.EF.ProcessAttribute
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Model.EF

Namespace SchedulerTemplate
    Public Class SchedulerTemplates
        Inherits SessionObject
        Implements ISchedulerTemplates


        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Friend Function GetSchedulerTemplatesHeader(ByVal aOqo As ODataQueryOptions(Of SchedulerTemplateFullDTO)) As IQueryable(Of SchedulerTemplateFullDTO) Implements ISchedulerTemplates.GetSchedulerTemplatesHeader
            Dim lResult = Session.Context.RndvScht.Select(CustomMapper.RndvScht_FullDto)
            ' With no options the projection is returned as it is; otherwise the OData filters,
            ' ordering and paging are applied and the results are not tracked.
            If aOqo Is Nothing Then Return lResult
            Return aOqo.ApplyTo(lResult).AsNoTracking.AsQueryable
        End Function

        ''' <summary>
        ''' The predicate matches only on SCHT, so every version of a scanned template number
        ''' qualifies.
        ''' </summary>
        Friend Overloads Shared Function FindSingleElementByIdImplementation(ByVal aScannedElement As Decimal) As Expression(Of Func(Of RndvScht, Boolean))
            Return Function(x) x.SCHT = aScannedElement
        End Function


        ''' <summary>
        ''' The scanned ids are turned into a predicate through FindSingleElementByIdImplementation,
        ''' and the layout fields are passed to LayoutHelpers before the query runs.
        ''' </summary>
        Public Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), ByVal aLayoutFields As List(Of String), aOrderBy As String, aSkip As Integer, aTake As Integer, aScannedElements() As Decimal, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of SchedulerTemplateFullDTO) Implements ISchedulerTemplates.GetHeaders
            Dim lScanningExpression = GetScanningExpression(aScannedElements, New FindSingleElementById(Of RndvScht, Decimal)(AddressOf FindSingleElementByIdImplementation))
            Dim lSelectExpression = CustomMapper.RndvScht_FullDto
            LayoutHelpers.AdditionalMappingFields(aLayoutFields)
            Return DynamicQueryHelper.GetHeaders(aTaskFilters, lSelectExpression, aOrderBy, aSkip, aTake, lScanningExpression, False, aFilterExpression)
        End Function

        ''' <summary>
        ''' Uses the same scanning and projection as GetHeaders but takes no paging or layout
        ''' fields, and returns only the row count.
        ''' </summary>
        Public Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aScannedElements() As Decimal, Optional aFilterExpression As String = Nothing) As Integer Implements ISchedulerTemplates.GetCount
            Dim lScanningExpression = GetScanningExpression(aScannedElements, New FindSingleElementById(Of RndvScht, Decimal)(AddressOf FindSingleElementByIdImplementation))
            Dim lSelectExpression = CustomMapper.RndvScht_FullDto
            Return DynamicQueryHelper.GetCount(aTaskFilters, lSelectExpression, aOrderBy, lScanningExpression, aFilterExpression)
        End Function

        Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
            Get
                ' Created lazily with this object's session, then shared by GetHeaders and
                ' GetCount.
                If mDynamicQuery Is Nothing Then mDynamicQuery = New DynamicQueryHelper(Session)
                Return mDynamicQuery
            End Get
        End Property
        Private mDynamicQuery As DynamicQueryHelper


    End Class
End Namespace
