' Decides whether the current user may change an info card of a plate, and refreshes the card stub
' from its stored row. GetPlateInfoCardAuthorization finds the row by plate id, card id and node
' number. It applies the row's access right and ALLOW_MODIFY, and asks GetPlateAuthorization about
' the parent plate only when the card itself is writable and modifiable. Results for stored rows
' are kept in mPlateInfoCardAuthorizationCache. A card without a row, or any card when
' aGetFromParent is set, is judged by the plate alone, receives default values and is not cached.
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Common
Imports RnD.Model.EF
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Exceptions

Namespace Authorization

Partial Public Class Authorizer
    Inherits SessionObject

    Friend Function GetPlateInfoCardAuthorization(ByVal aInfoCard As InfoCardStub, Optional ByVal aGetFromParent As Boolean = False) As ObjectAuthorization


        Dim lResult As New ObjectAuthorization
        Dim lPlateInfoCard As RndvPlIc = Nothing
        ' With aGetFromParent the row is never looked up, so the card is handled as if it did not
        ' exist: the plate decides and the stub receives defaults.
        If Not aGetFromParent Then
            lPlateInfoCard = Session.Context.RndvPlIc.FindFast(Session.Context, aInfoCard.ParentId, aInfoCard.ID, aInfoCard.NodeNumber)
        End If
        ' The stub takes its values from the stored row, on a cache hit too, so callers see what
        ' the database holds.
        If lPlateInfoCard IsNot Nothing Then
            aInfoCard.IsActive = lPlateInfoCard.ACTIVE
            aInfoCard.AllowModify = lPlateInfoCard.ALLOW_MODIFY
            aInfoCard.Lifecycle = lPlateInfoCard.LC
            aInfoCard.LifeCycleVersion = lPlateInfoCard.LC_VERSION
            aInfoCard.LogHistory = lPlateInfoCard.LOG_HS
            aInfoCard.Status = lPlateInfoCard.SS
            aInfoCard.InfoProfileVersion = lPlateInfoCard.IP_VERSION
        End If
        ' The cache is keyed by the entity that was found, not by the stub. The stub has already
        ' been refreshed above before a cached result is returned.
        If lPlateInfoCard IsNot Nothing AndAlso mPlateInfoCardAuthorizationCache.ContainsKey(lPlateInfoCard) Then
            Return mPlateInfoCardAuthorizationCache(lPlateInfoCard)
        ElseIf lPlateInfoCard IsNot Nothing Then
            ' A writable card still depends on ALLOW_MODIFY, and only the Yes case asks the plate.
            If lPlateInfoCard.AR = Global.RnD.Common.Enums.AccessRight.Write Then
                Select Case lPlateInfoCard.ALLOW_MODIFY
                    Case AllowModify.Yes
                        Dim lPlateAuthorization = GetPlateAuthorization(aInfoCard.ParentId)
                        ' Transition on the plate counts as success for the card. Example: plate
                        ' Transition, card AR Write and ALLOW_MODIFY Yes gives Success.
                        If lPlateAuthorization.AuthorizationResult = AuthorizationResult.Success OrElse
                            lPlateAuthorization.AuthorizationResult = AuthorizationResult.Transition Then
                            lResult.AuthorizationResult = AuthorizationResult.Success
                        ElseIf lPlateAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly Then
                            ' A read-only plate always blocks the card when CascadeReadOnly is
                            ' set. Otherwise it blocks only when mPlateAllowModify, read after
                            ' GetPlateAuthorization has run, is No.
                            If SystemConfiguration.CascadeReadOnly Then
                                lResult.AuthorizationResult = AuthorizationResult.NotAuthorised
                                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The info card '{0}' can not be modified because the Plate '{1}' is read-only.", lPlateInfoCard.IC_SHORT_DESC, lPlateInfoCard.RndvPl.PL_VALUE)
                            Else
                                If mPlateAllowModify <> AllowModify.No Then
                                    lResult.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    lResult.AuthorizationResult = AuthorizationResult.NotAuthorised
                                    lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The info card '{0}' can not be modified due to restrictions on a higher level.", lPlateInfoCard.IC_SHORT_DESC)
                                End If
                            End If
                        Else
                            lResult.AuthorizationResult = AuthorizationResult.NotAuthorised
                            lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The info card '{0}' can not be modified due to restrictions on a higher level.", lPlateInfoCard.IC_SHORT_DESC)
                        End If

                    Case AllowModify.No
                        ' IsAllowModifyCheckDisabled turns a non-modifiable card into Success
                        ' without asking the plate. The access-right branches below are not
                        ' affected by it.
                        If Session.Configuration.IsAllowModifyCheckDisabled Then
                            lResult.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lResult.AuthorizationResult = AuthorizationResult.NotModifiable
                            lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' info card is not modifiable.", lPlateInfoCard.IC_SHORT_DESC)
                        End If

                    Case AllowModify.InTransition
                        SetInTransitionAuthorisationResult(lResult, "Info card", lPlateInfoCard.IC_SHORT_DESC)
                    ' Any ALLOW_MODIFY value other than Yes, No or InTransition aborts the call
                    ' with an exception instead of producing a result.
                    Case Else
                        Throw New InvalidOperationException(String.Format(CustomConstants.Culture, "The UTPlIC.ALLOW_MODIFY column of the '{0}' info card has an illegal value: '{1}'",
                                                                           lPlateInfoCard.IC_SHORT_DESC, lPlateInfoCard.ALLOW_MODIFY.ToString))
                End Select

            ElseIf lPlateInfoCard.AR = Global.RnD.Common.Enums.AccessRight.Read Then
                ' IsAccessRightCheckDisabled turns both Read and NoAccess into Success with no
                ' message.
                If Session.Configuration.IsAccessRightCheckDisabled Then
                    lResult.AuthorizationResult = AuthorizationResult.Success
                Else
                    lResult.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                    lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' info card is read-only.", lPlateInfoCard.IC_SHORT_DESC)
                End If
            ElseIf lPlateInfoCard.AR = Global.RnD.Common.Enums.AccessRight.NoAccess Then
                If Session.Configuration.IsAccessRightCheckDisabled Then
                    lResult.AuthorizationResult = AuthorizationResult.Success
                Else
                    lResult.AuthorizationResult = AuthorizationResult.NoAccess
                    lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following info card: '{0}'", lPlateInfoCard.IC_SHORT_DESC)
                End If
            Else
                ' With an access right other than Write, Read or NoAccess, a status of exactly
                ' 1000000 still grants Success. Any other status gives NotAuthorised here, where
                ' SetSampleDataAuthorizationResult gives NoAccess.
                If lPlateInfoCard.SS = 1000000D Then
                    lResult.AuthorizationResult = AuthorizationResult.Success
                Else
                    lResult.AuthorizationResult = AuthorizationResult.NotAuthorised
                    lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following infocard: '{0}'", lPlateInfoCard.IC_SHORT_DESC)
                End If
            End If

            ' Only results for rows that were found are cached.
            ' The entry is keyed by the row that was found. The ContainsKey check above keeps this
            ' from being added twice.
            mPlateInfoCardAuthorizationCache.Add(lPlateInfoCard, lResult)
            Return lResult

        Else
            ' With no stored card, the plate's answer decides whether the card may be created. A
            ' permitted card gets NoObject rather than Success, so callers can tell it does not
            ' exist yet.
            Dim lPlateAuthorization = GetPlateAuthorization(aInfoCard.ParentId)
            If lPlateAuthorization.AuthorizationResult = AuthorizationResult.Success OrElse
                            lPlateAuthorization.AuthorizationResult = AuthorizationResult.Transition Then
                lResult.AuthorizationResult = AuthorizationResult.NoObject
            ElseIf lPlateAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly Then
                If SystemConfiguration.CascadeReadOnly Then
                    lResult.AuthorizationResult = AuthorizationResult.NotAuthorised
                    ' No plate row is loaded on this path, so the message names the plate by its
                    ' id.
                    lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The info card '{0}' can not be modified because the Plate '{1}' is read-only.", aInfoCard.ShortDescription, aInfoCard.ParentId)
                Else
                    If mPlateAllowModify <> AllowModify.No Then
                        lResult.AuthorizationResult = AuthorizationResult.NoObject
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.NotAuthorised
                        lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The info card '{0}' can not be modified due to restrictions on a higher level.", aInfoCard.ShortDescription)
                    End If
                End If
            Else
                lResult.AuthorizationResult = AuthorizationResult.NotAuthorised
                lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The info card '{0}' can not be modified due to restrictions on a higher level.", aInfoCard.ShortDescription)
            End If
            ' This check runs after the result is built and regardless of it. A card with
            ' InfoProfileVersion -1 therefore throws even when the plate refuses it.
            If aInfoCard.InfoProfileVersion = -1 Then
                Throw New BusinessException(BusinessError.IpVersion)
            End If

            ' Set default values 
            Dim lDefaultValues = New ObjectDefaultValues(Session, ObjectType.InfoCard)
            ' Only the active, allow-modify, log-history and status values are reset. Lifecycle,
            ' lifecycle version and info profile version keep whatever the caller put in the stub.
            aInfoCard.IsActive = lDefaultValues.Active
            aInfoCard.AllowModify = lDefaultValues.AllowModify
            aInfoCard.LogHistory = lDefaultValues.LogHistory
            aInfoCard.Status = lDefaultValues.Status
            ' This result is not cached, so a later call for the same missing card recomputes it.
            Return lResult
        End If

    End Function

End Class

End Namespace
