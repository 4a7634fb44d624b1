Imports RnD.BusinessLayer.Interfaces.ParameterDefinition
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.ServiceModel

Namespace Contracts
    ''' <summary>
    ''' MustInherit carrier of OperationContract attributes for IParameterDefinitionAccessRights;
    ''' its two members have the same signatures as the info profile access-rights contract.
    ''' </summary>
    Public MustInherit Class ParameterDefinitionAccessRightsContracts
        Implements IParameterDefinitionAccessRights

        ''' <summary>
        ''' Id and version are nullable, so a caller may send Nothing for either; what that means is
        ''' left to the class that implements the interface.
        ''' </summary>
        <OperationContract()>
        Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO) Implements IParameterDefinitionAccessRights.GetHeaders

            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Throws like GetHeaders, so any real update work must come from an implementation of the
        ''' interface, not from this class.
        ''' </summary>
        <OperationContract()>
        Public Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aId As Decimal?, aVersion As Decimal?) Implements IParameterDefinitionAccessRights.Update
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub
    End Class
End Namespace
