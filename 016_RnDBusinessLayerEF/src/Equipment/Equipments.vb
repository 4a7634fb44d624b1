' Serves equipment lists from the session's context as DTOs: an unfiltered header query, a list
' with active attribute units attached, and filtered, paged queries. The filtered and paged
' queries go through a DynamicQueryHelper that is created lazily on first use. For barcode
' scanning, each scanned id becomes a predicate through FindSingleElementByIdImplementation, and
' the helper then builds the filter and may reorder the page. The page's attributes are then
' formatted through a lazily created EquipmentAttributes, and both helpers share this object's
' Session.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Equipment
Imports RnD.BusinessLayer.EF.Common
Imports CommonEF = RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Common
Imports RnD.Common.Enums

Namespace Equipment
    Partial Public Class Equipments
        Inherits BusinessObject
        Implements IEquipments

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' Retrieves list of basic Equipment properties
        ''' </summary>
        Public Function GetHeaders() As IQueryable(Of EquipmentFullDTO) Implements IEquipments.GetHeaders
            ' The result stays an IQueryable, so any filter or paging the caller adds still runs
            ' in the database, after the mapping and the sort by ShortDescription.
            Return Session.Context.RndvEq.Select(Function(lEq) lEq).Select(CustomMapper.RndvEqFull_Dto).OrderBy(Function(eq) eq.ShortDescription)
        End Function

        ''' <summary>
        '''Retrieves a list of Equipments with Attributes
        ''' </summary>
        Public Function GetHeadersAttributes() As IQueryable(Of EquipmentFullDTO) Implements IEquipments.GetHeadersAttributes
            ' Loads every equipment row with its RndvEqAu links in one query. ToList materializes
            ' them so the loop below can change the navigations in memory. The include path comes
            ' from an expression, so it follows the property's actual name.
            Dim lRndvEqs = (From lUveq In Session.Context.RndvEq.Include(String.Format("{0}", Utils.GetPropertyName(Of RndvEq, ICollection(Of RndvEqAu))(Function(x) x.RndvEqAu))) Select lUveq).ToList
            'get active Au

            For Each lUveq In lRndvEqs
                For Each lUeqau In lUveq.RndvEqAu
                    ' Only links whose AU_VERSION is -1 are changed: their RndvAu becomes the row
                    ' with the same AU that is flagged ACTIVE.
                    If lUeqau.AU_VERSION = -1 Then
                        ' Rows the context already tracks are searched first, which avoids a
                        ' database query for each link. SingleOrDefault throws if two active rows
                        ' share the AU.
                        Dim lUau As RndvAu = Session.Context.RndvAu.Local.SingleOrDefault(Function(x) x.AU = lUeqau.AU AndAlso x.ACTIVE = NullableBool.True)
                        If lUau Is Nothing Then
                            ' When no active row exists in the database either, the navigation is
                            ' set to Nothing.
                            lUau = Session.Context.RndvAu.SingleOrDefault(Function(x) x.AU = lUeqau.AU AndAlso x.ACTIVE = NullableBool.True)
                        End If
                        lUeqau.RndvAu = lUau
                    End If
                Next
            Next

            ' The compiled mapper runs over the in-memory list. AsQueryable only wraps that list,
            ' so later operators run in memory, not in SQL.
            Return lRndvEqs.Select(CustomMapper.RndvEqFull_DtoCompiled).AsQueryable
        End Function
        Public Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer) As ODataWrapper(Of EquipmentHeaderDTO) Implements IEquipments.GetHeaders
            ' Filtering, ordering and paging are all left to the helper, with the header mapping
            ' and no extra predicate.
            Return DynamicQueryHelper.GetHeaders(Of RndvEq, EquipmentHeaderDTO)(aTaskFilters, CustomMapper.RndvEq_Dto, aOrderBy, aSkip, aTake, Nothing, False, Nothing, Nothing)
        End Function
        ''' <summary>
        ''' Creo este metodo para solucionar el problema de escaneo de equipos en su reporte, ya que arriba en el metodo de GetHeaquers tambien lo utilizan.
        ''' </summary>
        Public Function GetHeadersForOpenWizard(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer, Optional ByVal aScannedElements() As Decimal = Nothing, Optional ByVal aFilterExpression As String = Nothing) As ODataWrapper(Of EquipmentFullDTO) Implements IEquipments.GetHeadersForOpenWizard
            'Implementation that allows to find an element on the scanning of an element and set the rank given the position on the array
            Dim lFindSingleElementById As DynamicQueryHelper.FindSingleElementById(Of RndvEq, Decimal)

            ' The helper calls this delegate for each scanned id to build the filter.
            lFindSingleElementById = AddressOf FindSingleElementByIdImplementation

            Dim lExpressionScanning As Expression(Of Func(Of RndvEq, Boolean)) = Nothing
            ' With no scanned ids the expression stays Nothing and the results are not restricted
            ' to scans.
            If aScannedElements IsNot Nothing Then
                lExpressionScanning = CommonEF.DynamicQueryHelper.GetScanningExpression(Of RndvEq, Decimal)(aScannedElements, lFindSingleElementById)
            End If
            Dim lReturnValue As ODataWrapper(Of EquipmentFullDTO) = DynamicQueryHelper.GetHeaders(Of RndvEq, EquipmentFullDTO)(aTaskFilters, CustomMapper.RndvEqFull_Dto, aOrderBy, aSkip, aTake, lExpressionScanning, False, aFilterExpression, Nothing)
            ' This runs after the page is fetched, so the helper can put the returned items into
            ' scan order, depending on aOrderBy.
            DynamicQueryHelper.OrderByBarcodeScanWhenNeeded(Of EquipmentFullDTO)(aOrderBy, aScannedElements, lReturnValue)
            For Each lItem In lReturnValue.value
                If lItem.Attributes IsNot Nothing Then
                    ' Formatting happens after paging, so only the items on this page are
                    ' processed.
                    lItem.Attributes = EquipmentsAttributes.FormatAttributeValues(lItem.Attributes.ToList)
                End If
            Next
            Return lReturnValue
        End Function
        Public Function GetCount(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, Optional ByVal aFilterExpression As String = Nothing) As Integer Implements IEquipments.GetCount
            ' Uses the same mapping and filters as the paged query but passes no scanning
            ' expression.
            Return DynamicQueryHelper.GetCount(Of RndvEq, EquipmentFullDTO)(aTaskFilters, CustomMapper.RndvEqFull_Dto, aOrderBy, Nothing, aFilterExpression, Nothing)
        End Function

        Friend Shared Function FindSingleElementByIdImplementation(ByVal aScannedElement As Decimal) As Expression(Of Func(Of RndvEq, Boolean))
            ' For example, scanning 1205 gives the predicate x.EQ = 1205.
            Return Function(x) x.EQ = aScannedElement
        End Function

#Region "Proeprties"
        Private ReadOnly Property DynamicQueryHelper As DynamicQueryHelper
            Get
                ' Created on first access, once per instance, and reused for all later queries.
                If mDynamicQuery Is Nothing Then
                    mDynamicQuery = New DynamicQueryHelper(Session)
                End If
                Return mDynamicQuery
            End Get
        End Property
        Private mEquipmentAttributes As EquipmentAttributes
        Private ReadOnly Property EquipmentsAttributes As EquipmentAttributes
            Get
                ' Same lazy pattern: one EquipmentAttributes per instance, built on the shared
                ' Session.
                If mEquipmentAttributes Is Nothing Then
                    mEquipmentAttributes = New EquipmentAttributes(Session)
                End If
                Return mEquipmentAttributes
            End Get
        End Property
#End Region
    End Class
End Namespace
