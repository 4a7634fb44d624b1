' Treats two RndvLo rows as equal when their LO values match; other fields are ignored.
Imports RnD.Model.EF

Namespace Comparers

Public Class LocationDefinitionComparer
    Implements IEqualityComparer(Of RndvLo)

    Public Overloads Function Equals(x As RndvLo, y As RndvLo) As Boolean Implements IEqualityComparer(Of RndvLo).Equals
        Return x.LO = y.LO
    End Function

    Public Overloads Function GetHashCode(obj As RndvLo) As Integer Implements IEqualityComparer(Of RndvLo).GetHashCode
        ' Hashes this comparer instance, not obj, so every row shares one hash.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
