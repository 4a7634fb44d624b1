' Contract for info profiles. It offers single-profile operations: reading the header or the full
' DTO, creating a profile, branching new or editable versions, and updating from a new and an old
' copy. It also offers list queries driven by OData options or task filters with paging, most of
' them narrowed by an info field type.
Imports System.Web.Http.OData
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IInfoProfile

	Function GetHeaders(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal) As InfoProfileHeaderDTO
	Function GetEtIpHeaders(aOqo As ODataQueryOptions(Of InfoProfileFullDTO)) As IQueryable(Of InfoProfileFullDTO)
	Function GetFull(aInfoProfileId As Decimal, aInfoProfileVersion As Decimal) As InfoProfileFullDTO
	Function GetAllHeaders(aOqo As ODataQueryOptions(Of infoProfileFullDTO), aInfoFieldType As Decimal) As IQueryable(Of InfoProfileFullDTO)
	''' <summary>
	''' Returns a paged ODataWrapper of headers. Including the total count is off by default.
	''' </summary>
	Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aOrderBy As String, aSkip As Integer, aTake As Integer, aInfoFieldType As Decimal, Optional aIncludeCount As Boolean = False) As ODataWrapper(Of InfoProfileHeaderDTO)
	Function GetAllHeadersAttributes(aInfoFieldType As Decimal) As IQueryable(Of InfoProfileFullDTO)
	Sub UpdateInfoProfile(aNewInfoProfile As InfoProfileFullDTO, aOldInfoProfile As InfoProfileFullDTO)
	Function CreateInfoProfile() As InfoProfileFullDTO
	''' <summary>
	''' Id and version are nullable here, unlike in GetFull and GetHeaders.
	''' </summary>
	Function CreateNewVersion(aInfoProfileId As Decimal?, aInfoProfileVersion As Decimal?) As InfoProfileFullDTO
	Function GetEditableVersion(aId As Decimal?) As InfoProfileFullDTO


End Interface
