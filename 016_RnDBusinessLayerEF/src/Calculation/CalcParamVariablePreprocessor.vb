' Rewrites a formula so that shorthand variable names point at one specific root material.
' PreprocessFormula lexes and parses the text with one shared error listener and stops with a
' SyntaxErrorException if any error was reported. It then walks the parse tree with
' CalcParamVariableListener, which records a single-token replacement for each variable whose
' first token is a known shorthand. The base class's ReplaceTokenIntervals splices those
' replacements into the token texts, which are joined back into a string.
Imports Antlr4.Runtime
Imports Antlr4.Runtime.Misc
Imports Antlr4.Runtime.Tree
Imports RnD.BusinessLayer.Interfaces.FWB.Model
Imports RnD.Common.Expressions
Imports RnD.Common.Enums
Imports PostSharp.Aspects

Namespace Calculation
Public Class CalcParamVariablePreprocessor
    Inherits FormulaPreProcessorBase

    ''' <summary>
    ''' Supplies the MaterialUniqueID that is put into every rewritten name.
    ''' </summary>
    Private ReadOnly mRootMaterial As FormulationMaterialDTO

    Public Sub New(aMaterial As FormulationMaterialDTO)
        mRootMaterial = aMaterial
    End Sub

    Public Function PreprocessFormula(aFormula As String) As String
        Dim errorListener As New SheetErrorListener
        Dim tokens = GetTokens(aFormula, errorListener)
        Dim parser = GetParser(tokens, errorListener)
        Dim formulaTree = parser.formula()

        ' Errors are checked only after parsing, so lexer and parser errors are reported together
        ' before any rewriting starts.
        If errorListener.HasErrors Then Throw New SyntaxErrorException(errorListener.Errors)
        Dim lListener As New CalcParamVariableListener(mRootMaterial.MaterialUniqueID)
        ParseTreeWalker.Default.Walk(lListener, formulaTree)
        ' The walk raises EnterVariable in parse-tree order, so the intervals arrive ordered by
        ' start token, as ReplaceTokenIntervals expects.
        Dim lPartsToReplaceFinal As List(Of String) = ReplaceTokenIntervals(lListener.GetPartsToReplace(), tokens.GetTokens().ToList())
        Return String.Join("", lPartsToReplaceFinal)
    End Function

    ''' <summary>
    ''' Collects one replacement interval for each variable that starts with a recognised shorthand.
    ''' </summary>
    Private Class CalcParamVariableListener
        Inherits CalculationBaseListener

        Private ReadOnly mReplaceIntervals As New List(Of FormulaPreProcessorBase.ReplaceInterval)
        Private ReadOnly mMaterialUniqueId As Decimal

        Public Sub New(aMaterialUniqueId As Decimal)
            mMaterialUniqueId = aMaterialUniqueId
        End Sub

        Public Function GetPartsToReplace() As List(Of FormulaPreProcessorBase.ReplaceInterval)
            Return mReplaceIntervals
        End Function

        ''' <summary>
        ''' Leaves mMaterialUniqueId at its default value; PreprocessFormula uses the other
        ''' constructor.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Overrides Sub EnterVariable(<NotNullAttribute> context As CalculationParser.VariableContext)
            ' Only the first token is examined and replaced, so the rest of the variable stays as
            ' written. For example, with id 12 a variable starting with Parameters gets
            ' Material_12.Parameters as its first token.
            Dim text = context.Start.Text
            Dim variableOrFunction As String = Nothing
            Select Case text
                Case "Material"
                    variableOrFunction = String.Format("Material_{0}", mMaterialUniqueId)
                Case "Parameters"
                    variableOrFunction = String.Format("Material_{0}.Parameters", mMaterialUniqueId)
                Case "CalculatedParameters"
                    variableOrFunction = String.Format("Material_{0}.CalculatedParameters", mMaterialUniqueId)
                Case "Attributes"
                    variableOrFunction = String.Format("Material_{0}.{1}", mMaterialUniqueId, FormulationAttributeType.Specification.GetDescription())
                Case "Prices"
                    variableOrFunction = String.Format("Material_{0}.Prices", mMaterialUniqueId)
                Case "BoMAttributes"
                    variableOrFunction = String.Format("Material_{0}.{1}", mMaterialUniqueId, FormulationAttributeType.BillOfMaterial.GetDescription())
            End Select

            ' Variables with any other first token are not rewritten.
            If variableOrFunction IsNot Nothing Then
                mReplaceIntervals.Add(New ReplaceInterval With {.StartToken = context.Start.TokenIndex, .EndToken = context.Start.TokenIndex, .Replacement = variableOrFunction})
            End If
        End Sub

    End Class


End Class
End Namespace
