' Declares plate attribute operations: a queryable list by plate id, assigning or deleting single
' attributes, and updating them from a new and an old plate.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Plate

    Public Interface IPlateAttributes
        Function GetHeaders(ByVal aPlateId As Decimal?) As IQueryable(Of AttributeDTO)
        Sub AssignAttribute(ByVal aAttributeDTO As AttributeDTO)
        Sub DeleteAttribute(ByVal aAttributeDTO As AttributeDTO)
        Sub UpdateAttributes(ByVal aNewPlate As PlateFullDTO, ByVal aOldPlate As PlateFullDTO)

    End Interface
End Namespace
