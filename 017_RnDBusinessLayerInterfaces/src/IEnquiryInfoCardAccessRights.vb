' Contract returning access rights for an enquiry's info card, located by card id and node.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IEnquiryInfoCardAccessRights

	Function GetHeaders(aEnquiryId As Decimal?, aInfoCardId As Decimal?, aInfoCardNode As Decimal?) As IEnumerable(Of AccessRightDTO)

End Interface
