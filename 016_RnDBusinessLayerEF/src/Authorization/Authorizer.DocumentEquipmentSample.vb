' Decides whether the current user may work on a document, an equipment item or a sample, and
' returns the decision as an ObjectAuthorization with a result and, for refusals, a message. Each
' function finds the stored record through FindFast on the session context and applies the same
' rules. Write access depends on ALLOW_MODIFY. Read and NoAccess rights succeed only when the
' configuration disables access-right checks. An unassigned right succeeds only when the status
' equals 1000000. The document and sample checks copy the stored settings (or defaults when
' nothing is found) back onto the caller's object. Equipment and sample results are memoised in
' per-Authorizer caches and also leave their last seen ALLOW_MODIFY in mEquipmentAllowModify or
' mSampleAllowModify.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports PostSharp
Imports PostSharp.Aspects

Namespace Authorization
    Partial Public Class Authorizer
        Inherits SessionObject

        ''' <summary>
        ''' Unlike the equipment and sample checks, this one ignores
        ''' Session.DisableAuthorizationCheck and keeps no cache, so every call queries the record
        ''' again. It always overwrites the caller's ACTIVE, ALLOW_MODIFY, LC, LC_VERSION, LOG_HS
        ''' and SS, either with stored values or with document defaults.
        ''' </summary>
        Friend Function GetDocumentAuthorization(aUvdc As RndvDc) As ObjectAuthorization
            Dim lObjectAuthorization As New ObjectAuthorization
            Dim lUvdc = Session.Context.RndvDc.FindFast(Session.Context, aUvdc.DC, aUvdc.VERSION) ' document numbers are unique -> only one document version can be active at the same time
            ' With no matching record the result is NoObject, and aUvdc receives the
            ' ObjectDefaultValues settings instead of stored ones.
            If lUvdc Is Nothing Then
                lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoObject
                Dim lDocumentDefaultValues = New ObjectDefaultValues(Session, ObjectType.Document)

                aUvdc.ACTIVE = lDocumentDefaultValues.Active
                aUvdc.ALLOW_MODIFY = lDocumentDefaultValues.AllowModify
                aUvdc.LC = lDocumentDefaultValues.LifeCycle
                aUvdc.LC_VERSION = lDocumentDefaultValues.LifeCycleVersion
                aUvdc.LOG_HS = lDocumentDefaultValues.LogHistory
                aUvdc.SS = lDocumentDefaultValues.Status

                Return lObjectAuthorization
            End If

            ' The access right picks the branch. For example, AR = Read with access-right checks
            ' enabled gives ObjectReadOnly with a message naming the document. With checks
            ' disabled, the same record gives Success.
            Select Case lUvdc.AR
                Case Global.RnD.Common.Enums.AccessRight.Write
                    ' Within Write access, only Yes succeeds unconditionally. No succeeds only
                    ' when the allow-modify check is disabled. InTransition hands the result to
                    ' the shared helper with the type label "Document". Any other value throws
                    ' instead of returning a result, and aUvdc is then left without the copied
                    ' settings.
                    Select Case lUvdc.ALLOW_MODIFY
                        Case AllowModify.Yes
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                        Case AllowModify.No
                            If Session.Configuration.IsAllowModifyCheckDisabled Then
                                lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                            Else
                                lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotModifiable
                                lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' document is not modifiable.", aUvdc.DC_VALUE)
                            End If
                        Case AllowModify.InTransition
                            SetInTransitionAuthorisationResult(lObjectAuthorization, "Document", aUvdc.DC_VALUE)
                        Case Else
                            ' very strange
                            Throw New InvalidOperationException(String.Format(CustomConstants.Culture, "The UTDC.ALLOW_MODIFY column of the '{0}' document has an illegal value: '{1}'", aUvdc.DC_VALUE, lUvdc.ALLOW_MODIFY.ToString))
                    End Select
                Case Global.RnD.Common.Enums.AccessRight.Read
                    ' This flag turns a read-only or no-access record into a full Success, but it
                    ' has no effect on the Write and unassigned branches.
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lObjectAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                        lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' document is read-only.", lUvdc.DC_VALUE)
                    End If
                Case Global.RnD.Common.Enums.AccessRight.NoAccess
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoAccess
                        lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following document: '{0}'", lUvdc.DC_VALUE)
                    End If
                ' This branch covers every AR value other than the three named ones, and no
                ' configuration flag applies here. For example, SS = 1000000 gives Success, while
                ' any other status gives NoAccess.
                Case Else ' Not assigned
                    If lUvdc.SS = 1000000 Then
                        lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoAccess
                        lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following document: '{0}'", lUvdc.DC_VALUE)
                    End If
            End Select

            ' The stored settings are copied after the decision whatever the result, so even a
            ' refused caller sees the record's real lifecycle, status and modify flag.
            aUvdc.ACTIVE = lUvdc.ACTIVE
            aUvdc.ALLOW_MODIFY = lUvdc.ALLOW_MODIFY
            aUvdc.LC = lUvdc.LC
            aUvdc.LC_VERSION = lUvdc.LC_VERSION
            aUvdc.LOG_HS = lUvdc.LOG_HS
            aUvdc.SS = lUvdc.SS

            Return lObjectAuthorization
        End Function

        Friend Function GetEquipmentAuthorization(aEquipment As EquipmentFullDTO) As ObjectAuthorization
            ' This return happens before any lookup, so neither the cache nor
            ' mEquipmentAllowModify is touched when checks are disabled.
            If Session.DisableAuthorizationCheck Then
                Return New ObjectAuthorization With {.AuthorizationResult = AuthorizationResult.Success}
            End If

            ' ID and ObjectVersion are read through .Value, so a caller passing an equipment
            ' without an ID or version gets an InvalidOperationException from the nullable, not a
            ' NoObject result.
            Dim lEquipment = Session.Context.RndvEq.FindFast(Session.Context, aEquipment.ID.Value, aEquipment.ObjectVersion.Value)

            Dim lObjectAuthorization As New ObjectAuthorization
            If lEquipment IsNot Nothing Then
                ' The cache is keyed on the found record. A hit returns the stored
                ' ObjectAuthorization instance itself and skips the update of
                ' mEquipmentAllowModify.
                If mEquipmentAuthorizationCache.ContainsKey(lEquipment) Then
                    Return mEquipmentAuthorizationCache(lEquipment)
                End If

                ' This is set before the decision, so it keeps the record's value even when the
                ' illegal-value branch below throws.
                mEquipmentAllowModify = lEquipment.ALLOW_MODIFY

                Select Case lEquipment.AR
                    Case Global.RnD.Common.Enums.AccessRight.Write
                        Select Case lEquipment.ALLOW_MODIFY
                            Case AllowModify.Yes
                                lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                            Case AllowModify.No
                                If Session.Configuration.IsAllowModifyCheckDisabled Then
                                    lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotModifiable
                                    lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' equipment is not modifiable.", lEquipment.SHORT_DESC)
                                End If
                            Case AllowModify.InTransition
                                SetInTransitionAuthorisationResult(lObjectAuthorization, "Equipment", lEquipment.SHORT_DESC)
                            Case Else
                                ' very strange
                                Throw New InvalidOperationException(String.Format(CustomConstants.Culture, "The RndtEq.ALLOW_MODIFY column of the '{0}' equipment has an illegal value: '{1}'", lEquipment.SHORT_DESC, lEquipment.ALLOW_MODIFY.ToString))
                        End Select
                    Case Global.RnD.Common.Enums.AccessRight.Read
                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                            lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' equipment is read-only.", lEquipment.SHORT_DESC)
                        End If
                    Case Global.RnD.Common.Enums.AccessRight.NoAccess
                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoAccess
                            lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following equipment: '{0}'", lEquipment.SHORT_DESC)
                        End If
                    Case Else ' Not assigned
                        If lEquipment.SS = 1000000 Then
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoAccess
                            lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following equipment: '{0}'", lEquipment.SHORT_DESC)
                        End If
                End Select

                ' Only found equipment reaches the cache, and only when no exception was thrown. A
                ' NoObject result is rebuilt and looked up again on every call.
                mEquipmentAuthorizationCache.Add(lEquipment, lObjectAuthorization)
            Else
                ' equipment is disabled
                lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoObject
            End If

            Return lObjectAuthorization
        End Function

        ''' <summary>
        ''' When aGetFromParent is True, no lookup is done and lSample stays Nothing. Unless the
        ''' stub is already cached, the result is then NoObject and the stub receives sample
        ''' defaults.
        ''' </summary>
        Friend Function GetSampleAuthorization(aSample As SampleStub, Optional aGetFromParent As Boolean = False) As ObjectAuthorization
            If Session.DisableAuthorizationCheck Then
                Return New ObjectAuthorization With {.AuthorizationResult = AuthorizationResult.Success}
            End If

            Dim lObjectAuthorization As New ObjectAuthorization
            ' This starts from the stub's own flag and is replaced by the stored ALLOW_MODIFY only
            ' when a record is found. A cache hit therefore leaves the stub's value here.
            mSampleAllowModify = aSample.AllowModify

            Dim lSample As SampleSequenceRecord = Nothing
            If Not aGetFromParent Then
                lSample = Session.Context.RndvSc.FindFast(Session.Context, aSample.SampleId)
                ' sample numbers are unique -> only one sampleversion can be active at the same time

                Dim lAR = (From lSc In Session.Context.RndvSc
                           Where lSc.SC = aSample.SampleId
                           Select New With {.AR = lSc.AR}).SingleOrDefault
                ' The AR read by the separate query replaces the record's AR before the decision.
                ' If the query finds no row, the record keeps its own AR. SingleOrDefault throws
                ' if more than one row shares the sample id.
                If lAR IsNot Nothing AndAlso lSample IsNot Nothing Then
                    lSample.AR = lAR.AR
                End If
            End If

            ' The cache is checked only after both database reads. It is keyed on the stub object,
            ' and a hit returns the earlier result without copying any stored values onto aSample.
            If mSampleAuthorizationCache.ContainsKey(aSample) Then
                Return mSampleAuthorizationCache(aSample)
            End If

            If lSample IsNot Nothing Then
                ' The stored flag overrides the stub's flag from above, so after a found record
                ' the field reflects the database.
                mSampleAllowModify = lSample.ALLOW_MODIFY

                ' This applies the same decision table as the document and equipment checks, with
                ' "Sample" as the in-transition label and SC_VALUE in the messages.
                Select Case lSample.AR
                    Case Global.RnD.Common.Enums.AccessRight.Write
                        Select Case lSample.ALLOW_MODIFY
                            Case AllowModify.Yes
                                lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                            Case AllowModify.No
                                If Session.Configuration.IsAllowModifyCheckDisabled Then
                                    lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    lObjectAuthorization.AuthorizationResult = AuthorizationResult.NotModifiable
                                    lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' sample is not modifiable.", lSample.SC_VALUE)
                                End If
                            Case AllowModify.InTransition
                                SetInTransitionAuthorisationResult(lObjectAuthorization, "Sample", lSample.SC_VALUE)
                            Case Else
                                ' very strange
                                Throw New InvalidOperationException(String.Format(CustomConstants.Culture, "The RndtSc.ALLOW_MODIFY column of the '{0}' sample has an illegal value: '{1}'", lSample.SC_VALUE, lSample.ALLOW_MODIFY.ToString))
                        End Select
                    Case Global.RnD.Common.Enums.AccessRight.Read
                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                            lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' sample is read-only.", lSample.SC_VALUE)
                        End If
                    Case Global.RnD.Common.Enums.AccessRight.NoAccess
                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoAccess
                            lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following sample: '{0}'", lSample.SC_VALUE)
                        End If
                    Case Else 'Not assigned
                        If lSample.SS = 1000000 Then
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoAccess
                            ' Unlike the other refusals, this message names the sample by the
                            ' stub's SampleId rather than the record's SC_VALUE.
                            lObjectAuthorization.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following sample: '{0}'", aSample.SampleId)
                        End If
                End Select

                ' Only the found branch sets SampleTypeVersion. Both branches set the other six
                ' properties, so callers can rely on them after any non-throwing, uncached call.
                aSample.Active = lSample.ACTIVE
                aSample.AllowModify = lSample.ALLOW_MODIFY
                aSample.LifeCycle = lSample.LC
                aSample.LifeCycleVersion = lSample.LC_VERSION
                aSample.LogHistory = lSample.LOG_HS
                aSample.Status = lSample.SS
                aSample.SampleTypeVersion = lSample.ST_VERSION

            Else
                ' sample is disabled
                lObjectAuthorization.AuthorizationResult = AuthorizationResult.NoObject

                ' The defaults come from the Sample object type, so the stub is populated even
                ' though no record backs it.
                Dim lSampleDefaultValues = New ObjectDefaultValues(Session, ObjectType.Sample)

                aSample.Active = lSampleDefaultValues.Active
                aSample.AllowModify = lSampleDefaultValues.AllowModify
                aSample.LifeCycle = lSampleDefaultValues.LifeCycle
                aSample.LifeCycleVersion = lSampleDefaultValues.LifeCycleVersion
                aSample.LogHistory = lSampleDefaultValues.LogHistory
                aSample.Status = lSampleDefaultValues.Status
                ' unknown SampleTypeVersion
            End If

            ' Unlike equipment, NoObject results are cached too. A later call with the same stub
            ' returns NoObject from the cache even with aGetFromParent False, although the lookups
            ' above still run first.
            mSampleAuthorizationCache.Add(aSample, lObjectAuthorization)

            Return lObjectAuthorization
        End Function

    End Class

End Namespace
