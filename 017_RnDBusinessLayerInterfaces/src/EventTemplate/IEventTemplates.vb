Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model

Namespace EventTemplate
    ''' <summary>
    ''' Provides EventTemplate data from DB
    ''' </summary>
    Public Interface IEventTemplates
        ''' <summary>
        ''' Returns list of EventTemplate headers from DB
        ''' </summary>
        ''' <param name="aOqo">OData query options to filter returned data</param>
        Function GetHeaders(aOqo As ODataQueryOptions(Of EventTemplateFullDTO)) As IQueryable(Of EventTemplateFullDTO)

    End Interface
End Namespace
