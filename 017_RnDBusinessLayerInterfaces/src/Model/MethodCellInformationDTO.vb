' Carries a method cell's id, titles and sequence as plain data.
Namespace Model
Public Class MethodCellInformationDTO
    Public Property ShortDescription As String
    Public Property ID As Decimal
    Public Property DisplayTitle As String
    Public Property Sequence As Decimal
End Class
End Namespace
