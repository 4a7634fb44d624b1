Imports System.Web.Http.OData
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.UserManagement

Imports RnD.Common.Enums

Namespace Contracts

    ''' <summary>
    ''' Stub for the IUserFAR contract. Every member throws NotSupportedException when called.
    ''' </summary>
    Public MustInherit Class UserFARContracts
        Implements IUserFAR

        ''' <summary>
        ''' Takes plain strings, whereas UserHasFar takes FunctionalAccessRights enum values.
        ''' </summary>
        Public Function GetFAR(application As String, feature As String) As Dictionary(Of String, Boolean) Implements IUserFAR.GetFAR
            ' Throwing here, rather than returning Nothing or an empty dictionary, keeps a caller
            ' from reading a default value as a real answer; the body exists only to satisfy the
            ' Implements clause.
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        ''' <summary>
        ''' Unlike GetFAR, this member takes a three-part key (application, feature, topic) and
        ''' answers with a single Boolean.
        ''' </summary>
        Public Function UserHasFar(application As FunctionalAccessRights.APPLIC, feature As FunctionalAccessRights.FEATURE, topic As FunctionalAccessRights.TOPIC) As Boolean Implements IUserFAR.UserHasFar
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function

        Public Function GetAllFars() As List(Of UserFarDTO) Implements IUserFAR.GetAllFars
            ' The message text is identical in all three throws, so only the stack trace shows
            ' which member was called.
            Throw New NotSupportedException("This method should not be called explicitly, this class is only for interface contract definitions.")
        End Function
    End Class

End Namespace
