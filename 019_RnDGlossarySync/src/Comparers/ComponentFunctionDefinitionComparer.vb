' Treats two RndvFn rows as equal when their FN values match; all other fields play no part.
Imports RnD.Model.EF

Namespace Comparers

Public Class ComponentFunctionDefinitionComparer
    Implements IEqualityComparer(Of RndvFn)

    Public Overloads Function Equals(x As RndvFn, y As RndvFn) As Boolean Implements IEqualityComparer(Of RndvFn).Equals
        Return x.FN = y.FN
    End Function

    Public Overloads Function GetHashCode(obj As RndvFn) As Integer Implements IEqualityComparer(Of RndvFn).GetHashCode
        ' Hashes this comparer instance, not obj, so every row shares one hash.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
