' Declares a lookup of attributes by short description for an object that has attributes,
' qualified by object type.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums

Namespace ContextProvider
    Public Interface IAttributesProvider
        Function GetAttributesByShortDescription(aObjectContext As Model.Interfaces.IHasAttributes, aObjectType As ObjectType, aAttributeShortDescription As String) As IEnumerable(Of AttributeDTO)
    End Interface
End Namespace
