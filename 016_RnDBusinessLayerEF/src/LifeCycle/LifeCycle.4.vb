Imports PostSharp.Aspects
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Utilities
Imports RnD.BusinessLayer.Interfaces.Logging
Imports RnD.BusinessLayer.Interfaces.LifeCycle
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Customizations.Interfaces.Security
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods
Imports RnD.SubstitutionSyntax.Common
Imports RnD.BusinessLayer.Interfaces.Grid
Imports System.Xml.Linq


Namespace LifeCycle
Partial Public Class LifeCycle
    Inherits BusinessObject
    Implements ILifeCycle


    ''' <summary>
    ''' Adds the transition to the lifecycle version or updates the stored one, then syncs its
    ''' actions and authorizations. aParentId and aParentVersion must have values, or .Value throws.
    ''' </summary>
    Private Sub AddOrUpdateLifeCycleStatusTransition(ByVal aLifeCycleStatusTransition As StatusTransitionDTO, ByVal aOldLifeCycleStatusTransition As StatusTransitionDTO, ByVal aParentId As Decimal?, ByVal aParentVersion As Decimal?)
        ' This runs before mapping, so the forced StopFurtherEval is part of the new entity and of
        ' the comparison.
        If aLifeCycleStatusTransition.TransitionOnlyManual = NullableBool.True Then
            aLifeCycleStatusTransition.StopFurtherEval = NullableBool.False
        End If

        Dim aNewEntity As RndvLcTr = CustomMapper.MapDto(aLifeCycleStatusTransition)

        ' A transition is identified by lifecycle, version, from status, to status and transition
        ' number.
        Dim item As RndvLcTr = Session.Context.RndvLcTr.FindFast(Session.Context, aParentId, aParentVersion, aLifeCycleStatusTransition.StatusFrom, aLifeCycleStatusTransition.StatusTo, aLifeCycleStatusTransition.TransitionNumber)

        If item Is Nothing Then

            Dim lc = Session.Context.RndvLc.FindFast(Session.Context, aParentId, aNewEntity.VERSION)
            aNewEntity.StatusFromDef = Session.Context.RndvSs.FindFast(Session.Context, aNewEntity.SS_FROM)
            aNewEntity.StatusToDef = Session.Context.RndvSs.FindFast(Session.Context, aNewEntity.SS_TO)

            aNewEntity.WHAT = What.TransitionAdded.GetDescription()
            aNewEntity.VERSION = aParentVersion.Value
            aNewEntity.LC = aParentId.Value
            ' If no lifecycle is found, LC_DESC is an empty string.
            aNewEntity.LC_DESC = If(lc IsNot Nothing, lc.LC_DESC, String.Empty)

            Session.Context.RndvLcTr.AddFast(Session.Context, aNewEntity)
            StatusTransition.UpdateActions(aNewEntity, aLifeCycleStatusTransition.Actions.OrderBy(Function(x) x.Sequence).Select(Function(x) x.Action))
        Else
            ' WHAT is marked updated only when the comparer finds a difference. Actions are synced
            ' either way.
            If CompareObjectsUtils.GetObjectComparer(Nothing).Compare(aNewEntity, item).Differences.Any Then
                CustomMapper.Map(aLifeCycleStatusTransition, item)
                item.WHAT = What.TransitionUpdated.GetDescription()
            End If
            StatusTransition.UpdateActions(item, aLifeCycleStatusTransition.Actions.OrderBy(Function(x) x.Sequence).Select(Function(x) x.Action))

        End If


        ' A missing authorization list, or a missing old transition, counts as an empty list.
        SaveTransitionAuthorizations(If(aLifeCycleStatusTransition.Authorizations IsNot Nothing, aLifeCycleStatusTransition.Authorizations.ToList(), New List(Of TransitionAuthorizationDTO)), If(aOldLifeCycleStatusTransition IsNot Nothing AndAlso aOldLifeCycleStatusTransition.Authorizations IsNot Nothing, aOldLifeCycleStatusTransition.Authorizations.ToList(), New List(Of TransitionAuthorizationDTO)), aParentId.Value, aParentVersion.Value)
    End Sub

End Class
End Namespace
