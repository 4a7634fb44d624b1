' Decides whether the current session may change an object. It turns the object's access right
' (AR) and ALLOW_MODIFY status into an ObjectAuthorization result with a readable message. Each
' check loads the row through Session.Context and maps the outcome. For plates and scheduler
' events, it stores the result in a per-kind dictionary, so a repeated request with an equal key
' returns the stored result without evaluating again. Session configuration flags can turn
' refusals into Success, and the info field and scheduler event checks also copy status values
' back onto the caller's DTO or stub.
Imports RnD.Security
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Constants
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports System.Data.SqlClient
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.EF.Stubs
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.FormulaEvaluator.NCalc
Imports AutoMapper
Imports RnD.Common.Enums.EnumExtensions
Imports PostSharp.Aspects

Namespace Authorization
    Partial Public Class Authorizer
        Inherits SessionObject

#Region "Fields"

        Private ReadOnly mStatusModifier As RnD.BusinessLayer.EF.Common.StatusModifier

        ' The caches the constructor creates, one per object kind.
        Private mWorksheetAuthorizationCache As Dictionary(Of RndvWs, ObjectAuthorization)
        Private mPlateAuthorizationCache As Dictionary(Of RndvPl, ObjectAuthorization)
        Private mRequestAuthorizationCache As Dictionary(Of RequestRecord, ObjectAuthorization)
        Private mSpecificationAuthorizationCache As Dictionary(Of SpecificationStub, ObjectAuthorization)
        Private mWorkflowAuthorizationCache As Dictionary(Of WorkflowStub, ObjectAuthorization)
        Private mSchedulerEventAuthorizationCache As Dictionary(Of SchedulerEventStub, ObjectAuthorization)
        Private mSchedulerAuthorizationCache As Dictionary(Of SchedulerStub, ObjectAuthorization)
        ''' <summary>
        ''' Keyed through the SampleStubComparer given in the constructor, so two distinct stub
        ''' instances that the comparer treats as equal share one entry.
        ''' </summary>
        Private mSampleAuthorizationCache As Dictionary(Of SampleStub, ObjectAuthorization)
        Private mParameterGroupAuthorizationCache As Dictionary(Of ParameterGroupStub, ObjectAuthorization)
        Private mParameterAuthorizationCache As Dictionary(Of ParameterStub, ObjectAuthorization)
        Private mMethodAuthorizationCache As Dictionary(Of MethodStub, ObjectAuthorization)
        Private mSampleInfoCardAuthorizationCache As Dictionary(Of InfoCardStub, ObjectAuthorization)
        Private mRequestInfoCardAuthorizationCache As Dictionary(Of RndvRqIc, ObjectAuthorization)
        ''' <summary>
        ''' The specification, workflow and scheduler event info card caches share the InfoCardStub
        ''' key type with the sample info card cache, but unlike it they get no comparer, so their
        ''' keys match by InfoCardStub's own equality.
        ''' </summary>
        Private mSpecificationInfoCardAuthorizationCache As Dictionary(Of InfoCardStub, ObjectAuthorization)
        Private mWorkflowInfoCardAuthorizationCache As Dictionary(Of InfoCardStub, ObjectAuthorization)
        Private mSchedulerEventInfoCardAuthorizationCache As Dictionary(Of InfoCardStub, ObjectAuthorization)
        Private mWorksheetInfoCardAuthorizationCache As Dictionary(Of RndvWsIc, ObjectAuthorization)
        Private mPlateInfoCardAuthorizationCache As Dictionary(Of RndvPlIc, ObjectAuthorization)
        Private mEquipmentAuthorizationCache As Dictionary(Of RndvEq, ObjectAuthorization)

        ' The ALLOW_MODIFY of the object of each kind evaluated last; the info card checks read
        ' their parent's value after authorizing the parent.
        Private mPlateAllowModify As AllowModify
        Private mSchedulerAllowModify As AllowModify
        Private mSchedulerEventAllowModify As AllowModify
        Private mEquipmentAllowModify As AllowModify
        Private mSampleAllowModify As AllowModify
        Private mSpecificationAllowModify As AllowModify
        Private mWorkflowAllowModify As AllowModify
        Private mRequestAllowModify As AllowModify
        Private mWorksheetAllowModify As AllowModify
        Private mParameterGroupAllowModify As AllowModify
        Private mParameterAllowModify As AllowModify

#End Region

        ''' <summary>
        ''' Every cache starts empty and lives as long as this instance, so a stored result is
        ''' reused by later calls on the same Authorizer until the dictionary is replaced.
        ''' </summary>
        Friend Sub New(ByVal aSession As RnD.BusinessLayer.EF.Interfaces.ISession(Of RnD.Model.EF.RnDConnection))
            MyBase.New(aSession)
            mStatusModifier = New RnD.BusinessLayer.EF.Common.StatusModifier(aSession)
            mWorksheetAuthorizationCache = New Dictionary(Of RndvWs, ObjectAuthorization)
            mPlateAuthorizationCache = New Dictionary(Of RndvPl, ObjectAuthorization)
            mRequestAuthorizationCache = New Dictionary(Of RequestRecord, ObjectAuthorization)
#Region "ACCESS CACHE"
            mSpecificationAuthorizationCache = New Dictionary(Of SpecificationStub, ObjectAuthorization)
            mWorkflowAuthorizationCache = New Dictionary(Of WorkflowStub, ObjectAuthorization)
            mSchedulerEventAuthorizationCache = New Dictionary(Of SchedulerEventStub, ObjectAuthorization)
            mSchedulerAuthorizationCache = New Dictionary(Of SchedulerStub, ObjectAuthorization)
            ' Only the sample, parameter group, parameter and method caches, and the sample info
            ' card cache below, get custom comparers; the others use the key type's default
            ' equality.
            mSampleAuthorizationCache = New Dictionary(Of SampleStub, ObjectAuthorization)(New SampleStubComparer)
            mParameterGroupAuthorizationCache = New Dictionary(Of ParameterGroupStub, ObjectAuthorization)(New ParameterGroupStubComparer)
            mParameterAuthorizationCache = New Dictionary(Of ParameterStub, ObjectAuthorization)(New ParameterStubComparer)
            mMethodAuthorizationCache = New Dictionary(Of MethodStub, ObjectAuthorization)(New MethodStubComparer)

            mSampleInfoCardAuthorizationCache = New Dictionary(Of InfoCardStub, ObjectAuthorization)(New InfoCardStubComparer)
            mRequestInfoCardAuthorizationCache = New Dictionary(Of RndvRqIc, ObjectAuthorization)
            mSpecificationInfoCardAuthorizationCache = New Dictionary(Of InfoCardStub, ObjectAuthorization)
            mWorkflowInfoCardAuthorizationCache = New Dictionary(Of InfoCardStub, ObjectAuthorization)
            mSchedulerEventInfoCardAuthorizationCache = New Dictionary(Of InfoCardStub, ObjectAuthorization)
            mWorksheetInfoCardAuthorizationCache = New Dictionary(Of RndvWsIc, ObjectAuthorization)
            mPlateInfoCardAuthorizationCache = New Dictionary(Of RndvPlIc, ObjectAuthorization)
            mEquipmentAuthorizationCache = New Dictionary(Of RndvEq, ObjectAuthorization)
#End Region
        End Sub

#Region "PUBLIC AUTHORIZATION METHODS"

#Region "Legacy"

        ''' <summary>
        ''' Legacy check for an info field. It loads the RndvIe row for the DTO's ID and
        ''' ObjectVersion, maps AR and ALLOW_MODIFY to a result, then copies the row's status fields
        ''' onto aUvie. Unlike the plate and scheduler event checks, nothing is cached.
        ''' </summary>
        Friend Function GetInfoFieldAuthorization(ByVal aUvie As InfoFieldFullDTO) As ObjectAuthorization
            Dim lResult As New ObjectAuthorization
            Dim lUvie As RndvIe = Session.Context.RndvIe.FindFast(Session.Context, aUvie.ID, aUvie.ObjectVersion)

            ' When no row is found, the DTO is filled from ObjectDefaultValues for
            ' ObjectType.InfoField so callers still see a complete status, and the result is
            ' NoObject with no message.
            If lUvie Is Nothing Then
                lResult.AuthorizationResult = AuthorizationResult.NoObject

                Dim lDefaults As New RnD.BusinessLayer.EF.Common.ObjectDefaultValues(Session, ObjectType.InfoField)
                aUvie.Active = lDefaults.Active
                aUvie.StatusAllowModify = lDefaults.AllowModify
                aUvie.LifeCycle = lDefaults.LifeCycle
                aUvie.LifeCycleVersion = lDefaults.LifeCycleVersion
                aUvie.LogHistory = lDefaults.LogHistory
                aUvie.Status = lDefaults.Status

                Return lResult
            End If

            ' Write access defers to ALLOW_MODIFY, while Read and NoAccess are refusals unless
            ' IsAccessRightCheckDisabled is set. Example: AR = Write, ALLOW_MODIFY = No and
            ' IsAllowModifyCheckDisabled False gives NotModifiable with "The 'X' InfoField is not
            ' modifiable."; the same row with the flag True gives Success.
            Select Case lUvie.AR
                Case Global.RnD.Common.Enums.AccessRight.Write
                    Select Case lUvie.ALLOW_MODIFY
                        Case AllowModify.Yes
                            lResult.AuthorizationResult = AuthorizationResult.Success
                        Case AllowModify.No
                            If Session.Configuration.IsAllowModifyCheckDisabled Then
                                lResult.AuthorizationResult = AuthorizationResult.Success
                            Else
                                lResult.AuthorizationResult = AuthorizationResult.NotModifiable
                                lResult.AuthorizationResultMessage = String.Format(
                                    CustomConstants.Culture,
                                    "The '{0}' InfoField is not modifiable.",
                                    aUvie.ShortDescription)
                            End If
                        Case AllowModify.InTransition
                            SetInTransitionAuthorisationResult(lResult, "InfoField", aUvie.ShortDescription)
                        ' Any ALLOW_MODIFY value other than Yes, No or InTransition throws instead
                        ' of returning a result, so the status copy below never runs for that row.
                        Case Else
                            Throw New InvalidOperationException(
                            String.Format(
                                CustomConstants.Culture,
                                "The UTIE.ALLOW_MODIFY column of the '{0}' InfoField has an illegal value: '{1}'",
                                aUvie.ShortDescription,
                                lUvie.ALLOW_MODIFY.ToString))
                    End Select
                Case Global.RnD.Common.Enums.AccessRight.Read
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lResult.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                        lResult.AuthorizationResultMessage = String.Format(
                            CustomConstants.Culture,
                            "The '{0}' InfoField is read-only.",
                            aUvie.ShortDescription)
                    End If
                Case Global.RnD.Common.Enums.AccessRight.NoAccess
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lResult.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.NoAccess
                        lResult.AuthorizationResultMessage = String.Format(
                            CustomConstants.Culture,
                            "The user does not have access to the following InfoField: '{0}'",
                            aUvie.ShortDescription)
                    End If
                ' Any other AR value succeeds only when the row's SS equals 1000000; every other
                ' status yields NoAccess with the same message as the NoAccess branch.
                Case Else 'InFuture
                    If lUvie.SS = 1000000 Then
                        lResult.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lResult.AuthorizationResult = AuthorizationResult.NoAccess
                        lResult.AuthorizationResultMessage = String.Format(
                            CustomConstants.Culture,
                            "The user does not have access to the following InfoField: '{0}'",
                            aUvie.ShortDescription)
                    End If
            End Select
            ' Reached for every found row whatever the outcome, so the DTO carries the stored
            ' status even when the result is a refusal.
            aUvie.Active = lUvie.ACTIVE
            aUvie.StatusAllowModify = lUvie.ALLOW_MODIFY
            aUvie.LifeCycle = lUvie.LC
            aUvie.LifeCycleVersion = lUvie.LC_VERSION
            aUvie.LogHistory = lUvie.LOG_HS
            aUvie.Status = lUvie.SS

            Return lResult
        End Function

#Region "Plate"

        ''' <summary>
        ''' Resolves the plate by id, refreshes its AR and ALLOW_MODIFY from a second query by PL,
        ''' and returns the cached result when the dictionary already holds that entity. Otherwise
        ''' it evaluates, caches and returns. A missing plate returns NoObject without caching, so
        ''' the lookup runs again on the next call.
        ''' </summary>
        <Log()>
        Friend Function GetPlateAuthorization(ByVal aPlateId As Decimal?) As ObjectAuthorization
            Dim lPlate As RndvPl = Session.Context.RndvPl.FindFast(Session.Context, aPlateId)

            Dim lVo As ObjectAuthorization = New ObjectAuthorization()

            If lPlate Is Nothing Then
                lVo.AuthorizationResult = AuthorizationResult.NoObject
                Return lVo
            End If

            ' Re-reads only AR and ALLOW_MODIFY for the plate's PL and writes them onto the loaded
            ' entity; SingleOrDefault throws if more than one row shares that PL.
            Dim lUsePlate = (From lPl In Session.Context.RndvPl
                             Where lPl.PL = lPlate.PL
                             Select New With {lPl.AR, lPl.ALLOW_MODIFY}).SingleOrDefault()

            If lUsePlate IsNot Nothing Then
                lPlate.AR = lUsePlate.AR
                lPlate.ALLOW_MODIFY = lUsePlate.ALLOW_MODIFY
            End If

            ' The cache test comes after the refresh, so on a hit the refreshed values are not
            ' evaluated again and the earlier result is returned as is; mPlateAllowModify is also
            ' left unchanged on a hit.
            If lPlate IsNot Nothing AndAlso mPlateAuthorizationCache.ContainsKey(lPlate) Then
                Return mPlateAuthorizationCache(lPlate)
            End If

            ' ValidateArguments receives the configuration and the refreshed plate before any
            ' outcome is chosen and before the plate's ALLOW_MODIFY is recorded.
            ValidateArguments(Session.Configuration, lPlate, "Plate")

            ' Recorded before evaluation, so it is updated even when the Case Else branch below
            ' throws.
            mPlateAllowModify = lPlate.ALLOW_MODIFY

            Select Case lPlate.AR
                Case Global.RnD.Common.Enums.AccessRight.Write
                    Select Case lPlate.ALLOW_MODIFY
                        Case AllowModify.Yes
                            lVo.AuthorizationResult = AuthorizationResult.Success
                        Case AllowModify.No
                            If Session.Configuration.IsAllowModifyCheckDisabled Then
                                lVo.AuthorizationResult = AuthorizationResult.Success
                            Else
                                lVo.AuthorizationResult = AuthorizationResult.NotModifiable
                                lVo.AuthorizationResultMessage = String.Format(
                                CustomConstants.Culture,
                                "The '{0}' Plate is not modifiable.",
                                lPlate.PL_VALUE)
                            End If
                        Case AllowModify.InTransition
                            ' InTransition hands the result and message to
                            ' SetInTransitionAuthorisationResult, passing the kind name and
                            ' PL_VALUE for the text.
                            SetInTransitionAuthorisationResult(lVo, "Plate", lPlate.PL_VALUE)
                        Case Else
                            Throw New InvalidOperationException(
                            String.Format(
                                CustomConstants.Culture,
                                "The RndvPl.ALLOW_MODIFY column of the '{0}' Plate has an illegal value: '{1}'",
                                lPlate.PL_VALUE,
                                lPlate.ALLOW_MODIFY.ToString))
                    End Select
                Case Global.RnD.Common.Enums.AccessRight.Read
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lVo.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lVo.AuthorizationResult = AuthorizationResult.ObjectReadOnly
                        lVo.AuthorizationResultMessage = String.Format(
                        CustomConstants.Culture,
                        "The '{0}' Plate is read-only.",
                        lPlate.PL_VALUE)
                    End If
                Case Global.RnD.Common.Enums.AccessRight.NoAccess
                    If Session.Configuration.IsAccessRightCheckDisabled Then
                        lVo.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lVo.AuthorizationResult = AuthorizationResult.NoAccess
                        lVo.AuthorizationResultMessage = String.Format(
                        CustomConstants.Culture,
                        "The user does not have access to the following Plate: '{0}'",
                        lPlate.PL_VALUE)
                    End If
                Case Else 'InFuture
                    ' Same rule as for info fields: any other AR value passes only when SS equals
                    ' 1000000.
                    If lPlate.SS = 1000000 Then
                        lVo.AuthorizationResult = AuthorizationResult.Success
                    Else
                        lVo.AuthorizationResult = AuthorizationResult.NoAccess
                        lVo.AuthorizationResultMessage = String.Format(
                        CustomConstants.Culture,
                        "The user does not have access to the following Plate: '{0}'",
                        lPlate.PL_VALUE)
                    End If
            End Select
            ' Add is reached only after the ContainsKey test failed, so it cannot meet a duplicate
            ' key here; a throw from the Case Else branch leaves nothing cached.
            mPlateAuthorizationCache.Add(lPlate, lVo)
            Return lVo
        End Function

#End Region

#Region "Scheduler Event"

        ''' <summary>
        ''' When the session disables authorization checks, this returns Success at once, touching
        ''' neither the stub nor the cache. Otherwise the outcome depends only on whether the event
        ''' row exists: found gives Success, missing gives NoObject. In both cases the stub receives
        ''' status values and the result is stored under aEvent.
        ''' </summary>
        <Log()>
        Friend Function GetSchedulerEventAuthorization(ByVal aEvent As SchedulerEventStub) As ObjectAuthorization
            Dim lResult As New ObjectAuthorization

            If Me.Session.DisableAuthorizationCheck Then
                Return New ObjectAuthorization() With {.AuthorizationResult = AuthorizationResult.Success}
            End If

            Dim lEvent As RndvSchEv = Session.Context.RndvSchEv.FindFast(Session.Context, aEvent.EventID)

            If lEvent IsNot Nothing Then
                ' Refreshes only AR for the event, using SingleOrDefault on EV, which throws when
                ' several rows share the id.
                Dim lUsePlate = (From lEv In Session.Context.RndvSchEv
                                 Where lEv.EV = aEvent.EventID
                                 Select New With {lEv.AR}).SingleOrDefault()

                If lUsePlate IsNot Nothing Then
                    lEvent.AR = lUsePlate.AR
                End If
            End If


            ' The cache is consulted only when the row exists, so an earlier NoObject entry for
            ' this stub is never returned; the lookup runs again and the entry is overwritten
            ' below.
            If lEvent IsNot Nothing AndAlso mSchedulerEventAuthorizationCache.ContainsKey(aEvent) Then
                Return mSchedulerEventAuthorizationCache(aEvent)
            End If


            If lEvent IsNot Nothing Then
                ' Set to Yes for any found event rather than to the row's ALLOW_MODIFY, while the
                ' stub's AllowModify below takes the row's own value.
                mSchedulerEventAllowModify = AllowModify.Yes

                lResult.AuthorizationResult = AuthorizationResult.Success

                aEvent.Active = lEvent.ACTIVE
                aEvent.AllowModify = lEvent.ALLOW_MODIFY
                aEvent.LifeCycle = lEvent.LC
                aEvent.LifeCycleVersion = lEvent.LC_VERSION
                aEvent.LogHistory = lEvent.LOG_HS
                aEvent.Status = lEvent.SS

            Else
                ' Mirrors the info field branch: the stub takes the configured defaults for
                ' ObjectType.SchedulerEvent and the result carries no message.
                lResult.AuthorizationResult = AuthorizationResult.NoObject

                Dim lDefaults As New RnD.BusinessLayer.EF.Common.ObjectDefaultValues(Session, ObjectType.SchedulerEvent)
                aEvent.Active = lDefaults.Active
                aEvent.AllowModify = lDefaults.AllowModify
                aEvent.LifeCycle = lDefaults.LifeCycle
                aEvent.LifeCycleVersion = lDefaults.LifeCycleVersion
                aEvent.LogHistory = lDefaults.LogHistory
                aEvent.Status = lDefaults.Status

            End If
            ' Indexer assignment rather than Add, so the missing-row case, which skips the cache
            ' test, can store over an existing entry for an equal stub without throwing.
            mSchedulerEventAuthorizationCache(aEvent) = lResult

            Return lResult
        End Function

#End Region

#End Region

#End Region

#Region "CACHE"

        ''' <summary>
        ''' Returns the sample cache itself, so callers read and add to the same dictionary the
        ''' checks use. The setter swaps in the given dictionary, which then uses its own comparer
        ''' instead of the SampleStubComparer the constructor installed.
        ''' </summary>
        Public Property SampleAuthorizationCache As Dictionary(Of SampleStub, ObjectAuthorization)
            Get
                Return mSampleAuthorizationCache
            End Get
            Set(value As Dictionary(Of SampleStub, ObjectAuthorization))
                mSampleAuthorizationCache = value
            End Set
        End Property


#End Region
    End Class
End Namespace
