' Treats RndvIe rows as equal only when both IE and VERSION match, so two versions of one IE stay
' distinct.
Imports RnD.Model.EF

Namespace Comparers

Public Class InfoFieldDefinitionComparer
    Implements IEqualityComparer(Of RndvIe)

    Public Overloads Function Equals(x As RndvIe, y As RndvIe) As Boolean Implements IEqualityComparer(Of RndvIe).Equals
        Return x.IE = y.IE AndAlso x.VERSION = y.VERSION
    End Function

    Public Overloads Function GetHashCode(obj As RndvIe) As Integer Implements IEqualityComparer(Of RndvIe).GetHashCode
        ' Hashes this comparer instance, not obj, so every row hashes alike.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
