' Declares template substitution in two forms: against an ISubstitutionEvaluationContext, or
' against values held in a DataTable. It also declares a factory for new contexts. IVbFunction
' describes a reflected method bound to an ISubstitutable object that runs with a sequence of
' parameters.
Imports RnD.BusinessLayer.Interfaces.SubstitutionSyntax

Namespace SubstitutionSyntax
    Public Interface ISubstitutionSyntax
        Function Substitute(ByVal aTemplate As String, ByVal aContext As ISubstitutionEvaluationContext) As String
        Function SubstituteWithoutContext(ByVal aTemplate As String, ByVal aSubstitutionValues As DataTable) As String
        Function GetSubstitutionContextInstance() As ISubstitutionEvaluationContext
    End Interface
    Public Interface IVbFunction
        ReadOnly Property ParentObject() As Global.RnD.Common.SubstitutionSyntax.ISubstitutable
        ReadOnly Property Method() As System.Reflection.MethodInfo
        ReadOnly Property Parameters() As List(Of System.Reflection.ParameterInfo)
        Function Execute(ByVal aParameters As IEnumerable(Of Object)) As Object
    End Interface
End Namespace
