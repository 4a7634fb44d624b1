Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Model.EF.ExtensionMethods

Namespace Authorization

Partial Public Class Authorizer
    Inherits SessionObject

#Region "Sample and Sample Data"

    ''' <summary>
    ''' Decides whether the parameter group may move to aNewStatus. The status lookup and the
    ''' transition rights are checked only when the group itself is AUTHORIZED. aTransitionNumber is
    ''' passed by reference to CanUserDoTransition.
    ''' </summary>
    Friend Function SampleParameterGroupTransitionAuthorised(ByVal aParameterGroup As ParameterGroupFullDTO, ByVal aNewStatus As Decimal?, ByVal aOnlyManualTransitions As Boolean, ByRef aTransitionNumber As Decimal) As ObjectAuthorization

        Dim lResult As New ObjectAuthorization

        ' Sample authorization 
        Dim lSample As New SampleStub
        ' SampleId must have a value. Reading .Value on an empty Nullable throws, even on paths
        ' that never use lSample.
        lSample.SampleId = aParameterGroup.SampleId.Value

        ' parameter group authorization 
        Dim lParameterGroup As New ParameterGroupStub
        CustomMapper.Map(aParameterGroup, lParameterGroup)
        Dim lParameterGroupAuthorizationResult = GetParameterGroupAuthorization(lParameterGroup, False)

        If lParameterGroupAuthorizationResult.AuthorizationResult = AuthorizationResult.AUTHORIZED Then
            ' The status is looked up first so that an unknown status gets its own message instead
            ' of a transition refusal.
            Dim lNewStatusObject = Session.Context.RndvSs.FindFastLazy(Session.Context, aNewStatus)
            If lNewStatusObject Is Nothing Then
                lResult.AuthorizationResult = AuthorizationResult.NOT_AUTHORIZED
                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' status does not exists.", aNewStatus)
            ElseIf mStatusModifier.CanUserDoTransition(Session.User, aNewStatus, aParameterGroup, aOnlyManualTransitions, aTransitionNumber) Then
                lResult.AuthorizationResult = AuthorizationResult.AUTHORIZED
            Else
                lResult.AuthorizationResult = AuthorizationResult.NOT_AUTHORIZED
                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "You are not authorized to make the transition from '{0}' to '{1}' for the '{2}' parameter group.", aParameterGroup.StatusDescription, lNewStatusObject.DESCRIPTION, aParameterGroup.ShortDescription)
            End If
        ElseIf lParameterGroupAuthorizationResult.AuthorizationResult = AuthorizationResult.NOT_MODIFIABLE Then
            ' A group that is not modifiable falls back to its sample. If the sample is
            ' AUTHORIZED, the result is AUTHORIZED without checking the new status or the
            ' transition rights.
            Dim lSampleAuthorizationResult = GetSampleAuthorization(lSample, False)
            If lSampleAuthorizationResult.AuthorizationResult <> AuthorizationResult.AUTHORIZED Then

                lResult.AuthorizationResult = AuthorizationResult.NOT_MODIFIABLE
                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' parameter group from '{1}' sample is not modifiable.", aParameterGroup.ShortDescription, aParameterGroup.SampleId)
            Else
                ' This branch is reached only when the sample result is AUTHORIZED, so no message
                ' is set.
                lResult.AuthorizationResult = lSampleAuthorizationResult.AuthorizationResult
            End If
        Else

            ' Every other group result, for example READ_ONLY or IN_TRANSITION, is passed through
            ' with a generic message.
            lResult.AuthorizationResult = lParameterGroupAuthorizationResult.AuthorizationResult
            lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The authorization of parameter group {0} from '{1}' sample failed.", aParameterGroup.ShortDescription, aParameterGroup.SampleId)
        End If

        Return lResult

    End Function

    ''' <summary>
    ''' Decides whether the parameter may move to aNewStatus. The parameter group is checked only
    ''' when the parameter itself is NOT_MODIFIABLE.
    ''' </summary>
    Friend Function SampleParameterTransitionAuthorised(ByVal aParameter As ParameterStub, ByVal aNewStatus As Decimal?, ByVal aOnlyManualTransitions As Boolean, ByRef aTransitionNumber As Decimal) As ObjectAuthorization

        Dim lResult As New ObjectAuthorization

        ' Parameter group authorization 
        Dim lParameterGroup = New ParameterGroupStub
        ' Only the keys are copied. They are enough for the parameter group authorization used in
        ' the fallback below.
        lParameterGroup.ParameterGroup = aParameter.ParameterGroup
        lParameterGroup.ParameterGroupNode = aParameter.ParameterGroupNode
        lParameterGroup.SampleId = aParameter.SampleId

        ' parameter authorization 
        Dim lParameterAuthorizationResult = GetParameterAuthorization(aParameter, False)

        If lParameterAuthorizationResult.AuthorizationResult = AuthorizationResult.AUTHORIZED Then
            Dim lNewStatusObject = Session.Context.RndvSs.FindFastLazy(Session.Context, aNewStatus)
            If lNewStatusObject Is Nothing Then
                lResult.AuthorizationResult = AuthorizationResult.NOT_AUTHORIZED
                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' status does not exists.", aNewStatus)
            Else
                ' CanUserDoTransition is called with the header DTO, so the stub is mapped to it
                ' first.
                Dim lParameter As New ParameterHeaderDTO
                CustomMapper.Map(aParameter, lParameter)
                If mStatusModifier.CanUserDoTransition(Session.User, aNewStatus, lParameter, aOnlyManualTransitions, aTransitionNumber) Then
                    lResult.AuthorizationResult = AuthorizationResult.AUTHORIZED
                Else
                    lResult.AuthorizationResult = AuthorizationResult.NOT_AUTHORIZED
                    ' The from-status shows the stored status value, while the to-status shows the
                    ' description of the new status.
                    lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "You are not authorized to make the transition from '{0}' to '{1}' for the '{2}' parameter.", aParameter.Status, lNewStatusObject.DESCRIPTION, aParameter.ShortDescription)
                End If
            End If
        ElseIf lParameterAuthorizationResult.AuthorizationResult = AuthorizationResult.NOT_MODIFIABLE Then
            Dim lParameterGroupAuthorizationResult = GetParameterGroupAuthorization(lParameterGroup, False)
            If lParameterGroupAuthorizationResult.AuthorizationResult <> AuthorizationResult.AUTHORIZED Then
                lResult.AuthorizationResult = AuthorizationResult.NOT_MODIFIABLE
                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' parameter from '{1}' parameter group is not modifiable.", aParameter.ShortDescription, aParameter.ParameterGroup)
            Else
                ' The parameter group allows changes, so the transition is authorized without
                ' checking the new status or the transition rights.
                lResult.AuthorizationResult = AuthorizationResult.AUTHORIZED
            End If
        Else
            lResult.AuthorizationResult = lParameterAuthorizationResult.AuthorizationResult
            lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The authorisation of parameter {0} from '{1}' parameter group failed.", aParameter.ShortDescription, aParameter.ParameterGroup)
        End If
        Return lResult

    End Function

    ''' <summary>
    ''' Decides whether the method may move to aNewStatus. aAuthorizeWithParent reaches only
    ''' GetMethodAuthorization; the fallback parameter check always passes False.
    ''' </summary>
    Friend Function SampleMethodTransitionAuthorised(ByVal aMethod As MethodStub, ByVal aNewStatus As Decimal?, ByVal aOnlyManualTransitions As Boolean, ByRef aTransitionNumber As Decimal, Optional ByVal aAuthorizeWithParent As Boolean = False) As ObjectAuthorization

        Dim lResult As New ObjectAuthorization

        ' Parameter authorization 
        Dim lParameter = New ParameterStub
        lParameter.Parameter = aMethod.Parameter
        lParameter.ParameterNode = aMethod.ParameterNode
        lParameter.ParameterGroup = aMethod.ParameterGroup
        lParameter.ParameterGroupNode = aMethod.ParameterGroupNode
        ' SampleId must have a value, otherwise .Value throws before any authorization is done.
        lParameter.SampleId = aMethod.SampleId.Value

        ' method authorization 
        Dim lMethodAuthorizationResult = GetMethodAuthorization(aMethod, aAuthorizeWithParent)

        If lMethodAuthorizationResult.AuthorizationResult = AuthorizationResult.AUTHORIZED Then
            Dim lNewStatusObject = Session.Context.RndvSs.FindFastLazy(Session.Context, aNewStatus)
            If lNewStatusObject Is Nothing Then
                lResult.AuthorizationResult = AuthorizationResult.NOT_AUTHORIZED
                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' status does not exists.", aNewStatus)
            Else
                Dim lMethod As New MethodHeaderDTO
                CustomMapper.Map(aMethod, lMethod)
                If mStatusModifier.CanUserDoTransition(Session.User, aNewStatus, lMethod, aOnlyManualTransitions, aTransitionNumber) Then
                    lResult.AuthorizationResult = AuthorizationResult.AUTHORIZED
                Else
                    lResult.AuthorizationResult = AuthorizationResult.NOT_AUTHORIZED
                    lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "You are not authorized to make the transition from '{0}' to '{1}' for the '{2}' method.", aMethod.Status, lNewStatusObject.DESCRIPTION, aMethod.ShortDescription)
                End If
            End If
        ElseIf lMethodAuthorizationResult.AuthorizationResult = AuthorizationResult.NOT_MODIFIABLE Then
            ' A method that is not modifiable falls back to its parameter. If the parameter is
            ' AUTHORIZED, the result is AUTHORIZED without any status or transition check.
            Dim lParameterAuthorizationResult = GetParameterAuthorization(lParameter, False)
            If lParameterAuthorizationResult.AuthorizationResult <> AuthorizationResult.AUTHORIZED Then

                lResult.AuthorizationResult = AuthorizationResult.NOT_MODIFIABLE
                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The method '{0}' from parameter '{1}' and parameter group '{2}' is not modifiable.", aMethod.ShortDescription, aMethod.Parameter, aMethod.ParameterGroup)
            Else
                lResult.AuthorizationResult = AuthorizationResult.AUTHORIZED
            End If
        Else
            lResult.AuthorizationResult = lMethodAuthorizationResult.AuthorizationResult
            lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The authorisation of method {0} from parameter '{1}' and parameter group {2} failed.", aMethod.ShortDescription, aMethod.Parameter, aMethod.ParameterGroup)
        End If

        Return lResult


    End Function
#End Region

End Class

End Namespace
