' Identifies sample stubs by sample id alone, so two stubs with the same id count as duplicates
' whatever their other members hold. The hash is that of the id formatted with the shared culture.
Imports RnD.BusinessLayer.EF.Stubs

Namespace Authorization
    Friend Class SampleStubComparer
        Implements IEqualityComparer(Of SampleStub)

        Public Overloads Function Equals(x As SampleStub, y As SampleStub) As Boolean _
        Implements IEqualityComparer(Of SampleStub).Equals
            If x.SampleId <> y.SampleId Then
                Return False
            End If
            Return True
        End Function

        Public Overloads Function GetHashCode(aObj As SampleStub) As Integer _
        Implements IEqualityComparer(Of SampleStub).GetHashCode
            Return String.Format(Constants.CustomConstants.Culture, "{0}", aObj.SampleId).GetHashCode()
        End Function
    End Class
End Namespace
