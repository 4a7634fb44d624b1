' Declares how a plate's access rights are listed by plate id and saved from a new and an old
' plate.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Plate

    Public Interface IPlateAccessRights
        Function GetHeaders(ByVal aPlateId As Decimal?) As List(Of AccessRightDTO)
        Sub UpdateAccessRights(ByVal aNewPlate As PlateFullDTO, ByVal aOldPlate As PlateFullDTO)
    End Interface
End Namespace
