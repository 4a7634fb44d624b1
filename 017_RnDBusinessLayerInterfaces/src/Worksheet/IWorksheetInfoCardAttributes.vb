' Returns the attributes of one worksheet info card, found by the worksheet id, the card id and
' the node number.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Worksheet
    Public Interface IWorkSheetInfoCardAttributes

        Function GetAll(ByVal aParentId As Decimal, ByVal aInfoCardId As Decimal, ByVal aInfoCardNodeNumber As Decimal) As IEnumerable(Of AttributeDTO)

    End Interface
End Namespace
