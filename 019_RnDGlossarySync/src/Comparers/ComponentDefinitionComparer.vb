' Treats two RndvCp rows as equal when their CP values match, ignoring every other field,
' including any version.
Imports RnD.Model.EF

Namespace Comparers

    Public Class ComponentDefinitionComparer
        Implements IEqualityComparer(Of RndvCp)

        Public Overloads Function Equals(x As RndvCp, y As RndvCp) As Boolean Implements IEqualityComparer(Of RndvCp).Equals
            Return x.CP = y.CP
        End Function

        Public Overloads Function GetHashCode(obj As RndvCp) As Integer Implements IEqualityComparer(Of RndvCp).GetHashCode
            ' Hashes this comparer instance, not obj, so every row shares one hash.
            Return MyBase.GetHashCode()
        End Function
    End Class

End Namespace
