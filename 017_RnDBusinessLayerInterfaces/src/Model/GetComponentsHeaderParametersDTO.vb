' Carries a paging request made of a text filter plus take and skip counts.
Namespace Model
Public Class GetComponentsHeaderParametersDTO
    Public Property Filter As String
    Public Property Take As Integer
    Public Property Skip As Integer

End Class
End Namespace
