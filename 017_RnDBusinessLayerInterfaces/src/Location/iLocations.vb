Imports RnD.BusinessLayer.Interfaces.Model

Namespace Location

    ''' <summary>
    ''' Queries over locations, returned as IQueryable.
    ''' </summary>
    Public Interface ILocations

#Region "Methods"

        ''' <summary>
        ''' Gets all the locations. Result is distinctly sorted on ShortDescription and only the newest versions are used
        ''' </summary>
        ''' <returns>A List of LocationHeaderDTOs</returns>
        Function GetHeaders() As IQueryable(Of LocationHeaderDTO)

        ''' <summary>
        ''' Gets all active locations. Result is distinctly sorted on ShortDescription and only the newest versions are used
        ''' </summary>
        ''' <returns>A List of LocationHeaderDTOs</returns>
        Function GetActiveHeaders() As IQueryable(Of LocationHeaderDTO)

        ''' <summary>
        ''' Returns the locations of the given location type id as an IEnumerable, so any further
        ''' filtering runs in memory.
        ''' </summary>
        Function GetLocations(aLocationType As Decimal) As IEnumerable(Of LocationHeaderDTO)


#End Region

    End Interface

End Namespace
