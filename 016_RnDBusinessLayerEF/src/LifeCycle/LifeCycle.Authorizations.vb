' Brings the stored transition authorizations of one life cycle version in line with an edited
' list, using the previous list to find what was dropped. SaveTransitionAuthorizations pairs each
' new entry with its old one by AuthorizationId and takes the match out of the old list, so
' whatever is left there afterwards is deleted. Each new entry is looked up by its full key,
' inserted if missing (with audit text for the condition and automatic types), and then its user
' or user-profile assignments are synced. SaveUserAuthorizations repeats the same diff for user
' links and records each assignment and revocation through AddHistoryEntityForUserAssignment. The
' old lists passed in are emptied of matches as a side effect, so callers must not reuse them
' afterwards.
Imports System.Data.Entity
Imports RnD.Common
Imports RnD.Common.ComponentModel
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.LifeCycle
Imports RnD.BusinessLayer.Interfaces.Model

Namespace LifeCycle
Partial Public Class LifeCycle
    Inherits BusinessObject
    Implements ILifeCycle

    ''' <summary>
    ''' Example: old ids {1,2,3} and new ids {2,3,4} leave {1} in aOldTransitionAuthorizations after
    ''' the first loop, so only entry 1's row is removed. Entry 4 is inserted if its key is not yet
    ''' stored, and entries 2 and 3 are reused as they are.
    ''' </summary>
    Private Sub SaveTransitionAuthorizations(aNewTransitionAuthorizations As List(Of TransitionAuthorizationDTO), aOldTransitionAuthorizations As List(Of TransitionAuthorizationDTO), aLifeCycle As Decimal, aLifeCycleVersion As Decimal)
        For Each lAuthorization As TransitionAuthorizationDTO In aNewTransitionAuthorizations
            ' Извлечь из старого списка авторизаций старый вариант новой
            Dim lOldAuthorization As TransitionAuthorizationDTO = aOldTransitionAuthorizations.FirstOrDefault(Function(a) lAuthorization.AuthorizationId = a.AuthorizationId)
            ' Removing the match is what turns aOldTransitionAuthorizations into the list of
            ' deletions handled by the second loop.
            If lOldAuthorization IsNot Nothing Then
                aOldTransitionAuthorizations.Remove(lOldAuthorization)
            End If

            ' The row is found by the key life cycle, version, from-status, to-status, transition
            ' number and type, not by AuthorizationId, so an entry with a new id but an existing
            ' key reuses the stored row.
            Dim lAuthorizationItemFromDatabase As RndvLcFa = Session.Context.RndvLcFa.FindFast(Session.Context, aLifeCycle, aLifeCycleVersion, lAuthorization.StatusFrom,
                                                                                                lAuthorization.StatusTo, lAuthorization.TransitionNumber, lAuthorization.AuthorizationType)
            If lAuthorizationItemFromDatabase Is Nothing Then
                ' Добавить авторизацию транзишена, если ее нет в БД.
                lAuthorizationItemFromDatabase = New RndvLcFa With {
                    .LC = aLifeCycle,
                    .VERSION = aLifeCycleVersion,
                    .SS_FROM = lAuthorization.StatusFrom,
                    .SS_TO = lAuthorization.StatusTo,
                    .TR_NO = lAuthorization.TransitionNumber,
                    .LCFA_TP = lAuthorization.AuthorizationType
                }
                ' Type -3 carries a condition, which is copied into CF and audited as
                ' TransitionConditionAdded with both status names and the condition text.
                If lAuthorization.AuthorizationType = -3D Then
                    ' Функциональная авторизация.
                    lAuthorizationItemFromDatabase.CF = lAuthorization.Condition

                    Dim lDictionary = New Dictionary(Of String, Object)
                    ' Both statuses must exist, because their NAME is read directly for the audit
                    ' dictionary.
                    Dim lStatusFrom As RndvSs = Session.Context.RndvSs.FindFast(Session.Context, lAuthorization.StatusFrom)
                    Dim lStatusTo As RndvSs = Session.Context.RndvSs.FindFast(Session.Context, lAuthorization.StatusTo)
                    lDictionary.Add("STATUS_FROM", lStatusFrom.NAME)
                    lDictionary.Add("STATUS_TO", lStatusTo.NAME)
                    lDictionary.Add("FUNCTIONAL_AUTHORIZATION", lAuthorization.Condition)

                    ' WHAT must be set before SetAuditWhatDescription, which receives it together
                    ' with the placeholder dictionary.
                    lAuthorizationItemFromDatabase.WHAT = What.TransitionConditionAdded.GetDescription
                    lAuthorizationItemFromDatabase.SetAuditWhatDescription(lAuthorizationItemFromDatabase.WHAT, Session, Nothing, lDictionary)
                End If
                ' Type -2 is audited as TransitionBecameAutomatic with ANY set to "True"; its
                ' removal in the second loop writes the same event with "False".
                If lAuthorization.AuthorizationType = -2D Then ' Для какого статуса работает ли данный транзишен
                    Dim lDictionary = New Dictionary(Of String, Object)
                    Dim lStatusFrom As RndvSs = Session.Context.RndvSs.FindFast(Session.Context, lAuthorization.StatusFrom)
                    Dim lStatusTo As RndvSs = Session.Context.RndvSs.FindFast(Session.Context, lAuthorization.StatusTo)
                    lDictionary.Add("ANY", "True")
                    lDictionary.Add("STATUS_FROM", lStatusFrom.NAME)
                    lDictionary.Add("STATUS_TO", lStatusTo.NAME)

                    lAuthorizationItemFromDatabase.WHAT = What.TransitionBecameAutomatic.GetDescription
                    lAuthorizationItemFromDatabase.SetAuditWhatDescription(lAuthorizationItemFromDatabase.WHAT, Session, Nothing, lDictionary)
                End If
                If lAuthorization.AuthorizationType = StatusModifier.UserSpecifier OrElse lAuthorization.AuthorizationType = StatusModifier.UserProfileSpecifier Then
                    lAuthorizationItemFromDatabase.LCFA_ID = SequenceGenerator.GetSequence(Of RndvLcFa)()
                End If
                Session.Context.RndvLcFa.AddFast(Session.Context, lAuthorizationItemFromDatabase)
            Else    ' Если запись уже есть в базе
                ' Если добавляется функциональная авторизация в режиме редактирования записи в БД.
                If lAuthorization.AuthorizationType = -3D Then
                    ' For an existing row of type -3 the condition is overwritten and
                    ' TransitionConditionChanged is audited on every save, whether or not the text
                    ' differs.
                    lAuthorizationItemFromDatabase.CF = lAuthorization.Condition

                    Dim lDictionary = New Dictionary(Of String, Object)
                    lDictionary.Add("FUNCTIONAL_AUTHORIZATION", lAuthorization.Condition)

                    lAuthorizationItemFromDatabase.WHAT = What.TransitionConditionChanged.GetDescription
                    lAuthorizationItemFromDatabase.SetAuditWhatDescription(lAuthorizationItemFromDatabase.WHAT, Session, Nothing, lDictionary)
                End If
            End If

            ' This runs for both new and existing rows. LCFA_ID therefore comes either from the
            ' sequence above or from the stored row.
            If lAuthorization.AuthorizationType = StatusModifier.UserSpecifier Then 'Авторизация по пользователям.
                ' ToList gives a separate list, so SaveUserAuthorizations can remove matches
                ' without touching the DTO's own collection. A null collection counts as empty,
                ' which revokes every old user.
                Dim lNewAuthorizationUsers As List(Of UserIdentificationDTO) = If(lAuthorization.Users IsNot Nothing, lAuthorization.Users.ToList(), New List(Of UserIdentificationDTO))
                Dim lOldAuthorizationUsers As List(Of UserIdentificationDTO) = If(lOldAuthorization IsNot Nothing AndAlso lOldAuthorization.Users IsNot Nothing, lOldAuthorization.Users.ToList(), New List(Of UserIdentificationDTO))
                SaveUserAuthorizations(lNewAuthorizationUsers, lOldAuthorizationUsers, CDec(lAuthorizationItemFromDatabase.LCFA_ID), aLifeCycle, aLifeCycleVersion, lAuthorization)
            End If
            ' Same handling as for users, applied to user profiles.
            If lAuthorization.AuthorizationType = StatusModifier.UserProfileSpecifier Then 'Авторизация по группам.
                Dim lNewAuthorizationUserProfiles As List(Of UserProfileIdentificationDTO) = If(lAuthorization.UserProfiles IsNot Nothing, lAuthorization.UserProfiles.ToList(), New List(Of UserProfileIdentificationDTO))
                Dim lOldAuthorizationUserProfiles As List(Of UserProfileIdentificationDTO) = If(lOldAuthorization IsNot Nothing AndAlso lOldAuthorization.UserProfiles IsNot Nothing, lOldAuthorization.UserProfiles.ToList(), New List(Of UserProfileIdentificationDTO))
                SaveUserProfileAuthorizations(lNewAuthorizationUserProfiles, lOldAuthorizationUserProfiles, CDec(lAuthorizationItemFromDatabase.LCFA_ID), aLifeCycle, aLifeCycleVersion, lAuthorization)
            End If
        Next

        ' Удаление тех авторизаций, которые были в БД, но не нашлось соответствие в списке изменений, хранящихся в переменной aNewTransitionAuthorizations
        For Each lItemFromDatabase As RndvLcFa In From lAuthorization In aOldTransitionAuthorizations
                                                   Select lFoundItem = Session.Context.RndvLcFa.FindFast(Session.Context, aLifeCycle, aLifeCycleVersion, lAuthorization.StatusFrom,
                                                                                            lAuthorization.StatusTo, lAuthorization.TransitionNumber, lAuthorization.AuthorizationType)
                                                   Where lFoundItem IsNot Nothing
            ' Child user and profile links are cleared before the parent authorization row is
            ' removed.
            RemoveUserAndUserProfileAuthorizations(lItemFromDatabase)
            ' Only type -2 writes an audit on removal. Other types are removed without one here.
            If lItemFromDatabase.LCFA_TP = -2D Then
                Dim lDictionary = New Dictionary(Of String, Object)
                Dim lStatusFrom As RndvSs = Session.Context.RndvSs.FindFast(Session.Context, lItemFromDatabase.SS_FROM)
                Dim lStatusTo As RndvSs = Session.Context.RndvSs.FindFast(Session.Context, lItemFromDatabase.SS_TO)
                lDictionary.Add("ANY", "False")
                lDictionary.Add("STATUS_FROM", lStatusFrom.NAME)
                lDictionary.Add("STATUS_TO", lStatusTo.NAME)

                lItemFromDatabase.WHAT = What.TransitionBecameAutomatic.GetDescription
                lItemFromDatabase.SetAuditWhatDescription(lItemFromDatabase.WHAT, Session, Nothing, lDictionary)
            End If
            ' Old entries whose key is no longer stored were dropped by the Where clause above, so
            ' this only removes rows that exist.
            Session.Context.RndvLcFa.RemoveFast(Session.Context, lItemFromDatabase)

        Next
    End Sub

    ''' <summary>
    ''' The history text comes from the HistoryStrings resource keyed by aWhat. aWhat must be a key
    ''' in that resource, because GetString returns Nothing for an unknown key and the Replace chain
    ''' would then fail. The user must exist, since USERNAME is read directly.
    ''' </summary>
    Private Sub AddHistoryEntityForUserAssignment(aLifeCycle As Decimal, aLifeCycleVersion As Decimal, aUserId As Decimal, aAuthotizationId As Decimal, aWhat As String, aAuthorization As TransitionAuthorizationDTO)
        Dim lUserLogin As String = Session.Context.RndvUs.FindFast(Session.Context, aUserId).USERNAME
        Dim lStatusFromName = Session.Context.RndvSs.FindFast(Session.Context, aAuthorization.StatusFrom).NAME
        Dim lStatusToName = Session.Context.RndvSs.FindFast(Session.Context, aAuthorization.StatusTo).NAME
        ' WHO, LOGDATE, EV_SEQ and TR_SEQ come from the current session, so all rows written in
        ' one save share the same date and transaction id.
        Session.Context.RndvLcHs.Add(New RndvLcHs With {
                                     .LC = aLifeCycle,
                                     .VERSION = aLifeCycleVersion,
                                     .WHO = Session.User.UserId,
                                     .WHO_DESCRIPTION = Session.UserContact.FullName,
                                     .WHAT = aWhat,
                                    .WHAT_DESCRIPTION = My.Resources.HistoryStrings.ResourceManager.GetString(aWhat).Replace("%TR_NO%", aAuthorization.TransitionNumber.ToString).Replace("%US%", lUserLogin).Replace("%SS_FROM%", lStatusFromName).Replace("%SS_TO%", lStatusToName),
                    .LOGDATE = Session.InstantiationDate,
                    .WHY = Nothing,
                    .EV_SEQ = Session.EventTree.GetEventSequence(),
                    .TR_SEQ = Session.TransactionId,
                    .DETAILS = Nothing
                })
    End Sub

    ''' <summary>
    ''' Same as AddHistoryEntityForUserAssignment, but the profile is found by id and version, and
    ''' its DESCRIPTION replaces the %UP% placeholder.
    ''' </summary>
    Private Sub AddHistoryEntityForUserProfileAssignment(aLifeCycle As Decimal, aLifeCycleVersion As Decimal, aUserProfileId As Decimal, aUserProfileVersion As Decimal,
                                                         aAuthotizationId As Decimal, aWhat As String, aAuthorization As TransitionAuthorizationDTO)
        Dim lUserProfileName As String = Session.Context.RndvUp.FindFast(Session.Context, aUserProfileId, aUserProfileVersion).DESCRIPTION
        Dim lStatusFromName = Session.Context.RndvSs.FindFast(Session.Context, aAuthorization.StatusFrom).NAME
        Dim lStatusToName = Session.Context.RndvSs.FindFast(Session.Context, aAuthorization.StatusTo).NAME
        Session.Context.RndvLcHs.Add(New RndvLcHs With {
                                .LC = aLifeCycle,
                                .VERSION = aLifeCycleVersion,
                                .WHO = Session.User.UserId,
                                .WHO_DESCRIPTION = Session.UserContact.FullName,
                                .WHAT = aWhat,
                                .WHAT_DESCRIPTION = My.Resources.HistoryStrings.ResourceManager.GetString(aWhat).Replace("%TR_NO%", aAuthorization.TransitionNumber.ToString).Replace("%UP%", lUserProfileName).Replace("%SS_FROM%", lStatusFromName).Replace("%SS_TO%", lStatusToName),
                                .LOGDATE = Session.InstantiationDate,
                                .WHY = Nothing,
                                .EV_SEQ = Session.EventTree.GetEventSequence(),
                                .TR_SEQ = Session.TransactionId,
                                .DETAILS = Nothing
                            })

    End Sub

    ''' <summary>
    ''' Links a user to an authorization row only when that link is missing. Links that already
    ''' exist are left untouched, and old users absent from the new list are revoked. Example: old
    ''' users {A,B} and new users {B,C} add C, keep B and revoke A.
    ''' </summary>
    Private Sub SaveUserAuthorizations(aNewUserAuthorizations As List(Of UserIdentificationDTO), aOldUserAuthorizations As List(Of UserIdentificationDTO), aAuthorizationId As Decimal, aLifeCycle As Decimal, aLifeCycleVersion As Decimal, aAuthorization As TransitionAuthorizationDTO)
        For Each lUser As UserIdentificationDTO In aNewUserAuthorizations
            ' Matching is by user ID. A matched user is taken out of the old list so that it is
            ' not revoked below.
            Dim lOldAuthorizationForUser As UserIdentificationDTO = aOldUserAuthorizations.FirstOrDefault(Function(u) u.ID = lUser.ID)
            If lOldAuthorizationForUser IsNot Nothing Then
                aOldUserAuthorizations.Remove(lOldAuthorizationForUser)
            End If
            Dim lUserItemFromDatabase As RndvLcFaUs = Session.Context.RndvLcFaUs.FindFast(Session.Context, aAuthorizationId, lUser.ID)
            If lUserItemFromDatabase Is Nothing Then    'Если в БД нет связки.
                lUserItemFromDatabase = New RndvLcFaUs With {
                   .LCFA_ID = aAuthorizationId,
                   .US = lUser.ID
               }
                ' The history row is queued before the link is added; both are saved together with
                ' the context.
                AddHistoryEntityForUserAssignment(aLifeCycle, aLifeCycleVersion, lUser.ID, aAuthorizationId, What.UserAssignedToAuthorization.GetDescription, aAuthorization)
                Session.Context.RndvLcFaUs.AddFast(Session.Context, lUserItemFromDatabase)
            End If
        Next

        ' Связки, которые есть в БД.
        For Each lItemFromDatabase As RndvLcFaUs In From lUser In aOldUserAuthorizations Select lFoundItem = Session.Context.RndvLcFaUs.FindFast(Session.Context, aAuthorizationId, lUser.ID) Where lFoundItem IsNot Nothing
            ' The user id is read from the link's RndvUs navigation rather than from the DTO, so
            ' that related user must be loadable.
            AddHistoryEntityForUserAssignment(aLifeCycle, aLifeCycleVersion, lItemFromDatabase.RndvUs.US, aAuthorizationId, What.UserRevokedFromAuthorization.GetDescription, aAuthorization)
            Session.Context.RndvLcFaUs.RemoveFast(Session.Context, lItemFromDatabase)
        Next

    End Sub

End Class
End Namespace
