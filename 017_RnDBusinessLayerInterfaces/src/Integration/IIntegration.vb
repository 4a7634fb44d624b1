' Declares integration handling: processing a response object, sending a response with a Boolean
' outcome, and invoking a custom function for a queue message.
Imports RnD.Common.Enums
Imports RnD.Common.Model

Namespace Integration

    Public Interface IIntegration

        Sub ResponseList(aIntegResponseObject As IntegrationResponseObject)
        Function SendEXFNResponse(aIntegResponseObject As IntegrationResponseObject) As Boolean
        Sub InvokeCustomFunction(aQueueMessageInfo As IntegrationObject)

    End Interface

End Namespace
