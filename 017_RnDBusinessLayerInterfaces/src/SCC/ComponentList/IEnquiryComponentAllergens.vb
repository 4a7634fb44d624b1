' Declares reading and replacing the additional allergens of one enquiry component, identified by
' its unique id.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace SCC.ComponentList

  Public Interface IEnquiryComponentAllergens

    Function GetAdditionalAllergens(ByVal aCompUniqueId As Decimal) As List(Of AllergenDTO)

    Sub UpdateAdditionalAllergens(ByVal aCompUniqueId As Decimal, aNewAdditionalAllergens As List(Of AllergenDTO))

  End Interface

End Namespace
