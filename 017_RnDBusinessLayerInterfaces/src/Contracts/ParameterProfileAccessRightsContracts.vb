Imports RnD.BusinessLayer.Interfaces.Parameter
Imports RnD.BusinessLayer.Interfaces.Model
Imports System.ServiceModel

Namespace Contracts
    ''' <summary>
    ''' Carries the OperationContract attribute for IParameterProfileAccessRights and declares
    ''' GetHeaders only.
    ''' </summary>
    Public MustInherit Class ParameterProfileAccessRightsContracts
        Implements IParameterProfileAccessRights

        ''' <summary>
        ''' Unlike the other access-right contracts, headers here are addressed by nullable id and
        ''' version plus a non-nullable context and five string keys.
        ''' </summary>
        <OperationContract()>
        Public Function GetHeaders(aId As Decimal?, aVersion As Decimal?, aContext As Decimal, aKey1 As String, aKey2 As String, aKey3 As String, aKey4 As String, aKey5 As String) As List(Of AccessRightDTO) Implements IParameterProfileAccessRights.GetHeaders
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
    End Class
End Namespace
