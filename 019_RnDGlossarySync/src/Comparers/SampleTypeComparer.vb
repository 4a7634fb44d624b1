' Treats RndvSt rows as equal only when both ST and VERSION match, so two versions of one ST stay
' distinct.
Imports RnD.Model.EF

Namespace Comparers

Public Class SampleTypeComparer
    Implements IEqualityComparer(Of RndvSt)

    Public Overloads Function Equals(x As RndvSt, y As RndvSt) As Boolean Implements IEqualityComparer(Of RndvSt).Equals
        Return x.ST = y.ST AndAlso x.VERSION = y.VERSION
    End Function

    Public Overloads Function GetHashCode(obj As RndvSt) As Integer Implements IEqualityComparer(Of RndvSt).GetHashCode
        ' Hashes this comparer instance, not obj, so every row hashes alike.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
