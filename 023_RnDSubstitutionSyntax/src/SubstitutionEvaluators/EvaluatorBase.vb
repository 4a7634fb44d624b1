Imports System.Data
Imports System.Globalization
Imports System.Text
Imports PostSharp.Aspects
Imports LorriVio.Logger
Imports RnD.Aspects

Namespace SubstitutionEvaluators
    ''' <summary>
    ''' Base for prefix-selected evaluators. It locates brace-delimited expressions, fills their
    ''' values, and splices them back into the text. Subclasses supply Match and
    ''' EvaluateCurrentExpression.
    ''' </summary>
    <LogAttribute>
    Public MustInherit Class EvaluatorBase
        Implements IEvaluator

        Public ReadOnly Property SubstitutionType As SubstitutionType Implements IEvaluator.SubstitutionType
            Get
                Return mSubstitutionType
            End Get
        End Property

        Dim mSubstitutionType As SubstitutionType
        Private Shared mExpressionEvaluators As List(Of IEvaluator)

        Const cOpeningBracket As Char = "{"c
        Const cClosingBracket As Char = "}"c

        Private Shared ReadOnly Log As ILog = LogManager.GetLogger(GetType(EvaluatorBase))

        Public Sub New(aSubstitutionType As SubstitutionType)
            mSubstitutionType = aSubstitutionType
        End Sub

        ''' <summary>
        ''' Returns Nothing when no evaluator has the type. When several do, the first in list order
        ''' wins.
        ''' </summary>
        Private Shared Function GetExpressionEvaluator(aSubstitutionType As SubstitutionType) As IEvaluator
            If ExpressionEvaluators.Any(Function(x) x.SubstitutionType = aSubstitutionType) Then
                Return ExpressionEvaluators.First(Function(x) x.SubstitutionType = aSubstitutionType)
            End If
            Return Nothing
        End Function

        Protected Shared ReadOnly Property ExpressionEvaluators As List(Of IEvaluator)
            Get
                If mExpressionEvaluators Is Nothing Then
                    ' Built once and shared by all instances. List order decides which evaluator
                    ' is picked when several match the same prefix or type.
                    mExpressionEvaluators = New List(Of IEvaluator) From {New SQLSubstitutionEvaluator(), New VbFunctionSubstitutionEvaluator(), New PropertySubstitutionEvaluator()} 'aggiungere qui i nuovi evaluator che verranno implementati
                End If
                Return mExpressionEvaluators
            End Get
        End Property

        ''' <summary>
        ''' Replace into template all expression (is value) selected
        ''' </summary>
        ''' <param name="aTemplate"></param>
        ''' <param name="aNestedValues"></param>
        ''' <returns></returns>
        ''' <remarks>new evaluator implementation NEVER reimplement this method. This is base logic.</remarks>
        Protected Shared Function ReplaceExpressions(aTemplate As String, aNestedValues As List(Of SubstitutionExpression)) As String
            ' Splits the template into the literal segments around each expression, then
            ' interleaves them with the values. Example: "a{X}b{Y}c" gives segments "a", "b", "c"
            ' and the result a+X+b+Y+c.
            Dim lSubstitutions As New List(Of String)
            Dim lResult As New StringBuilder()
            Dim lPointerChar As Integer = 0

            For Each lSubstitution As SubstitutionExpression In aNestedValues.OrderBy(Function(x) x.StartPosition)
                lSubstitutions.Add(aTemplate.Substring(lPointerChar, lSubstitution.StartPosition - lPointerChar))
                lPointerChar = lSubstitution.EndPosition + 1
            Next
            'Se l'ultima espressione della stringa ha {} devo aggiungere anche al template la parte finale
            If lPointerChar <> aTemplate.Length Then
                lSubstitutions.Add(aTemplate.Substring(lPointerChar, aTemplate.Length - lPointerChar))
            End If
            ' Values are appended by list index, while segments were built in StartPosition order.
            ' The list must therefore already be sorted and non-overlapping, as the forward scan
            ' produces it.
            For i As Integer = 0 To aNestedValues.Count - 1
                lResult.Append(lSubstitutions(i))
                'Il cast implicito di Vb dà il giorno corrente per cui il subscript della substitution non veniva evidenziato ma rimaneva.
                If TypeOf (aNestedValues(i).Value) Is DateTimeOffset? Then
                    lResult.Append(DirectCast(aNestedValues(i).Value, DateTimeOffset).ToString(CultureInfo.InvariantCulture))
                Else
                    lResult.Append(aNestedValues(i).Value)
                End If

            Next
            'Se l'ultima espressione della stringa ha {} devo aggiungere anche al template la parte finale
            If aNestedValues.Count < lSubstitutions.Count Then
                lResult.Append(lSubstitutions.Last())
            End If


            Return lResult.ToString()
        End Function

        ''' <summary>
        ''' Execute the expression, including eventual nested expression
        ''' </summary>
        ''' <param name="aTemplate">the expression to evaluate</param>
        ''' <param name="aContext">the context to evaluate the current expression</param>
        ''' <returns>the result of the expression</returns>
        Public Function Evaluate(aTemplate As String, aContext As SubstitutionEvaluationContext) As Object Implements IEvaluator.Evaluate
            ' Nested expressions are evaluated first, so their values are available when the
            ' current expression is evaluated.
            Dim lNestedExpressions As List(Of SubstitutionExpression) = EvaluateNestedExpressions(aTemplate, aContext)
            'The evaluated buffer will be formatted into aTemplate
            Dim lEval As Object = EvaluateCurrentExpression(aTemplate, aContext, lNestedExpressions)
            Return lEval
        End Function

        ''' <summary>
        ''' Execute the expression with only vbfunction substitution evaluator, including eventual nested expression
        ''' Used for AddWorkflow renaming when no specific context is needed, usually because only property substitution text are not in other add workflow template text
        ''' </summary>
        ''' <param name="aTemplate">the expression to evaluate</param>
        ''' <param name="aSubstitutionValues">the context template to apply substitutions</param>
        ''' <returns>the result of the expression</returns>
        Public Function EvaluateWithoutContext(aTemplate As String, aSubstitutionValues As DataTable) As String
            ' Returns String.Empty, not the template, when the value table has duplicates or lacks
            ' a key used in the template.
            Dim lnestedExpressions As List(Of SubstitutionExpression) = EvaluateNestedExpressions(aTemplate, aSubstitutionValues)
            Dim lEval As String = String.Empty
            If lnestedExpressions IsNot Nothing Then
                lEval = ReplaceExpressions(aTemplate, lnestedExpressions)
            End If
            Return lEval
        End Function

        ''' <summary>
        ''' Explicit interface implementation, reachable only through IEvaluator.
        ''' </summary>
        Private Function Evaluate(aTemplate As String, aSubstitutionValues As DataTable) As String Implements IEvaluator.Evaluate
            Return EvaluateWithoutContext(aTemplate, aSubstitutionValues)
        End Function

        ''' <summary>
        ''' Return all substitution expressions found in the template
        ''' </summary>
        ''' <param name="aTemplate">the expression to examine</param>
        ''' <returns>the List(Of SubstitutionExpression)</returns>
        Public Function GetSubstitutions(aTemplate As String) As List(Of SubstitutionExpression)
            Return GetSubstitutionSyntax(aTemplate)
        End Function

        ''' <summary>
        ''' Loop trough next substitutions expression to find all nested expression. For each nested expression, 
        ''' evaluate the sub expression and put it into the current expression, and execute.
        ''' </summary>
        ''' <param name="aTemplate">the expression to evaluate</param>
        ''' <param name="aContext">the context data used to exceute the expression </param>
        ''' <returns>the list of nested expression</returns>
        Private Function EvaluateNestedExpressions(aTemplate As String, aContext As SubstitutionEvaluationContext) As List(Of SubstitutionExpression)
            Dim lFinalResult As New List(Of SubstitutionExpression)
            Dim lExpression As SubstitutionExpression = GetNextSubstitutionExpression(aTemplate, 0)
            Dim lEvaluator As IEvaluator

            ' Evaluates only top-level pairs, left to right. Nested pairs stay inside
            ' lExpression.Template for the chosen evaluator to handle.
            While lExpression IsNot Nothing
                'The evaluator is the class used to evaluate an expression once it's been determined
                lEvaluator = GetExpressionEvaluator(lExpression.Type)

                'On the evaluator is assigned the expression's part between the { }
                'The evaluated buffer will be put in .Value property and I'll replace it into template
                lExpression.Value = lEvaluator.Evaluate(lExpression.Template, aContext)

                lFinalResult.Add(lExpression)

                ' Resumes after the closing brace, so an inner pair is never picked up again at
                ' this level.
                lExpression = GetNextSubstitutionExpression(aTemplate, lExpression.EndPosition + 1)

            End While

            Return lFinalResult
        End Function

        ''' <summary>
        ''' Loop trough next substitutions expression to find all nested expression. For each nested expression, 
        ''' evaluate the sub expression and put it into the current expression, and execute.
        ''' </summary>
        ''' <param name="aTemplate">the expression to evaluate</param>
        ''' <param name="aValues">the data table used to execute the expression </param>
        ''' <returns>the list of nested expression</returns>
        Private Function EvaluateNestedExpressions(aTemplate As String, aValues As DataTable) As List(Of SubstitutionExpression)
            Dim lSubstitutions As List(Of SubstitutionExpression) = GetSubstitutionSyntax(aTemplate)
            If (FillInSubstitutionsValues(lSubstitutions, aValues, aTemplate)) Then
                Return lSubstitutions
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Execute current expression to find all substitutions expression for the example
        ''' {{VV:Allarme_Corrente}}.{VV:Allarme_Corrente}. Put it into a List(Of SubstitutionExpression). 
        ''' </summary>
        ''' <param name="aTemplate">the expression to evaluate</param>
        ''' <returns>the List(Of SubstitutionExpression) </returns>
        Private Function GetSubstitutionSyntax(aTemplate As String) As List(Of SubstitutionExpression)
            Dim lFinalResult As New List(Of SubstitutionExpression)

            Dim lSubstitution As SubstitutionExpression = GetNextSubstitutionExpression(aTemplate, 0)

            Do While lSubstitution IsNot Nothing
                lFinalResult.Add(lSubstitution)
                lSubstitution = GetNextSubstitutionExpression(aTemplate, lSubstitution.EndPosition + 1)
            Loop

            Return lFinalResult
        End Function

        ''' <summary>
        ''' Builds a key table from column 0 to column 1 of each row. A duplicate key makes
        ''' Dictionary.Add throw, which is logged and returns False.
        ''' </summary>
        Public Shared Function FillInSubstitutionsValues(aSubstitutions As List(Of SubstitutionExpression), aValues As DataTable, aTemplate As String) As Boolean

            Dim lSubsValues As New Dictionary(Of String, String)

            Try
                For Each lRow As DataRow In aValues.Rows
                    lSubsValues.Add(lRow(0).ToString(), lRow(1).ToString())
                Next
            Catch ex As Exception
                Log.Error("Error in Substitution Values. Sql command: " & aTemplate & ". Duplicate substitution value. Check the TaskKey configuration")
                Return False
            End Try

            ' Each expression's Template must equal a key exactly. The first miss returns False,
            ' but expressions before it keep the values already assigned.
            For Each lNestedSubs As SubstitutionExpression In aSubstitutions
                'This valut is put inside of lNestedSubs.Value and then will be used into ReplaceNestedExpression function
                If lSubsValues.ContainsKey(lNestedSubs.Template) Then
                    lNestedSubs.Value = lSubsValues(lNestedSubs.Template)
                Else
                    Log.Error("Error in Substitution Values. Sql command: " & aTemplate & ". Substitution values: " & String.Join(",", lSubsValues.ToArray()))
                    Return False
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' The base matches no prefix, so an evaluator that does not override this is never
        ''' selected.
        ''' </summary>
        Public Overridable Function Match(aExpression As String) As Boolean Implements IEvaluator.Match
            Return False
        End Function

        ''' <summary>
        ''' Scans forward from aStartIndex for the outermost unescaped brace pair, counting opening
        ''' and closing braces so nested pairs stay inside it. Returns Nothing when no pair is found
        ''' or the braces are unbalanced, and either case ends the caller's scan.
        ''' </summary>
        Protected Overridable Function GetNextSubstitutionExpression(aTemplate As String, aStartIndex As Integer) As SubstitutionExpression
            'index of opening brackets
            Dim lOpeningPosition As Integer = -1
            'index of first closing brackets
            Dim lClosingPosition As Integer = -1
            'counters for brackets
            Dim lOpeningCount As Integer = 0
            Dim lClosingCount As Integer = 0

            For lindex As Integer = aStartIndex To aTemplate.Length - 1
                If aTemplate(lindex).Equals(cOpeningBracket) AndAlso Not IsEscaped(aTemplate, lindex) Then
                    If lOpeningCount = 0 Then
                        'this is the first bracket
                        lOpeningPosition = lindex
                    End If
                    lOpeningCount += 1
                End If
                If aTemplate(lindex).Equals(cClosingBracket) AndAlso Not IsEscaped(aTemplate, lindex) Then
                    lClosingCount += 1
                End If

                ' Stops at the first index where the counts balance. In "{a{b}c}d" that is the
                ' last "}", so "{b}" remains part of the outer expression.
                If lOpeningCount = lClosingCount AndAlso lClosingCount <> 0 AndAlso aTemplate(lindex).Equals(cClosingBracket) AndAlso Not IsEscaped(aTemplate, lindex) Then
                    lClosingPosition = lindex
                    Exit For
                End If

            Next

            ' Also catches a closing brace that comes before any opening one. The error is logged,
            ' but the caller just sees no further expressions.
            If lOpeningCount <> lClosingCount OrElse lOpeningPosition > lClosingPosition Then
                Log.Error("The template is inconsistent, check the syntax for errors.")
                Return Nothing
            End If

            If lOpeningPosition = -1 OrElse lClosingPosition = -1 Then
                Return Nothing
            End If

            'this position is to calculate the properties substitutions InBracketClosingPosition is the closing bracket within the current open-close syntax pair
            Dim lInBracketOpeningPosition = aTemplate.IndexOf(cOpeningBracket, lOpeningPosition + 1)
            ' The prefix is the text between the opening brace and the first colon after it. For
            ' "{VV:X}" the prefix is "VV".
            Dim lColonIndex As Integer = aTemplate.IndexOf(":"c, lOpeningPosition)
            Dim lType As String = ""

            If lColonIndex <> -1 Then
                lType = aTemplate.Substring(lOpeningPosition + 1, lColonIndex - lOpeningPosition - 1)
            End If

            Dim lIsMatch As Boolean = False

            For Each lEvaluator As IEvaluator In ExpressionEvaluators
                If lEvaluator.Match(lType) Then
                    lIsMatch = True
                    Exit For
                End If
            Next

            ' An unrecognised prefix is dropped and the whole brace content is treated as
            ' unprefixed, matched against the empty type.
            If Not lIsMatch Then
                lColonIndex = -1
                lType = ""
            End If

            Dim lTemplate As String
            'If the colon is not found, the value between the curly brackets is the column itsef. Else, the value is the map of the pair
            If lColonIndex = -1 Then
                ' Example: for "{VV:X}" at positions 0..5 with the colon at 3, the prefixed branch
                ' yields Substring(4, 1) = "X". Without a colon the whole content between the
                ' braces is taken.
                lTemplate = aTemplate.Substring(lOpeningPosition + 1, lClosingPosition - 1 - lOpeningPosition)
            ElseIf lInBracketOpeningPosition < lColonIndex AndAlso lInBracketOpeningPosition <> -1 Then
                'if there's another bracket and it's before the colon then the evaluation is done on all {} pair
                lTemplate = aTemplate.Substring(lOpeningPosition + 1, lClosingPosition - 1 - lOpeningPosition)
            Else
                lTemplate = aTemplate.Substring(lColonIndex + 1, lClosingPosition - 1 - lColonIndex)
            End If


            Dim lResult As New SubstitutionExpression

            For Each lEvaluator As IEvaluator In ExpressionEvaluators
                If lEvaluator.Match(lType) Then
                    lResult.Type = lEvaluator.SubstitutionType
                    lResult.Template = lTemplate
                    lResult.StartPosition = lOpeningPosition
                    lResult.EndPosition = lClosingPosition
                    Exit For
                End If
            Next

            Return lResult
        End Function

        ''' <summary>
        ''' Examine the string and return true if the substitution syntax in the selected position of the template is escaped
        ''' </summary>
        ''' <param name="aTemplate">the syntax of the substitution is escaped with \\ before the starting or closing bracket. eg \{{T:KKK}}</param>
        ''' <param name="aIndex">the cursor position in the template</param>
        ''' <returns>if the expression is escaped or not</returns>
        Private Shared Function IsEscaped(aTemplate As String, aIndex As Integer) As Boolean
            If aIndex >= aTemplate.Length OrElse aIndex < 0 Then
                Return False
            End If
            Dim lcharM1 As String = String.Empty
            Dim lcharM2 As String = String.Empty
            If aIndex >= 1 Then
                lcharM1 = aTemplate(aIndex - 1)
            End If
            If aIndex >= 2 Then
                lcharM2 = aTemplate(aIndex - 2)
            End If

            If lcharM1.Equals("\") AndAlso Not lcharM2.Equals("\") Then
                Return True
            Else
                Return False
            End If

        End Function

        ''' <summary>
        ''' Extract the property expression from the initial one and evaluate it using current context
        ''' </summary>
        ''' <param name="aTemplate">start template from which extract the property element to evaluate</param>
        ''' <param name="aContext">the function has a context or not. It is or not a complex composite expression</param>
        ''' <returns>the evaluation of nested expressions inside the current template expression</returns>
        ''' <remarks></remarks>
        Protected MustOverride Function EvaluateCurrentExpression(aTemplate As String, aContext As SubstitutionEvaluationContext, aNestedValues As List(Of SubstitutionExpression)) As Object

    End Class

End Namespace
