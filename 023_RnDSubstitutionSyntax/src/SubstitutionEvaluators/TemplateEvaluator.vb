Namespace SubstitutionEvaluators
    ''' <summary>
    ''' Because Match never returns True, this evaluator is never chosen by a type prefix; it treats
    ''' the whole text as a plain template. Nested expressions are replaced first, and only then are
    ''' escapes removed.
    ''' </summary>
    Friend Class TemplateEvaluator : Inherits EvaluatorBase

        Public Sub New()
            MyBase.New(SubstitutionType.Undefined)
        End Sub

        Public Overrides Function Match(ByVal aExpression As String) As Boolean
            Return False
        End Function

        Protected Overrides Function EvaluateCurrentExpression(ByVal aTemplate As String,
                                                               ByVal aContext As SubstitutionEvaluationContext,
                                                               ByVal aNestedValues As List(Of SubstitutionExpression)) As Object
            Return ResolveEscapedExpressions(ReplaceExpressions(aTemplate, aNestedValues))
        End Function

        ''' <summary>
        ''' The marker string briefly holds escaped backslashes, so they are not read as escape
        ''' prefixes. For example, "\{" becomes "{", while "\\{" becomes "\{".
        ''' </summary>
        Private Function ResolveEscapedExpressions(ByVal aTemplate As String) As Object
            Dim lEscapeBackSlashAndEscapeFieldsDelimiter As String = "[<eSc<EsCaPe>ApE>]"
            aTemplate = aTemplate.Replace("\\", lEscapeBackSlashAndEscapeFieldsDelimiter)
            aTemplate = aTemplate.Replace("\{", "{")
            aTemplate = aTemplate.Replace("\}", "}")
            aTemplate = aTemplate.Replace(lEscapeBackSlashAndEscapeFieldsDelimiter, "\")
            Return aTemplate
        End Function

    End Class
End Namespace
