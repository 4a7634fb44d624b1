' Wraps one already computed value as a variable evaluator, forming a leaf of formula evaluation.
' Index and property operations throw, and GetValue returns the wrapped value unchanged.
Imports Antlr4.Runtime.Misc
Imports Antlr4.Runtime.Tree
Imports RnD.BusinessLayer.EF.ParameterCalculation

Namespace Calculation
Public Class PrimitiveCellEvaluator
    Implements IVariableEvaluator

    Private value As IValueType

    Public Sub New(v As IValueType)
        Me.value = v
    End Sub

    ''' <summary>
    ''' A primitive has no elements or properties, so each navigation call throws rather than
    ''' returning Nothing.
    ''' </summary>
    Public Function AtIndex(ByVal aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
        Throw New NoIndexOperatorException
    End Function

    Public Function GetProperty(ByVal aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
        Throw New NoPropertyOperatorException
    End Function

    Public Overridable Function GetStringProperty(ByVal aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
        Throw New NoPropertyOperatorException
    End Function

    ''' <summary>
    ''' Returns exactly the value given to the constructor, which may be Nothing.
    ''' </summary>
    Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
        Return value
    End Function

    Public ReadOnly Property ObjectType() As CalculationObject
        Get
            Return CalculationObject.PrimitiveValue
        End Get
    End Property
End Class
End Namespace
