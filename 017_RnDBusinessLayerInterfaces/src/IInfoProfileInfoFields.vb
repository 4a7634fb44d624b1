' Contract for info fields within info profiles. It returns the field definitions of one profile
' version and field lists selected by OData options or task filters, mostly narrowed by info field
' type. It also exposes query sources for layouts and task keys, and updates a field's documents
' from a new and an old definition.
Imports System.Web.Http.OData
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IInfoProfileInfoFields

	Function GetHeaders(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal) As IEnumerable(Of InfoProfileInfoFieldDefinitionHeaderDTO)

	Function GetAllHeaders(aOqo As ODataQueryOptions(Of InfoFieldFullDTO), aInfoFieldType As Decimal) As IQueryable(Of InfoFieldFullDTO)
	''' <summary>
	''' Paged task-filter variant that returns an ODataWrapper rather than a query.
	''' </summary>
	Function GetAllActiveHeaders(aTaskFilterDtos As List(Of TaskFilterDTO), OrderBy As String, Skip As Integer, Take As Integer, aInfoFieldType As Decimal) As ODataWrapper(Of InfoFieldFullDTO)

	Function GetAllHeadersAttributes(aInfoFieldType As Decimal) As IQueryable(Of InfoFieldFullDTO)
	Function GetHeadersForLayout() As IQueryable(Of InfoFieldDTO)
	Function GetHeadersForTaskKeys() As IQueryable(Of InfoFieldForTaskKeysDTO)
	''' <summary>
	''' The new and old definitions are passed as separate objects.
	''' </summary>
	Sub UpdateInfoFieldDocuments(aNewInfoFieldDto As InfoProfileInfoFieldDefinitionFullDTO, aOldInfoFieldDto As InfoProfileInfoFieldDefinitionFullDTO)

End Interface
