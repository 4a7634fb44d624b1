Imports RnD.BusinessLayer.Interfaces.FWB.Model

Namespace FWB.Formulation
    ''' <summary>
    ''' Favorites are read and updated per request id. UpdateFormulationFavorites takes the new and
    ''' the old sets together.
    ''' </summary>
    Public Interface IFormulationFavorites

        ''' <summary>
        ''' Loads and orders formulation favorites for given request from database
        ''' </summary>
        ''' <param name="aRequestId">Id of request to load favorites for</param>
        Function GetFormulationFavorites(aRequestId As Decimal) As IEnumerable(Of FormulationFavoriteDTO)

        ''' <summary>
        ''' Updates formulation favorites based on sent information
        ''' </summary>
        ''' <param name="aRequestId">Id of the request to save favorites for</param>
        ''' <param name="aNewFormulationFavorites">New Formulation Favorites information array</param>
        ''' <param name="aOldFormulationFavorites">Old Formulation Favorites information array</param>
        Sub UpdateFormulationFavorites(aRequestId As Decimal,
                                       aNewFormulationFavorites As IEnumerable(Of FormulationFavoriteDTO),
                                       aOldFormulationFavorites As IEnumerable(Of FormulationFavoriteDTO))

        ''' <summary>
        ''' Gets a new auto-incremented FormulationFavorite Id, which will be Sorting based.
        ''' For every material(formulation), the new ID starts from 1 and increments with 1
        ''' </summary>
        Function GetNewFormulationFavoriteID() As Decimal

        ''' <summary>
        ''' This public method copies the Favorites of the Source RequestId into the
        ''' Formulation Favorites Table belonging to the destination RequestID
        ''' </summary>
        ''' <param name="aSourceRequestId">source request identifier</param>
        ''' <param name="aDestinationRequestId">destination request identifier</param>
        Function CopyFavorites(aSourceRequestId As Decimal, aDestinationRequestId As Decimal) As IEnumerable(Of FormulationFavoriteDTO)

        ''' <summary>
        ''' This public method copies and saves Default Favorites into the 
        ''' Formulation Favorites Table belonging to the destination RequestID
        ''' </summary>
        ''' <param name="aRequestId">request identifier</param>
        Sub CopyDefaultFavoritesToFormulationFavorites(aRequestId As Decimal)


    End Interface
End Namespace
