' Declares an empty CleanMethodDTO class with no members.
Namespace Model
	Public Class CleanMethodDTO
	End Class
End Namespace
