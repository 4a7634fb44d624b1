' Runs a list of rule functions in order against one status-changing entity, sharing one
' RuleContext and keeping a cached value for each rule between Validate calls.
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace LifeCycle
    Public Class RuleSet
        Private ReadOnly mRules As List(Of Func(Of ISession(Of RnDConnection), RuleContext, Boolean))
        Private ReadOnly mSession As ISession(Of RnDConnection)

        Friend Sub New(
                ByVal aSession As ISession(Of RnDConnection),
                ByVal aRules As List(Of Func(Of ISession(Of RnDConnection), RuleContext, Boolean)),
                ByVal aEntity As IStatusChangingEntity
        )
            mSession = aSession
            mRules = aRules
            Context = New RuleContext(aEntity)
            If aRules IsNot Nothing Then
                ' One nullable slot per rule, aligned by index with the rule list; every slot
                ' starts as Nothing.
                ReDim Cache(0 To aRules.Count - 1)
            End If
        End Sub

        Public Overridable Function Validate() As Boolean
            Dim len As Integer = mRules.Count
            Dim idx As Integer = 0
            Dim result As Boolean = True

            ' Stops at the first rule returning False, so later rules are neither invoked nor have
            ' their cache slots updated.
            While result AndAlso idx < len
                ' Hands this rule its own cached slot through the shared context; whatever the
                ' rule leaves there is written back after the call.
                Context.CachedResult = Cache(idx)
                result = result And mRules(idx).Invoke(mSession, Context)
                Cache(idx) = Context.CachedResult
                idx += 1
            End While

            Return Not result
        End Function

        Private ReadOnly Cache As Boolean?()
        Public ReadOnly Context As RuleContext

    End Class
End Namespace
