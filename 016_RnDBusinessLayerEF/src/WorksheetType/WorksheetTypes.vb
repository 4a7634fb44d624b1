' Serves worksheet-type records from the session context's RndvWt set as header or full DTOs, for
' grids, OData queries and a complete configuration download. Grid paging and counting go through
' a DynamicQueryHelper built from the same session. That helper gets
' FindSingleElementByIdImplementation as a delegate so it can turn scanned ids into a filter. The
' other methods query the context directly with CustomMapper projections. GetHeadersWithAttributes
' is the one method that loads rows into memory, fills in attribute links, and then maps them.
Imports System.Data.Entity
Imports System.Data.Entity.Infrastructure
Imports System.Linq.Expressions
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.WorksheetType
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace WorksheetType
	Public Class WorksheetTypes
		Inherits SessionObject
		Implements IWorksheetTypes

		''' <summary>
		''' Created once in the constructor and shared by GetActiveHeaders and GetCount.
		''' </summary>
		Private Property DynamicQueryHelper As DynamicQueryHelper

#Region "Constructor"
		Public Sub New(aSession As ISession(Of RnDConnection))
			MyBase.New(aSession)
			DynamicQueryHelper = New DynamicQueryHelper(aSession)
		End Sub
#End Region

#Region "Get for grid"

		Public Function GetActiveHeaders(aTaskFilterDtos As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer,
		ByVal Optional aScannedElements As Decimal() = Nothing, ByVal Optional aFilterExpression As String = Nothing) As ODataWrapper(Of WorksheetTypeHeaderDTO) Implements IWorksheetTypes.GetActiveHeaders
			Dim findSingleElementByIdExpression = New DynamicQueryHelper.FindSingleElementById(Of RndvWt, Decimal)(AddressOf FindSingleElementByIdImplementation)
			Dim scanningExpression As Expression(Of Func(Of RndvWt, Boolean)) = Nothing
			' When no scanned ids are given, scanningExpression stays Nothing and no scanning
			' restriction is passed on.
			If aScannedElements IsNot Nothing Then scanningExpression = DynamicQueryHelper.GetScanningExpression(aScannedElements, findSingleElementByIdExpression)
			Return DynamicQueryHelper.GetTemplateHeaders(Of RndvWt, WorksheetTypeHeaderDTO)(aTaskFilterDtos, CustomMapper.RndvWt_HeaderDto, aOrderBy, aSkip, aTake, scanningExpression, aFilterExpression)
		End Function

		Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String,
		ByVal Optional aScannedElements As Decimal() = Nothing, ByVal Optional aFilterExpression As String = Nothing) As Integer Implements IWorksheetTypes.GetCount
			Dim findSingleElementByIdExpression = New DynamicQueryHelper.FindSingleElementById(Of RndvWt, Decimal)(AddressOf FindSingleElementByIdImplementation)
			Dim scanningExpression As Expression(Of Func(Of RndvWt, Boolean))
			' GetCount passes the same filters, order and scanning restriction as
			' GetActiveHeaders, without skip and take.
			If aScannedElements IsNot Nothing Then scanningExpression = DynamicQueryHelper.GetScanningExpression(aScannedElements, findSingleElementByIdExpression)
			Return DynamicQueryHelper.GetCount(Of RndvWt, WorksheetTypeHeaderDTO)(aTaskFilters, CustomMapper.RndvWt_HeaderDto, aOrderBy, scanningExpression, aFilterExpression)
		End Function

#End Region


#Region "Get headers only"
		Friend Function GetAllWorksheetType() As IQueryable(Of WorksheetTypeHeaderDTO) Implements IWorksheetTypes.GetAllWorksheetType
			Return Session.Context.RndvWt.Select(CustomMapper.RndvWt_HeaderDto)
		End Function

		Friend Function GetActiveWorksheetType() As IQueryable(Of WorksheetTypeHeaderDTO) Implements IWorksheetTypes.GetActiveWorksheetType
			' Rows whose ACTIVE is anything other than NullableBool.True, including a null value,
			' are left out.
			Return Session.Context.RndvWt.Where(Function(x) x.ACTIVE = NullableBool.True).Select(CustomMapper.RndvWt_HeaderDto)
		End Function


#End Region

#Region "Get headers and further data - according to ODATA query"

		Friend Function GetHeaders(aOqo As ODataQueryOptions(Of WorksheetTypeFullDTO)) As IQueryable(Of WorksheetTypeFullDTO) Implements IWorksheetTypes.GetHeaders
			Dim query As IQueryable(Of WorksheetTypeFullDTO)
			Dim coreQuery As IQueryable(Of WorksheetTypeFullDTO) = Session.Context.RndvWt.Select(CustomMapper.RndvWt_FullDto)
			' Without query options, the whole projected set is returned as it is, with no
			' filtering and no AsNoTracking.
			If aOqo Is Nothing Then
				query = coreQuery
			Else
				' ApplyTo runs the client's OData filter, ordering and paging on top of the
				' full-DTO projection.
				query = aOqo.ApplyTo(coreQuery).AsNoTracking().AsQueryable()
			End If
			Return query
		End Function

#End Region

#Region "Get headers and ALL related attributes - used to download the whole WT Cfgs for later import"

		Friend Function GetHeadersWithAttributes() As IQueryable(Of WorksheetTypeFullDTO) Implements IWorksheetTypes.GetHeadersWithAttributes
			' Loads every worksheet type with its RndvWtAu collection eagerly and materializes the
			' list. The loop below then changes entities in memory, not query expressions.
			Dim lUvst = Session.Context.RndvWt.Include(String.Format("{0}", Utils.GetPropertyName(Of RndvWt, ICollection(Of RndvWtAu))(Function(x) x.RndvWtAu))).Select(Function(x) x).ToList()
			For Each lUvs In lUvst
				For Each lUvsAu In lUvs.RndvWtAu
					' Only links whose AU_VERSION is -1 are resolved to the currently active
					' attribute. Other links are left as loaded.
					If lUvsAu.AU_VERSION <> -1 Then Continue For
					' The context's Local cache is checked first, so an attribute already loaded
					' costs no extra query. SingleOrDefault throws if more than one active row
					' exists for the same AU.
					Dim lActiveAttribute = Session.Context.RndvAu.Local.SingleOrDefault(Function(x) x.AU = lUvsAu.AU AndAlso x.ACTIVE = NullableBool.True)
					If lActiveAttribute Is Nothing Then
						lActiveAttribute = Session.Context.RndvAu.SingleOrDefault(Function(x) x.AU = lUvsAu.AU AndAlso x.ACTIVE = NullableBool.True)
					End If
					' If no active attribute is found, RndvAu is set to Nothing.
					lUvsAu.RndvAu = lActiveAttribute
				Next
			Next
			' Uses the compiled mapper because the source is an in-memory list. AsQueryable only
			' wraps that list.
			Return lUvst.Select(CustomMapper.RndvWt_FullDtoCompiled).AsQueryable
		End Function

#End Region

#Region "Find single element"

		Friend Shared Function FindSingleElementByIdImplementation(aScannedElement As Decimal) As Expression(Of Func(Of RndvWt, Boolean))
			' The equality predicate on WT that DynamicQueryHelper uses to match one scanned id.
			Return Function(x) x.WT = aScannedElement
		End Function

#End Region

	End Class
End Namespace
