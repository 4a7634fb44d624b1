' Holds the bounds of solver constraints, with a map from column name to constraint index and the
' objective's type, entity and two-part ID.
Namespace FWB.Model
Public Class ProblemConstraintsDataDTO
    Public Property MinConstraints As Double()
    Public Property MaxConstraints As Double()
    Public Property ConstraintCount As Integer
    Public Property ColumnToConstraintDictionary As Dictionary(Of String, Integer)
    Public Property ObjectiveType As String
    Public Property ObjectiveEntityType As String
    Public Property ObjectiveIDPartOne As Decimal
    Public Property ObjectiveIDPartTwo As Decimal
End Class
End Namespace
