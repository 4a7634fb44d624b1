' Looks up the active user record for a user name, and finds the lifecycle transitions that lead
' an entity from its current status to a target status, each paired with its functional access
' rights. The user lookup tries entities already loaded into the context before querying the
' database. The transition lookup goes through the session cache, then filters the result by
' target status and, optionally, by the manual-only flag.
Imports System.Data.Entity
Imports System.Web.UI.WebControls
Imports RnD.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports RnD.Model.EF
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Common
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.Model.EF.Id
Imports RnD.Messages.Client
Imports RnD.BusinessLayer.EF.Cache

Namespace Common

Partial Public Class StatusModifier
    Inherits BusinessObject
    Implements IStatusModifier

    Private Function GetActiveUser(aUsername As String) As RndvUs
        ' The stored name is upper-cased but aUsername is compared unchanged, so a mixed-case
        ' argument misses here and falls through to the database query.
        Dim retVal As RndvUs =
            Session.Context.RndvUs.Local.FirstOrDefault(Function(x) x.USERNAME.ToUpper() = aUsername AndAlso x.ACTIVE = NullableBool.True)
        If retVal Is Nothing Then
            ' Normalising before the query makes the comparison case-insensitive; Nothing is
            ' returned when no active user matches.
            aUsername = aUsername.ToUpperInvariant()
            retVal = Session.Context.RndvUs.FirstOrDefault(Function(x) x.USERNAME.ToUpper() = aUsername AndAlso
                                                                       x.ACTIVE = NullableBool.True)
        End If
        Return retVal
    End Function

    Private Function GetTransitions(aTargetedStatus As Decimal, aEntity As IEntityWithLifecycle, Optional aOnlyManualTransitions As Boolean = False, Optional aExceptionToBeThrown As Boolean = True) As List(Of Transition)
        ' Transition rows are group-joined to their access-right rows on all five key columns, and
        ' the cache is given a predicate that picks the entity's lifecycle transitions starting at
        ' its current status.
        Dim retVal = CType(Session, IBusinessLayerSession).Cache.GetLcTrWithFars(aEntity, ( _
            From LcTr In Session.Context.RndvLcTr _
            Group Join LcFa In Session.Context.RndvLcFa On New With {Key LcTr.LC, Key LcTr.VERSION, Key LcTr.SS_FROM, Key LcTr.SS_TO, Key LcTr.TR_NO} Equals New With {Key LcFa.LC, Key LcFa.VERSION, Key LcFa.SS_FROM, Key LcFa.SS_TO, Key LcFa.TR_NO} _
                Into FARs = Group), "TR",
            Function(entity, template) Function(x) x.LcTr.LC = entity.LC AndAlso x.LcTr.SS_FROM = entity.SS,
            Function(i) New Transition() With {.FunctionalAccessRights = i.FARs, .RndvLcTr = i.LcTr}) _
            .Where(Function(i) i.RndvLcTr.SS_TO = aTargetedStatus AndAlso (Not aOnlyManualTransitions OrElse i.RndvLcTr.TR_ONLYMANUAL = NullableBool.True)).ToList()
        If retVal.Count = 0 Then
            ' When False, an empty list is logged at Info level and returned, so callers must
            ' handle Count = 0.
            If aExceptionToBeThrown Then
                Throw New BusinessException(GetTranslatedException("NoTransitionDefined"))
            Else
                ' With lifecycle 3, status 1 and target 2, this gives "There are no transitions
                ' defined in lifecycle 3 from status 1 to status 2."
                Dim msgLogger = String.Format("There are no transitions defined {0}.", String.Join(", ",
                {String.Format("in lifecycle {0} from status {1} to status {2}", aEntity.LC, aEntity.SS, aTargetedStatus)}))
                sLogger.Info(msgLogger)
            End If

        End If
        Return retVal
    End Function

End Class
End Namespace
