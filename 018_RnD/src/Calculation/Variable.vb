' Pairs a name with a value, both set by the constructor; Context stays unset until it is assigned
' afterwards.
Namespace Calculation
	Public Class Variable
		Implements IVariable
		Public Property Name As String Implements IVariable.Name
		Public Property Value As Object Implements IVariable.Value
		Public Property Context As Model.IMethodCell Implements IVariable.Context

		Public Sub New(aName As String, aValue As Object)
			Name = aName
			Value = aValue
		End Sub
	End Class
End Namespace
