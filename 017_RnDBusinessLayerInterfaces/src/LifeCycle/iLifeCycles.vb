Imports System.Web.Http.OData.Query

Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common

Namespace LifeCycle

    ''' <summary>
    ''' Queries across life cycles, returned as IQueryable for further composition.
    ''' </summary>
    Public Interface ILifeCycles

#Region "Methods"

        ''' <summary>
        ''' Gets all lifecycles of the given lifecycle type.
        ''' The result is distinctly sorted on ShortDescription and only the newest versions are used
        ''' </summary>
        ''' <returns>A List of LifeCycleDTOs</returns>
        Function GetHeaders(aLifeCycleType As String) As IQueryable(Of LifeCycleDTO)

        ''' <summary>
        ''' Overload without a life cycle type filter.
        ''' </summary>
        Function GetHeaders() As IQueryable(Of LifeCycleDTO)

        ''' <summary>
        ''' Takes OData query options, so filtering, sorting and paging from the request can be
        ''' applied to the result.
        ''' </summary>
        Function GetAll(aDataQueryOptions As ODataQueryOptions(Of LifeCycleDTO)) As IQueryable(Of LifeCycleDTO)

        ''' <summary>
        ''' Returns a list of possible lifeCycleTypes
        ''' </summary>
        ''' <param name="aOqo"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetLifeCycleTypes(aOqo As ODataQueryOptions(Of LifeCycleTypeDTO)) As IQueryable(Of LifeCycleTypeDTO)

        ''' <summary>
        ''' Answers with a Boolean whether a life cycle of the given type exists; the type is passed
        ''' as a string.
        ''' </summary>
        Function HasLifeCycleOfLifeCycleType(aRequestClassType As String) As Boolean

#End Region

    End Interface

End Namespace
