' Authorizes sample data in a three-level chain: parameter group under its sample, parameter under
' its group, and method under its parameter. Each Get...Authorization method first answers from
' its own cache. Otherwise it loads the stored row, refreshes the stub from it and applies
' SetSampleDataAuthorizationResult; a missing row is judged by the parent through
' SetParentAuthorizationResult. Parents are reached through lazy delegates, so a parent is
' authorized only when a rule needs it. The group and the parameter record their ALLOW_MODIFY in
' fields that the child's read-only test reads. The three ...TransitionAuthorised methods add a
' status check through mStatusModifier, and fall back to the parent when the object itself is not
' modifiable.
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
    ''' Authorizes moving a parameter group to aNewStatus. The group's own result must be Success
    ''' before the status and the user's transition right are checked. When the group is
    ''' NotModifiable, the sample decides; any other refusal is passed on with a generic message.
    ''' aTransitionNumber is passed ByRef to CanUserDoTransition, so it holds whatever that call
    ''' leaves in it.
    ''' </summary>
    Friend Function SampleParameterGroupTransitionAuthorised(ByVal aParameterGroup As ParameterGroupFullDTO, ByVal aNewStatus As Decimal?, ByVal aOnlyManualTransitions As Boolean, ByRef aTransitionNumber As Decimal) As ObjectAuthorization

        Dim lResult As New ObjectAuthorization

        ' Sample authorization 
        Dim lSample As New SampleStub
        ' SampleId.Value throws InvalidOperationException when the DTO has no sample id, before
        ' any check runs.
        lSample.SampleId = aParameterGroup.SampleId.Value

        ' parameter group authorization 
        Dim lParameterGroup As New ParameterGroupStub
        ' The DTO is mapped onto a new stub because GetParameterGroupAuthorization works on stubs
        ' and writes the stored row's values back into the stub it is given.
        CustomMapper.Map(aParameterGroup, lParameterGroup)
        Dim lParameterGroupAuthorizationResult = GetParameterGroupAuthorization(lParameterGroup, False)

        If lParameterGroupAuthorizationResult.AuthorizationResult = AuthorizationResult.Success Then
            ' A status that FindFastLazy cannot find refuses the transition before any transition
            ' rule is consulted.
            Dim lNewStatusObject = Session.Context.RndvSs.FindFastLazy(Session.Context, aNewStatus)
            If lNewStatusObject Is Nothing Then
                lResult.AuthorizationResult = AuthorizationResult.NotAuthorised
                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' status does not exists.", aNewStatus)
            ElseIf mStatusModifier.CanUserDoTransition(Session.User, aNewStatus, aParameterGroup, aOnlyManualTransitions, aTransitionNumber) Then
                lResult.AuthorizationResult = AuthorizationResult.Success
            Else
                lResult.AuthorizationResult = AuthorizationResult.NotAuthorised
                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "You are not authorized to make the transition from '{0}' to '{1}' for the '{2}' parameter group.", aParameterGroup.StatusDescription, lNewStatusObject.DESCRIPTION, aParameterGroup.ShortDescription)
            End If
        ElseIf lParameterGroupAuthorizationResult.AuthorizationResult = AuthorizationResult.NotModifiable Then
            ' Example: group NotModifiable and sample Success gives Success with no message. Group
            ' NotModifiable and sample ObjectReadOnly gives NotModifiable.
            Dim lSampleAuthorizationResult = GetSampleAuthorization(lSample, False)
            If lSampleAuthorizationResult.AuthorizationResult <> AuthorizationResult.Success Then

                lResult.AuthorizationResult = AuthorizationResult.NotModifiable
                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' parameter group from '{1}' sample is not modifiable.", aParameterGroup.ShortDescription, aParameterGroup.SampleId)
            Else
                lResult.AuthorizationResult = lSampleAuthorizationResult.AuthorizationResult
            End If
        Else

            ' Results such as ObjectReadOnly, NoAccess, Transition, NoObject or NotAuthorised keep
            ' their value, but the group's own message is replaced by this one.
            lResult.AuthorizationResult = lParameterGroupAuthorizationResult.AuthorizationResult
            lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The authorization of parameter group {0} from '{1}' sample failed.", aParameterGroup.ShortDescription, aParameterGroup.SampleId)
        End If

        Return lResult

    End Function

    ''' <summary>
    ''' Same pattern one level down. The parameter must be Success for the status check, and when it
    ''' is NotModifiable the parent parameter group decides, granting Success only if the group
    ''' itself is Success.
    ''' </summary>
    Friend Function SampleParameterTransitionAuthorised(ByVal aParameter As ParameterStub, ByVal aNewStatus As Decimal?, ByVal aOnlyManualTransitions As Boolean, ByRef aTransitionNumber As Decimal) As ObjectAuthorization

        Dim lResult As New ObjectAuthorization

        ' Parameter group authorization 
        Dim lParameterGroup = New ParameterGroupStub
        ' This group stub carries only the key fields for the lookup and is used only when the
        ' parameter turns out to be NotModifiable.
        lParameterGroup.ParameterGroup = aParameter.ParameterGroup
        lParameterGroup.ParameterGroupNode = aParameter.ParameterGroupNode
        lParameterGroup.SampleId = aParameter.SampleId

        ' parameter authorization 
        Dim lParameterAuthorizationResult = GetParameterAuthorization(aParameter, False)

        If lParameterAuthorizationResult.AuthorizationResult = AuthorizationResult.Success Then
            Dim lNewStatusObject = Session.Context.RndvSs.FindFastLazy(Session.Context, aNewStatus)
            If lNewStatusObject Is Nothing Then
                lResult.AuthorizationResult = AuthorizationResult.NotAuthorised
                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' status does not exists.", aNewStatus)
            Else
                Dim lParameter As New ParameterHeaderDTO
                ' CanUserDoTransition receives a header DTO mapped from the stub. When
                ' GetParameterAuthorization loaded the row, it has already copied the stored
                ' status and lifecycle into that stub.
                CustomMapper.Map(aParameter, lParameter)
                If mStatusModifier.CanUserDoTransition(Session.User, aNewStatus, lParameter, aOnlyManualTransitions, aTransitionNumber) Then
                    lResult.AuthorizationResult = AuthorizationResult.Success
                Else
                    lResult.AuthorizationResult = AuthorizationResult.NotAuthorised
                    lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "You are not authorized to make the transition from '{0}' to '{1}' for the '{2}' parameter.", aParameter.Status, lNewStatusObject.DESCRIPTION, aParameter.ShortDescription)
                End If
            End If
        ElseIf lParameterAuthorizationResult.AuthorizationResult = AuthorizationResult.NotModifiable Then
            ' The group lookup here passes False, so a stored group row is used when it exists.
            Dim lParameterGroupAuthorizationResult = GetParameterGroupAuthorization(lParameterGroup, False)
            If lParameterGroupAuthorizationResult.AuthorizationResult <> AuthorizationResult.Success Then
                lResult.AuthorizationResult = AuthorizationResult.NotModifiable
                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' parameter from '{1}' parameter group is not modifiable.", aParameter.ShortDescription, aParameter.ParameterGroup)
            Else
                lResult.AuthorizationResult = AuthorizationResult.Success
            End If
        Else
            ' The parameter's own message is replaced, while its result value is kept.
            lResult.AuthorizationResult = lParameterAuthorizationResult.AuthorizationResult
            lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The authorisation of parameter {0} from '{1}' parameter group failed.", aParameter.ShortDescription, aParameter.ParameterGroup)
        End If
        Return lResult

    End Function

    ''' <summary>
    ''' Authorizes a method's status change, with the parameter as the parent consulted when the
    ''' method is NotModifiable. Unless a result for the stub is already cached,
    ''' aAuthorizeWithParent skips the method row, so the method gets NoObject or NotAuthorised from
    ''' its parameter. Both then fall to the final branch. Example: aAuthorizeWithParent True with a
    ''' writable parameter gives NoObject with the failure message.
    ''' </summary>
    Friend Function SampleMethodTransitionAuthorised(ByVal aMethod As MethodStub, ByVal aNewStatus As Decimal?, ByVal aOnlyManualTransitions As Boolean, ByRef aTransitionNumber As Decimal, Optional ByVal aAuthorizeWithParent As Boolean = False) As ObjectAuthorization

        Dim lResult As New ObjectAuthorization

        ' Parameter authorization 
        Dim lParameter = New ParameterStub
        lParameter.Parameter = aMethod.Parameter
        lParameter.ParameterNode = aMethod.ParameterNode
        lParameter.ParameterGroup = aMethod.ParameterGroup
        lParameter.ParameterGroupNode = aMethod.ParameterGroupNode
        ' SampleId.Value throws when the method has no sample id, even on paths that never use
        ' this stub.
        lParameter.SampleId = aMethod.SampleId.Value

        ' method authorization 
        Dim lMethodAuthorizationResult = GetMethodAuthorization(aMethod, aAuthorizeWithParent)

        If lMethodAuthorizationResult.AuthorizationResult = AuthorizationResult.Success Then
            Dim lNewStatusObject = Session.Context.RndvSs.FindFastLazy(Session.Context, aNewStatus)
            If lNewStatusObject Is Nothing Then
                lResult.AuthorizationResult = AuthorizationResult.NotAuthorised
                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' status does not exists.", aNewStatus)
            Else
                Dim lMethod As New MethodHeaderDTO
                CustomMapper.Map(aMethod, lMethod)
                If mStatusModifier.CanUserDoTransition(Session.User, aNewStatus, lMethod, aOnlyManualTransitions, aTransitionNumber) Then
                    lResult.AuthorizationResult = AuthorizationResult.Success
                Else
                    lResult.AuthorizationResult = AuthorizationResult.NotAuthorised
                    lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "You are not authorized to make the transition from '{0}' to '{1}' for the '{2}' method.", aMethod.Status, lNewStatusObject.DESCRIPTION, aMethod.ShortDescription)
                End If
            End If
        ElseIf lMethodAuthorizationResult.AuthorizationResult = AuthorizationResult.NotModifiable Then
            ' Only here is the parameter stub built above used. Its lookup loads the stored
            ' parameter row.
            Dim lParameterAuthorizationResult = GetParameterAuthorization(lParameter, False)
            If lParameterAuthorizationResult.AuthorizationResult <> AuthorizationResult.Success Then

                lResult.AuthorizationResult = AuthorizationResult.NotModifiable
                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The method '{0}' from parameter '{1}' and parameter group '{2}' is not modifiable.", aMethod.ShortDescription, aMethod.Parameter, aMethod.ParameterGroup)
            Else
                lResult.AuthorizationResult = AuthorizationResult.Success
            End If
        Else
            ' NoObject from a parent-only check also ends here, carrying the failure message.
            lResult.AuthorizationResult = lMethodAuthorizationResult.AuthorizationResult
            lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The authorisation of method {0} from parameter '{1}' and parameter group {2} failed.", aMethod.ShortDescription, aMethod.Parameter, aMethod.ParameterGroup)
        End If

        Return lResult


    End Function
    ''' <summary>
    ''' Authorizes a parameter group of a sample. A stored group is decided by its own access right
    ''' and ALLOW_MODIFY; a modifiable group also needs its sample to allow changes. Without a
    ''' stored group (or with aGetFromParent) the sample alone decides, and a group that may be
    ''' created gets NoObject. Results are cached per group key.
    ''' </summary>
    Friend Function GetParameterGroupAuthorization(ByVal aParameterGroup As ParameterGroupStub, Optional ByVal aGetFromParent As Boolean = False) As ObjectAuthorization
        ' With checks disabled, a new Success is returned and nothing is cached. Calls made after
        ' checks are enabled again therefore compute real results.
        If Session.DisableAuthorizationCheck Then
            Return New ObjectAuthorization With {.AuthorizationResult = AuthorizationResult.Success}
        End If
        ' On a cache hit the stub is not refreshed from the stored row, unlike on the first call.
        If mParameterGroupAuthorizationCache.ContainsKey(aParameterGroup) Then
            Return mParameterGroupAuthorizationCache(aParameterGroup)
        End If

        Dim lParentSample As New SampleStub With {.SampleId = aParameterGroup.SampleId}
        ' Both delegates are lazy. The sample is authorized only when the group row is missing, or
        ' when the group is writable with ALLOW_MODIFY Yes. lParentAllowModify reads
        ' mSampleAllowModify at the moment it is invoked, which happens inside
        ' SetParentAuthorizationResult after the parent result exists.
        Dim lParent As Func(Of ObjectAuthorization) = Function() GetSampleAuthorization(lParentSample, False)
        Dim lParentAllowModify As Func(Of AllowModify) = Function() mSampleAllowModify

        Dim lParameterGroup As Global.RnD.Model.EF.RndvScPg = Nothing
        If Not aGetFromParent Then
            ' With aGetFromParent the row is not loaded, so the group is judged as missing.
            lParameterGroup = Session.Context.RndvScPg.FindFast(Session.Context, aParameterGroup.SampleId, aParameterGroup.ParameterGroup, aParameterGroup.ParameterGroupNode)
        End If

        Dim lResult As New ObjectAuthorization
        If lParameterGroup IsNot Nothing Then
            ' Set before the rule runs, so a child parameter's read-only test can see this group's
            ' ALLOW_MODIFY through mParameterGroupAllowModify.
            mParameterGroupAllowModify = lParameterGroup.ALLOW_MODIFY
            SetSampleDataAuthorizationResult(lResult, lParameterGroup.AR, lParameterGroup.ALLOW_MODIFY, lParameterGroup.SS, "parameter group", lParameterGroup.PG_SHORT_DESC, lParent, lParentAllowModify)

            aParameterGroup.Active = lParameterGroup.ACTIVE
            aParameterGroup.AllowModify = lParameterGroup.ALLOW_MODIFY
            aParameterGroup.LifeCycle = lParameterGroup.LC
            aParameterGroup.LifeCycleVersion = lParameterGroup.LC_VERSION
            aParameterGroup.LogHistory = lParameterGroup.LOG_HS
            aParameterGroup.Status = lParameterGroup.SS
        Else
            ' A missing group gets NoObject when the sample allows it, otherwise NotAuthorised.
            ' lParent() is evaluated here in every case.
            SetParentAuthorizationResult(lResult, AuthorizationResult.NoObject, lParent(), lParentAllowModify, "parameter group", aParameterGroup.ShortDescription)
        End If

        ' Found and missing groups are both cached, keyed by the caller's stub.
        mParameterGroupAuthorizationCache.Add(aParameterGroup, lResult)
        Return lResult
    End Function

    ''' <summary>
    ''' Authorizes a parameter of a sample the same way, with its parameter group as the parent.
    ''' </summary>
    Friend Function GetParameterAuthorization(ByVal aParameter As ParameterStub, Optional ByVal aGetFromParent As Boolean = False) As ObjectAuthorization
        If Session.DisableAuthorizationCheck Then
            Return New ObjectAuthorization With {.AuthorizationResult = AuthorizationResult.Success}
        End If
        ' As with groups, a cache hit returns the stored result without touching the stub.
        If mParameterAuthorizationCache.ContainsKey(aParameter) Then
            Return mParameterAuthorizationCache(aParameter)
        End If

        ' The parent key is copied from the parameter, so the group lookup uses the same sample,
        ' group and group node.
        Dim lParentGroup As New ParameterGroupStub With {.SampleId = aParameter.SampleId, .ParameterGroup = aParameter.ParameterGroup, .ParameterGroupNode = aParameter.ParameterGroupNode}
        Dim lParent As Func(Of ObjectAuthorization) = Function() GetParameterGroupAuthorization(lParentGroup, False)
        Dim lParentAllowModify As Func(Of AllowModify) = Function() mParameterGroupAllowModify

        Dim lParameter As Global.RnD.Model.EF.RndvScPa = Nothing
        If Not aGetFromParent Then
            lParameter = Session.Context.RndvScPa.FindFast(Session.Context, aParameter.SampleId, aParameter.ParameterGroup, aParameter.ParameterGroupNode, aParameter.Parameter, aParameter.ParameterNode)
        End If

        Dim lResult As New ObjectAuthorization
        If lParameter IsNot Nothing Then
            ' Recorded for the method level, whose lParentAllowModify delegate reads
            ' mParameterAllowModify.
            mParameterAllowModify = lParameter.ALLOW_MODIFY
            SetSampleDataAuthorizationResult(lResult, lParameter.AR, lParameter.ALLOW_MODIFY, lParameter.SS, "parameter", lParameter.PA_SHORT_DESC, lParent, lParentAllowModify)

            aParameter.Active = lParameter.ACTIVE
            aParameter.AllowModify = lParameter.ALLOW_MODIFY
            aParameter.LifeCycle = lParameter.LC
            aParameter.LifeCycleVersion = lParameter.LC_VERSION
            aParameter.LogHistory = lParameter.LOG_HS
            aParameter.Status = lParameter.SS
        Else
            ' A missing parameter is allowed to exist, with NoObject, only when its group passes
            ' SetParentAuthorizationResult.
            SetParentAuthorizationResult(lResult, AuthorizationResult.NoObject, lParent(), lParentAllowModify, "parameter", aParameter.ShortDescription)
        End If

        mParameterAuthorizationCache.Add(aParameter, lResult)
        Return lResult
    End Function

    ''' <summary>
    ''' Authorizes a method of a sample the same way, with its parameter as the parent.
    ''' </summary>
    Friend Function GetMethodAuthorization(ByVal aMethod As MethodStub, Optional ByVal aGetFromParent As Boolean = False) As ObjectAuthorization
        If Session.DisableAuthorizationCheck Then
            Return New ObjectAuthorization With {.AuthorizationResult = AuthorizationResult.Success}
        End If
        If mMethodAuthorizationCache.ContainsKey(aMethod) Then
            Return mMethodAuthorizationCache(aMethod)
        End If

        ' SampleId.Value throws InvalidOperationException when the method stub has no sample id.
        Dim lParentParameter As New ParameterStub With {.SampleId = aMethod.SampleId.Value, .ParameterGroup = aMethod.ParameterGroup, .ParameterGroupNode = aMethod.ParameterGroupNode,
                                                        .Parameter = aMethod.Parameter, .ParameterNode = aMethod.ParameterNode}
        Dim lParent As Func(Of ObjectAuthorization) = Function() GetParameterAuthorization(lParentParameter, False)
        Dim lParentAllowModify As Func(Of AllowModify) = Function() mParameterAllowModify

        Dim lMethod As Global.RnD.Model.EF.RndvScMe = Nothing
        If Not aGetFromParent Then
            ' The method row is found by the full key: sample, group and node, parameter and node,
            ' method and node number.
            lMethod = Session.Context.RndvScMe.FindFast(Session.Context, aMethod.SampleId, aMethod.ParameterGroup, aMethod.ParameterGroupNode, aMethod.Parameter, aMethod.ParameterNode, aMethod.Method, aMethod.NodeNumber)
        End If

        Dim lResult As New ObjectAuthorization
        If lMethod IsNot Nothing Then
            SetSampleDataAuthorizationResult(lResult, lMethod.AR, lMethod.ALLOW_MODIFY, lMethod.SS, "method", lMethod.ME_SHORT_DESC, lParent, lParentAllowModify)

            aMethod.Active = lMethod.ACTIVE
            aMethod.AllowModify = lMethod.ALLOW_MODIFY
            aMethod.LifeCycle = lMethod.LC
            aMethod.LifeCycleVersion = lMethod.LC_VERSION
            aMethod.LogHistory = lMethod.LOG_HS
            aMethod.Status = lMethod.SS
        Else
            ' The parent parameter is authorized with a stored-row lookup, so its own group may be
            ' authorized in turn.
            SetParentAuthorizationResult(lResult, AuthorizationResult.NoObject, lParent(), lParentAllowModify, "method", aMethod.ShortDescription)
        End If

        ' Both outcomes are cached per method stub, so a repeated call ignores a different
        ' aGetFromParent.
        mMethodAuthorizationCache.Add(aMethod, lResult)
        Return lResult
    End Function

    ''' <summary>
    ''' The rules the other objects follow, for a stored parameter group, parameter or method: the
    ''' access right first, then ALLOW_MODIFY; a modifiable object asks its parent.
    ''' </summary>
    Private Sub SetSampleDataAuthorizationResult(ByVal aResult As ObjectAuthorization, ByVal aAccessRight As Global.RnD.Common.Enums.AccessRight, ByVal aAllowModify As AllowModify, ByVal aStatus As Decimal?,
                                                 ByVal aObjectType As String, ByVal aShortDescription As String,
                                                 ByVal aParent As Func(Of ObjectAuthorization), ByVal aParentAllowModify As Func(Of AllowModify))
        Select Case aAccessRight
            Case Global.RnD.Common.Enums.AccessRight.Write
                Select Case aAllowModify
                    Case AllowModify.Yes
                        ' Only the Write and Yes combination consults the parent, so read-only,
                        ' non-modifiable or in-transition objects never trigger a parent lookup.
                        SetParentAuthorizationResult(aResult, AuthorizationResult.Success, aParent(), aParentAllowModify, aObjectType, aShortDescription)
                    Case AllowModify.No
                        ' Disabling the allow-modify check grants Success without asking the
                        ' parent, unlike the Yes case.
                        If Session.Configuration.IsAllowModifyCheckDisabled Then
                            aResult.AuthorizationResult = AuthorizationResult.Success
                        Else
                            aResult.AuthorizationResult = AuthorizationResult.NotModifiable
                            aResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' {1} is not modifiable.", aShortDescription, aObjectType)
                        End If
                    Case AllowModify.InTransition
                        SetInTransitionAuthorisationResult(aResult, aObjectType, aShortDescription)
                    Case Else
                        Throw New InvalidOperationException(String.Format(CustomConstants.Culture, "The ALLOW_MODIFY column of the '{0}' {1} has an illegal value: '{2}'", aShortDescription, aObjectType, aAllowModify.ToString))
                End Select
            Case Global.RnD.Common.Enums.AccessRight.Read
                ' Read and NoAccess are each overridden to Success by IsAccessRightCheckDisabled,
                ' never by the allow-modify flag.
                If Session.Configuration.IsAccessRightCheckDisabled Then
                    aResult.AuthorizationResult = AuthorizationResult.Success
                Else
                    aResult.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                    aResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' {1} is read-only.", aShortDescription, aObjectType)
                End If
            Case Global.RnD.Common.Enums.AccessRight.NoAccess
                If Session.Configuration.IsAccessRightCheckDisabled Then
                    aResult.AuthorizationResult = AuthorizationResult.Success
                Else
                    aResult.AuthorizationResult = AuthorizationResult.NoAccess
                    aResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following {1}: '{0}'", aShortDescription, aObjectType)
                End If
            Case Else
                ' aStatus is nullable. When it is Nothing the comparison yields Nothing, which If
                ' treats as False, so a missing status gives NoAccess. Example: an access right
                ' outside the three known ones with status 1000000 gives Success.
                If aStatus = 1000000 Then
                    aResult.AuthorizationResult = AuthorizationResult.Success
                Else
                    aResult.AuthorizationResult = AuthorizationResult.NoAccess
                    aResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following {1}: '{0}'", aShortDescription, aObjectType)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' aGranted when the parent allows changes. A read-only parent blocks the child only with
    ''' CascadeReadOnly or when the parent itself is not modifiable; any other refusal blocks it.
    ''' </summary>
    Private Sub SetParentAuthorizationResult(ByVal aResult As ObjectAuthorization, ByVal aGranted As AuthorizationResult, ByVal aParentAuthorization As ObjectAuthorization,
                                             ByVal aParentAllowModify As Func(Of AllowModify), ByVal aObjectType As String, ByVal aShortDescription As String)
        ' The caller has already run the parent authorization to build aParentAuthorization.
        ' aParentAllowModify is invoked only in the read-only test below.
        If aParentAuthorization.IsAuthorized Then
            aResult.AuthorizationResult = aGranted
        ElseIf aParentAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly AndAlso
               Not SystemConfiguration.CascadeReadOnly AndAlso aParentAllowModify() <> AllowModify.No Then
            aResult.AuthorizationResult = aGranted
        Else
            ' Every other parent refusal, such as NoAccess, NotModifiable, NoObject or a read-only
            ' parent under CascadeReadOnly, blocks the child.
            aResult.AuthorizationResult = AuthorizationResult.NotAuthorised
            aResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The {1} '{0}' can not be modified due to restrictions on a higher level.", aShortDescription, aObjectType)
        End If
    End Sub

#End Region

End Class

End Namespace
