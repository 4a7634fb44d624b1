' Holds one sample placement within a study cell as plain properties without logic. Keys are
' Decimal? and dates are Date?, so unset values stay Nothing rather than zero or Date.MinValue.
Imports RnD.Common.Enums
Imports RnD.Common.Interfaces
Imports RnD.BusinessLayer.Interfaces.Model

Namespace Model
    Public Class StudyCellSampleDTO
        Inherits BaseDTO

        Public Property Study As Decimal?
        Public Property ConditionSetNode As Decimal?
        Public Property TimePointNode As Decimal?
        Public Property Sequence As Decimal?
        Public Property Sample As Decimal?
        Public Property Location As Decimal?
        Public Property LocationShortDescription As String
        Public Property LocationDescription As String
        Public Property LocationStartDate As Date?
        Public Property LocationEndDate As Date?


    End Class
End Namespace
