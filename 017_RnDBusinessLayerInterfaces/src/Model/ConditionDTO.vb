' Holds one condition's ID and its short and long descriptions on top of BaseDTO; ID stays Nothing
' until it is assigned.
Imports RnD.Common.Interfaces

Namespace Model

    Public Class ConditionDTO
        Inherits BaseDTO

        Public Property ID As Decimal?

        Public Property ShortDescription As String

        Public Property Description As String

    End Class

End Namespace
