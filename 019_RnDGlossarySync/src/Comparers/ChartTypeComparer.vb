' Treats RndvCy rows as equal only when both CY and VERSION match, so each version of a CY counts
' separately.
Imports RnD.Model.EF

Namespace Comparers

Public Class ChartTypeComparer
    Implements IEqualityComparer(Of RndvCy)

    Public Overloads Function Equals(x As RndvCy, y As RndvCy) As Boolean Implements IEqualityComparer(Of RndvCy).Equals
        Return x.CY = y.CY AndAlso x.VERSION = y.VERSION
    End Function

    Public Overloads Function GetHashCode(obj As RndvCy) As Integer Implements IEqualityComparer(Of RndvCy).GetHashCode
        ' Hashes this comparer instance, not obj, so every row hashes alike.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
