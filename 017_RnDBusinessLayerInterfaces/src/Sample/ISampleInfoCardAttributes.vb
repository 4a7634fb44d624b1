' Declares the attributes of one sample info card, addressed by parent id, card id and node
' number: listing them, and assigning, deleting or updating one attribute at a time.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Sample

  Public Interface ISampleInfoCardAttributes

    Function GetAll(ByVal aParentId As Decimal, ByVal aInfoCardId As Decimal, ByVal aInfoCardNodeNumber As Decimal) As IEnumerable(Of AttributeDTO)


    Function AssignAttribute(ByVal aAttributeDTO As AttributeDTO) As AttributeDTO

    Sub DeleteAttribute(ByVal aAttributeDTO As AttributeDTO)

    Sub UpdateAttribute(ByVal aAttributeDTO As AttributeDTO)

  End Interface

End Namespace
