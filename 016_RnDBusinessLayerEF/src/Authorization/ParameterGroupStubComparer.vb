' Treats two parameter-group stubs as equal when sample id, parameter group and group node all
' match, so hashed collections and Distinct keep one of each. The hash formats the three values
' into one culture-fixed string, so equal stubs get equal hashes.
Imports RnD.BusinessLayer.EF.Stubs

Namespace Authorization
    Friend Class ParameterGroupStubComparer
        Implements IEqualityComparer(Of ParameterGroupStub)

        Public Overloads Function Equals(x As ParameterGroupStub, y As ParameterGroupStub) As Boolean _
        Implements IEqualityComparer(Of ParameterGroupStub).Equals
            ' Members are read without a null check, so neither argument may be Nothing.
            If x.SampleId <> y.SampleId OrElse
                x.ParameterGroup <> y.ParameterGroup OrElse
                x.ParameterGroupNode <> y.ParameterGroupNode Then
                Return False
            End If
            Return True
        End Function


        Public Overloads Function GetHashCode(aObj As ParameterGroupStub) As Integer _
        Implements IEqualityComparer(Of ParameterGroupStub).GetHashCode
            ' No separator is used, so values 1,23 and 12,3 format alike and share a hash; Equals
            ' still tells them apart.
            Return String.Format(Constants.CustomConstants.Culture, "{0}{1}{2}", aObj.SampleId, aObj.ParameterGroup, aObj.ParameterGroupNode).GetHashCode()
        End Function
    End Class
End Namespace
