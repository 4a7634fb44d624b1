' Resolves a call to a registered function written inside a template by turning its argument list
' into typed values and running the function on them. EvaluateCurrentExpression reads the name and
' looks it up in the context's Functions. It then merges literal arguments parsed here with the
' nested values it was handed and passes them to Execute in template order. The lookup and the
' call each log an error and yield Nothing on any exception instead of throwing.
Imports System.Text.RegularExpressions
Imports LorriVio.Logger
Imports RnD.SubstitutionSyntax.SubstitutionEvaluators

Namespace SubstitutionEvaluators
Public Class VbFunctionSubstitutionEvaluator
        Inherits EvaluatorBase

    Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(VbFunctionSubstitutionEvaluator))

    Public Sub New()
        MyBase.New(SubstitutionType.VB)
    End Sub

    ''' <summary>
    ''' Only the exact, case-sensitive string "VB" selects this evaluator.
    ''' </summary>
    Public Overrides Function Match(aExpression As String) As Boolean
        Return aExpression = "VB"
    End Function

    Protected Overrides Function EvaluateCurrentExpression(
            aTemplate As String,
            aContext As SubstitutionEvaluationContext,
            aNestedValues As List(Of SubstitutionExpression)) As Object
        ' After the VB open tag is removed, the name is the text before the first "(", so "Add(1,
        ' 2)" gives "Add".
        Dim functionIdentifier = GetIdentifier(aTemplate.Replace(Consts.Syntax.VbOpenTag, ""))
        Dim vbFunc As VbFunction
        Try
            vbFunc = aContext.Functions(functionIdentifier)
        Catch ex As Exception
            Log.Error($"'{functionIdentifier}' function cannot be found")
            Return Nothing
        End Try

        Dim parameters = ResolvePrimitiveParameters(aTemplate)
        If Not parameters Is Nothing Then
            aNestedValues.AddRange(parameters)
        End If

        ' Literal arguments carry their offsets in aTemplate, and each nested value is placed
        ' between them by its own StartPosition. For "F({a}, 2)" the nested value is passed first
        ' and 2 second.
        Dim evaluatedParameters = aNestedValues.OrderBy(Function(x) x.StartPosition).Select(Function(x) x.Value).ToArray()

        Try
            Return vbFunc.Execute(evaluatedParameters)
        Catch ex As Exception
            Log.Error($"'{functionIdentifier}' function cannot be executed.")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Converts each argument that is not a "{" expression to the first type that parses and keeps
    ''' its offset in aTemplate. Returns Nothing rather than an empty list when no argument
    ''' qualifies.
    ''' </summary>
    Private Function ResolvePrimitiveParameters(aTemplate As String) As List(Of SubstitutionExpression)
        Dim parameterString = GetParametersString(aTemplate)
        If parameterString.Length <= 0 Then Return Nothing

        Dim params As New List(Of SubstitutionExpression)
        Dim searchFrom = aTemplate.IndexOf("("c) + 1
        ' Splits on runs of commas and whitespace only where the rest of the text has even counts
        ' of double and single quotes and no unclosed parenthesis, so 1, "a b", f(x, y) yields 1,
        ' "a b" and f(x, y).
        Dim resolvedParams = New Regex("[,\s]+(?=(?:(?:[^""]*""){2})*[^""]*$)(?=(?:(?:[^']*'){2})*[^']*$)(?=(?:[^()]*\([^()]*\))*[^()]*$)").Split(parameterString)
        For Each param In resolvedParams
            param = param.Trim()
            ' Searching from just past the previous match gives repeated text, such as the second
            ' 1 in "F(1, 1)", its own offset; text that is not found gets position -1 and leaves
            ' searchFrom unchanged.
            Dim paramPosition = aTemplate.IndexOf(param, searchFrom)
            If paramPosition >= 0 Then searchFrom = paramPosition + param.Length
            Dim expression As New SubstitutionExpression
            ' Pieces starting with "{" are left out here; only aNestedValues can supply their
            ' values.
            If param.StartsWith("{") Then
                Continue For
            End If

            ' Parsers are tried from Integer onward and the first success wins: "42" becomes an
            ' Integer, while "3000000000" is too large and falls through to Long.
            Dim intParam As Integer
            Try
                intParam = Integer.Parse(param)
                ' The position is the first occurrence of this text after the previous argument.
                expression.StartPosition = paramPosition
                expression.EndPosition = expression.StartPosition + param.Length
                expression.Value = intParam
                params.Add(expression)
                Continue For
            Catch ex As Exception
            End Try

            Dim shortParam As Short
            Try
                shortParam = Short.Parse(param)
                expression.StartPosition = paramPosition
                expression.EndPosition = expression.StartPosition + param.Length
                expression.Value = shortParam
                params.Add(expression)
                Continue For
            Catch ex As Exception
            End Try

            Dim byteParam As Byte
            Try
                byteParam = Byte.Parse(param)
                expression.StartPosition = paramPosition
                expression.EndPosition = expression.StartPosition + param.Length
                expression.Value = byteParam
                params.Add(expression)
                Continue For
            Catch ex As Exception
            End Try

            Dim longParam As Long
            Try
                longParam = Long.Parse(param)
                expression.StartPosition = paramPosition
                expression.EndPosition = expression.StartPosition + param.Length
                expression.Value = longParam
                params.Add(expression)
                Continue For
            Catch ex As Exception
            End Try

            ' The default Decimal styles reject an exponent, so "1.5" becomes a Decimal while
            ' "1e5" is left for Double. Both use the current culture's decimal separator.
            Dim decParam As Decimal
            Try
                decParam = Decimal.Parse(param)
                expression.StartPosition = paramPosition
                expression.EndPosition = expression.StartPosition + param.Length
                expression.Value = decParam
                params.Add(expression)
                Continue For
            Catch ex As Exception
            End Try

            Dim doubleParam As Double
            Try
                doubleParam = Double.Parse(param)
                expression.StartPosition = paramPosition
                expression.EndPosition = expression.StartPosition + param.Length
                expression.Value = doubleParam
                params.Add(expression)
                Continue For
            Catch ex As Exception
            End Try

            Dim boolParam As Boolean
            Try
                boolParam = Boolean.Parse(param)
                expression.StartPosition = paramPosition
                expression.EndPosition = expression.StartPosition + param.Length
                expression.Value = boolParam
                params.Add(expression)
                Continue For
            Catch ex As Exception
            End Try

            ' Text no parser accepts is kept with surrounding double quotes removed; single quotes
            ' stay, so 'x' remains 'x'.
            expression.StartPosition = paramPosition
            expression.EndPosition = expression.StartPosition + param.Length
            expression.Value = param.Trim("""")
            params.Add(expression)
        Next

        If params.Count > 0 Then Return params

        Return Nothing
    End Function

    Private Function GetIdentifier(aExpression As String) As String
        Dim startPosition = aExpression.IndexOf("("c)
        If startPosition > 0 Then
            Return (aExpression.Substring(0, startPosition))
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Takes everything after the first "(" and strips all trailing ")" characters; without a "("
    ''' the whole string is returned.
    ''' </summary>
    Private Function GetParametersString(aExpression As String) As String
        Return aExpression.Substring(aExpression.IndexOf("("c) + 1).TrimEnd(")"c)
    End Function
End Class
End Namespace
