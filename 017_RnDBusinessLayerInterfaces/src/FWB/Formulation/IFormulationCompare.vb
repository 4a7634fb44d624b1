Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.BusinessLayer.Interfaces.Model.RnDSuiteGrid

Namespace FWB.Formulation
    ''' <summary>
    ''' Formulations are passed as List(Of Nullable(Of Decimal)), so entries may be Nothing and
    ''' every load method must handle them.
    ''' </summary>
    Public Interface IFormulationCompare

        ''' <summary>
        ''' Returns a dictionary that contains the comparison of formulations in a tree format based on the materials
        ''' </summary>
        ''' <param name="aFormulations"> the formulations </param>
        ''' <returns>
        ''' the materials' information for the comparison
        ''' </returns>
        Function LoadComparisonResults(aFormulations As List(Of Nullable(Of Decimal)), aValueField As String, aComparisonType As ComparisonType, aFormat As String, aGroupedItems As List(Of Grouping)) As FormulationCompareResultsTreeListDTO

        ''' <summary>
        ''' Loads header columns for comparing formulations
        ''' </summary>
        ''' <param name="aFormulations"> the requested formulations </param>
        ''' <returns>
        ''' the headers needed for the comparison
        ''' </returns>
        Function LoadComparisonResultsHeader(aFormulations As List(Of Nullable(Of Decimal))) As RnDSuiteTreeListCompareHeaderDTO

        ''' <summary>
        ''' Loads the needed header(except the static ones) information for comparing formulations in components
        ''' </summary>
        ''' <param name="aFormulations">the requested formulations </param>
        Function LoadComponentComparisonResultsHeader(aFormulations As List(Of Nullable(Of Decimal))) As FormulationCompareGridHeaderDTO

        ''' <summary>
        ''' Loads the needed material component information for comparing formulations for specific value
        ''' </summary>
        ''' <param name="aFormulations">the requested formulations</param>
        ''' <param name="aMaterialValue">the requested value </param>
        Function LoadComponentComparisonData(aFormulations As List(Of Nullable(Of Decimal)), aMaterialValue As String, aLevel As Decimal, valueType As ComparisonType) As MaterialComponentCompareDTO


        ''' <summary>
        ''' Load the IDs of the properties requested for comparison
        ''' </summary>
        Function GetFormulationLayoutProperties(aFormulation As Decimal) As IEnumerable(Of FormulationCompareDTO)

        ''' <summary>
        ''' Loads the needed header(except the static ones) information for comparing formulations in material favorites
        ''' </summary>
        ''' <param name="aFormulations"> the requested formulations </param>
        Function GetFormulationFavoritesHeaderData(aFormulations As List(Of Nullable(Of Decimal))) As FormulationCompareGridHeaderDTO

        ''' <summary>
        ''' Loads the needed material favorite information for comparing formulations
        ''' </summary>
        ''' <param name="aFormulations">the requested formulations </param>
        Function GetFormulationFavoritesComparisonData(aFormulations As List(Of Nullable(Of Decimal))) As MaterialFavoriteCompareDTO

        ''' <summary>
        ''' Takes one non-nullable formulation id, unlike the list-based methods above.
        ''' </summary>
        Function FormulationHasFavorites(aFormulation As Decimal) As Boolean
    End Interface
End Namespace
