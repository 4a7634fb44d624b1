' Read-only contract for an allergen record: nullable ID, two descriptions and a list of
' translation DTOs.
Namespace Model.Belmebex

  Public Interface IAllergen
    Inherits IStandardCustomizationObject

    ReadOnly Property ID As Decimal?
    ReadOnly Property ShortDescription As String
    ReadOnly Property Description As String

    ReadOnly Property Translations As List(Of RnD.BusinessLayer.Interfaces.Model.TranslationDTO)
  End Interface

End Namespace
