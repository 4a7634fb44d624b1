' Queries workflow template headers as an active page with a matching count, as a complete list,
' or as full DTOs driven by OData options or including attributes.
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Web.Http.OData.Query

Namespace WorkflowTemplate
    Public Interface IWorkflowTemplates
        ''' <summary>
        ''' aSkip and aTake set the page; GetCount takes the same filters, ordering and scanned
        ''' elements, so a caller can pair the two.
        ''' </summary>
        Function GetActiveHeaders(aTaskFilterDtos As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer, Optional ByVal aScannedElements() As Decimal = Nothing) As ODataWrapper(Of WorkflowTemplateHeaderDTO)
        Function GetCount(aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, Optional ByVal aScannedElements() As Decimal = Nothing) As Integer


        Function GetAllWorkflowTemplate() As IQueryable(Of WorkflowTemplateHeaderDTO)
        ''' <summary>
        ''' The ODataQueryOptions are typed to the full DTO, so its options refer to
        ''' WorkflowTemplateFullDTO properties.
        ''' </summary>
        Function GetHeaders(ByVal aOqo As ODataQueryOptions(Of WorkflowTemplateFullDTO)) As IQueryable(Of WorkflowTemplateFullDTO)
        Function GetHeadersWithAttributes() As IQueryable(Of WorkflowTemplateFullDTO)
    End Interface
End Namespace
