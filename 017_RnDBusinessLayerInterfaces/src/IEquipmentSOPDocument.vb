' Contract for reading and replacing the SOP document header of one equipment id and version.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IEquipmentSOPDocument

	Function GetSOPDocument(aEquipmentId As Decimal, aEquipmentVersion As Decimal) As DocumentHeaderDTO
	Sub UpdateSOPDocument(aEquipmentId As Decimal, aEquipmentVersion As Decimal, aNewSOPDocument As DocumentHeaderDTO)

End Interface
