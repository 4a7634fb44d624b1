' Treats two RndvGr rows as equal when their GR values match; other fields are ignored.
Imports RnD.Model.EF

Namespace Comparers

Public Class ComponentGroupDefinitionComparer
    Implements IEqualityComparer(Of RndvGr)

    Public Overloads Function Equals(x As RndvGr, y As RndvGr) As Boolean Implements IEqualityComparer(Of RndvGr).Equals
        Return x.GR = y.GR
    End Function

    Public Overloads Function GetHashCode(obj As RndvGr) As Integer Implements IEqualityComparer(Of RndvGr).GetHashCode
        ' Hashes this comparer instance, not obj, so every row shares one hash.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
