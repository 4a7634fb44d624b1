Imports RnD.BusinessLayer.Interfaces.Model

Namespace Location
    ''' <summary>
    ''' Service contract for a single location. A location can be fetched by numeric id or by short
    ''' description. Updates take both the edited and the original state.
    ''' </summary>
    Public Interface ILocation

#Region "Methods"

        ''' <summary>
        ''' Gets an empty Location
        ''' </summary>
        Function GetEmpty() As LocationFullDTO


        ''' <summary>
        ''' Gets the Location info, identified by the given id
        ''' </summary>
        ''' <param name="aId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetFull(aId As Decimal) As LocationFullDTO

        ''' <summary>
        ''' Gets the Location info, identified by the given shortdescription
        ''' </summary>
        ''' <param name="aShortDescription"></param>
        Function GetFull(aShortDescription As String) As LocationFullDTO

        ''' <summary>
        ''' Updates the Location given the old & new data
        ''' </summary>
        ''' <param name="aNewLocation"></param>
        ''' <param name="aOldLocation"></param>
        ''' <remarks></remarks>
        Sub UpdateLocation(aNewLocation As LocationFullDTO, aOldLocation As LocationFullDTO)

        ''' <summary>
        ''' Returns plants as location headers; GetFilteredPlants is the variant with a text filter
        ''' and skip/take paging.
        ''' </summary>
        Function GetPlants() As IEnumerable(Of LocationHeaderDTO)

        ''' <summary>
        ''' Gets all companies 
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetCompanies() As IQueryable(Of LocationHeaderDTO)

        ''' <summary>
        ''' Gets filtered Locations
        ''' </summary>
        ''' <param name="aFilter">Filter to be applied on the result</param>
        ''' <param name="aSkip">Number of records to skip for the dataset</param>
        ''' <param name="aTake">Number of Locations to return</param>
        ''' <returns>List of LocationHeaderDTOs</returns>
        ''' <remarks></remarks>
        Function GetFilteredPlants(aFilter As String, aSkip As Integer, aTake As Integer) As IEnumerable(Of LocationHeaderDTO)

#End Region

    End Interface
End Namespace
