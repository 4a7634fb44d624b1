' Treats RndvAu rows as equal only when both AU and VERSION match, so two versions of one AU stay
' distinct.
Imports RnD.Model.EF

Namespace Comparers

Public Class AttributeDefinitionComparer
    Implements IEqualityComparer(Of RndvAu)

    Public Overloads Function Equals(x As RndvAu, y As RndvAu) As Boolean Implements IEqualityComparer(Of RndvAu).Equals
        Return x.AU = y.AU AndAlso x.VERSION = y.VERSION
    End Function

    Public Overloads Function GetHashCode(obj As RndvAu) As Integer Implements IEqualityComparer(Of RndvAu).GetHashCode
        ' Hashes this comparer instance, not obj, so every row hashes alike.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
