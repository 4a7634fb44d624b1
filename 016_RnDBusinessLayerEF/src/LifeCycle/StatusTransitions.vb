Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.ExtensionMethods
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.ExtensionMethods
Imports RnD.BusinessLayer.Interfaces.LifeCycle
Imports RnD.BusinessLayer.Interfaces.Model
Imports RnD.BusinessLayer.Interfaces.Model.Interfaces
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace LifeCycle

    ''' <summary>
    ''' Reads the status transitions of life cycles (RndvLcTr), each with the names and styles of its
    ''' statuses (RndvSs) and its actions (RndvLcAf), as queries the caller can still filter.
    ''' </summary>
    Public Class StatusTransitions
        Inherits BusinessObject
        Implements IStatusTransitions

        Friend Sub New(ByVal aSession As ISession(Of RnDConnection))
            MyBase.New(aSession)
        End Sub

        ''' <summary>
        ''' The transitions as DTOs: both statuses' names, the target status's colour, styles and
        ''' class, its approve and reject flags, and the actions in sequence order.
        ''' </summary>
        Private Function ToDtos(ByVal aTransitions As IQueryable(Of RndvLcTr)) As IQueryable(Of StatusTransitionDTO)
            Return From lTr In aTransitions
                   Join lTo In Session.Context.RndvSs On lTr.SS_TO Equals lTo.SS
                   Join lFrom In Session.Context.RndvSs On lTr.SS_FROM Equals lFrom.SS
                   Select New StatusTransitionDTO With {
                       .LifeCycleID = lTr.LC,
                       .LifeCycleVersion = lTr.VERSION,
                       .LifeCycleDescription = lTr.LC_DESC,
                       .StatusFrom = lTr.SS_FROM,
                       .StatusFromName = lFrom.NAME,
                       .StatusTo = lTr.SS_TO,
                       .StatusToName = lTo.NAME,
                       .StatusToColor = lTo.COLOR,
                       .StatusToSsStyle1 = lTo.SS_STYLE1,
                       .StatusToSsStyle2 = lTo.SS_STYLE2,
                       .StatusToClass = lTo.SS_CLASS,
                       .TransitionNumber = lTr.TR_NO,
                       .Condition = lTr.CONDITION,
                       .SignRequired = lTr.SIGN_REQUIRED,
                       .SignOffRequired = lTr.SIGNOFF_REQUIRED,
                       .NotifRequired = lTr.NOTIF_REQUIRED,
                       .CommentRequired = lTr.COMMENT_REQUIRED,
                       .TransitionOnlyManual = lTr.TR_ONLYMANUAL,
                       .StopFurtherEval = lTr.STOP_FURTHER_EVAL,
                       .Approve = lTo.APPROVED,
                       .Reject = lTo.REJECTED,
                       .Actions = lTr.RndvLcAfs.OrderBy(Function(a) a.SEQ).Select(Function(a) New TransitionActionDTO With {.Sequence = a.SEQ, .Action = a.AF})
                   }
        End Function

        ''' <summary>The entities the helper names (serialized DTOs), as StatusModifier resolves them.</summary>
        Private Function GetEntities(ByVal aStatusChangeHelperDto As StatusChangeHelperDTO) As List(Of IStatusChangingEntity)
            Return aStatusChangeHelperDto.Objects.Select(Function(x) $"{x}".Deserialize(Of IDTOWithLifecycle)().GetEntity(Of IStatusChangingEntity)(Session)).ToList()
        End Function

        Public Function GetHeaders() As IQueryable(Of StatusTransitionDTO) Implements IStatusTransitions.GetHeaders
            Return ToDtos(Session.Context.RndvLcTr)
        End Function

        Public Function GetHeaders(ByVal lifeCycleId As Decimal?, Optional ByVal lifeCycleVersion As Decimal = 1) As IQueryable(Of StatusTransitionDTO) Implements IStatusTransitions.GetHeaders
            Return ToDtos(Session.Context.RndvLcTr.Where(Function(x) x.LC = lifeCycleId AndAlso x.VERSION = lifeCycleVersion))
        End Function

        ''' <summary>The transitions leaving status ssFrom in the life cycle version.</summary>
        Public Function GetHeaders(ByVal ssFrom As Decimal?, ByVal lifeCycleId As Decimal?, Optional ByVal lifeCycleVersion As Decimal = 1) As IQueryable(Of StatusTransitionDTO) Implements IStatusTransitions.GetHeaders
            Return ToDtos(Session.Context.RndvLcTr.Where(Function(x) x.SS_FROM = ssFrom AndAlso x.LC = lifeCycleId AndAlso x.VERSION = lifeCycleVersion))
        End Function

        ''' <summary>The transitions leaving the entity's current status in its life cycle version.</summary>
        Public Function GetHeaders(ByVal aEntity As IStatusChangingEntity) As IQueryable(Of StatusTransitionDTO) Implements IStatusTransitions.GetHeaders
            Return GetHeaders(aEntity.SS, aEntity.LC, aEntity.LC_VERSION.GetValueOrDefault(1D))
        End Function

        ''' <summary>
        ''' The transitions every named object can take from its current status, one per target
        ''' status (the first object's).
        ''' </summary>
        Public Function GetHeaders(ByVal aStatusChangeHelperDto As StatusChangeHelperDTO) As IQueryable(Of StatusTransitionDTO) Implements IStatusTransitions.GetHeaders
            Return CommonTransitions(GetEntities(aStatusChangeHelperDto), Function(x) True)
        End Function

        ''' <summary>Like GetHeaders(helper), limited to targets that approve or reject.</summary>
        Public Function GetApproveRejectTransitions(ByVal aStatusChangeHelperDto As StatusChangeHelperDTO) As IQueryable(Of StatusTransitionDTO) Implements IStatusTransitions.GetApproveRejectTransitions
            Return CommonTransitions(GetEntities(aStatusChangeHelperDto), Function(x) x.Approve = NullableBool.True OrElse x.Reject = NullableBool.True)
        End Function

        Private Function CommonTransitions(ByVal aEntities As List(Of IStatusChangingEntity), ByVal aFilter As Func(Of StatusTransitionDTO, Boolean)) As IQueryable(Of StatusTransitionDTO)
            Dim lResult As List(Of StatusTransitionDTO) = Nothing
            For Each lEntity In aEntities
                Dim lTransitions = GetHeaders(lEntity).ToList().Where(aFilter).ToList()
                lResult = If(lResult Is Nothing, lTransitions, lResult.Where(Function(r) lTransitions.Any(Function(t) t.StatusTo = r.StatusTo)).ToList())
            Next
            If lResult Is Nothing Then Return Enumerable.Empty(Of StatusTransitionDTO)().AsQueryable()
            Return lResult.GroupBy(Function(x) x.StatusTo).Select(Function(g) g.First()).AsQueryable()
        End Function

        ''' <summary>The conditions the transitions use, each once.</summary>
        Public Function GetAllStatusTransitionConditions() As IQueryable(Of String) Implements IStatusTransitions.GetAllStatusTransitionConditions
            Return Session.Context.RndvLcTr.Where(Function(x) x.CONDITION IsNot Nothing AndAlso x.CONDITION <> "").Select(Function(x) x.CONDITION).Distinct()
        End Function

        ''' <summary>The condition functions the transitions' authorizations use, each once.</summary>
        Public Function GetAuthorizationFunctions() As IQueryable(Of String) Implements IStatusTransitions.GetAuthorizationFunctions
            Return Session.Context.RndvLcFa.Where(Function(x) x.CF IsNot Nothing AndAlso x.CF <> "").Select(Function(x) x.CF).Distinct()
        End Function

    End Class
End Namespace
