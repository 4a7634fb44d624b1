Imports RnD.BusinessLayer.Interfaces.Model
Imports System.Linq

Namespace Plate

    ''' <summary>
    ''' Interface of a list of plates.
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IPlates

        ''' <summary>
        ''' Gets a list of plate headers.
        ''' </summary>
        ''' <param name="aTaskFilters">Filters that might be set in the task.</param>
        ''' <param name="aLayoutFields"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetHeaders(aTaskFilters As List(Of TaskFilterDTO), aLayoutFields As List(Of String), aOrderBy As String, aSkip As Integer, aTake As Integer, aScannedElements As Decimal(), Optional aFilterExpression As String = Nothing) _
            As ODataWrapper(Of PlateFullDTO)

        ''' <summary>
        ''' Get the list of the active plates 
        ''' </summary>
        ''' <returns>The lis of the active plate ID</returns>
        ''' <remarks></remarks>
        <Obsolete("This function is obsolete and  will be removed in the next major version. Use GetPlatesActive instead", False)>
        Function GetActivePlates() As IQueryable(Of Decimal)

        ''' <summary>
        ''' Gets the active plates
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetPlatesActive() As IQueryable(Of PlateFullDTO)

        ''' <summary>
        ''' Has no layout fields, skip or take. Pass the same filters, order and filter expression
        ''' as GetHeaders so the total matches the paged result.
        ''' </summary>
        Function GetCount(ByVal aTaskFilters As List(Of TaskFilterDTO), ByVal aOrderBy As String, ByVal aScannedElements As Decimal(), Optional aFilterExpression As String = Nothing) As Integer

        ''' <summary>
        ''' Returns a list of plates which have aRequestId as parent request
        ''' It should return also the plates which have a parent request of type: Extend Test(ET) and Request Extend Time(WT)
        ''' </summary>
        ''' <param name="aRequestId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetChildPlates(ByVal aRequestId As Decimal?, ByVal aLayoutFields As List(Of String)) As IQueryable(Of PlateFullDTO)

        ''' <summary>
        ''' The other direction from GetChildPlates: returns the requests that are parents of one
        ''' plate.
        ''' </summary>
        Function GetParentRequests(ByVal aPlateID As Decimal) As IQueryable(Of RequestFullDTO)
    End Interface
End Namespace
