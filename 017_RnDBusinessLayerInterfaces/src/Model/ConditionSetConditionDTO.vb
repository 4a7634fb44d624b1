' Links one condition to a condition set through nullable numeric keys, and also carries the
' condition's short description, its sequence and a string value.
Imports RnD.Common.Interfaces

Namespace Model

    Public Class ConditionSetConditionDTO
        Inherits BaseDTO

        Public Property ConditionSet As Decimal?

        Public Property Condition As Decimal?

        Public Property ConditionShortDescription As String

        Public Property ConditionSequence As Decimal?

        Public Property Value As String

    End Class

End Namespace
