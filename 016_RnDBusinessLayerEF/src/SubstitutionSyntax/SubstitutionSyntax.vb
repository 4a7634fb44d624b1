' Exposes template substitution through a session-bound business object, handing all parsing and
' evaluation to one lazily created Substitutions instance. Expressions are parsed from a template,
' each is rewritten into a standalone placeholder, and each placeholder is substituted on its own
' to fill in its value. Evaluation contexts combine the session's customization factory with its
' database context.
Imports Ninject
Imports RnD.BusinessLayer.EF.Base
Imports RnD.BusinessLayer.EF.Interfaces
Imports RnD.BusinessLayer.Interfaces.SubstitutionSyntax
Imports RnD.Customizations.Interfaces
Imports RnD.Model.EF
Imports RnD.SubstitutionSyntax
Imports RnD.SubstitutionSyntax.SubstitutionEvaluators

Namespace SubstitutionSyntax
  Public Class SubstitutionSyntax
    Inherits BusinessObject
    Implements ISubstitutionSyntax

    Public Sub New(ByVal aSession As ISession(Of RnDConnection))
      MyBase.New(aSession)
    End Sub

    Public Function Substitute(aTemplate As String, aContext As ISubstitutionEvaluationContext) As String Implements ISubstitutionSyntax.Substitute
      Return Substitutions.Substitute(aTemplate, aContext)
    End Function

    Public Function SubstituteWithoutContext(aTemplate As String, aSubstitutionValues As DataTable) As String Implements ISubstitutionSyntax.SubstituteWithoutContext
      Return Substitutions.SubstituteWithoutContext(aTemplate, aSubstitutionValues)
    End Function

    Public Function GetSubstitutions(aTemplate As String) As List(Of SubstitutionExpression)
      Return Substitutions.GetSubstitutions(aTemplate)
    End Function

    Public Function GetTaskKeySubstitutions(aTemplate As String) As List(Of SubstitutionExpression)
      Dim all = Substitutions.GetSubstitutions(aTemplate)

      ' Keeps only expressions whose text begins with "Task.TaskKeys". The prefix match is
      ' case-sensitive, and any longer name that starts with it also passes.
      Return all.Where(Function(x) x.Template.StartsWith("Task.TaskKeys")).ToList()
    End Function

    ''' <summary>
    ''' Overwrites each parsed expression's Template in place, so later callers see the placeholder
    ''' form rather than the raw expression text.
    ''' </summary>
    Private Function GetSubstitutionsWithTemplate(aTemplate As String) As List(Of SubstitutionExpression)
      Dim lResult = Substitutions.GetSubstitutions(aTemplate)
      For Each item In lResult
        ' An undefined or property type gets no prefix (properties are the unprefixed form), which gives the bare placeholder form.
        If item.Type = SubstitutionType.Undefined OrElse item.Type = SubstitutionType.Property Then
          item.Template = String.Format("{{{0}}}", item.Template)
        Else
          ' Doubled braces are literal in String.Format, so a Type of Foo with Template Bar
          ' becomes "{Foo:Bar}".
          item.Template = String.Format("{{{0}:{1}}}", item.Type, item.Template)
        End If
      Next
      Return lResult
    End Function

    Public Function GetSubstitutionsWithValues(aTemplate As String, aContext As ISubstitutionEvaluationContext) As List(Of SubstitutionExpression)
      Dim lResult = GetSubstitutionsWithTemplate(aTemplate)
      For Each item In lResult
        ' Each placeholder is evaluated on its own, so a template with N expressions makes N
        ' Substitute calls.
        item.Value = Substitute(item.Template, aContext)
      Next
      Return lResult
    End Function

    Private mSubstitutions As Substitutions
    ''' <summary>
    ''' The instance is created on first access and reused for this object's lifetime, with no
    ''' locking.
    ''' </summary>
    Private ReadOnly Property Substitutions As Substitutions
      Get
        If mSubstitutions Is Nothing Then
          mSubstitutions = New Substitutions
        End If
        Return mSubstitutions
      End Get
    End Property

    Public Function GetSubstitutionContextInstance() As ISubstitutionEvaluationContext Implements ISubstitutionSyntax.GetSubstitutionContextInstance
      ' Returns a new context on every call, each sharing the session's database context.
      Return New SubstitutionEvaluationContext(Session.CustomizationObjectFactory) With {.DatabaseContext = Session.Context}
    End Function
  End Class
End Namespace
