' Decides whether the current session may work on a specification, a workflow or a request by
' mapping the record's access right (AR) and ALLOW_MODIFY value to an ObjectAuthorization result
' and message. All three methods follow the same path: a session-wide bypass, a FindFast lookup, a
' per-object cache check, the AR/ALLOW_MODIFY decision, and then storing the result in a cache
' held on this Authorizer. The specification and workflow methods also re-read AR before deciding.
' They copy record attributes, or type defaults when the record is missing, onto the stub they
' were given. The m...AllowModify fields keep the ALLOW_MODIFY of the last record that was
' evaluated rather than served from cache.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs

Namespace Authorization
    Partial Public Class Authorizer
        Inherits SessionObject

#Region "SP Related Authorization Functions"

        ''' <summary>
        ''' The stub works both as the cache key and as an output: when the result is computed
        ''' rather than served from cache, its Active, AllowModify, LifeCycle, LogHistory and Status
        ''' fields are overwritten from the record or from the specification defaults.
        ''' </summary>
        Friend Function GetSpecificationAuthorization(ByVal aSpec As SpecificationStub) As ObjectAuthorization
            ' The bypass returns before any lookup or caching, so the stub's fields and
            ' mSpecificationAllowModify stay untouched and nothing is added to the cache.
            If Session.DisableAuthorizationCheck Then
                Return New ObjectAuthorization() With {.AuthorizationResult = AuthorizationResult.Success}
            End If

            Dim lSpec As RndvSp
            Dim lAR As Global.RnD.Common.Enums.AccessRight

            ' The record is found by the pair of id and version; both must match for the AR
            ' re-read below as well.
            lSpec = Session.Context.RndvSp.FindFast(Session.Context, aSpec.SpecificationId, aSpec.SpecificationVersion)
            If lSpec IsNot Nothing Then
                ' Update the current Access Right for SP in order to let
                ' the cache key distinguish between different access rights
                Dim lCurrentAR = Session.Context.RndvSp.Where(Function(lSp) _
                                        lSp.SP = aSpec.SpecificationId AndAlso _
                                        lSp.SP_VERSION = aSpec.SpecificationVersion) _
                                        .Select(Function(lSp) New With {lSp.AR}) _
                                        .SingleOrDefault()
                ' SingleOrDefault throws if more than one row matches the id/version pair. When no
                ' row comes back, the AR already on lSpec is kept.
                If lCurrentAR IsNot Nothing Then lSpec.AR = lCurrentAR.AR
            End If

            ' Kullanici/Specification check'ini yapmadan once, check'in cache'de yapilmis olup olmadigi bakilmalidir
            If lSpec IsNot Nothing AndAlso mSpecificationAuthorizationCache.ContainsKey(aSpec) Then
                ' A cache hit returns early, so the stub is not refreshed and
                ' mSpecificationAllowModify keeps whatever value an earlier evaluation left there.
                ' A spec that is not found never reaches this lookup and always goes through the
                ' NoObject branch.
                Return mSpecificationAuthorizationCache(aSpec)
            End If

            Dim lRetVal As New ObjectAuthorization
            If lSpec IsNot Nothing Then

                ' This is set only on the computing path, after the cache check, so it reflects
                ' the last specification actually evaluated.
                mSpecificationAllowModify = lSpec.ALLOW_MODIFY
                lAR = lSpec.AR
                ' Only Write can lead to Success with the checks on, and only when ALLOW_MODIFY is
                ' Yes. Read and NoAccess become Success only when IsAccessRightCheckDisabled is
                ' set, while No becomes Success only when IsAllowModifyCheckDisabled is set.
                Select Case lAR
                    Case Global.RnD.Common.Enums.AccessRight.Write
                        Select Case lSpec.ALLOW_MODIFY
                            Case AllowModify.Yes
                                lRetVal.AuthorizationResult = AuthorizationResult.Success
                            Case AllowModify.No

                                If Session.Configuration.IsAllowModifyCheckDisabled Then
                                    lRetVal.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    lRetVal.AuthorizationResult = AuthorizationResult.NotModifiable
                                    lRetVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' specification is not modifiable.", lSpec.SP_VALUE)
                                End If
                            Case AllowModify.InTransition
                                ' The result and message for a specification in transition are
                                ' filled in by SetInTransitionAuthorisationResult, based on the
                                ' type label and SP_VALUE.
                                SetInTransitionAuthorisationResult(lRetVal, "Specification", lSpec.SP_VALUE)
                            Case Else
                                ' Any ALLOW_MODIFY value other than Yes, No or InTransition aborts
                                ' the call, so nothing is cached for that stub.
                                Throw New InvalidOperationException(String.Format(CustomConstants.Culture, "The UTSP.ALLOW_MODIFY column of the '{0}' specification has an illegal value: '{1}'", lSpec.SP_VALUE, lSpec.ALLOW_MODIFY.ToString()))
                        End Select
                    Case Global.RnD.Common.Enums.AccessRight.Read
                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lRetVal.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lRetVal.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                            lRetVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' specification is read-only.", lSpec.SP_VALUE)
                        End If
                    Case Global.RnD.Common.Enums.AccessRight.NoAccess
                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lRetVal.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lRetVal.AuthorizationResult = AuthorizationResult.NoAccess
                            lRetVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following specification: '{0}'", lSpec.SP_VALUE)
                        End If
                    Case Else
                        ' An AR outside Write, Read and NoAccess is decided by status alone. For
                        ' example, SS = 1000000 gives Success, while SS = 2 gives NoAccess with a
                        ' message. The config switches are not consulted here.
                        If lSpec.SS = 1000000 Then
                            lRetVal.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lRetVal.AuthorizationResult = AuthorizationResult.NoAccess
                            lRetVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following Specification: '{0}'", lSpec.SP_VALUE)
                        End If
                End Select
                ' The attributes are copied after the decision and before the result is cached,
                ' whatever the outcome, including NotModifiable and NoAccess.
                aSpec.Active = lSpec.ACTIVE
                aSpec.AllowModify = lSpec.ALLOW_MODIFY
                aSpec.LifeCycle = lSpec.LC
                aSpec.LifeCycleVersion = lSpec.LC_VERSION
                aSpec.LogHistory = lSpec.LOG_HS
                aSpec.Status = lSpec.SS
                aSpec.FrameVersion = lSpec.FR_VERSION
            Else
                ' A missing specification gets NoObject and the specification-type defaults.
                ' LifeCycleVersion and FrameVersion keep the stub's existing values, and the
                ' result is still cached under this stub.
                lRetVal.AuthorizationResult = AuthorizationResult.NoObject
                Dim lDefaultValues As New ObjectDefaultValues(Session, ObjectType.Specification)
                aSpec.Active = lDefaultValues.Active
                aSpec.AllowModify = lDefaultValues.AllowModify
                aSpec.LifeCycle = lDefaultValues.LifeCycle
                aSpec.LogHistory = lDefaultValues.LogHistory
                aSpec.Status = lDefaultValues.Status

            End If
            ' The cache is keyed by the stub instance passed in, as given by the ContainsKey check
            ' above, and not by the RndvSp record.
            mSpecificationAuthorizationCache.Add(aSpec, lRetVal)
            Return lRetVal
        End Function

#End Region

#Region "WF Related Authorization Functions"

        ''' <summary>
        ''' This mirrors GetSpecificationAuthorization for workflows: the lookup uses the workflow
        ''' id only, messages use WF_VALUE, and WF_TP_VERSION is copied instead of FR_VERSION.
        ''' </summary>
        Friend Function GetWorkflowAuthorization(ByVal aSpec As WorkflowStub) As ObjectAuthorization
            If Session.DisableAuthorizationCheck Then
                Return New ObjectAuthorization() With {.AuthorizationResult = AuthorizationResult.Success}
            End If
            Dim lWf As RndvWf
            Dim lAR As Global.RnD.Common.Enums.AccessRight

            lWf = Session.Context.RndvWf.FindFast(Session.Context, aSpec.WorkflowId)
            If lWf IsNot Nothing Then
                ' Update the current Access Right for SP in order to let
                ' the cache key distinguish between different access rights
                Dim lCurrentAR = Session.Context.RndvWf.Where(Function(lSp) _
                                        lSp.WF = aSpec.WorkflowId) _
                                        .Select(Function(lSp) New With {lSp.AR}) _
                                        .SingleOrDefault()
                ' SingleOrDefault throws if the id matches more than one row. When there is no
                ' row, lWf keeps the AR it was loaded with.
                If lCurrentAR IsNot Nothing Then lWf.AR = lCurrentAR.AR
            End If

            ' Kullanici/Workflow check'ini yapmadan once, check'in cache'de yapilmis olup olmadigi bakilmalidir
            If lWf IsNot Nothing AndAlso mWorkflowAuthorizationCache.ContainsKey(aSpec) Then
                ' As with specifications, a hit skips the stub update and the mWorkflowAllowModify
                ' assignment, and a workflow that is not found bypasses the cache check.
                Return mWorkflowAuthorizationCache(aSpec)
            End If

            Dim lRetVal As New ObjectAuthorization
            If lWf IsNot Nothing Then
                ' This is only reached for a found workflow that missed the cache.
                mWorkflowAllowModify = lWf.ALLOW_MODIFY
                lAR = lWf.AR
                Select Case lAR
                    Case Global.RnD.Common.Enums.AccessRight.Write
                        Select Case lWf.ALLOW_MODIFY
                            Case AllowModify.Yes
                                lRetVal.AuthorizationResult = AuthorizationResult.Success
                            Case AllowModify.No
                                If Session.Configuration.IsAllowModifyCheckDisabled Then
                                    lRetVal.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    lRetVal.AuthorizationResult = AuthorizationResult.NotModifiable
                                    lRetVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' workflow is not modifiable.", lWf.WF_VALUE)
                                End If
                            Case AllowModify.InTransition
                                SetInTransitionAuthorisationResult(lRetVal, "Workflow", lWf.WF_VALUE)
                            Case Else
                                Throw New InvalidOperationException(String.Format(CustomConstants.Culture, "The UTWF.ALLOW_MODIFY column of the '{0}' workflow has an illegal value: '{1}'", lWf.WF_VALUE, lWf.ALLOW_MODIFY.ToString()))
                        End Select
                    Case Global.RnD.Common.Enums.AccessRight.Read
                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lRetVal.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lRetVal.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                            lRetVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' workflow is read-only.", lWf.WF_VALUE)
                        End If
                    Case Global.RnD.Common.Enums.AccessRight.NoAccess
                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lRetVal.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lRetVal.AuthorizationResult = AuthorizationResult.NoAccess
                            lRetVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following workflow: '{0}'", lWf.WF_VALUE)
                        End If
                    Case Else
                        ' The same status rule applies: an AR outside the three known values gives
                        ' Success only for SS = 1000000.
                        If lWf.SS = 1000000 Then
                            lRetVal.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lRetVal.AuthorizationResult = AuthorizationResult.NoAccess
                            lRetVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following Workflow: '{0}'", lWf.WF_VALUE)
                        End If
                End Select
                ' These are copied from the record for every computed result before it is cached.
                aSpec.Active = lWf.ACTIVE
                aSpec.AllowModify = lWf.ALLOW_MODIFY
                aSpec.LifeCycle = lWf.LC
                aSpec.LifeCycleVersion = lWf.LC_VERSION
                aSpec.LogHistory = lWf.LOG_HS
                aSpec.Status = lWf.SS
                aSpec.WorkflowTemplateVersion = lWf.WF_TP_VERSION
            Else
                ' Unknown workflows get NoObject and the workflow defaults. LifeCycleVersion and
                ' WorkflowTemplateVersion keep the stub's existing values.
                lRetVal.AuthorizationResult = AuthorizationResult.NoObject
                Dim lDefaultValues As New ObjectDefaultValues(Session, ObjectType.Workflow)
                aSpec.Active = lDefaultValues.Active
                aSpec.AllowModify = lDefaultValues.AllowModify
                aSpec.LifeCycle = lDefaultValues.LifeCycle
                aSpec.LogHistory = lDefaultValues.LogHistory
                aSpec.Status = lDefaultValues.Status
            End If

            ' The result is cached under the WorkflowStub, including NoObject results.
            mWorkflowAuthorizationCache.Add(aSpec, lRetVal)
            Return lRetVal
        End Function

#End Region

#Region "Request-related Authorization Functions"
        ''' <summary>
        ''' Calculates and returns with the access right(AR) and allow modify(AM) values for the
        ''' request with the given Request Id. If the request is not found in RNDVRQ, than the
        ''' AuthorizationResult property of the lRetVal will be set 'DefaultAccessGranted'.
        ''' Otherwise, lRetVal will return with AR and AM values of the request
        ''' </summary>
        ''' <returns>ObjectAuthorization</returns>        
        Friend Function GetRequestAuthorization(ByVal aRequestId As Decimal) As ObjectAuthorization
            ' Unlike the other two methods, this one takes a bare id and has no stub to fill, so
            ' it only returns the authorization.
            If Session.DisableAuthorizationCheck Then
                Return New ObjectAuthorization() With {.AuthorizationResult = AuthorizationResult.Success}
            End If

            ' There is no AR re-query here: the decision uses the AR carried by the record
            ' FindFast returns.
            Dim lTsop As RequestRecord = Session.Context.RndvRq.FindFast(Session.Context, aRequestId)

            ' Kullanici/Tsop check'ini yapmadan once, check'in cache'de yapilmis olup olmadigi bakilmalidir
            If lTsop IsNot Nothing AndAlso mRequestAuthorizationCache.ContainsKey(lTsop) Then
                ' The cache is keyed by the RequestRecord returned by FindFast, not by aRequestId.
                Return mRequestAuthorizationCache(lTsop)
            End If


            Dim lRetVal As New ObjectAuthorization

            ' A missing request returns NoObject straight away. It is not cached, no defaults are
            ' applied and mRequestAllowModify is left unchanged.
            If lTsop Is Nothing Then
                lRetVal.AuthorizationResult = AuthorizationResult.NoObject
                Return lRetVal
            End If
            ' This runs only for found, uncached records and before AR is read, so anything it
            ' raises stops the evaluation before caching.
            ValidateArguments(Session.Configuration, lTsop, "Request")

            ' As with the other types, this records ALLOW_MODIFY of the last request that was
            ' evaluated rather than served from cache.
            mRequestAllowModify = lTsop.ALLOW_MODIFY
            Dim lAR As Global.RnD.Common.Enums.AccessRight = lTsop.AR
            ' The decision table is the same as for specifications and workflows: Write with Yes
            ' succeeds, No depends on IsAllowModifyCheckDisabled, InTransition is delegated, and
            ' other ALLOW_MODIFY values throw.
            Select Case lAR
                Case Global.RnD.Common.Enums.AccessRight.Write
                    Select Case lTsop.ALLOW_MODIFY
                        Case AllowModify.Yes
                            lRetVal.AuthorizationResult = AuthorizationResult.Success
                        Case AllowModify.No
                            If Session.Configuration.IsAllowModifyCheckDisabled Then
                                lRetVal.AuthorizationResult = AuthorizationResult.Success
                            Else
                                lRetVal.AuthorizationResult = AuthorizationResult.NotModifiable
                                lRetVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' request is not modifiable.", lTsop.RQ_VALUE)
                            End If
                        Case AllowModify.InTransition
                            SetInTransitionAuthorisationResult(lRetVal, "Request", lTsop.RQ_VALUE)
                        Case Else
                            Throw New InvalidOperationException(String.Format(CustomConstants.Culture, "The RndvRq.ALLOW_MODIFY column of the '{0}' request has an illegal value: '{1}'", lTsop.RQ_VALUE, lTsop.ALLOW_MODIFY.ToString()))
                    End Select
                Case Global.RnD.Common.Enums.AccessRight.Read
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lRetVal.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lRetVal.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                        lRetVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' request is read-only.", lTsop.RQ_VALUE)
                    End If
                Case Global.RnD.Common.Enums.AccessRight.NoAccess
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lRetVal.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lRetVal.AuthorizationResult = AuthorizationResult.NoAccess
                        lRetVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following request: '{0}'", lTsop.RQ_VALUE)
                    End If
                Case Else
                    ' An AR outside the three known values gives Success only for SS = 1000000;
                    ' otherwise the result is NoAccess with the request's RQ_VALUE in the message.
                    If lTsop.SS = 1000000 Then
                        lRetVal.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lRetVal.AuthorizationResult = AuthorizationResult.NoAccess
                        lRetVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following request: '{0}'", lTsop.RQ_VALUE)
                    End If
            End Select
            ' Only results for found requests are stored, so a later call with the same id, once
            ' FindFast returns the same record, gets this cached result.
            mRequestAuthorizationCache.Add(lTsop, lRetVal)
            Return lRetVal
        End Function

#End Region

    End Class
End Namespace
