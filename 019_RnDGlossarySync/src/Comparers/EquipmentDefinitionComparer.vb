' Treats RndvEq rows as equal only when both EQ and VERSION match, so two versions of one EQ stay
' distinct.
Imports RnD.Model.EF

Namespace Comparers

Public Class EquipmentDefinitionComparer
    Implements IEqualityComparer(Of RndvEq)

    Public Overloads Function Equals(x As RndvEq, y As RndvEq) As Boolean Implements IEqualityComparer(Of RndvEq).Equals
        Return x.EQ = y.EQ AndAlso x.VERSION = y.VERSION
    End Function

    Public Overloads Function GetHashCode(obj As RndvEq) As Integer Implements IEqualityComparer(Of RndvEq).GetHashCode
        ' Hashes this comparer instance, not obj, so every row hashes alike.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
