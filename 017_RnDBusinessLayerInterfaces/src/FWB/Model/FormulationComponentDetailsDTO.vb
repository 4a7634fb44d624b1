' Bundles the lookup details of one component, named by an optional ID and Version: its
' attributes, two allergen lists and its synonyms.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Namespace FWB.Model
    Public Class FormulationComponentDetailsDTO
        Public Property ID As Decimal?
        Public Property Version As Decimal?
        Public Property Attributes As IEnumerable(Of AttributeDTO)
        Public Property Allergens As IEnumerable(Of AllergenDTO)
        ''' <summary>
        ''' Kept apart from Allergens so the directly declared allergens can be told from the full
        ''' list.
        ''' </summary>
        Public Property DirectAllergens As IEnumerable(Of AllergenDTO)
        Public Property Synonyms As IEnumerable(Of SynonymFullDTO)
    End Class
End Namespace
