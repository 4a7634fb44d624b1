' Treats RndvPp rows as equal only when PP, VERSION, CONTEXT and all five CONTEXT_KEY values
' match, so one PP under two contexts stays two entries.
Imports RnD.Model.EF

Namespace Comparers

Public Class ParameterProfileComparer
    Implements IEqualityComparer(Of RndvPp)

    Public Overloads Function Equals(x As RndvPp, y As RndvPp) As Boolean Implements IEqualityComparer(Of RndvPp).Equals
        Return x.PP = y.PP AndAlso x.VERSION = y.VERSION AndAlso x.CONTEXT = y.CONTEXT AndAlso
        x.CONTEXT_KEY1 = y.CONTEXT_KEY1 AndAlso x.CONTEXT_KEY2 = y.CONTEXT_KEY2 AndAlso x.CONTEXT_KEY3 = y.CONTEXT_KEY3 AndAlso
        x.CONTEXT_KEY4 = y.CONTEXT_KEY4 AndAlso x.CONTEXT_KEY5 = y.CONTEXT_KEY5
    End Function

    Public Overloads Function GetHashCode(obj As RndvPp) As Integer Implements IEqualityComparer(Of RndvPp).GetHashCode
        ' Hashes this comparer instance, not obj, so every row hashes alike.
        Return MyBase.GetHashCode()
    End Function
End Class

End Namespace
