' Treats two RndvAl rows as equal when their AL values match; every other field is ignored.
Imports RnD.Model.EF

Namespace Comparers

Public Class AllergenDefinitionComparer
    Implements IEqualityComparer(Of RndvAl)

    Public Overloads Function Equals(x As RndvAl, y As RndvAl) As Boolean Implements IEqualityComparer(Of RndvAl).Equals
        Return x.AL = y.AL
    End Function

    Public Overloads Function GetHashCode(obj As RndvAl) As Integer Implements IEqualityComparer(Of RndvAl).GetHashCode
        ' Hashes this comparer instance, not obj, so every row shares one hash.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
