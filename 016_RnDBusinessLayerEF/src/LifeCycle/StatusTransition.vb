Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.LifeCycle
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.Common.Enums
Imports RnD.Common.Utilities
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace LifeCycle

    ''' <summary>
    ''' Writes one status transition of a life cycle version (RndvLcTr, keyed by life cycle,
    ''' version, from and to status and transition number) with its actions (RndvLcAf).
    ''' </summary>
    Public Class StatusTransition
        Inherits BusinessObject
        Implements IStatusTransition

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        Private Function FindTransition(ByVal aTransition As StatusTransitionDTO) As RndvLcTr
            Return Session.Context.RndvLcTr.FindFast(Session.Context, aTransition.LifeCycleID, aTransition.LifeCycleVersion, aTransition.StatusFrom, aTransition.StatusTo, aTransition.TransitionNumber)
        End Function

        ''' <summary>
        ''' Inserts the transition when its key is new, else writes its columns onto the stored
        ''' one; the actions are then replaced by the DTO's, in sequence order.
        ''' </summary>
        Public Function Save(ByVal aLifeCycleTransition As StatusTransitionDTO) As StatusTransitionDTO Implements IStatusTransition.Save
            Dim lTransition As RndvLcTr = FindTransition(aLifeCycleTransition)
            If lTransition Is Nothing Then
                lTransition = CustomMapper.Map(aLifeCycleTransition, New RndvLcTr)
                lTransition.WHAT = What.TransitionAdded.GetDescription()
                Session.Context.RndvLcTr.AddFast(Session.Context, lTransition)
            Else
                CustomMapper.Map(aLifeCycleTransition, lTransition)
                lTransition.WHAT = What.TransitionUpdated.GetDescription()
            End If

            Dim lActions As IEnumerable(Of TransitionActionDTO) = If(aLifeCycleTransition.Actions, New List(Of TransitionActionDTO))
            UpdateActions(lTransition, lActions.OrderBy(Function(x) x.Sequence).Select(Function(x) x.Action).ToList())
            Return aLifeCycleTransition
        End Function

        ''' <summary>Removes the transition with its actions and authorizations; a missing one is ignored.</summary>
        Public Sub Delete(ByVal aLifeCycleTransition As StatusTransitionDTO) Implements IStatusTransition.Delete
            Dim lTransition As RndvLcTr = FindTransition(aLifeCycleTransition)
            If lTransition Is Nothing Then Return

            UpdateActions(lTransition, New List(Of String))
            Dim lLc = lTransition.LC, lVersion = lTransition.VERSION, lFrom = lTransition.SS_FROM, lTo = lTransition.SS_TO, lNo = lTransition.TR_NO
            For Each lAuthorization In Session.Context.RndvLcFa.Where(Function(x) x.LC = lLc AndAlso x.VERSION = lVersion AndAlso x.SS_FROM = lFrom AndAlso x.SS_TO = lTo AndAlso x.TR_NO = lNo).ToList()
                Session.Context.RndvLcFa.RemoveFast(Session.Context, lAuthorization)
            Next
            lTransition.WHAT = What.LifeCycleTransitionRemoved.GetDescription()
            Session.Context.RndvLcTr.RemoveFast(Session.Context, lTransition)
        End Sub

        ''' <summary>
        ''' Makes the transition's actions the given ones, numbered 1, 2, ... in the given order:
        ''' stored actions whose number or name differs are removed, missing ones added.
        ''' </summary>
        Public Sub UpdateActions(ByVal aLifeCycleTransition As RndvLcTr, ByVal aActions As IEnumerable(Of String)) Implements IStatusTransition.UpdateActions
            Dim lLc = aLifeCycleTransition.LC, lVersion = aLifeCycleTransition.VERSION, lFrom = aLifeCycleTransition.SS_FROM, lTo = aLifeCycleTransition.SS_TO, lNo = aLifeCycleTransition.TR_NO
            Dim lStored = Session.Context.RndvLcAf.Where(Function(x) x.LC = lLc AndAlso x.VERSION = lVersion AndAlso x.SS_FROM = lFrom AndAlso x.SS_TO = lTo AndAlso x.TR_NO = lNo).ToList()
            Dim lWanted = aActions.Select(Function(a, i) New With {.Seq = CDec(i + 1), .Action = a}).ToList()

            For Each lAction In lStored.Where(Function(s) Not lWanted.Any(Function(w) w.Seq = s.SEQ AndAlso w.Action = s.AF)).ToList()
                lAction.WHAT = What.TransitionUpdated.GetDescription()
                Session.Context.RndvLcAf.RemoveFast(Session.Context, lAction)
            Next

            For Each lAction In lWanted.Where(Function(w) Not lStored.Any(Function(s) s.SEQ = w.Seq AndAlso s.AF = w.Action))
                Dim lNew As New RndvLcAf With {.LC = lLc, .VERSION = lVersion, .SS_FROM = lFrom, .SS_TO = lTo, .TR_NO = lNo, .SEQ = lAction.Seq, .AF = lAction.Action}
                lNew.WHAT = What.TransitionUpdated.GetDescription()
                Session.Context.RndvLcAf.AddFast(Session.Context, lNew)
            Next
        End Sub

    End Class
End Namespace
