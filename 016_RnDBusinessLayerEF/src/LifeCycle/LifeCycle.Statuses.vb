' These members of the lifecycle business object read and save the statuses of one lifecycle
' version, held in the session's entity context. GetLifeCycleStatuses builds DTOs by combining
' global status rows with the lifecycle-specific status rows. On save, UpdateLifeCycleStatuses
' normalises diagram positions and, only if the new list differs from the old, passes it to
' SaveLifeCycleStatuses. That method pairs new and old entries by ID and hands each new entry to
' AddOrUpdateLifeCycleStatus. It then deletes the rows of old entries left unpaired, setting an
' audit description before each add, update or remove.
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common
Imports RnD.Common.Attributes
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Utilities
Imports Ninject
Imports System.Data.Entity
Imports RnD.BusinessLayer.EF.Base

Namespace LifeCycle
    Partial Public Class LifeCycle
        Inherits BusinessObject
        Implements RnD.BusinessLayer.Interfaces.LifeCycle.ILifeCycle

#Region "Methods to retrieve data"

        ''' <summary>
        ''' The status a configuration object moves to when a newer version replaces it: the target
        ''' of a manual transition (TR_ONLYMANUAL) from its status in its lifecycle version that
        ''' leads to a status that is not active, a historic one first, then by transition number.
        ''' Nothing when there is none.
        ''' </summary>
        Friend Function GetDeactivatingStatusForConfigurationObject(aObject As Global.RnD.Common.Interfaces.IStatusChangingConfigurationEntity) As Decimal?
            If Not (aObject.LC.HasValue AndAlso aObject.LC_VERSION.HasValue AndAlso aObject.SS.HasValue) Then
                Return Nothing
            End If
            Dim lLc = aObject.LC.Value
            Dim lVersion = aObject.LC_VERSION.Value
            Dim lSs = aObject.SS.Value
            ' Only the lifecycle, version and from-status filter runs in the database. The manual
            ' flag, the status lookup for each transition and the ordering are applied in memory
            ' after ToList.
            Dim lTargets = (From lTr In Session.Context.RndvLcTr
                            Where lTr.LC = lLc AndAlso lTr.VERSION = lVersion AndAlso lTr.SS_FROM = lSs
                            Select lTr).ToList().
                            Where(Function(x) x.TR_ONLYMANUAL = NullableBool.True).
                            Select(Function(x) New With {x.TR_NO, x.SS_TO, .Status = Session.Context.RndvSs.FindFast(Session.Context, x.SS_TO)}).
                            Where(Function(x) x.Status IsNot Nothing AndAlso x.Status.ACTIVE <> NullableBool.True).
                            OrderByDescending(Function(x) x.Status.HISTORIC = NullableBool.True).
                            ThenBy(Function(x) x.TR_NO)
            ' Casting to Decimal? before FirstOrDefault makes an empty result return Nothing
            ' instead of 0.
            Return lTargets.Select(Function(x) CType(x.SS_TO, Decimal?)).FirstOrDefault()
        End Function

        ''' <summary>
        ''' Status IDs that match no status row are skipped, so the result can be shorter than the
        ''' input. It is an in-memory list exposed as IQueryable, so further queries on it do not
        ''' reach the database.
        ''' </summary>
        Friend Function GetLifeCycleStatuses(aLifeCycleId As Decimal, aLifeCycleVersion As Decimal, aStatusIds As IEnumerable(Of Decimal)) As IQueryable(Of LifeCycleStatusDTO)
            Dim lItems As New List(Of LifeCycleStatusDTO)
            For Each lStatus As RndvSs In aStatusIds.Select(Function(lStatusId) Session.Context.RndvSs.FindFast(Session.Context, lStatusId))
                If lStatus IsNot Nothing Then
                    ' The lifecycle-specific row may be absent, in which case the DTO carries only
                    ' the global status fields plus the lifecycle ID and version set below.
                    Dim lLifeCycleStatus As RndvLcSs = Session.Context.RndvLcSs.FindFast(Session.Context, aLifeCycleId, aLifeCycleVersion, lStatus.SS)
                    Dim lItem As New LifeCycleStatusDTO
                    CustomMapper.Map(lStatus, lItem)
                    If lLifeCycleStatus IsNot Nothing Then
                        ' Mapped after the global status, so lifecycle-specific values are layered
                        ' on top of the general ones.
                        CustomMapper.Map(lLifeCycleStatus, lItem)
                    End If

                    lItem.LifeCycleId = aLifeCycleId
                    lItem.LifeCycleVersion = aLifeCycleVersion

                    ' The right checked does not depend on the status, so every item gets the same
                    ' AllowModify value.
                    lItem.AllowModify = If(Session.User.FAR.UserHasFar(FunctionalAccessRights.APPLIC.RND, FunctionalAccessRights.FEATURE.LIFE_CYCLES, FunctionalAccessRights.TOPIC.LIFECYCLE) _
                                           , AllowModify.Yes, AllowModify.No)

                    lItems.Add(lItem)
                End If
            Next

            Return lItems.AsQueryable
        End Function
#End Region

#Region "Methods to save data"
        ''' <summary>
        ''' Shifts the diagram so its top-left status sits at 10,10, then saves only when the new
        ''' list differs from the old one.
        ''' </summary>
        Private Sub UpdateLifeCycleStatuses(aNewLifeCycleStatuses As List(Of LifeCycleStatusDTO), aOldLifeCycleStatuses As List(Of LifeCycleStatusDTO),
                                            aParentId As Decimal?, aParentVersion As Decimal?)

            Dim aMaxY As Decimal?
            Dim aMaxX As Decimal?

            ' Positions are normalised only when every status has both coordinates. One missing
            ' value leaves all positions unchanged.
            If Not (aNewLifeCycleStatuses.Select(Function(p) p.PositionY).Any(Function(Y) IsNothing(Y)) Or
                aNewLifeCycleStatuses.Select(Function(p) p.PositionX).Any(Function(x) IsNothing(x))) Then

                ' Despite their names, aMaxY and aMaxX hold the minimum coordinates.
                Dim LCStatusSetup As Integer = 10
                aMaxY = aNewLifeCycleStatuses.Select(Function(p) p.PositionY).Min
                aMaxX = aNewLifeCycleStatuses.Select(Function(p) p.PositionX).Min
                For i = 0 To aNewLifeCycleStatuses.Count - 1
                    ' Subtracting (min - 10) moves the smallest coordinate to 10. Example: Y
                    ' values 35 and 50 give min 35, each drops by 25, giving 10 and 40.
                    aNewLifeCycleStatuses(i).PositionY -= aMaxY - LCStatusSetup
                    aNewLifeCycleStatuses(i).PositionX -= aMaxX - LCStatusSetup
                Next
            End If

            ' This runs after normalisation, so a pure shift of the whole diagram still counts as
            ' a difference.
            If CompareObjectsUtils.GetObjectComparer.Compare(aNewLifeCycleStatuses, aOldLifeCycleStatuses).Differences.Any Then

                SaveLifeCycleStatuses(aNewLifeCycleStatuses, aOldLifeCycleStatuses, aParentId, aParentVersion)
            End If
        End Sub
        ''' <summary>
        ''' The old collection is changed in place. Entries matched by ID are removed, so whatever
        ''' remains afterwards is treated as deleted.
        ''' </summary>
        Private Sub SaveLifeCycleStatuses(aNewLifeCycleStatuses As ICollection(Of LifeCycleStatusDTO), aOldLifeCycleStatuses As ICollection(Of LifeCycleStatusDTO),
                                          aParentId As Decimal?, aParentVersion As Decimal?)

            For Each lNewStatus In aNewLifeCycleStatuses
                Dim lOldStatus = aOldLifeCycleStatuses.FirstOrDefault(Function(p) p.ID = lNewStatus.ID)
                If lOldStatus IsNot Nothing Then
                    aOldLifeCycleStatuses.Remove(lOldStatus)
                End If
                ' Every new entry is passed on, matched or not. AddOrUpdateLifeCycleStatus decides
                ' between insert, update or nothing.
                AddOrUpdateLifeCycleStatus(lNewStatus, aParentId, aParentVersion)
            Next

            ' Remaining old entries are looked up by parent ID, parent version and status ID.
            ' Those with no database row are skipped.
            For Each lItemFromDatabase In (From lStatus In aOldLifeCycleStatuses Select Session.Context.RndvLcSs.FindFast(Session.Context, aParentId, aParentVersion, lStatus.ID)).Where(Function(lFoundItem) lFoundItem IsNot Nothing)
                Dim lAuditDescriptionMapping = New Dictionary(Of String, Object) From {
                    {"STATUS_NAME", Session.Context.RndvSs.FindFast(Session.Context, lItemFromDatabase.SS).NAME}
                }
                ' The removal audit text, including the status name, is set on the tracked row
                ' before it is removed from the context.
                lItemFromDatabase.WHAT = What.LifeCycleStatusRemoved.GetDescription
                lItemFromDatabase.SetAuditWhatDescription(lItemFromDatabase.WHAT, Session, Nothing, lAuditDescriptionMapping)
                Session.Context.RndvLcSs.RemoveFast(Session.Context, lItemFromDatabase)
            Next
        End Sub
        Private Sub AddOrUpdateLifeCycleStatus(aLifeCycleStatus As LifeCycleStatusDTO, aParentId As Decimal?, aParentVersion As Decimal?)
            ' The DTO is mapped to a detached entity, used for the insert or as the comparison
            ' baseline against the stored row.
            Dim lDTOFromDatabase = CType(CustomMapper.MapDto(aLifeCycleStatus), RndvLcSs)
            Dim lItemFromDatabase As RndvLcSs = Nothing

            lItemFromDatabase = Session.Context.RndvLcSs.FindFast(Session.Context, aParentId, aParentVersion, aLifeCycleStatus.ID)

            If lItemFromDatabase Is Nothing Then
                Dim lAuditDescriptionMapping = New Dictionary(Of String, Object) From {
                    {"STATUS_NAME", Session.Context.RndvSs.FindFast(Session.Context, lDTOFromDatabase.SS).NAME}
                }
                lDTOFromDatabase.WHAT = What.LifeCycleStatusAdded.GetDescription
                lDTOFromDatabase.SetAuditWhatDescription(lDTOFromDatabase.WHAT, Session, Nothing, lAuditDescriptionMapping)
                ' Both parent values must have a value here, since .Value is read when inserting a
                ' new row.
                lDTOFromDatabase.VERSION = aParentVersion.Value
                lDTOFromDatabase.LC = aParentId.Value
                Session.Context.RndvLcSs.AddFast(Session.Context, lDTOFromDatabase)
            Else
                ' An existing row is touched only when the mapped DTO differs from it. The audit
                ' text is set first, then the DTO values are copied onto the tracked row.
                If CompareObjectsUtils.GetObjectComparer.Compare(lDTOFromDatabase, lItemFromDatabase).Differences.Any Then
                    Dim lAuditDescriptionMapping = New Dictionary(Of String, Object) From {
                        {"STATUS_NAME", Session.Context.RndvSs.FindFast(Session.Context, lItemFromDatabase.SS).NAME}
                    }
                    lItemFromDatabase.WHAT = What.LifeCycleStatusUpdated.GetDescription
                    lItemFromDatabase.SetAuditWhatDescription(lItemFromDatabase.WHAT, Session, Nothing, lAuditDescriptionMapping)
                    CustomMapper.Map(aLifeCycleStatus, lItemFromDatabase)
                End If
            End If
        End Sub
        Private Sub UpdateLifeCycleStatusTransitions(aNewLifeCycleStatusTransitions As List(Of StatusTransitionDTO), aOldLifeCycleStatusTransitions As List(Of StatusTransitionDTO),
                                            aParentId As Decimal?, aParentVersion As Decimal?)

            ' Transitions follow the same rule as statuses: nothing is saved unless the comparer
            ' finds a difference between the new and old lists.
            If CompareObjectsUtils.GetObjectComparer.Compare(aNewLifeCycleStatusTransitions, aOldLifeCycleStatusTransitions).Differences.Any Then

                SaveLifeCycleStatusTransitions(aNewLifeCycleStatusTransitions, aOldLifeCycleStatusTransitions, aParentId, aParentVersion)
            End If
        End Sub
#End Region
    End Class
End Namespace
