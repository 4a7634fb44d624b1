' Request parameters for two comparisons: formulations compared on one value field with a format
' and groupings, and formulations compared by component for a given material and level.
Namespace FWB.Model
    Public Class FormulationCompareParameters
        Public Property Formulations As List(Of Decimal?)
        Public Property ValueField As String
        Public Property ComparisonType As ComparisonType

        Public Property Format As String

        Public Property GroupingList As List(Of Grouping)
    End Class

    Public Class FormulationComponentCompareParameters
        Public Property Formulations As List(Of Decimal?)
        Public Property MaterialValue As String
        Public Property Level As Decimal
        Public Property ComparisonType As ComparisonType

    End Class
End Namespace
