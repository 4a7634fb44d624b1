' Works out, for four kinds of stored object (parameter definitions, parameter profiles, sample
' types and request templates), whether the session's user may change a given object, and returns
' the answer as an ObjectAuthorization. Each method looks up the stored record for the argument's
' key and version through FindFast on the session context, then matches the record's AR value
' against AccessRight members and, for Write, its ALLOW_MODIFY value against AllowModify members.
' Two switches in Session.Configuration can turn particular denials into Success. Each method also
' writes six lifecycle and status fields into the argument it was given, taken from the stored
' record or, when no record exists, from ObjectDefaultValues for that object type. Callers
' therefore get a decision from the return value and fresh state from the argument they passed in.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Authorization

    Partial Public Class Authorizer
        Inherits SessionObject


        ''' <summary>
        ''' Reads ID and ObjectVersion from aUvpr to find the record, then overwrites Active,
        ''' StatusAllowModify, LifeCycle, LifeCycleVersion, LogHistory and Status on it, so aUvpr is
        ''' both the lookup key and an output.
        ''' </summary>
        Friend Function GetParameterDefinitionAuthorization(ByVal aUvpr As ParameterDefinitionFullDTO) As ObjectAuthorization

            ' Only the denial branches written here set AuthorizationResultMessage; the Success
            ' assignments leave it as the new object holds it.
            Dim lResult As New ObjectAuthorization

            ' Nothing back means no record matches this ID and ObjectVersion pair.
            Dim lUvpr As RndvPr = Session.Context.RndvPr.FindFast(Session.Context, aUvpr.ID, aUvpr.ObjectVersion)

            ' A missing object skips every access check and returns NoObject, but the DTO still
            ' gets the default state a new ParameterDefinition would have, so callers can treat
            ' the object as about to be created.
            If lUvpr Is Nothing Then
                lResult.AuthorizationResult = AuthorizationResult.NoObject
                Dim lOdv As New ObjectDefaultValues(Session, ObjectType.ParameterDefinition)
                aUvpr.Active = lOdv.Active
                aUvpr.StatusAllowModify = lOdv.AllowModify
                aUvpr.LifeCycle = lOdv.LifeCycle
                aUvpr.LifeCycleVersion = lOdv.LifeCycleVersion
                aUvpr.LogHistory = lOdv.LogHistory
                aUvpr.Status = lOdv.Status

                Return lResult
            End If

            ' Outcome as a table: Write with ALLOW_MODIFY Yes gives Success; Write with No gives
            ' NotModifiable unless the allow-modify check is disabled; Read gives ObjectReadOnly
            ' and NoAccess gives NoAccess unless the access-right check is disabled. For example,
            ' AR Write, ALLOW_MODIFY No and the check enabled yields NotModifiable with a message
            ' naming the ShortDescription.
            Select Case lUvpr.AR
                Case Global.RnD.Common.Enums.AccessRight.Write
                    Select Case lUvpr.ALLOW_MODIFY
                        Case AllowModify.Yes
                            lResult.AuthorizationResult = AuthorizationResult.Success
                        Case AllowModify.No
                            ' This switch applies only inside the Write branch; Read and NoAccess
                            ' are governed by IsAccessRightCheckDisabled instead.
                            If Session.Configuration.IsAllowModifyCheckDisabled Then
                                lResult.AuthorizationResult = AuthorizationResult.Success
                            Else
                                lResult.AuthorizationResult = AuthorizationResult.NotModifiable
                                lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The '{0}' ParameterDefinition is not modifiable.", aUvpr.ShortDescription)
                            End If
                        Case AllowModify.InTransition
                            ' The result and any message for the in-transition case are set by the
                            ' shared helper of this class, given the object type name and
                            ' description.
                            SetInTransitionAuthorisationResult(lResult, "ParameterDefinition", aUvpr.ShortDescription)
                        Case Else
                            ' An ALLOW_MODIFY value outside Yes, No and InTransition throws
                            ' instead of returning a result; this message names the object by its
                            ' ID and shows the raw value.
                            Throw New InvalidOperationException(String.Format(Constants.CustomConstants.Culture, "The UTPR.ALLOW_MODIFY column of the '{0}' ParameterDefinition has an illegal value: '{1}'", aUvpr.ID, lUvpr.ALLOW_MODIFY.ToString))
                    End Select
                Case Global.RnD.Common.Enums.AccessRight.Read
                    ' Disabling the access-right check lets a read-only object pass as writable.
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lResult.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                        lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The '{0}' ParameterDefinition is read-only.", aUvpr.ShortDescription)
                    End If
                Case Global.RnD.Common.Enums.AccessRight.NoAccess
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lResult.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.NoAccess
                        lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The user does not have access to the following ParameterDefinition: '{0}'", aUvpr.ShortDescription)
                    End If
                ' Reached by any AR value other than Write, Read and NoAccess. Here neither
                ' configuration switch matters: only an SS of exactly 1000000 gives Success. For
                ' example, SS 1000000 yields Success, while SS 999999 yields NoAccess.
                Case Else

                    If lUvpr.SS = 1000000 Then
                        lResult.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.NoAccess
                        lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The user does not have access to the following ParameterDefinition: '{0}'", aUvpr.ShortDescription)
                    End If
            End Select

            ' Runs after the decision and on every outcome that returns, including NoAccess, so
            ' the DTO always carries the stored state; an illegal ALLOW_MODIFY throws before
            ' reaching this and leaves the DTO unchanged.
            aUvpr.Active = lUvpr.ACTIVE
            aUvpr.StatusAllowModify = lUvpr.ALLOW_MODIFY
            aUvpr.LifeCycle = lUvpr.LC
            aUvpr.LifeCycleVersion = lUvpr.LC_VERSION
            aUvpr.LogHistory = lUvpr.LOG_HS
            aUvpr.Status = lUvpr.SS

            Return lResult
        End Function

        ''' <summary>
        ''' Same decision rules as for parameter definitions, but the record is keyed by ObjectId,
        ''' ObjectVersion, Context and five context keys, so the same ObjectId and version under
        ''' different context values resolves to different records.
        ''' </summary>
        Friend Function GetParameterProfileAuthorization(ByVal aUvpp As ParameterProfileFullDTO) As ObjectAuthorization
            Dim lResult As New ObjectAuthorization
            ' All eight key parts must match; a difference in any one of them means Nothing and
            ' the NoObject path.
            Dim lUvpp As RndvPp = Session.Context.RndvPp.FindFast(Session.Context, aUvpp.ObjectId, aUvpp.ObjectVersion, aUvpp.Context, aUvpp.CONTEXT_KEY1, aUvpp.CONTEXT_KEY2, aUvpp.CONTEXT_KEY3, aUvpp.CONTEXT_KEY4, aUvpp.CONTEXT_KEY5)

            ' As before, a missing profile returns NoObject with ObjectType.ParameterProfile
            ' defaults written into aUvpp.
            If lUvpp Is Nothing Then
                lResult.AuthorizationResult = AuthorizationResult.NoObject
                Dim lOdv As New ObjectDefaultValues(Session, ObjectType.ParameterProfile)
                aUvpp.Active = lOdv.Active
                aUvpp.StatusAllowModify = lOdv.AllowModify
                aUvpp.LifeCycle = lOdv.LifeCycle
                aUvpp.LifeCycleVersion = lOdv.LifeCycleVersion
                aUvpp.LogHistory = lOdv.LogHistory
                aUvpp.Status = lOdv.Status

                Return lResult
            End If

            Select Case lUvpp.AR
                Case Global.RnD.Common.Enums.AccessRight.Write
                    Select Case lUvpp.ALLOW_MODIFY
                        Case AllowModify.Yes
                            lResult.AuthorizationResult = AuthorizationResult.Success
                        Case AllowModify.No
                            ' Turns NotModifiable into Success for Write access only.
                            If Session.Configuration.IsAllowModifyCheckDisabled Then
                                lResult.AuthorizationResult = AuthorizationResult.Success
                            Else
                                lResult.AuthorizationResult = AuthorizationResult.NotModifiable
                                lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The '{0}' ParameterProfile is not modifiable.", aUvpp.ShortDescription)
                            End If
                        Case AllowModify.InTransition
                            SetInTransitionAuthorisationResult(lResult, "ParameterProfile", aUvpp.ShortDescription)
                        Case Else
                            ' Values outside the three AllowModify members throw, with the
                            ' ShortDescription and the raw value in the message.
                            Throw New InvalidOperationException(String.Format(Constants.CustomConstants.Culture, "The UTPP.ALLOW_MODIFY column of the '{0}' ParameterProfile has an illegal value: '{1}'", aUvpp.ShortDescription, lUvpp.ALLOW_MODIFY.ToString))
                    End Select
                Case Global.RnD.Common.Enums.AccessRight.Read
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lResult.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                        lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The '{0}' ParameterProfile is read-only.", aUvpp.ShortDescription)
                    End If
                Case Global.RnD.Common.Enums.AccessRight.NoAccess
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lResult.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.NoAccess
                        lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The user does not have access to the following ParameterProfile: '{0}'", aUvpp.ShortDescription)
                    End If
                ' AR values not matched above are decided solely by SS being exactly 1000000.
                Case Else

                    If lUvpp.SS = 1000000 Then
                        lResult.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.NoAccess
                        lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The user does not have access to the following ParameterProfile: '{0}'", aUvpp.ShortDescription)
                    End If
            End Select

            ' Copied on every returning outcome, so a denied caller still sees the stored state of
            ' the profile.
            aUvpp.Active = lUvpp.ACTIVE
            aUvpp.StatusAllowModify = lUvpp.ALLOW_MODIFY
            aUvpp.LifeCycle = lUvpp.LC
            aUvpp.LifeCycleVersion = lUvpp.LC_VERSION
            aUvpp.LogHistory = lUvpp.LOG_HS
            aUvpp.Status = lUvpp.SS

            Return lResult
        End Function

        ''' <summary>
        ''' Same rules applied to a SampleTypeStub; the key is ID and Version, and the written
        ''' properties are IsActive, AllowModify, LifeCycleID, LifeCycleVersion, LogHistory and
        ''' Status.
        ''' </summary>
        Friend Function GetSampleTypeAuthorization(ByVal aUvst As SampleTypeStub) As ObjectAuthorization

            Dim lResult As New ObjectAuthorization

            ' The lookup yields a SampleTypeRecord, whose AR, ALLOW_MODIFY and SS values drive the
            ' decision below.
            Dim lUvst As SampleTypeRecord = Session.Context.RndvSt.FindFast(Session.Context, aUvst.ID, aUvst.Version)

            ' No record for this ID and Version returns NoObject with ObjectType.SampleType
            ' defaults written into the stub.
            If lUvst Is Nothing Then
                lResult.AuthorizationResult = AuthorizationResult.NoObject
                Dim lOdv As New ObjectDefaultValues(Session, ObjectType.SampleType)
                aUvst.IsActive = lOdv.Active
                aUvst.AllowModify = lOdv.AllowModify
                aUvst.LifeCycleID = lOdv.LifeCycle
                aUvst.LifeCycleVersion = lOdv.LifeCycleVersion
                aUvst.LogHistory = lOdv.LogHistory
                aUvst.Status = lOdv.Status

                Return lResult
            End If

            Select Case lUvst.AR
                Case Global.RnD.Common.Enums.AccessRight.Write
                    Select Case lUvst.ALLOW_MODIFY
                        Case AllowModify.Yes
                            lResult.AuthorizationResult = AuthorizationResult.Success
                        Case AllowModify.No
                            ' With this switch set, Write access alone is enough for Success
                            ' whatever ALLOW_MODIFY says, except for InTransition and illegal
                            ' values.
                            If Session.Configuration.IsAllowModifyCheckDisabled Then
                                lResult.AuthorizationResult = AuthorizationResult.Success
                            Else
                                lResult.AuthorizationResult = AuthorizationResult.NotModifiable
                                lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The '{0}' SampleType is not modifiable.", aUvst.ShortDescription)
                            End If
                        Case AllowModify.InTransition
                            SetInTransitionAuthorisationResult(lResult, "SampleType", aUvst.ShortDescription)
                        Case Else
                            ' The exception leaves the stub's fields as the caller passed them,
                            ' since the copy-back below is never reached.
                            Throw New InvalidOperationException(String.Format(Constants.CustomConstants.Culture, "The UTST.ALLOW_MODIFY column of the '{0}' SampleType has an illegal value: '{1}'", aUvst.ShortDescription, lUvst.ALLOW_MODIFY.ToString))
                    End Select
                Case Global.RnD.Common.Enums.AccessRight.Read
                    ' Read access becomes Success when access-right checks are disabled, even
                    ' though ALLOW_MODIFY is never looked at on this path.
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lResult.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                        lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The '{0}' SampleType is read-only.", aUvst.ShortDescription)
                    End If
                Case Global.RnD.Common.Enums.AccessRight.NoAccess
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lResult.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.NoAccess
                        lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The user does not have access to the following SampleType: '{0}'", aUvst.ShortDescription)
                    End If
                Case Else

                    ' For unmatched AR values the result depends on SS alone; for example SS
                    ' 1000000 passes and any other value is NoAccess.
                    If lUvst.SS = 1000000 Then
                        lResult.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.NoAccess
                        lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The user does not have access to the following SampleType: '{0}'", aUvst.ShortDescription)
                    End If
            End Select

            ' The stub's IsActive and LifeCycleID take the record's ACTIVE and LC values.
            aUvst.IsActive = lUvst.ACTIVE
            aUvst.AllowModify = lUvst.ALLOW_MODIFY
            aUvst.LifeCycleID = lUvst.LC
            aUvst.LifeCycleVersion = lUvst.LC_VERSION
            aUvst.LogHistory = lUvst.LOG_HS
            aUvst.Status = lUvst.SS

            Return lResult
        End Function

        ''' <summary>
        ''' Here the argument is itself a RequestTemplateRecord, keyed by RT and VERSION, and the
        ''' state is written straight into its ACTIVE, ALLOW_MODIFY, LC, LC_VERSION, LOG_HS and SS
        ''' fields.
        ''' </summary>
        Friend Function GetRequestTemplateAuthorization(ByVal aUvrt As RequestTemplateRecord) As ObjectAuthorization

            Dim lResult As New ObjectAuthorization

            ' The decision uses the found record's AR, ALLOW_MODIFY and SS, never those of aUvrt,
            ' so whatever the caller put in these fields has no bearing on the result.
            Dim lUvrt As RequestTemplateRecord = Session.Context.RndvRt.FindFast(Session.Context, aUvrt.RT, aUvrt.VERSION)

            ' No matching template returns NoObject, with ObjectType.RequestTemplate defaults
            ' written into aUvrt's own fields.
            If lUvrt Is Nothing Then
                lResult.AuthorizationResult = AuthorizationResult.NoObject
                Dim lOdv As New ObjectDefaultValues(Session, ObjectType.RequestTemplate)
                aUvrt.ACTIVE = lOdv.Active
                aUvrt.ALLOW_MODIFY = lOdv.AllowModify
                aUvrt.LC = lOdv.LifeCycle
                aUvrt.LC_VERSION = lOdv.LifeCycleVersion
                aUvrt.LOG_HS = lOdv.LogHistory
                aUvrt.SS = lOdv.Status

                Return lResult
            End If

            Select Case lUvrt.AR
                Case Global.RnD.Common.Enums.AccessRight.Write
                    Select Case lUvrt.ALLOW_MODIFY
                        Case AllowModify.Yes
                            lResult.AuthorizationResult = AuthorizationResult.Success
                        Case AllowModify.No
                            ' Disabling the allow-modify check lets a template with ALLOW_MODIFY
                            ' No pass under Write access.
                            If Session.Configuration.IsAllowModifyCheckDisabled Then
                                lResult.AuthorizationResult = AuthorizationResult.Success
                            Else
                                lResult.AuthorizationResult = AuthorizationResult.NotModifiable
                                lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The '{0}' RequestTemplate is not modifiable.", aUvrt.SHORT_DESC)
                            End If
                        Case AllowModify.InTransition
                            SetInTransitionAuthorisationResult(lResult, "RequestTemplate", aUvrt.SHORT_DESC)
                        Case Else
                            ' The message names the template by SHORT_DESC and shows the raw
                            ' ALLOW_MODIFY value.
                            Throw New InvalidOperationException(String.Format(Constants.CustomConstants.Culture, "The UTRT.ALLOW_MODIFY column of the '{0}' RequestTemplate has an illegal value: '{1}'", aUvrt.SHORT_DESC, lUvrt.ALLOW_MODIFY.ToString))
                    End Select
                Case Global.RnD.Common.Enums.AccessRight.Read
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lResult.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                        lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The '{0}' RequestTemplate is read-only.", aUvrt.SHORT_DESC)
                    End If
                Case Global.RnD.Common.Enums.AccessRight.NoAccess
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lResult.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.NoAccess
                        lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The user does not have access to the following RequestTemplate: '{0}'", aUvrt.SHORT_DESC)
                    End If
                Case Else

                    ' As in the other methods, only an SS of exactly 1000000 passes for unmatched
                    ' AR values.
                    If lUvrt.SS = 1000000 Then
                        lResult.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.NoAccess
                        lResult.AuthorizationResultMessage = String.Format(Constants.CustomConstants.Culture, "The user does not have access to the following RequestTemplate: '{0}'", aUvrt.SHORT_DESC)
                    End If
            End Select

            ' Overwrites aUvrt's own state fields with the found record's values on every
            ' returning outcome, so after the call aUvrt mirrors the stored template.
            aUvrt.ACTIVE = lUvrt.ACTIVE
            aUvrt.ALLOW_MODIFY = lUvrt.ALLOW_MODIFY
            aUvrt.LC = lUvrt.LC
            aUvrt.LC_VERSION = lUvrt.LC_VERSION
            aUvrt.LOG_HS = lUvrt.LOG_HS
            aUvrt.SS = lUvrt.SS

            Return lResult
        End Function



    End Class

End Namespace
