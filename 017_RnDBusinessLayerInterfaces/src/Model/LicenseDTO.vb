' Pairs a license name with a granted value set by either constructor.
Namespace Model
	Public Class LicenseDTO
		Property Name As String
		''' <summary>
		''' No declared type, so Granted keeps whichever was passed: a Boolean or an Integer.
		''' </summary>
		Property Granted
		Public Sub New(ByVal aName As String, ByVal aGranted As Boolean)
			Name = aName
			Granted = aGranted
		End Sub

		Public Sub New(ByVal aName As String, ByVal aGranted As Integer)
			Name = aName
			Granted = aGranted
		End Sub
	End Class
End Namespace
