Namespace SubstitutionEvaluators
    ''' <summary>
    ''' Carries one nested substitution: its template, its type, its span in the enclosing template
    ''' and its evaluated value.
    ''' </summary>
    Public Class SubstitutionExpression

        Public Property Template As String

        Public Property Type As SubstitutionType

        ''' <summary>
        ''' Start and end positions are inclusive indexes into the template, as the SQL evaluator
        ''' skips through EndPosition.
        ''' </summary>
        Public Property StartPosition As Integer

        Public Property EndPosition As Integer

        Public Property Value As Object

    End Class
End Namespace
