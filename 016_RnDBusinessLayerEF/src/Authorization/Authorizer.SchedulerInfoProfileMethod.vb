' Decides whether the current session may work with a scheduler, an InfoProfile or a method
' definition, and returns an ObjectAuthorization whose result and message come from the entity's
' access right, its ALLOW_MODIFY flag, its status and session configuration switches. Each method
' loads the entity through FindFast and evaluates the access right first, looking at ALLOW_MODIFY
' only when that right is Write. It then copies the entity's active, modify, life-cycle, history
' and status values back onto the caller's object. When nothing is found, it fills defaults from
' ObjectDefaultValues and returns NoObject instead. Only the scheduler path honours
' Session.DisableAuthorizationCheck and keeps results in mSchedulerAuthorizationCache, and it also
' records the scheduler's ALLOW_MODIFY in mSchedulerAllowModify for the rest of the class.
Imports System.Data.Entity
Imports PostSharp.RnD.Patterns
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.Interfaces
Imports RnD.Common.Enums
Imports RnD.Messages.Interfaces
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace Authorization

    Partial Public Class Authorizer
        Inherits SessionObject

#Region "Declarations"
#End Region 'Declarations

#Region "Constructors/destructors"
#End Region 'Constructors/destructors

#Region "Methods"

#Region "Protected"
#End Region 'Protected

#Region "Friend"

        ''' <summary>
        ''' Evaluates the scheduler identified by aScheduler.ID and caches the outcome per
        ''' aScheduler. On a cache miss it also overwrites aScheduler's state fields with database
        ''' or default values, so the stub is an in/out argument.
        ''' </summary>
        <Traced(Category:=Logging.Categories.BusinessComponents and Logging.Categories.Authorization)>
        Friend Function GetSchedulerAuthorization(aScheduler As SchedulerStub) As ObjectAuthorization

            ' Receives either the bypass result, the cached entry or the freshly built lResultVal;
            ' every path that does not throw assigns it before the return.
            Dim lResult As ObjectAuthorization

            Dim lSch As RndvSch
            ' A new instance is built on every call, so each cache entry is its own object rather
            ' than a shared one.
            Dim lResultVal As ObjectAuthorization = New ObjectAuthorization()

            ' When the session disables authorization, Success is returned at once: no database
            ' lookup, no cache write, and aScheduler is left untouched.
            If Session.DisableAuthorizationCheck Then
                lResult = New ObjectAuthorization()
                lResult.AuthorizationResult = AuthorizationResult.Success
            Else

                ' The lookup uses only the ID, unlike the InfoProfile and method definition paths,
                ' which also pass an object version.
                lSch = Session.Context.RndvSch.FindFast(Session.Context, aScheduler.ID)

                'Only check scheduler authorization if a scheduler was specified
                If lSch IsNot Nothing Then

                    'Append scheduler access rights
                    Dim lSchAR = (From lSchO In Session.Context.RndvSch Where lSchO.SCH = lSch.SCH Select New With {lSchO.AR}).SingleOrDefault()

                    ' SingleOrDefault yields Nothing when no row matches SCH, in which case the
                    ' entity keeps the AR it was loaded with. It throws if more than one row
                    ' shares that SCH.
                    If lSchAR IsNot Nothing Then
                        lSch.AR = lSchAR.AR
                    End If
                End If

                ' A cached result is used only when the scheduler exists. On a hit, neither
                ' aScheduler's fields nor mSchedulerAllowModify are refreshed.
                If (lSch IsNot Nothing) AndAlso (mSchedulerAuthorizationCache.ContainsKey(aScheduler)) Then

                    ' Returns the stored ObjectAuthorization instance itself, so changes a caller
                    ' makes to it are seen by later cache hits for the same key.
                    lResult = mSchedulerAuthorizationCache(aScheduler)
                Else
                    If lSch IsNot Nothing Then

                        ' Recorded before the access-right switch, so it holds this scheduler's
                        ' flag even when the switch below throws.
                        mSchedulerAllowModify = lSch.ALLOW_MODIFY

                        ' The access right decides first; ALLOW_MODIFY matters only for Write.
                        ' Example: AR = Read with the allow-modify check enabled gives
                        ' ObjectReadOnly whatever ALLOW_MODIFY holds.
                        Select Case lSch.AR

                            Case Global.RnD.Common.Enums.AccessRight.Write

                                ' Example: Write with ALLOW_MODIFY = No and
                                ' IsAllowModifyCheckDisabled False gives NotModifiable with the
                                ' message "The 'X' scheduler is not modifiable." for SHORT_DESC X.
                                Select Case lSch.ALLOW_MODIFY
                                    Case AllowModify.Yes
                                        lResultVal.AuthorizationResult = AuthorizationResult.Success
                                    Case AllowModify.No
                                        If Session.Configuration.IsAllowModifyCheckDisabled Then
                                            lResultVal.AuthorizationResult = AuthorizationResult.Success
                                        Else
                                            lResultVal.AuthorizationResult = AuthorizationResult.NotModifiable
                                            lResultVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' scheduler is not modifiable.", lSch.SHORT_DESC)
                                        End If
                                    Case AllowModify.InTransition
                                        ' The label passed here carries a trailing space, unlike
                                        ' the labels the other two methods pass to the same
                                        ' helper.
                                        SetInTransitionAuthorisationResult(lResultVal, "Scheduler ", lSch.SHORT_DESC)
                                    Case Else
                                        ' Any ALLOW_MODIFY value other than Yes, No or
                                        ' InTransition aborts the call. Nothing is cached and
                                        ' aScheduler is not synchronised.
                                        Throw New InvalidOperationException(String.Format(CustomConstants.Culture, "The UTSP.ALLOW_MODIFY column of the '{0}' scheduler has an illegal value: '{1}'", lSch.SHORT_DESC, lSch.ALLOW_MODIFY.ToString()))
                                End Select

                            ' For schedulers the read-only outcome is lifted by
                            ' IsAllowModifyCheckDisabled, whereas the InfoProfile and method
                            ' definition paths consult IsAccessRightCheckDisabled here.
                            Case Global.RnD.Common.Enums.AccessRight.Read

                                If Session.Configuration.IsAllowModifyCheckDisabled Then
                                    lResultVal.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    lResultVal.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                                    lResultVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' scheduler is read-only.", lSch.SHORT_DESC)
                                End If

                            Case Global.RnD.Common.Enums.AccessRight.NoAccess

                                ' Only the access-right switch can turn NoAccess into Success.
                                If Session.Configuration.IsAccessRightCheckDisabled Then
                                    lResultVal.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    lResultVal.AuthorizationResult = AuthorizationResult.NoAccess
                                    lResultVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following scheduler: '{0}'", lSch.SHORT_DESC)
                                End If

                            Case Else

                                ' Any access right outside Write, Read and NoAccess succeeds only
                                ' when the status SS equals exactly 1000000; every other status
                                ' gives NotAuthorised.
                                If lSch.SS = 1000000D Then
                                    lResultVal.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    lResultVal.AuthorizationResult = AuthorizationResult.NotAuthorised
                                    lResultVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following Scheduler: '{0}'", lSch.SHORT_DESC)
                                End If

                        End Select

                        'Synchronize scheduler output with database values
                        aScheduler.Active = lSch.ACTIVE
                        ' Runs only when the switch completed without throwing, so the stub
                        ' reflects the same row the result was computed from.
                        aScheduler.AllowModify = lSch.ALLOW_MODIFY
                        aScheduler.LifeCycle = lSch.LC
                        ' LifeCycleVersion is copied from the entity here but is not set in the
                        ' not-found branch, where aScheduler keeps whatever value it already had.
                        aScheduler.LifeCycleVersion = lSch.LC_VERSION
                        aScheduler.LogHistory = lSch.LOG_HS
                        aScheduler.Status = lSch.SS
                    Else
                        ' No scheduler row for the ID: the result is NoObject with no message.
                        lResultVal.AuthorizationResult = AuthorizationResult.NoObject
                        'Set scheduler default values
                        Dim lDefaultValues As Common.ObjectDefaultValues = New Common.ObjectDefaultValues(Session, ObjectType.Scheduler)
                        ' Defaults come from ObjectDefaultValues built for ObjectType.Scheduler
                        ' with the current session.
                        aScheduler.Active = lDefaultValues.Active
                        aScheduler.AllowModify = lDefaultValues.AllowModify
                        aScheduler.LifeCycle = lDefaultValues.LifeCycle
                        aScheduler.LogHistory = lDefaultValues.LogHistory
                        aScheduler.Status = lDefaultValues.Status
                    End If

                    ' Written on both branches, including NoObject. The cache is read only when
                    ' the scheduler is found, so a later call that finds the row would be served
                    ' whatever entry is stored under this key.
                    mSchedulerAuthorizationCache(aScheduler) = lResultVal

                    lResult = lResultVal
                End If

            End If

            ' Single exit for all non-throwing paths: bypass, cache hit or fresh evaluation.
            Return lResult

        End Function

        ''' <summary>
        ''' Same decision table as for schedulers, but with no cache, no trace attribute and no
        ''' DisableAuthorizationCheck bypass, so every call hits FindFast.
        ''' </summary>
        Friend Function GetInfoProfileAuthorization(aUvip As BusinessLayer.Interfaces.InfoProfileFullDTO) As ObjectAuthorization

            Dim lResult As ObjectAuthorization = New ObjectAuthorization()

            ' The lookup is keyed by both ID and ObjectVersion, so a version that does not exist
            ' is handled as a missing object.
            Dim lIp As RndvIp = Session.Context.RndvIp.FindFast(Session.Context, aUvip.ID, aUvip.ObjectVersion)

            If lIp Is Nothing Then
                ' NoObject carries no message, and aUvip is filled with InfoProfile defaults
                ' before the early return.
                lResult.AuthorizationResult = AuthorizationResult.NoObject
                'Set IP default values
                Dim lDefaultValues As Common.ObjectDefaultValues = New Common.ObjectDefaultValues(Session, ObjectType.InfoProfile)
                aUvip.Active = lDefaultValues.Active
                aUvip.StatusAllowModify = lDefaultValues.AllowModify
                aUvip.LifeCycle = lDefaultValues.LifeCycle
                aUvip.LifeCycleVersion = lDefaultValues.LifeCycleVersion
                aUvip.LogHistory = lDefaultValues.LogHistory
                ' The default status is converted to Decimal to match the type of aUvip.Status.
                aUvip.Status = CType(lDefaultValues.Status, Decimal)
                Return lResult
            Else

                ' Messages in this method use aUvip.ShortDescription from the DTO, not a
                ' description read from the entity.
                Select Case lIp.AR

                    Case Global.RnD.Common.Enums.AccessRight.Write

                        Select Case lIp.ALLOW_MODIFY
                            Case AllowModify.Yes
                                lResult.AuthorizationResult = AuthorizationResult.Success
                            Case AllowModify.No
                                If Session.Configuration.IsAllowModifyCheckDisabled Then
                                    lResult.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    lResult.AuthorizationResult = AuthorizationResult.NotModifiable
                                    lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' InfoProfile is not modifiable.", aUvip.ShortDescription)
                                End If
                            Case AllowModify.InTransition
                                ' The label has no trailing space, unlike the scheduler path.
                                SetInTransitionAuthorisationResult(lResult, "InfoProfile", aUvip.ShortDescription)
                            Case Else
                                ' An ALLOW_MODIFY outside Yes, No and InTransition throws before
                                ' aUvip is synchronised.
                                Throw New InvalidOperationException(String.Format(CustomConstants.Culture, "The UTIP.ALLOW_MODIFY column of the '{0}' InfoProfile has an illegal value: '{1}'", aUvip.ShortDescription, lIp.ALLOW_MODIFY.ToString()))
                        End Select

                    Case Global.RnD.Common.Enums.AccessRight.Read

                        ' Here Read is lifted by IsAccessRightCheckDisabled; the allow-modify
                        ' switch plays no part.
                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lResult.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lResult.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                            lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' InfoProfile is read-only.", aUvip.ShortDescription)
                        End If

                    Case Global.RnD.Common.Enums.AccessRight.NoAccess

                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lResult.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lResult.AuthorizationResult = AuthorizationResult.NoAccess
                            lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following InfoProfile: '{0}'", aUvip.ShortDescription)
                        End If
                    Case Else

                        ' Example: AR outside the three named rights with SS = 1000000 gives
                        ' Success; with any other SS it gives NotAuthorised.
                        If lIp.SS = 1000000D Then
                            lResult.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lResult.AuthorizationResult = AuthorizationResult.NotAuthorised
                            lResult.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following InfoProfile: '{0}'", aUvip.ShortDescription)
                        End If

                End Select

                ' Reached only after a non-throwing switch; it copies the entity's current values
                ' into the DTO, including LifeCycleVersion and Status.
                aUvip.Active = lIp.ACTIVE
                aUvip.StatusAllowModify = lIp.ALLOW_MODIFY
                aUvip.LifeCycle = lIp.LC
                aUvip.LifeCycleVersion = lIp.LC_VERSION
                aUvip.LogHistory = lIp.LOG_HS
                aUvip.Status = lIp.SS

                Return lResult
            End If

        End Function

        ''' <summary>
        ''' Mirrors the InfoProfile logic for method definitions and adds tracing, but has no cache
        ''' and no DisableAuthorizationCheck bypass.
        ''' </summary>
        <Traced(Category:=Logging.Categories.BusinessComponents and Logging.Categories.Authorization)>
        Friend Function GetMethodDefinitionAuthorization(aUvmt As BusinessLayer.Interfaces.Model.MethodDefinitionFullDTO) As ObjectAuthorization

            Dim lResult As ObjectAuthorization
            ' All branches fill lResultVal, which is then assigned to lResult just before each
            ' return.
            Dim lResultVal As ObjectAuthorization = New ObjectAuthorization()

            ' Keyed by ObjectId and ObjectVersion of the DTO, rather than the ID property used by
            ' the other two lookups.
            Dim lMt As RndvMt = Session.Context.RndvMt.FindFast(Session.Context, aUvmt.ObjectId, aUvmt.ObjectVersion)

            If lMt Is Nothing Then
                ' Not found: NoObject with no message, and the DTO receives MethodDefinition
                ' defaults.
                lResultVal.AuthorizationResult = AuthorizationResult.NoObject
                'Set MethodDefinition default values
                Dim lDefaultValues As Common.ObjectDefaultValues = New Common.ObjectDefaultValues(Session, ObjectType.MethodDefinition)
                aUvmt.Active = lDefaultValues.Active
                aUvmt.StatusAllowModify = lDefaultValues.AllowModify
                aUvmt.LifeCycle = lDefaultValues.LifeCycle
                aUvmt.LifeCycleVersion = lDefaultValues.LifeCycleVersion
                aUvmt.LogHistory = lDefaultValues.LogHistory
                ' The default status is converted to Decimal for aUvmt.Status.
                aUvmt.Status = CType(lDefaultValues.Status, Decimal)
                lResult = lResultVal
                Return lResult
            Else

                ' Same precedence as the other paths: the access right first, then ALLOW_MODIFY
                ' only for Write.
                Select Case lMt.AR

                    Case Global.RnD.Common.Enums.AccessRight.Write

                        Select Case lMt.ALLOW_MODIFY
                            Case AllowModify.Yes
                                lResultVal.AuthorizationResult = AuthorizationResult.Success
                            Case AllowModify.No
                                If Session.Configuration.IsAllowModifyCheckDisabled Then
                                    lResultVal.AuthorizationResult = AuthorizationResult.Success
                                Else
                                    lResultVal.AuthorizationResult = AuthorizationResult.NotModifiable
                                    lResultVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' MethodDefinition is not modifiable.", aUvmt.ShortDescription)
                                End If
                            Case AllowModify.InTransition
                                ' The InTransition outcome is set by the shared helper, using the
                                ' label "MethodDefinition".
                                SetInTransitionAuthorisationResult(lResultVal, "MethodDefinition", aUvmt.ShortDescription)
                            Case Else
                                ' Throws for an unknown ALLOW_MODIFY value, leaving aUvmt
                                ' unsynchronised.
                                Throw New InvalidOperationException(String.Format(CustomConstants.Culture, "The UTMT.ALLOW_MODIFY column of the '{0}' MethodDefinition has an illegal value: '{1}'", aUvmt.ShortDescription, lMt.ALLOW_MODIFY.ToString()))
                        End Select

                    Case Global.RnD.Common.Enums.AccessRight.Read

                        ' As for InfoProfiles, Read is lifted by IsAccessRightCheckDisabled rather
                        ' than by the allow-modify switch.
                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lResultVal.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lResultVal.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                            lResultVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The '{0}' MethodDefinition is read-only.", aUvmt.ShortDescription)
                        End If

                    Case Global.RnD.Common.Enums.AccessRight.NoAccess

                        If Session.Configuration.IsAccessRightCheckDisabled Then
                            lResultVal.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lResultVal.AuthorizationResult = AuthorizationResult.NoAccess
                            lResultVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following MethodDefinition: '{0}'", aUvmt.ShortDescription)
                        End If
                    Case Else

                        ' Success only when the status equals exactly 1000000; otherwise
                        ' NotAuthorised with a message naming the DTO's ShortDescription.
                        If lMt.SS = 1000000D Then
                            lResultVal.AuthorizationResult = AuthorizationResult.Success
                        Else
                            lResultVal.AuthorizationResult = AuthorizationResult.NotAuthorised
                            lResultVal.AuthorizationResultMessage = String.Format(CustomConstants.Culture, "The user does not have access to the following MethodDefinition: '{0}'", aUvmt.ShortDescription)
                        End If

                End Select

                ' Synchronises the DTO with the row the decision was based on, so callers see its
                ' current state.
                aUvmt.Active = lMt.ACTIVE
                aUvmt.StatusAllowModify = lMt.ALLOW_MODIFY
                aUvmt.LifeCycle = lMt.LC
                aUvmt.LifeCycleVersion = lMt.LC_VERSION
                aUvmt.LogHistory = lMt.LOG_HS
                aUvmt.Status = lMt.SS

                ' lResultVal is returned directly; no copy is kept anywhere.
                lResult = lResultVal
                Return lResult
            End If

        End Function

#End Region 'Friend

#Region "Private"
#End Region 'Private

#Region "Overriden"
#End Region 'Overriden

#End Region 'Methods

#Region "Properties"
#End Region 'Properties

#Region "Events"
#End Region 'Events

    End Class

End Namespace
