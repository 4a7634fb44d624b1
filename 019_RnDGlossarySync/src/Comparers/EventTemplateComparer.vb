' Treats RndvEt rows as equal only when both ET and VERSION match, so each version of an ET counts
' separately.
Imports RnD.Model.EF

Namespace Comparers

Public Class EventTemplateComparer
    Implements IEqualityComparer(Of RndvEt)

    Public Overloads Function Equals(x As RndvEt, y As RndvEt) As Boolean Implements IEqualityComparer(Of RndvEt).Equals
        Return x.ET = y.ET AndAlso x.VERSION = y.VERSION
    End Function

    Public Overloads Function GetHashCode(obj As RndvEt) As Integer Implements IEqualityComparer(Of RndvEt).GetHashCode
        ' Hashes this comparer instance, not obj, so every row hashes alike.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
