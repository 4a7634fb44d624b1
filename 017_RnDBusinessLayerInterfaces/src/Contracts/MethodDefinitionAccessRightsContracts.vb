Imports RnD.BusinessLayer.Interfaces.MethodDefinition
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.ServiceModel

Namespace Contracts
    ''' <summary>
    ''' MustInherit and with no working body, so it cannot be created; it declares GetHeaders only,
    ''' with no Update member.
    ''' </summary>
    Public MustInherit Class MethodDefinitionAccessRightsContracts
        Implements IMethodDefinitionAccessRights

        ''' <summary>
        ''' Without an access modifier, a Function in a Visual Basic class defaults to Public, so
        ''' this matches the Public members of the other contract classes.
        ''' </summary>
        <OperationContract()>
        Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO) Implements IMethodDefinitionAccessRights.GetHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

    End Class
End Namespace
