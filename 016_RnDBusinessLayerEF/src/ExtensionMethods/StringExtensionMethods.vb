' String extensions: ParseToInt returns the parsed Integer or throws InvalidCastException, Invert
' returns the characters in reverse order, and Contains searches using a chosen StringComparison.
Imports System.Runtime.CompilerServices

Namespace ExtensionMethods
	Public Module StringExtensionMethods

		<Extension()> Public Function ParseToInt(aIntValue As String) As Integer
			Dim lInt As Integer
			If Integer.TryParse(aIntValue, lInt) Then
				Return lInt
			End If
			Throw New InvalidCastException
		End Function

		<Extension()> Public Function Invert(ByVal aString As String) As String
			Dim lCharArray As Char() = aString.ToCharArray()
			Array.Reverse(lCharArray)
			Return New String(lCharArray)
		End Function

		<Extension()> Public Function Contains(ByVal aString As String, aValue As String, aComparisonType As StringComparison) As Boolean
			' IndexOf returns -1 only when aValue is absent, so any other index counts as a match.
			Return aString.IndexOf(aValue, aComparisonType) <> -1
		End Function

	End Module
End Namespace
