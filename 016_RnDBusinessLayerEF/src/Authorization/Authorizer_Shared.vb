' Holds helpers shared by the Authorizer parts. One turns an in-transition object into a result
' that depends on the kind of session, and the other checks arguments for Nothing.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF

Namespace Authorization

Partial Public Class Authorizer
    Inherits SessionObject



#Region "Private methods"

    ''' <summary>
    ''' Event manager sessions get Success with no message. All other sessions get Transition and a
    ''' message naming the object type.
    ''' </summary>
    Private Sub SetInTransitionAuthorisationResult(ByRef aAuthorization As ObjectAuthorization, ByVal aObjectType As String, ByVal aShortDescription As String)
        If Session.IsEventManagerSession Then
            ' set for the event manager 
            aAuthorization.AuthorizationResult = AuthorizationResult.Success
        Else
            aAuthorization.AuthorizationResult = AuthorizationResult.Transition
            aAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' {1} is in transition.", aShortDescription, aObjectType)
        End If

    End Sub

    ''' <summary>
    ''' Shared, so it uses no session state. The object is checked before the configuration, and
    ''' aCheckedObject becomes the exception's parameter name.
    ''' </summary>
    Private Shared Sub ValidateArguments(ByVal aSessionConfiguration As ISessionConfiguration, ByVal aObject As Object, ByVal aCheckedObject As String)
        If aObject Is Nothing Then
            Throw New ArgumentNullException(aCheckedObject)
        End If
        If aSessionConfiguration Is Nothing Then
            Throw New ArgumentNullException("aSessionConfiguration")
        End If
    End Sub

#End Region


End Class

End Namespace
