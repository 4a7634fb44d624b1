' Declares reading a component's extra allergens by its unique id and replacing them. The update
' also receives the parent entity-framework entity and a display title.
Imports System.Collections.Generic
Imports RnD.BusinessLayer.Interfaces.Belmebex.Model

Namespace Belmebex.ComponentList

    Public Interface IComponentAllergens

        Function GetAdditionalAllergens(aCompUniqueId As Decimal) As List(Of AllergenDTO)

        Sub UpdateAdditionalAllergens(aComponent As ComponentFullDTO, aNewAdditionalAllergens As List(Of AllergenDTO),
                                      aParentEntity As RnD.Model.EF.RndvSpIiComp, aDisplayTitle As String)

    End Interface

End Namespace
