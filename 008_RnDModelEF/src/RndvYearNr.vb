' Defines an entity keyed only by MONTH_OF_YEAR that holds two optional counts, formatted through
' the shared RnDConnection string function.
Imports RnD.Common
Imports RnD.Model.EF.Attributes

Public Class RndvYearNr
    Inherits BaseEntity
    Implements IEntity
    <EntityKey(1)> Public Property MONTH_OF_YEAR As DateTime
    Public Property MONTH_CNT As Decimal?
    Public Property YEAR_CNT As Decimal?
    Public Overrides Function ToString() As String
        Return RnDConnection.GetStringFunction(Me)
    End Function
End Class
