' Replaces each variable in a formula with a generated name and keeps two-way maps from generated
' names to the original variable parse subtrees. PreProcessFormula parses, throws
' SyntaxErrorException on any recorded error, then walks the tree with a Rebuilder that records
' one token-range replacement per variable occurrence. The maps and generator are fields passed by
' reference into each Rebuilder, so they persist and grow across calls on the same instance.
' ContextToVar compares contexts by text, so repeated variable text reuses its earlier name.
Imports RnD.Model.EF
Imports Antlr4.Runtime
Imports Antlr4.Runtime.Tree
Imports Antlr4.Runtime.Misc
Imports System.Collections.Generic
Imports System.Linq

Namespace Calculation
    Public Class VariableReplacer
        Inherits FormulaPreProcessorBase
        Implements IVariableReplacer

        Private Generator As VarnameGenerator
        'служебный класс, обходящий дерево по DFS и разрезающий строку на куски
        Private TreeWalker As Rebuilder
        'выбираем все вершины, соответствующие именам переменных
        Private VarToContext As New Dictionary(Of String, CalculationParser.VariableContext)
        ''' <summary>
        ''' Keyed by text through VarContextComparer, so with the default generator "a+a*b" becomes
        ''' "v0+v0*v1".
        ''' </summary>
        Private ContextToVar As New Dictionary(Of CalculationParser.VariableContext, String)(New VarContextComparer())

        ''' <summary>
        ''' Passing a generator allows another naming scheme, since GetNext is Overridable.
        ''' </summary>
        Public Sub New(Optional aVarnameGenerator As VarnameGenerator = Nothing)
            If aVarnameGenerator Is Nothing Then
                Generator = New VarnameGenerator()
            Else
                Generator = aVarnameGenerator
            End If
        End Sub

        Public Function PreProcessFormula(ByVal aFormula As String) As String Implements IVariableReplacer.PreProcessFormula
            Dim errorListener As New SheetErrorListener()
            Dim tokens = GetTokens(aFormula, errorListener)
            Dim tree = GetParser(tokens, errorListener).formula()
            If errorListener.HasErrors Then
                Throw New SyntaxErrorException(errorListener.Errors)
            End If

            Return GetReplacedFormula(tree, tokens.GetTokens().ToList())
        End Function

        ''' <summary>
        ''' Returns Nothing for unknown names; otherwise the context of the first occurrence that
        ''' created the name.
        ''' </summary>
        Public Function GetOriginalVariableParseTree(ByVal aVarName As String) As CalculationParser.VariableContext Implements IVariableReplacer.GetOriginalVariableParseTree
            If VarToContext.ContainsKey(aVarName) Then
                Return VarToContext(aVarName)
            Else
                Return Nothing
            End If
        End Function

        Public Function GetVariableParseTreeFromOriginal(aVarName As String) As CalculationParser.VariableContext
            If VarToContext.ContainsKey(aVarName) Then
                Return VarToContext(aVarName)
            Else
                Return Nothing
            End If
        End Function

        Private Function GetReplacedFormula(ByVal tree As CalculationParser.FormulaContext, ByVal tokens As List(Of IToken)) As String
            'substitute variables
            TreeWalker = New Rebuilder(Generator, VarToContext, ContextToVar)
            ParseTreeWalker.Default.Walk(TreeWalker, tree)
            Dim substituted As List(Of String) = ReplaceTokenIntervals(TreeWalker.GetPartsToReplace(), tokens)
            Return String.Join("", substituted)
        End Function

        Public Class Rebuilder
            Inherits CalculationBaseListener

            Private tokenIntervals As New List(Of ReplaceInterval)
            Private contextToVar As Dictionary(Of CalculationParser.VariableContext, String)
            Private generator As VarnameGenerator
            Private ind As Integer = 0
            Private varToContext As Dictionary(Of String, CalculationParser.VariableContext)

            Public Sub New(ByVal generator As VarnameGenerator, varToContext As Dictionary(Of String, CalculationParser.VariableContext), contextToVar As Dictionary(Of CalculationParser.VariableContext, String))
                Me.generator = generator
                Me.varToContext = varToContext
                Me.contextToVar = contextToVar
            End Sub

            Public Overrides Sub EnterVariable(<NotNull> context As CalculationParser.VariableContext)
                Dim variable As String = context.GetText()
                Dim start = context.Start.TokenIndex
                Dim [stop] = context.Stop.TokenIndex
                Dim newVariable As String
                ' Lookup is by variable text, not by node identity.
                If contextToVar.ContainsKey(context) Then
                    newVariable = contextToVar(context)
                Else
                    newVariable = generator.GetNext()
                    contextToVar.Add(context, newVariable)
                    ' Add throws if the generator ever repeats a name already mapped; the default
                    ' counter never does.
                    varToContext.Add(newVariable, context)
                End If

                ' Spans all tokens of the variable, so the whole variable text becomes the single
                ' generated name.
                Dim interval As ReplaceInterval = New ReplaceInterval() With {
                    .StartToken = start,
                    .EndToken = [stop],
                    .Replacement = newVariable
                }
                tokenIntervals.Add(interval)
            End Sub

            Public Function GetPartsToReplace() As List(Of ReplaceInterval)
                Return tokenIntervals
            End Function
        End Class

        Public Class VarContextComparer
            Implements IEqualityComparer(Of CalculationParser.VariableContext)

            Public Overloads Function Equals(x As CalculationParser.VariableContext, y As CalculationParser.VariableContext) As Boolean Implements IEqualityComparer(Of CalculationParser.VariableContext).Equals
                ' Equal when the text matches, and the hash uses the same text, so the two stay
                ' consistent.
                Return x.GetText() = y.GetText()
            End Function

            Public Overloads Function GetHashCode(obj As CalculationParser.VariableContext) As Integer Implements IEqualityComparer(Of CalculationParser.VariableContext).GetHashCode
                Return obj.GetText().GetHashCode()
            End Function
        End Class
    End Class
End Namespace
