' Declares reading, copying and updating the formulation favorites of a request template version.
' Update takes both the new and old favorites, and reading accepts nullable template id and
' version.
Imports RnD.BusinessLayer.Interfaces.FWB.Model

Namespace FWB.FormulationType
    Public Interface IFormulationTypeFavorites
        Function GetFavorites(aRequestTemplate As Decimal?, aRequestTemplateVersion As Decimal?) As IEnumerable(Of FormulationFavoriteDTO)
        ''' <summary>
        ''' Source and destination ids and versions are required here and return the favorites as
        ''' IEnumerable.
        ''' </summary>
        Function CopyFavorites(aSourceRequestTemplate As Decimal, aSourceRequestTemplateVersion As Decimal, aDestinationRequestTemplate As Decimal, aDestinationRequestTemplateVersion As Decimal) As IEnumerable(Of FormulationFavoriteDTO)

        Sub UpdateFavorites(aRequestTemplateId As Decimal?, aRequestTemplateVersion As Decimal?, aNewFavorites As IEnumerable(Of FormulationFavoriteDTO), aOldFavorites As IEnumerable(Of FormulationFavoriteDTO))
    End Interface
End Namespace
