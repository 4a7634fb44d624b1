' Declares study queries: composable IQueryable sequences of header and full DTOs, and a
' filter-driven GetHeaders that pages with skip and take and wraps its results in an ODataWrapper.
Imports System.Web.Http.OData.Query
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Study

    Public Interface IStudies

        Function GetStudiesHeader() As IQueryable(Of StudyHeaderDTO)
        Function GetstudiesFull() As IQueryable(Of StudyFullDTO)
        Function GetHeaders(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aSkip As Integer, ByVal aTake As Integer) As ODataWrapper(Of StudyFullDTO)
    End Interface
End Namespace
