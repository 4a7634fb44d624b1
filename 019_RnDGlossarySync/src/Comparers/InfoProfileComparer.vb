' Treats RndvIp rows as equal only when both IP and VERSION match, so each version of an IP counts
' separately.
Imports RnD.Model.EF

Namespace Comparers

Public Class InfoProfileComparer
    Implements IEqualityComparer(Of RndvIp)

    Public Overloads Function Equals(x As RndvIp, y As RndvIp) As Boolean Implements IEqualityComparer(Of RndvIp).Equals
        Return x.IP = y.IP AndAlso x.VERSION = y.VERSION
    End Function

    Public Overloads Function GetHashCode(obj As RndvIp) As Integer Implements IEqualityComparer(Of RndvIp).GetHashCode
        ' Hashes this comparer instance, not obj, so every row hashes alike.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
