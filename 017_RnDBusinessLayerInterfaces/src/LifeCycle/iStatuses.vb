Imports System.Web.Http.OData.Query

Imports RnD.BusinessLayer.Interfaces.Model

Namespace LifeCycle
    ''' <summary>
    ''' Read queries for statuses. GetAll applies OData query options. The GetPossibleStatuses
    ''' variants return only statuses usable as a changed status. GetStatusesForApproval returns a
    ''' List of the base DTO type rather than a query.
    ''' </summary>
    Public Interface IStatuses

#Region "Methods"

        ''' <summary>
        ''' Gets all statuses
        ''' </summary>
        ''' <returns>LRsts LINQ statement</returns>
        ''' <remarks></remarks>
        Function GetHeaders() As IQueryable(Of StatusDTO)

        ''' <summary>
        ''' Gets all statuses
        ''' </summary>
        ''' <returns>LRsts LINQ statement</returns>
        ''' <remarks></remarks>
        Function GetAll(aDataQueryOptions As ODataQueryOptions(Of StatusDTO)) As IQueryable(Of StatusDTO)

        ''' <summary>
        ''' Gets all status which can be used to represent a changed status of the object.
        ''' </summary>
        ''' <returns>LRsts LINQ statement</returns>
        ''' <remarks></remarks>
        Function GetPossibleStatuses() As IQueryable(Of StatusDTO)

        ''' <summary>
        ''' Gets all statuses which can be used to represent a changed status of a given TaskType.
        ''' </summary>
        ''' <param name="aTaskType">TaskType the returned statuses need to be used for.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetPossibleStatusesByTaskType(aTaskType As String) As IQueryable(Of StatusDTO)

        ''' <summary>
        ''' Gets a list of statuses which are allowed to be used when approving.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetStatusesForApproval() As List(Of BaseStatusDTO)

#End Region

    End Interface
End Namespace
