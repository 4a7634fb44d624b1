' Extends the component header with the component's related collections: attributes, allergens,
' direct allergens, synonyms, groups and functions.
Option Strict On
Option Explicit On

Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces

Namespace Belmebex.Model
Public Class ComponentFullDTO
    Inherits ComponentHeaderDTO
    Implements IHasAttributes

    ''' <summary>
    ''' These collections have no initializer and stay Nothing until they are set, so readers should
    ''' allow for Nothing.
    ''' </summary>
    Public Property Attributes As IEnumerable(Of AttributeDTO) Implements IHasAttributes.Attributes
    Public Property Allergens As IEnumerable(Of AllergenDTO)
    Public Property DirectAllergens As IEnumerable(Of AllergenDTO)
    Public Property Synonyms As IEnumerable(Of SynonymFullDTO)
    Public Property Groups As IEnumerable(Of ComponentGroupDTO)
    Public Property Functions As IEnumerable(Of ComponentFunctionDTO)


End Class
End Namespace
