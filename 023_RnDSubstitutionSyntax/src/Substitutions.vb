' Wraps TemplateEvaluator behind string-returning entry points and creates a new evaluator for
' each call. The two substitute methods log any failure and return an empty string, while
' GetSubstitutions lets exceptions reach the caller.
Imports LorriVio.Logger
Imports RnD.SubstitutionSyntax.SubstitutionEvaluators
Imports RnD.BusinessLayer.Interfaces.SubstitutionSyntax

Public Class Substitutions
    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(Substitutions))

    Public Function Substitute(
                        aTemplate As String,
                        aContext As ISubstitutionEvaluationContext) As String

        Dim substitutedValue As String = ""

        Try
            ' A context of any other type fails this cast, and a Nothing result fails ToString;
            ' both cases end in the empty-string return.
            substitutedValue = (New TemplateEvaluator()).Evaluate(
                                        aTemplate,
                                        CType(aContext, SubstitutionEvaluationContext)).ToString
        Catch ex As Exception
            Log.Error("Substitution syntax failed!", ex)
        End Try

        Return substitutedValue
    End Function

    Public Function SubstituteWithoutContext(aTemplate As String, aSubstitutionValues As DataTable) As String
        Dim substitutedValue As String = ""

        Try
            substitutedValue = (New TemplateEvaluator()).EvaluateWithoutContext(
                                        aTemplate,
                                        aSubstitutionValues).ToString
        Catch ex As Exception
            Log.Error("Substitution syntax failed!", ex)
        End Try

        Return substitutedValue
    End Function

    Public Function GetSubstitutions(aTemplate As String) As List(Of SubstitutionExpression)
        Return (New TemplateEvaluator()).GetSubstitutions(aTemplate)
    End Function
End Class
