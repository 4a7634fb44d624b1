Imports RnD.BusinessLayer.Interfaces.InfoProfile
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.ServiceModel

Namespace Contracts
    Public MustInherit Class InfoProfileAccessRightsContracts
        Implements IInfoProfileAccessRights

        <OperationContract()>
        Public Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of AccessRightDTO) Implements IInfoProfileAccessRights.GetHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Both the new and the previous access-right lists travel with the nullable id and version
        ''' in a single call.
        ''' </summary>
        <OperationContract()>
        Public Sub Update(aNewAccessRights As List(Of AccessRightDTO), aOldAccessRights As List(Of AccessRightDTO), aId As Decimal?, aVersion As Decimal?) Implements IInfoProfileAccessRights.Update
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub
    End Class
End Namespace
