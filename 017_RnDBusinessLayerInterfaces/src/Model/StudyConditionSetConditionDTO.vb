' Holds one condition value of a study condition set as plain properties. Value is a string, so
' callers must do any numeric or typed reading of it.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Model
    Public Class StudyConditionSetConditionDTO
        Inherits BaseDTO

        Public Property Study As Decimal?
        Public Property ConditionSetNode As Decimal?
        Public Property ConditionSet As Decimal?
        Public Property Condition As Decimal?
        Public Property ConditionShortDescription As String
        Public Property ConditionSequence As Decimal?
        Public Property Value As String

    End Class
End Namespace
