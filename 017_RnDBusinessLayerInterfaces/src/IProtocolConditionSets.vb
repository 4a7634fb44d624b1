' Returns the condition sets linked to one protocol version as a composable query.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IProtocolConditionSets

    'Functions
    Function GetFullRelations(aProtocolId As Decimal?, aProtocolVersion As Decimal?) As IQueryable(Of ProtocolConditionSetDTO)

End Interface
