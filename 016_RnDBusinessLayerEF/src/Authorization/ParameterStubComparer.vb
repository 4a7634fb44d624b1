' Treats two parameter stubs as equal when sample id, parameter group and group node, parameter
' and parameter node all match. The hash formats the same five values into one string with the
' shared culture, which keeps it consistent with Equals.
Imports RnD.BusinessLayer.EF.Stubs

Namespace Authorization
    Friend Class ParameterStubComparer
        Implements IEqualityComparer(Of ParameterStub)

        Public Overloads Function Equals(x As ParameterStub, y As ParameterStub) As Boolean _
        Implements IEqualityComparer(Of ParameterStub).Equals
            ' Any single differing member makes the stubs unequal; both arguments must be
            ' non-null.
            If x.SampleId <> y.SampleId OrElse
                x.ParameterGroup <> y.ParameterGroup OrElse
                x.ParameterGroupNode <> y.ParameterGroupNode OrElse
                x.Parameter <> y.Parameter OrElse
                x.ParameterNode <> y.ParameterNode Then
                Return False
            End If
            Return True
        End Function


        Public Overloads Function GetHashCode(aObj As ParameterStub) As Integer _
        Implements IEqualityComparer(Of ParameterStub).GetHashCode
            Return String.Format(Constants.CustomConstants.Culture, "{0}{1}{2}{3}{4}", aObj.SampleId, aObj.ParameterGroup, aObj.ParameterGroupNode, aObj.Parameter, aObj.ParameterNode).GetHashCode()
        End Function
    End Class

End Namespace
