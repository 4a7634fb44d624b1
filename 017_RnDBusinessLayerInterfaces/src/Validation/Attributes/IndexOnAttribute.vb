Namespace Validation.Attributes
	''' <summary>
	''' Names the index a property is looked up by. It carries its argument and nothing else.
	''' </summary>
	<AttributeUsage(AttributeTargets.Property)>
	Public Class IndexOnAttribute
		Inherits Attribute

		Public Sub New(aName As String)
			Name = aName
		End Sub

		Public ReadOnly Property Name As String
	End Class
End Namespace
