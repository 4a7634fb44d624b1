' Declares an empty DisinfectionDTO class with no members.
Namespace Model
	Public Class DisinfectionDTO
	End Class
End Namespace
