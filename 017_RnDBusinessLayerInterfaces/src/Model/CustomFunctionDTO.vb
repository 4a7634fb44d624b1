' Holds a custom function's short description, its type, and its arguments and implemented
' interfaces as plain strings.
Imports RnD.Common.Enums

Namespace Model
	Public Class CustomFunctionDTO
		Inherits RnD.Common.Interfaces.BaseDTO

		Public Property ShortDescription As String
		Public Property CustomFunctionType As CustomFunctionType
		Public Property CustomFunctionArguments As IEnumerable(Of String)
		Public Property ImplementedInterfaces As IEnumerable(Of String)
	End Class
End Namespace
