' Decides whether the current session may modify a method cell, or an information card that
' belongs to a request or a worksheet, and returns an ObjectAuthorization with a result code and,
' when refused, a message. A method cell is resolved to its stored method record and passed to the
' general method check. An info card is judged from its stored row when one is used: its access
' right and allow-modify setting are combined with the parent's authorization and with
' configuration switches. When no stored row is used, the parent's authorization decides alone.
' Decisions for stored cards are kept in two per-instance dictionaries keyed by card entity, one
' for request cards and one for worksheet cards, and both info card methods also write settings
' back onto the stub the caller passed in.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.Security

Namespace Authorization
  <Aspects.LoggerAspect.LogException(ExceptionPolicy:=Aspects.LoggerAspect.LogException.enuExceptionPolicy.Rethrow)>
  Partial Public Class Authorizer
    Inherits SessionObject

#Region "Methods & Stored Procedures"
    ''' <summary>
    ''' Loads the stored method record addressed by the cell stub's seven key fields (sample,
    ''' parameter group and node, parameter and node, method and node) and returns whatever
    ''' GetMethodAuthorization decides for that method. A method cell therefore gets exactly the
    ''' authorization of the method it belongs to.
    ''' </summary>
    <Aspects.LoggerAspect.LogMethod>
    Friend Function GetMethodCellAuthorization(ByVal aMethodCellStub As MethodCellStub) As ObjectAuthorization
      Dim lMethod As RndvScMe = Me.Session.Context.RndvScMe.FindFast(Me.Session.Context, aMethodCellStub.SampleId, aMethodCellStub.ParameterGroup, aMethodCellStub.ParameterGroupNode,
                                                                     aMethodCellStub.Parameter, aMethodCellStub.ParameterNode, aMethodCellStub.Method, aMethodCellStub.MethodNode)
      Dim lMethodStub As New MethodStub
      ' GetMethodAuthorization is called with a stub, so the entity's values are first copied into
      ' a new MethodStub.
      CustomMapper.Map(lMethod, lMethodStub)
      Return Me.GetMethodAuthorization(lMethodStub, False)
    End Function


    ''' <summary>
    ''' Authorizes a request info card. With aGetFromParent False, the stored card is looked up by
    ''' request id, card id and node number. If it is found, the decision comes from that card and
    ''' is cached. Otherwise, or with aGetFromParent True, the decision comes from the request's
    ''' authorization and the stub receives default settings. The stub passed in is changed on both
    ''' paths.
    ''' </summary>
    <Aspects.LoggerAspect.LogMethod>
    Friend Function GetRequestInfoCardAuthorization(ByVal aInfoCard As InfoCardStub, Optional ByVal aGetFromParent As Boolean = False) As ObjectAuthorization
      Dim lObjectAuthorization As New ObjectAuthorization
      Dim lInfoCard As RndvRqIc = Nothing

      ' With aGetFromParent True the lookup is skipped and lInfoCard stays Nothing, which forces
      ' the parent path below even when a stored card exists.
      If Not aGetFromParent Then
        lInfoCard = Me.Session.Context.RndvRqIc.FindFast(Me.Session.Context, aInfoCard.ParentId, aInfoCard.ID, aInfoCard.NodeNumber)
      End If

      If lInfoCard IsNot Nothing Then
        ' The stub takes the stored card's settings, including lifecycle and info profile version,
        ' on a cache hit too. The parent path below fills only four of these.
        aInfoCard.IsActive = lInfoCard.ACTIVE
        aInfoCard.AllowModify = lInfoCard.ALLOW_MODIFY
        aInfoCard.Lifecycle = lInfoCard.LC
        aInfoCard.LifeCycleVersion = lInfoCard.LC_VERSION
        aInfoCard.LogHistory = lInfoCard.LOG_HS
        aInfoCard.Status = lInfoCard.SS
        aInfoCard.InfoProfileVersion = lInfoCard.IP_VERSION
        ' Only decisions from stored cards are cached. An exception from the Case Else below
        ' leaves nothing cached, so a card with an illegal ALLOW_MODIFY value throws again on
        ' every call.
        If mRequestInfoCardAuthorizationCache.ContainsKey(lInfoCard) Then
          Return mRequestInfoCardAuthorizationCache(lInfoCard)
        End If
        'UTCONCC.ALLOWED_CONTEXT is ignored because those information cards are read-only by default. Otherwise, the system would have to create a new version of the request each time a new context is declared.
        If lInfoCard.AR = Global.RnD.Common.Enums.AccessRight.Write Then
          ' Write access alone is not enough. ALLOW_MODIFY decides next, and only the Yes case
          ' consults the parent request.
          Select Case lInfoCard.ALLOW_MODIFY
            Case AllowModify.Yes
              ' Success and NoObject from the request both count as permission here. Example: with
              ' the request ObjectReadOnly and CascadeReadOnly off, the card is Success when
              ' mRequestAllowModify is anything but No, and NotAuthorised when it is No. With
              ' CascadeReadOnly on, the card is NotAuthorised whatever mRequestAllowModify holds.
              Dim lRequestAuthorization As ObjectAuthorization = Me.GetRequestAuthorization(aInfoCard.ParentId)
              If lRequestAuthorization.AuthorizationResult = AuthorizationResult.Success OrElse
                   lRequestAuthorization.AuthorizationResult = AuthorizationResult.NoObject Then
                lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
              ElseIf lRequestAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly Then
                If Me.SystemConfiguration.CascadeReadOnly Then
                  lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                  lObjectAuthorization.AuthorizationResultMessage =
                    String.Format(CustomConstants.Culture,
                                  "The info card '{0}' can not be modified because the request '{1}' is read-only.",
                                  lInfoCard.IC_SHORT_DESC, lInfoCard.RndvRq.RQ_VALUE)
                ElseIf mRequestAllowModify <> AllowModify.No Then
                  ' mRequestAllowModify is a field that this method reads but does not set, so its
                  ' value at call time can change the outcome for the same card.
                  lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                Else
                  lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                  lObjectAuthorization.AuthorizationResultMessage =
                    String.Format(CustomConstants.Culture,
                                  "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                  lInfoCard.IC_SHORT_DESC)
                End If
              Else
                lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                lObjectAuthorization.AuthorizationResultMessage =
                  String.Format(CustomConstants.Culture,
                                "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                lInfoCard.IC_SHORT_DESC)
              End If
            Case AllowModify.No
              ' The session switch IsAllowModifyCheckDisabled turns NotModifiable into Success. It
              ' affects only cards whose ALLOW_MODIFY is No.
              If Me.Session.Configuration.IsAllowModifyCheckDisabled Then
                lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
              Else
                lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotModifiable
                lObjectAuthorization.AuthorizationResultMessage =
                  String.Format(CustomConstants.Culture,
                                "The '{0}' info card is not modifiable.", lInfoCard.IC_SHORT_DESC)
              End If
            ' InTransition cards get their result and message from
            ' SetInTransitionAuthorisationResult, labelled "Info card" with the card's short
            ' description.
            Case AllowModify.InTransition
              SetInTransitionAuthorisationResult(lObjectAuthorization, "Info card", lInfoCard.IC_SHORT_DESC)
            Case Else
              ' Any ALLOW_MODIFY value other than Yes, No or InTransition raises
              ' InvalidOperationException instead of returning a result.
              Throw New InvalidOperationException(
                String.Format(CustomConstants.Culture,
                              "The UTRQIC.ALLOW_MODIFY column of the '{0}' info card has an illegal value: '{1}'",
                              lInfoCard.IC_SHORT_DESC, lInfoCard.ALLOW_MODIFY.ToString))
          End Select
        ElseIf lInfoCard.AR = Global.RnD.Common.Enums.AccessRight.Read Then
          ' Read and NoAccess rights both become Success when IsAccessRightCheckDisabled is set.
          ' Otherwise Read yields ObjectReadOnly and NoAccess yields NoAccess, each with its own
          ' message.
          If Me.Session.Configuration.IsAccessRightCheckDisabled Then
            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
          Else
            lObjectAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly
            lObjectAuthorization.AuthorizationResultMessage =
              String.Format(CustomConstants.Culture,
                            "The '{0}' info card is read-only.", lInfoCard.IC_SHORT_DESC)
          End If
        ElseIf lInfoCard.AR = Global.RnD.Common.Enums.AccessRight.NoAccess Then
          If Me.Session.Configuration.IsAccessRightCheckDisabled Then
            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
          Else
            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoAccess
            lObjectAuthorization.AuthorizationResultMessage =
              String.Format(CustomConstants.Culture,
                            "The user does not have access to the following info card: '{0}'",
                            lInfoCard.IC_SHORT_DESC)
          End If
        ElseIf lInfoCard.SS = 1000000 Then
          ' Reached only when AR is none of Write, Read or NoAccess. The card's status then
          ' decides: this single SS value gives Success, and every other value gives
          ' NotAuthorised, without consulting the request.
          lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
        Else
          lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
          lObjectAuthorization.AuthorizationResultMessage =
            String.Format(CustomConstants.Culture,
                          "The user does not have access to the following infocard: '{0}'",
                          lInfoCard.IC_SHORT_DESC)
        End If

        ' Every branch that returns normally is stored. Later calls for the same card on this
        ' instance return this answer even if mRequestAllowModify, the configuration switches or
        ' the request's authorization have changed since.
        mRequestInfoCardAuthorizationCache.Add(lInfoCard, lObjectAuthorization)
      Else
        ' Parent path, used when no stored card was looked up or found. The request's
        ' authorization decides alone, and outcomes that would be Success for a stored card are
        ' reported as NoObject instead.
        Dim lRequestAuthorization As ObjectAuthorization = Me.GetRequestAuthorization(aInfoCard.ParentId)
        If lRequestAuthorization.AuthorizationResult = AuthorizationResult.Success OrElse
             lRequestAuthorization.AuthorizationResult = AuthorizationResult.NoObject Then
          lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoObject
        ElseIf lRequestAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly Then
          If Me.SystemConfiguration.CascadeReadOnly Then
            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
            ' No card entity is loaded on this path, so the message names the card by the stub's
            ' ShortDescription and the request by its id rather than by RQ_VALUE.
            lObjectAuthorization.AuthorizationResultMessage =
              String.Format(CustomConstants.Culture,
                            "The info card '{0}' can not be modified because the request '{1}' is read-only.",
                            aInfoCard.ShortDescription, aInfoCard.ParentId)
          ElseIf mRequestAllowModify <> AllowModify.No Then
            ' Same rule as for a stored card: a read-only request still permits the card when
            ' CascadeReadOnly is off and mRequestAllowModify is not No, but the result here is
            ' NoObject.
            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoObject
          Else
            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
            lObjectAuthorization.AuthorizationResultMessage =
              String.Format(CustomConstants.Culture,
                            "The info card '{0}' can not be modified due to restrictions on a higher level.",
                            aInfoCard.ShortDescription)
          End If
        Else
          lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
          lObjectAuthorization.AuthorizationResultMessage =
            String.Format(CustomConstants.Culture,
                          "The info card '{0}' can not be modified due to restrictions on a higher level.",
                          aInfoCard.ShortDescription)
        End If

        ' This check runs after the result has been worked out. A stub whose InfoProfileVersion is
        ' -1 makes the call throw BusinessException with IpVersion, and the computed result is
        ' discarded.
        If aInfoCard.InfoProfileVersion = -1 Then
          Throw New BusinessException(BusinessError.IpVersion)
        End If

        ' Lifecycle, lifecycle version and info profile version are left as the caller set them on
        ' the stub. Nothing is cached on this path, because there is no entity to key it by.
        Dim lObjectDefaultValues As New ObjectDefaultValues(Me.Session, ObjectType.InfoCard)
        aInfoCard.IsActive = lObjectDefaultValues.Active
        aInfoCard.AllowModify = lObjectDefaultValues.AllowModify
        aInfoCard.LogHistory = lObjectDefaultValues.LogHistory
        aInfoCard.Status = lObjectDefaultValues.Status
      End If

      Return lObjectAuthorization
    End Function

    ''' <summary>
    ''' Worksheet counterpart of GetRequestInfoCardAuthorization. It follows the same rules, but
    ''' uses the worksheet's authorization and mWorksheetAllowModify, a separate cache, and the
    ''' WorksheetInfoCard defaults.
    ''' </summary>
    <Aspects.LoggerAspect.LogMethod>
    Friend Function GetWorksheetInfoCardAuthorization(ByVal aInfoCard As InfoCardStub, Optional ByVal aGetFromParent As Boolean = False) As ObjectAuthorization
      Dim lObjectAuthorization As New ObjectAuthorization
      Dim lInfoCard As RndvWsIc = Nothing

      If Not aGetFromParent Then
        ' Same lookup as the request version, but against worksheet cards, keyed by worksheet id,
        ' card id and node number. With aGetFromParent True the lookup is again skipped.
        lInfoCard = Me.Session.Context.RndvWsIc.FindFast(Me.Session.Context, aInfoCard.ParentId, aInfoCard.ID, aInfoCard.NodeNumber)
      End If

      If lInfoCard IsNot Nothing Then
        ' The stub takes the stored card's settings, on a cache hit too.
        aInfoCard.IsActive = lInfoCard.ACTIVE
        aInfoCard.AllowModify = lInfoCard.ALLOW_MODIFY
        aInfoCard.Lifecycle = lInfoCard.LC
        aInfoCard.LifeCycleVersion = lInfoCard.LC_VERSION
        aInfoCard.LogHistory = lInfoCard.LOG_HS
        aInfoCard.Status = lInfoCard.SS
        aInfoCard.InfoProfileVersion = lInfoCard.IP_VERSION
        ' Worksheet cards use their own dictionary, so a request card and a worksheet card never
        ' share a cached entry, even when their ids match.
        If mWorksheetInfoCardAuthorizationCache.ContainsKey(lInfoCard) Then
          Return mWorksheetInfoCardAuthorizationCache(lInfoCard)
        End If
        'UTCONCC.ALLOWED_CONTEXT is ignored because those information cards are read-only by default. Otherwise, the system would have to create a new version of the request each time a new context is declared.
        If lInfoCard.AR = Global.RnD.Common.Enums.AccessRight.Write Then
          Select Case lInfoCard.ALLOW_MODIFY
            Case AllowModify.Yes
              ' Example: a worksheet result of NoObject counts the same as Success and gives
              ' Success. Any result other than Success, NoObject or ObjectReadOnly gives
              ' NotAuthorised with the higher-level message.
              Dim lWorksheetAuthorization As ObjectAuthorization = Me.GetWorksheetAuthorization(aInfoCard.ParentId)
              If lWorksheetAuthorization.AuthorizationResult = AuthorizationResult.Success OrElse
                   lWorksheetAuthorization.AuthorizationResult = AuthorizationResult.NoObject Then
                lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
              ElseIf lWorksheetAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly Then
                ' On a read-only worksheet, CascadeReadOnly takes precedence over
                ' mWorksheetAllowModify. The message names the worksheet by its WS_VALUE.
                If Me.SystemConfiguration.CascadeReadOnly Then
                  lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                  lObjectAuthorization.AuthorizationResultMessage =
                    String.Format(CustomConstants.Culture,
                                  "The info card '{0}' can not be modified because the worksheet '{1}' is read-only.",
                                  lInfoCard.IC_SHORT_DESC, lInfoCard.RndvWs.WS_VALUE)
                ElseIf mWorksheetAllowModify <> AllowModify.No Then
                  lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                Else
                  lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                  lObjectAuthorization.AuthorizationResultMessage =
                    String.Format(CustomConstants.Culture,
                                  "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                  lInfoCard.IC_SHORT_DESC)
                End If
              Else
                lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                lObjectAuthorization.AuthorizationResultMessage =
                  String.Format(CustomConstants.Culture,
                                "The info card '{0}' can not be modified due to restrictions on a higher level.",
                                lInfoCard.IC_SHORT_DESC)
              End If
            Case AllowModify.No
              ' As in the request version, this switch matters only for cards whose ALLOW_MODIFY
              ' is No.
              If Me.Session.Configuration.IsAllowModifyCheckDisabled Then
                lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
              Else
                lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotModifiable
                lObjectAuthorization.AuthorizationResultMessage =
                  String.Format(CustomConstants.Culture,
                                "The '{0}' info card is not modifiable.", lInfoCard.IC_SHORT_DESC)
              End If
            Case AllowModify.InTransition
              SetInTransitionAuthorisationResult(lObjectAuthorization, "Info card", lInfoCard.IC_SHORT_DESC)
            Case Else
              ' Same rule as for request cards; the message names the worksheet card column
              ' instead.
              Throw New InvalidOperationException(
                String.Format(CustomConstants.Culture,
                              "The UTWSIC.ALLOW_MODIFY column of the '{0}' info card has an illegal value: '{1}'",
                              lInfoCard.IC_SHORT_DESC, lInfoCard.ALLOW_MODIFY.ToString))
          End Select
        ElseIf lInfoCard.AR = Global.RnD.Common.Enums.AccessRight.Read Then
          ' Read and NoAccess behave exactly as for request cards, including the
          ' IsAccessRightCheckDisabled override.
          If Me.Session.Configuration.IsAccessRightCheckDisabled Then
            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
          Else
            lObjectAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly
            lObjectAuthorization.AuthorizationResultMessage =
              String.Format(CustomConstants.Culture,
                            "The '{0}' info card is read-only.", lInfoCard.IC_SHORT_DESC)
          End If
        ElseIf lInfoCard.AR = Global.RnD.Common.Enums.AccessRight.NoAccess Then
          If Me.Session.Configuration.IsAccessRightCheckDisabled Then
            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
          Else
            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoAccess
            lObjectAuthorization.AuthorizationResultMessage =
              String.Format(CustomConstants.Culture,
                            "The user does not have access to the following info card: '{0}'",
                            lInfoCard.IC_SHORT_DESC)
          End If
        ElseIf lInfoCard.SS = 1000000 Then
          ' As for request cards, this status value is consulted only when AR is none of the three
          ' known rights.
          lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
        Else
          lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
          lObjectAuthorization.AuthorizationResultMessage =
            String.Format(CustomConstants.Culture,
                          "The user does not have access to the following infocard: '{0}'",
                          lInfoCard.IC_SHORT_DESC)
        End If

        ' The cached answer stays in force for later calls with the same worksheet card on this
        ' instance, whatever changes meanwhile.
        mWorksheetInfoCardAuthorizationCache.Add(lInfoCard, lObjectAuthorization)
      Else
        ' Parent path for worksheet cards. Success or NoObject from the worksheet becomes
        ' NoObject. A read-only worksheet yields NoObject only when CascadeReadOnly is off and
        ' mWorksheetAllowModify is not No.
        Dim lWorksheetAuthorization As ObjectAuthorization = Me.GetWorksheetAuthorization(aInfoCard.ParentId)
        If lWorksheetAuthorization.AuthorizationResult = AuthorizationResult.Success OrElse
             lWorksheetAuthorization.AuthorizationResult = AuthorizationResult.NoObject Then
          lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoObject
        ElseIf lWorksheetAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly Then
          If Me.SystemConfiguration.CascadeReadOnly Then
            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
            ' Without a loaded entity, the message uses the stub's short description and the
            ' worksheet id.
            lObjectAuthorization.AuthorizationResultMessage =
              String.Format(CustomConstants.Culture,
                            "The info card '{0}' can not be modified because the worksheet '{1}' is read-only.",
                            aInfoCard.ShortDescription, aInfoCard.ParentId)
          ElseIf mWorksheetAllowModify <> AllowModify.No Then
            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoObject
          Else
            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
            lObjectAuthorization.AuthorizationResultMessage =
              String.Format(CustomConstants.Culture,
                            "The info card '{0}' can not be modified due to restrictions on a higher level.",
                            aInfoCard.ShortDescription)
          End If
        Else
          lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
          lObjectAuthorization.AuthorizationResultMessage =
            String.Format(CustomConstants.Culture,
                          "The info card '{0}' can not be modified due to restrictions on a higher level.",
                          aInfoCard.ShortDescription)
        End If

        ' Same -1 info profile version guard as the request path, again applied after the result
        ' is computed.
        If aInfoCard.InfoProfileVersion = -1 Then
          Throw New BusinessException(BusinessError.IpVersion)
        End If

        ' These defaults come from WorksheetInfoCard, not the InfoCard type the request path uses.
        Dim lObjectDefaultValues As New ObjectDefaultValues(Me.Session, ObjectType.WorksheetInfoCard)
        ' Only these four stub fields are overwritten; lifecycle, lifecycle version and info
        ' profile version keep the caller's values.
        aInfoCard.IsActive = lObjectDefaultValues.Active
        aInfoCard.AllowModify = lObjectDefaultValues.AllowModify
        aInfoCard.LogHistory = lObjectDefaultValues.LogHistory
        aInfoCard.Status = lObjectDefaultValues.Status
      End If

      ' On the parent path this result is returned uncached. A stored card's decision was cached
      ' just before the return, and a cache hit returned earlier.
      Return lObjectAuthorization
    End Function
#End Region

  End Class
End Namespace
