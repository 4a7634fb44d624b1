' Treats SpecValues as equal when Specification and SpecificationVersion both match, for
' deduplication or lookup in hashed collections.
Imports RnD.BusinessLayer.Interfaces.FWB.Model

Namespace Formulation
    Public Class SpecValuesComparer : Implements IEqualityComparer(Of SpecValues)
        Public Overloads Function Equals(x As SpecValues, y As SpecValues) As Boolean Implements IEqualityComparer(Of SpecValues).Equals
            ' Any Nothing argument yields False, so even two Nothing values count as unequal.
            Return (Not x Is Nothing AndAlso Not y Is Nothing AndAlso
                    x.Specification = y.Specification AndAlso x.SpecificationVersion = y.SpecificationVersion)
        End Function

        Public Overloads Function GetHashCode(obj As SpecValues) As Integer Implements IEqualityComparer(Of SpecValues).GetHashCode
            If Not obj Is Nothing Then
                ' Xor of both field hashes gives equal pairs equal hashes.
                Return obj.Specification.GetHashCode() Xor obj.SpecificationVersion.GetHashCode()
            End If
            Return 0
        End Function
    End Class
End Namespace
