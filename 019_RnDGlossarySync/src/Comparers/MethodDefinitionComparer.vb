' Treats RndvMt rows as equal only when both MT and VERSION match, so each version of an MT counts
' separately.
Imports RnD.Model.EF

Namespace Comparers

Public Class MethodDefinitionComparer
    Implements IEqualityComparer(Of RndvMt)

    Public Overloads Function Equals(x As RndvMt, y As RndvMt) As Boolean Implements IEqualityComparer(Of RndvMt).Equals
        Return x.MT = y.MT AndAlso x.VERSION = y.VERSION
    End Function

    Public Overloads Function GetHashCode(obj As RndvMt) As Integer Implements IEqualityComparer(Of RndvMt).GetHashCode
        ' Hashes this comparer instance, not obj, so every row hashes alike.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
