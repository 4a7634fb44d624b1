' Holds, per rule type, an ordered list of predicates that check whether a specification may
' change status or get a new version. The shared dictionary is built once by Init when the class
' is first used. Callers fetch a list with Get and invoke each function with a session and a
' RuleContext. The status-transition list holds Rule1 then Rule2, and the new-version list holds
' only Rule3. Rule2 and Rule3 keep their query result on the context, so later calls with the same
' context reuse it.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Enums
Imports RnD.Model.EF
Imports RnD.Model.EF.ExtensionMethods

Namespace LifeCycle

  Friend NotInheritable Class SpecificationRules

    ''' <summary>
    ''' Each function returns True or False for one rule, and every list keeps the order in which
    ''' Init adds its rules.
    ''' </summary>
    Private Shared mRules As Dictionary(Of RuleType, List(Of Func(Of ISession(Of RnDConnection), RuleContext, Boolean))) = Init()

    Private Shared Function Init() As Dictionary(Of RuleType, List(Of Func(Of ISession(Of RnDConnection), RuleContext, Boolean)))
      Dim Result = New Dictionary(Of RuleType, List(Of Func(Of ISession(Of RnDConnection), RuleContext, Boolean)))

      'Rules for StatusTransition
      Dim StatusTransitionRules = New List(Of Func(Of ISession(Of RnDConnection), RuleContext, Boolean))
      StatusTransitionRules.Add(AddressOf Rule1)
      StatusTransitionRules.Add(AddressOf Rule2)

      'Rules for CreateNewVersion
      Dim CreateNewVersionRules = New List(Of Func(Of ISession(Of RnDConnection), RuleContext, Boolean))
      ' CreateNewVersion has only Rule3, which, unlike Rule2, neither limits the match to earlier
      ' versions nor counts an approved status on its own.
      CreateNewVersionRules.Add(AddressOf Rule3)

      'Fill StatusTransitionRules dictionary
      Result.Add(RuleType.StatusTransition, StatusTransitionRules)

      'Fill CreateNewVersionRules dictionary
      Result.Add(RuleType.CreateNewVersion, CreateNewVersionRules)

      Return Result
    End Function

    ''' <summary>
    ''' Passes only when the target status exists, is active and has ALLOW_MODIFY equal to Modify.
    ''' </summary>
    Private Shared Function Rule1(aSession As ISession(Of RnDConnection), aCtx As RuleContext) As Boolean
      'Check if new status is active
      Dim ss = aSession.Context.RndvSs.FindFast(aSession.Context, aCtx.StatusTo)
      ' An unknown target status fails the rule rather than throwing.
      If ss IsNot Nothing Then
        If ss.ACTIVE = NullableBool.True Then
          'Check if status has ALLOW MODIFY flag set
          Return ss.ALLOW_MODIFY = AllowModify.Modify
        Else
          Return False
        End If
      End If
      Return False
    End Function

    ''' <summary>
    ''' Looks for an earlier version of the same specification whose status is inactive and either
    ''' has ALLOW_MODIFY 3 or 2, is approved or rejected, or has a lifecycle transition leading to
    ''' an approved status.
    ''' </summary>
    Private Shared Function Rule2(aSession As ISession(Of RnDConnection), aCtx As RuleContext) As Boolean
      ' Once CachedResult is set, the query is skipped and the stored value is returned, including
      ' a False.
      If aCtx.CachedResult Is Nothing Then
        Dim Entity As RndvSp = aCtx.Entity
        ' The join matches each specification row to its status record by SS, converting the
        ' status key to Decimal? so it matches the specification's nullable SS.
        aCtx.CachedResult = aSession.Context.RndvSp.Join(aSession.Context.RndvSs, Function(x) x.SS, Function(y) CType(y.SS, Decimal?), Function(sp, ss) New With {.RndvSp = sp, .RndvSs = ss}).Any(
                              Function(x) x.RndvSp.SP = Entity.SP AndAlso
                                          x.RndvSp.SP_VERSION < Entity.SP_VERSION AndAlso
                                          x.RndvSs.ACTIVE = NullableBool.False AndAlso
                                          (x.RndvSs.ALLOW_MODIFY = 3 OrElse
                                           x.RndvSs.ALLOW_MODIFY = 2 OrElse
                                           x.RndvSs.APPROVED = NullableBool.True OrElse
                                           x.RndvSs.REJECTED = NullableBool.True OrElse
                                           x.RndvSs.RndvLcTrs.Join(aSession.Context.RndvSs, Function(x1) x1.SS_TO, Function(y1) y1.SS, Function(lctr, ss) ss).Any(Function(ss) ss.APPROVED = NullableBool.True))) 'Check the condition of transitions when specification is final. It could be changed only if is remain current until last version in valid status.
      End If
      Return aCtx.CachedResult
    End Function

    ''' <summary>
    ''' Same query as Rule2, but it covers every version of the specification.
    ''' </summary>
    Private Shared Function Rule3(aSession As ISession(Of RnDConnection), aCtx As RuleContext) As Boolean
      If aCtx.CachedResult Is Nothing Then
        Dim Entity As RndvSp = aCtx.Entity
        aCtx.CachedResult = aSession.Context.RndvSp.Join(aSession.Context.RndvSs, Function(x) x.SS, Function(y) CType(y.SS, Decimal?), Function(sp, ss) New With {.RndvSp = sp, .RndvSs = ss}).Any(
                              Function(x) x.RndvSp.SP = Entity.SP AndAlso
                                          x.RndvSs.ACTIVE = NullableBool.False AndAlso
                                          (x.RndvSs.ALLOW_MODIFY = 3 OrElse
                                           x.RndvSs.ALLOW_MODIFY = 2 OrElse
                                           x.RndvSs.REJECTED = NullableBool.True OrElse
                                           x.RndvSs.RndvLcTrs.Join(aSession.Context.RndvSs, Function(x1) x1.SS_TO, Function(y1) y1.SS, Function(lctr, ss) ss).Any(Function(ss) ss.APPROVED = NullableBool.True))) 'Check the condition of transitions when specification is final. It could be changed only if is remain current until last version in valid status.
      End If
      Return aCtx.CachedResult
    End Function

    ''' <summary>
    ''' Returns Nothing for a rule type that Init did not register, so callers must handle a missing
    ''' list.
    ''' </summary>
    Friend Shared Function [Get](aType As RuleType) As List(Of Func(Of ISession(Of RnDConnection), RuleContext, Boolean))
      Dim Result As List(Of Func(Of ISession(Of RnDConnection), RuleContext, Boolean))

      mRules.TryGetValue(aType, Result)
      Return Result
    End Function

  End Class

End Namespace
