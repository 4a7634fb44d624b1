' Contract returning the attribute headers of one event template version.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IEventTemplateAttributes

	Function GetHeaders(aEventTemplateId As Decimal?, aEventTemplateVersion As Decimal?) as IQueryable(Of AttributeDTO)

End Interface
