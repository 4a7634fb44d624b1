' Treats two RndvReg rows as equal when their REG values match; other fields are ignored.
Imports RnD.Model.EF

Namespace Comparers

Public Class RegulationComparer
    Implements IEqualityComparer(Of RndvReg)

    Public Overloads Function Equals(x As RndvReg, y As RndvReg) As Boolean Implements IEqualityComparer(Of RndvReg).Equals
        Return x.REG = y.REG
    End Function

    Public Overloads Function GetHashCode(obj As RndvReg) As Integer Implements IEqualityComparer(Of RndvReg).GetHashCode
        ' Hashes this comparer instance, not obj, so every row shares one hash.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
