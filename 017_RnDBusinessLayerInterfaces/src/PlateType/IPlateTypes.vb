Imports RnD.BusinessLayer.Interfaces.Model

Imports System.Linq

Namespace PlateType

    ''' <summary>
    ''' Interface offers operation on a list of plate types - get methods - by all or task related filters
    ''' Get header information - overload methods using the task filtering values
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IPlateTypes

        
        ''' <summary>
        ''' Paged through aSkip and aTake. GetCount with the same filters and order gives the total.
        ''' </summary>
        Function GetActiveHeaders(aTaskFilterDtos As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aScannedElements As Decimal() = Nothing) As ODataWrapper(Of PlateTypeHeaderDTO)
        Function GetCount(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, Optional aScannedElements As Decimal() = Nothing) As Integer
        ''' <summary>
        ''' Returns all plate types as a query. GetActivePlateType is the active-only variant.
        ''' </summary>
        Function GetAllPlateType() As IQueryable(Of PlateTypeHeaderDTO)

        Function GetActivePlateType() As IQueryable(Of PlateTypeHeaderDTO)

        ''' <summary>
        ''' The OData query options are typed to PlateTypeFullDTO, the same type as the result.
        ''' </summary>
        Function GetHeaders(ByVal aOqo As System.Web.Http.OData.Query.ODataQueryOptions(Of PlateTypeFullDTO)) As IQueryable(Of PlateTypeFullDTO)

        ''' <summary>
        ''' Gets the plate types with the properties
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        
        Function GetHeadersWithAttributes() As IQueryable(Of PlateTypeFullDTO)
    End Interface
End Namespace
