' Provides read access to plate type records from the session's data context, projecting entity
' rows into header or full DTOs. Counting and active-header queries go through a lazily created
' DynamicQueryHelper. They pass task filters, ordering, paging and an optional scanned-ID
' predicate built from FindSingleElementByIdImplementation. Other methods return the projected
' entity set directly, optionally shaped by OData options. One method loads plate types with their
' attribute links and attaches the active attribute row to links whose version is -1.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Utils
Imports RnD.Model.EF
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.PlateType
Imports System.Web.Http.OData.Query

Namespace PlateType
    Public Class PlateTypes
        Inherits Base.SessionObject
        Implements IPlateTypes


#Region " Constructor "

        Public Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

#End Region

#Region " Private Definitions "
        Private mDynamicQuery As DynamicQueryHelper
        Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
            Get

                ' The helper is created on first use and reused afterwards, so every query method
                ' of this object shares one helper bound to the same session.
                If mDynamicQuery Is Nothing Then
                    mDynamicQuery = New DynamicQueryHelper(Session)
                End If
                Return mDynamicQuery
            End Get
        End Property

#Region "Count"

        Public Function GetCount(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, Optional aScannedElements As Decimal() = Nothing) As Integer Implements IPlateTypes.GetCount
            ' When aScannedElements is Nothing, this local keeps its default value of Nothing and
            ' is passed on to GetCount as such.
            Dim lScanningExpr As Expression(Of Func(Of RndvPlt, Boolean))

            ' The delegate lets the helper turn each scanned decimal into a predicate on the PT
            ' key. It is built even when nothing was scanned.
            Dim lFindSingleElementById As New DynamicQueryHelper.FindSingleElementById(Of RndvPlt, Decimal)(AddressOf FindSingleElementByIdImplementation)
            If aScannedElements IsNot Nothing Then lScanningExpr = DynamicQueryHelper.GetScanningExpression(aScannedElements, lFindSingleElementById)

            Return DynamicQueryHelper.GetCount(Of RndvPlt, PlateTypeHeaderDTO)(aTaskFilters, CustomMapper.RndvPlt_HeaderDto, aOrderBy, lScanningExpr, Nothing, Nothing)
        End Function

#End Region


#Region "Get All Plate Type"
        Public Function GetAllPlateType() As IQueryable(Of PlateTypeHeaderDTO) Implements IPlateTypes.GetAllPlateType

            Return Session.Context.RndvPlt.Select(CustomMapper.RndvPlt_HeaderDto)
        End Function
#End Region

#Region "Get Active Plate Type"
        Function GetActivePlateType() As IQueryable(Of PlateTypeHeaderDTO) Implements IPlateTypes.GetActivePlateType
            ' Only rows flagged active are kept, and they are sorted by description inside the
            ' query before projection.
            Return Session.Context.RndvPlt.Where(Function(x) x.ACTIVE = NullableBool.True) _
                            .OrderBy(Function(x) x.DESCRIPTION) _
                            .Select(CustomMapper.RndvPlt_HeaderDto)
        End Function
#End Region

#Region " Get Headers "

        ''' <summary>
        ''' Returns a queryable of plate headers.
        ''' </summary>
        ''' <param name="aOqo">Odata query options received for filtering and sorting and paging the data</param>
        ''' <returns>List of plate header DTOs in accordance with filtering and sorting and paging options</returns>
        Public Function GetHeaders(ByVal aOqo As ODataQueryOptions(Of PlateTypeFullDTO)) As IQueryable(Of PlateTypeFullDTO) Implements IPlateTypes.GetHeaders
            Dim lLocalResult As IQueryable(Of PlateTypeFullDTO)
            Dim lResult As IQueryable(Of PlateTypeFullDTO)

            lResult = Session.Context.RndvPlt.Select(CustomMapper.RndvPlt_FullDto)

            ' Without OData options, the unfiltered projection is returned unchanged. Otherwise
            ' the options apply filtering, sorting and paging, and change tracking is turned off.
            lLocalResult = If(aOqo Is Nothing, lResult, aOqo.ApplyTo(lResult).AsNoTracking().AsQueryable())

            Return lLocalResult
        End Function

        Public Function GetHeadersWithAttributes() As IQueryable(Of PlateTypeFullDTO) Implements IPlateTypes.GetHeadersWithAttributes
            ' Include eagerly loads each plate type's attribute links, and ToList runs the query
            ' immediately, so the loop below works on materialized entities.
            Dim lPlt = Session.Context.RndvPlt.Include($"{Utils.GetPropertyName(Of RndvPlt, ICollection(Of RndvPltAu))(Function(x) x.RndvPltAu)}").Select(Function(lUvst) lUvst).ToList()

            For Each lPltFE In lPlt
                For Each lPltAu In lPltFE.RndvPltAu
                    ' Links with version -1 are resolved to the attribute row that is currently
                    ' active for the same AU.
                    If lPltAu.AU_VERSION = -1 Then
                        ' The context's Local cache is searched first to reuse already tracked
                        ' entities without a database round trip. SingleOrDefault throws if more
                        ' than one active row matches.
                        Dim lAu = Session.Context.RndvAu.Local.SingleOrDefault(Function(x) x.AU = lPltAu.AU AndAlso x.ACTIVE = NullableBool.True)
                        If lAu Is Nothing Then lAu = Session.Context.RndvAu.SingleOrDefault(Function(x) x.AU = lPltAu.AU AndAlso x.ACTIVE = NullableBool.True)
                        lPltAu.RndvAu = lAu
                    End If
                Next
            Next

            ' The compiled mapper runs over the in-memory list, so the returned queryable is LINQ
            ' to Objects rather than a database query.
            Return lPlt.Select(CustomMapper.RndvPlt_FullDtoCompiled).AsQueryable
        End Function

#End Region

#Region " GetActiveHeaders "

        Public Function GetActiveHeaders(aTaskFilterDtos As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aScannedElements As Decimal() = Nothing) As ODataWrapper(Of PlateTypeHeaderDTO) Implements IPlateTypes.GetActiveHeaders
            Dim lScanningExpr As Expression(Of Func(Of RndvPlt, Boolean)) = Nothing

            Dim lFindSingleElementById As New DynamicQueryHelper.FindSingleElementById(Of RndvPlt, Decimal)(AddressOf FindSingleElementByIdImplementation)
            If aScannedElements IsNot Nothing Then lScanningExpr = DynamicQueryHelper.GetScanningExpression(aScannedElements, lFindSingleElementById)

            Return DynamicQueryHelper.GetTemplateHeaders(Of RndvPlt, PlateTypeHeaderDTO)(aTaskFilterDtos, CustomMapper.RndvPlt_HeaderDto, aOrderBy, aSkip, aTake, lScanningExpr, Nothing)
        End Function

        Friend Shared Function FindSingleElementByIdImplementation(aScannedElement As Decimal) As Expression(Of Func(Of RndvPlt, Boolean))
            ' Matches the plate type whose PT equals the scanned value; for example, scanning 42
            ' yields the predicate x.PT = 42.
            Return Function(x) x.PT = aScannedElement
        End Function

#End Region

#End Region

    End Class
End Namespace
