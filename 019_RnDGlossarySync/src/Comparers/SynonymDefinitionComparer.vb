Imports RnD.Model.EF

Namespace Comparers

''' <summary>
''' RndvSyn rows are equal when their SY values match; other columns are ignored.
''' </summary>
Public Class SynonymDefinitionComparer
    Implements IEqualityComparer(Of RndvSyn)

    Public Overloads Function Equals(x As RndvSyn, y As RndvSyn) As Boolean Implements IEqualityComparer(Of RndvSyn).Equals
        Return x.SY = y.SY
    End Function

    Public Overloads Function GetHashCode(obj As RndvSyn) As Integer Implements IEqualityComparer(Of RndvSyn).GetHashCode
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
