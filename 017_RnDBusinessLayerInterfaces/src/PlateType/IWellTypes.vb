Imports System.Linq
Imports RnD.BusinessLayer.Interfaces.Model

Namespace PlateType

    ''' <summary>
    ''' Interface offers operation on a list of well types - get header information
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IWellTypes

        
        ''' <summary>
        ''' The OData query options are typed to WellTypeDTO, the same type as the result.
        ''' </summary>
        Function GetHeaders(ByVal aOqo As System.Web.Http.OData.Query.ODataQueryOptions(Of WellTypeDTO)) As IQueryable(Of WellTypeDTO)
        
        ''' <summary>
        ''' Same signature as GetHeaders.
        ''' </summary>
        Function GetFilteredHeaders(ByVal aOqo As System.Web.Http.OData.Query.ODataQueryOptions(Of WellTypeDTO)) As IQueryable(Of WellTypeDTO)

    End Interface
End Namespace
