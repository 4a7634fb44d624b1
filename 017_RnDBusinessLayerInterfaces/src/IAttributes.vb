' Contracts for attribute records. IAttribute works on one attribute at a time: reading it by id
' and version, creating it, branching new or editable versions, and updating it from a new and an
' old copy. IAttributes returns attribute header lists as queries or as paged wrappers. Those
' lists are filtered by text, by OData options or by task filters.
Imports System.Web.Http.OData
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IAttribute

	Sub UpdateAttribute(aNewAttribute As AttributeDTO, aOldAttribute As AttributeDTO)
	''' <summary>
	''' The flags choose which value lists get filled. By default the SQL and plain value lists are
	''' filled and the fixed-list translations are not.
	''' </summary>
	Function GetFull(aAttributeId As Decimal, aAttributeVersion As Decimal, Optional aFillSqlValueList As Boolean = True, Optional aFillFixedValueListTranslations As Boolean = False, Optional aFillValueList As Boolean = True) As AttributeDTO
	Function CreateNewAttribute() As AttributeDTO
	''' <summary>
	''' Id and version are nullable here, unlike in GetFull.
	''' </summary>
	Function CreateNewVersion(aId As Decimal?, aVersion As Decimal?) As AttributeDTO
	Function GetEditableVersion(aId As Decimal?) As AttributeDTO
	Function GetList(ids As List(Of Decimal)) As List(Of AttributeDTO)
	Function GetValueListForAttribute(aId As Decimal, aVersion As Decimal) As ValueList(Of ValueListBaseDTO)
       Function GetActiveHeader(aShortDesc As String) As AttributeDTO

   End Interface

Public Interface IAttributes
	Function GetFilteredHeaders(aFilter As String, aSkip As Integer, aTake As Integer) As IQueryable(Of AttributeDTO)
	Function GetHeaders(aOqo As ODataQueryOptions(Of AttributeDTO)) As IQueryable(Of AttributeDTO)
	''' <summary>
	''' Task-filter variant that returns an ODataWrapper instead of a query. Including the total
	''' count is off by default.
	''' </summary>
	Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, Optional aIncludeCount As Boolean = False) As ODataWrapper(Of AttributeDTO)
	Function GetActiveHeaders() As IQueryable(Of AttributeDTO)
	Function GetHeadersForTaskKeys() As IQueryable(Of AttributeForTaskKeysDTO)
End Interface
