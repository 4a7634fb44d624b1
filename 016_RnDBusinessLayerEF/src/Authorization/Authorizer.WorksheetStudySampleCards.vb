Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Base
Imports RnD.Common.Converters
Imports RnD.Common
Imports RnD.BusinessLayer.Interfaces.Tables
Imports RnD.BusinessLayer.EF.Header
Imports RnD.BusinessLayer.EF.Mapping
Imports RnD.BusinessLayer.EF.Agg
Imports PostSharp.Aspects
Imports RnD.Common.Unity
Imports RnD.BusinessLayer.EF.Extensions


Namespace Authorization

    Partial Public Class Authorizer
        Inherits SessionObject

#Region " Internal Methods "

#Region " Worksheet "

        ''' <summary>
        ''' Looks up the worksheet, refreshes its access right and modify flag from a second query,
        ''' then maps them to an ObjectAuthorization. Results are cached per worksheet entity, and a
        ''' missing worksheet yields NoObject without being cached.
        ''' </summary>
        <AuthorizationHook()>
        Friend Function GetWorksheetAuthorization(ByVal aWorksheetId As Decimal?) As ObjectAuthorization

            ' FindFast receives the context as well as the nullable id. A Nothing result sends the
            ' method straight to the NoObject result at the end.
            Dim lWorksheet = Me.Session.Context.RndvWs.FindFast(Me.Session.Context, aWorksheetId)
            ' Created before the lookup so that the not-found branch can return it with only
            ' AuthorizationResult set and no message.
            Dim lObjectAuthorization As New ObjectAuthorization()

            If lWorksheet Is Nothing Then
                ' No message is set for this case and nothing is added to the cache, so a later
                ' call with the same id queries again.
                lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoObject
            Else
                ' Reads only AR and ALLOW_MODIFY for rows with the same WS value. SingleOrDefault
                ' gives Nothing when no row matches and throws if more than one does.
                Dim lOverallAccessRight = Me.Session.Context.RndvWs.Where(Function(lWs) lWs.WS = lWorksheet.WS).
                    Select(Function(lWs) New With {lWs.AR, lWs.ALLOW_MODIFY}).SingleOrDefault()

                ' When the second query finds a row, its values overwrite those on the entity from
                ' FindFast, so every check below uses them.
                If lOverallAccessRight IsNot Nothing Then
                    lWorksheet.AR = lOverallAccessRight.AR
                    lWorksheet.ALLOW_MODIFY = lOverallAccessRight.ALLOW_MODIFY
                End If

                ' The cache is keyed by the worksheet entity itself, and the lookup comes after
                ' the overwrite above, so a hit returns the result stored when that entity was
                ' first checked.
                If lWorksheet IsNot Nothing AndAlso mWorksheetAuthorizationCache.ContainsKey(lWorksheet) Then
                    Return mWorksheetAuthorizationCache.Item(lWorksheet)
                Else
                    ' Runs only on a cache miss, before any field of the worksheet is used for the
                    ' decision.
                    ValidateArguments(Session.Configuration, lWorksheet, "Worksheet")
                    ' Records the worksheet's modify flag in a class field on every cache miss,
                    ' whatever access right follows. On a cache hit the field keeps its earlier
                    ' value.
                    mWorksheetAllowModify = lWorksheet.ALLOW_MODIFY
                    ' Write access defers to the modify flag. Read and NoAccess are denied unless
                    ' the access-right check is switched off in the session configuration. Any
                    ' other value is decided by the status.
                    Select Case lWorksheet.AR
                        Case Global.RnD.Common.Enums.AccessRight.Write
                            ' Example: Write with ALLOW_MODIFY No gives Success when
                            ' IsAllowModifyCheckDisabled is True, and NotModifiable with a message
                            ' naming WS_VALUE when it is False.
                            Select Case lWorksheet.ALLOW_MODIFY
                                Case AllowModify.Yes
                                    lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                                Case AllowModify.No
                                    If Session.Configuration.IsAllowModifyCheckDisabled Then
                                        lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                                    Else
                                        lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotModifiable
                                        lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' Worksheet is not modifiable.", lWorksheet.WS_VALUE)
                                    End If
                                Case AllowModify.InTransition
                                    ' The in-transition result and message are filled in by
                                    ' SetInTransitionAuthorisationResult, which is given the
                                    ' object kind and the display value.
                                    SetInTransitionAuthorisationResult(lObjectAuthorization, "Worksheet", lWorksheet.WS_VALUE)
                                Case Else
                                    ' A modify flag outside Yes, No and InTransition throws, so
                                    ' nothing is cached for that worksheet and the next call
                                    ' repeats the lookup.
                                    Throw New InvalidOperationException(String.Format(CustomConstants.Culture, "The RndvWs.ALLOW_MODIFY column of the '{0}' Worksheet has an illegal value: '{1}'", lWorksheet.WS_VALUE, lWorksheet.ALLOW_MODIFY.ToString()))
                            End Select
                        Case Global.RnD.Common.Enums.AccessRight.Read
                            ' Read access yields ObjectReadOnly only while the access-right check
                            ' is on. With the check disabled, Read is treated like full access.
                            If Session.Configuration.IsAccessRightCheckDisabled Then
                                lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                            Else
                                lObjectAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                                lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' Worksheet is read-only.", lWorksheet.WS_VALUE)
                            End If
                        Case Global.RnD.Common.Enums.AccessRight.NoAccess
                            If Session.Configuration.IsAccessRightCheckDisabled Then
                                lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                            Else
                                lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoAccess
                                lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following Worksheet: '{0}'", lWorksheet.WS_VALUE)
                            End If
                        Case Else
                            ' For an access right outside the three handled ones, only a status
                            ' exactly equal to 1000000 succeeds. Every other status gives
                            ' NotAuthorised.
                            If lWorksheet.SS = 1000000 Then
                                lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                            Else
                                lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                                lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following Worksheet: '{0}'", lWorksheet.WS_VALUE)
                            End If

                    End Select
                    ' Stores the outcome so that later calls for the same entity skip the switch
                    ' and ValidateArguments.
                    mWorksheetAuthorizationCache.Add(lWorksheet, lObjectAuthorization)

                    Return lObjectAuthorization
                End If
            End If

            ' Reached only from the not-found branch. The found branch has already returned,
            ' either from the cache or with the fresh result.
            Return lObjectAuthorization

        End Function

#End Region

#Region " Study "

        ''' <summary>
        ''' Maps the study's access right and modify flag to an ObjectAuthorization and copies the
        ''' stored study's settings onto the stub. Unlike the worksheet and info card checks,
        ''' nothing is cached, so each call reads the context again.
        ''' </summary>
        <AuthorizationHook()>
        Friend Function GetStudyAuthorization(ByVal aStudy As StudyStub) As ObjectAuthorization

            Dim lObjectAuthorization As New ObjectAuthorization
            ' The stub's Study value is the lookup key. The stub's other properties are written
            ' below, so callers get them back through the same object.
            Dim lUtsd = Me.Session.Context.RndvSd.FindFast(Me.Session.Context, aStudy.Study)


            If lUtsd IsNot Nothing Then
                ' Same decision table as for worksheets: Write defers to ALLOW_MODIFY, Read and
                ' NoAccess pass only when the access-right check is disabled, and any other right
                ' depends on the status.
                Select Case lUtsd.AR
                    Case Global.RnD.Common.Enums.AccessRight.Write
                        Select Case lUtsd.ALLOW_MODIFY
                            Case AllowModify.Yes
                                lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                            Case AllowModify.No
                                If Session.Configuration.IsAllowModifyCheckDisabled Then
                                    lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotModifiable
                                    lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' study is not modifiable.", lUtsd.SD_VALUE)
                                End If
                            Case AllowModify.InTransition
                                SetInTransitionAuthorisationResult(lObjectAuthorization, "Study", lUtsd.SD_VALUE)
                            Case Else
                                ' Throwing here leaves the stub's properties unchanged, since they
                                ' are copied only after the Select completes.
                                Throw New InvalidOperationException(String.Format(CustomConstants.Culture, "The UTSD.ALLOW_MODIFY column of the '{0}' study has an illegal value: '{1}'", lUtsd.SD_VALUE, lUtsd.ALLOW_MODIFY.ToString()))
                        End Select
                    Case Global.RnD.Common.Enums.AccessRight.Read
                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                            lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' study is read-only.", lUtsd.SD_VALUE)
                        End If
                    Case Global.RnD.Common.Enums.AccessRight.NoAccess
                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoAccess
                            lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following study: '{0}'", lUtsd.SD_VALUE)
                        End If
                    Case Else
                        ' Any other access right succeeds only when the status is exactly 1000000.
                        If lUtsd.SS = 1000000 Then
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                            ' This message names the stub's Study value, while the other messages
                            ' in this method use SD_VALUE.
                            lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following study: '{0}'", aStudy.Study)
                        End If

                End Select
                ' Copied whatever the authorization result is, so even a denied or read-only study
                ' hands its lifecycle, status and modify flag back to the caller.
                aStudy.Active = lUtsd.ACTIVE
                aStudy.AllowModify = lUtsd.ALLOW_MODIFY
                aStudy.LifeCycle = lUtsd.LC
                aStudy.LifeCycleVersion = lUtsd.LC_VERSION
                aStudy.LogHistory = lUtsd.LOG_HS
                aStudy.Status = lUtsd.SS
                ' PT and PT_VERSION come from the entity and pass through
                ' DecimalConverter.ToNotNullable before being set on the stub.
                aStudy.Protocol = DecimalConverter.ToNotNullable(lUtsd.PT)
                aStudy.ProtocolVersion = DecimalConverter.ToNotNullable(lUtsd.PT_VERSION)

            Else
                ' When no study exists, the stub gets the defaults for a Study object, so a caller
                ' creating a new study sees the values it would start with.
                Dim lDefaultValues As New ObjectDefaultValues(Me.Session, ObjectType.Study)

                aStudy.Active = lDefaultValues.Active
                aStudy.AllowModify = lDefaultValues.AllowModify
                aStudy.LifeCycle = lDefaultValues.LifeCycle
                aStudy.LifeCycleVersion = lDefaultValues.LifeCycleVersion
                aStudy.LogHistory = lDefaultValues.LogHistory
                ' Protocol and ProtocolVersion are left as they were on the stub in this branch.
                aStudy.Status = lDefaultValues.Status

                ' NoObject tells the caller that the study does not exist yet, rather than denying
                ' access.
                lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoObject
            End If

            Return lObjectAuthorization

        End Function


#End Region

#Region " InfoCard "

        ''' <summary>
        ''' Decides whether an info card under a sample may be changed, combining the card's own
        ''' access right and modify flag with the parent sample's authorization. Results are cached
        ''' per stub, and aGetFromParent True skips the card lookup so that only the parent is
        ''' consulted.
        ''' </summary>
        Friend Function GetSampleInfoCardAuthorization(ByVal aInfoCard As InfoCardStub, Optional ByVal aGetFromParent As Boolean = False) As ObjectAuthorization

            Dim lObjectAuthorization As New ObjectAuthorization

            ' A stub carrying only the parent's id, used to ask for the sample's authorization in
            ' both branches below.
            Dim lParentSample As New SampleStub
            lParentSample.SampleId = aInfoCard.ParentId

            Dim lInfoCard As RndvScIc = Nothing
            If Not aGetFromParent Then
                ' The card is found by parent id, card id and node number together. A Nothing
                ' result, or aGetFromParent True, sends the code to the parent-only branch.
                lInfoCard = Me.Session.Context.RndvScIc.FindFast(Me.Session.Context, aInfoCard.ParentId, aInfoCard.ID, aInfoCard.NodeNumber)
            End If

            ' The stub takes the stored card's settings, on a cache hit too.
            If lInfoCard IsNot Nothing Then
                aInfoCard.IsActive = lInfoCard.ACTIVE
                aInfoCard.AllowModify = lInfoCard.ALLOW_MODIFY
                aInfoCard.Lifecycle = lInfoCard.LC
                aInfoCard.LifeCycleVersion = lInfoCard.LC_VERSION
                aInfoCard.LogHistory = lInfoCard.LOG_HS
                aInfoCard.Status = lInfoCard.SS
                aInfoCard.InfoProfileVersion = lInfoCard.IP_VERSION
            End If

            ' Checked after the stub has taken the stored card's values, so a hit returns whatever
            ' was stored for a matching stub without re-running the checks below.
            If mSampleInfoCardAuthorizationCache.ContainsKey(aInfoCard) Then
                Return mSampleInfoCardAuthorizationCache.Item(aInfoCard)
            Else
                If lInfoCard IsNot Nothing Then
                    ' Only Write access looks at the parent sample. Read, NoAccess and other
                    ' rights are decided from the card alone.
                    If lInfoCard.AR = Global.RnD.Common.Enums.AccessRight.Write Then
                        Select Case lInfoCard.ALLOW_MODIFY
                            Case AllowModify.Yes
                                ' Asked only when the card itself is writable and modifiable, so a
                                ' card that is blocked on its own never triggers the sample check.
                                Dim lParentAuthorization = GetSampleAuthorization(lParentSample, False)
                                ' A missing parent sample counts as no obstacle, the same as a
                                ' successful one.
                                If lParentAuthorization.AuthorizationResult = AuthorizationResult.Success OrElse lParentAuthorization.AuthorizationResult = AuthorizationResult.NoObject Then
                                    lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    'When sample is not modifiable we have to check with CASCADE_RO.
                                    If lParentAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly Then
                                        ' InfoCard is not modifiable because
                                        ' the sample is readonly and CASCADE_RO is true
                                        If SystemConfiguration.CascadeReadOnly Then
                                            ' With cascading read-only on, a read-only sample
                                            ' makes a writable, modifiable card under it
                                            ' NotAuthorised. The message names the sample through
                                            ' the card's RndvSc navigation property.
                                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                                            lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The info card '{0}' can not be modified because the sample '{1}' is read-only.", lInfoCard.IC_SHORT_DESC, lInfoCard.RndvSc.SC_VALUE)
                                        Else
                                            ' With cascading off, the outcome depends on the
                                            ' mSampleAllowModify and mRequestAllowModify fields,
                                            ' which this method reads but does not set, so the
                                            ' result follows whatever was last stored in them.
                                            If mSampleAllowModify <> AllowModify.No Then
                                                lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                                                ' Example: mSampleAllowModify Yes and
                                                ' mRequestAllowModify No first set Success, then
                                                ' overwrite it with NotAuthorised and the request
                                                ' message. When neither field is No, Success stands.
                                                If mRequestAllowModify <> AllowModify.No Then
                                                Else
                                                    lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                                                    lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The info card '{0}' can not be modified because the request is not modifiable.", lInfoCard.IC_SHORT_DESC)
                                                End If
                                            Else
                                                lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                                                lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The info card '{0}' can not be modified due to restrictions on a higher level.", lInfoCard.IC_SHORT_DESC)
                                            End If
                                        End If
                                    Else
                                        ' Any parent result other than Success, NoObject or
                                        ' ObjectReadOnly, such as NoAccess or NotModifiable,
                                        ' blocks the card.
                                        lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                                        lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The info card '{0}' can not be modified due to restrictions on a higher level.", lInfoCard.IC_SHORT_DESC)
                                    End If
                                End If
                            Case AllowModify.No
                                ' As with worksheets and studies, a card marked not modifiable
                                ' still passes when the AllowModify check is disabled in the
                                ' session configuration.
                                If Session.Configuration.IsAllowModifyCheckDisabled Then
                                    lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotModifiable
                                    lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' info card is not modifiable.", lInfoCard.IC_SHORT_DESC)
                                End If
                            Case AllowModify.InTransition
                                SetInTransitionAuthorisationResult(lObjectAuthorization, "Info card", lInfoCard.IC_SHORT_DESC)
                            Case Else
                                ' An exception here leaves nothing in the cache for this stub, so
                                ' the next call repeats the lookup.
                                Throw New InvalidOperationException(String.Format(CustomConstants.Culture, "The UTRQIC.ALLOW_MODIFY column of the '{0}' info card has an illegal value: '{1}'", lInfoCard.IC_SHORT_DESC, lInfoCard.ALLOW_MODIFY.ToString()))
                        End Select
                    ElseIf lInfoCard.AR = Global.RnD.Common.Enums.AccessRight.Read Then
                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                            lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' infocard is read-only.", lInfoCard.IC_SHORT_DESC)
                        End If
                    ElseIf lInfoCard.AR = Global.RnD.Common.Enums.AccessRight.NoAccess Then
                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoAccess
                            lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following infocard: '{0}'", lInfoCard.IC_SHORT_DESC)
                        End If
                    Else
                        ' As for worksheets and studies, an unhandled access right passes only
                        ' with status 1000000.
                        If lInfoCard.SS = 1000000 Then
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                            lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following infocard: '{0}'", lInfoCard.IC_SHORT_DESC)
                        End If
                    End If

                Else
                    ' Without a stored card, the result follows the parent sample only. A card
                    ' under a successful or missing sample is reported as NoObject rather than
                    ' Success.
                    Dim lSampleAuth = GetSampleAuthorization(lParentSample, False)
                    If lSampleAuth.AuthorizationResult = AuthorizationResult.Success OrElse lSampleAuth.AuthorizationResult = AuthorizationResult.NoObject Then
                        lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoObject
                    Else
                        'When sample is not modifiable we have to check with CASCADE_RO.
                        If lSampleAuth.AuthorizationResult = AuthorizationResult.ObjectReadOnly Then
                            ' InfoCard is not modifiable because
                            ' the sample is readonly and CASCADE_RO is true
                            If SystemConfiguration.CascadeReadOnly Then
                                lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                                ' Messages in this branch use the stub's ShortDescription and
                                ' ParentId, since there is no stored card to read IC_SHORT_DESC or
                                ' SC_VALUE from.
                                lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The info card '{0}' can not be modified because the sample '{1}' is read-only.", aInfoCard.ShortDescription, aInfoCard.ParentId)
                            Else
                                If mSampleAllowModify <> AllowModify.No Then
                                    ' Mirrors the writable-card branch, but the passing outcome
                                    ' here is NoObject instead of Success, and it is still
                                    ' overwritten when mRequestAllowModify is No.
                                    lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoObject
                                    If mRequestAllowModify <> AllowModify.No Then
                                    Else
                                        lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                                        lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The info card '{0}' can not be modified because the request is not modifiable.", aInfoCard.ShortDescription)
                                    End If
                                Else
                                    lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                                    lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The info card '{0}' can not be modified due to restrictions on a higher level.", aInfoCard.ShortDescription)
                                End If
                            End If
                        Else
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotAuthorised
                            lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The info card '{0}' can not be modified due to restrictions on a higher level.", aInfoCard.ShortDescription)
                        End If
                    End If


                    ' Checked after the result is worked out but before caching and before the
                    ' defaults are applied, so an InfoProfileVersion of -1 throws and leaves both
                    ' the stub and the cache unchanged.
                    If aInfoCard.InfoProfileVersion = -1 Then
                        Throw New BusinessException(BusinessError.EntryNeverSelected)
                    End If

                    ' Defaults for an info card. Unlike the study branch, lifecycle and lifecycle
                    ' version are not set here, and the defaults are applied whatever the
                    ' authorization result.
                    Dim lDefaultValues As New ObjectDefaultValues(Me.Session, ObjectType.InfoCard)

                    aInfoCard.IsActive = lDefaultValues.Active
                    aInfoCard.AllowModify = lDefaultValues.AllowModify
                    aInfoCard.LogHistory = lDefaultValues.LogHistory
                    aInfoCard.Status = lDefaultValues.Status

                End If

                ' Reached only after the ContainsKey miss above, so each stub's result is computed
                ' once and reused on later calls.
                mSampleInfoCardAuthorizationCache.Add(aInfoCard, lObjectAuthorization)

                Return lObjectAuthorization

            End If

        End Function

        ''' <summary>
        ''' Returns Success on every call without reading either argument or the context, and caches
        ''' nothing.
        ''' </summary>
        Friend Function GetEnquieryInfoCardAuthorization(ByVal aInfoCard As InfoCardStub, Optional ByVal aGetFromParent As Boolean = False) As ObjectAuthorization

            Dim lObjectAuthorization As New ObjectAuthorization()
            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
            Return lObjectAuthorization
        End Function

#End Region

#End Region

    End Class

End Namespace
