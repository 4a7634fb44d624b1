' Finds the lifecycle transitions an entity may take from its current status to a requested
' status. GetNextTransitions pairs each transition row with its functional access rights and
' passes that query to the session cache, together with a where-builder for all transitions or for
' manual ones only. It then keeps the results whose target status matches the request. The shared
' builders assemble the filter as an expression tree over the query's row type, so it also works
' on the anonymous rows produced by the group join.
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.Interfaces.Common
Imports RnD.Common.Enums
Imports RnD.Common.Exceptions
Imports RnD.Common.Interfaces
Imports System.Linq.Expressions

Namespace Common

  ''' <content>
  ''' Contains helper methods.
  ''' </content>
  Partial Public Class StatusModifier
    Inherits BusinessObject
    Implements IStatusModifier

    ''' <summary>
    ''' Returns the matching transitions. When none match, it throws a translated BusinessException,
    ''' or, with aExceptionToBeThrown False, it logs the case and returns an empty list.
    ''' </summary>
    Private Function GetNextTransitions(ByVal aTargetedStatus As Decimal, ByVal aEntity As IEntityWithLifecycle, Optional ByVal aOnlyManualTransitions As Boolean = False, Optional ByVal aExceptionToBeThrown As Boolean = True) As List(Of Transition)
      Dim result As List(Of Transition)
      ' A group join keeps every transition even when it has no access-right rows; FARs is then
      ' empty. The five-part key must match field for field, in the same order and with the same
      ' names on both sides.
      Dim allowedTransitions = (From LcTr In Session.Context.RndvLcTr
                                Group Join LcFa In Session.Context.RndvLcFa
                                  On New With {Key LcTr.LC, Key LcTr.VERSION, Key LcTr.SS_FROM, Key LcTr.SS_TO, Key LcTr.TR_NO} Equals
                                     New With {Key LcFa.LC, Key LcFa.VERSION, Key LcFa.SS_FROM, Key LcFa.SS_TO, Key LcFa.TR_NO}
                                  Into FARs = Group)

      ' The two branches differ only in the cache key string and the where-builder passed; the
      ' projection to Transition is the same in both.
      If aOnlyManualTransitions Then
        result = CType(Session, IBusinessLayerSession).Cache.GetLcTrWithFars(
          aEntity,
          allowedTransitions,
          "TM",
          AddressOf GetLcTrWithFarsManual_ConcreteWhere,
          Function(x) New Transition() With {
            .FunctionalAccessRights = x.FARs,
            .RndvLcTr = x.LcTr
          }
        )
      Else
        result = CType(Session, IBusinessLayerSession).Cache.GetLcTrWithFars(
          aEntity,
          allowedTransitions,
          "TA",
          AddressOf GetLcTrWithFarsAll_ConcreteWhere,
          Function(x) New Transition() With {
            .FunctionalAccessRights = x.FARs,
            .RndvLcTr = x.LcTr
          }
        )
      End If
      Dim correctTransitions As List(Of Transition)
      ' The where-builder filters only on the source status, so the target status is filtered
      ' here. For example, from status 2 with transitions to 3 and 5, asking for 5 keeps one
      ' transition.
      correctTransitions = (From Tr In result
                Where Tr.RndvLcTr.SS_TO = aTargetedStatus).ToList

      If correctTransitions.Count = 0 Then
        If aExceptionToBeThrown Then
          Throw New BusinessException(GetTranslatedException("NoTransitionDefined"))
        Else
          ' Only the non-throwing path logs; the message names the lifecycle, the current status
          ' and the requested status.
          Dim transitionFormat = "in lifecycle {0} from status {1} to status {2}"
          Dim description = $"There are no transitions defined {String.Format(transitionFormat, aEntity.LC, aEntity.SS, aTargetedStatus)}."
          sLogger.Info(description)
        End If
      End If

      Return correctTransitions
    End Function

    ''' <summary>
    ''' The transitions leaving the entity's status in its lifecycle version. TQuery is the row of
    ''' the query handed to GetLcTrWithFars (its LcTr member is the transition); aTemplate only
    ''' names that type.
    ''' </summary>
    Private Shared Function GetLcTrWithFarsAll_ConcreteWhere(Of TQuery)(ByVal aEntity As IEntityWithLifecycle, ByVal aTemplate As TQuery) As Expression(Of Func(Of TQuery, Boolean))
      Return GetLcTrWithFarsWhere(Of TQuery)(aEntity, False)
    End Function

    ''' <summary>
    ''' As GetLcTrWithFarsAll_ConcreteWhere, manual transitions (TR_ONLYMANUAL) only.
    ''' </summary>
    Private Shared Function GetLcTrWithFarsManual_ConcreteWhere(Of TQuery)(ByVal aEntity As IEntityWithLifecycle, ByVal aTemplate As TQuery) As Expression(Of Func(Of TQuery, Boolean))
      Return GetLcTrWithFarsWhere(Of TQuery)(aEntity, True)
    End Function

    Private Shared Function GetLcTrWithFarsWhere(Of TQuery)(ByVal aEntity As IEntityWithLifecycle, ByVal aOnlyManual As Boolean) As Expression(Of Func(Of TQuery, Boolean))
      ' Properties are looked up by name at runtime, so the row type must expose LcTr, and LcTr
      ' must expose LC, SS_FROM, VERSION and TR_ONLYMANUAL_STR. A missing name fails when the
      ' expression is built, not at compile time.
      Dim lRow = Expression.Parameter(GetType(TQuery), "x")
      Dim lLcTr = Expression.Property(lRow, "LcTr")
      Dim lCondition As Expression = Expression.AndAlso(
        Expression.Equal(Expression.Property(lLcTr, "LC"), Expression.Constant(aEntity.LC.Value)),
        Expression.Equal(Expression.Property(lLcTr, "SS_FROM"), Expression.Constant(aEntity.SS.Value)))
      ' When the entity has no lifecycle version, transitions of every version of that lifecycle
      ' pass.
      If aEntity.LC_VERSION.HasValue Then
        lCondition = Expression.AndAlso(lCondition, Expression.Equal(Expression.Property(lLcTr, "VERSION"), Expression.Constant(aEntity.LC_VERSION.Value)))
      End If
      ' TR_ONLYMANUAL is read from its stored text, which the query can use.
      If aOnlyManual Then
        ' The constant is typed String explicitly so that Expression.Equal gets operands of the
        ' same type.
        lCondition = Expression.AndAlso(lCondition, Expression.Equal(Expression.Property(lLcTr, "TR_ONLYMANUAL_STR"), Expression.Constant(NullableBool.True.GetDescription(), GetType(String))))
      End If
      ' The lambda must reuse the same lRow parameter instance that the body refers to, or the
      ' tree's parameter would be unbound.
      Return Expression.Lambda(Of Func(Of TQuery, Boolean))(lCondition, lRow)
    End Function

  End Class
End Namespace
