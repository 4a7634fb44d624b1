Imports RnD.BusinessLayer.Interfaces.ParameterDefinition
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.ServiceModel

Namespace Contracts
    Public MustInherit Class ParameterDefinitionAccessRightsContracts
        Implements IParameterDefinitionAccessRights

        <OperationContract()>
        Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO) Implements IParameterDefinitionAccessRights.GetHeaders

            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
    End Class
End Namespace
