' Contract for method definition lists. It exposes all or only active headers through OData
' options, and returns header lists filtered by sample ids. It also gives method cell information,
' either for one method version or without a method argument, plus cell short descriptions and
' layout query sources.
Imports System.Web.Http.OData
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IMethodDefinitions
       Function GetAllHeaders(aOqo As ODataQueryOptions(Of MethodDefinitionFullDTO)) As IQueryable(Of MethodDefinitionFullDTO)
       Function GetActiveHeaders(aOqo As ODataQueryOptions(Of MethodDefinitionFullDTO)) As IQueryable(Of MethodDefinitionFullDTO)
       ''' <summary>
       ''' Filters by nullable sample ids and returns a list rather than a query.
       ''' </summary>
       Function GetFilteredHeaders(aSamples As List(Of Decimal?)) As List(Of MethodDefinitionFullDTO)
       Function GetMethodDefinitionHeaderAttribute() As IQueryable(Of MethodDefinitionFullDTO)
	Function GetMethodCells(aMethodId As Decimal, aVersion As Decimal) As List(Of MethodCellInformationDTO)
	''' <summary>
	''' This overload takes no method id or version.
	''' </summary>
	Function GetMethodCells() As List(Of MethodCellInformationDTO)
	Function GetMethodCellsShortDesc() As List(Of String)
       Function GetHeadersForLayout() As IQueryable(Of MethodCellHeaderDTO)

   End Interface
