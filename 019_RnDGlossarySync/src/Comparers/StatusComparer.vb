' Treats two RndvSs rows as equal when their SS values match; other fields are ignored.
Imports RnD.Model.EF

Namespace Comparers

Public Class StatusComparer
    Implements IEqualityComparer(Of RndvSs)

    Public Overloads Function Equals(x As RndvSs, y As RndvSs) As Boolean Implements IEqualityComparer(Of RndvSs).Equals
        Return x.SS = y.SS
    End Function

    Public Overloads Function GetHashCode(obj As RndvSs) As Integer Implements IEqualityComparer(Of RndvSs).GetHashCode
        ' Hashes this comparer instance, not obj, so every row shares one hash.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
