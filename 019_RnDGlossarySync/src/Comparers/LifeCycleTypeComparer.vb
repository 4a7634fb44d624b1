' Treats two RndvLcType rows as equal when their LCTYPE values match, with all other fields
' ignored.
Imports RnD.Model.EF

Namespace Comparers

Public Class LifeCycleTypeComparer
    Implements IEqualityComparer(Of RndvLcType)

    Public Overloads Function Equals(x As RndvLcType, y As RndvLcType) As Boolean Implements IEqualityComparer(Of RndvLcType).Equals
        Return x.LCTYPE = y.LCTYPE
    End Function

    Public Overloads Function GetHashCode(obj As RndvLcType) As Integer Implements IEqualityComparer(Of RndvLcType).GetHashCode
        ' Hashes this comparer instance, not obj, so every row shares one hash.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
