Namespace SubstitutionEvaluators

    ''' <summary>
    ''' Match implementations compare expressions against these member names, so renaming a member
    ''' changes which placeholders an evaluator recognises.
    ''' </summary>
    Public Enum SubstitutionType As Integer
        ''' <summary>
        ''' Zero is the default of an unassigned SubstitutionType, so this member marks "no kind
        ''' chosen" rather than a real placeholder kind.
        ''' </summary>
        Undefined = 0
        ''' <summary>
        ''' Brackets only escape the keyword; the member's string value is still "Property".
        ''' </summary>
        [Property] = 1
        SQL = 2
        VB = 3
    End Enum

    ''' <summary>
    ''' Interface defining implementation of substitution evaluator for specific substitutions
    ''' </summary>
    Public Interface IEvaluator

        ''' <summary>
        ''' The type of substitution handled by this evaluator
        ''' </summary>
        ReadOnly Property SubstitutionType As SubstitutionType

        ''' <summary>
        ''' Evaluates data substitutions in the template
        ''' </summary>
        ''' <param name="aTemplate">Template containing expression substitutions</param>
        ''' <param name="aContext">Context of the evaluation, which define expression evaluation</param>
        ''' <returns>The template with substituted values</returns>
        Function Evaluate(ByVal aTemplate As String, ByVal aContext As SubstitutionEvaluationContext) As Object

        ''' <summary>
        ''' Evaluates text substitution in simple text with fields
        ''' </summary>
        ''' <param name="aTemplate">Template before substitution</param>
        ''' <param name="aSubstitutionValues">Values to be used for substitution</param> 
        ''' <returns>Template after substitution is applied</returns>
        Function Evaluate(ByVal aTemplate As String, ByVal aSubstitutionValues As DataTable) As String

        ''' <summary>
        ''' Checks whether the expression is an named substitution expression and return true or false
        ''' Implementations should check against string value of SubstitutionType enumeration
        ''' </summary>
        Function Match(ByVal aExpression As String) As Boolean

    End Interface
End Namespace
