' Returns condition-set conditions of one protocol version as a composable query.
Imports RnD.BusinessLayer.Interfaces.Model

Public Interface IProtocolConditionSetCondition

    'Functions
    Function GetFullRelations(aProtocolId As Decimal?, aProtocolVersion As Decimal?) As IQueryable(Of ProtocolConditionSetConditionDTO)

End Interface
