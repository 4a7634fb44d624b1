' Treats RndvRt rows as equal only when both RT and VERSION match, so each version of an RT counts
' separately.
Imports RnD.Model.EF

Namespace Comparers

Public Class RequestTypeComparer
    Implements IEqualityComparer(Of RndvRt)

    Public Overloads Function Equals(x As RndvRt, y As RndvRt) As Boolean Implements IEqualityComparer(Of RndvRt).Equals
        Return x.RT = y.RT AndAlso x.VERSION = y.VERSION
    End Function

    Public Overloads Function GetHashCode(obj As RndvRt) As Integer Implements IEqualityComparer(Of RndvRt).GetHashCode
        ' Hashes this comparer instance, not obj, so every row hashes alike.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
