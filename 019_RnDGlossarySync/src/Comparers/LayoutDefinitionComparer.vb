' Treats RndvLy rows as equal only when both LY and VERSION match, so two versions of one LY stay
' distinct.
Imports RnD.Model.EF

Namespace Comparers

Public Class LayoutDefinitionComparer
    Implements IEqualityComparer(Of RndvLy)

    Public Overloads Function Equals(x As RndvLy, y As RndvLy) As Boolean Implements IEqualityComparer(Of RndvLy).Equals
        Return x.LY = y.LY AndAlso x.VERSION = y.VERSION
    End Function

    Public Overloads Function GetHashCode(obj As RndvLy) As Integer Implements IEqualityComparer(Of RndvLy).GetHashCode
        ' Hashes this comparer instance, not obj, so every row hashes alike.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
