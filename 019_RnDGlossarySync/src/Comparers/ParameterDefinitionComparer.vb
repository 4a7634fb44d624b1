' Treats RndvPr rows as equal only when both PR and VERSION match, so two versions of one PR stay
' distinct entries.
Imports RnD.Model.EF

Namespace Comparers

Public Class ParameterDefinitionComparer
    Implements IEqualityComparer(Of RndvPr)

    Public Overloads Function Equals(x As RndvPr, y As RndvPr) As Boolean Implements IEqualityComparer(Of RndvPr).Equals
        Return x.PR = y.PR AndAlso x.VERSION = y.VERSION
    End Function

    Public Overloads Function GetHashCode(obj As RndvPr) As Integer Implements IEqualityComparer(Of RndvPr).GetHashCode
        ' Hashes this comparer instance, not obj, so every row hashes alike.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
