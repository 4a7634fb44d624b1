' Handles two jobs for the life-cycle business object: keeping a transition authorization's
' user-profile links in step with an edited list, and creating a new version of a life cycle.
' CreateNewVersion loads the full DTO and gives it the next free version. It inserts that version,
' then replays statuses, transitions and types against empty "old" lists, so each one is added
' under the new version. It copies language rows only when the new version number is more than one
' above the source version. The helper objects below are created lazily on first use and share the
' instance's Session.
Option Strict On

Imports RnD.BusinessLayer.Interfaces.LifeCycle
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Model.EF
Imports RnD.Common.Enums
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base
Imports System.Linq.Expressions
Imports PostSharp
Imports RnD.BusinessLayer.EF.Statistics
Imports System.ComponentModel
Imports KellermanSoftware.CompareNetObjects
Imports RnD.AntlrFormulaParser.Common.Model
Imports RnD.AntlrFormulaParser
Imports RnD.BusinessLayer.EF.Common
Imports System.Web
Imports RnD.BusinessLayer.EF.Attributes
Imports RnD.BusinessLayer.EF.LifeCycle
Imports RnD.BusinessLayer.EF.Authorization
Imports RnD.BusinessLayer.Interfaces
Imports LorriVio.Logger
Imports RnD.Common.Lock

Namespace LifeCycle

''' <summary>
''' Class that represent BusinessObject LifeCycle
''' </summary>
''' <remarks></remarks>
Partial Public Class LifeCycle
    Inherits BusinessObject
    Implements ILifeCycle

    ''' <summary>
    ''' Works as a diff. Each new entry removes its ID/Version match from aOldUserAuthorizations,
    ''' which changes the caller's list. Whatever remains after the first loop was dropped and gets
    ''' unassigned. FirstOrDefault removes only one match per new entry, so a duplicated old entry
    ''' can survive to the second loop.
    ''' </summary>
    Private Sub SaveUserProfileAuthorizations(ByVal aNewUserAuthorizations As List(Of UserProfileIdentificationDTO), ByVal aOldUserAuthorizations As List(Of UserProfileIdentificationDTO),
                                            ByVal aAuthorizationId As Decimal, ByVal aLifeCycle As Decimal, ByVal aLifeCycleVersion As Decimal, ByVal aAuthorization As TransitionAuthorizationDTO)
        For Each lUserAuthorization In aNewUserAuthorizations
            Dim lItem = aOldUserAuthorizations.FirstOrDefault(Function(x) x.ID = lUserAuthorization.ID AndAlso x.Version = lUserAuthorization.Version)
            If lItem IsNot Nothing Then
                aOldUserAuthorizations.Remove(lItem)
            End If

            ' An existing link row means no change. Only missing rows are added, and each added
            ' row gets a UserProfileAdded history entry.
            Dim lRecord = Session.Context.RndvLcFaUp.FindFast(Session.Context, aAuthorizationId, lUserAuthorization.ID, lUserAuthorization.Version)
            If lRecord Is Nothing Then
                lRecord = New RndvLcFaUp With {.LCFA_ID = aAuthorizationId, .UP = lUserAuthorization.ID, .UP_VERSION = lUserAuthorization.Version}
                AddHistoryEntityForUserProfileAssignment(aLifeCycle, aLifeCycleVersion, lUserAuthorization.ID, lUserAuthorization.Version, aAuthorizationId, What.UserProfileAdded.GetDescription, aAuthorization)
                Session.Context.RndvLcFaUp.AddFast(Session.Context, lRecord)
            End If
        Next

        ' Only leftovers that still have a database row are processed; the Where skips entries
        ' that were never stored. The history entry takes the profile ID and version from the
        ' row's RndvUp navigation, not from the DTO.
        For Each lDBItem In (From x In aOldUserAuthorizations
                             Select lItemFromDatabase = Session.Context.RndvLcFaUp.FindFast(Session.Context, aAuthorizationId, x.ID, x.Version)
                             Where lItemFromDatabase IsNot Nothing)
            AddHistoryEntityForUserProfileAssignment(aLifeCycle, aLifeCycleVersion, lDBItem.RndvUp.UP, lDBItem.RndvUp.VERSION, aAuthorizationId, What.UserProfileUnAssigned.GetDescription, aAuthorization)
            Session.Context.RndvLcFaUp.RemoveFast(Session.Context, lDBItem)
        Next
    End Sub

    ''' <summary>
    ''' Deletes every user link or user-profile link of the authorization, depending on LCFA_TP; any
    ''' other type deletes nothing. LCFA_ID must have a value, because .Value is read. ToList
    ''' materializes the rows before any are removed, so the query is not enumerated while the set
    ''' changes.
    ''' </summary>
    Private Sub RemoveUserAndUserProfileAuthorizations(ByVal aFa As RndvLcFa)
        If aFa.LCFA_TP = StatusModifier.UserSpecifier Then
            For Each lItem In Session.Context.RndvLcFaUs.Where(Function(faus) faus.LCFA_ID = aFa.LCFA_ID.Value).ToList
                Session.Context.RndvLcFaUs.RemoveFast(Session.Context, lItem)
            Next
        End If

        If aFa.LCFA_TP = StatusModifier.UserProfileSpecifier Then
            For Each lItemFromDatabase In Session.Context.RndvLcFaUp.Where(Function(faup) faup.LCFA_ID = aFa.LCFA_ID.Value).ToList
                Session.Context.RndvLcFaUp.RemoveFast(Session.Context, lItemFromDatabase)

            Next
        End If
    End Sub

    ''' <inheritdocs/>
    Friend Overloads Function CreateNewVersion(ByVal aId As Decimal?, ByVal aVersion As Decimal?) As LifeCycleFullDTO Implements ILifeCycle.CreateNewVersion
        ' aId and aVersion must both have values. A missing life cycle raises the translated
        ' GetLifeCycle exception.
        Dim lDTO = Me.GetFull(aId.Value, aVersion.Value)
        If lDTO Is Nothing Then Throw New Exception(GetTranslatedException("GetLifeCycle"))

        ' The copy starts with no validity period of its own.
        lDTO.EffectiveFrom = Nothing
        lDTO.EffectiveTill = Nothing

        ' The source version is kept so InsertLifeCycle can record it as the historical parent of
        ' the new version.
        Dim lLifeCycleTypeCompositeObjectHistoricalParentVersion = lDTO.Version
        lDTO.Version = VersionValidator.GetNextPossibleVersion(Of RndvLc)(aId.Value)
        Dim lLifeCycleVersion = lDTO.Version

        ' A next version below 2 is rejected with the GetMaxVersionLifeCycle exception before
        ' anything is inserted.
        If lLifeCycleVersion < 2 Then Throw New Exception(GetTranslatedException("GetMaxVersionLifeCycle"))

        Me.InsertLifeCycle(lDTO, lLifeCycleTypeCompositeObjectHistoricalParentVersion, Nothing)

        Session.Context.RndvLc.FindFast(Session.Context, lDTO.ID, lDTO.Version)

        ' Passing empty old lists makes the update methods treat every status, transition and type
        ' of the copy as new for the new ID/Version.
        UpdateLifeCycleStatuses(lDTO.Statuses.ToList, New List(Of LifeCycleStatusDTO), lDTO.ID, lDTO.Version)

        UpdateLifeCycleStatusTransitions(lDTO.StatusTransitions, New List(Of StatusTransitionDTO), lDTO.ID, lDTO.Version)

        UpdateLifeCycleTypes(lDTO.LifeCycleTypes.ToList(), New List(Of LifeCycleTypeDTO), lDTO.ID, lDTO.Version)

        ' Example: copying version 3 when the next possible version is 5 gives 5 - 3 = 2, so
        ' version 3's language rows are copied to version 5. If the next version is 4, the
        ' difference is 1 and nothing is copied here.
        If lDTO.Version - aVersion > 1 Then
            AddTranslationsToStandardProperties(aId, aVersion, lDTO.Version)
        End If

        Return lDTO
    End Function

    ''' <summary>
    ''' Duplicates each language row of the parent version under aCurrentVersion, keeping LC,
    ''' LANG_ID, NAME and DESCRIPTION. All three arguments must have values.
    ''' </summary>
    Private Sub AddTranslationsToStandardProperties(ByVal aParentID As Decimal?, ByVal aParentVersion As Decimal?, ByVal aCurrentVersion As Decimal?)
        Dim lMergedLifeCycleLanguagesQuery = From x In Session.Context.RndvLcLang
                                            Where x.LC = aParentID.Value AndAlso
                                                x.VERSION = aParentVersion.Value
                                            Select x
        ' kopirati jezike
        For Each lLifeCycleLanguage In lMergedLifeCycleLanguagesQuery
            Dim lRndvLcLang = New RndvLcLang With {.LC = lLifeCycleLanguage.LC, .VERSION = aCurrentVersion.Value, .LANG_ID = lLifeCycleLanguage.LANG_ID, .NAME = lLifeCycleLanguage.NAME, .DESCRIPTION = lLifeCycleLanguage.DESCRIPTION}
            ' Uses the plain Add, unlike the FindFast/AddFast helpers used elsewhere in this
            ' class.
            Session.Context.RndvLcLang.Add(lRndvLcLang)
        Next
    End Sub

    ''' <summary>
    ''' Returns StatusTransitions
    ''' </summary>
    ''' <remarks></remarks>
    Private mLifeCycleStatusTransitions As StatusTransitions
    ''' <summary>
    ''' Created once per LifeCycle instance and then reused, bound to the same Session as the
    ''' caller.
    ''' </summary>
    Private ReadOnly Property StatusTransitions() As StatusTransitions
        Get
            If mLifeCycleStatusTransitions Is Nothing Then mLifeCycleStatusTransitions = New StatusTransitions(Session)
            Return mLifeCycleStatusTransitions
        End Get
    End Property

    ''' <summary>
    ''' Returns StatusTransition
    ''' </summary>
    ''' <remarks></remarks>
    Private mLifeCycleStatusTransition As StatusTransition
    ''' <summary>
    ''' Same lazy, per-instance caching as StatusTransitions.
    ''' </summary>
    Private ReadOnly Property StatusTransition() As StatusTransition
        Get
            If mLifeCycleStatusTransition Is Nothing Then mLifeCycleStatusTransition = New StatusTransition(Session)
            Return mLifeCycleStatusTransition
        End Get
    End Property

    Private mLifeCycleStatuses As Statuses
    ''' <summary>
    ''' Same lazy, per-instance caching, sharing this object's Session.
    ''' </summary>
    Private ReadOnly Property Statuses() As Statuses
        Get
            If mLifeCycleStatuses Is Nothing Then mLifeCycleStatuses = New Statuses(Session)
            Return mLifeCycleStatuses
        End Get
    End Property

    ''' <summary>
    ''' Looks up a defined status by its single key through FindFast on the session context.
    ''' </summary>
    Private Function GetFromDatabaseDefinedStatus(ByVal aStatusId As Decimal) As RndvSs
        Return Session.Context.RndvSs.FindFast(Session.Context, aStatusId)
    End Function

End Class

End Namespace
