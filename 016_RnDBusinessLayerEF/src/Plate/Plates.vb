Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Common.DynamicQueryHelper
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.EF.Layout
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Plate
Imports RnD.Common.ExpressionFactoryHelper
Imports RnD.Model.EF

Namespace Plate
    ''' <summary>
    ''' The plates' task list and count (RndvPl), the active plates, and the plates and requests
    ''' linked through RndvRqPl.
    ''' </summary>
    Public Class Plates
        Inherits SessionObject
        Implements IPlates

        ''' <summary>
        ''' Friend, so a Plates object is only built inside this assembly, on a session that already
        ''' exists.
        ''' </summary>
        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' A scanned element is compared with PL.
        ''' </summary>
        Friend Overloads Shared Function FindSingleElementByIdImplementation(ByVal aScannedElement As Decimal) As Expression(Of Func(Of RndvPl, Boolean))
            ' The comparison is returned as an expression tree, not a compiled delegate, so it can
            ' be combined into a database query. GetHeaders and GetCount both hand it to
            ' GetScanningExpression through a FindSingleElementById delegate.
            Return Function(x) x.PL = aScannedElement
        End Function

        Public Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aLayoutFields As List(Of String), aOrderBy As String, aSkip As Integer, aTake As Integer, aScannedElements As Decimal(), Optional aFilterExpression As String = Nothing) As ODataWrapper(Of PlateFullDTO) Implements IPlates.GetHeaders
            ' The scanned elements become a filter over RndvPl through the PL comparison above.
            ' That filter is passed to the query helper as it is.
            Dim lScanningExpression = GetScanningExpression(aScannedElements, New FindSingleElementById(Of RndvPl, Decimal)(AddressOf FindSingleElementByIdImplementation))
            ' This is called only for its effect before the query is built. Its result is not
            ' used, and aLayoutFields itself is not passed on to DynamicQueryHelper.GetHeaders.
            LayoutHelpers.AdditionalMappingFields(aLayoutFields)
            ' Rows are projected with RndvPl_FullDto, the same mapper GetCount passes. They are
            ' ordered by aOrderBy and paged by aSkip and aTake.
            Return DynamicQueryHelper.GetHeaders(aTaskFilters, CustomMapper.RndvPl_FullDto, aOrderBy, aSkip, aTake, lScanningExpression, False, aFilterExpression)
        End Function

        ''' <summary>
        ''' Built from the same filters and expressions as GetHeaders, so the total matches the
        ''' rows it pages.
        ''' </summary>
        Public Function GetCount(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aScannedElements As Decimal(), Optional aFilterExpression As String = Nothing) As Integer Implements IPlates.GetCount
            Dim lScanningExpression = GetScanningExpression(aScannedElements, New FindSingleElementById(Of RndvPl, Decimal)(AddressOf FindSingleElementByIdImplementation))
            Return DynamicQueryHelper.GetCount(aTaskFilters, CustomMapper.RndvPl_FullDto, aOrderBy, lScanningExpression, aFilterExpression)
        End Function

        Public Function GetActivePlates() As IQueryable(Of Decimal) Implements IPlates.GetActivePlates
            ' Only rows whose ACTIVE equals NullableBool.True are kept, so both False and unset
            ' rows are excluded. The result is a deferred query of PL values that runs when it is
            ' enumerated.
            Return Session.Context.RndvPl.Where(Function(x) x.ACTIVE = RnD.Common.Enums.NullableBool.True).Select(Function(x) x.PL)
        End Function

        Public Function GetPlatesActive() As IQueryable(Of PlateFullDTO) Implements IPlates.GetPlatesActive
            ' This uses the same filter as GetActivePlates but projects full DTOs instead of IDs.
            ' It applies no ordering.
            Return Session.Context.RndvPl.Where(Function(x) x.ACTIVE = RnD.Common.Enums.NullableBool.True).Select(CustomMapper.RndvPl_FullDto)
        End Function

        ''' <summary>
        ''' The plates linked to the request, in the link's sequence (SEQ).
        ''' </summary>
        Public Function GetChildPlates(ByVal aRequestId As Decimal?, ByVal aLayoutFields As List(Of String)) As IQueryable(Of PlateFullDTO) Implements IPlates.GetChildPlates
            ' aLayoutFields only reaches AdditionalMappingFields; the query below does not read
            ' it.
            LayoutHelpers.AdditionalMappingFields(aLayoutFields)
            ' Sorting by SEQ is applied to the link rows before they are projected to plates.
            ' Links whose RndvPl navigation is Nothing are dropped, and a request with no links
            ' gives an empty result.
            Return Session.Context.RndvRqPl.Where(Function(x) x.RQ = aRequestId).OrderBy(Function(x) x.SEQ).
                Select(Function(x) x.RndvPl).Where(Function(x) x IsNot Nothing).Select(CustomMapper.RndvPl_FullDto)
        End Function

        Public Function GetParentRequests(ByVal aPlateID As Decimal) As IQueryable(Of RequestFullDTO) Implements IPlates.GetParentRequests
            ' There is one result row per link row and no ordering, unlike GetChildPlates. Links
            ' with no RndvRq are dropped.
            Return Session.Context.RndvRqPl.Where(Function(x) x.PL = aPlateID).
                Select(Function(x) x.RndvRq).Where(Function(x) x IsNot Nothing).Select(CustomMapper.RndvRq_FullDto)
        End Function

        Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
            Get
                ' The helper is created on first use and then kept, so GetHeaders and GetCount
                ' share one helper bound to this object's session.
                If mDynamicQuery Is Nothing Then mDynamicQuery = New DynamicQueryHelper(Session)
                Return mDynamicQuery
            End Get
        End Property
        ''' <summary>
        ''' Backing field of the DynamicQueryHelper property; it stays Nothing until first use.
        ''' </summary>
        Private mDynamicQuery As DynamicQueryHelper

    End Class
End Namespace
