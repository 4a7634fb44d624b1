' Holds one study condition set as plain properties without logic. TimeZeroDate is a Date? with no
' offset, unlike the DateTimeOffset? dates on the study header.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Model
    Public Class StudyConditionSetDTO
        Inherits BaseDTO

        Public Property Study As Decimal?
        Public Property ConditionSetNode As Decimal?
        Public Property ConditionSet As Decimal?
        Public Property ConditionSetShortDescription As String
        Public Property Description As String
        Public Property TimeZeroDate As Date?

    End Class
End Namespace
