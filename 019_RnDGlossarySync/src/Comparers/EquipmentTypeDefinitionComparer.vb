' Treats two RndvEqTp rows as equal when their EQ_TP values match, ignoring every other field.
Imports RnD.Model.EF

Namespace Comparers

Public Class EquipmentTypeDefinitionComparer
    Implements IEqualityComparer(Of RndvEqTp)

    Public Overloads Function Equals(x As RndvEqTp, y As RndvEqTp) As Boolean Implements IEqualityComparer(Of RndvEqTp).Equals
        Return x.EQ_TP = y.EQ_TP
    End Function

    Public Overloads Function GetHashCode(obj As RndvEqTp) As Integer Implements IEqualityComparer(Of RndvEqTp).GetHashCode
        ' Hashes this comparer instance, not obj, so every row shares one hash.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
