' Carries a location type's ID and description as a minimal pair.
Namespace Model
Public Class LocationTypeForTaskKeysDTO
    Public Property ID As Decimal
    Public Property Description As String
End Class
End Namespace
