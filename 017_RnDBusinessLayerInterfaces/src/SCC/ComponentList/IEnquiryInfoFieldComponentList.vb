' Declares the component list of an enquiry info field: reading the components for a field within
' one card node, and saving a changed list passed as a new and an old version.
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Model.EF

Namespace SCC.ComponentList

  Public Interface IEnquiryInfoFieldComponentList

    Function GetComponentList(ByVal aEnquiryId As Decimal, ByVal aInfoCardNode As Decimal, ByVal aInfoFieldDTO As InfoFieldFullDTO) As List(Of ComponentFullDTO)

    Sub UpdateComponents(ByVal aInfoField As InfoFieldDTO, ByVal aNewComponentList As ComponentListFullDTO, ByVal aOldComponentList As ComponentListFullDTO)

  End Interface

End Namespace
