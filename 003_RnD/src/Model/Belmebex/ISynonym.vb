' Read-only synonym record with nullable ID, descriptions, applicable regulations and translation
' DTOs, shaped like IAllergen plus regulations.
Namespace Model.Belmebex

  Public Interface ISynonym
    Inherits IStandardCustomizationObject

    ReadOnly Property ID As Decimal?
    ReadOnly Property ShortDescription As String
    ReadOnly Property Description As String

    ReadOnly Property Regulations As IReadOnlyCollection(Of IRegulation)

    ReadOnly Property Translations As List(Of RnD.BusinessLayer.Interfaces.Model.TranslationDTO)
  End Interface

End Namespace
