' Treats two RndvLoType rows as equal when their LO_TYPE values match, ignoring every other field
' on the row.
Imports RnD.Model.EF

Namespace Comparers

Public Class LocationTypeDefinitionComparer
    Implements IEqualityComparer(Of RndvLoType)

    Public Overloads Function Equals(x As RndvLoType, y As RndvLoType) As Boolean Implements IEqualityComparer(Of RndvLoType).Equals
        Return x.LO_TYPE = y.LO_TYPE
    End Function

    Public Overloads Function GetHashCode(obj As RndvLoType) As Integer Implements IEqualityComparer(Of RndvLoType).GetHashCode
        ' Hashes this comparer instance, not obj, so every row shares one hash.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
