' Decides whether two MethodKeys values name the same position by comparing all seven nullable key
' parts, for use wherever an equality comparer for MethodKeys is accepted, such as Distinct or a
' dictionary.
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Comparers
    Public Class MethodKeysComparer
        Implements IEqualityComparer(Of MethodKeys)

        Public Overloads Function Equals(x As MethodKeys, y As MethodKeys) As Boolean Implements IEqualityComparer(Of MethodKeys).Equals
            ' Each part is read with GetValueOrDefault, so a missing part counts as zero: SampleId
            ' Nothing and SampleId 0 compare equal.
            Return x.SampleId.GetValueOrDefault() = y.SampleId.GetValueOrDefault() AndAlso
                x.ParameterGroup.GetValueOrDefault() = y.ParameterGroup.GetValueOrDefault() AndAlso
                x.ParameterGroupNode.GetValueOrDefault() = y.ParameterGroupNode.GetValueOrDefault() AndAlso
                x.Parameter.GetValueOrDefault() = y.Parameter.GetValueOrDefault() AndAlso
                x.ParameterNode.GetValueOrDefault() = y.ParameterNode.GetValueOrDefault() AndAlso
                x.MethodId.GetValueOrDefault() = y.MethodId.GetValueOrDefault() AndAlso
                x.MethodNode.GetValueOrDefault() = y.MethodNode.GetValueOrDefault()
        End Function

        ''' <summary>
        ''' Returns the comparer's own hash, which does not depend on obj, so all keys share one
        ''' hash and lookups fall back to Equals.
        ''' </summary>
        Public Overloads Function GetHashCode(obj As MethodKeys) As Integer Implements IEqualityComparer(Of MethodKeys).GetHashCode
            Return MyBase.GetHashCode
        End Function

    End Class
End Namespace
