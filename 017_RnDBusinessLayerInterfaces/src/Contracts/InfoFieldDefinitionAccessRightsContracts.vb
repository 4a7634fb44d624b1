Imports System.Runtime.CompilerServices
Imports System.ServiceModel
Imports System.ServiceModel.Web

Namespace Contracts
    ''' <summary>
    ''' Declares the single access-rights signature. GetHeaders throws NotSupportedException, and
    ''' both id and version are nullable.
    ''' </summary>
    Public MustInherit Class InfoFieldDefinitionAccessRightsContracts
        Implements InfoFieldDefinition.IInfoFieldDefinitionAccessRights

        ''' <summary>
        ''' Both aId and aVersion are Decimal?, so a caller may pass Nothing for either, and the
        ''' result is a List of AccessRightDTO rather than a deferred query.
        ''' </summary>
        Public Function GetHeaders(aId As Decimal?, aVersion As Decimal?) As List(Of Model.AccessRightDTO) Implements InfoFieldDefinition.IInfoFieldDefinitionAccessRights.GetHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function


        ''' <summary>
        ''' Only Update carries OperationContract in this class, marking it as a WCF service
        ''' operation; GetHeaders has no such attribute here.
        ''' </summary>
        <OperationContract()>
        Public Sub Update(aNewAccessRights As List(Of Model.AccessRightDTO), aOldAccessRights As List(Of Model.AccessRightDTO), aId As Decimal?, aVersion As Decimal?) Implements InfoFieldDefinition.IInfoFieldDefinitionAccessRights.Update
            ' Update receives the new and the old access-right lists in one call, with the same
            ' nullable id and version as GetHeaders.
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Sub
    End Class
End Namespace
