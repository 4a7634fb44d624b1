' Placeholder evaluator whose type parameter selects the value it stands for, such as EmptyValue
' or UnresolvedValue. It refuses indexing and reports itself as a primitive value.
Namespace Calculation
Partial Public Class EmptyEvaluator(Of T As IValueType)
    Implements IVariableEvaluator

    Public Function AtIndex(aIndex As Integer) As IVariableEvaluator Implements IVariableEvaluator.AtIndex
        Throw New NoIndexOperatorException()
    End Function

    Public ReadOnly Property ObjectType As CalculationObject
        Get
            Return CalculationObject.PrimitiveValue
        End Get
    End Property
End Class
End Namespace
