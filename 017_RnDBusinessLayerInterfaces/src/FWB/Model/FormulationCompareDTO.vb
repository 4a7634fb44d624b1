' Describes one comparison column: its displayed title, source value field, format and comparison
' type.
Namespace FWB.Model
    Public Class FormulationCompareDTO
        Public Property DisplayTitle As String
        Public Property ValueField As String
        Public Property Format As String
        Public Property ComparisonType As ComparisonType
    End Class
End Namespace
