Namespace Calculation
''' <summary>
''' The rest of EmptyEvaluator: an empty or unresolved value has no properties, and its value is
''' the one instance of T (EmptyValue and UnresolvedValue are singletons).
''' </summary>
Partial Public Class EmptyEvaluator(Of T As IValueType)

    Public Function GetProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetProperty
        Throw New NoPropertyOperatorException()
    End Function

    Public Function GetStringProperty(aProperty As String) As IVariableEvaluator Implements IVariableEvaluator.GetStringProperty
        Throw New NoStringPropertyOperatorException()
    End Function

    Public Function GetValue() As IValueType Implements IVariableEvaluator.GetValue
        Return DirectCast(GetType(T).GetProperty("Instance").GetValue(Nothing), IValueType)
    End Function
End Class
End Namespace
