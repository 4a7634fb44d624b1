Imports System.Collections.Generic
Imports System.Linq
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Pricebook
    Public Interface IPrices

        ''' <summary>
        ''' Returns header information for prices
        ''' </summary>
        ''' <param name="aTaskFilters">Filter based on a task data</param>
        ''' <param name="aSkip"></param>
        ''' <param name="aTake"></param>
        ''' <returns>Prices header information</returns>
        ''' <remarks></remarks>

        Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer) As ODataWrapper(Of PriceHeaderDTO)
        ''' <summary>
        ''' Unpaged overload: no order, skip or take. It returns a query the caller can compose
        ''' further.
        ''' </summary>
        Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO)) As IQueryable(Of PriceHeaderDTO)

        ''' <summary>
        ''' Paged like GetHeaders, and it also takes layout fields and an optional filter
        ''' expression.
        ''' </summary>
        Function GetHeadersForOpenWizard(aTaskFilters As List(Of TaskFilterDTO), aLayoutFields As List(Of String), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aFilterExpression As String = Nothing) As ODataWrapper(Of PriceHeaderDTO)
        ''' <summary>
        ''' Has no skip or take. Pass the same filters, order and filter expression as the paged
        ''' call so the count matches.
        ''' </summary>
        Function GetCount(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, Optional aFilterExpression As String = Nothing) As Integer

        ''' <summary>
        ''' Return prices related information like dropdowndata.
    	''' </summary>
        ''' <param name="aType">The type that will be filter for.</param>
        ''' <param name="aDescription">The description that will be filter for.</param>
        ''' <param name="aSkip">Records to be skiped.</param>
        ''' <param name="aTake">Records to be taken.</param>
        ''' <returns>Price related information.</returns>
        ''' <remarks></remarks>
        Function GetPriceDropdownInfo(ByVal aType As String, ByVal aDescription As String, ByVal aSkip As Integer, ByVal aTake As Integer) As ODataWrapper(Of PriceDropdownInfoDTO)

        ''' <summary>
        ''' Gets price types.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetPriceTypes(aStandardOnly As Boolean) As ODataWrapper(Of PriceTypeDTO)
    End Interface
End Namespace
