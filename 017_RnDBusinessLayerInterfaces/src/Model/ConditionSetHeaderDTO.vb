' Holds a condition set's nullable ID and its short and long descriptions; ConditionSetFullDTO
' builds on it.
Imports RnD.Common.Interfaces

Namespace Model

    Public Class ConditionSetHeaderDTO
        Inherits BaseDTO

        Public Property ID As Decimal?

        Public Property ShortDescription As String

        Public Property Description As String

    End Class

End Namespace
