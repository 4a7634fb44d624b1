' Contract for reading and replacing the SOP document header of one method id and version.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IMethodSOPDocument

	Function GetSOPDocument(aMethodId As Decimal, aMethodVersion As Decimal) As DocumentHeaderDTO
	Sub UpdateSOPDocument(aMethodId As Decimal, aMethodVersion As Decimal, aNewSOPDocument As DocumentHeaderDTO)

End Interface
