' Declares reading the attributes of a plate info card, keyed by parent id, card id and node
' number.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Plate
    Public Interface IPlateInfoCardAttributes
        Function GetAll(ByVal aParentId As Decimal, ByVal aInfoCardId As Decimal, ByVal aInfoCardNodeNumber As Decimal) As IEnumerable(Of AttributeDTO)
    End Interface
End Namespace
