' Gives two stub types value-based equality, so that hash sets, dictionaries and LINQ set
' operations treat separately built stubs with the same key fields as one item. Each comparer
' checks a fixed set of key fields in Equals. GetHashCode formats those same fields with the
' project culture and hashes the joined string.
Imports RnD.BusinessLayer.EF.Stubs
Imports KellermanSoftware.CompareNetObjects
Imports RnD.BusinessLayer.EF.Constants
Imports RnD.Common.DTO
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.Customizations.Interfaces
Imports RnD.Messages.Interfaces
Namespace Authorization
	Class MethodStubComparer
		Implements IEqualityComparer(Of MethodStub)

		Public Overloads Function Equals(x As MethodStub, y As MethodStub) As Boolean Implements IEqualityComparer(Of MethodStub).Equals
			' All seven key fields must match, and any other field of MethodStub is ignored.
			Return If(x.SampleId = y.SampleId AndAlso x.ParameterGroup = y.ParameterGroup AndAlso x.ParameterGroupNode = y.ParameterGroupNode AndAlso x.Parameter = y.Parameter AndAlso x.ParameterNode = y.ParameterNode AndAlso x.Method = y.Method AndAlso x.NodeNumber = y.NodeNumber, True, False)
		End Function

		Public Overloads Function GetHashCode(aObj As MethodStub) As Integer Implements IEqualityComparer(Of MethodStub).GetHashCode
			' The fields are joined without separators, so values 1 then 23 and values 12 then 3
			' both give "123" and share a hash; this only causes a collision, since Equals still
			' tells them apart.
			Return String.Format(CustomConstants.Culture, "{0}{1}{2}{3}{4}{5}{6}", aObj.SampleId, aObj.ParameterGroup, aObj.ParameterGroupNode, aObj.Parameter, aObj.ParameterNode, aObj.Method, aObj.NodeNumber).GetHashCode()
		End Function
	End Class
	Class InfoCardStubComparer
		Implements IEqualityComparer(Of InfoCardStub)

		Public Overloads Function Equals(x As InfoCardStub, y As InfoCardStub) As Boolean Implements IEqualityComparer(Of InfoCardStub).Equals
			If (x.ParentId <> y.ParentId OrElse x.ID <> y.ID OrElse x.NodeNumber <> y.NodeNumber) Then
				Return False
			Else
				Return True
			End If
		End Function
		Public Overloads Function GetHashCode(aObj As InfoCardStub) As Integer Implements IEqualityComparer(Of InfoCardStub).GetHashCode
			' The hash uses the same three fields as Equals, so stubs that compare equal always
			' hash alike.
			Return String.Format(CustomConstants.Culture, "{0}{1}{2}", aObj.ParentId, aObj.ID, aObj.NodeNumber).GetHashCode()
		End Function
	End Class
End Namespace
