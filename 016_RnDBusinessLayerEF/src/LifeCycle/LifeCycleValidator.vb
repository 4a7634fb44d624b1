Imports Antlr4.Runtime.Sharpen
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.Common.Interfaces
Imports RnD.Model.EF

Namespace LifeCycle

''' <summary>
''' Provides the validation rules for the transition from status to status.
''' </summary>
Public Class LifeCycleValidator
    ''' <summary>
    ''' Maps entity type to set of rules: 
    ''' Dictionary.Key - the object to be validated
    ''' Dictionary.Value - func returning the corresponding set of rules.
    ''' </summary>
    Private Shared ReadOnly _rulesProvider As ConcurrentDictionary(Of Type, Func(Of RuleType, List(Of Func(Of ISession(Of RnDConnection), RuleContext, Boolean)))) = InitRules()
    ''' <summary>
    ''' A single instance is shared by every caller whose type has no rules.
    ''' </summary>
    Private Shared ReadOnly _defaultRuleSet As New DefaultRuleSet

    ''' <summary>
    ''' Built once when the type initializes. Only RndvSp has rules, and any other entity type must
    ''' be registered here to get any.
    ''' </summary>
    Private Shared Function InitRules() As ConcurrentDictionary(Of Type, Func(Of RuleType, List(Of Func(Of ISession(Of RnDConnection), RuleContext, Boolean))))
        Dim res As New ConcurrentDictionary(Of Type, Func(Of RuleType, List(Of Func(Of ISession(Of RnDConnection), RuleContext, Boolean))))

        res.TryAdd(GetType(RndvSp), AddressOf SpecificationRules.Get)

        Return res
    End Function

    ''' <summary>
    ''' Get the RuleSet for the specific type.
    ''' </summary>
    <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1061:DoNotHideBaseClassMethods", Justification:="Needs to be fixed.")>
    Public Shared Function GetRules(aType As Type, aRuleType As RuleType, aSession As ISession(Of RnDConnection), aEntity As IStatusChangingEntity) As RuleSet
        Dim lRules As Func(Of RuleType, List(Of Func(Of ISession(Of RnDConnection), RuleContext, Boolean)))
        Dim lRes As List(Of Func(Of ISession(Of RnDConnection), RuleContext, Boolean)) = Nothing
        ' The lookup uses the exact Type, so a subtype of a registered type does not match.
        If _rulesProvider.TryGetValue(aType, lRules) Then
            lRes = lRules(aRuleType)
        End If
        ' A registered type whose provider returns Nothing for this rule type also gets the
        ' default set, which always validates as True.
        If lRes Is Nothing Then
            Return _defaultRuleSet
        Else
            Return New RuleSet(aSession, lRes, aEntity)
        End If
    End Function
End Class

''' <summary>
''' Represent the specific context in which the rule 
''' </summary>
Public Class RuleContext
    ''' <summary>
    ''' Current entity (before) which status is changed 
    ''' </summary>
    Public ReadOnly Entity As IStatusChangingEntity

    ''' <summary>
    ''' To status 
    ''' </summary>
    Public StatusTo As Decimal?

#Region "Internals"

    Friend CachedResult As Boolean?

#End Region

    Public Sub New(aEntity As IStatusChangingEntity)
        Entity = aEntity
    End Sub
End Class

''' <summary>
''' RuleSet which always returns True on Validate. Needs for the Entity if no rules are declared for them.
''' </summary>
Public Class DefaultRuleSet
    Inherits RuleSet

    Public Sub New()
        ' The base receives Nothing for the session, the rules and the entity. This works only
        ' because Validate is overridden to return True without using them.
        MyBase.New(Nothing, Nothing, Nothing)
    End Sub

#Region "Rules"

    ''' <summary>
    ''' Validation always returns True. Placeholder for default entity.
    ''' </summary>
    Public Overrides Function Validate() As Boolean
        Return True
    End Function

#End Region
End Class

End Namespace
