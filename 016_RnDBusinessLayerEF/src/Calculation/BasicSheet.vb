' Evaluates cells against a fixed dictionary of variable values and rejects every custom function
' call, so only formulas the base sheet can evaluate without custom functions succeed.
Imports RnD.BusinessLayer.EF.Calculation
Imports RnD.Calculation
Imports PostSharp.Aspects

Namespace Calculation
Public Class BasicSheet
    Inherits SheetBase

    ''' <summary>
    ''' Values looked up by the variable's full source text.
    ''' </summary>
    Private Variables As Dictionary(Of String, IValueType)

    Public Sub New(variables As Dictionary(Of String, IValueType), aCells As Dictionary(Of String, ICalculatedCell), aVariableReplacer As IVariableReplacer)
        MyBase.New(aCells, aVariableReplacer)
        Me.Variables = variables
    End Sub

    ''' <summary>
    ''' Every function call ends here with an exception.
    ''' </summary>
    Public Overrides Function EvaluateFunction(aFunctionName As String, aArguments As List(Of ICellCalculationArgument), aValueSetHandler As IValueSetHandler, aCalculatedCell As ICellBase) As IValueType
        Throw New Exception("Custom functions not supported in simple evaluation")
    End Function

    Protected Overrides Function ResolveVariable(varParseTree As CalculationParser.VariableContext) As IValueType
        ' A variable not in the dictionary makes the indexer throw KeyNotFoundException.
        Return Variables(varParseTree.GetText())
    End Function
End Class
End Namespace
