' Returns attribute headers for one info profile on a workflow template, keyed by both ids,
' versions and the profile sequence.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IWorkflowTemplateInfoProfileAttributes

    'Functions
    Function GetHeaders(aWorkflowTemplateId As Decimal?, aWorkflowTemplateVersion As Decimal?, aInfoProfileId As Decimal?, aInfoProfileVersion As Decimal?, aInfoProfileSequence As Decimal?) As IQueryable(Of AttributeDTO)

End Interface
