' Child-template link extended with its attributes, which are flagged as a child object.
Imports RnD.BusinessLayer.Interfaces.Model

Public Class RequestTemplateRequestTemplateFullDTO
	Inherits RequestTemplateRequestTemplateHeaderDTO

	<RnD.Common.Attributes.ChildObject()>
	Public Property Attributes As IEnumerable(Of AttributeDTO)

End Class
