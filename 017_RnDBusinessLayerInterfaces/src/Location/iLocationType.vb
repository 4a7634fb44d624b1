Imports RnD.BusinessLayer.Interfaces.Model

Namespace Location
    ''' <summary>
    ''' Service contract for location types. GetHeaders and GetActiveHeaders differ in which types
    ''' they include. GetFilteredActiveHeaders adds a text filter and skip/take paging.
    ''' GetFullWithActiveLocations looks a type up by id. Update either creates or updates a type
    ''' and is given both the edited and the original DTO.
    ''' </summary>
    Public Interface ILocationType

#Region "Methods"

        ''' <summary>
        ''' Gets all the LocationTypes of the given id
        ''' </summary>
        ''' <param name="aId">LocationType used for filtering</param>
        ''' <returns>A list of LocationTypeDTOs</returns>
        ''' <remarks></remarks>
        Function GetFull(aId As Decimal) As LocationTypeDTO

        ''' <summary>
        ''' Gets all active or non passive locations. Result is distinctly sorted on ShortDescription and only the newest versions are used
        ''' </summary>
        ''' <returns>A List of LocationHeaderDTOs</returns>
        Function GetHeaders() As IQueryable(Of LocationTypeDTO)

        ''' <summary>
        ''' Gets all active locations. Result is distinctly sorted on ShortDescription and only the newest versions are used
        ''' </summary>
        ''' <returns>A List of LocationTypeDTOs</returns>
        Function GetActiveHeaders() As IQueryable(Of LocationTypeDTO)

        ''' <summary>
        ''' Gets filtered active LocationTypes
        ''' </summary>
        ''' <param name="aFilter">Filter to be applied on the result</param>
        ''' <param name="aSkip">Number of records to skip for the dataset</param>
        ''' <param name="aTake">Number of LocationTypes to return</param>
        ''' <returns>List of LocationTypeHeaderDTOs</returns>
        ''' <remarks></remarks>
        Function GetFilteredActiveHeaders(aFilter As String, aSkip As Integer, aTake As Integer) As IQueryable(Of LocationTypeDTO)

        ''' <summary>
        ''' Gets an empty Location by Location type id
        ''' </summary>
        Function GetEmpty() As LocationTypeDTO

        ''' <summary>
        ''' Creates or updates an enviroment based on a given aNewLocationTypeDTo and aOldLocationTypeDTO
        ''' </summary>
        ''' <param name="aNewLocationType"></param>
        ''' <param name="aOldLocationType"></param>
        Sub Update(aNewLocationType As LocationTypeDTO, aOldLocationType As LocationTypeDTO)

        ''' <summary>
        ''' Retrieves a full LocationTypeDTO By the locationTypeId
        ''' </summary>
        ''' <param name="aId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetFullWithActiveLocations(aId As Decimal) As LocationTypeDTO

#End Region

    End Interface
End Namespace
